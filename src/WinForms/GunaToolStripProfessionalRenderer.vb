Namespace WinForms
    ''' <summary>
    ''' Paints a GunaContextMenuStrip in the library's colours: a plain background in the strip's
    ''' BackColor, the selected item filled with the primary accent colour, its text in white.
    ''' </summary>
    Public Class GunaToolStripProfessionalRenderer
        Inherits ToolStripProfessionalRenderer

        Private ReadOnly _owner As ToolStrip

        Public Sub New(ByVal owner As ToolStrip)
            _owner = owner
        End Sub

        Protected Overrides Sub OnRenderToolStripBackground(e As ToolStripRenderEventArgs)
            Using back As New SolidBrush(_owner.BackColor)
                e.Graphics.FillRectangle(back, e.AffectedBounds)
            End Using
        End Sub

        Protected Overrides Sub OnRenderImageMargin(e As ToolStripRenderEventArgs)
        End Sub

        Protected Overrides Sub OnRenderMenuItemBackground(e As ToolStripItemRenderEventArgs)
            If e.Item.Selected AndAlso e.Item.Enabled Then
                Using accent As New SolidBrush(PaintHelper.AccentColors.PrimaryAccent)
                    e.Graphics.FillRectangle(accent, New Rectangle(Point.Empty, e.Item.Size))
                End Using
            End If
        End Sub

        Protected Overrides Sub OnRenderItemText(e As ToolStripItemTextRenderEventArgs)
            If e.Item.Selected AndAlso e.Item.Enabled Then e.TextColor = Color.White
            MyBase.OnRenderItemText(e)
        End Sub
    End Class
End Namespace
