' Panel that paints double-buffered, accepts a transparent back color, and repaints its whole area
' whenever its size changes.
Namespace WinForms
    
    <ToolboxBitmap(GetType(Panel))>
    Public Class GunaPanel
        Inherits Panel

        Public Sub New()
            DoubleBuffered = True
            Size = New Size(200, 200)
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' Public pass-through to the protected base message handler.
        ''' </summary>
        Public Shadows Sub DefWndProc(ByVal m As Message)
            MyBase.DefWndProc(m)
        End Sub

    End Class
End Namespace
