' Lets a borderless form be resized from its edges, and moved while maximized, by passing mouse
' input to the default non-client handling. Assigning TargetForm removes the form's border, hooks
' its mouse and resize events, and builds nine WM_NCLBUTTONDOWN messages aimed at the form's
' handle. On mouse down, GetResizeArea sorts the pointer into one of eight 7-pixel edge or corner
' bands. SetCursor then stores that code in previousArea and shows a matching cursor. On a
' left-button mouse move, capture is released and the stored message goes to default processing
' through messagePanel, so Windows carries out the resize or move.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace WinForms
    Public Class GunaResize
        Inherits Component

        Private components As IContainer
        Private _targetForm As Form
        Private resizeMessages As Message()
        Private pointerLocation As Point
        Private atLeft As Boolean
        Private atRight As Boolean
        Private atTop As Boolean
        Private atBottom As Boolean
        ''' <summary>
        ''' area holds the latest result of GetResizeArea, while previousArea is the code
        ''' form_MouseMove acts on; previousArea starts at 0, meaning no edge.
        ''' </summary>
        Private area As Integer
        Private previousArea As Integer
        ''' <summary>
        ''' messagePanel is used here only to reach DefWndProc; each message carries the form's
        ''' handle, so the default processing acts on the form.
        ''' </summary>
        Private messagePanel As New GunaPanel
        Sub New()
            ' Nine slots: index 0 is used for dragging the whole window, and indexes 1 to 8 match
            ' the area codes from GetResizeArea.
            resizeMessages = New Message(8) {}
            InitializeComponent()
        End Sub
        Property TargetForm() As Form
            Get
                Return _targetForm
            End Get
            Set(ByVal value As Form)
                ' The border is removed so the client area reaches the window edge, which is where
                ' the 7-pixel bands are measured.
                If value IsNot Nothing Then
                    value.FormBorderStyle = FormBorderStyle.None
                    AddHandler value.MouseDown, AddressOf form_MouseDown
                    AddHandler value.Resize, AddressOf form_Resize
                    AddHandler value.MouseMove, AddressOf form_MouseMove

                    ' The handle is read only outside design mode, and the messages are built once
                    ' here, so they stay tied to the handle the form has when it is assigned.
                    If Not Me.DesignMode Then
                        resizeMessages(0) = Message.Create(value.Handle, GunaDragControl.WM_NCLBUTTONDOWN, New IntPtr(GunaDragControl.HT_CAPTION), IntPtr.Zero)

                        For i As Integer = 1 To 8
                            ' The word parameter is 9 + area, so area 1 sends 10 and area 8 sends
                            ' 17; the area codes in GetResizeArea must keep this order.
                            resizeMessages(i) = Message.Create(value.Handle, GunaDragControl.WM_NCLBUTTONDOWN, New IntPtr(9 + i), IntPtr.Zero)
                        Next
                    End If
                Else
                    ' Assigning Nothing detaches the handlers from the form held until now.
                    If _targetForm IsNot Nothing Then
                        RemoveHandler _targetForm.MouseDown, AddressOf form_MouseDown
                        RemoveHandler _targetForm.Resize, AddressOf form_Resize
                        RemoveHandler _targetForm.MouseMove, AddressOf form_MouseMove
                    End If
                End If
                _targetForm = value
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
        ''' Shrinks the form to fit section, then moves it inside. Example: section 0,0 800x600 and
        ''' a form 900 wide at X 50 give width 800 and X 0.
        ''' </summary>
        Private Sub SizeControl(ByVal section As Rectangle)
            If _targetForm.Width > section.Width Then
                _targetForm.Width = section.Width
            End If
            If _targetForm.Height > section.Height Then
                _targetForm.Height = section.Height
            End If

            Dim left, right, top, bottom As Integer
            left = _targetForm.Location.X
            top = _targetForm.Location.Y
            right = section.X + section.Width
            bottom = section.Y + section.Height


            If left < section.X Then left = section.X
            If top < section.Y Then top = section.Y

            If left + _targetForm.Size.Width > right Then
                left = right - _targetForm.Size.Width
            End If

            ' Vertical example: a section at Y 0 with height 600 and a form 500 high at Y 200 give
            ' 700 > 600, so top becomes 100.
            If top + _targetForm.Size.Height > bottom Then
                top = bottom - _targetForm.Size.Height
            End If

            _targetForm.Location = New Point(left, top)
        End Sub
        ''' <summary>
        ''' Corner tests come first, so a pointer inside two bands gets the corner code. Example:
        ''' form 400x300, pointer at client 395,2 gives 395 &gt; 393 and 2 &lt; 7, so atRight and
        ''' atTop, and the result is 5. Each code plus 9 gives the Win32 hit-test value, from left
        ''' 10 through bottom-right 17.
        ''' </summary>
        Private Function GetResizeArea() As Integer
            pointerLocation = _targetForm.PointToClient(Control.MousePosition)

            atLeft = pointerLocation.X < 7
            atRight = pointerLocation.X > _targetForm.Size.Width - 7
            atTop = pointerLocation.Y < 7
            atBottom = pointerLocation.Y > _targetForm.Size.Height - 7

            If atLeft AndAlso atTop Then
                Return 4
            ElseIf atLeft AndAlso atBottom Then
                Return 7
            ElseIf atRight AndAlso atTop Then
                Return 5
            ElseIf atRight AndAlso atBottom Then
                Return 8
            ElseIf atLeft Then
                Return 1
            ElseIf atRight Then
                Return 2
            ElseIf atTop Then
                Return 3
            ElseIf atBottom Then
                Return 6
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' The cursor changes only when the area changes. previousArea is also the area
        ''' form_MouseMove sends, so this must run on mouse down before a drag.
        ''' </summary>
        Private Sub SetCursor()
            area = GetResizeArea()
            If area <> previousArea Then
                previousArea = area
                Select Case previousArea
                    Case 0 : _targetForm.Cursor = Cursors.Default
                    Case 1, 2 : _targetForm.Cursor = Cursors.SizeWE
                    Case 3, 6 : _targetForm.Cursor = Cursors.SizeNS
                    Case 4, 8 : _targetForm.Cursor = Cursors.SizeNWSE
                    Case 5, 7 : _targetForm.Cursor = Cursors.SizeNESW
                End Select
            End If
        End Sub
        Private Sub form_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            ' sender is late-bound. While the form is maximized, previousArea keeps its last
            ' value, but form_MouseMove sends the caption message instead.
            If sender.WindowState <> FormWindowState.Maximized Then
                SetCursor()
            End If
        End Sub
        Private Sub form_Resize(ByVal sender As Object, ByVal e As EventArgs)
            ' After a resize, the form's cursor is reset to Default when the pointer is over a
            ' child control.
            If sender.GetChildAtPoint(_targetForm.PointToClient(sender.MousePosition)) IsNot Nothing Then
                sender.Cursor = Cursors.Default
            End If
        End Sub
        Private Sub form_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If sender.WindowState <> FormWindowState.Maximized Then
                    ' Capture is released before the message is sent, so the system's resize
                    ' handling can take the mouse. When the area is 0, nothing is sent.
                    sender.Capture = False
                    ' In a normal window only an edge or corner area sends a message; resizeMessages(0) is sent
                    ' only while maximized.
                    If previousArea <> 0 Then
                        messagePanel.DefWndProc(resizeMessages(previousArea))
                    End If
                Else
                    sender.Capture = False
                    ' While the form is maximized, any left-button drag sends the caption code, so
                    ' Windows treats it as a title-bar drag.
                    messagePanel.DefWndProc(resizeMessages(0))
                End If
            End If
        End Sub
    End Class
End Namespace
