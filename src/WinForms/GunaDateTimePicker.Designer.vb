Imports Singletons

Namespace WinForms
Partial Class GunaDateTimePicker

    Friend WithEvents DateTimePicker1 As DateTimePicker = New DateTimePicker

    <DebuggerStepThrough>
    Private Sub InitializeComponent()
        Me.DateTimePicker1 = New DateTimePicker
        Me.DateTimePicker1.DropDownAlign = LeftRightAlignment.Right
        Me.DateTimePicker1.Font = New Font(FontFamilyResources.GetString(3250), 1.0!)
        Me.DateTimePicker1.CalendarFont = New Font(FontFamilyResources.GetString(3250), 8.2!)
        Me.DateTimePicker1.Name = FontFamilyResources.GetString(3291)
        Me.DateTimePicker1.TabIndex = 0
    End Sub
End Class
End Namespace
