''' <summary>
''' Checks the display controls and helpers by showing each one and asserting on snapped pixels,
''' motion, raised events and window state. Animated controls are judged by comparing a later
''' snapshot with an earlier one on a sampled grid, and paused ones by that comparison staying equal
''' after the message loop is pumped. Several tests call protected paint methods by reflection on a
''' Graphics of their own and then read that Graphics to see what the control set. ProgressFills
''' runs one scenario for both progress bar orientations, given a function that reads the pixel at a
''' distance along the bar.
''' </summary>
Public Class DisplayTests
    <Fact>
    Public Sub GunaWinCircleProgressIndicator_SpinsInProgressColorAndPausesWhenDisabled()
        Dim p As New GunaWinCircleProgressIndicator With {.ProgressColor = Color.Red}
        Using f = UI.Show(p)
            Dim first = UI.Snap(p)
            ' More than 30 near-red pixels and no near-black ones mean the spinner draws only in
            ' ProgressColor.
            Assert.True(UI.Count(first, Color.Red, 40) > 30)
            Assert.Equal(0, UI.Count(first, Color.Black, 40))
            Dim moved = Function()
                            Dim now = UI.Snap(p)
                            ' Only every second pixel in each direction is compared, a quarter of
                            ' the image, which is still enough to catch the spinner moving.
                            For y = 0 To now.Height - 1 Step 2
                                For x = 0 To now.Width - 1 Step 2
                                    If now.GetPixel(x, y) <> first.GetPixel(x, y) Then Return True
                                Next
                            Next
                            Return False
                        End Function
            Assert.True(UI.WaitFor(moved, 2))
            p.Enabled = False
            ' The baseline is taken again after disabling, so the check is that nothing changes
            ' from the paused frame during Pump(300).
            first = UI.Snap(p)
            UI.Pump(300)
            Assert.False(moved())
            ' A new colour while disabled shows in the paused frame and does not restart it.
            p.ProgressColor = Color.Blue
            first = UI.Snap(p)
            Assert.True(UI.Count(first, Color.Blue, 40) > 30)
            UI.Pump(300)
            Assert.False(moved())
            p.Enabled = True
            ' Re-enabling must set the spinner moving again.
            Assert.True(UI.WaitFor(moved, 2))
        End Using
    End Sub
    <Fact>
    Public Sub GunaDataGridView_EveryPresetThemePaintsItsOwnColours()
        Dim g As New GunaDataGridView With {.Size = New Size(200, 150)}
        g.Columns.Add("A", "A")
        For i = 1 To 4
            ' Four rows make both row 2, an even index drawn with DefaultCellStyle, and row 3, an
            ' odd index drawn with AlternatingRowsDefaultCellStyle, visible.
            g.Rows.Add("")
        Next
        Dim seen As New HashSet(Of String)
        Using f = UI.Show(g)
            For Each theme As GunaDataGridViewPresetThemes In [Enum].GetValues(GetType(GunaDataGridViewPresetThemes))
                g.Theme = theme
                UI.Pump()
                ' What the screen shows, as the grid painted itself.
                Dim shot = UI.OnScreen(g)
                ' 4 px below the top of a row's displayed rectangle is inside the cell, clear of
                ' the grid line above it.
                Dim rowY = Function(r As Integer) g.GetRowDisplayRectangle(r, False).Top + 4
                Assert.True(UI.Near(shot.GetPixel(150, 4), g.ColumnHeadersDefaultCellStyle.BackColor, 2), theme.ToString())
                Assert.True(UI.Near(shot.GetPixel(150, rowY(2)), g.DefaultCellStyle.BackColor, 2), theme.ToString())
                Assert.True(UI.Near(shot.GetPixel(150, rowY(3)), g.AlternatingRowsDefaultCellStyle.BackColor, 2), theme.ToString())
                ' The six colours of each theme are joined into one key. The final assertion needs
                ' as many distinct keys as enum values, so no two themes may share the same set.
                seen.Add(String.Join(",", g.ColumnHeadersDefaultCellStyle.BackColor, g.ColumnHeadersDefaultCellStyle.ForeColor, g.DefaultCellStyle.BackColor,
                                     g.DefaultCellStyle.SelectionBackColor, g.AlternatingRowsDefaultCellStyle.BackColor, g.GridColor))
            Next
        End Using
        Assert.Equal([Enum].GetValues(GetType(GunaDataGridViewPresetThemes)).Length, seen.Count)
    End Sub
    <Fact>
    Public Sub GunaGauge_ArcSweepsByValueInItsColorStyle()
        Dim g As New GunaGauge With {.IdleColor = Color.Silver, .MinimumColor = Color.Blue, .MaximumColor = Color.Red, .Thickness = 20, .BackThickness = 20}
        Dim changes As Integer = 0
        AddHandler g.ValueChanged, Sub() changes += 1
        Using f = UI.Show(g)
            ' Points on the arc's path: near the left end, at the top and near the right end.
            Dim r As Double = (Math.Min(g.Width - 22, 2 * (g.Height - 22))) / 2 - 1
            Dim cx As Double = g.Width / 2, cy As Double = 11 + r + 1
            ' With y pointing down, 180 degrees is the arc's left end, 270 its top and 360 its
            ' right end.
            Dim around = Function(deg As Double, radius As Double) UI.Snap(g).GetPixel(CInt(cx + radius * Math.Cos(deg * Math.PI / 180)), CInt(cy + radius * Math.Sin(deg * Math.PI / 180)))
            Dim at = Function(deg As Double) around(deg, r)
            g.Value = 50
            Assert.Equal(1, changes)
            ' At 50 the fill runs from the left end to the top, so 190 is coloured while 300, past
            ' the top, still shows IdleColor.
            Assert.False(UI.Near(at(190), Color.Silver), at(190).ToString())
            Assert.True(UI.Near(at(300), Color.Silver), at(300).ToString())
            g.Value = 100
            ' At 100 the gradient runs from MinimumColor at the left end to MaximumColor at the
            ' right end.
            Assert.True(UI.Near(at(350), Color.Red, 40), at(350).ToString())
            Assert.True(UI.Near(at(190), Color.Blue, 40), at(190).ToString())
            ' The outer half of the stroke at each end keeps its end's colour.
            Assert.True(UI.Near(around(182, r + 7), Color.Blue, 40), around(182, r + 7).ToString())
            Assert.True(UI.Near(around(358, r + 7), Color.Red, 40), around(358, r + 7).ToString())
            ' Solid: the one colour between the two at the current percent.
            g.ColorStyle = ColorStyle.Solid
            g.Value = 50
            ' Solid at 50 gives the midpoint of blue and red, 128,0,128, the same value
            ' GetColorScale gives.
            Assert.True(UI.Near(at(190), Color.FromArgb(128, 0, 128), 3), at(190).ToString())
            g.Value = 0
            ' At 0 nothing is filled and the arc shows IdleColor.
            Assert.True(UI.Near(at(190), Color.Silver), at(190).ToString())
        End Using
    End Sub

    <Fact>
    Public Sub GraphicsHelper_ShadowFormFollowsItsForm()
        Using f = UI.Show()
            GraphicsHelper.ShadowForm(f)
            ' Single requires exactly one ShadowForm to be open after the call.
            Dim shadow = Application.OpenForms.OfType(Of ShadowForm)().Single()
            Assert.False(shadow.ShowInTaskbar)
            Assert.Equal(FormBorderStyle.None, shadow.FormBorderStyle)
            Assert.True(shadow.Visible)
            ' The window manager places windows in its own time: the shadow is given until it has.
            Assert.True(UI.WaitFor(Function() shadow.Bounds.Contains(f.Bounds) AndAlso shadow.Bounds <> f.Bounds))
            f.Bounds = New Rectangle(50, 60, 300, 200)
            ' After the move to 300x200 the shadow still contains the form, and a width under 330
            ' limits it to less than 30 px wider than the form.
            Assert.True(UI.WaitFor(Function() shadow.Bounds.Contains(f.Bounds) AndAlso shadow.Width < 330))
            f.Hide()
            ' Hiding and showing the form are mirrored on the shadow, and closing the form
            ' disposes the shadow.
            Assert.False(shadow.Visible)
            f.Show()
            Assert.True(shadow.Visible)
            f.Close()
            Assert.True(shadow.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub GunaContextMenuStrip_OpensPaintedByItsRendererAndItemsClick()
        Dim m As New GunaContextMenuStrip()
        Dim clicked As String = Nothing
        m.Items.Add("First", Nothing, Sub() clicked = "First")
        m.Items.Add("Second", Nothing, Sub() clicked = "Second")
        Using f = UI.Show()
            ' The menu uses the library's renderer from construction, before it is ever shown.
            Assert.IsType(Of GunaToolStripProfessionalRenderer)(m.Renderer)
            m.Show(f, New Point(10, 10))
            UI.Pump()
            Assert.True(m.Visible)
            m.Items(1).Select()
            Dim shot = UI.Snap(m)
            Dim itemBounds = m.Items(1).Bounds
            ' The selected second item is highlighted in 100,88,255, the value GetMainColor
            ' returns, while the unselected first item keeps BackColor at the same spot.
            Assert.True(UI.Near(shot.GetPixel(itemBounds.Right - 4, itemBounds.Top + 2), Color.FromArgb(100, 88, 255), 3))
            Assert.True(UI.Near(shot.GetPixel(m.Items(0).Bounds.Right - 4, m.Items(0).Bounds.Top + 2), m.BackColor, 3))
            m.Items(1).PerformClick()
            ' PerformClick runs the handler passed to Items.Add for that item.
            Assert.Equal("Second", clicked)
            m.Close()
        End Using
    End Sub
    <Fact>
    Public Sub TextRenderingHint_PaintsAsSetOnLabelsTilesGradientButtonsGroupBoxesAndDatePickers()
        ' libgdiplus draws all hints alike, so the hint is read from the Graphics the control
        ' paints its text with.
        Dim controls As New List(Of Control) From {
            New GunaLabel With {.Text = "Hint", .TextRenderingHint = DrawingTextRenderingHint.SingleBitPerPixel},
            New GunaLinkLabel With {.Text = "Hint", .TextRenderingHint = DrawingTextRenderingHint.SingleBitPerPixel},
            New GunaTileButton With {.Text = "Hint", .TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel},
            New GunaGradientButton With {.Text = "Hint", .TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel},
            New GunaGroupBox With {.Text = "Hint", .TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel},
            New GunaDateTimePicker With {.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel}}
        For Each c In controls
            Using f = UI.Show(c), b As New Bitmap(c.Width, c.Height), g = Graphics.FromImage(b)
                c.GetType().GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {New PaintEventArgs(g, c.ClientRectangle)})
                ' The control sets the hint on the Graphics it is handed, so reading it back after
                ' OnPaint shows the value in use.
                Assert.Equal(Drawing.Text.TextRenderingHint.SingleBitPerPixel, g.TextRenderingHint)
            End Using
        Next
        ' Reset in the designer's property grid gives the picker's default hint, SystemDefault.
        Dim picker As New GunaDateTimePicker With {.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit}
        ComponentModel.TypeDescriptor.GetProperties(picker)("TextRenderingHint").ResetValue(picker)
        Assert.Equal(Drawing.Text.TextRenderingHint.SystemDefault, picker.TextRenderingHint)
    End Sub

    <Fact>
    Public Sub GunaImageReplaceColor_ValueFollowsImageNewColorAndOldColor()
        Dim img As New Bitmap(4, 4)
        Using g = Graphics.FromImage(img)
            g.Clear(Color.Black)
        End Using
        Dim r As New GunaImageReplaceColor With {.Image = img, .NewColor = Color.Red, .OldColor = Color.Black}
        ' Value is recomputed from Image, OldColor and NewColor on each read. After NewColor
        ' changes, the black pixels turn blue, and once OldColor is white the all-black image is
        ' returned unchanged.
        Assert.Equal(Color.Red.ToArgb(), CType(r.Value, Bitmap).GetPixel(1, 1).ToArgb())
        r.NewColor = Color.Blue
        Assert.Equal(Color.Blue.ToArgb(), CType(r.Value, Bitmap).GetPixel(1, 1).ToArgb())
        r.OldColor = Color.White
        Assert.Equal(Color.Black.ToArgb(), CType(r.Value, Bitmap).GetPixel(1, 1).ToArgb())
    End Sub
    ''' <summary>
    ''' Value fills the bar from its start in proportion (clamped to the range, ValueChanged
    ''' once a set); Solid paints the one colour between the two at the percent; Marquee moves a
    ''' band of a third.
    ''' </summary>
    Private Shared Sub ProgressFills(p As GunaProgressBar, length As Integer, along As Func(Of Bitmap, Integer, Color))
        p.ProgressMinColor = Color.Blue
        p.ProgressMaxColor = Color.Red
        p.IdleColor = Color.White
        Dim changes As Integer = 0
        AddHandler p.ValueChanged, Sub() changes += 1
        Using f = UI.Show(p)
            p.Value = 150
            ' 150 is over the default Maximum of 100 and is clamped to it.
            Assert.Equal(100, p.Value)
            p.Value = 25
            ' Two sets raise two events, so the clamped set raises one too.
            Assert.Equal(2, changes)
            Dim shot = UI.Snap(p)
            ' At 25 percent the fill ends a quarter of the way along: a fifth of the length is
            ' filled and the midpoint still shows IdleColor.
            Assert.False(UI.Near(along(shot, length \ 5), Color.White), along(shot, length \ 5).ToString())
            Assert.True(UI.Near(along(shot, length \ 2), Color.White))
            p.ColorStyle = ColorStyle.Solid
            ' A tenth of the way along in Solid shows GetColorScale(25, blue, red).
            Assert.True(UI.Near(along(UI.Snap(p), length \ 10), GraphicsHelper.GetColorScale(25, Color.Blue, Color.Red), 2))
            p.Style = ProgressBarStyle.Marquee
            Dim first = UI.Snap(p)
            ' The band must first move, meaning some pixel along the bar differs from the first
            ' snapshot; for a length of 200 it must then cover 63 to 69 pixels.
            Assert.True(UI.WaitFor(Function()
                                       Dim now = UI.Snap(p)
                                       Return Enumerable.Range(0, length).Any(Function(i) along(now, i) <> along(first, i))
                                   End Function))
            Dim band = Enumerable.Range(0, length).Count(Function(i) Not UI.Near(along(UI.Snap(p), i), Color.White))
            Assert.InRange(band, length \ 3 - 3, length \ 3 + 3)
            ' Rounded, in the gradient: a fill of 1 px still paints.
            p.Style = ProgressBarStyle.Blocks
            p.ColorStyle = ColorStyle.Default
            p.Radius = 8
            p.Maximum = 1000
            p.Value = 3
            ' 3 of 1000 on a 200 px bar is 0.6 px, so the midpoint stays white, and the rounded
            ' gradient path has to cope with so small a fill.
            Assert.True(UI.Near(along(UI.Snap(p), length \ 2), Color.White))
            ' A range of one value holds Value at it: the bar is full, rounded or flat.
            p.Minimum = 1000
            ' Raising Minimum to Maximum, 1000, holds Value at 1000, so the midpoint shows fill
            ' both with Radius 8 and with Radius 0.
            Assert.False(UI.Near(along(UI.Snap(p), length \ 2), Color.White))
            p.Radius = 0
            Assert.False(UI.Near(along(UI.Snap(p), length \ 2), Color.White))
        End Using
    End Sub

    <Fact>
    Public Sub GunaProgressBar_ValueFillsBlocksAndMarqueeInColorStyle()
        ' Horizontal: distance i is read as pixel i along row 10.
        ProgressFills(New GunaProgressBar(), 200, Function(b, i) b.GetPixel(i, 10))
    End Sub

    <Fact>
    Public Sub GunaVProgressBar_FillsUpward()
        ' Vertical: distance i is counted from the bottom as 199 - i, so the same checks prove
        ' that the bar fills upward.
        ProgressFills(New GunaVProgressBar(), 200, Function(b, i) b.GetPixel(10, 199 - i))
    End Sub

    <Fact>
    Public Sub GunaSeparator_DrawsItsLineInColorAndThickness()
        Dim s As New GunaSeparator With {.LineColor = Color.Red, .Thickness = 3, .Size = New Size(100, 20)}
        Using f = UI.Show(s)
            ' Thickness 3 across the 100 px width gives 300 red pixels. Thickness 0 still draws a
            ' 1 px line, 100 pixels.
            Assert.Equal(300, UI.Count(UI.Snap(s), Color.Red))
            s.Thickness = 0
            Assert.Equal(100, UI.Count(UI.Snap(s), Color.Red))
        End Using
    End Sub

    <Fact>
    Public Sub GunaPictureBox_RoundsItsImage()
        Dim img As New Bitmap(100, 100)
        Using g = Graphics.FromImage(img)
            g.Clear(Color.Red)
        End Using
        Dim p As New GunaPictureBox With {.Image = img, .Radius = 20, .Size = New Size(100, 100), .SizeMode = PictureBoxSizeMode.StretchImage, .BackColor = Color.White}
        Using f = UI.Show(p)
            Dim shot = UI.Snap(p)
            Assert.True(UI.Near(shot.GetPixel(50, 50), Color.Red))
            ' (1,1) lies in the cut radius-20 corner, while (50,1) midway along the top edge stays
            ' red.
            Assert.False(UI.Near(shot.GetPixel(1, 1), Color.Red, 40), shot.GetPixel(1, 1).ToString())
            Assert.True(UI.Near(shot.GetPixel(50, 1), Color.Red))
        End Using
    End Sub

    <Fact>
    Public Sub GunaTransfarantPictureBox_PaintsTheSiblingBehindItTinted()
        Dim behind As New Panel With {.BackColor = Color.Red, .Size = New Size(100, 100)}
        Dim p As New GunaTransfarantPictureBox With {.Size = New Size(60, 60), .Location = New Point(20, 20), .BaseColor = Color.Black, .BaseDepth = 128}
        Using f = UI.Show(p, behind)
            Dim c = UI.Snap(p).GetPixel(30, 30)
            ' A black tint at BaseDepth 128 over red 255 gives 255 × (255 − 128) / 255 = 127,
            ' checked within 6.
            Assert.True(UI.Near(c, Color.FromArgb(127, 0, 0), 6), c.ToString())
        End Using
    End Sub
End Class
