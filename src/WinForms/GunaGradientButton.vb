' Draws a clickable button control with a two-color linear gradient fill, optional rounded
' corners, a border, an image and text, and lets it act as a form button through IButtonControl.
' The mouse handlers set the shared MouseState field. They then either repaint at once or start
' one of two animation managers, whose progress callbacks only invalidate. OnPaint reads
' MouseState or the hover progress to pick blended colors, then paints in a fixed order:
' background (which also rebuilds RoundPath for rounded shapes), focus ring, text and image, press
' ripple, then a disabled overlay. Most property setters store the value and invalidate, so a
' change shows on the next paint.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Imports Guna.UI.Animation.Material
Imports Guna.UI.Lib
Imports Singletons

Namespace WinForms

    <ToolboxBitmap(GetType(System.Windows.Forms.Button))>
    Public Class GunaGradientButton
        Inherits Control
        Implements IButtonControl


#Region " Constructor "

        Public Sub New()
            ' SupportsTransparentBackColor has to be on before anything assigns Color.Transparent
            ' to BackColor, as the Radius setter and the transparent-background painting do,
            ' because Control rejects a transparent back color without it.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True
            ' The animation managers are created before any property is set, so OnPaint and the
            ' mouse handlers always find them; double buffering keeps the many animation repaints
            ' from flickering.
            AnimationsInitialize()
            _Image = Resources.Cat_Profile_20px
            Font = PaintHelper.DefaultFont
            ForeColor = Color.White
            Size = New Size(160, 42)
            ControlInitializer.Initialize()
        End Sub

#End Region


