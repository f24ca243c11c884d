' Plays a Win32 AnimateWindow effect on a chosen control. The caller sets TargetControl, Interval
' and AnimationType, then calls Start, which passes the control's window handle, Interval as the
' duration in milliseconds and AnimationType as the flags to user32. Both constructors default to
' 100 ms and a center expansion, and the container overload registers the component so that its
' container disposes it.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Namespace WinForms
Public Class GunaAnimateWindow
    Inherits Component

    ''' <summary>
    ''' ExactSpelling binds the exact name AnimateWindow without trying A or W suffixes, and
    ''' SetLastError keeps the Win32 error code for Marshal.GetLastWin32Error after a False return.
    ''' </summary>
    <DllImport("user32", EntryPoint:="AnimateWindow", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Public Shared Function AnimateWindow(hwnd As IntPtr, dwTime As Integer, dwFlags As Integer) As Boolean
    End Function

#Region " INITIALISE COMPONENTS "

    ' [ Required by Designer ]
    Private components As IContainer
#End Region

#Region " CONSTANTS "

    ''' <summary>
    ''' These are bit flags that can be combined with Or, so AW_SLIDE Or AW_HOR_POSITIVE gives
    ''' 262144 + 1 = 262145, a left-to-right slide.
    ''' </summary>
    Public Const AW_HOR_POSITIVE As Integer = 1
    Public Const AW_HOR_NEGATIVE As Integer = 2
    Public Const AW_VER_POSITIVE As Integer = 4
    Public Const AW_VER_NEGATIVE As Integer = 8
    Public Const AW_CENTER As Integer = 16
    Public Const AW_HIDE As Integer = 65536
    Public Const AW_ACTIVATE As Integer = 131072
    Public Const AW_SLIDE As Integer = 262144
    Public Const AW_BLEND As Integer = 524288

#End Region

    ' ─────────────────────────────────────────────────────────────────────────────
    Public Sub New()
        Me.Interval = 100                        ' [Default Interval]
        Me.AnimationType = AnimateWindowType.AW_CENTER   ' [Default Type]

        ' [ Required by Designer ]
        components = New Container()
    End Sub

    ' ─────────────────────────────────────────────────────────────────────────────
    Public Sub New(container As IContainer)
        ' This overload never creates components, so it stays Nothing and the Dispose guard skips
        ' it.
        Me.Interval = 100                        ' [Default Interval]
        Me.AnimationType = AnimateWindowType.AW_CENTER   ' [Default Type]

        ' [ Required by Designer ]
        container.Add(Me)
    End Sub

    ' ─────────────────────────────────────────────────────────────────────────────
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' [ Required by Designer ]
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        ' [ Required by Designer ]
        MyBase.Dispose(disposing)
    End Sub

#Region " PROPERTIES "

    ' ─────────────────────────────────────────────────────────────────────────────
    Private _interval As Integer   ' [ Interval between animations ]
    ''' <summary>
    ''' Start passes this value as the animation time in milliseconds and does nothing when it is
    ''' zero.
    ''' </summary>
    Public Property Interval() As Integer
        Get
            Return Me._interval
        End Get
        Set(value As Integer)
            Me._interval = value
        End Set
    End Property


    ' ─────────────────────────────────────────────────────────────────────────────
    Private _animationType As GunaAnimateWindow.AnimateWindowType    ' [ Type of animation ]
    ''' <summary>
    ''' Start casts this to Integer, so a value combined from several members, such as AW_SLIDE Or
    ''' AW_VER_NEGATIVE (262152), is passed through unchanged.
    ''' </summary>
    Public Property AnimationType() As GunaAnimateWindow.AnimateWindowType
        Get
            Return Me._animationType
        End Get
        Set(value As GunaAnimateWindow.AnimateWindowType)
            Me._animationType = value
        End Set
    End Property

    ' ─────────────────────────────────────────────────────────────────────────────
    Private _targetControl As System.Windows.Forms.Control ' [ Target control to animate ]
    ''' <summary>
    ''' Start reads Handle from this control, and WinForms creates the window handle at that point
    ''' if it does not exist yet.
    ''' </summary>
    Public Property TargetControl() As System.Windows.Forms.Control
        Get
            Return Me._targetControl
        End Get
        Set(value As System.Windows.Forms.Control)
            Me._targetControl = value
        End Set
    End Property

    ' ─────────────────────────────────────────────────────────────────────────────
    Public ReadOnly Property TargetControlType As String
        Get
            Return ""
        End Get
    End Property

#End Region

#Region " METHODS "

    ' ─────────────────────────────────────────────────────────────────────────────
    Public Sub Start()
        Try
            ' If either condition fails, the call is skipped without any notice.
            If (Me.Interval <> 0) And (Me.TargetControl IsNot Nothing) Then

                ' The returned Boolean is not checked, and the Catch discards every exception, so
                ' the caller gets no sign of whether the animation ran.
                Dim result As Boolean = AnimateWindow(Me.TargetControl.Handle, Me.Interval, CInt(Me.AnimationType))

            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " ENUMS "

    ' ─────────────────────────────────────────────────────────────────────────────
    Public Enum AnimateWindowType As Integer
        ''' <summary>
        ''' These values match the constants above, so either can be used to build the flags.
        ''' </summary>
        AW_HOR_POSITIVE = 1
        AW_HOR_NEGATIVE = 2
        AW_VER_POSITIVE = 4
        AW_VER_NEGATIVE = 8
        AW_CENTER = 16
        AW_HIDE = 65536
        AW_ACTIVATE = 131072
        AW_SLIDE = 262144
        AW_BLEND = 524288
    End Enum

#End Region

End Class
End Namespace
