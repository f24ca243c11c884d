Public Class ToggleTests
    <Fact>
    Public Sub GunaSwitch_ClickFlipsCheckedAndPaintsOnColour()
        Dim s As New GunaSwitch With {.Location = New Point(10, 10), .CheckedOnColor = Color.Red}
        Dim changes As Integer = 0
        AddHandler s.CheckedChanged, Sub() changes += 1
        Using f = UI.Show(s)
            Assert.Equal(0, UI.Count(UI.Snap(s), Color.Red))
            UI.Click(s)
            Assert.True(s.Checked)
            Assert.Equal(1, changes)
            Assert.True(UI.Count(UI.Snap(s), Color.Red) > 50)
            UI.Click(s)
            Assert.False(s.Checked)
        End Using
    End Sub
End Class
