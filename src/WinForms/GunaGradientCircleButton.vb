' Draws a circular button filled with a two-color linear gradient, with an optional border, focus
' ring, image and text. It implements IButtonControl, so a form can use it as its accept or cancel
' button and a click can set the form's DialogResult. Most property setters store a field and call
' Invalidate, and OnPaint rebuilds the whole look from those fields on every paint. Mouse handlers
' write the public MouseState; with Animated off they repaint directly, and with it on they start
' one of two animation managers whose progress callbacks only invalidate, while OnPaint reads
' their progress to blend colors and draw press ripples. The constructor must call
' AnimationSettings first, since the animated mouse and paint paths use both managers without null
' checks.
#Region " Imports "

Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Imports Guna.UI.Animation.Material
Imports Guna.UI.Lib
Imports Singletons

#End Region

#Region " GunaGradientCircleButton "

Namespace WinForms

    ''' <summary>
    ''' <para>Guna.UI.GunaGradientCircleButton</para>
    ''' </summary>
    <ToolboxBitmap(GetType(Button))>
    Public Class GunaGradientCircleButton
        Inherits Control
        Implements IButtonControl

#Region " IButtonControl "

        ''' <summary>
        ''' Copied onto the owning form's DialogResult on click; None leaves the form's value
        ''' untouched.
        ''' </summary>
        Private _DialogResult As DialogResult = DialogResult.None

        Public Property DialogResult As DialogResult Implements IButtonControl.DialogResult
            Get
                Return _DialogResult
            End Get
            Set(ByVal value As DialogResult)
                _DialogResult = value
            End Set
        End Property

        ''' <summary>
        ''' The flag is not stored, so the default-button state has no effect on how the button is
        ''' painted.
        ''' </summary>
        Public Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
            ' Do Nothing..
        End Sub

        Public Sub PerformClick() Implements IButtonControl.PerformClick
            ' Raises Click directly while enabled, without checking the mouse state.
            If Enabled Then Me.OnClick(EventArgs.Empty)
        End Sub

#End Region

#Region " Variables "

        ''' <summary>
        ''' Color.Empty turns the focus ring off; DrawFocus compares against it before drawing.
        ''' </summary>
        Private _focusedColor As Color = Color.Empty

        Private _useTransfarantBackground As Boolean = False

        Private _gradientMode As LinearGradientMode = LinearGradientMode.ForwardDiagonal

        Private _textRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault

        Private _Image As Image

        ''' <summary>
        ''' Drawing size for Image and OnHoverImage; it is passed to DrawImageInBounds and drives
        ''' the centering and text layout, not the image's own pixel size.
        ''' </summary>
        Private _imageSize As Size = New Size(52, 52)

        Private _firstColor As Color = Color.SlateBlue

        Private _secondColor As Color = Color.Fuchsia

        Private _textImageOffsetY As Integer = 0

        Private _borderSize As Integer = 0

        Private _borderColor As Color = Color.Black

        Private _onHoverBorderColor As Color = Color.Black

        Private _onHoverForeColor As Color = Color.White

        Private _onHoverColor1 As Color = Color.FromArgb(155, 145, 221)

        Private _onHoverColor2 As Color = Color.FromArgb(255, 85, 255)

        Private _onHoverImage As Image

        Private _onPressedColor As Color = Color.Black

        ''' <summary>
        ''' In non-animated mode it is the scale handed to GetColorScale while the mouse is down; in
        ''' animated mode only whether it is zero matters, because zero suppresses the ripple.
        ''' </summary>
        Private _onPressedDepth As Integer = 30

        ''' <summary>
        ''' Chooses between immediate state-based colors and progress-driven blending with ripples;
        ''' every mouse handler and OnPaint branch on it.
        ''' </summary>
        Private _animated As Boolean

        ''' <summary>
        ''' Step sizes for the two animation managers; the property setters replace values outside
        ''' (0, 10] with 1.
        ''' </summary>
        Private _animationSpeed As Single = 0.03F

        Private _animationHoverSpeed As Single = 0.07F

        Private _animationColorManager As AnimationManager

        Private _animationHoverManager As AnimationManager

        ''' <summary>
        ''' Written by the mouse handlers and read by OnPaint to choose colors and the hover image.
        ''' </summary>
        Public MouseState As MouseState = MouseState.OUT

        ''' <summary>
        ''' Base gap in pixels between image and text; DrawContent adds TextImageOffsetY to it.
        ''' </summary>
        Private _textOffsetBase As Integer = 10

