' A context menu strip that creates a Guna professional renderer tied to itself and attaches it on
' construction.
#Region " Libraries "


Imports Guna.UI.WinForms

Imports Singletons

Imports System.ComponentModel


#End Region

#Region " GunaContextMenuStrip "

Namespace WinForms

    <ToolboxBitmap(GetType(ContextMenuStrip))> Public Class GunaContextMenuStrip
        Inherits ContextMenuStrip

#Region " Properties "

        ''' <summary>
        ''' Content serialization makes the designer save the renderer's settings in place rather
        ''' than replacing the renderer.
        ''' </summary>
        <Browsable(True)>
        <Category("Guna Properties")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Property RenderStyle As New GunaToolStripProfessionalRenderer(Me)

#End Region

#Region " Constructors "

        Sub New()

            ' RenderStyle's initializer has already run here, so the renderer exists when attached
            ' below.
            ControlInitializer.EnsureInitialized()

            '//Setting the Renderer Style.
            ToolStripRendererHelper.AttachRenderer(Me, RenderStyle)

        End Sub

#End Region

    End Class

End Namespace

#End Region
