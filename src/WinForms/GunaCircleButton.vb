' Draws a round clickable control: an ellipse filled with a base color, with an optional border
' and focus ring, and an image, text or both centred inside. Mouse handlers record a MouseState,
' and OnPaint reads it to choose idle, hover or pressed colors and the hover image. With Animated
' off, each state change just repaints; with it on, two animation managers drive the repaints, one
' fading between idle and hover colors and one drawing click ripples clipped to the ellipse.
' Space, Return and PerformClick all go through OnClick, which also passes DialogResult to the
' containing form. An optional background mode paints the sibling controls behind this one into
' its background.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.Animation.Material
Imports Guna.UI.Lib
Imports Singletons

Namespace WinForms
    <ToolboxBitmap(GetType(Button))>
    Public Class GunaCircleButton : Inherits Control : Implements IButtonControl

        ''' <summary>
        ''' Read by OnClick: any value other than None is copied onto the containing form when the
        ''' button is clicked.
        ''' </summary>
        Public Property DialogResult As DialogResult Implements IButtonControl.DialogResult

        Public Sub NotifyDefault(value As Boolean) Implements IButtonControl.NotifyDefault

        End Sub

        ''' <summary>
        ''' Does nothing while the control is disabled, so keyboard activation (OnKeyDown) cannot
        ''' click a disabled button either.
        ''' </summary>
        Public Sub PerformClick() Implements IButtonControl.PerformClick

            If Enabled Then OnClick(EventArgs.Empty)

        End Sub

