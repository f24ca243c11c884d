' Progress bar that keeps all inherited behaviour but fills vertically.
Imports Guna.UI.WinForms

Namespace WinForms
    <ToolboxBitmap(GetType(ProgressBar))>
    Public Class GunaVProgressBar
        Inherits GunaProgressBar

        Sub New()
            ' Orientation is set once, at construction.
            SetProgressBar(Orientation.Vertical)
        End Sub
    End Class
End Namespace
