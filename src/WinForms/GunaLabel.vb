' Label that applies a chosen text rendering hint to the Graphics before the standard label paints
' its text, and defaults to 9-point Segoe UI.
Imports System.Drawing.Text, System.Windows.Forms, System.ComponentModel

Namespace WinForms

    <ToolboxBitmap(GetType(Label))>
    Public Class GunaLabel : Inherits Label

        Private miTextRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault
        <DefaultValue(5)>
        Public Property TextRenderingHint As DrawingTextRenderingHint
            Get
                Return miTextRenderingHint
            End Get
            Set(value As DrawingTextRenderingHint)
                miTextRenderingHint = value
                Invalidate()
            End Set
        End Property


        Sub New()
            DoubleBuffered = True
            Font = New Font("Segoe UI", 9.0F)
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            ' The hint is set before MyBase.OnPaint so the base label's text drawing uses it.
            ' Changing TextRenderingHint invalidates so the next paint picks it up.
            PaintHelper.ApplyTextRenderingHint(e.Graphics, miTextRenderingHint)
            MyBase.OnPaint(e)
        End Sub


    End Class

End Namespace
