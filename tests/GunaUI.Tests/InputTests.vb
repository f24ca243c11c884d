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
    <Fact>
    Public Sub GunaDateTimePicker_CalendarIconTakesForeColor()
        Dim d As New GunaDateTimePicker With {.ForeColor = Color.Red}
        Using f = UI.Show(d)
            Dim icon As New Rectangle(0, 0, 40, d.Height)
            Dim red = Function() UI.Count(UI.Snap(d).Clone(icon, Imaging.PixelFormat.Format32bppArgb), Color.Red)
            Assert.True(red() >= 30, red().ToString())
            d.ForeColor = Color.Blue
            d.Refresh()
            Assert.Equal(0, red())
        End Using
    End Sub

    <Fact>
    Public Sub GunaComboBox_ItemsDrawnAndSelectionChangesIndex()
        Dim c As New GunaComboBox With {.Width = 160}
        c.Items.AddRange({"First", "Second"})
        Dim changes As Integer = 0
        AddHandler c.SelectedIndexChanged, Sub() changes += 1
        Using f = UI.Show(c)
            Dim empty = UI.Count(UI.Snap(c), c.ForeColor, 60)
            c.SelectedIndex = 1
            Assert.Equal(1, changes)
            Assert.True(UI.Count(UI.Snap(c), c.ForeColor, 60) > empty + 10)
            Using item As New Bitmap(160, 24), g = Graphics.FromImage(item)
                c.GetType().GetMethod("OnDrawItem", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {New DrawItemEventArgs(g, c.Font, New Rectangle(0, 0, 160, 24), 0, DrawItemState.Selected)})
                Assert.True(UI.Count(item, Color.FromArgb(100, 88, 255)) > 500)
            End Using
        End Using
    End Sub
End Class
