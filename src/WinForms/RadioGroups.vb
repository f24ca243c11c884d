Namespace WinForms
    ''' <summary>
    ''' Radio behaviour shared by the radio controls: checking one unchecks, through its Checked
    ''' property, the other checked controls of its kind in the same parent.
    ''' </summary>
    Friend Module RadioGroup
        ''' <summary>
        ''' Only controls of type T in the same parent are considered. A control with no parent has
        ''' no group, so nothing changes.
        ''' </summary>
        Friend Sub UncheckOthers(Of T As Control)(ByVal self As T, ByVal isChecked As Func(Of T, Boolean), ByVal uncheck As Action(Of T))
            If self.Parent Is Nothing Then Return
            ' ToList takes a copy first, so Checked handlers that add or remove controls do not
            ' change the collection being looped over.
            For Each sibling As T In self.Parent.Controls.OfType(Of T)().ToList()
                ' The Checked setter runs only on siblings that read as checked.
                If sibling IsNot self AndAlso isChecked(sibling) Then uncheck(sibling)
            Next
        End Sub
    End Module

    Partial Public Class GunaRadioButton
        Private Sub ResetRadioButtons()
            UncheckOthers(Me, Function(r) r.Checked, Sub(r) r.Checked = False)
        End Sub
    End Class

    Partial Public Class GunaImageRadioButton
        Private Sub UncheckSiblings()
            UncheckOthers(Me, Function(r) r.Checked, Sub(r) r.Checked = False)
        End Sub
    End Class

    Partial Public Class GunaAdvenceButton
        Private Sub UncheckOtherButtons()
            ' Only checked siblings in RadioButton mode are unchecked, so toggle and default
            ' buttons beside them keep their state.
            UncheckOthers(Me, Function(b) b.Checked AndAlso b.ButtonType = AdvenceButtonType.RadioButton, Sub(b) b.Checked = False)
        End Sub
    End Class

    Partial Public Class GunaAdvenceTileButton
        Private Sub UncheckOthers()
            ' The class's own UncheckOthers hides the module's function of the same name, so the
            ' call names RadioGroup.
            RadioGroup.UncheckOthers(Me, Function(b) b.Checked AndAlso b.ButtonType = AdvenceButtonType.RadioButton, Sub(b) b.Checked = False)
        End Sub
    End Class
End Namespace