#Region " Reserved "

        Private _DialogResult As DialogResult = DialogResult.None
        ''' <summary>
        ''' Read by OnClick, which copies any value other than None to the containing form.
        ''' </summary>
        Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
            Get
                Return _DialogResult
            End Get
            Set(ByVal value As DialogResult)
                _DialogResult = value
            End Set
        End Property

        Public Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault

        End Sub

        ''' <summary>
        ''' Clicks only while Enabled, and goes through OnClick so focus and DialogResult handling
        ''' run just as for a mouse click; OnKeyDown uses it for Space and Enter.
        ''' </summary>
        Public Sub PerformClick() Implements IButtonControl.PerformClick
            If Enabled Then OnClick(EventArgs.Empty)
        End Sub

#End Region


#Region " Variables, Properties, and Events "

        Private _BorderSize As Integer = 0
        <DefaultValue(0)>
        Property BorderSize() As Integer
            Get
                Return _BorderSize
            End Get
            Set(ByVal value As Integer)
                ' Values above 3 are stored as 3; zero or negative values are kept as given, and
                ' the painting code draws a border only when BorderSize > 0.
                _BorderSize = Math.Min(3, value)
                Invalidate()
            End Set
        End Property

        Private _BorderColor As Color = Color.Black
        Property BorderColor() As Color
            Get
                Return _BorderColor
            End Get
            Set(ByVal value As Color)
                _BorderColor = value
                Invalidate()
            End Set
        End Property

        Private _OnHoverBorderColor As Color = Color.Black
        Property OnHoverBorderColor() As Color
            Get
                Return _OnHoverBorderColor
            End Get
            Set(ByVal value As Color)
                _OnHoverBorderColor = value
                Invalidate()
            End Set
        End Property

        Private _GradientMode As LinearGradientMode = LinearGradientMode.Horizontal
        ''' <summary>
        ''' A DefaultValue of 0 matches Horizontal, so the designer does not serialize the default.
        ''' </summary>
        <DefaultValue(0)>
        Property GradientMode() As LinearGradientMode
            Get
                Return _GradientMode
            End Get
            Set(ByVal value As LinearGradientMode)
                _GradientMode = value
                Invalidate()
            End Set
        End Property

        Private _Radius As Integer = 0
        <DefaultValue(0)>
        Property Radius() As Integer
            Get
                Return _Radius
            End Get
            Set(ByVal value As Integer)
                _Radius = value
                ' A positive radius forces a transparent back color so the corners outside the
                ' rounded path show the parent; setting Radius back to 0 leaves BackColor
                ' transparent.
                If value > 0 And BackColor <> Color.Transparent Then
                    BackColor = Color.Transparent
                End If
                Invalidate()
            End Set
        End Property

        Private _BaseColor1 As Color = Color.SlateBlue
        Property BaseColor1() As Color
            Get
                Return _BaseColor1
            End Get
            Set(ByVal value As Color)
                _BaseColor1 = value
                Invalidate()
            End Set
        End Property

        Private _BaseColor2 As Color = Color.Fuchsia
        Property BaseColor2() As Color
            Get
                Return _BaseColor2
            End Get
            Set(ByVal value As Color)
                _BaseColor2 = value
                Invalidate()
            End Set
        End Property

        Private _ImageOffsetX As Integer
        <DefaultValue(0)>
        Property ImageOffsetX() As Integer
            Get
                Return _ImageOffsetX
            End Get
            Set(ByVal value As Integer)
                _ImageOffsetX = value
                Invalidate()
            End Set
        End Property

        Private _TextOffsetX As Integer = 0
        <DefaultValue(0)>
        Property TextOffsetX() As Integer
            Get
                Return _TextOffsetX
            End Get
            Set(ByVal value As Integer)
                _TextOffsetX = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' OnHoverBaseColor1 and OnHoverBaseColor2 replace the base colors while hovered or
        ''' pressed, or are the end colors of the hover blend when Animated is on.
        ''' </summary>
        Private _OnHoverBaseColor1 As Color = Color.FromArgb(155, 145, 221)
        Property OnHoverBaseColor1() As Color
            Get
                Return _OnHoverBaseColor1
            End Get
            Set(ByVal value As Color)
                _OnHoverBaseColor1 = value
                Invalidate()
            End Set
        End Property

        Private _OnHoverBaseColor2 As Color = Color.FromArgb(255, 85, 255)
        Property OnHoverBaseColor2() As Color
            Get
                Return _OnHoverBaseColor2
            End Get
            Set(ByVal value As Color)
                _OnHoverBaseColor2 = value
                Invalidate()
            End Set
        End Property

        Private _TextAlign As HorizontalAlignment = HorizontalAlignment.Left
        <DefaultValue(0)>
        Property TextAlign() As HorizontalAlignment
            Get
                Return _TextAlign
            End Get
            Set(ByVal value As HorizontalAlignment)
                _TextAlign = value
                Invalidate()
            End Set
        End Property

        Private _ImageAlign As HorizontalAlignment = HorizontalAlignment.Left
        <DefaultValue(0)>
        Property ImageAlign() As HorizontalAlignment
            Get
                Return _ImageAlign
            End Get
            Set(ByVal value As HorizontalAlignment)
                _ImageAlign = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' When True, OnPaintBackground copies the sibling controls lying behind this one into the
        ''' background so they show through.
        ''' </summary>
        Private _UseTransfarantBackground As Boolean = False
        <DefaultValue(False)>
        Property UseTransfarantBackground() As Boolean
            Get
                Return _UseTransfarantBackground
            End Get
            Set(ByVal value As Boolean)
                _UseTransfarantBackground = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Color.Empty turns the focus ring off; DrawFocus checks for it before drawing.
        ''' </summary>
        Private _FocusedColor As Color = Color.Empty
        Property FocusedColor() As Color
            Get
                Return _FocusedColor
            End Get
            Set(ByVal value As Color)
                _FocusedColor = value
                Invalidate()
            End Set
        End Property

        Private _TextRenderingHint As Drawing.Text.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault
        <DefaultValue(5)>
        Property TextRenderingHint() As Drawing.Text.TextRenderingHint
            Get
                Return _TextRenderingHint
            End Get
            Set(ByVal value As Drawing.Text.TextRenderingHint)
                _TextRenderingHint = value
                Invalidate()
            End Set
        End Property

        <Localizable(True), Category("Options")>
        Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set
                MyBase.Text = Value
                Invalidate()
            End Set
        End Property

        Private _Image As Image
        Property Image() As Image
            Get
                Return _Image
            End Get
            Set(ByVal value As Image)
                _Image = value
                Invalidate()
            End Set
        End Property

        Private _ImageSize As Size = New Size(20, 20)
        Property ImageSize() As Size
            Get
                Return _ImageSize
            End Get
            Set(ByVal value As Size)
                _ImageSize = value
                Invalidate()
            End Set
        End Property

        Private _OnHoverForeColor As Color = Color.White
        Property OnHoverForeColor() As Color
            Get
                Return _OnHoverForeColor
            End Get
            Set(ByVal value As Color)
                _OnHoverForeColor = value
                Invalidate()
            End Set
        End Property

        Private _OnHoverImage As Image
        Property OnHoverImage() As Image
            Get
                Return _OnHoverImage
            End Get
            Set(ByVal value As Image)
                _OnHoverImage = value
                Invalidate()
            End Set
        End Property

        Private _OnPressedColor As Color = Color.Black
        Property OnPressedColor() As Color
            Get
                Return _OnPressedColor
            End Get
            Set(ByVal value As Color)
                _OnPressedColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' OnPressedDepth sets how far the non-animated press tint moves the colors toward
        ''' OnPressedColor; in animated mode a depth of 0 turns the ripple off.
        ''' </summary>
        Private _OnPressedDepth As Integer = 30
        <DefaultValue(30)>
        Property OnPressedDepth() As Integer
            Get
                Return _OnPressedDepth
            End Get
            Set(ByVal value As Integer)
                _OnPressedDepth = value
                Invalidate()
            End Set
        End Property

        Private _animated As Boolean
        <DefaultValue(False)>
        Public Property Animated As Boolean
            Get
                Return _animated
            End Get
            Set(value As Boolean)
                ' Only stored, with no repaint; the mouse handlers and the next paint read the new
                ' mode.
                _animated = value
            End Set
        End Property

        Private _animationSpeed As Single = 0.03F
        <DefaultValue(0.03)>
        Property AnimationSpeed As Single
            Get
                Return _animationSpeed
            End Get
            Set(value As Single)
                ' Values of zero or less, or above 10, fall back to 1.0 rather than being clamped,
                ' so 12 becomes 1.0, not 10. The live manager is updated too, since it was given
                ' the increment only once, when it was created.
                If value <= 0.0F OrElse value > 10.0F Then
                    _animationSpeed = 1.0F
                Else
                    _animationSpeed = value
                End If
                If _animationManager IsNot Nothing Then _animationManager.Increment = _animationSpeed
            End Set
        End Property

        Private _animationHoverSpeed As Single = 0.07F
        <DefaultValue(0.07)>
        Property AnimationHoverSpeed As Single
            Get
                Return _animationHoverSpeed
            End Get
            Set(value As Single)
                ' Same fallback rule as AnimationSpeed, applied to the hover manager.
                If value <= 0.0F OrElse value > 10.0F Then
                    _animationHoverSpeed = 1.0F
                Else
                    _animationHoverSpeed = value
                End If
                If _onHoverAnimationManager IsNot Nothing Then _onHoverAnimationManager.Increment = _animationHoverSpeed
            End Set
        End Property

        Private _animationManager As AnimationManager
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        ReadOnly Property AnimationManager As AnimationManager
            Get
                Return _animationManager
            End Get
        End Property

        Private _onHoverAnimationManager As AnimationManager
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        ReadOnly Property OnHoverAnimationManager As AnimationManager
            Get
                Return _onHoverAnimationManager
            End Get
        End Property

        ''' <summary>
        ''' Creates each manager only once. The press manager eases out and drives the ripple; the
        ''' hover manager runs linearly and drives the color blend in OnPaint. Both progress
        ''' callbacks only invalidate, so each animation step becomes a repaint.
        ''' </summary>
        Private Sub AnimationsInitialize()
            If _animationManager Is Nothing Then
                _animationManager = New AnimationManager(False) With {
                    .Increment = AnimationSpeed,
                    .AnimationType = AnimationType.EaseOut
                }
                AddHandler _animationManager.OnAnimationProgress, AddressOf OnAnimationProgress
            End If

            If _onHoverAnimationManager Is Nothing Then
                _onHoverAnimationManager = New AnimationManager(True) With {
                    .Increment = AnimationHoverSpeed,
                    .AnimationType = AnimationType.Linear
                }
                AddHandler _onHoverAnimationManager.OnAnimationProgress, AddressOf OnHoverAnimationProgress
            End If
        End Sub
        Private Sub OnHoverAnimationProgress(ByVal sender As Object)
            Invalidate()
        End Sub
        Private Sub OnAnimationProgress(ByVal sender As Object)
            Invalidate()
        End Sub

