Public Class InputTests
    <Fact>
    Public Sub GunaLineTextBox_LineGrowsOnFocusWhenAnimated()
        Dim t As New GunaLineTextBox With {.Animated = True, .LineColor = Color.Gray, .FocusedLineColor = Color.Red, .Location = New Point(10, 10)}
        Dim other As New TextBox With {.Location = New Point(10, 60)}
        Using f = UI.Show(t, other)
            f.Activate()
            t.Focus()
            Dim line = Function() UI.Snap(t).GetPixel(t.Width \ 2, t.Height - 1)
            Assert.True(UI.WaitFor(Function() UI.Near(line(), Color.Red)), line().ToString())
            other.Focus()
            Assert.True(UI.WaitFor(Function() UI.Near(line(), Color.Gray)), line().ToString())
        End Using
    End Sub
End Class