#End Region

#Region " Constructor "

        Public Sub New()
            ' UserPaint hands the whole drawing to OnPaint; SupportsTransparentBackColor allows
            ' OnPaintBackground to set BackColor to Transparent without an exception.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            ' Each frame is composed off-screen first, which matters because animation progress
            ' invalidates the control repeatedly.
            DoubleBuffered = True
            Font = PaintHelper.DefaultFont
            ForeColor = Color.White
            Size = New Size(120, 120)
            ' Creates both animation managers now, so the mouse handlers and OnPaint can call them
            ' without checking for Nothing.
            AnimationSettings()
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets or Sets the focus color of the Control.
        ''' </summary>
        Public Property FocusedColor As Color
            Get
                Return _focusedColor
            End Get
            Set(ByVal value As Color)
                _focusedColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets a value indicating whether the container should use transparent background.
        ''' </summary>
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

        ''' <summary>
        ''' Gets or sets the mode of the control's brush.
        ''' </summary>
        <DefaultValue(2)>
        Public Property GradientMode As LinearGradientMode
            Get
                Return _gradientMode
            End Get
            Set(ByVal value As LinearGradientMode)
                _gradientMode = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value that represents the current rendering hint of the text of the control.
        ''' </summary>
        <DefaultValue(5)>
        Public Property TextRenderingHint As DrawingTextRenderingHint
            Get
                Return _textRenderingHint
            End Get
            Set(ByVal value As DrawingTextRenderingHint)
                _textRenderingHint = value
                Invalidate()
            End Set
        End Property

        <Category("Options")>
        <Localizable(False)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
                Invalidate()
            End Set
        End Property

        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(ByVal value As Image)
                _Image = value
                Invalidate()
            End Set
        End Property

        Public Property ImageSize As Size
            Get
                Return _imageSize
            End Get
            Set(ByVal value As Size)
                _imageSize = value
                Invalidate()
            End Set
        End Property

        Public Property BaseColor1 As Color
            Get
                Return _firstColor
            End Get
            Set(ByVal value As Color)
                _firstColor = value
                Invalidate()
            End Set
        End Property

        Public Property BaseColor2 As Color
            Get
                Return _secondColor
            End Get
            Set(ByVal value As Color)
                _secondColor = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property TextImageOffsetY As Integer
            Get
                Return _textImageOffsetY
            End Get
            Set(ByVal value As Integer)
                _textImageOffsetY = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property BorderSize As Integer
            Get
                Return _borderSize
            End Get
            Set(ByVal value As Integer)
                _borderSize = value
                Invalidate()
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(ByVal value As Color)
                _borderColor = value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverBorderColor As Color
            Get
                Return _onHoverBorderColor
            End Get
            Set(ByVal value As Color)
                _onHoverBorderColor = value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverForeColor As Color
            Get
                Return _onHoverForeColor
            End Get
            Set(ByVal value As Color)
                _onHoverForeColor = value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverBaseColor1 As Color
            Get
                Return _onHoverColor1
            End Get
            Set(ByVal value As Color)
                _onHoverColor1 = value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverBaseColor2 As Color
            Get
                Return _onHoverColor2
            End Get
            Set(ByVal value As Color)
                _onHoverColor2 = value
                Invalidate()
            End Set
        End Property

        Public Property OnHoverImage As Image
            Get
                Return _onHoverImage
            End Get
            Set(ByVal value As Image)
                _onHoverImage = value
                Invalidate()
            End Set
        End Property

        Public Property OnPressedColor As Color
            Get
                Return _onPressedColor
            End Get
            Set(ByVal value As Color)
                _onPressedColor = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(30)>
        Public Property OnPressedDepth As Integer
            Get
                Return _onPressedDepth
            End Get
            Set(ByVal value As Integer)
                _onPressedDepth = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(False)>
        Public Property Animated As Boolean
            Get
                Return _animated
            End Get
            Set(ByVal v As Boolean)
                ' Nothing is repainted here; the new mode shows at the next paint or mouse event.
                _animated = v
            End Set
        End Property

        <DefaultValue(0.03)>
        Public Property AnimationSpeed As Single
            Get
                Return _animationSpeed
            End Get
            Set(ByVal v As Single)
                ' Out-of-range values fall back to 1, not to the nearest bound: 0 or -2 give 1, 15
                ' gives 1, 0.5 stays 0.5.
                If (v <= 0) OrElse (v > 10) Then
                    _animationSpeed = 1
                Else
                    _animationSpeed = v
                End If
                ' Pushes the accepted step to the ripple manager so later ripples use it; the
                ' check guards a manager that does not exist yet.
                If _animationColorManager IsNot Nothing Then _animationColorManager.Increment = _animationSpeed
            End Set
        End Property

        <DefaultValue(0.07)>
        Public Property AnimationHoverSpeed As Single
            Get
                Return _animationHoverSpeed
            End Get
            Set(ByVal v As Single)
                If (v <= 0) OrElse (v > 10) Then
                    _animationHoverSpeed = 1
                Else
                    _animationHoverSpeed = v
                End If
                ' The same rule applies here, and the value feeds the hover manager that drives
                ' the color blend in OnPaint.
                If _animationHoverManager IsNot Nothing Then _animationHoverManager.Increment = _animationHoverSpeed
            End Set
        End Property

