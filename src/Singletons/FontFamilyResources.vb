Namespace Global.Singletons
    ''' <summary>
    ''' Stand-in for the library's hidden string table. The numbered strings are hidden from a
    ''' reader on purpose and are not in these files; this stand-in decodes nothing and holds no
    ''' text: it returns an empty string for any id, so fonts fall back to the default family and
    ''' the rest of each control runs.
    ''' </summary>
    Friend NotInheritable Class FontFamilyResources
        Public Shared Function GetString(id As Integer) As String
            Return String.Empty
        End Function

        Public Shared Function GetLocaleString(id As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace
