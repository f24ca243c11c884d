''' <summary>
''' Puts controls on a real, shown form and plays a user's input on them.
''' </summary>
Public Module UI
    ''' <summary>
    ''' Shows a form holding the controls and returns it; the caller disposes it.
    ''' </summary>
    Public Function Show(ParamArray controls As Control()) As Form
        Dim f As New Form With {.ClientSize = New Size(400, 300), .StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0)}
        f.Controls.AddRange(controls)
        f.Show()
        Pump()
        Return f
    End Function

    Public Sub Pump(Optional milliseconds As Integer = 50)
        Dim until As Date = Date.Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop While Date.Now < until
    End Sub

    ''' <summary>
    ''' Pumps messages until the condition holds or seconds pass; returns whether it held.
    ''' </summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Double = 5) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While Not condition()
            If Date.Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        Return True
    End Function

    Private Sub CallProtected(c As Control, name As String, e As EventArgs)
        c.GetType().GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    Public Sub Enter(c As Control)
        CallProtected(c, "OnMouseEnter", EventArgs.Empty)
    End Sub

    Public Sub Leave(c As Control)
        CallProtected(c, "OnMouseLeave", EventArgs.Empty)
    End Sub

    Public Sub Down(c As Control, Optional x As Integer = 5, Optional y As Integer = 5)
        CallProtected(c, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    Public Sub Up(c As Control, Optional x As Integer = 5, Optional y As Integer = 5)
        CallProtected(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    Public Sub Move(c As Control, x As Integer, y As Integer, Optional button As MouseButtons = MouseButtons.None)
        CallProtected(c, "OnMouseMove", New MouseEventArgs(button, 0, x, y, 0))
    End Sub

    Public Sub Wheel(c As Control, delta As Integer)
        CallProtected(c, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 1, 1, delta))
    End Sub

    Public Sub Key(c As Control, k As Keys)
        CallProtected(c, "OnKeyDown", New KeyEventArgs(k))
    End Sub

    ''' <summary>
    ''' A left click where a user would press: enter, down, up, click.
    ''' </summary>
    Public Sub Click(c As Control, Optional x As Integer = 5, Optional y As Integer = 5)
        Enter(c)
        Down(c, x, y)
        Up(c, x, y)
        CallProtected(c, "OnClick", EventArgs.Empty)
        Pump(10)
    End Sub

    ''' <summary>
    ''' What the control shows, drawn as it paints on screen.
    ''' </summary>
    Public Function Snap(c As Control) As Bitmap
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        ' Mono draws the control alone: its children are drawn over it here, as on screen.
        Using g = Graphics.FromImage(b)
            For i = c.Controls.Count - 1 To 0 Step -1
                Dim child = c.Controls(i)
                If child.Visible AndAlso child.Width > 0 AndAlso child.Height > 0 Then g.DrawImage(Snap(child), child.Location)
            Next
        End Using
        Return b
    End Function

    ''' <summary>
    ''' What the screen shows where the control is, without painting it again.
    ''' </summary>
    Public Function OnScreen(c As Control) As Bitmap
        Dim b As New Bitmap(c.Width, c.Height)
        Using g = Graphics.FromImage(b)
            g.CopyFromScreen(c.PointToScreen(Point.Empty), Point.Empty, c.Size)
        End Using
        Return b
    End Function

    Public Function Near(a As Color, b As Color, Optional tolerance As Integer = 12) As Boolean
        Return Math.Abs(CInt(a.R) - b.R) <= tolerance AndAlso Math.Abs(CInt(a.G) - b.G) <= tolerance AndAlso Math.Abs(CInt(a.B) - b.B) <= tolerance
    End Function

    ''' <summary>
    ''' How many pixels of the bitmap are near the colour.
    ''' </summary>
    Public Function Count(b As Bitmap, c As Color, Optional tolerance As Integer = 12) As Integer
        Dim n As Integer = 0
        For y As Integer = 0 To b.Height - 1
            For x As Integer = 0 To b.Width - 1
                If b.GetPixel(x, y).A > 200 AndAlso Near(b.GetPixel(x, y), c, tolerance) Then n += 1
            Next
        Next
        Return n
    End Function
End Module
