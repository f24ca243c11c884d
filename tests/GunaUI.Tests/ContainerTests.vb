''' <summary>
''' Shows each container control on a form, snaps it, and checks pixels at chosen coordinates:
''' background fill, edge lines, gradient corners, rounded corners, and a group box's caption band
''' and border. Colour checks go through UI.Near, with wider tolerances where blending or
''' anti-aliasing shifts values. Two tests also shrink a panel to zero height to show that the
''' painting path still runs.
''' </summary>
Public Class ContainerTests
    <Fact>
    Public Sub GunaPanel_HoldsControlsInItsBackColor()
        Dim p As New GunaPanel With {.BackColor = Color.Red, .Size = New Size(80, 60)}
        p.Controls.Add(New Button With {.Text = "in"})
        Using f = UI.Show(p)
            ' (78,58) is two pixels in from the bottom-right corner of the 80x60 panel, away from
            ' the button at its default top-left location.
            Assert.True(UI.Near(UI.Snap(p).GetPixel(78, 58), Color.Red))
            Assert.Equal(p, p.Controls(0).Parent)
        End Using
    End Sub

    <Fact>
    Public Sub GunaLinePanel_DrawsItsEdgeLines()
        Dim p As New GunaLinePanel With {.BackColor = Color.White, .LineColor = Color.Red, .LineLeft = 3, .LineBottom = 2, .Size = New Size(80, 60)}
        Using f = UI.Show(p)
            Dim shot = UI.Snap(p)
            ' LineLeft 3 covers columns 0 to 2, so column 2 is red and column 3 white. LineBottom
            ' 2 covers rows 58 and 59, and row 1 stays white because the test sets no top line.
            Assert.True(UI.Near(shot.GetPixel(2, 20), Color.Red))
            Assert.True(UI.Near(shot.GetPixel(3, 20), Color.White))
            Assert.True(UI.Near(shot.GetPixel(40, 58), Color.Red))
            Assert.True(UI.Near(shot.GetPixel(40, 1), Color.White))
        End Using
    End Sub

    <Fact>
    Public Sub GunaGradientPanel_BlendsItsFourColours()
        Dim p As New GunaGradientPanel With {.GradientColor1 = Color.Red, .GradientColor2 = Color.Blue, .GradientColor3 = Color.Black, .GradientColor4 = Color.Lime, .Quality = 100, .Size = New Size(100, 100)}
        Using f = UI.Show(p)
            Dim shot = UI.Snap(p)
            ' Colour 1 blends to 4 across, colour 3 to 2 down, and the two are averaged.
            Assert.True(UI.Near(shot.GetPixel(0, 0), GraphicsHelper.AddColor(Color.Red, Color.Black), 3), shot.GetPixel(0, 0).ToString())
            ' The expected bottom-right colour averages values just short of pure lime and pure
            ' blue, with a tolerance of 6.
            Assert.True(UI.Near(shot.GetPixel(99, 99), GraphicsHelper.AddColor(Color.FromArgb(3, 250, 0), Color.FromArgb(0, 0, 250)), 6), shot.GetPixel(99, 99).ToString())
            ' Collapsed to no height, it makes its gradient 1 px tall.
            p.Height = 0
            ' Setting Height rebuilds BackgroundImage at once; the check runs with no pump in
            ' between.
            Assert.Equal(1, p.BackgroundImage.Height)
        End Using
    End Sub

    <Fact>
    Public Sub GunaGradient2Panel_DrawsItsTwoColourGradientRounded()
        Dim p As New GunaGradient2Panel With {.GradientColor1 = Color.Blue, .GradientColor2 = Color.Red, .Radius = 10, .BackColor = Color.White, .Size = New Size(100, 60)}
        Using f = UI.Show(p)
            Dim shot = UI.Snap(p)
            ' Reads the red channel along row 30, the vertical middle of the 60 px panel.
            Dim redAt = Function(x As Integer) CInt(shot.GetPixel(x, 30).R)
            ' The gradient runs to the right edge, its border included, without starting over.
            Assert.True(redAt(5) < redAt(50) AndAlso redAt(50) < redAt(94) AndAlso redAt(94) <= redAt(99), redAt(5) & " " & redAt(50) & " " & redAt(94) & " " & redAt(99))
            ' (0,0) lies outside the radius-10 corner and shows the white BackColor; a tolerance
            ' of 30 allows for anti-aliasing.
            Assert.True(UI.Near(shot.GetPixel(0, 0), Color.White, 30), shot.GetPixel(0, 0).ToString())
            ' Square and collapsed to no height, it still paints.
            p.Radius = 0
            p.Height = 0
            Using b As New Bitmap(100, 1), g = Graphics.FromImage(b)
                ' OnPaintBackground is invoked by reflection onto a 100x1 bitmap, and the test
                ' only requires that painting a square panel of zero height raises nothing.
                p.GetType().GetMethod("OnPaintBackground", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(p, {New PaintEventArgs(g, p.ClientRectangle)})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GunaGroupBox_DrawsCaptionBandAndBorder()
        Dim g As New GunaGroupBox With {.Text = "Caption", .BaseColor = Color.White, .LineColor = Color.Gainsboro, .LineTop = 30, .BorderColor = Color.Red, .BorderSize = 2, .ForeColor = Color.Black, .Size = New Size(160, 100)}
        Using f = UI.Show(g)
            Dim shot = UI.Snap(g)
            ' BorderSize 2 in red covers (0,60) on the left edge and (80,99) on the bottom row.
            ' (150,20) lies within LineTop 30, the Gainsboro caption band, and (80,60) lies in the
            ' white body.
            Assert.True(UI.Near(shot.GetPixel(0, 60), Color.Red))
            Assert.True(UI.Near(shot.GetPixel(80, 99), Color.Red))
            Assert.True(UI.Near(shot.GetPixel(150, 20), Color.Gainsboro))
            Assert.True(UI.Near(shot.GetPixel(80, 60), Color.White))
            ' The caption area is cut out and must hold more than 20 near-black pixels, so the
            ' text is drawn in ForeColor.
            Dim caption = shot.Clone(New Rectangle(2, 2, 80, 26), Imaging.PixelFormat.Format32bppArgb)
            Assert.True(UI.Count(caption, Color.Black, 80) > 20)
        End Using
    End Sub
End Class
