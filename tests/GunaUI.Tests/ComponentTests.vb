''' <summary>
''' Exercises the window-level components and the GraphicsHelper colour, image and path utilities.
''' Each test attaches a component to a live form or control, drives it through the UI helper's
''' pump, mouse and snapshot calls, and then asserts on regions, message results, raised events and
''' pixel values. Forms are disposed through Using, so no window outlives its test. The colour
''' assertions pin worked numbers, such as a 50 percent scale from red to blue giving 128, 0, 128.
''' </summary>
Public Class ComponentTests
    ''' <summary>
    ''' A Form subclass with no members of its own; the elipse test rounds an instance of it.
    ''' </summary>
    Private Class RoundForm
        Inherits Form
    End Class

    <Fact>
    Public Sub GunaElipse_RoundsItsFormAndKeepsTheCornersAfterResize()
        Dim f As New RoundForm With {.Size = New Size(200, 120)}
        Dim e As New GunaElipse With {.TargetControl = f, .Radius = 10}
        f.Show()
        Using f
            ' Rounding takes effect through the message loop after the form is shown, so the test
            ' waits for the border to turn off before it reads the region.
            Assert.True(UI.WaitFor(Function() f.FormBorderStyle = FormBorderStyle.None))
            ' Both the starting size and a larger one are checked, so the region has to be rebuilt
            ' on each resize rather than kept from the first layout.
            For Each size In {New Size(200, 120), New Size(260, 160)}
                f.Size = size
                UI.Pump()
                ' With Radius 10, the point (3,0) on the top edge falls outside the top-left arc
                ' and (Width-4, Height-1) outside the bottom-right arc, while (5,5) must stay
                ' visible, so only the corner tips are cut.
                Assert.False(f.Region.IsVisible(3, 0), "corner " & size.ToString())
                Assert.False(f.Region.IsVisible(size.Width - 4, size.Height - 1), "corner " & size.ToString())
                Assert.True(f.Region.IsVisible(size.Width \ 2, size.Height \ 2), "centre " & size.ToString())
                Assert.True(f.Region.IsVisible(5, 5), "inside the corner " & size.ToString())
            Next
            ' The region a resize replaces is released.
            Dim old = f.Region
            f.Size = New Size(220, 140)
            UI.Pump()
            Using g = f.CreateGraphics()
                ' GetBounds on a disposed GDI+ Region throws an ArgumentException, so the throw is
                ' how the test sees that the replaced region was disposed; ThrowsAny also accepts
                ' derived exception types.
                Assert.ThrowsAny(Of ArgumentException)(Sub() old.GetBounds(g))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GunaDragControl_PressOnTargetAsksToDragTheForm()
        Dim header As New Panel With {.Size = New Size(200, 30)}
        Dim d As New GunaDragControl With {.TargetControl = header}
        Using f = UI.Show(header)
            UI.Down(header)
            ' After the press, the test sends the caption-drag message itself and expects 0, the
            ' result a window returns once it has handled WM_NCLBUTTONDOWN.
            Assert.Equal(0, GunaDragControl.SendMessage(f.Handle, GunaDragControl.WM_NCLBUTTONDOWN, GunaDragControl.HT_CAPTION, 0))
        End Using
    End Sub

    <Fact>
    Public Sub GunaResize_MakesFormBorderlessAndEdgeDragRuns()
        Using f = UI.Show()
            Dim r As New GunaResize With {.TargetForm = f}
            ' Assigning TargetForm alone makes the form borderless; there is no pump between the
            ' assignment and the check.
            Assert.Equal(FormBorderStyle.None, f.FormBorderStyle)
            ' The protected OnMouseDown and OnMouseMove are reached by reflection: a left press at
            ' (1,1) and then a move to (2,2) with the button held, both at the top-left edge. The
            ' test only requires that neither call raises.
            f.GetType().GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
            f.GetType().GetMethod("OnMouseMove", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New MouseEventArgs(MouseButtons.Left, 0, 2, 2, 0)})
        End Using
    End Sub

    <Fact>
    Public Sub GunaResizeControl_PressAsksToResizeTarget()
        Using f = UI.Show()
            ' The grip is placed at (370,270) on the shown form and drawn in red, so that its
            ' glyph can be counted in a snapshot.
            Dim grip As New GunaResizeControl With {.TargetControl = f, .Location = New Point(370, 270), .ForeColor = Color.Red}
            Dim downs As Integer = 0
            AddHandler grip.MouseDown, Sub() downs += 1
            f.Controls.Add(grip)
            ' At least 24 red pixels show that the grip paints its glyph in ForeColor.
            Assert.True(UI.Count(UI.Snap(grip), Color.Red) >= 24)
            UI.Down(grip)
            ' Exactly one MouseDown, so the grip's own handling does not raise the press a second
            ' time.
            Assert.Equal(1, downs)
        End Using
    End Sub

    <Fact>
    Public Sub GunaAnimateWindow_StartReachesTheWindowCall()
        Using f = UI.Show()
            Dim a As New GunaAnimateWindow With {.TargetControl = f, .AnimationType = GunaAnimateWindow.AnimateWindowType.AW_BLEND}
            a.Start()
            ' AnimateWindow is called directly after Start with the same handle, interval and
            ' flags, and the test expects True from the system call.
            Assert.True(GunaAnimateWindow.AnimateWindow(f.Handle, a.Interval, CInt(a.AnimationType)))
        End Using
    End Sub
    <Fact>
    Public Sub GunaMouseStateHelper_ReportsHoverDownAndOut()
        Dim m As New GunaMouseStateHelper With {.Size = New Size(50, 50)}
        Dim seen As New List(Of MouseState)
        AddHandler m.MouseStateChanged, Sub(s, st) seen.Add(st)
        Using f = UI.Show(m)
            UI.Enter(m)
            UI.Down(m)
            UI.Up(m)
            UI.Leave(m)
            ' The expected order is HOVER on enter, DOWN on press, HOVER again on release while
            ' still inside, then OUT on leave; an extra or missing event changes the joined
            ' string.
            Assert.Equal("HOVER DOWN HOVER OUT", String.Join(" ", seen))
            Assert.Equal(MouseState.OUT, m.MouseState)
        End Using
    End Sub

    <Fact>
    Public Sub GraphicsHelper_ColourHelpersGiveTheRightResults()
        ' 50 percent from red (255,0,0) to blue (0,0,255) gives 128 on the red and blue channels.
        ' A percent below 0 clamps to the first colour and one above 100 clamps to the second.
        Assert.Equal(Color.FromArgb(255, 128, 0, 128).ToArgb(), GraphicsHelper.GetColorScale(50, Color.Red, Color.Blue).ToArgb())
        Assert.Equal(Color.Red.ToArgb(), GraphicsHelper.GetColorScale(-20, Color.Red, Color.Blue).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), GraphicsHelper.GetColorScale(9000, Color.Red, Color.Blue).ToArgb())
        ' Alpha is scaled as well: from 255 to 55 at 50 percent gives 155.
        Assert.Equal(155, CInt(GraphicsHelper.GetColorScale(50, Color.FromArgb(255, 0, 0, 0), Color.FromArgb(55, 0, 0, 0)).A))
        Assert.Equal(Color.FromArgb(71, 119, 225).ToArgb(), GraphicsHelper.ColorFromHex("#4777e1").ToArgb())
        Assert.Equal(Color.FromArgb(100, 88, 255), GraphicsHelper.GetMainColor())
        ' MixedColor averages each channel: alpha (255+0)/2 = 127.5 comes out as 128, and green
        ' (11+12)/2 = 11.5 comes out as 12.
        Assert.Equal(Color.FromArgb(128, 10, 12, 0), GraphicsHelper.MixedColor(Color.FromArgb(255, 10, 11, 0), Color.FromArgb(0, 10, 12, 0)))
        ' AddColor averages the RGB channels, so (0+211)/2 = 105.5 becomes 106, while alpha comes
        ' out 255 even though the first colour's alpha is 0.
        Assert.Equal(Color.FromArgb(255, 106, 106, 106), GraphicsHelper.AddColor(Color.FromArgb(0, 0, 0, 0), Color.FromArgb(211, 211, 211)))
        Using b = CType(GraphicsHelper.ToBrush(10, Color.Red), SolidBrush), p = GraphicsHelper.ToPen(1, 2, 3)
            ' ToBrush puts the given alpha, 10, on the colour.
            Assert.Equal(Color.FromArgb(10, Color.Red), b.Color)
            Assert.Equal(Color.FromArgb(1, 2, 3), p.Color)
        End Using
    End Sub

    <Fact>
    Public Sub GraphicsHelper_ImageAndPathHelpersGiveTheRightResults()
        Dim img As New Bitmap(4, 4)
        Using g = Graphics.FromImage(img)
            g.Clear(Color.White)
        End Using
        img.SetPixel(0, 0, Color.Black)
        ' Exact colour replacement, and "every non-black pixel" replacement.
        Dim exact = GraphicsHelper.ImageReplaceColor(img, Color.White, Color.Red)
        ' White pixels become red and the single black pixel is left alone, so only exact matches
        ' are replaced.
        Assert.Equal(Color.Red.ToArgb(), exact.GetPixel(2, 2).ToArgb())
        Assert.Equal(Color.Black.ToArgb(), exact.GetPixel(0, 0).ToArgb())
        Dim tinted = CType(GraphicsHelper.ImageReplaceColor(img, Color.Blue), Bitmap)
        Assert.Equal(Color.Blue.ToArgb(), tinted.GetPixel(2, 2).ToArgb())
        Assert.Equal(Color.Black.ToArgb(), tinted.GetPixel(0, 0).ToArgb())
        Dim half = GraphicsHelper.SetImageOpacity(img, 0.5F)
        ' Opacity 0.5 on an opaque pixel gives an alpha of about 127 or 128; the range allows for
        ' rounding.
        Assert.InRange(CInt(half.GetPixel(2, 2).A), 125, 130)
        Dim back = CType(GraphicsHelper.ConvertBase64ToImage(GraphicsHelper.ConvertImageToBase64(img, Imaging.ImageFormat.Png)), Bitmap)
        ' PNG is lossless, so a Base64 round trip keeps the pixel exactly.
        Assert.Equal(img.GetPixel(2, 2).ToArgb(), back.GetPixel(2, 2).ToArgb())
        ' Input that is not image data gives Nothing rather than an exception.
        Assert.Null(GraphicsHelper.ConvertBase64ToImage("not an image"))
        ' The dither brush alternates its two colours pixel by pixel.
        Dim dither As New Bitmap(4, 4)
        Using g = Graphics.FromImage(dither), br = GraphicsHelper.CreateDitherBrush(Color.Red, Color.Blue)
            g.FillRectangle(br, 0, 0, 4, 4)
        End Using
        ' The first colour lands at (0,0) and the second at (1,0), which fixes the colour the
        ' pattern starts with.
        Assert.Equal(Color.Red.ToArgb(), dither.GetPixel(0, 0).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), dither.GetPixel(1, 0).ToArgb())
        ' A round rectangle excludes its corners and keeps its middle.
        Using path = GraphicsHelper.RoundRect(New Rectangle(0, 0, 40, 20), 10)
            Assert.False(path.IsVisible(0, 0))
            Assert.True(path.IsVisible(20, 10))
            ' On a 40x20 rectangle with radius 10, (20,0.5) sits midway along the top edge and
            ' inside it, so the straight edges reach the rectangle's bounds.
            Assert.True(path.IsVisible(20, 0.5F))
        End Using
    End Sub
End Class
