' Picture box that can draw its content clipped to a rounded rectangle, and can imitate
' transparency by painting the siblings behind it first. When Radius is positive, OnPaint skips
' the base drawing. GetControlScreenshot renders either the image, placed by GetImgaeRectangle
' according to SizeMode, or a BaseColor fill into a bitmap the size of the control, and a texture
' brush fills that bitmap into a rounded path. Each property setter and each resize invalidates,
' so changes show at once.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.Lib

Namespace WinForms
    
    <ToolboxBitmap(GetType(PictureBox))>
    Public Class GunaPictureBox
        Inherits PictureBox

        Private _radius As Integer = 0
        Private _useTransfarantBackground As Boolean = False
        Private _baseColor As Color = Color.White

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            Size = New Size(120, 120)
        End Sub

        <DefaultValue(0)>
        Public Property Radius As Integer
            Get
                Return _radius
            End Get
            Set(ByVal value As Integer)
                _radius = value
                ' A rounded shape leaves its corners unpainted, so the back color is forced to
                ' transparent to let the parent show there.
                If value > 0 And BackColor <> Color.Transparent Then
                    BackColor = Color.Transparent
                End If
                Invalidate()
            End Set
        End Property

        <DefaultValue(False)>
        Public Property UseTransfarantBackground As Boolean
            Get
                Return _useTransfarantBackground
            End Get
            Set(ByVal value As Boolean)
                _useTransfarantBackground = value
                Invalidate()
            End Set
        End Property

        Public Property BaseColor As Color
            Get
                Return _baseColor
            End Get
            Set(ByVal value As Color)
                _baseColor = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            MyBase.OnPaintBackground(e)

            If _useTransfarantBackground Then
                Dim G As Graphics = e.Graphics
                G.SmoothingMode = SmoothingMode.AntiAlias
                G.PixelOffsetMode = PixelOffsetMode.HighQuality
                G.CompositingQuality = CompositingQuality.GammaCorrected

                If ((Not (Parent) Is Nothing)) Then
                    BackColor = Color.Transparent

                    ' Siblings with a higher child index sit behind this one in z-order. Walking
                    ' from the highest index down draws the farthest first, so nearer siblings
                    ' cover it.
                    Dim index As Integer = Parent.Controls.GetChildIndex(Me)
                    For i As Integer = Parent.Controls.Count - 1 To index + 1 Step -1
                        Dim c As Control = Parent.Controls(i)
                        Dim r As Rectangle = c.Bounds

                        If r.IntersectsWith(Bounds) Then
                            If c.Visible Then
                                ' The bitmap takes the resolution of the target graphics, and
                                ' DrawToBitmap renders the sibling as it currently appears.
                                Dim bmp As Bitmap = New Bitmap(c.Width, c.Height, G)
                                c.DrawToBitmap(bmp, c.ClientRectangle)
                                ' Shift the origin to the sibling's offset from this control,
                                ' draw, then shift back so the next sibling starts from the same
                                ' origin.
                                G.TranslateTransform(c.Left - Left, c.Top - Top)
                                G.DrawImage(bmp, Point.Empty)
                                G.TranslateTransform(Left - c.Left, Top - c.Top)
                                bmp.Dispose()
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        Private Function GetControlScreenshot() As Bitmap
            Dim bmp As New Bitmap(Width, Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                If Image Is Nothing Then
                    ' Without an image, the rounded shape is filled with BaseColor only.
                    g.FillRectangle(New System.Drawing.SolidBrush(_baseColor), ClientRectangle)
                    Return bmp
                End If
                g.DrawImage(Image, GetImgaeRectangle(SizeMode))
            End Using
            Return bmp
        End Function

        Private Function GetImgaeRectangle(ByVal sizeMode As PictureBoxSizeMode) As Rectangle
            Dim imageRect As Rectangle = GetClientRectangle(ClientRectangle, Padding)
            If Image IsNot Nothing Then
                Select Case (sizeMode)
                    Case PictureBoxSizeMode.Normal, PictureBoxSizeMode.AutoSize
                        imageRect.Size = Image.Size
                        Exit Select
                    Case PictureBoxSizeMode.CenterImage
                        ' Centers the image in the padded area. For example, a 100x100 area and a
                        ' 60x40 image give X 20 and Y 30; X and Y go negative when the image is
                        ' larger than the area.
                        imageRect.X = CInt(imageRect.X + ((imageRect.Width - Image.Width) / 2))
                        imageRect.Y = CInt(imageRect.Y + ((imageRect.Height - Image.Height) / 2))

                        imageRect.Size = Image.Size
                        Exit Select
                    Case PictureBoxSizeMode.Zoom
                        Dim imageSize As Size = Image.Size
                        ' The smaller scale fits both sides. For example, a 200x100 client and a
                        ' 50x50 image give a ratio of 2, and so a 100x100 rectangle at X 50, Y 0.
                        Dim ratio As Single = Math.Min(CSng(ClientRectangle.Width) / CSng(imageSize.Width), CSng(ClientRectangle.Height) / CSng(imageSize.Height))
                        imageRect.Width = CInt(imageSize.Width * ratio)
                        imageRect.Height = CInt(imageSize.Height * ratio)

                        imageRect.X = CInt((ClientRectangle.Width - imageRect.Width) / 2)
                        imageRect.Y = CInt((ClientRectangle.Height - imageRect.Height) / 2)
                        Exit Select
                End Select
            End If
            Return imageRect
        End Function

        ''' <summary>
        ''' Shrinks the rectangle inward by the padding on each side.
        ''' </summary>
        Private Function GetClientRectangle(ByVal r As Rectangle, ByVal p As Padding) As Rectangle
            r.X += p.Left
            r.Y += p.Top
            r.Width -= p.Horizontal
            r.Height -= p.Vertical
            Return r
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If _radius > 0 Then
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                ' The screenshot matches the control's size, so the brush's tiles line up with the
                ' control's own coordinates and show one copy.
                Using screenshot As Bitmap = GetControlScreenshot(), brush As New TextureBrush(screenshot)
                    brush.ScaleTransform(1, 1)
                    ' Twice the radius is passed to the helper. The path is one pixel smaller than
                    ' the control so that its right and bottom edges stay inside.
                    Using path As GraphicsPath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), (Radius * 2))
                        e.Graphics.FillPath(brush, path)
                    End Using
                End Using
            Else
                MyBase.OnPaint(e)
            End If
        End Sub

        ''' <summary>
        ''' Invalidate after base handling so that the new size repaints the whole surface,
        ''' including the rounded path.
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub


    End Class
End Namespace