#End Region

#Region " Draw Control "

        ''' <summary>
        ''' Imitates transparency by painting, beneath this control, the sibling controls that lie
        ''' behind it in the parent's z-order and overlap it.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            If _useTransfarantBackground Then
                Dim G As Graphics = e.Graphics
                G.SmoothingMode = SmoothingMode.AntiAlias
                G.PixelOffsetMode = PixelOffsetMode.HighQuality
                G.CompositingQuality = CompositingQuality.GammaCorrected

                If (Parent IsNot Nothing) Then
                    ' SupportsTransparentBackColor, set in the constructor, is what allows this
                    ' value to be assigned.
                    Me.BackColor = Color.Transparent
                    ' Index 0 is the front of the parent's z-order, so higher indices are siblings
                    ' behind this control.
                    Dim index As Integer = Parent.Controls.GetChildIndex(Me)
                    ' Walks from the back-most sibling forward, so nearer siblings are drawn over
                    ' farther ones.
                    For i As Integer = Parent.Controls.Count - 1 To index + 1 Step -1
                        Dim ctrl As Control = Parent.Controls(i)
                        If ctrl.Bounds.IntersectsWith(Me.Bounds) Then
                            If ctrl.Visible Then
                                ' Each overlapping visible sibling is rendered into a bitmap of
                                ' its own size before being copied onto this control's surface.
                                Dim bmp As Bitmap = New Bitmap(ctrl.Width, ctrl.Height, G)
                                ctrl.DrawToBitmap(bmp, ctrl.ClientRectangle)
                                ' Shifts the origin by the sibling's offset from this control,
                                ' e.g. sibling at (10,10) and this at (30,40) draws at (-20,-30);
                                ' the next transform undoes it so every sibling starts from the
                                ' same origin.
                                G.TranslateTransform(ctrl.Left - Me.Left, ctrl.Top - Me.Top)
                                G.DrawImageUnscaled(bmp, Point.Empty)
                                G.TranslateTransform(Me.Left - ctrl.Left, Me.Top - ctrl.Top)
                                bmp.Dispose()
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            ' As a form's button does: a DialogResult closes the modal dialog.
            If DialogResult <> Windows.Forms.DialogResult.None AndAlso FindForm() IsNot Nothing Then FindForm().DialogResult = DialogResult
            ' Click is raised after the form's DialogResult has been set, so Click handlers
            ' already see the new value.
            MyBase.OnClick(e)
        End Sub

        ''' <summary>
        ''' Focus changes repaint so DrawFocus can add or remove the ring.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub

        ''' <summary>
        ''' Space and Enter click the button from the keyboard; SuppressKeyPress keeps the key from
        ''' also producing a KeyPress.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
            If (kevent.KeyCode = Keys.Space) Or (kevent.KeyCode = Keys.Enter) Then
                PerformClick()
                kevent.SuppressKeyPress = True
            End If

            MyBase.OnKeyDown(kevent)
        End Sub

        ''' <summary>
        ''' The ellipse, image position and text layout all derive from Width and Height, so any
        ''' resize redraws everything.
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub

#Region " Animator "

        ''' <summary>
        ''' Each manager is created and subscribed at most once; the Is Nothing guards keep a second
        ''' call from adding a second handler.
        ''' </summary>
        Private Sub AnimationSettings()
            If _animationColorManager Is Nothing Then
                ' Ripple manager, eased out; started on left-button presses, its per-animation
                ' progress sizes and fades each ripple in DrawRipple.
                _animationColorManager = New AnimationManager(False) With {
                    .Increment = _animationSpeed,
                    .AnimationType = AnimationType.EaseOut
                }
                AddHandler _animationColorManager.OnAnimationProgress, AddressOf AnimateColor
            End If

            If _animationHoverManager Is Nothing Then
                ' Hover manager, linear; run In on enter and mouse up and Out on leave, its single
                ' progress value blends base colors toward hover colors in OnPaint.
                _animationHoverManager = New AnimationManager(True) With {
                    .Increment = _animationHoverSpeed,
                    .AnimationType = AnimationType.Linear
                }
                AddHandler _animationHoverManager.OnAnimationProgress, AddressOf AnimateHover
            End If
        End Sub

        ''' <summary>
        ''' Progress callbacks only request a repaint; OnPaint reads the current progress itself.
        ''' </summary>
        Private Sub AnimateHover(ByVal sender As Object)
            Invalidate()
        End Sub

        Private Sub AnimateColor(ByVal sender As Object)
            Invalidate()
        End Sub

        ''' <summary>
        ''' Without animation any mouse button sets DOWN; with animation only the left button does,
        ''' and in the designer nothing changes.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If Not Animated Then
                MouseState = MouseState.DOWN
                Invalidate()
            ElseIf Not Me.DesignMode Then
                If e.Button = MouseButtons.Left Then
                    MouseState = MouseState.DOWN
                    ' A new ripple starts at the pressed point only once the previous ripple
                    ' animation has finished.
                    If Not _animationColorManager.IsAnimating() Then
                        _animationColorManager.StartNewAnimation(AnimationDirection.In, e.Location, Nothing)
                    End If
                End If
            End If

            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            ' Release always returns to HOVER because the pointer is still over the control, and
            ' the hover animation is run In again.
            MouseState = MouseState.HOVER
            If Not Animated Then
                Invalidate()
            ElseIf Not Me.DesignMode Then
                _animationHoverManager.StartNewAnimation(AnimationDirection.In, Nothing)
            End If

            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            MouseState = MouseState.HOVER
            If Not Animated Then
                Invalidate()
            ElseIf Not Me.DesignMode Then
                _animationHoverManager.StartNewAnimation(AnimationDirection.In, Nothing)
            End If

            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            ' Leaving runs the hover animation Out, fading the colors back toward the base values.
            MouseState = MouseState.OUT
            If Not Animated Then
                Invalidate()
            ElseIf Not Me.DesignMode Then
                _animationHoverManager.StartNewAnimation(AnimationDirection.Out, Nothing)
            End If

            MyBase.OnMouseLeave(e)
        End Sub

#End Region

        ''' <summary>
        ''' Chooses colors from state or progress, then paints in layers: gradient fill, border,
        ''' focus ring, image and text, ripple overlay, disabled overlay.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim G As Graphics = e.Graphics
            G.SmoothingMode = SmoothingMode.AntiAlias

            Dim borderClr As Color = Me.BorderColor
            Dim fillColor1 As Color = Me.BaseColor1
            Dim fillColor2 As Color = Me.BaseColor2
            Dim foreClr As Color = Me.ForeColor

            If Not Animated Then
                ' Non-animated: DOWN first takes the hover colors, then the next block blends
                ' fills and border toward OnPressedColor by OnPressedDepth, while text keeps the
                ' hover color.
                If (MouseState = MouseState.DOWN) Or (MouseState = MouseState.HOVER) Then
                    fillColor1 = _onHoverColor1
                    fillColor2 = _onHoverColor2
                    borderClr = _onHoverBorderColor
                    foreClr = _onHoverForeColor
                End If

                If (MouseState = MouseState.DOWN) Then
                    fillColor1 = GraphicsHelper.GetColorScale(_onPressedDepth, fillColor1, _onPressedColor)
                    fillColor2 = GraphicsHelper.GetColorScale(_onPressedDepth, fillColor2, _onPressedColor)
                    borderClr = GraphicsHelper.GetColorScale(_onPressedDepth, borderClr, _onPressedColor)
                End If
            Else
                ' Animated: hover progress is scaled to 0–100 for GetColorScale, e.g. progress 0.5
                ' gives 50 for all four colors; DOWN changes no color here, so a press shows only
                ' as a ripple.
                fillColor1 = GraphicsHelper.GetColorScale(CInt(_animationHoverManager.GetProgress() * 100), BaseColor1, _onHoverColor1)
                fillColor2 = GraphicsHelper.GetColorScale(CInt(_animationHoverManager.GetProgress() * 100), BaseColor2, _onHoverColor2)
                foreClr = GraphicsHelper.GetColorScale(CInt(_animationHoverManager.GetProgress() * 100), ForeColor, _onHoverForeColor)
                borderClr = GraphicsHelper.GetColorScale(CInt(_animationHoverManager.GetProgress() * 100), BorderColor, _onHoverBorderColor)
            End If

            Using path As GraphicsPath = New GraphicsPath
                ' Width-1 and Height-1 keep the ellipse's right and bottom edges inside the client
                ' area.
                path.AddEllipse(0, 0, Width - 1, Height - 1)

                If _animated Then
                    Using brush As LinearGradientBrush = New LinearGradientBrush(New Rectangle(ClientRectangle.X - 1, ClientRectangle.Y, ClientRectangle.Width + 2, ClientRectangle.Height), fillColor1, fillColor2, _gradientMode)
                        G.FillPath(brush, path)
                    End Using

                    DrawBorders(G, _borderSize, borderClr)
                    DrawFocus(G)
                    ' In HOVER or DOWN, OnHoverImage replaces Image when it is set; otherwise
                    ' Image is drawn.
                    DrawContent(G, foreClr, If((MouseState = MouseState.HOVER) Or (MouseState = MouseState.DOWN), If((OnHoverImage IsNot Nothing), OnHoverImage, Image), Image))

                    ' Ripples are drawn after the content, so they tint the image and text too; an
                    ' OnPressedDepth of 0 turns them off.
                    If (OnPressedDepth <> 0) AndAlso (_animationColorManager.IsAnimating()) Then
                        ' The ripple bitmap becomes a texture filled through the circle path,
                        ' which clips every ripple to the ellipse; the texture origin matches the
                        ' control's.
                        Using textureImage As Image = DirectCast(DrawRipple(Nothing), Bitmap), bg As New TextureBrush(textureImage)
                            bg.TranslateTransform(0, 0)
                            G.FillPath(bg, path)
                        End Using
                    End If
                Else
                    Using brush As LinearGradientBrush = New LinearGradientBrush(New Rectangle(ClientRectangle.X - 1, ClientRectangle.Y, ClientRectangle.Width + 2, ClientRectangle.Height), fillColor1, fillColor2, _gradientMode)
                        G.FillPath(brush, path)
                    End Using

                    DrawBorders(G, _borderSize, borderClr)
                    DrawFocus(G)
                    DrawContent(G, foreClr, If((MouseState = MouseState.HOVER) Or (MouseState = MouseState.DOWN), If((OnHoverImage IsNot Nothing), OnHoverImage, Image), Image))
                End If

                ' A disabled button gets a fill in PaintHelper.BorderColor over everything drawn
                ' above.
                If Not Me.Enabled Then
                    G.FillPath(New SolidBrush(PaintHelper.BorderColor), path)
                End If
            End Using

            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' With g Nothing, draws every active ripple into a new control-sized bitmap and returns
        ''' it; OnPaint always passes Nothing.
        ''' </summary>
        Private Function DrawRipple(ByVal g As Graphics) As Object
            Dim rippleWidth As Integer = Me.Width

            Dim rippleImage As Bitmap = If((g Is Nothing), New Bitmap(rippleWidth, Me.Height), Nothing)
            Dim rippleGraphics As Graphics = If((g IsNot Nothing), g, Graphics.FromImage(rippleImage))
            rippleGraphics.SmoothingMode = SmoothingMode.AntiAlias
            For i As Integer = 0 To _animationColorManager.GetAnimationCount() - 1
                Dim animationValue As Double = _animationColorManager.GetProgress(i)
                Dim animationSource As Point = _animationColorManager.GetSource(i)
                ' Alpha falls as progress grows: 101 at 0, 51 at 0.5, 1 at 1.
                Using scaleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101 - (animationValue * 100)), _onPressedColor))
                    ' Diameter is twice the width times progress, centered on the press point:
                    ' width 120 and progress 0.25 give 60, drawn from X-30, Y-30.
                    Dim rippleSize As Integer = CInt(animationValue * rippleWidth * 2)
                    rippleGraphics.FillEllipse(scaleBrush, New Rectangle(CInt(animationSource.X - (rippleSize / 2)), CInt(animationSource.Y - (rippleSize / 2)), rippleSize, rippleSize))
                End Using
            Next

            ' Only a Graphics created here is disposed; a passed-in one stays with the caller.
            If g Is Nothing Then rippleGraphics.Dispose()
            Return rippleImage
        End Function

        ''' <summary>
        ''' Text and image are stacked as one vertically centered block with the image on top; text
        ''' alone or image alone is centered on its own.
        ''' </summary>
        Private Sub DrawContent(ByVal g As Graphics, ByVal textColor As Color, ByVal img As Image)
            Dim textOffset As Integer = _textOffsetBase + TextImageOffsetY
            PaintHelper.ApplyTextRenderingHint(g, _textRenderingHint)
            g.PixelOffsetMode = PixelOffsetMode.HighQuality

            If Text <> String.Empty Then
                Using foreBrush As SolidBrush = New SolidBrush(textColor)
                    If img Is Nothing Then
                        PaintHelper.DrawCenteredText(g, Text, Font, textColor, ClientRectangle, StringAlignment.Center)
                    Else
                        Dim pos As Integer = CInt(Height / 2)
                        ' With Height 120, ImageSize.Height 52 and text height 16, half the block
                        ' is 34, so imgHeight is 60-34 = 26 before padding.
                        Dim imgHeight As Integer = pos - CInt(CInt(ImageSize.Height + g.MeasureString(Text, Font).Height) / 2)
                        ' Padding.Top pushes the block down and Padding.Bottom pulls it up, so
                        ' equal paddings cancel out.
                        imgHeight += Padding.Top
                        imgHeight -= Padding.Bottom
                        ' Half the text offset lifts the image and the other half lowers the text:
                        ' with offset 10, the image top is 21 and the text top 26+52+5 = 83,
                        ' leaving a 10-pixel gap.
                        PaintHelper.DrawImageInBounds(g, img, ImageSize, GetImageDrawX(), imgHeight - CInt(textOffset / 2))

                        Using textFormat As StringFormat = New StringFormat() With {
                                    .Alignment = StringAlignment.Center,
                                    .LineAlignment = StringAlignment.Near
                                }
                            ' The text rectangle uses Padding.Left on both sides and extends
                            ' Height below its top; Near alignment places the text at that top.
                            g.DrawString(Text, Font, foreBrush, New Rectangle(Padding.Left, imgHeight + ImageSize.Height + CInt(textOffset / 2), Width - Padding.Left * 2, Height), textFormat)
                        End Using
                    End If
                End Using
            Else
                If img IsNot Nothing Then
                    PaintHelper.DrawImageInBounds(g, img, ImageSize, GetImageDrawX(), GetImageDrawY())
                End If
            End If
        End Sub

        ''' <summary>
        ''' Centers the image horizontally: Width 120 and ImageSize.Width 52 give 60-26 = 34.
        ''' </summary>
        Private Function GetImageDrawX() As Integer
            Dim center As Integer = CInt(Width / 2)
            Return center - CInt(ImageSize.Width / 2)
        End Function

        ''' <summary>
        ''' Same centering vertically, used only when there is no text.
        ''' </summary>
        Private Function GetImageDrawY() As Integer
            Dim center As Integer = CInt(Height / 2)
            Return center - CInt(ImageSize.Height / 2)
        End Function

        ''' <summary>
        ''' The focus ring reuses DrawBorders at a fixed thickness of 3 and is drawn only when
        ''' enabled, focused and FocusedColor is set.
        ''' </summary>
        Private Sub DrawFocus(ByVal g As Graphics)
            If Me.Enabled And Me.Focused And FocusedColor <> Color.Empty Then
                DrawBorders(g, 3, FocusedColor)
            End If
        End Sub

        ''' <summary>
        ''' Insets the ellipse by half the pen so the stroke, which straddles the path, stays inside
        ''' the control: thickness 4 gives offset 2 and size Width-4, so with Width 120 the stroke
        ''' spans 0 to 120.
        ''' </summary>
        Private Sub DrawBorders(ByVal g As Graphics, ByVal borderThickness As Integer, ByVal penColor As Color)
            If borderThickness > 0 Then
                Dim offset As Integer
                Using borderPath As GraphicsPath = New GraphicsPath
                    ' Thickness 3 is special-cased to offset 1, because CInt(1.5) rounds to even
                    ' and would give 2; other odd values round the same way, e.g. 5 gives 2.
                    offset = CInt(If(borderThickness = 3, 2, borderThickness) / 2)
                    borderPath.AddEllipse(offset, offset, Width - borderThickness, Height - borderThickness)
                    g.DrawPath(New Pen(penColor, borderThickness), borderPath)
                End Using
            End If
        End Sub

#End Region

    End Class

End Namespace

#End Region