#Region "Variables"
        ''' <summary>
        ''' Color.Empty is the off value: DrawFocus draws a focus ring only when this has been set
        ''' to a real color.
        ''' </summary>
        Private _focusedColor As Color = Color.Empty
        Private _textRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault
        Private _image As Image
        ''' <summary>
        ''' Sets where the image is drawn and the layout of any text below it (DrawContent,
        ''' GetImageCenterX/Y), whatever the image's own pixel size.
        ''' </summary>
        Private _imageSize As Size = New Size(52, 52)
        Private _baseColor As Color
        ''' <summary>
        ''' Added to _textImageSpacing in DrawContent; half the sum moves the image up and half
        ''' moves the text down, so larger values push them apart.
        ''' </summary>
        Private _textImageOffsetY As Integer = 0
        ''' <summary>
        ''' Zero means no border is drawn, because DrawBorders skips any thickness that is not
        ''' positive.
        ''' </summary>
        Private _borderSize As Integer = 0
        Private _borderColor As Color = Color.Black
        Private _onHoverBorderColor As Color = Color.Black
        Private _onHoverForeColor As Color = Color.White
        Private _onHoverBaseColor As Color
        Private _onHoverImage As Image
        Private _onPressedColor As Color = Color.Black
        ''' <summary>
        ''' Used in two places: the blend amount toward OnPressedColor while the mouse is down with
        ''' Animated off, and, when zero, a switch that turns off the click ripple with Animated on.
        ''' </summary>
        Private _onPressedDepth As Integer = 30
        Private _animated As Boolean
        ''' <summary>
        ''' Amount the click-ripple manager advances on each step; the setter keeps it within (0,
        ''' 10].
        ''' </summary>
        Private _animationSpeed As Single = 0.03F
        ''' <summary>
        ''' Step size for the idle-to-hover color fade; the same range rule applies as for
        ''' _animationSpeed.
        ''' </summary>
        Private _animationHoverSpeed As Single = 0.07F
        Private _useTransfarantBackground As Boolean = False

        ''' <summary>
        ''' Tracks click ripples; each running animation keeps the point that was clicked, and
        ''' DrawRipple reads that point.
        ''' </summary>
        Private AnimationManager As AnimationManager
        ''' <summary>
        ''' Tracks one hover progress value, which OnPaint turns into a blend of the idle and hover
        ''' colors.
        ''' </summary>
        Private HoverAnimationManager As AnimationManager
#End Region

        ''' <summary>
        ''' Field initializers have already run at this point, so InitializeAnimationManager sees
        ''' the default speeds. The accent colors are assigned last and replace the unset base and
        ''' hover base colors.
        ''' </summary>
        Public Sub New()
            ControlInitializer.Initialize()
            ' UserPaint is needed so that OnPaint does all the drawing;
            ' SupportsTransparentBackColor lets OnPaintBackground set BackColor to Transparent
            ' without an exception.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True
            Font = PaintHelper.DefaultFont
            ForeColor = Color.White
            Size = New Size(120, 120)
            InitializeAnimationManager()
            _onHoverBaseColor = PaintHelper.AccentColors.HoverAccent
            _baseColor = PaintHelper.AccentColors.PrimaryAccent
        End Sub

        <Category("Options"), Localizable(False)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(5)>
        Public Property TextRenderingHint As DrawingTextRenderingHint
            Get
                Return _textRenderingHint
            End Get
            Set
                _textRenderingHint = Value
                Invalidate()
            End Set
        End Property

        Public Property Image As Image
            Get
                Return _image
            End Get
            Set
                _image = Value
                Invalidate()
            End Set
        End Property

        Public Property ImageSize As Size
            Get
                Return _imageSize
            End Get
            Set
                _imageSize = Value
                Invalidate()
            End Set
        End Property

        Public Property BaseColor As Color
            Get
                Return _baseColor
            End Get
            Set
                _baseColor = Value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property TextImageOffsetY As Integer
            Get
                Return _textImageOffsetY
            End Get
            Set
                _textImageOffsetY = Value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property BorderSize As Integer
            Get
                Return _borderSize
            End Get
            Set
                _borderSize = Value
                Invalidate()
            End Set
        End Property

        Public Property FocusedColor As Color
            Get
                Return _focusedColor
            End Get
            Set
                _focusedColor = Value
                Invalidate()
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set
                _borderColor = Value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverBorderColor As Color
            Get
                Return _onHoverBorderColor
            End Get
            Set
                _onHoverBorderColor = Value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverForeColor As Color
            Get
                Return _onHoverForeColor
            End Get
            Set
                _onHoverForeColor = Value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverBaseColor As Color
            Get
                Return _onHoverBaseColor
            End Get
            Set
                _onHoverBaseColor = Value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverImage As Image
            Get
                Return _onHoverImage
            End Get
            Set
                _onHoverImage = Value
                Invalidate()
            End Set
        End Property

        Public Property OnPressedColor As Color
            Get
                Return _onPressedColor
            End Get
            Set
                _onPressedColor = Value
                Invalidate()
            End Set
        End Property

        <DefaultValue(30)>
        Public Property OnPressedDepth As Integer
            Get
                Return _onPressedDepth
            End Get
            Set
                _onPressedDepth = Value
                Invalidate()
            End Set
        End Property

        <DefaultValue(False)>
        Public Property Animated As Boolean
            Get
                Return _animated
            End Get
            Set
                _animated = Value
            End Set
        End Property

        <DefaultValue(0.03)>
        Public Property AnimationSpeed As Single
            Get
                Return _animationSpeed
            End Get
            Set
                ' Any value that is not positive or is above 10 is replaced with 1.0 rather than
                ' rejected; for example 0 or 12 both become 1.0, while 0.05 is kept.
                If Value <= 0 OrElse Value > 10 Then
                    _animationSpeed = 1.0F
                Else
                    _animationSpeed = Value
                End If
                ' Copies the new step into the live manager so that later ripples use it; the
                ' constructor has already created the manager.
                If AnimationManager IsNot Nothing Then AnimationManager.Increment = _animationSpeed
            End Set
        End Property

        <DefaultValue(0.07)>
        Public Property AnimationHoverSpeed As Single
            Get
                Return _animationHoverSpeed
            End Get
            Set
                ' Same clamping as AnimationSpeed: a value of 0 or less, or above 10, becomes 1.0.
                If Value <= 0 OrElse Value > 10 Then
                    _animationHoverSpeed = 1.0F
                Else
                    _animationHoverSpeed = Value
                End If
                If HoverAnimationManager IsNot Nothing Then HoverAnimationManager.Increment = _animationHoverSpeed
            End Set
        End Property

        <DefaultValue(False)>
        Public Property UseTransfarantBackground As Boolean
            Get
                Return _useTransfarantBackground
            End Get
            Set
                _useTransfarantBackground = Value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' When the option is on, the base background is painted first and then siblings that
        ''' overlap this control are drawn over it, so the round control appears to sit on top of
        ''' them.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)

            If _useTransfarantBackground Then
                Dim g As Graphics = e.Graphics
                ' make the graphics object smooth
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                g.CompositingQuality = CompositingQuality.GammaCorrected

                If Parent IsNot Nothing Then
                    ' The back color is set to Transparent on every paint while this mode is on,
                    ' so the base call on later paints fills with the parent's background.
                    BackColor = Color.Transparent
                    ' back up objects index before doing any change
                    Dim i As Integer = Parent.Controls.IndexOf(Me)
                    ' loop through the upper objects
                    For index As Integer = Parent.Controls.Count - 1 To i + 1 Step -1
                        ' get each control objects
                        Dim sibling As Control = Parent.Controls(index)
                        ' get the control bounds
                        Dim siblingBounds As Rectangle = sibling.Bounds
                        ' check if the control object overlaps this control
                        If siblingBounds.IntersectsWith(Bounds) AndAlso sibling.Visible = True Then
                            ' create new bitmap based on how much the control is wide and height
                            Dim bmp As New Bitmap(sibling.Width, sibling.Height, g)
                            ' render the control object to this bitmap
                            sibling.DrawToBitmap(bmp, sibling.ClientRectangle)
                            ' draw the resulting image back at the control position
                            g.TranslateTransform(sibling.Left - Left, sibling.Top - Top)
                            ' The first translate moves the origin to the sibling's position
                            ' relative to this control; for example, a sibling at Left 10 with
                            ' this control at Left 40 is drawn 30 px to the left. The second
                            ' translate undoes the first, so the next sibling starts from the same
                            ' origin.
                            g.DrawImage(bmp, Point.Empty)
                            g.TranslateTransform(Left - sibling.Left, Top - sibling.Top)
                            ' dispose the temp bitmap
                            bmp.Dispose()
                        End If
                    Next index
                End If
            End If
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            ' Taking focus first means a click also shows the focus ring, and a later Space or
            ' Return press reaches this control.
            Focus()
            ' As a form's button does: a DialogResult closes the modal dialog.
            If DialogResult <> Windows.Forms.DialogResult.None AndAlso FindForm() IsNot Nothing Then FindForm().DialogResult = DialogResult
            ' The base call raises the Click event after the form's DialogResult is set, so
            ' handlers can still read or change it.
            MyBase.OnClick(e)
        End Sub

        ''' <summary>
        ''' Focus changes only repaint, because DrawFocus checks Focused while painting.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
            ' Space and Return both click the button. SuppressKeyPress stops the key from also
            ' producing a KeyPress character.
            If kevent.KeyCode = Keys.Space OrElse kevent.KeyCode = Keys.[Return] Then
                PerformClick()
                kevent.SuppressKeyPress = True
            End If

            MyBase.OnKeyDown(kevent)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            ' Repaints on every resize because all geometry (ellipse, ripple size, image centre)
            ' is computed from the current Width and Height.
            Invalidate()

            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' Each manager is created only if it is missing, so a second call keeps the existing
        ''' managers and their handlers. The click manager eases out; the hover manager moves
        ''' linearly.
        ''' </summary>
        Private Sub InitializeAnimationManager()
            If AnimationManager Is Nothing Then
                AnimationManager = New AnimationManager(False) With {
                .Increment = _animationSpeed,
                .AnimationType = AnimationType.EaseOut
            }
                AddHandler AnimationManager.OnAnimationProgress, AddressOf AnimationManager_OnAnimationProgress
            End If

            If HoverAnimationManager Is Nothing Then
                HoverAnimationManager = New AnimationManager(True) With {
                .Increment = _animationHoverSpeed,
                .AnimationType = AnimationType.Linear
            }
                AddHandler HoverAnimationManager.OnAnimationProgress, AddressOf HoverAnimationManager_OnAnimationProgress
            End If
        End Sub

        ''' <summary>
        ''' Each progress tick from either manager only asks for a repaint; OnPaint reads the
        ''' current progress values itself.
        ''' </summary>
        Private Sub HoverAnimationManager_OnAnimationProgress(sender As Object)
            Invalidate()
        End Sub

        Private Sub AnimationManager_OnAnimationProgress(sender As Object)
            Invalidate()
        End Sub

        ''' <summary>
        ''' Shared state between the mouse handlers and OnPaint; OnPaint reads it to choose colors
        ''' and to choose between the hover image and the normal image.
        ''' </summary>
        Public MouseState As MouseState = MouseState.OUT
        Private _textImageSpacing As Integer = 10

        ''' <summary>
        ''' With Animated off, any mouse button shows the pressed look. With it on, only the left
        ''' button counts, nothing happens at design time, and a new ripple starts only when none is
        ''' running, so fast repeated clicks do not stack ripples.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If Not Animated Then
                MouseState = MouseState.DOWN
                Invalidate()
            Else
                If Not DesignMode Then
                    If e.Button = MouseButtons.Left Then
                        MouseState = MouseState.DOWN
                        If Not AnimationManager.IsAnimating() Then
                            AnimationManager.StartNewAnimation(AnimationDirection.[In], e.Location, Nothing)
                        End If
                    End If
                End If
            End If

            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>
        ''' Releasing the mouse always returns to HOVER, even if the pointer has left the control.
        ''' In animated mode the hover fade is started again in the In direction.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MouseState = MouseState.HOVER
            If Not Animated Then
                Invalidate()
            Else
                If Not DesignMode Then
                    HoverAnimationManager.StartNewAnimation(AnimationDirection.[In], Nothing)
                End If
            End If

            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MouseState = MouseState.HOVER
            If Not Animated Then
                Invalidate()
            Else
                If Not DesignMode Then
                    HoverAnimationManager.StartNewAnimation(AnimationDirection.[In], Nothing)
                End If
            End If

            MyBase.OnMouseEnter(e)
        End Sub

        ''' <summary>
        ''' Leaving sets OUT and, in animated mode, runs the hover fade in the Out direction so the
        ''' colors go back to idle.
        ''' </summary>
        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MouseState = MouseState.OUT
            If Not Animated Then
                Invalidate()
            Else
                If Not DesignMode Then
                    HoverAnimationManager.StartNewAnimation(AnimationDirection.[Out], Nothing)
                End If
            End If

            MyBase.OnMouseLeave(e)
        End Sub

        ''' <summary>
        ''' With no target, the ripples are drawn into a new bitmap the size of the control, which
        ''' the caller owns and must dispose; with a target, they are drawn straight onto it and
        ''' Nothing is returned.
        ''' </summary>
        Private Function DrawRipple(Optional target As Graphics = Nothing) As Bitmap
            Dim rippleWidth As Integer = Width
            Dim rippleImage As Bitmap = If(target Is Nothing, New Bitmap(rippleWidth, Height), Nothing)
            Dim rippleGraphics As Graphics = If(target IsNot Nothing, target, Graphics.FromImage(rippleImage))
            rippleGraphics.SmoothingMode = SmoothingMode.AntiAlias
            ' Draw animate progress.
            For animationIndex As Integer = 0 To AnimationManager.GetAnimationCount() - 1
                ' Opacity falls as each ripple grows: progress 0 gives alpha 101, 0.5 gives 51 and
                ' 1 gives 1, so finished ripples have almost faded out.
                Dim animationValue As Double = AnimationManager.GetProgress(animationIndex)
                Dim animationSource As Point = AnimationManager.GetSource(animationIndex)
                ' Setup the background brush which reacts with mouse click.
                Using rippleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101D - (animationValue * 100D)), _onPressedColor))
                    ' The ripple rippleWidth grows to twice the width. For example, progress 0.5 on a
                    ' 120 px button gives a 120 px circle centred on the click point.
                    Dim rippleSize As Integer = CInt(animationValue * rippleWidth * 2)
                    ' Draw an circle shape with moving source (ripple-like effect).
                    rippleGraphics.FillEllipse(rippleBrush, New Rectangle(CInt(animationSource.X - (rippleSize / 2D)), CInt(animationSource.Y - (rippleSize / 2D)), rippleSize, rippleSize))
                End Using

            Next

            ' Only the Graphics this method created is disposed; a Graphics passed in by the
            ' caller is left open.
            If target Is Nothing Then rippleGraphics.Dispose()
            Return rippleImage
        End Function

        ''' <summary>
        ''' The focus ring has a fixed thickness of 3 and is drawn only when the control is focused
        ''' and enabled and FocusedColor has been set. It is drawn after the normal border, so it
        ''' lies on top.
        ''' </summary>
        Private Sub DrawFocus(g As Graphics)
            If Focused And Enabled And FocusedColor <> Color.Empty Then
                DrawBorders(g, 3, FocusedColor)
            End If
        End Sub

        Private Sub DrawBorders(g As Graphics, borderThickness As Integer, penColor As Color)
            If borderThickness > 0 Then
                Using path As New GraphicsPath()
                    ' A pen straddles its path, so the ellipse is inset by half the thickness to
                    ' keep the stroke inside the control; for example, thickness 4 on a 120 px
                    ' control gives an inset of 2 and a 116 px ellipse. Thickness 3 is treated as
                    ' 2, which gives an inset of 1.
                    Dim offset As Integer = CInt((If(borderThickness = 3, 2, borderThickness)) / 2)
                    path.AddEllipse(offset, offset, Width - borderThickness, Height - borderThickness)
                    g.DrawPath(New Pen(penColor, borderThickness), path)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Text only: centred in the client area. Image only: centred at ImageSize. Both: the image
        ''' and the text are stacked around the vertical centre, with the image on top.
        ''' </summary>
        Private Sub DrawContent(g As Graphics, textColor As Color, img As Image)
            ' Setup the text offset based on TextImageOffsetY value.
            Dim offset As Integer = _textImageSpacing + TextImageOffsetY

            PaintHelper.ApplyTextRenderingHint(g, _textRenderingHint)
            g.PixelOffsetMode = PixelOffsetMode.HighQuality
            ' If the control does have an text.
            If Text <> String.Empty Then
                Using textBrush As New SolidBrush(textColor)
                    If img Is Nothing Then
                        ' If the image is empty, then the text will be drawn at the center of the control
                        PaintHelper.DrawCenteredText(g, Text, Font, textColor, ClientRectangle, StringAlignment.Center)
                        Return
                    End If

                    ' Example: Height 120, ImageSize 52 and measured text height 15 give (52+15)/2
                    ' rounded to 34, so y = 60 - 34 = 26. With the default offset of 10, the image
                    ' is drawn at y 21 and the text box starts at 26 + 52 + 5 = 83.
                    Dim centerY As Integer = Height / 2
                    ' TextImageOffsetY way to change the text offset if its wanted.
                    Dim y As Integer
                    Dim imgNewSize = ImageSize
                    With imgNewSize
                        Dim textSize As SizeF = g.MeasureString(Text, Font)
                        y = centerY - CInt(CInt(.Height + textSize.Height) / 2)
                    End With

                    ' Adding some padding isn't a bad idea.
                    y += Padding.Top
                    ' A top padding moves the stacked pair down and a bottom padding moves it up,
                    ' by the difference between the two.
                    y -= Padding.Bottom
                    ' Now draw the image at the top.
                    PaintHelper.DrawImageInBounds(g, img, ImageSize, GetImageCenterX(), y - CInt(offset / 2))

                    ' Setup string format.
                    Using textFormat As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
                        ' Now draw the text under the image.
                        g.DrawString(Text, Font, textBrush, New Rectangle(Padding.Left, y + ImageSize.Height + CInt(offset / 2), Width - Padding.Horizontal * 2, Height), textFormat)
                    End Using

                End Using
                Return
            End If
            ' In case of no text, then draw the image only.
            If img IsNot Nothing Then
                PaintHelper.DrawImageInBounds(g, img, ImageSize, GetImageCenterX(), GetImageCenterY())
            End If

        End Sub

        ''' <summary>
        ''' Gets the center point of x and offsets it by half the image width.
        ''' </summary>
        Private Function GetImageCenterX() As Integer
            ' Example: Width 120 and ImageSize.Width 52 give 60 - 26 = 34, so the image box is
            ' horizontally centred.
            Dim x As Integer = Width / 2
            Return x - CInt(ImageSize.Width / 2)
        End Function

        ''' <summary>
        ''' Gets the center point of y and offsets it by half the image height.
        ''' </summary>
        Private Function GetImageCenterY() As Integer
            Dim y As Integer = Height / 2
            Return y - CInt(ImageSize.Height / 2)
        End Function

        ''' <summary>
        ''' Colors are chosen first from MouseState (Animated off) or from the hover progress
        ''' (Animated on). The ellipse is then filled, and the border, focus ring, content, ripple
        ''' and disabled overlay are drawn in that order, so each layer covers the ones before it.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim currentBaseColor = _baseColor
            Dim currentBorderColor = _borderColor
            Dim textColor As Color = ForeColor

            If Not Animated Then
                ' Hover colors apply while pressed as well. The press step then blends these hover
                ' colors further toward OnPressedColor by OnPressedDepth, rather than blending the
                ' idle colors.
                If MouseState = MouseState.DOWN Or MouseState = MouseState.HOVER Then
                    currentBaseColor = OnHoverBaseColor
                    currentBorderColor = OnHoverBorderColor
                    textColor = OnHoverForeColor
                End If

                If MouseState = MouseState.DOWN Then
                    currentBaseColor = GraphicsHelper.GetColorScale(OnPressedDepth, currentBaseColor, OnPressedColor)
                    currentBorderColor = GraphicsHelper.GetColorScale(OnPressedDepth, currentBorderColor, OnPressedColor)
                End If
            Else
                ' The hover progress is scaled to 0–100 and passed with the idle and hover colors.
                ' In this mode the mouse-down state adds no pressed tint; the ripple gives the
                ' press feedback instead.
                currentBaseColor = GraphicsHelper.GetColorScale(CInt(HoverAnimationManager.GetProgress() * 100.0), _baseColor, OnHoverBaseColor)
                currentBorderColor = GraphicsHelper.GetColorScale(CInt(HoverAnimationManager.GetProgress() * 100.0), _borderColor, OnHoverBorderColor)
                textColor = GraphicsHelper.GetColorScale(CInt(HoverAnimationManager.GetProgress() * 100.0), ForeColor, OnHoverForeColor)
            End If

            Using path As New GraphicsPath()
                ' Using Width-1 and Height-1 keeps the right and bottom edges of the ellipse
                ' inside the client area. The same path later clips the ripple and the disabled
                ' overlay.
                path.AddEllipse(0, 0, Width - 1, Height - 1)
                If Not Animated Then
                    Using fillBrush As New SolidBrush(currentBaseColor)
                        g.FillPath(fillBrush, path)
                    End Using

                    DrawBorders(g, _borderSize, currentBorderColor)
                    DrawFocus(g)
                    ' Hovered or pressed states use OnHoverImage when one is set, and fall back to
                    ' Image otherwise.
                    DrawContent(g, textColor, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, _image), _image))
                Else
                    Dim bgColor As Color = GraphicsHelper.GetColorScale(CInt(HoverAnimationManager.GetProgress() * 100.0), _baseColor, OnHoverBaseColor)
                    Using fillBrush As New SolidBrush(bgColor)
                        g.FillPath(fillBrush, path)
                    End Using

                    DrawBorders(g, _borderSize, currentBorderColor)
                    DrawFocus(g)
                    DrawContent(g, textColor, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, _image), _image))
                    If OnPressedDepth <> 0 Then
                        If AnimationManager.IsAnimating() Then
                            ' The ripple bitmap covers the whole control, but filling the ellipse
                            ' path with it as a texture keeps the circles inside the round shape.
                            Using textureImage As Image = DrawRipple(), rippleBrush As New TextureBrush(textureImage)
                                rippleBrush.TranslateTransform(0, 0)
                                g.FillPath(rippleBrush, path)
                            End Using

                        End If
                    End If
                End If

                ' Cover the control when it is disabled.
                If Not Enabled Then g.FillPath(New SolidBrush(PaintHelper.BorderColor), path)
            End Using
            ' The base call raises the Paint event after all custom drawing, so user Paint
            ' handlers draw on top of the button.
            MyBase.OnPaint(e)
        End Sub

    End Class
End Namespace
