' Lets the user move a form by pressing the left mouse button on a chosen control. The press is
' passed on so that Windows handles it as a press on the form's title bar.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace WinForms
Public Class GunaDragControl
    Inherits System.ComponentModel.Component
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Non-client left-button-down message and the hit-test code for the caption, passed to
    ''' SendMessage below.
    ''' </summary>
    Public Const WM_NCLBUTTONDOWN As Integer = &HA1
    Public Const HT_CAPTION As Integer = &H2

    <DllImportAttribute("user32.dll", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    <DllImportAttribute("user32.dll", EntryPoint:="ReleaseCapture")>
    Public Shared Function ReleaseCapture() As Boolean
    End Function

    Private WithEvents _TargetControl As Control

    Public Property TargetControl() As Control
        Get
            Return _TargetControl
        End Get
        Set(ByVal value As Control)
            _TargetControl = value
            If _TargetControl IsNot Nothing Then
                AddHandler _TargetControl.MouseDown, AddressOf TargetControl_MouseDown
            End If
        End Set
    End Property

    Private Sub TargetControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' The control holds mouse capture after the press, so capture is released first. The
            ' form is then sent a caption press, and Windows drags it until the button is
            ' released.
            ReleaseCapture()
            SendMessage(_TargetControl.FindForm.Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub
End Class
End Namespace