#End Region


#Region " Pressing Effect "

        ''' <summary>
        ''' Shared between the mouse handlers and OnPaint; it selects the hover or press colors and
        ''' the hover image.
        ''' </summary>
        Public MouseState As MouseState = MouseState.OUT

        ''' <summary>
        ''' Without animation, any mouse button sets DOWN and repaints at once. With animation, only
        ''' the left button outside the designer counts, and a new ripple starts at the click point
        ''' only when none is running, so rapid clicks don't stack ripples.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If Not Animated Then
                MouseState = MouseState.DOWN
                Invalidate()
            ElseIf Not DesignMode AndAlso (e.Button = MouseButtons.Left) Then
                MouseState = MouseState.DOWN
                If Not _animationManager.IsAnimating() Then
                    _animationManager.StartNewAnimation(AnimationDirection.In, e.Location, Nothing)
                End If
            End If

            MyBase.OnMouseDown(e)
        End Sub
        ''' <summary>
        ''' Releasing returns to HOVER because the pointer is still over the control, and restarts
        ''' the hover animation in the In direction.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MouseState = MouseState.HOVER
            If Not Animated Then
                Invalidate()
            ElseIf Not DesignMode Then
                _onHoverAnimationManager.StartNewAnimation(AnimationDirection.In, Nothing)
            End If

            MyBase.OnMouseUp(e)
        End Sub
        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            MouseState = MouseState.HOVER
            If Not Animated Then
                Invalidate()
            ElseIf Not DesignMode Then
                _onHoverAnimationManager.StartNewAnimation(AnimationDirection.In, Nothing)
            End If

            MyBase.OnMouseEnter(e)
        End Sub
        ''' <summary>
        ''' Leaving runs the hover animation in the Out direction, which OnPaint turns into a blend
        ''' back toward the base colors.
        ''' </summary>
        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MouseState = MouseState.OUT
            If Not Animated Then
                Invalidate()
            ElseIf Not DesignMode Then
                _onHoverAnimationManager.StartNewAnimation(AnimationDirection.Out, Nothing)
            End If

            MyBase.OnMouseLeave(e)
        End Sub
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            MyBase.OnPaintBackground(e)

            If _UseTransfarantBackground Then
                Dim graph As Graphics = e.Graphics
                graph.SmoothingMode = SmoothingMode.AntiAlias
                graph.PixelOffsetMode = PixelOffsetMode.HighQuality
                graph.CompositingQuality = CompositingQuality.GammaCorrected

                If Not Parent Is Nothing Then

                    ' Forcing a transparent back color lets the base class paint the parent under
                    ' the control before the siblings are layered on top.
                    BackColor = Color.Transparent

                    Dim bmp As Bitmap
                    Dim ownIndex As Integer = Parent.Controls.GetChildIndex(Me)

                    ' Siblings with a higher child index lie behind this control in the z-order.
                    ' The loop walks from the back-most down to the one just behind it, so nearer
                    ' siblings are painted over farther ones.
                    For i As Integer = Parent.Controls.Count - 1 To ownIndex + 1 Step -1

                        With Parent.Controls.Item(i)
                            If .Bounds.IntersectsWith(Bounds) Then
                                If .Visible Then
                                    bmp = New Bitmap(.Width, .Height, graph)
                                    .DrawToBitmap(bmp, .ClientRectangle)
                                    ' Moves the origin to the sibling's position relative to this
                                    ' control, so a sibling at Left 50 with this control at Left
                                    ' 80 is drawn at x = -30; the opposite translation afterwards
                                    ' restores the origin for the next sibling.
                                    graph.TranslateTransform(.Left - Left, .Top - Top)
                                    graph.DrawImageUnscaled(bmp, Point.Empty)
                                    graph.TranslateTransform(Left - .Left, Top - .Top)
                                    bmp.Dispose()
                                End If
                            End If
                        End With

                    Next

                End If

            End If

        End Sub
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            ' Taking focus makes the repaint from OnGotFocus draw the focus ring.
            Focus()
            ' As a form's button does: a DialogResult closes the modal dialog.
            If DialogResult <> Windows.Forms.DialogResult.None AndAlso FindForm() IsNot Nothing Then FindForm().DialogResult = DialogResult
            MyBase.OnClick(e)
        End Sub
        ''' <summary>
        ''' Focus changes repaint because DrawFocus draws the ring only while Focused.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub
        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub
        Protected Overrides Sub OnKeyDown(ByVal kevent As KeyEventArgs)
            ' Space and Enter click the button; SuppressKeyPress keeps the key from also raising a
            ' KeyPress character.
            If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Return Then
                PerformClick()
                kevent.SuppressKeyPress = True
            End If
            MyBase.OnKeyDown(kevent)
        End Sub
        ''' <summary>
        ''' Resizing repaints because the gradient, the rounded path and the image and text
        ''' positions all come from the current size.
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub

