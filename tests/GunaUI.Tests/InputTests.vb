''' <summary>
''' Drives the input controls through focus changes, mouse presses and moves, key and paint calls
''' made by reflection, and SendKeys typing, then checks values, events and painted pixels.
''' TrackBarMoves runs one scenario for horizontal and vertical track bars: a point function maps a
''' distance along the bar onto its axis, and a value function reads Value. Focus tests activate the
''' form first and wait for the result, because focus changes and repaints arrive through the
''' message loop.
''' </summary>
Public Class InputTests
    <Fact>
    Public Sub GunaLineTextBox_LineGrowsOnFocusWhenAnimated()
        Dim t As New GunaLineTextBox With {.Animated = True, .LineColor = Color.Gray, .FocusedLineColor = Color.Red, .Location = New Point(10, 10)}
        Dim other As New TextBox With {.Location = New Point(10, 60)}
        Using f = UI.Show(t, other)
            f.Activate()
            t.Focus()
            ' Samples the underline at mid width on the bottom row, which must move to
            ' FocusedLineColor on focus and back to LineColor once the other box takes focus.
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
            ' The left 40 pixels hold the calendar icon.
            Dim icon As New Rectangle(0, 0, 40, d.Height)
            Dim red = Function() UI.Count(UI.Snap(d).Clone(icon, Imaging.PixelFormat.Format32bppArgb), Color.Red)
            Assert.True(red() >= 30, red().ToString())
            d.ForeColor = Color.Blue
            d.Refresh()
            ' None of the icon stays red once ForeColor turns blue, so the icon is drawn in
            ' ForeColor and repainted with it.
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
            ' The count of pixels near ForeColor before any selection is the baseline; the
            ' selected text must add more than 10.
            Dim empty = UI.Count(UI.Snap(c), c.ForeColor, 60)
            c.SelectedIndex = 1
            Assert.Equal(1, changes)
            Assert.True(UI.Count(UI.Snap(c), c.ForeColor, 60) > empty + 10)
            Using item As New Bitmap(160, 24), g = Graphics.FromImage(item)
                ' Item 0 is drawn in the Selected state onto a 160x24 bitmap of 3840 pixels, and
                ' more than 500 of them must be 100,88,255.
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
            ' Setting the inner picker raises the outer ValueChanged once. Setting the outer Value
            ' then raises it exactly once more, not again through the inner picker.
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
            ' A press near the right edge at y 5 steps up and one at y 25 steps down. The two down
            ' presses from 1 give 0 and then stay at 0 without an event, so changes is 2.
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
            ' Typing 4 and then 7 raises two more events, four in all.
            Assert.Equal(4, changes)
            n.GetType().GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(n, {New KeyPressEventArgs("0"c)})
            Assert.Equal(50L, n.Value)
            ' Setting Value directly above Maximum is clamped as well.
            n.Value = 80
            Assert.Equal(50L, n.Value)
        End Using
    End Sub
    <Fact>
    Public Sub GunaTextBox_TypingSetsTextWithFocusColoursPasswordAndMultiline()
        Dim t As New GunaTextBox With {.BaseColor = Color.White, .FocusedBaseColor = Color.Yellow, .BorderColor = Color.Gray, .FocusedBorderColor = Color.Red}
        Dim changes As Integer = 0
        AddHandler t.TextChanged, Sub() changes += 1
        Dim other As New TextBox With {.Top = 100}
        Using f = UI.Show(t, other)
            f.Activate()
            t.Focus()
            Assert.True(UI.WaitFor(Function() t.Focused))
            SendKeys.SendWait("abc")
            UI.Pump()
            Assert.Equal("abc", t.Text)
            ' At least three TextChanged events, one per typed character.
            Assert.True(changes >= 3)
            Dim shot = UI.Snap(t)
            ' While focused, the border pixel (1,1) shows FocusedBorderColor and an inner pixel
            ' shows FocusedBaseColor.
            Assert.True(UI.Near(shot.GetPixel(1, 1), Color.Red, 3), shot.GetPixel(1, 1).ToString())
            Assert.True(UI.Near(shot.GetPixel(3, t.Height \ 2), Color.Yellow, 3), shot.GetPixel(3, t.Height \ 2).ToString())
            other.Focus()
            Assert.True(UI.WaitFor(Function() Not t.Focused))
            Assert.True(UI.Near(UI.Snap(t).GetPixel(1, 1), Color.Gray, 3))
            t.PasswordChar = "*"c
            Assert.Equal("abc", t.Text)
            ' PasswordChar is passed to the single inner TextBox and leaves Text unchanged.
            Assert.Equal("*"c, t.Controls.OfType(Of TextBox)().Single().PasswordChar)
            t.MultiLine = True
            t.Height = 80
            ' MultiLine lets the inner box grow to the new height.
            Assert.True(t.Controls.OfType(Of TextBox)().Single().Height > 50)
        End Using
    End Sub

    ''' <summary>
    ''' Clicks, drags, keys and the wheel move a track bar within Minimum..Maximum, raising
    ''' Scroll; a Value outside the range is refused.
    ''' </summary>
    Private Shared Sub TrackBarMoves(bar As Control, length As Integer, vertical As Boolean, value As Func(Of Integer))
        Dim scrolls As Integer = 0
        Dim scrollEvent = bar.GetType().GetEvent("Scroll")
        ' Scroll is attached by reflection because the helper takes any Control; the handler must
        ' match ScrollEventHandler.
        scrollEvent.AddEventHandler(bar, New ScrollEventHandler(Sub() scrolls += 1))
        Using f = UI.Show(bar)
            Dim at = Function(p As Integer) If(vertical, New Point(5, p), New Point(p, 5))
            ' (103 − 3) × 0.3 = 30 px; a Value of 30 over 0..100 means 1 px per unit along this
            ' bar.
            Dim click = at(CInt((length - 3) * 0.3))
            UI.Down(bar, click.X, click.Y)
            Assert.Equal(30, value())
            ' A drag three lengths past the start clamps at Maximum, 100.
            UI.Move(bar, at(length * 3).X, at(length * 3).Y, MouseButtons.Left)
            Assert.Equal(100, value())
            UI.Up(bar, at(length * 3).X, at(length * 3).Y)
            Assert.True(scrolls > 0)
            Dim keyUp = bar.GetType().GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            keyUp.Invoke(bar, {New KeyEventArgs(Keys.Left)})
            ' Left from 100 gives 99, and Home gives Minimum, 0.
            Assert.Equal(99, value())
            keyUp.Invoke(bar, {New KeyEventArgs(Keys.Home)})
            Assert.Equal(0, value())
            UI.Wheel(bar, 120)
            ' One notch of 120 adds 10. Three notches down, −360, would reach −20 and are clamped
            ' to 0.
            Assert.Equal(10, value())
            UI.Wheel(bar, -360)
            Assert.Equal(0, value())
            ' Down (Right) moves the thumb toward Maximum, down (right) where it is drawn.
            keyUp.Invoke(bar, {New KeyEventArgs(If(vertical, Keys.Down, Keys.Right))})
            Assert.Equal(1, value())
            keyUp.Invoke(bar, {New KeyEventArgs(If(vertical, Keys.Up, Keys.Left))})
            Assert.Equal(0, value())
            ' Value 101 makes the setter throw, reflection wraps that in
            ' TargetInvocationException, and Value stays 0.
            Assert.Throws(Of Reflection.TargetInvocationException)(Sub() bar.GetType().GetProperty("Value").SetValue(bar, 101))
            Assert.Equal(0, value())
        End Using
    End Sub

    <Fact>
    Public Sub GunaTrackBar_ClickDragKeysAndWheelWithinRange()
        ' Width 103 matches the length passed to the helper.
        Dim t As New GunaTrackBar With {.Width = 103}
        Dim changes As Integer = 0
        AddHandler t.ValueChanged, Sub() changes += 1
        TrackBarMoves(t, 103, False, Function() t.Value)
        Assert.True(changes > 0)
    End Sub

    <Fact>
    Public Sub GunaVTrackBar_ClickDragKeysAndWheelWithinRange()
        Dim t As New GunaVTrackBar With {.Size = New Size(23, 103)}
        Dim changes As Integer = 0
        AddHandler t.ValueChanged, Sub() changes += 1
        TrackBarMoves(t, 103, True, Function() t.Value)
        Assert.True(changes > 0)
    End Sub

    <Fact>
    Public Sub GunaDateTimePicker_ShowCheckBoxClickTogglesChecked()
        Dim d As New GunaDateTimePicker With {.ShowCheckBox = True}
        Using f = UI.Show(d)
            Dim before = d.Checked
            UI.Move(d, 12, 10)
            UI.Click(d, 12, 10)
            ' A click at (12,10) flips Checked, and a second click flips it back.
            Assert.NotEqual(before, d.Checked)
            UI.Click(d, 12, 10)
            Assert.Equal(before, d.Checked)
        End Using
    End Sub
End Class
