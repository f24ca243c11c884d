Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace WinForms
    Public Class GunaResize
        Inherits Component

        Private components As IContainer
        Private TargetControl As Form
        Private m As Message()
        Private HTLocation As Point
        Private a_Left As Boolean
        Private a_Right As Boolean
        Private a_Top As Boolean
        Private a_Bottom As Boolean
        Private area As Integer
        Private prevarea As Integer
        Private GunaPanel1 As New GunaPanel
        Sub New()
            ' Nine slots: index 0 is used for dragging the whole window, and indexes 1 to 8 match
            ' the area codes from WhatResizingType.
            m = New Message(8) {}
            InitializeComponent()
        End Sub
        Property TargetForm() As Form
            Get
                Return TargetControl
            End Get
            Set(ByVal _target As Form)
                If _target IsNot Nothing Then
                    _target.FormBorderStyle = FormBorderStyle.None
                    AddHandler _target.MouseDown, AddressOf form_MouseDown
                    AddHandler _target.Resize, AddressOf form_Resize
                    AddHandler _target.MouseMove, AddressOf form_MouseMove

                    ' Reading Handle creates the window, so the messages are built only at run
                    ' time; in the designer the array stays empty.
                    If Not Me.DesignMode Then
                        m(0) = Message.Create(_target.Handle, &HA1, New IntPtr(2), IntPtr.Zero)

                        For ii As Integer = 1 To 8
                            ' The word parameter is 9 + area, so area 1 sends 10 and area 8 sends
                            ' 17; the area codes in WhatResizingType must keep this order.
                            m(ii) = Message.Create(_target.Handle, &HA1, New IntPtr(9 + ii), IntPtr.Zero)
                        Next
                    End If
                Else
                    If TargetControl IsNot Nothing Then
                        RemoveHandler TargetControl.MouseDown, AddressOf form_MouseDown
                        RemoveHandler TargetControl.Resize, AddressOf form_Resize
                        RemoveHandler TargetControl.MouseMove, AddressOf form_MouseMove
                    End If
                End If
                TargetControl = _target
            End Set
        End Property
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container
        End Sub
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub
        ''' <summary>
        ''' Shrinks the form to fit Section, then moves it inside. Example: Section 0,0 800x600 and
        ''' a form 900 wide at X 50 give width 800 and X 0.
        ''' </summary>
        Private Sub SizeControl(ByVal Section As Rectangle)
            If TargetControl.Width > Section.Width Then
                TargetControl.Width = Section.Width
            End If
            If TargetControl.Height > Section.Height Then
                TargetControl.Height = Section.Height
            End If

            Dim _rtari, _x, _rtarb, _y As Integer
            _rtari = TargetControl.Location.X
            _rtarb = TargetControl.Location.Y
            _x = Section.X + Section.Width
            _y = Section.Y + Section.Height


            If _rtari < Section.X Then _rtari = Section.X
            If _rtarb < Section.Y Then _rtarb = Section.Y

            If _rtari + TargetControl.Size.Width > _x Then
                _rtari = _x - TargetControl.Size.Width
            End If

            If _rtarb + TargetControl.Size.Height > _y Then
                _rtarb = _y - TargetControl.Size.Height
            End If

            TargetControl.Location = New Point(_rtari, _rtarb)
        End Sub
        Private Function WhatResizingType() As Integer
            HTLocation = TargetControl.PointToClient(Control.MousePosition)

            ' Each edge band is 7 pixels wide, measured in client coordinates.
            a_Left = HTLocation.X < 7
            a_Right = HTLocation.X > TargetControl.Size.Width - 7
            a_Top = HTLocation.Y < 7
            a_Bottom = HTLocation.Y > TargetControl.Size.Height - 7

            ' Corners are tested before single edges so that they win where two bands overlap.
            If a_Left AndAlso a_Top Then
                Return 4
            ElseIf a_Left AndAlso a_Bottom Then
                Return 7
            ElseIf a_Right AndAlso a_Top Then
                Return 5
            ElseIf a_Right AndAlso a_Bottom Then
                Return 8
            ElseIf a_Left Then
                Return 1
            ElseIf a_Right Then
                Return 2
            ElseIf a_Top Then
                Return 3
            ElseIf a_Bottom Then
                Return 6
            Else
                Return 0
            End If
        End Function
        Private Sub SetCursor()
            area = WhatResizingType()
            ' The cursor is reassigned only when the area changes, not on every call.
            If area <> prevarea Then
                prevarea = area
                Select Case prevarea
                    Case 0 : TargetControl.Cursor = Cursors.Default
                    Case 1, 2 : TargetControl.Cursor = Cursors.SizeWE
                    Case 3, 6 : TargetControl.Cursor = Cursors.SizeNS
                    Case 4, 8 : TargetControl.Cursor = Cursors.SizeNWSE
                    Case 5, 7 : TargetControl.Cursor = Cursors.SizeNESW
                End Select
            End If
        End Sub
        ''' <summary>
        ''' The area is chosen at mouse down, so a drag keeps using the edge that was under the
        ''' pointer at the press.
        ''' </summary>
        Private Sub form_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            If sender.WindowState <> FormWindowState.Maximized Then
                SetCursor()
            End If
        End Sub
        Private Sub form_Resize(ByVal sender As Object, ByVal e As EventArgs)
            ' Over a child control the form shows the normal cursor instead of a resize cursor.
            If sender.GetChildAtPoint(TargetControl.PointToClient(sender.MousePosition)) IsNot Nothing Then
                sender.Cursor = Cursors.Default
            End If
        End Sub
        Private Sub form_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If sender.WindowState <> FormWindowState.Maximized Then
                    sender.Capture = False
                    ' In a normal window only an edge or corner area sends a message; m(0) is sent
                    ' only while maximized.
                    If prevarea <> 0 Then
                        GunaPanel1.DefWndProc(m(prevarea))
                    End If
                Else
                    sender.Capture = False
                    GunaPanel1.DefWndProc(m(0))
                End If
            End If
        End Sub
    End Class
End Namespace
