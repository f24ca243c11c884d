Public Class DisplayTests
    <Fact>
    Public Sub GunaWinCircleProgressIndicator_SpinsInProgressColorAndPausesWhenDisabled()
        Dim p As New GunaWinCircleProgressIndicator With {.ProgressColor = Color.Red}
        Using f = UI.Show(p)
            Dim first = UI.Snap(p)
            Assert.True(UI.Count(first, Color.Red, 40) > 30)
            Assert.Equal(0, UI.Count(first, Color.Black, 40))
            Dim moved = Function()
                            Dim now = UI.Snap(p)
                            For y = 0 To now.Height - 1 Step 2
                                For x = 0 To now.Width - 1 Step 2
                                    If now.GetPixel(x, y) <> first.GetPixel(x, y) Then Return True
                                Next
                            Next
                            Return False
                        End Function
            Assert.True(UI.WaitFor(moved, 2))
            p.Enabled = False
            first = UI.Snap(p)
            UI.Pump(300)
            Assert.False(moved())
        End Using
    End Sub
    <Fact>
    Public Sub GunaDataGridView_EveryPresetThemePaintsItsOwnColours()
        Dim g As New GunaDataGridView With {.Size = New Size(200, 150)}
        g.Columns.Add("A", "A")
        For i = 1 To 4
            g.Rows.Add("")
        Next
        Dim seen As New HashSet(Of String)
        Using f = UI.Show(g)
            For Each theme As GunaDataGridViewPresetThemes In [Enum].GetValues(GetType(GunaDataGridViewPresetThemes))
                g.Theme = theme
                Dim shot = UI.Snap(g)
                Dim rowY = Function(r As Integer) g.GetRowDisplayRectangle(r, False).Top + 4
                Assert.True(UI.Near(shot.GetPixel(150, 4), g.ColumnHeadersDefaultCellStyle.BackColor, 2), theme.ToString())
                Assert.True(UI.Near(shot.GetPixel(150, rowY(2)), g.DefaultCellStyle.BackColor, 2), theme.ToString())
                Assert.True(UI.Near(shot.GetPixel(150, rowY(3)), g.AlternatingRowsDefaultCellStyle.BackColor, 2), theme.ToString())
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
            Dim at = Function(deg As Double) UI.Snap(g).GetPixel(CInt(cx + r * Math.Cos(deg * Math.PI / 180)), CInt(cy + r * Math.Sin(deg * Math.PI / 180)))
            g.Value = 50
            Assert.Equal(1, changes)
            Assert.False(UI.Near(at(190), Color.Silver), at(190).ToString())
            Assert.True(UI.Near(at(300), Color.Silver), at(300).ToString())
            g.Value = 100
            Assert.True(UI.Near(at(350), Color.Red, 40), at(350).ToString())
            Assert.True(UI.Near(at(190), Color.Blue, 40), at(190).ToString())
            ' Solid: the one colour between the two at the current percent.
            g.ColorStyle = ColorStyle.Solid
            g.Value = 50
            Assert.True(UI.Near(at(190), Color.FromArgb(128, 0, 128), 3), at(190).ToString())
            g.Value = 0
            Assert.True(UI.Near(at(190), Color.Silver), at(190).ToString())
        End Using
    End Sub

    <Fact>
    Public Sub GraphicsHelper_ShadowFormFollowsItsForm()
        Using f = UI.Show()
            GraphicsHelper.ShadowForm(f)
            Dim shadow = Application.OpenForms.OfType(Of ShadowForm)().Single()
            Assert.False(shadow.ShowInTaskbar)
            Assert.Equal(FormBorderStyle.None, shadow.FormBorderStyle)
            Assert.True(shadow.Visible)
            Assert.True(shadow.Bounds.Contains(f.Bounds) AndAlso shadow.Bounds <> f.Bounds)
            f.Bounds = New Rectangle(50, 60, 300, 200)
            UI.Pump()
            Assert.True(shadow.Bounds.Contains(f.Bounds) AndAlso shadow.Width < 330)
            f.Hide()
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
            Assert.IsType(Of GunaToolStripProfessionalRenderer)(m.Renderer)
            m.Show(f, New Point(10, 10))
            UI.Pump()
            Assert.True(m.Visible)
            m.Items(1).Select()
            Dim shot = UI.Snap(m)
            Dim itemBounds = m.Items(1).Bounds
            Assert.True(UI.Near(shot.GetPixel(itemBounds.Right - 4, itemBounds.Top + 2), Color.FromArgb(100, 88, 255), 3))
            Assert.True(UI.Near(shot.GetPixel(m.Items(0).Bounds.Right - 4, m.Items(0).Bounds.Top + 2), m.BackColor, 3))
            m.Items(1).PerformClick()
            Assert.Equal("Second", clicked)
            m.Close()
        End Using
    End Sub
    <Fact>
    Public Sub GunaLabel_AndGunaLinkLabel_PaintWithTheirTextRenderingHint()
        ' libgdiplus draws all hints alike, so the hint is read from the Graphics the label
        ' paints its text with.
        Dim labels As New List(Of Label) From {
            New GunaLabel With {.Text = "Hint", .TextRenderingHint = DrawingTextRenderingHint.SingleBitPerPixel},
            New GunaLinkLabel With {.Text = "Hint", .TextRenderingHint = DrawingTextRenderingHint.SingleBitPerPixel}}
        For Each l In labels
            Using f = UI.Show(l), b As New Bitmap(l.Width, l.Height), g = Graphics.FromImage(b)
                l.GetType().GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(l, {New PaintEventArgs(g, l.ClientRectangle)})
                Assert.Equal(Drawing.Text.TextRenderingHint.SingleBitPerPixel, g.TextRenderingHint)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub GunaImageReplaceColor_ValueFollowsImageNewColorAndOldColor()
        Dim img As New Bitmap(4, 4)
        Using g = Graphics.FromImage(img)
            g.Clear(Color.Black)
        End Using
        Dim r As New GunaImageReplaceColor With {.Image = img, .NewColor = Color.Red, .OldColor = Color.Black}
        Assert.Equal(Color.Red.ToArgb(), CType(r.Value, Bitmap).GetPixel(1, 1).ToArgb())
        r.NewColor = Color.Blue
        Assert.Equal(Color.Blue.ToArgb(), CType(r.Value, Bitmap).GetPixel(1, 1).ToArgb())
        r.OldColor = Color.White
        Assert.Equal(Color.Black.ToArgb(), CType(r.Value, Bitmap).GetPixel(1, 1).ToArgb())
    End Sub
End Class
