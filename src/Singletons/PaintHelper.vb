' Shared GDI+ drawing helpers for the program's controls. They provide a translucent border colour
' and a set of shared fonts, plus fills, rectangular and rounded borders, path outlines, image
' layout, tinted and recoloured images, and single-line text. Every tinted draw ends in the
' five-argument DrawTintedImage, which builds a colour matrix into a per-thread ImageAttributes.
' The sized variants first tint into a bitmap the size of the source, then scale that bitmap to
' the target. The rectangular border helpers place their strips from 0,0 using only the width and
' height of bounds, so they expect g's origin at the area's top-left.
Imports Guna.UI
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports Guna.UI.WinForms

Namespace Global.Singletons
Partial Friend Class PaintHelper
    ''' <summary>
    ''' Each thread gets its own instance, so concurrent draws on different threads never overwrite
    ''' each other's colour matrix. A ThreadStatic field gets no initializer per thread, so it is
    ''' created lazily on first use in DrawTintedImage.
    ''' </summary>
    <ThreadStatic> Private Shared threadImageAttributes As ImageAttributes

    ''' <summary>
    ''' Black at alpha 90 of 255 gives a translucent darkening that lets the background show
    ''' through.
    ''' </summary>
    Friend Shared BorderColor As Color = Color.FromArgb(90, Color.Black)

    'Macro Fonts
    Friend Shared DefaultFont As Font = New Font("Segoe UI", 9.0!)
    ''' <summary>
    ''' These fonts are single shared instances, so disposing one through any caller would break
    ''' every other user of it.
    ''' </summary>
    Friend Shared DefaultBoldFont As Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
    Friend Shared CompactFont As Font = New Font("Segoe UI", 9.0!)
    Friend Shared LargeFont As Font = New Font("Segoe UI", 12.0!)
    Friend Shared LargeBoldFont As Font = New Font("Segoe UI", 12.0!, FontStyle.Bold)
    Friend Shared MediumFont As Font = New Font("Segoe UI", 12.0!)
    Friend Shared HeaderFont As Font = New Font("Segoe UI", 15.75!)

    Friend Shared Function ScaleColor(ByVal baseColor As Color) As Color
        Return Guna.UI.Lib.GraphicsHelper.GetColorScale(9000, baseColor, Color.Black)
    End Function

    ''' <summary>
    ''' FillBorderRegion below draws exactly the same fill as this method.
    ''' </summary>
    Friend Shared Sub FillBorderRectangle(ByVal g As Graphics, ByVal bounds As Rectangle)
        g.FillRectangle(New SolidBrush(BorderColor), bounds)
    End Sub

    Friend Shared Sub FillBorderRegion(ByVal g As Graphics, ByVal bounds As Rectangle)
        g.FillRectangle(New SolidBrush(BorderColor), bounds)
    End Sub

    ''' <summary>
    ''' Sets antialiasing on the caller's Graphics and leaves it set. The one-pixel outline in the
    ''' same colour covers the path's edge after the fill.
    ''' </summary>
    Friend Shared Sub FillAndOutlinePath(ByVal g As Graphics, ByVal path As GraphicsPath)
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.FillPath(New SolidBrush(BorderColor), path)

        Using pen As Pen = New Pen(BorderColor, 1.0!)
            g.DrawPath(pen, path)
        End Using
    End Sub

    ' spreads the image on the specified rectangle; returns the smallest rectangle that's covered by the image
    Friend Shared Function GetImageLayoutBounds(ByVal bounds As Rectangle, ByVal img As Image, ByVal layout As ImageLayout) As Rectangle
        ' If img is Nothing, bounds comes back unchanged. For None, the location of bounds is kept
        ' and only the size changes to the image size.
        Dim r As Rectangle = bounds

        If img Is Nothing Then
            Return r
        End If

        Select Case layout
            Case ImageLayout.None
                r.Size = img.Size
            Case ImageLayout.Center
                r.Size = img.Size
                Dim boundsSize = bounds.Size

                If boundsSize.Width > r.Width Then
                    ' The centring offset replaces r.X and is measured from zero, not from
                    ' bounds.X. For example, a width of 100 with an image width of 40 gives X =
                    ' 30. A dimension where the image is larger keeps the coordinate from bounds.
                    r.X = CInt((boundsSize.Width - r.Width) / 2.0)
                End If

                If boundsSize.Height > r.Height Then
                    r.Y = CInt((boundsSize.Height - r.Height) / 2.0)
                End If
            Case ImageLayout.Stretch
                r.Size = bounds.Size
            ' Zoom scales by the smaller of the two ratios so the whole image fits. For example, a
            ' 40x30 image in 200x100 gives xr = 5 and yr ≈ 3.33, so Height = 100, Width =
            ' CInt(133.8) = 134, and X = CInt(66 / 2) = 33.
            Case ImageLayout.Zoom
                Dim isize = img.Size
                Dim xr As Single = CSng(bounds.Width) / CSng(isize.Width)
                Dim yr As Single = CSng(bounds.Height) / CSng(isize.Height)

                If xr < yr Then
                    r.Width = bounds.Width
                    r.Height = CInt(isize.Height * xr + 0.5)

                    If bounds.X >= 0 Then
                        r.Y = CInt((bounds.Height - r.Height) / 2.0)
                    End If
                Else
                    r.Height = bounds.Height
                    r.Width = CInt(isize.Width * yr + 0.5)

                    If bounds.Y >= 0 Then
                        r.X = CInt((bounds.Width - r.Width) / 2.0)
                    End If
                End If
        End Select

        Return r
    End Function

    Friend Shared Function RenderTintedImage(ByVal source As Image, ByVal targetSize As Size, ByVal tint As Color) As Image
        ' The returned bitmap belongs to the caller. The source is half-tinted at its own size
        ' through DrawTintedImageAt, then stretched to targetSize.
        Dim finalImage = New Bitmap(targetSize.Width, targetSize.Height)
        Dim g = Graphics.FromImage(finalImage)

        Using bitmap = New Bitmap(source.Width, source.Height)
            DrawTintedImageAt(Graphics.FromImage(bitmap), source, 0, 0, tint)
            g.DrawImage(bitmap, New Rectangle(0, 0, targetSize.Width, targetSize.Height))
        End Using

        Return finalImage
    End Function

    ''' <summary>
    ''' Same two steps as RenderTintedImage, but the result is drawn onto g at x,y with targetSize.
    ''' </summary>
    Friend Shared Sub DrawTintedImage(ByVal g As Graphics, ByVal source As Image, ByVal x As Integer, ByVal y As Integer, ByVal targetSize As Size, ByVal tint As Color)

        Using bitmap As Bitmap = New Bitmap(source.Width, source.Height)
            DrawTintedImageAt(Graphics.FromImage(bitmap), source, 0, 0, tint)
            g.DrawImage(bitmap, New Rectangle(x, y, targetSize.Width, targetSize.Height))
        End Using
    End Sub

    ''' <summary>
    ''' Draws at the source's own size with half tint, because fullTint is False.
    ''' </summary>
    Public Shared Sub DrawTintedImageAt(ByVal g As Graphics, ByVal source As Image, ByVal x As Integer, ByVal y As Integer, ByVal tint As Color)
        DrawTintedImage(g, source, New Rectangle(x, y, source.Width, source.Height), tint, False)
    End Sub

    ''' <summary>
    ''' Draws source into bounds in grey tones mixed with tint, the look of a disabled image: half
    ''' grey, half tint, or all tint when fullTint is True. Transparency is kept.
    ''' </summary>
    Friend Shared Sub DrawTintedImage(ByVal g As Graphics, ByVal source As Image, ByVal bounds As Rectangle, ByVal tint As Color, ByVal fullTint As Boolean)
        ' k is the tint weight and grey is the weight left for the greyscale image, so the two
        ' always sum to 1.
        Dim k As Single = If(fullTint, 1.0F, 0.5F)
        Dim grey As Single = 1.0F - k
        If threadImageAttributes Is Nothing Then threadImageAttributes = New ImageAttributes()
        ' In GDI+ a pixel's colour is the row vector (R,G,B,A,1) times this matrix. The first
        ' three rows spread 0.3R + 0.59G + 0.11B, scaled by grey, into every channel. The fourth
        ' row keeps alpha. The last row adds the tint scaled by k. With k = 0.5 and tint
        ' (255,0,0), a white pixel becomes (1.0, 0.5, 0.5) and a black one (0.5, 0, 0). With
        ' fullTint, grey is 0, so every pixel becomes the tint colour with its own alpha.
        threadImageAttributes.SetColorMatrix(New ColorMatrix(New Single()() {
            New Single() {0.3F * grey, 0.3F * grey, 0.3F * grey, 0, 0},
            New Single() {0.59F * grey, 0.59F * grey, 0.59F * grey, 0, 0},
            New Single() {0.11F * grey, 0.11F * grey, 0.11F * grey, 0, 0},
            New Single() {0, 0, 0, 1, 0},
            New Single() {tint.R / 255.0F * k, tint.G / 255.0F * k, tint.B / 255.0F * k, 0, 1}}))
        ' The whole source rectangle is drawn into bounds, so a bounds size unlike the source's
        ' scales the image.
        g.DrawImage(source, bounds, 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, threadImageAttributes)
    End Sub

    Friend Shared Sub DrawRecoloredImage(ByVal g As Graphics, ByVal source As Image, ByVal destination As Rectangle, ByVal oldColor As Color, ByVal newColor As Color)
        Dim attributes = New ImageAttributes()

        ' Only pixels whose colour, alpha included, exactly equals oldColor are replaced; all
        ' others are drawn as they are.
        attributes.SetRemapTable(New ColorMap() {
                                 New ColorMap() With {
                                     .OldColor = oldColor,
                                     .NewColor = newColor
                                 }}, ColorAdjustType.Bitmap)
        g.DrawImage(source, destination, 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, attributes, Nothing, IntPtr.Zero)
        attributes.Dispose()
    End Sub

    ''' <summary>
    ''' Each side is drawn only when its width is non-zero. Strips are placed from 0,0, so bounds.X
    ''' and bounds.Y are not used. For example, bounds 100x40 with right = 2 fills x 98 to 99. Where
    ''' two strips meet, the corner is painted twice, which darkens a translucent colour there.
    ''' </summary>
    Friend Shared Sub DrawBorders(ByVal g As Graphics, ByVal borderColor As Color, ByVal bounds As Rectangle, ByVal top As Integer, ByVal left As Integer, ByVal right As Integer, ByVal bottom As Integer)

        Using brush As SolidBrush = New SolidBrush(borderColor)
            If top <> 0 Then
                g.FillRectangle(brush, New Rectangle(0, 0, bounds.Width, top))
            End If

            If left <> 0 Then
                g.FillRectangle(brush, New Rectangle(0, 0, left, bounds.Height))
            End If

            If right <> 0 Then
                g.FillRectangle(brush, New Rectangle(bounds.Width - right, 0, right, bounds.Height))
            End If

            If bottom <> 0 Then
                g.FillRectangle(brush, New Rectangle(0, bounds.Height - bottom, bounds.Width, bottom))
            End If
        End Using
    End Sub

    ''' <summary>
    ''' All four strips share one thickness, and each corner is covered by two of them.
    ''' </summary>
    Friend Shared Sub DrawUniformBorder(ByVal g As Graphics, ByVal borderColor As Color, ByVal bounds As Rectangle, ByVal thickness As Integer)
        If thickness <> 0 Then
            Using brush As SolidBrush = New SolidBrush(borderColor)
                g.FillRectangle(brush, New Rectangle(0, 0, bounds.Width, thickness))
                g.FillRectangle(brush, New Rectangle(0, bounds.Height - thickness, bounds.Width, thickness))
                g.FillRectangle(brush, New Rectangle(0, 0, thickness, bounds.Height))
                g.FillRectangle(brush, New Rectangle(bounds.Width - thickness, 0, thickness, bounds.Height))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The brush belongs to the caller and is not disposed here. The strip geometry is the same as
    ''' in DrawUniformBorder.
    ''' </summary>
    Friend Shared Sub DrawBrushBorder(ByVal g As Graphics, ByVal borderBrush As Brush, ByVal bounds As Rectangle, ByVal thickness As Integer)
        If thickness <> 0 Then
            g.FillRectangle(borderBrush, New Rectangle(0, 0, bounds.Width, thickness))
            g.FillRectangle(borderBrush, New Rectangle(0, bounds.Height - thickness, bounds.Width, thickness))
            g.FillRectangle(borderBrush, New Rectangle(0, 0, thickness, bounds.Height))
            g.FillRectangle(borderBrush, New Rectangle(bounds.Width - thickness, 0, thickness, bounds.Height))
        End If
    End Sub

    ''' <summary>
    ''' Width and height lose 1 so a one-pixel pen stays inside the area. offset, twice the radius,
    ''' goes to Guna's RoundRect. For thicker pens the rectangle moves to 1,1, ignoring bounds.X and
    ''' bounds.Y, and shrinks by 2 more. For example, bounds 100x40, radius 5 and thickness 2 give
    ''' (1, 1, 97, 37) with offset 8. Thickness 1 keeps bounds' position, with 99x39 and offset 10.
    ''' </summary>
    Friend Shared Sub DrawRoundedBorder(ByVal g As Graphics, ByVal borderColor As Color, ByVal bounds As Rectangle, ByVal radius As Integer, ByVal thickness As Integer)
        If thickness <> 0 Then
            Dim x = bounds.X
            Dim y = bounds.Y
            Dim w = bounds.Width - 1
            Dim h = bounds.Height - 1
            Dim offset = radius * 2

            If thickness = 2 Then
                offset -= 2
            End If

            If thickness > 1 Then
                x = 1
                y = 1
                h -= 2
                w -= 2
            End If

            Using p As Pen = New Pen(borderColor, thickness)
                g.DrawPath(p, Guna.UI.Lib.GraphicsHelper.RoundRect(New Rectangle(x, y, w, h), offset))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Same geometry as DrawRoundedBorder, but the pen takes its colour from the caller's gradient
    ''' brush.
    ''' </summary>
    Friend Shared Sub DrawGradientRoundedBorder(ByVal g As Graphics, ByVal borderBrush As LinearGradientBrush, ByVal bounds As Rectangle, ByVal radius As Integer, ByVal thickness As Integer)
        If thickness <> 0 Then
            Dim x = bounds.X
            Dim y = bounds.Y
            Dim w = bounds.Width - 1
            Dim h = bounds.Height - 1
            Dim offset = radius * 2

            If thickness = 2 Then
                offset -= 2
            End If

            If thickness > 1 Then
                x = 1
                y = 1
                h -= 2
                w -= 2
            End If

            Using p As Pen = New Pen(borderBrush, thickness)
                g.DrawPath(p, Guna.UI.Lib.GraphicsHelper.RoundRect(New Rectangle(x, y, w, h), offset))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The pen is disposed after drawing, but the brush stays with the caller.
    ''' </summary>
    Friend Shared Sub DrawPathOutline(ByVal g As Graphics, ByVal path As GraphicsPath, ByVal outlineBrush As Brush, ByVal thickness As Integer)

        Using pen As Pen = New Pen(outlineBrush, thickness)
            g.DrawPath(pen, path)
        End Using
    End Sub

    Friend Shared Sub DrawGradientPathOutline(ByVal g As Graphics, ByVal path As GraphicsPath, ByVal outlineBrush As LinearGradientBrush, ByVal thickness As Integer)

        Using pen As Pen = New Pen(outlineBrush, thickness)
            g.DrawPath(pen, path)
        End Using
    End Sub

    Friend Shared Sub DrawColorPathOutline(ByVal g As Graphics, ByVal path As GraphicsPath, ByVal outlineColor As Color, ByVal thickness As Integer)

        Using pen As Pen = New Pen(outlineColor, thickness)
            g.DrawPath(pen, path)
        End Using
    End Sub

    ''' <summary>
    ''' alpha replaces outlineColor's own alpha. Color.FromArgb throws ArgumentException if alpha is
    ''' outside 0 to 255.
    ''' </summary>
    Friend Shared Sub DrawAlphaPathOutline(ByVal g As Graphics, ByVal path As GraphicsPath, ByVal alpha As Integer, ByVal outlineColor As Color, ByVal thickness As Integer)

        Using pen As Pen = New Pen(Color.FromArgb(alpha, outlineColor), thickness)
            g.DrawPath(pen, path)
        End Using
    End Sub

    ''' <summary>
    ''' The image is scaled to imageSize whatever the source's own size is.
    ''' </summary>
    Friend Shared Sub DrawImageInBounds(ByVal g As Graphics, ByVal source As Image, ByVal imageSize As Size, ByVal x As Integer, ByVal y As Integer)
        g.DrawImage(source, New Rectangle(x, y, imageSize.Width, imageSize.Height))
    End Sub

    Friend Shared Sub DrawCenteredText(ByVal g As Graphics, ByVal text As String, ByVal textFont As Font, ByVal textColor As Color, ByVal bounds As Rectangle, ByVal horizontalAlignment As StringAlignment)

        ' NoWrap keeps the text on one line. Vertical alignment is always centred, and the
        ' caller picks the horizontal alignment.
        Using sf = New StringFormat() With {
                .FormatFlags = StringFormatFlags.NoWrap,
                .LineAlignment = StringAlignment.Center,
                .Alignment = horizontalAlignment}

            Using brush As SolidBrush = New SolidBrush(textColor)
                g.DrawString(text, textFont, brush, bounds, sf)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Maps the DrawingTextRenderingHint values onto System.Drawing's TextRenderingHint. A value
    ''' not listed leaves g's current hint unchanged.
    ''' </summary>
    Friend Shared Sub ApplyTextRenderingHint(ByVal g As Graphics, ByVal hint As DrawingTextRenderingHint)
        Select Case hint
            Case DrawingTextRenderingHint.AntiAlias
                g.TextRenderingHint = TextRenderingHint.AntiAlias
            Case DrawingTextRenderingHint.AntiAliasGridFit
                g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
            Case DrawingTextRenderingHint.ClearTypeGridFit
                g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
            Case DrawingTextRenderingHint.SingleBitPerPixel
                g.TextRenderingHint = TextRenderingHint.SingleBitPerPixel
            Case DrawingTextRenderingHint.SingleBitPerPixelGridFit
                g.TextRenderingHint = TextRenderingHint.SingleBitPerPixelGridFit
            Case DrawingTextRenderingHint.SystemDefault
                g.TextRenderingHint = TextRenderingHint.SystemDefault
        End Select
    End Sub

    ''' <summary>
    ''' The form for the controls that hold System.Drawing's hint: it is applied as it is.
    ''' </summary>
    Friend Shared Sub ApplyTextRenderingHint(ByVal g As Graphics, ByVal hint As TextRenderingHint)
        g.TextRenderingHint = hint
    End Sub

    ''' <summary>
    ''' Three shades of one accent: the hover shade is lighter than the primary one, and the pressed
    ''' shade is darker.
    ''' </summary>
    Friend Class AccentColors
        Public Shared PrimaryAccent As Color = Color.FromArgb(100, 88, 255)
        Public Shared HoverAccent As Color = Color.FromArgb(151, 143, 255)
        Public Shared PressedAccent As Color = Color.FromArgb(66, 58, 170)
    End Class
End Class
End Namespace
