''' <summary>
''' Checks the radio grouping of each radio-style control: clicking one checks it and unchecks its
''' checked siblings in the same parent, while a control in another parent keeps its state.
''' ClickUnchecksSibling receives the create, read, set and subscribe steps as delegates, so one
''' sequence serves control types that share no Checked member. The advance buttons also check that
''' ToogleButton mode flips on each click and stays out of the radio group. They then reuse
''' ButtonTests' hover and ripple sequence.
''' </summary>
Public Class ChoiceTests
    ''' <summary>
    ''' Clicking the second of two siblings checks it and unchecks the first, each raising
    ''' CheckedChanged; a control of another parent keeps its state.
    ''' </summary>
    Private Shared Sub ClickUnchecksSibling(Of T As Control)(make As Func(Of T), isChecked As Func(Of T, Boolean), check As Action(Of T), changed As Action(Of T, EventHandler))
        ' a and b are siblings on the form, and other sits alone in a panel, which is a different
        ' parent.
        Dim a = make(), b = make(), other = make()
        b.Left = 100
        Dim box As New Panel With {.Top = 150, .Size = New Size(100, 100)}
        box.Controls.Add(other)
        Dim changes As Integer = 0
        ' Only a's CheckedChanged is counted. The counter is reset after setup, so the single
        ' expected change is a being unchecked by the click on b.
        changed(a, Sub() changes += 1)
        Using f = UI.Show(a, b, box)
            check(a)
            ' other is checked in its own parent and must still be checked after the click on b.
            check(other)
            changes = 0
            UI.Click(b)
            Assert.True(isChecked(b))
            Assert.False(isChecked(a))
            Assert.Equal(1, changes)
            Assert.True(isChecked(other))
        End Using
    End Sub

    <Fact>
    Public Sub GunaRadioButton_ClickChecksItAndUnchecksSiblings()
        ClickUnchecksSibling(Function() New GunaRadioButton With {.Text = "r"}, Function(r) r.Checked, Sub(r) r.Checked = True, Sub(r, h) AddHandler r.CheckedChanged, h)
    End Sub

    <Fact>
    Public Sub GunaImageRadioButton_ClickChecksItAndUnchecksSiblings()
        ClickUnchecksSibling(Function() New GunaImageRadioButton(), Function(r) r.Checked, Sub(r) r.Checked = True, Sub(r, h) AddHandler r.CheckedChanged, h)
    End Sub

    <Fact>
    Public Sub GunaAdvenceButton_RadioModeUnchecksSiblingsAndToggleFlips()
        ClickUnchecksSibling(Function() New GunaAdvenceButton With {.ButtonType = AdvenceButtonType.RadioButton}, Function(r) r.Checked, Sub(r) r.Checked = True, Sub(r, h) AddHandler r.CheckedChanged, h)
        ' The toggle starts checked next to a radio-mode sibling, and clicking the radio must
        ' leave it checked.
        Dim toggle As New GunaAdvenceButton With {.ButtonType = AdvenceButtonType.ToogleButton, .Checked = True}
        Dim radio As New GunaAdvenceButton With {.ButtonType = AdvenceButtonType.RadioButton, .Left = 150}
        Using f = UI.Show(toggle, radio)
            ' A toggle sibling is not part of the radio group.
            UI.Click(radio)
            Assert.True(toggle.Checked)
            UI.Click(toggle)
            Assert.False(toggle.Checked)
            UI.Click(toggle)
            Assert.True(toggle.Checked)
        End Using
        ButtonTests.HoverFadesAndRippleEnds(New GunaAdvenceButton With {.Animated = True, .Text = "", .Image = Nothing, .BaseColor = Color.Blue, .OnHoverBaseColor = Color.Red},
                                            New Point(120, 20), Color.Blue, Color.Red)
    End Sub

    <Fact>
    Public Sub GunaAdvenceTileButton_RadioModeUnchecksSiblingsAndToggleFlips()
        ClickUnchecksSibling(Function() New GunaAdvenceTileButton With {.ButtonType = AdvenceButtonType.RadioButton}, Function(r) r.Checked, Sub(r) r.Checked = True, Sub(r, h) AddHandler r.CheckedChanged, h)
        ' This toggle starts unchecked, so two clicks turn it on and then off.
        Dim toggle As New GunaAdvenceTileButton With {.ButtonType = AdvenceButtonType.ToogleButton}
        Using f = UI.Show(toggle)
            UI.Click(toggle)
            Assert.True(toggle.Checked)
            UI.Click(toggle)
            Assert.False(toggle.Checked)
        End Using
        ButtonTests.HoverFadesAndRippleEnds(New GunaAdvenceTileButton With {.Animated = True, .Text = "", .Image = Nothing, .BaseColor = Color.Blue, .OnHoverBaseColor = Color.Red, .Size = New Size(100, 100)},
                                            New Point(50, 50), Color.Blue, Color.Red)
    End Sub
End Class