#End Region


#Region " Draw Control "


        ''' <summary>
        ''' Fills the gradient and draws the border with the colors OnPaint has already chosen for
        ''' the current state.
        ''' </summary>
        Private Sub DrawBackground(ByVal G As Graphics, ByVal border As Color, ByVal base1 As Color, ByVal base2 As Color)
            G.PixelOffsetMode = PixelOffsetMode.Default

            If Radius = 0 Then

                ' The gradient is defined on a rectangle one pixel wider on each side than the
                ' area it fills, so every filled pixel lies inside the gradient's span.
                Using Baseform As LinearGradientBrush = New LinearGradientBrush(New Rectangle(ClientRectangle.X - 1, ClientRectangle.Y, ClientRectangle.Width + 2, ClientRectangle.Height), base1, base2, GradientMode)
                    G.FillRectangle(Baseform, ClientRectangle)
                End Using

                ' With square corners, the border is drawn only while Enabled.
                If BorderSize > 0 And Enabled Then
                    PaintHelper.DrawBrushBorder(G, New SolidBrush(border), ClientRectangle, BorderSize)
                End If

            Else

                ' RoundPath is rebuilt on every paint and reused later by DrawFocus and by the
                ' ripple fill in OnPaint, so DrawBackground must run first for rounded buttons.
                ' The path covers Width - 1 by Height - 1 so its right and bottom edges stay
                ' inside the control.
                RoundPath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)

                G.SmoothingMode = SmoothingMode.AntiAlias

                Using Baseform As LinearGradientBrush = New LinearGradientBrush(New Rectangle(ClientRectangle.X - 1, ClientRectangle.Y, ClientRectangle.Width + 2, ClientRectangle.Height), base1, base2, GradientMode)

                    G.FillPath(Baseform, RoundPath)

                    If BorderSize > 0 Then
                        PaintHelper.DrawRoundedBorder(G, border, New Rectangle(0, 0, Width, Height), Radius, Math.Max(1, BorderSize))
                    Else
                        ' With no border, the edge is still stroked 1 px wide (Math.Max(1, 0))
                        ' with the gradient brush itself, so the anti-aliased rounded outline
                        ' matches the fill.
                        PaintHelper.DrawGradientRoundedBorder(G, Baseform, New Rectangle(0, 0, Width, Height), Radius, Math.Max(1, BorderSize))
                    End If

                End Using

            End If

        End Sub

