''' <summary>
''' Drives the library's buttons and control boxes on shown forms and reads their screenshots pixel
''' by pixel, covering hover fades, press ripples, disabled dimming, gradients, text placement,
''' image swaps and DialogResult. Each test gives the control colours far apart, such as blue base
''' and red hover, so a sampled pixel shows which state is painted. HoverFadesAndRippleEnds is the
''' shared hover-and-press sequence, and ChoiceTests reuses it for the advance buttons. Anything
''' animated is checked through UI.WaitFor rather than at once, and each failure message carries the
''' colour that was seen.
''' </summary>
Public Class ButtonTests
    ''' <summary>
    ''' Hovering fades the sampled pixel from the base colour to the hover colour and leaving fades
    ''' it back; a press shows a ripple at the pressed point that ends by itself.
    ''' </summary>
    Friend Shared Sub HoverFadesAndRippleEnds(c As Control, sample As Point, baseColor As Color, hoverColor As Color, Optional rippleCount As Func(Of Integer) = Nothing)
        Using f = UI.Show(c)
            ' A new snapshot is taken on every call, so each wait below sees the latest paint
            ' rather than the first one.
            Dim px = Function() UI.Snap(c).GetPixel(sample.X, sample.Y)
            Assert.True(UI.Near(px(), baseColor), "base " & px().ToString())
            UI.Enter(c)
            Assert.True(UI.WaitFor(Function() UI.Near(px(), hoverColor)), "hover " & px().ToString())
            UI.Leave(c)
            Assert.True(UI.WaitFor(Function() UI.Near(px(), baseColor)), "back " & px().ToString())
            ' The press is made at the sampled point so the ripple shows where the pixel is read.
            ' The pointer then leaves so the hover colour cannot hide the ripple's return to the
            ' base colour.
            UI.Down(c, sample.X, sample.Y)
            UI.Up(c, sample.X, sample.Y)
            UI.Leave(c)
            ' One press adds exactly one ripple, counted straight after the click and before it
            ' can finish.
            If rippleCount IsNot Nothing Then Assert.Equal(1, rippleCount())
            ' The tight tolerance of 3 means even a faint ripple counts as a change. The next wait
            ' needs the pixel back within 3 of the base colour.
            Assert.True(UI.WaitFor(Function() Not UI.Near(px(), baseColor, 3)), "ripple " & px().ToString())
            Assert.True(UI.WaitFor(Function() UI.Near(px(), baseColor, 3)), "ripple ends " & px().ToString())
            ' A finished ripple is removed from its manager, so the count returns to 0.
            If rippleCount IsNot Nothing Then Assert.True(UI.WaitFor(Function() rippleCount() = 0))
        End Using
    End Sub

    <Fact>
    Public Sub GunaCircleButton_HoverFadesAndRippleEnds()
        ' Empty text and no image leave only the base fill at the sampled point.
        HoverFadesAndRippleEnds(New GunaCircleButton With {.Animated = True, .Text = "", .Image = Nothing, .BaseColor = Color.Blue, .OnHoverBaseColor = Color.Red},
                                New Point(60, 30), Color.Blue, Color.Red)
    End Sub

    <Fact>
    Public Sub GunaGradientCircleButton_HoverFadesAndRippleEnds()
        HoverFadesAndRippleEnds(New GunaGradientCircleButton With {.Animated = True, .Text = "", .Image = Nothing, .BaseColor1 = Color.Blue, .BaseColor2 = Color.Blue, .OnHoverBaseColor1 = Color.Red, .OnHoverBaseColor2 = Color.Red},
                                New Point(60, 30), Color.Blue, Color.Red)
    End Sub
    <Fact>
    Public Sub GunaButton_DefaultImageHoverFadeRippleAndSpeedSetLater()
        ' Image is left at its default here, so the default glyph is painted and counted below.
        Dim b As New GunaButton With {.Animated = True, .Text = "", .BaseColor = Color.Blue, .OnHoverBaseColor = Color.Red, .Size = New Size(160, 42)}
        ' The default profile glyph is drawn white at the image's place on the left.
        Assert.True(UI.Count(UI.Snap(b), Color.White) > 20)
        ' The speed is set after construction, and the hover manager's Increment must take the new
        ' value, 0.5.
        b.AnimationHoverSpeed = 0.5F
        Assert.Equal(0.5, b.OnHoverAnimationManager.Increment, 5)
        ' x = 120 of the 160-wide button lies to the right of the glyph on the left, where only
        ' the base fill is painted.
        HoverFadesAndRippleEnds(b, New Point(120, 20), Color.Blue, Color.Red, Function() b.AnimationManager.GetAnimationCount())
    End Sub

    <Fact>
    Public Sub GunaGradientButton_HoverFadesAndRippleEnds()
        Dim b As New GunaGradientButton With {.Animated = True, .Text = "", .Image = Nothing, .BaseColor1 = Color.Blue, .BaseColor2 = Color.Blue, .OnHoverBaseColor1 = Color.Red, .OnHoverBaseColor2 = Color.Red}
        HoverFadesAndRippleEnds(b, New Point(60, 20), Color.Blue, Color.Red, Function() b.AnimationManager.GetAnimationCount())
    End Sub

    <Fact>
    Public Sub GunaTileButton_DefaultImageHoverFadeAndRipple()
        Dim b As New GunaTileButton With {.Animated = True, .Text = "", .BaseColor = Color.Blue, .OnHoverBaseColor = Color.Red, .Size = New Size(100, 100)}
        Assert.True(UI.Count(UI.Snap(b), Color.White) > 200)
        HoverFadesAndRippleEnds(b, New Point(5, 90), Color.Blue, Color.Red, Function() b.AnimationManager.GetAnimationCount())
    End Sub

    <Fact>
    Public Sub GunaGradientTileButton_HoverFadesAndRippleEnds()
        Dim b As New GunaGradientTileButton With {.Animated = True, .Text = "", .Image = Nothing, .BaseColor1 = Color.Blue, .BaseColor2 = Color.Blue, .OnHoverBaseColor1 = Color.Red, .OnHoverBaseColor2 = Color.Red, .Size = New Size(100, 100)}
        HoverFadesAndRippleEnds(b, New Point(50, 50), Color.Blue, Color.Red, Function() b.AnimationManager.GetAnimationCount())
    End Sub
    <Fact>
    Public Sub GunaControlBox_IconsInIconColorAndBoxesCloseMaximizeMinimize()
        ' The back colour is black in both states, so hovering changes only the icon, from red to
        ' lime.
        Dim close As New GunaControlBox With {.IconColor = Color.Red, .OnHoverIconColor = Color.Lime, .BackColor = Color.Black, .OnHoverBackColor = Color.Black}
        Dim max As New GunaControlBox With {.ControlBoxType = FormControlBoxType.MaximizeBox, .Left = 50, .IconColor = Color.Red, .BackColor = Color.Black}
        Dim min As New GunaControlBox With {.ControlBoxType = FormControlBoxType.MinimizeBox, .Left = 100, .IconColor = Color.Red, .BackColor = Color.Black}
        Using f = UI.Show(close, max, min)
            Assert.True(UI.Count(UI.Snap(close), Color.Red) >= 16)
            UI.Enter(close)
            ' No red pixels remain on hover, so the hover icon colour replaces the icon colour
            ' rather than blending with it.
            Assert.Equal(0, UI.Count(UI.Snap(close), Color.Red))
            Assert.True(UI.Count(UI.Snap(close), Color.Lime) >= 16)
            ' Mono does not read the maximized state back from the window manager, so the
            ' maximize is seen by the form filling the screen.
            UI.Click(max)
            Assert.True(UI.WaitFor(Function() f.Width >= Screen.PrimaryScreen.Bounds.Width))
            UI.Click(min)
            Assert.True(UI.WaitFor(Function() f.WindowState = FormWindowState.Minimized))
            f.WindowState = FormWindowState.Normal
            UI.Click(close)
            ' A form that was disposed or only hidden both count as closed.
            Assert.True(f.IsDisposed OrElse Not f.Visible)
        End Using
    End Sub
    <Fact>
    Public Sub DialogResult_OfEachButtonClosesTheModalDialogAndADisabledOneIsNotClicked()
        ' Each factory is called twice, once for a disabled instance and once for the dialog's
        ' button, so the two checks never share a control.
        Dim makers As New List(Of Func(Of IButtonControl)) From {
            Function() New GunaButton(), Function() New GunaAdvenceButton(), Function() New GunaTileButton(),
            Function() New GunaAdvenceTileButton(), Function() New GunaGradientButton(), Function() New GunaGradientTileButton(),
            Function() New GunaCircleButton(), Function() New GunaGradientCircleButton(), Function() New GunaImageButton()}
        For Each make In makers
            Dim off = make(), clicks As Integer = 0
            AddHandler CType(off, Control).Click, Sub() clicks += 1
            ' PerformClick on a disabled button must not raise Click.
            CType(off, Control).Enabled = False
            off.PerformClick()
            Assert.Equal(0, clicks)
            Dim b = make()
            b.DialogResult = DialogResult.OK
            Using d As New Form
                d.Controls.Add(CType(b, Control))
                ' ShowDialog blocks until the dialog closes, so the click comes from a timer
                ' started once the dialog is shown.
                Dim t As New Timer With {.Interval = 50}
                AddHandler t.Tick, Sub()
                                       t.Stop()
                                       UI.Click(CType(b, Control))
                                   End Sub
                AddHandler d.Shown, Sub() t.Start()
                ' This timer closes the dialog after 3 s if the button did not. A plain Close ends
                ' the dialog with Cancel, so that test fails instead of hanging.
                Dim closer As New Timer With {.Interval = 3000}
                AddHandler closer.Tick, Sub()
                                            closer.Stop()
                                            d.Close()
                                        End Sub
                closer.Start()
                Assert.Equal(DialogResult.OK, d.ShowDialog())
                closer.Stop()
            End Using
        Next
    End Sub

    <Fact>
    Public Sub GunaGradientCircleButton_GradientRunsAcrossWithoutSeamAndDimsOnlyWhenDisabled()
        Dim b As New GunaGradientCircleButton With {.Text = "", .Image = Nothing, .BaseColor1 = Color.Blue, .BaseColor2 = Color.Red, .GradientMode = Drawing2D.LinearGradientMode.Horizontal}
        Using f = UI.Show(b)
            Dim row = UI.Snap(b)
            ' The row is read at mid-height. A horizontal blue-to-red gradient raises red from
            ' left to right, so the strict rise at x = 20, 60 and 100 shows no seam or reversal.
            Dim redAt = Function(x As Integer) CInt(row.GetPixel(x, b.Height \ 2).R)
            Assert.True(redAt(20) < redAt(60) AndAlso redAt(60) < redAt(100), redAt(20) & " " & redAt(60) & " " & redAt(100))
        End Using
        ToggleTests.DimmedOnlyWhenDisabled(New GunaGradientCircleButton With {.Text = "", .Image = Nothing, .BaseColor1 = Color.Lime, .BaseColor2 = Color.Lime}, New Point(60, 30), Color.Lime)
    End Sub

    <Fact>
    Public Sub GunaControlBox_AnimatedHoverFadesInAndOutAndPressTints()
        ' The pressed colour is black, so a press pulls the red hover fill's red channel down.
        Dim box As New GunaControlBox With {.Animated = True, .BackColor = Color.Blue, .OnHoverBackColor = Color.Red, .OnPressedColor = Color.Black, .CustomClick = True}
        Using f = UI.Show(box)
            Dim px = Function() UI.Snap(box).GetPixel(5, 5)
            UI.Enter(box)
            Assert.True(UI.WaitFor(Function() UI.Near(px(), Color.Red)), px().ToString())
            UI.Down(box)
            ' The pressed tint is checked at once, without waiting for any animation.
            Assert.True(px().R < 200, px().ToString())
            UI.Up(box)
            UI.Leave(box)
            Assert.True(UI.WaitFor(Function() UI.Near(px(), Color.Blue)), px().ToString())
        End Using
    End Sub

    <Fact>
    Public Sub GunaControlBox_DefaultHoverKeepsTheIconVisible()
        ' Only the back colours are set, so the icon keeps its default colour, and the count
        ' expects that to be white on hover.
        Dim box As New GunaControlBox With {.BackColor = Color.Black, .OnHoverBackColor = Color.Black}
        Using f = UI.Show(box)
            UI.Enter(box)
            Assert.True(UI.Count(UI.Snap(box), Color.White) >= 16)
        End Using
    End Sub

    <Fact>
    Public Sub GunaGradientButton_SideAlignedTextStaysVerticallyCentred()
        Dim b As New GunaGradientButton With {.Text = "Text", .Image = Nothing, .TextAlign = HorizontalAlignment.Left, .BaseColor1 = Color.Black, .BaseColor2 = Color.Black, .ForeColor = Color.White, .Size = New Size(160, 60)}
        Using f = UI.Show(b)
            Dim shot = UI.Snap(b)
            ' The scan keeps the bounding box of the bright pixels: the first and last rows that
            ' hold any, and the leftmost column.
            Dim top As Integer = -1, bottom As Integer = -1, left As Integer = b.Width
            For y = 0 To b.Height - 1
                For x = 0 To b.Width - 1
                    ' Against the black fill, a red channel above 128 marks a pixel of the white
                    ' text.
                    If shot.GetPixel(x, y).R > 128 Then
                        If top < 0 Then top = y
                        bottom = y
                        left = Math.Min(left, x)
                    End If
                Next
            Next
            ' The text's vertical centre must lie within 6 pixels of 30, the middle of the 60-high
            ' button.
            Assert.InRange((top + bottom) \ 2, 24, 36)
            ' Left-aligned text must start within the first 40 of the 160 pixels.
            Assert.True(left < 40, left.ToString())
        End Using
    End Sub
    ''' <summary>
    ''' A solid square whose colour identifies which image is painted. The default size of 20
    ''' matches the ImageSize used below.
    ''' </summary>
    Private Shared Function Filled(c As Color, Optional size As Integer = 20) As Bitmap
        Dim b As New Bitmap(size, size)
        Using g = Graphics.FromImage(b)
            g.Clear(c)
        End Using
        Return b
    End Function

    <Fact>
    Public Sub GunaImageButton_HoverShowsOnHoverImageAtItsOffsetClickAndGreyWhenDisabled()
        ' The hover image is shifted 5 pixels to the right of where the normal image sits, over a
        ' white background.
        Dim b As New GunaImageButton With {.Size = New Size(40, 40), .ImageSize = New Size(20, 20), .Image = Filled(Color.Blue), .OnHoverImage = Filled(Color.Red), .OnHoverImageOffset = New Point(5, 0), .BackColor = Color.White}
        Dim clicks As Integer = 0, paints As Integer = 0
        AddHandler b.Click, Sub() clicks += 1
        AddHandler b.Paint, Sub() paints += 1
        Using f = UI.Show(b)
            ' x = 12 lies inside the normal image.
            Assert.True(UI.Near(UI.Snap(b).GetPixel(12, 20), Color.Blue))
            paints = 0
            UI.Enter(b)
            UI.Pump()
            ' A Paint event must follow the pointer entering before the snapshot is trusted.
            Assert.True(paints > 0)
            Dim shot = UI.Snap(b)
            ' With the 5-pixel offset, x = 16 falls inside the red hover image, while x = 12 is
            ' now past its left edge and shows the white background.
            Assert.True(UI.Near(shot.GetPixel(16, 20), Color.Red))
            Assert.True(UI.Near(shot.GetPixel(12, 20), Color.White))
            UI.Click(b)
            Assert.Equal(1, clicks)
            UI.Leave(b)
            b.Enabled = False
            ' The centre pixel of the disabled button must be neither near blue nor strongly
            ' tinted: its channels lie within 40 to 60 of each other, which reads as grey.
            Dim grey = UI.Snap(b).GetPixel(20, 20)
            Assert.False(UI.Near(grey, Color.Blue, 40), grey.ToString())
            Assert.True(Math.Abs(CInt(grey.R) - grey.G) < 40 AndAlso Math.Abs(CInt(grey.G) - grey.B) < 60, grey.ToString())
        End Using
    End Sub
End Class
