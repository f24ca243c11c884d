' A container control that paints a filled panel with optional rounded corners, a border, coloured
' bands along any of its four edges, and a caption. Every property setter stores its value in a
' private field and calls Invalidate, so all drawing is deferred to OnPaint, which reads those
' fields. With Radius at zero, OnPaint fills the client rectangle and hands the border and bands
' to PaintHelper. With a positive radius it fills a rounded path and draws each band wider than
' zero from a bitmap built by GetImage. When the transparency flag is set, OnPaintBackground also
' paints copies of overlapping sibling controls under this one.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Singletons

Namespace WinForms

    <ToolboxBitmap(GetType(GroupBox))>
    Public Class GunaGroupBox
        Inherits ContainerControl

        '_Private Variables
        Private cBorder As Color = Color.Gainsboro
        ''' <summary>
        ''' Widths in pixels of the coloured bands on each edge; a band is drawn only when its width
        ''' is above zero, so by default only the 30-pixel top band shows.
        ''' </summary>
        Private cLeft As Integer
        Private cRight As Integer
        Private cTop As Integer = 30
        Private cBottom As Integer
        Private cTransparent As Boolean = False
        Private cRadius As Integer = 0
        Private cColor As Color
        Private cBorderSize As Integer = 0
        ''' <summary>
        ''' Top-left corner of the caption's layout rectangle, in client coordinates.
        ''' </summary>
        Private cTextLocation As New Point(10, 8)
        Private cLine As Color = Color.Gainsboro
        Private cTextRenderingHint As Drawing.Text.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault

        '_Constructor
        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or
            ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True
            BackColor = Color.Transparent
            cColor = Color.White
            Size = New Size(260, 240)
        End Sub

        <DefaultValue(False)>
        Public Property UseTransfarantBackground() As Boolean
            Get
                Return cTransparent
            End Get
            Set(ByVal value As Boolean)
                cTransparent = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property LineBottom As Integer
            Get
                Return cBottom
            End Get
            Set(ByVal value As Integer)
                cBottom = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(30)>
        Public Property LineTop As Integer
            Get
                Return cTop
            End Get
            Set(ByVal value As Integer)
                cTop = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property LineLeft As Integer
            Get
                Return cLeft
            End Get
            Set(ByVal value As Integer)
                cLeft = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property LineRight As Integer
            Get
                Return cRight
            End Get
            Set(ByVal value As Integer)
                cRight = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Property Radius() As Integer
            Get
                Return cRadius
            End Get
            Set(ByVal v As Integer)
                cRadius = v
                ' A rounded panel leaves its corners unpainted, so a positive radius forces a
                ' transparent BackColor to let the parent show through them.
                If v > 0 And BackColor <> Color.Transparent Then
                    BackColor = Color.Transparent
                End If
                Invalidate()
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return cBorder
            End Get
            Set(ByVal v As Color)
                cBorder = v
                Invalidate()
            End Set
        End Property

        Property BaseColor() As Color
            Get
                Return cColor
            End Get
            Set(ByVal v As Color)
                cColor = v
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property BorderSize As Integer
            Get
                Return cBorderSize
            End Get
            Set(ByVal value As Integer)
                ' Caps the border at 3 pixels with no lower bound, so 5 becomes 3 while 2 stays 2.
                cBorderSize = Math.Min(3, value)
                Invalidate()
            End Set
        End Property

        Public Property TextLocation As Point
            Get
                Return cTextLocation
            End Get
            Set(ByVal value As Point)
                cTextLocation = value
                Invalidate()
            End Set
        End Property

        <Category("Options"), Localizable(True)>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
                Invalidate()
            End Set
        End Property

        Public Property LineColor() As Color
            Get
                Return cLine
            End Get
            Set(ByVal v As Color)
                cLine = v
                Invalidate()
            End Set
        End Property

        <DefaultValue(5)>
        Public Property TextRenderingHint() As Drawing.Text.TextRenderingHint
            Get
                Return cTextRenderingHint
            End Get
            Set(ByVal value As Drawing.Text.TextRenderingHint)
                cTextRenderingHint = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Picks which edge GetImage lays out; only the first four values have a case there, so
        ''' None leaves the shape rectangle empty.
        ''' </summary>
        Enum Posisition As Integer
            Top
            Left
            Right
            Bottom
            None
        End Enum

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            If cTransparent Then
                With e.Graphics
                    .SmoothingMode = SmoothingMode.AntiAlias
                    .PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                    .CompositingQuality = CompositingQuality.GammaCorrected
                    ' Sibling copying needs a parent; a control without one paints only the base
                    ' background.
                    If Parent IsNot Nothing Then
                        BackColor = Color.Transparent
                        Dim ownIndex As Integer = Parent.Controls.GetChildIndex(Me)
                        ' Walks from the end of the parent's collection back to just past this
                        ' control, which in WinForms z-order covers the siblings behind it,
                        ' drawing the rearmost first.
                        For index As Integer = Parent.Controls.Count - 1 To ownIndex + 1 Step -1
                            Dim sibling As Control = Parent.Controls(index)
                            Dim siblingBounds As Rectangle = sibling.Bounds
                            ' Only visible siblings whose bounds overlap this control's are
                            ' copied; both rectangles are in the parent's coordinates.
                            If siblingBounds.IntersectsWith(Bounds) AndAlso sibling.Visible = True Then
                                Dim bmp As New Bitmap(sibling.Width, sibling.Height, e.Graphics)
                                sibling.DrawToBitmap(bmp, sibling.ClientRectangle)
                                ' Shifts the origin by the sibling's offset from this control,
                                ' e.g. a sibling at Left 50 under a panel at Left 20 is drawn at x
                                ' 30; the next transform undoes the shift.
                                .TranslateTransform(sibling.Left - Left, sibling.Top - Top)
                                .DrawImage(bmp, Point.Empty)
                                .TranslateTransform(Left - sibling.Left, Top - sibling.Top)
                                bmp.Dispose()
                            End If
                        Next
                    End If
                End With
            End If
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            ' A new size changes the rounded path and every band rectangle, so the whole control
            ' is repainted.
            Invalidate()
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' Returns a band bitmap of the given size holding a rounded shape as large as the control,
        ''' offset so that only the requested edge of that shape falls inside the bitmap; the caller
        ''' disposes it.
        ''' </summary>
        Private Function GetImage(ByVal width As Integer, ByVal height As Integer, ByVal Location As Posisition) As Image

            Dim img As New Bitmap(width, height)
            Dim shapeRect As Rectangle
            Select Case Location
                Case Posisition.Top
                    shapeRect = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
                    Exit Select
                Case Posisition.Left
                    shapeRect = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
                    Exit Select
                Case Posisition.Right
                    ' Pushes the shape left so its right edge lands inside the band, e.g. Width
                    ' 260 and cRight 10 give x = -250, so the edge sits at x 9 of the 10-pixel
                    ' bitmap.
                    shapeRect = New Rectangle(-Me.Width + cRight, 0, Me.Width - 1, Me.Height - 1)
                    Exit Select
                Case Posisition.Bottom
                    ' Pushes the shape up so its bottom edge lands inside the band, e.g. Height
                    ' 240 and cBottom 20 give y = -220, leaving the rounded bottom corners in the
                    ' 20-pixel strip.
                    shapeRect = New Rectangle(0, -(Me.Height - cBottom), Me.Width - 1, Me.Height - 1)
                    Exit Select
            End Select

            Dim g As Graphics = Graphics.FromImage(img)
            g.SmoothingMode = SmoothingMode.HighQuality
            ' RoundRect takes a corner diameter, hence twice the radius, matching the outline
            ' drawn in OnPaint.
            Dim r As GraphicsPath = Guna.UI.Lib.GraphicsHelper.RoundRect(shapeRect, Radius * 2)
            g.FillPath(New SolidBrush(cLine), r)
            Using pn As New Pen(cLine, 1.0F)
                g.DrawPath(pn, r)
            End Using
            g.Dispose()
            Return img
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            With e.Graphics
                ' Square corners: fill, then the uniform border, then the four edge bands drawn
                ' over the border in LineColor.
                If cRadius = 0 Then
                    .SmoothingMode = SmoothingMode.HighSpeed
                    .FillRectangle(New SolidBrush(cColor), ClientRectangle)
                    PaintHelper.DrawUniformBorder(e.Graphics, cBorder, ClientRectangle, cBorderSize)
                    PaintHelper.DrawBorders(e.Graphics, cLine, ClientRectangle, cTop, cLeft, cRight, cBottom)
                Else
                    .SmoothingMode = SmoothingMode.HighQuality
                    Dim roundedPath = Guna.UI.Lib.GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                    .FillPath(New SolidBrush(cColor), roundedPath)
                    ' With BorderSize 0 the rounded outline is still stroked, one pixel wide in
                    ' the base colour, so it blends with the fill.
                    PaintHelper.DrawRoundedBorder(e.Graphics, If(cBorderSize = 0, cColor, cBorder), New Rectangle(0, 0, Width, Height), cRadius, Math.Max(1, BorderSize))
                    If cTop > 0 Then
                        ' Each band is drawn at exactly its bitmap's size, so no scaling occurs,
                        ' and it is disposed once drawn.
                        Using band As Image = GetImage(Width, cTop, Posisition.Top)
                            .DrawImage(band, New Rectangle(0, 0, Width, cTop))
                        End Using
                    End If
                    If cLeft > 0 Then
                        Using band As Image = GetImage(cLeft, Height, Posisition.Left)
                            .DrawImage(band, New Rectangle(0, 0, cLeft, Height))
                        End Using
                    End If
                    If cRight > 0 Then
                        Using band As Image = GetImage(cRight, Height, Posisition.Right)
                            ' The right band starts cRight pixels in from the right edge, matching
                            ' the offset used inside GetImage.
                            .DrawImage(band, New Rectangle(Width - cRight, 0, cRight, Height))
                        End Using

                    End If
                    If cBottom > 0 Then
                        Using band As Image = GetImage(Width, cBottom, Posisition.Bottom)
                            .DrawImage(band, New Rectangle(0, Height - cBottom, Width, cBottom))
                        End Using

                    End If

                End If
                ' The caption is painted last among the control's own drawing so it sits over the
                ' fill and bands; an empty Text skips it.
                If Text <> String.Empty Then
                    .PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                    PaintHelper.ApplyTextRenderingHint(e.Graphics, cTextRenderingHint)
                    ' The layout rectangle starts at TextLocation but keeps the full control size,
                    ' so long text runs past the right and bottom edges and is clipped there.
                    .DrawString(Text, Font, New SolidBrush(ForeColor), New Rectangle(cTextLocation.X, cTextLocation.Y, Width, Height), New StringFormat With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Near})
                End If
                ' Calling the base last raises the Paint event after all built-in drawing, so
                ' handlers paint on top of it.
                MyBase.OnPaint(e)
            End With
        End Sub

    End Class
End Namespace
