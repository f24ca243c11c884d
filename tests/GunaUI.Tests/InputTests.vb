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
    <Fact>
    Public Sub GunaComboBox_LooksDisabledOnlyWhenDisabled()
        ToggleTests.DimmedOnlyWhenDisabled(New GunaComboBox With {.BaseColor = Color.Lime, .Width = 160}, New Point(20, 10), Color.Lime)
    End Sub

    <Fact>
    Public Sub GunaDateTimePicker_InnerPickerChangeRaisesValueChangedOnce()
        Dim d As New GunaDateTimePicker()
        Dim changes As Integer = 0
        AddHandler d.ValueChanged, Sub() changes += 1
        Using f = UI.Show(d)
            Dim inner = d.Controls.OfType(Of DateTimePicker)().Single()
            inner.Value = New Date(2020, 5, 6)
            Assert.Equal(1, changes)
            Assert.Equal(New Date(2020, 5, 6), d.Value.Date)
            d.Value = New Date(2021, 1, 2)
            Assert.Equal(2, changes)
        End Using
    End Sub

    <Fact>
    Public Sub GunaNumeric_ButtonsAndTypedDigitsChangeValueWithinRange()
        Dim n As New GunaNumeric With {.Width = 120, .Maximum = 50}
        Dim changes As Integer = 0
        AddHandler n.ValueChanged, Sub() changes += 1
        Using f = UI.Show(n)
            UI.Move(n, n.Width - 10, 5)
            UI.Down(n, n.Width - 10, 5)
            Assert.Equal(1L, n.Value)
            UI.Move(n, n.Width - 10, 25)
            UI.Down(n, n.Width - 10, 25)
            UI.Down(n, n.Width - 10, 25)
            Assert.Equal(0L, n.Value)
            Assert.Equal(2, changes)
            ' A press on the text turns digit entry on; typing 4 then 7 gives 47, then 470 is held
            ' at the maximum.
            UI.Move(n, 10, 10)
            UI.Down(n, 10, 10)
            For Each ch In "47"
                n.GetType().GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(n, {New KeyPressEventArgs(ch)})
            Next
            Assert.Equal(47L, n.Value)
            Assert.Equal(4, changes)
            n.GetType().GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(n, {New KeyPressEventArgs("0"c)})
            Assert.Equal(50L, n.Value)
            n.Value = 80
            Assert.Equal(50L, n.Value)
        End Using
    End Sub
End Class
