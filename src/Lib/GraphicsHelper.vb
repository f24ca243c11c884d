' Shared GDI+ helpers for WinForms painting. They draw edge shadows and borders, build dither
' brushes and rounded-rectangle paths, blend and parse colours, and recolour, smooth, fade, scale
' and base64-encode images. The methods are independent static calls that pass data along a few
' internal chains: the ToBrush and ToPen overloads funnel into their Color overloads, RoundRect
' into BuildRoundRectPath, and ImageReplaceColor and Smoothen share the IsColorEqual black test,
' with Smoothen also painting through AddColor. Brushes, pens, paths and bitmaps handed back are
' newly created, so the caller owns and disposes them.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports Singletons

Namespace [Lib]
Public Class GraphicsHelper
    Private Shared graphicsList As New Collection()
    Private Shared bitmapList As New Collection()

#Region "Drawing Methods"
    ''' <summary>
    ''' shadowDepth is the alpha at the outer edge and must be 0-255. The gradient fades to
    ''' transparent toward the inside of bounds. shadowSize must be above zero, because a gradient
    ''' brush cannot use an empty rectangle.
    ''' </summary>
    Public Shared Sub DrawLineShadow(ByVal graphics As Graphics, ByVal bounds As Rectangle, ByVal shadowColor As Color, ByVal shadowDepth As Integer, ByVal shadowSize As Integer, ByVal shadowAlign As WinForms.VerHorAlign)
        ' Color is a structure, so Nothing here means Color.Empty; an empty colour falls back to
        ' gray, while a named colour such as Color.Transparent does not compare equal and is kept.
        If shadowColor = Nothing Then shadowColor = Color.Gray
        ' Each case fills a strip shadowSize thick along one inner edge of bounds, with the
        ' full-alpha end on that edge. For example, HorizontalBottom with Y=10, Height=100 and
        ' shadowSize=8 fills rows 102 to 110. An alignment value not listed draws nothing.
        Select Case shadowAlign
            Case WinForms.VerHorAlign.HoriziontalTop
                Dim r As Rectangle
                r = New Rectangle(bounds.X, bounds.Y, bounds.Width, shadowSize)
                Using linearBrush As New LinearGradientBrush(r, Color.FromArgb(shadowDepth, shadowColor), Color.Transparent, LinearGradientMode.Vertical)
                    graphics.FillRectangle(linearBrush, r)
                End Using
            Case WinForms.VerHorAlign.HorizontalBottom
                Dim r As Rectangle
                r = New Rectangle(bounds.X, bounds.Y + (bounds.Height - shadowSize), bounds.Width, shadowSize)
                Using linearBrush As New LinearGradientBrush(r, Color.Transparent, Color.FromArgb(shadowDepth, shadowColor), LinearGradientMode.Vertical)
                    graphics.FillRectangle(linearBrush, r)
                End Using
            Case WinForms.VerHorAlign.VerticalLeft
                Dim r As Rectangle
                r = New Rectangle(bounds.X, bounds.Y, shadowSize, bounds.Height)
                Using linearBrush As New LinearGradientBrush(r, Color.FromArgb(shadowDepth, shadowColor), Color.Transparent, LinearGradientMode.Horizontal)
                    graphics.FillRectangle(linearBrush, r)
                End Using
            Case WinForms.VerHorAlign.VerticalRight
                Dim r As Rectangle
                r = New Rectangle(bounds.X + (bounds.Width - shadowSize), bounds.Y, shadowSize, bounds.Height)
                Using linearBrush As New LinearGradientBrush(r, Color.Transparent, Color.FromArgb(shadowDepth, shadowColor), LinearGradientMode.Horizontal)
                    graphics.FillRectangle(linearBrush, r)
                End Using
        End Select
    End Sub

    Public Shared Sub DrawBorder(ByVal graphics As Graphics, ByVal bounds As Rectangle, ByVal color As Color, ByVal style As ButtonBorderStyle)
        ' Delegates entirely to the WinForms ControlPaint routine, which draws the one-pixel style
        ' border around bounds.
        ControlPaint.DrawBorder(graphics, bounds, color, style)
    End Sub

    Public Shared Sub DrawBorder(ByVal graphics As Graphics, ByVal bounds As Rectangle, ByVal color As Color, ByVal width As Integer, ByVal style As DashStyle)
        ' A pen is centred on the rectangle outline, so doubling the width puts about width pixels
        ' inside bounds and the rest outside, where clipping may hide it; width 3 gives a 6-pixel
        ' pen with 3 pixels inward.
        Dim penWidth As Integer = width * 2
        Dim pen As New Pen(color, penWidth)
        With graphics
            pen.DashStyle = style
            .DrawRectangle(pen, New Rectangle(bounds.X, bounds.Y, bounds.Width, bounds.Height))
        End With
    End Sub

    ''' <summary>
    ''' Builds a 2x2 checkerboard, color1 on the (0,0)-(1,1) diagonal and color2 on the other, that
    ''' a TextureBrush tiles across any fill area.
    ''' </summary>
    Public Shared Function CreateDitherBrush(ByVal color1 As System.Drawing.Color, ByVal color2 As System.Drawing.Color) As Brush
        Using patternBitmap As Bitmap = New Bitmap(2, 2)
            patternBitmap.SetPixel(0, 0, color1)
            patternBitmap.SetPixel(0, 1, color2)
            patternBitmap.SetPixel(1, 1, color1)
            patternBitmap.SetPixel(1, 0, color2)
            Return New TextureBrush(patternBitmap)
        End Using
    End Function

    Public Shared Sub DrawFlatBorderWithSize(ByVal g As Graphics, ByVal r As Rectangle, ByVal c As Color, ByVal size As Integer)
        ' create a boolean to decide if the brush needs to be disopsed
        Dim dispose As Boolean = c.IsSystemColor

        ' The dispose flag starts as "is a system colour" and is then overwritten by the branches
        ' below; the Finally block disposes only when the flag is False.
        Dim br As SolidBrush = Nothing

        ' A system colour with size 1 or less uses the shared system brush. The Finally block
        ' skips disposing that brush, so it stays usable elsewhere. Every other case creates its
        ' own SolidBrush, which the Finally block disposes.
        If size > 1 Then
            br = New SolidBrush(c)
            dispose = False
        ElseIf dispose Then
            br = System.Drawing.SystemBrushes.FromSystemColor(c)
        Else
            br = New SolidBrush(c)
        End If

        ' Size is clamped to the smaller side, then left and right bars take the full height while
        ' top and bottom bars are inset by size at each end so corners are not painted twice. With
        ' r 100x40 and size 5, the top bar spans x 5 to 95, width 90.
        Try
            ' draw the rectangle
            size = Math.Min(size, Math.Min(r.Width, r.Height))

            ' left
            g.FillRectangle(br, r.X, r.Y, size, r.Height)
            ' right
            g.FillRectangle(br, r.X + r.Width - size, r.Y, size, r.Height)
            ' top
            g.FillRectangle(br, r.X + size, r.Y, r.Width - size * 2, size)
            ' bottom
            g.FillRectangle(br, r.X + size, r.Y + r.Height - size, r.Width - size * 2, size)
        Finally

            ' dispose the brush
            If Not dispose Then
                If br IsNot Nothing Then
                    br.Dispose()
                End If
            End If
        End Try
    End Sub
#End Region

#Region "Color Operation Methods"

    ''' <summary>
    ''' Averages all four channels, alpha included. CInt rounds halves to the even integer, so 255
    ''' and 0 give 127.5 and then 128, while 0 and 1 give 0.5 and then 0.
    ''' </summary>
    Public Shared Function MixedColor(ByVal color1 As Color, ByVal color2 As Color) As Color
        Dim color1_a As Byte = color1.A
        Dim color1_r As Byte = color1.R
        Dim color1_g As Byte = color1.G
        Dim color1_b As Byte = color1.B
        Dim color2_a As Byte = color2.A
        Dim color2_r As Byte = color2.R
        Dim color2_g As Byte = color2.G
        Dim color2_b As Byte = color2.B

        Dim alpha As Integer = CInt((CInt(color1_a) + color2_a) / 2.0)
        Dim red As Integer = CInt((CInt(color1_r) + color2_r) / 2.0)
        Dim green As Integer = CInt((CInt(color1_g) + color2_g) / 2.0)
        Dim blue As Integer = CInt((CInt(color1_b) + color2_b) / 2.0)

        Return Drawing.Color.FromArgb(alpha, red, green, blue)
    End Function

    ''' <summary>
    ''' The colour percent of the way from fromColor to toColor, each channel (alpha too) moved
    ''' linearly: 0 gives fromColor and 100 gives toColor. Percent is held within 0 to 100.
    ''' </summary>
    Public Shared Function GetColorScale(ByVal percent As Integer, ByVal fromColor As Color, ByVal toColor As Color) As Color
        ' Percent is clamped before scaling, so 150 acts as 100 and -10 as 0. The CInt on the
        ' target channel keeps the subtraction signed. Example: R from 0 to 200 at 50 percent
        ' gives 0 + 200 * 0.5 = 100.
        Dim p As Double = Math.Max(0, Math.Min(100, percent)) / 100.0
        Return Color.FromArgb(CInt(fromColor.A + (CInt(toColor.A) - fromColor.A) * p),
                              CInt(fromColor.R + (CInt(toColor.R) - fromColor.R) * p),
                              CInt(fromColor.G + (CInt(toColor.G) - fromColor.G) * p),
                              CInt(fromColor.B + (CInt(toColor.B) - fromColor.B) * p))
    End Function

    ''' <summary>
    ''' Reads a "#rrggbb" colour.
    ''' </summary>
    Public Shared Function ColorFromHex(ByVal hex As String) As Color
        ' Leading '#' characters are stripped and the rest is parsed as base 16; the Or with
        ' &HFF000000 forces the alpha byte to FF, so "#336699" becomes opaque 0xFF336699 and any
        ' alpha in eight-digit input is overwritten. Non-hex text makes Convert throw.
        Return Color.FromArgb(Convert.ToInt32(hex.TrimStart("#"c), 16) Or &HFF000000)
    End Function

    ''' <summary>
    ''' The library's primary accent colour.
    ''' </summary>
    Public Shared Function GetMainColor() As Color
        Return PaintHelper.AccentColors.PrimaryAccent
    End Function

#End Region

#Region "Effects Methods"

    Public Shared Sub ShadowForm(ByVal form As Form)
        ' The new instance is not kept; whatever shadow behaviour exists is left to the ShadowForm
        ' constructor given the form.
        Dim shadow As New WinForms.ShadowForm(form)
    End Sub

#End Region

#Region "Converting Methods"

    ''' <summary>
    ''' Every ToBrush overload reduces its arguments to one Color and ends in the Color overload, so
    ''' each call returns a fresh SolidBrush. Color.FromArgb throws for component values outside 0
    ''' to 255.
    ''' </summary>
    Overloads Shared Function ToBrush(ByVal A As Integer, ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Brush
        Return ToBrush(Color.FromArgb(A, R, G, B))
    End Function
 
    Overloads Shared Function ToBrush(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Brush
        Return ToBrush(Color.FromArgb(R, G, B))
    End Function
   
    Overloads Shared Function ToBrush(ByVal A As Integer, ByVal C As Color) As Brush
        Return ToBrush(Color.FromArgb(A, C))
    End Function
  
    Overloads Shared Function ToBrush(ByVal Pen As Pen) As Brush
        Return ToBrush(Pen.Color)
    End Function
   
    Overloads Shared Function ToBrush(ByVal Color As Color) As Brush
        Return New SolidBrush(Color)
    End Function

    Overloads Shared Function ToPen(ByVal A As Integer, ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Pen
        Return ToPen(Color.FromArgb(A, R, G, B))
    End Function

    Overloads Shared Function ToPen(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Pen
        Return ToPen(Color.FromArgb(R, G, B))
    End Function

    Overloads Shared Function ToPen(ByVal A As Integer, ByVal C As Color) As Pen
        Return ToPen(Color.FromArgb(A, C))
    End Function
 
    Overloads Shared Function ToPen(ByVal Color As Color) As Pen
        ' A Pen built from a brush takes the brush's colour and a width of 1.
        Return ToPen(New SolidBrush(Color))
    End Function

    Overloads Shared Function ToPen(ByVal Brush As SolidBrush) As Pen
        Return New Pen(Brush)
    End Function

#End Region

#Region "Image Handlers"


    Public Shared Function ImageReplaceColor(ByVal image As System.Drawing.Image, ByVal oldColor As System.Drawing.Color, ByVal newColor As System.Drawing.Color) As System.Drawing.Bitmap
        Dim bm As System.Drawing.Bitmap = New System.Drawing.Bitmap(image.Width, image.Height)
        ' The result starts as a blank bitmap of the source size, and
        ' PaintHelper.DrawRecoloredImage is given a Graphics on it covering the whole bitmap as
        ' its target.
        PaintHelper.DrawRecoloredImage(System.Drawing.Graphics.FromImage(bm), image, New System.Drawing.Rectangle(0, 0, bm.Width, bm.Height), oldColor, newColor)
        Return bm
    End Function

    ''' <summary>
    ''' Works on a copy, so the source image is untouched. Every pixel whose RGB is not pure black
    ''' is set to newColor, alpha included, while black pixels of any alpha are kept; a fully
    ''' transparent white pixel is therefore replaced.
    ''' </summary>
    Public Shared Function ImageReplaceColor(ByVal image As System.Drawing.Image, ByVal newColor As System.Drawing.Color) As System.Drawing.Image
        Dim DuplicateImage As System.Drawing.Bitmap = New System.Drawing.Bitmap(image)
        Dim h As Integer = 0

        While (h < DuplicateImage.Height)
            Dim w As Integer = 0

            While (w < DuplicateImage.Width)

                If (IsColorEqual(DuplicateImage.GetPixel(w, h)) = False) Then
                    DuplicateImage.SetPixel(w, h, newColor)
                End If

                w = w + 1
            End While

            h = h + 1
        End While

        Return DuplicateImage
    End Function

    ''' <summary>
    ''' Tests only for pure black RGB and ignores alpha, so transparent black also counts as black.
    ''' </summary>
    Private Shared Function IsColorEqual(ByVal color As System.Drawing.Color) As Boolean
        Return color.R = 0 AndAlso color.G = 0 AndAlso color.B = 0
    End Function

    ''' <summary>
    ''' Slides a 2x2 window over the copy. Index 0 is top-left, 1 top-right, 2 bottom-left and 3
    ''' bottom-right. When one diagonal holds two equal non-black pixels and a corner on the other
    ''' diagonal is black, that black corner is recorded as a stair step.
    ''' </summary>
    Public Shared Function Smoothen(ByVal image As Image) As Image
        Dim DuplicateImage As Bitmap = New Bitmap(image)
        Dim ImageColors As System.Collections.Generic.List(Of Integer()) = New System.Collections.Generic.List(Of Integer())()
        Dim y As Integer = 0

        ' Stops one short of each edge because the window reads x+1 and y+1; an image one pixel
        ' wide or tall is returned unchanged.
        While (y < DuplicateImage.Height - 1)
            Dim x As Integer = 0

            While (x < DuplicateImage.Width - 1)
                Dim fourColors() As  System.Drawing.Color = New  System.Drawing.Color(3) {}
                fourColors(0) = DuplicateImage.GetPixel(x, y)
                fourColors(2) = DuplicateImage.GetPixel(x, y + 1)
                fourColors(1) = DuplicateImage.GetPixel(x + 1, y)
                fourColors(3) = DuplicateImage.GetPixel(x + 1, y + 1)

                If (fourColors(1) = fourColors(2)) Then

                    If (IsColorEqual(fourColors(1)) = False) Then

                        If (IsColorEqual(fourColors(0)) = True) Then
                            Dim positions As Integer() = {x, y}
                            ImageColors.Add(positions)
                        End If
                    End If
                End If

                If (fourColors(0) = fourColors(3)) Then

                    If (IsColorEqual(fourColors(0)) = False) Then

                        If (IsColorEqual(fourColors(2)) = True) Then
                            Dim positions As Integer() = {x, y + 1}
                            ImageColors.Add(positions)
                        End If
                    End If
                End If

                If (fourColors(0) = fourColors(3)) Then

                    If (IsColorEqual(fourColors(0)) = False) Then

                        If (IsColorEqual(fourColors(1)) = True) Then
                            Dim positions As Integer() = {x + 1, y}
                            ImageColors.Add(positions)
                        End If
                    End If
                End If

                If (fourColors(1) = fourColors(2)) Then

                    If (IsColorEqual(fourColors(1)) = False) Then

                        If (IsColorEqual(fourColors(3)) = True) Then
                            Dim positions As Integer() = {x + 1, y + 1}
                            ImageColors.Add(positions)
                        End If
                    End If
                End If

                x = x + 1
            End While

            y = y + 1
        End While

        ' Positions are collected first and painted afterwards, so pixels painted in this pass
        ' cannot change which windows matched. A position recorded twice is simply painted twice.
        ' The fill is AddColor(Black, 211 gray), where 105.5 rounds to even, giving opaque
        ' (106,106,106).
        For i As Integer = 0 To ImageColors.Count - 1
            DuplicateImage.SetPixel(ImageColors(i)(0), ImageColors(i)(1), AddColor(System.Drawing.Color.Black, System.Drawing.Color.FromArgb(211, 211, 211)))
        Next

        Return DuplicateImage
    End Function

    Public Shared Function SetImageOpacity(ByVal image As Image, ByVal opacity As Single) As Bitmap
        Try
            Dim bmp As Bitmap = New Bitmap(image.Width, image.Height)
            Using graphics As Graphics = Graphics.FromImage(bmp)
                Dim colormatrix As ColorMatrix = New ColorMatrix()
                ' The default ColorMatrix is identity, and Matrix33 scales alpha only, so opacity
                ' 0.5 halves every pixel's alpha while leaving RGB alone.
                colormatrix.Matrix33 = opacity
                Dim imgAttribute As ImageAttributes = New ImageAttributes()
                imgAttribute.SetColorMatrix(colormatrix, ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)
                graphics.DrawImage(image, New Rectangle(0, 0, bmp.Width, bmp.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, imgAttribute)
            End Using
            Return bmp
        Catch e As Exception
            ' Any failure, including a zero-sized image, yields Nothing rather than an exception.
            Return Nothing
        End Try
    End Function

#End Region

#Region "Encoding Methods"

    ''' <summary>
    ''' Encodes the image bytes in the given file format; any exception during save or encoding
    ''' makes the method return an empty string instead of throwing.
    ''' </summary>
    Public Shared Function ConvertImageToBase64(ByVal image As Image, ByVal format As ImageFormat) As String
        Dim base64 As String
        Try
            Using stream As MemoryStream = New MemoryStream()
                image.Save(stream, format)
                Dim bytes As Byte() = stream.ToArray()
                base64 = Convert.ToBase64String(bytes)
                stream.Close()
            End Using
        Catch ex As Exception
            base64 = ""
        End Try
        Return base64
    End Function

    ''' <summary>
    ''' Malformed base64 or bytes that do not decode as an image both return Nothing. The True
    ''' argument asks GDI+ to apply colour management embedded in the image.
    ''' </summary>
    Public Shared Function ConvertBase64ToImage(ByVal base64String As String) As Image
        Dim image As Image
        Try
            Dim bytes As Byte() = Convert.FromBase64String(base64String)
            Using ms As MemoryStream = New MemoryStream(bytes, 0, bytes.Length)
                ms.Write(bytes, 0, bytes.Length)
                image = Drawing.Image.FromStream(ms, True)
            End Using
        Catch ex As Exception
            image = Nothing
        End Try
        Return image
    End Function

#End Region

    Friend Shared Function ScaleImageToFit(ByVal imageToLimit As Image, ByVal ImageLimitRectangle As Rectangle) As Image
        Dim fullWidth As Integer = imageToLimit.Width
        Dim fullHeight As Integer = imageToLimit.Height

        'calculate aspect ratio
        Dim widthAspect As Single = CSng(ImageLimitRectangle.Width) / fullWidth
        Dim heightAspect As Single = CSng(ImageLimitRectangle.Height) / fullHeight
        ' Taking the smaller ratio makes the image fit the rectangle in both directions while
        ' keeping its proportions. Example: 400x200 into 100x100 gives ratios 0.25 and 0.5, so
        ' 0.25 is used and the result is 100x50. Smaller images are scaled up the same way.
        Dim usedAspect As Single = If(heightAspect < widthAspect, heightAspect, widthAspect)

        'Now calculate the rectangle the image will be drawn at
        Dim limitedWidth As Integer = CInt(fullWidth * usedAspect)
        Dim limitedHeight As Integer = CInt(fullHeight * usedAspect)
        ' GetThumbnailImage returns a new image at the computed size; the abort callback is unused
        ' here.
        Return imageToLimit.GetThumbnailImage(limitedWidth, limitedHeight, Nothing, IntPtr.Zero)
    End Function

#Region "Rounder"

    Overloads Shared Function RoundRect(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Radius As Integer) As Drawing2D.GraphicsPath
        Return BuildRoundRectPath(New Rectangle(X, Y, Width, Height), Radius)
    End Function
 
    Overloads Shared Function RoundRect(ByVal Rect As Rectangle, ByVal Radius As Integer) As Drawing2D.GraphicsPath
        Return BuildRoundRectPath(Rect, Radius)
    End Function
 
    ''' <summary>
    ''' Radius is used as the width and height of each corner arc's bounding box, so the visible
    ''' corner curve has half that radius; a 20 value on a 100x50 rect gives 10-pixel corners. The
    ''' arcs run clockwise from top-left, the path joins consecutive arcs with straight edges, and
    ''' CloseFigure adds the left edge.
    ''' </summary>
    Private Shared Function BuildRoundRectPath(ByVal rect As Rectangle, ByVal radius As Single) As Drawing2D.GraphicsPath
        Dim Path As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath 'initialize a new instance of GraphicsPath
        Path.AddArc(rect.X, rect.Y, radius, radius, 180, 90) 'top left corner
        Path.AddArc(rect.X + rect.Width - radius, rect.Y, radius, radius, 270, 90) 'top right corner
        Path.AddArc(rect.X + rect.Width - radius, rect.Y + rect.Height - radius, radius, radius, 0, 90) 'bottom right corner
        Path.AddArc(rect.X, rect.Y + rect.Height - radius, radius, radius, 90, 90) 'bottom left corner
        Path.CloseFigure() 'close the figure
        Return Path 'return the graphicspath
    End Function

#End Region

    ''' <summary>
    ''' Averages red, green and blue only; the three-argument FromArgb makes the result fully opaque
    ''' whatever the inputs' alpha. Summing in Integer keeps 255 + 255 from overflowing a Byte, and
    ''' halves round to even.
    ''' </summary>
    Public Shared Function AddColor(ByVal color1 As Color, ByVal color2 As Color) As Color
        Dim color1_r As Byte = color1.R
        Dim color1_g As Integer = color1.G
        Dim color1_b As Integer = color1.B
        Dim color2_r As Integer = color2.R
        Dim color2_g As Integer = color2.G
        Dim color2_b As Integer = color2.B

        Dim red As Integer = CInt((color1_r + color2_r) / 2.0)
        Dim green As Integer = CInt((color1_g + color2_g) / 2.0)
        Dim blue As Integer = CInt((color1_b + color2_b) / 2.0)

        Return Color.FromArgb(red, green, blue)
    End Function
End Class
End Namespace
