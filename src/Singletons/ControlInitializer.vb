Namespace Global.Singletons
    ''' <summary>
    ''' The constructors call these before they set themselves up. What the original build did
    ''' here is not in these files, and no caller needs any effect from them, so each is the
    ''' plainest thing that lets the constructors run: it does nothing.
    ''' </summary>
    Friend NotInheritable Class ControlInitializer
        Public Shared Sub Initialize()
        End Sub

        Public Shared Sub EnsureInitialized()
        End Sub

        Public Shared Sub InitializeComponent()
        End Sub
    End Class
End Namespace