#Region " Helper Methods "

        ''' <summary>
        ''' Draws a rounded ring on a new control-sized bitmap; DrawFocus uses it as a texture so
        ''' the ring is painted only inside RoundPath. The caller disposes the returned bitmap.
        ''' </summary>
        Private Function CreateBorderBitmap(ByVal ringColor As Color, ByVal bounds As Rectangle, ByVal radius As Integer, ByVal thickness As Integer) As Bitmap
            Dim bmp As New Bitmap(Width, Height)
            Dim G As Graphics = Graphics.FromImage(bmp)
            G.SmoothingMode = SmoothingMode.AntiAlias
            PaintHelper.DrawRoundedBorder(G, ringColor, bounds, radius, thickness)
            G.Dispose()
            Return bmp
        End Function
        ''' <summary>
        ''' With a Graphics, draws every recorded ripple straight onto it and returns Nothing; with
        ''' Nothing, draws onto a new control-sized bitmap and returns it for the caller to use and
        ''' dispose. Each ripple grows and fades with its progress: at progress 0.5 on a 160 px wide
        ''' button, alpha is 101 - 50 = 51 and the diameter is 0.5 × 160 × 2 = 160, centered on the
        ''' click point.
        ''' </summary>
        Private Function DrawRipple(ByVal G As Graphics) As Object
            Dim rippleWidth As Integer = Width
            Dim rippleImage As Bitmap = If(G Is Nothing, New Bitmap(rippleWidth, Height), Nothing)
            Dim rippleGraphics As Graphics = If(G IsNot Nothing, G, Graphics.FromImage(rippleImage))
            rippleGraphics.SmoothingMode = SmoothingMode.AntiAlias

            For i As Integer = 0 To AnimationManager.GetAnimationCount - 1
                Dim progress As Double = AnimationManager.GetProgress(i)
                Dim source As Point = AnimationManager.GetSource(i)

                Using rippleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101 - (progress * 100)), OnPressedColor))
                    Dim rippleSize As Integer = CInt(progress * rippleWidth * 2)
                    rippleGraphics.FillEllipse(rippleBrush, New Rectangle(CInt(source.X - (rippleSize / 2)), CInt(source.Y - (rippleSize / 2)), rippleSize, rippleSize))
                End Using
            Next

            If G Is Nothing Then rippleGraphics.Dispose()
            Return rippleImage
        End Function

#End Region

        ''' <summary>
        ''' Draws a 3 px ring in FocusedColor while focused and enabled. Square buttons use a plain
        ''' border; rounded ones fill RoundPath with the ring bitmap as a texture, which keeps the
        ''' ring inside the rounded shape.
        ''' </summary>
        Private Sub DrawFocus(ByVal G As Graphics)

            If Radius = 0 Then

                If Focused And Enabled And FocusedColor <> Color.Empty Then
                    PaintHelper.DrawBrushBorder(G, New SolidBrush(FocusedColor), ClientRectangle, 3)
                End If

            Else

                If Focused And Enabled And FocusedColor <> Color.Empty Then
                    Using textureImage As Image = CreateBorderBitmap(FocusedColor, New Rectangle(0, 0, Width, Height), Radius, 3), b As New TextureBrush(textureImage)
                        b.TranslateTransform(0, 0)
                        G.FillPath(b, RoundPath)
                    End Using
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws the text, then the image. Defaults give imageOffset = 10 + 0, textOffset = 8 + 0, and,
        ''' with a 20 px image, imageSpace = 30. Empty text skips straight to drawing the image.
        ''' </summary>
        Private Sub DrawText(ByVal G As Graphics, ByVal textColor As Color, ByVal img As Image)
            Dim imageOffset As Integer = _ImageOffsetBase + ImageOffsetX
            Dim textOffset As Integer = _TextOffsetBase + TextOffsetX
            Dim imageSpace As Integer = ImageSize.Width + imageOffset

            PaintHelper.ApplyTextRenderingHint(G, TextRenderingHint)
            G.PixelOffsetMode = PixelOffsetMode.HighQuality
            ' Only the combined centered case draws both the text and the image here; every other
            ' case leaves the image to the block below.
            If Text <> "" Then
                Using ForeBrush As SolidBrush = New SolidBrush(textColor)
                    Select Case TextAlign
                        Case HorizontalAlignment.Left
                            ' The text is laid out alone when there is no image or the image sits
                            ' on a different side; only when both share an alignment does the text
                            ' make room. With defaults and a left image, the text starts at 20 +
                            ' 10 + 8 = 38.
                            If img Is Nothing Or Not (ImageAlign = TextAlign) Then
                                PaintHelper.DrawCenteredText(G, Text, Font, textColor, New Rectangle(textOffset, 0, Width, Height), StringAlignment.Near)
                            Else
                                PaintHelper.DrawCenteredText(G, Text, Font, textColor, New Rectangle(ImageSize.Width + imageOffset + textOffset, 0, Width, Height), StringAlignment.Near)
                            End If

                        Case HorizontalAlignment.Center
                            If img Is Nothing Or Not (ImageAlign = TextAlign) Then
                                PaintHelper.DrawCenteredText(G, Text, Font, textColor, ClientRectangle, StringAlignment.Center)
                            Else
                                ' Image and text are centered together as one block. For example,
                                ' Width 160, image 20 and text 60 wide give contentLeft = 80 - 40 =
                                ' 40. The image then goes at 36 and the text at 64.
                                Dim centerX As Integer = CInt(Width / 2)
                                Dim imageWidth As Single = ImageSize.Width
                                Dim textSize As SizeF = G.MeasureString(Text, Font)
                                Dim contentLeft As Integer = centerX - CInt(CInt(imageWidth + textSize.Width) / 2)

                                PaintHelper.DrawImageInBounds(G, img, ImageSize, contentLeft - CInt(textOffset / 2), GetImageY())
                                PaintHelper.DrawCenteredText(G, Text, Font, textColor, New Rectangle(contentLeft + ImageSize.Width + CInt(textOffset / 2), 0, Width, Height), StringAlignment.Near)
                                ' Returning here skips the image block below, which would
                                ' otherwise draw the image a second time at its own centered
                                ' position.
                                Return
                            End If

                        Case HorizontalAlignment.Right
                            If img Is Nothing Or Not (ImageAlign = TextAlign) Then
                                ' Without a right-side image, the far-aligned rectangle is shifted
                                ' left by textOffset - 3, which is 5 px with defaults.
                                PaintHelper.DrawCenteredText(G, Text, Font, textColor, New Rectangle(-(textOffset - 3), 0, Width, Height), StringAlignment.Far)
                            Else
                                ' The rectangle is shifted left by imageSpace + textOffset - 3, which is
                                ' 35 with defaults, so far-aligned text clears a right-side image.
                                PaintHelper.DrawCenteredText(G, Text, Font, textColor, New Rectangle(-(imageSpace + textOffset - 3), 0, Width, Height), StringAlignment.Far)
                            End If
                    End Select
                End Using
            End If

            If Not img Is Nothing Then
                Select Case ImageAlign
                    Case HorizontalAlignment.Center
                        PaintHelper.DrawImageInBounds(G, img, ImageSize, GetImageCenter(), GetImageY())

                    Case HorizontalAlignment.Left
                        PaintHelper.DrawImageInBounds(G, img, ImageSize, imageOffset, GetImageY())

                    Case HorizontalAlignment.Right
                        ' A right image's left edge is Width - imageSpace, so at Width 160 with
                        ' defaults it starts at 130 and ends 10 px from the right edge.
                        PaintHelper.DrawImageInBounds(G, img, ImageSize, Width - imageSpace, GetImageY())
                End Select
            End If


        End Sub

        Private Function GetImageCenter() As Integer
            Return CInt(Width / 2) - CInt(ImageSize.Width / 2)
        End Function
        ''' <summary>
        ''' CInt rounds halves to even, so Height 41 gives 20 (from 20.5); with Height 42 and a 20
        ''' px image, Y = 21 - 10 = 11.
        ''' </summary>
        Private Function GetImageY() As Integer
            Return CInt(Height / 2) - CInt(ImageSize.Height / 2)
        End Function

        ''' <summary>
        ''' Set by DrawBackground and by the disabled overlay in OnPaint; it is read only when
        ''' Radius &gt; 0, after DrawBackground has rebuilt it.
        ''' </summary>
        Private RoundPath As GraphicsPath
        Private _ImageOffsetBase As Integer = 10
        Private _TextOffsetBase As Integer = 8

