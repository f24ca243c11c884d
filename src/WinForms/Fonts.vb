Namespace WinForms
    ''' <summary>
    ''' The library's font holders. The original embedded font files are not part of these sources
    ''' and none ship here: each holder gives families that this machine has, by name, falling back
    ''' to the generic sans-serif family where a named one is missing.
    ''' </summary>
    Friend NotInheritable Class InstalledFamilies
        Public Shared Function Find(name As String) As FontFamily
            For Each f In FontFamily.Families
                If String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return FontFamily.GenericSansSerif
        End Function
    End Class

    ''' <summary>
    ''' Families(1) is GunaDataGridView's text font.
    ''' </summary>
    Friend NotInheritable Class InternalFonts
        Public Shared ReadOnly Families As FontFamily() = {InstalledFamilies.Find("Segoe UI"), InstalledFamilies.Find("Segoe UI Semibold")}
    End Class

    Friend NotInheritable Class GunaGlobalFonts
        Public Class FontSet
            Public ReadOnly Families As FontFamily()

            Public Sub New(ParamArray names As String())
                Families = Array.ConvertAll(names, AddressOf InstalledFamilies.Find)
            End Sub
        End Class

        Public Shared ReadOnly SegoeUI As New FontSet("Segoe UI")
    End Class

    ''' <summary>
    ''' The family of GunaControlBox's glyph theme, an icon font.
    ''' </summary>
    Friend NotInheritable Class GunaWinCommonResources
        Public Shared ReadOnly FontFamily As FontFamily = InstalledFamilies.Find("Segoe MDL2 Assets")
    End Class
End Namespace
