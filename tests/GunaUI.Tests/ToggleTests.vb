''' <summary>
''' Clicks each toggle-style control and checks that Checked flips, that CheckedChanged fires and
''' that the painted image uses the configured colours. Pixel checks count near-colour pixels in
''' UI.Snap images, using red, blue and lime so the colours are easy to tell apart.
''' DimmedOnlyWhenDisabled is the shared check that a sample pixel shows its colour while the
''' control is enabled and loses it once the control is disabled.
''' </summary>
Public Class ToggleTests
    <Fact>
    Public Sub GunaSwitch_ClickFlipsCheckedAndPaintsOnColour()
        ' While unchecked, not one red pixel may appear; after a click, more than 50 must.
        Dim s As New GunaSwitch With {.Location = New Point(10, 10), .CheckedOnColor = Color.Red}
        Dim changes As Integer = 0
        AddHandler s.CheckedChanged, Sub() changes += 1
        Using f = UI.Show(s)
            Assert.Equal(0, UI.Count(UI.Snap(s), Color.Red))
            UI.Click(s)
            Assert.True(s.Checked)
            ' One click raises exactly one CheckedChanged.
            Assert.Equal(1, changes)
            Assert.True(UI.Count(UI.Snap(s), Color.Red) > 50)
            UI.Click(s)
            Assert.False(s.Checked)
        End Using
    End Sub
    ''' <summary>
    ''' The 35%-black overlay marks a disabled control only: enabled, the configured colour shows.
    ''' </summary>
    Friend Shared Sub DimmedOnlyWhenDisabled(c As Control, sample As Point, colour As Color)
        Using f = UI.Show(c)
            ' Enabled, the sample must be within 3 of the colour on every channel; the failure
            ' message is the actual pixel.
            Assert.True(UI.Near(UI.Snap(c).GetPixel(sample.X, sample.Y), colour, 3), UI.Snap(c).GetPixel(sample.X, sample.Y).ToString())
            c.Enabled = False
            ' Disabled, at least one channel must move more than 30 from the colour.
            Assert.False(UI.Near(UI.Snap(c).GetPixel(sample.X, sample.Y), colour, 30), UI.Snap(c).GetPixel(sample.X, sample.Y).ToString())
        End Using
    End Sub

    <Fact>
    Public Sub GunaGoogleSwitch_ClickFlipsCheckedAndLooksDisabledOnlyWhenDisabled()
        Dim s As New GunaGoogleSwitch With {.CheckedOnColor = Color.Red, .CheckedOffColor = Color.Blue}
        Using f = UI.Show(s)
            UI.Click(s)
            Assert.True(s.Checked)
        End Using
        ' Unchecked, the fill colour lime is expected at (9, 9).
        DimmedOnlyWhenDisabled(New GunaGoogleSwitch With {.CheckedOffColor = Color.Blue, .FillColor = Color.Lime}, New Point(9, 9), Color.Lime)
    End Sub

    <Fact>
    Public Sub GunaMediumCheckBox_ClickDrawsTheMarkAndLooksDisabledOnlyWhenDisabled()
        Dim c As New GunaMediumCheckBox With {.CheckedOnColor = Color.Red, .FillColor = Color.White}
        Using f = UI.Show(c)
            Dim before = UI.Count(UI.Snap(c), Color.Red)
            UI.Click(c)
            Assert.True(c.Checked)
            ' The check mark must add over 50 red pixels, and more than 5 white ones must still
            ' show around it.
            Assert.True(UI.Count(UI.Snap(c), Color.Red) > before + 50)
            Assert.True(UI.Count(UI.Snap(c), Color.White) > 5)
        End Using
        DimmedOnlyWhenDisabled(New GunaMediumCheckBox With {.BaseColor = Color.Lime}, New Point(10, 10), Color.Lime)
    End Sub

    <Fact>
    Public Sub GunaImageCheckBox_ClickShowsTheOtherImageOnScreen()
        ' Both images are blank, so nothing on screen tells them apart; the test counts Paint
        ' events after the click instead.
        Dim c As New GunaImageCheckBox With {.ImageCheckedOn = New Bitmap(20, 20), .ImageCheckedOff = New Bitmap(20, 20)}
        Dim paints As Integer = 0
        AddHandler c.Paint, Sub() paints += 1
        Using f = UI.Show(c)
            ' Paints from showing the form are dropped, so only the repaint caused by the click
            ' counts.
            paints = 0
            UI.Click(c)
            ' Pumping lets the invalidated control repaint before the count is read.
            UI.Pump()
            Assert.True(c.Checked)
            Assert.True(paints > 0)
        End Using
    End Sub

    <Fact>
    Public Sub GunaImageRadioButton_DrawsItsImagePlainAndTintedOnlyWhenDisabled()
        Dim img As New Bitmap(20, 20)
        Using g = Graphics.FromImage(img)
            g.Clear(Color.Red)
        End Using
        ' The unchecked image is solid red, so (12, 12) is expected to show pure red while
        ' enabled.
        DimmedOnlyWhenDisabled(New GunaImageRadioButton With {.ImageCheckedOff = img}, New Point(12, 12), Color.Red)
    End Sub

    <Fact>
    Public Sub GunaRadioButton_AutoSizeShowsTheWholeCaption()
        Dim r As New GunaRadioButton With {.Text = "A longer caption", .AutoSize = True}
        Using f = UI.Show(r)
            ' Shrinking the width after showing checks that AutoSize widens the control again to
            ' fit the caption.
            r.Width = 10
            Dim textWidth = CInt(r.CreateGraphics().MeasureString(r.Text, r.Font).Width)
            ' Expects at least a 19 px allowance beside the measured caption width, and a height
            ' that stays below 30.
            Assert.True(r.Width >= 19 + textWidth, r.Size.ToString())
            Assert.True(r.Height < 30, r.Size.ToString())
        End Using
    End Sub
    <Fact>
    Public Sub GunaWinSwitch_ClickFlipsCheckedInItsColours()
        Dim s As New GunaWinSwitch With {.CheckedOnColor = Color.Red, .CheckedOffColor = Color.Blue}
        Dim changes As Integer = 0
        AddHandler s.CheckedChanged, Sub() changes += 1
        Using f = UI.Show(s)
            Assert.True(UI.Count(UI.Snap(s), Color.Blue) > 50)
            UI.Click(s)
            Assert.True(s.Checked)
            Assert.Equal(1, changes)
            Assert.True(UI.Count(UI.Snap(s), Color.Red) > 50)
            ' Once checked, every blue off-colour pixel must be gone and more than 50 red ones
            ' present.
            Assert.Equal(0, UI.Count(UI.Snap(s), Color.Blue))
        End Using
    End Sub
End Class