#End Region


#Region " Draw Master "

        ''' <summary>
        ''' Chooses colors from MouseState or the hover progress, then paints the layers in order.
        ''' Each layer draws over the one before it, and the later layers reuse the RoundPath built
        ''' by DrawBackground.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim G As Graphics = e.Graphics

            Dim border As Color = BorderColor
            Dim base1 As Color = BaseColor1
            Dim base2 As Color = BaseColor2
            Dim c As Color = ForeColor

            '=== Animation handles
            If Not Animated Then
                ' Without animation, hover and press both switch to the hover colors; a press then
                ' scales those toward OnPressedColor by OnPressedDepth.
                If (MouseState = MouseState.DOWN) Or (MouseState = MouseState.HOVER) Then
                    base1 = OnHoverBaseColor1
                    base2 = OnHoverBaseColor2
                    border = OnHoverBorderColor
                    c = OnHoverForeColor
                End If
                If MouseState = MouseState.DOWN Then
                    base1 = GraphicsHelper.GetColorScale(OnPressedDepth, base1, OnPressedColor)
                    base2 = GraphicsHelper.GetColorScale(OnPressedDepth, base2, OnPressedColor)
                    border = GraphicsHelper.GetColorScale(OnPressedDepth, border, OnPressedColor)
                End If
            Else
                ' With animation, the colors depend only on the hover progress times 100, so a
                ' press shows through the ripple rather than through the colors; a progress of
                ' 0.25 gives a scale value of 25 between each base color and its hover color.
                base1 = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress * 100), _BaseColor1, _OnHoverBaseColor1)
                base2 = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress * 100), _BaseColor2, _OnHoverBaseColor2)
                c = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress * 100), ForeColor, OnHoverForeColor)
                border = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress * 100), BorderColor, OnHoverBorderColor)
            End If
            DrawBackground(G, border, base1, base2)
            DrawFocus(G)

            If Radius = 0 Then

                ' The hover image is used while hovered or pressed, falling back to Image when
                ' OnHoverImage is Nothing.
                DrawText(G, c, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image))

                ' Square buttons draw ripples straight onto the surface on every paint;
                ' DrawRipple's loop does nothing when the animation count is 0.
                If Animated AndAlso _OnPressedDepth <> 0 Then
                    DrawRipple(G)
                End If
            Else

                DrawText(G, c, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image))

                If Animated And _OnPressedDepth <> 0 Then
                    ' Rounded buttons draw the ripples into a bitmap and fill RoundPath with it,
                    ' so each ripple is cut to the rounded shape; this step is skipped while no
                    ' press animation runs.
                    If AnimationManager.IsAnimating Then
                        Using textureImage As Image = DirectCast(DrawRipple(Nothing), Bitmap), Brush As New TextureBrush(textureImage)
                            Brush.TranslateTransform(0, 0)
                            G.FillPath(Brush, RoundPath)
                        End Using
                    End If
                End If

            End If


            ' A disabled button gets an overlay on top of everything already drawn; the rounded
            ' case rebuilds RoundPath before filling it.
            If Not Enabled Then
                G.PixelOffsetMode = PixelOffsetMode.Default
                If Radius = 0 Then
                    PaintHelper.FillBorderRectangle(G, ClientRectangle)
                Else
                    RoundPath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                    PaintHelper.FillAndOutlinePath(G, RoundPath)
                End If
            End If

            MyBase.OnPaint(e)
        End Sub

#End Region

    End Class

End Namespace
