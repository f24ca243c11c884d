' Draws a square or rounded tile button that stacks an image above centered text and shifts its
' base, border and text colors on hover and press. It implements IButtonControl, so Space, Enter
' or a click can set a form's DialogResult. Mouse handlers record MouseState, then either
' invalidate at once or start one of two animation managers whose progress callbacks invalidate.
' OnPaint picks colors from that state or from hover progress, then draws the body, focus ring,
' image and text, ripple and disabled overlay in that order. DrawBorders stores the rounded
' outline in graphicPath, which later steps reuse as a fill shape.
#Region "Imports"
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.Animation.Material
Imports Guna.UI.Lib
Imports Singletons
#End Region

Namespace WinForms
''' <summary>
''' A Control that paints everything itself; hover, press and focus visuals depend on Radius (square
''' or rounded) and Animated (instant or animated changes).
''' </summary>
<ToolboxBitmap(GetType(Button))>
Public Class GunaTileButton
    Inherits Control
    Implements IButtonControl
    ''' <summary>
    ''' Initializes a new instance of the GunaTileButton class.
    ''' </summary>
    Public Sub New()
        ' Field initializers run after MyBase.New, so SetDefaults below already sees the 0.03 and
        ' 0.07 speeds and gives them to the managers it creates.
        MyBase.New()
        ' UserPaint hands all drawing to OnPaint. SupportsTransparentBackColor is what lets Radius
        ' and the transparent-background mode set BackColor to Transparent without an exception.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True
        ' The animation managers must exist before any mouse event or paint, because the animated
        ' paths call them without a null check.
        SetDefaults()
        Image = Resources.Cat_Profile_52px
        Font = PaintHelper.HeaderFont
        ForeColor = Color.White
        Size = New Size(160, 160)
        ' Writes the fields directly, skipping the property setters, so the constructor triggers
        ' no extra Invalidate calls.
        m_BaseColor = PaintHelper.AccentColors.PrimaryAccent
        m_OnHoverBaseColor = PaintHelper.AccentColors.HoverAccent
        ControlInitializer.Initialize()
    End Sub
#Region " Fields "
    Private m_DialogResult As DialogResult = DialogResult.None
    Private m_Radius As Integer = 0
    Private m_BaseColor As Color
    Private m_TextImageOffsetY As Integer = 0
    Private m_BorderSize As Integer = 0
    Private m_BorderColor As Color = Color.Black
    Private m_OnHoverBorderColor As Color = Color.Black
    Private m_OnHoverBaseColor As Color = Color.FromArgb(103, 58, 183)
    Private m_UseTransfarantBackground As Boolean = False
    Private m_FocusedColor As Color = Color.Empty
    Private m_TextRenderingHint As Drawing.Text.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault
    Private m_Image As Image
    Private m_ImageSize As Size = New Size(52, 52)
    Private m_OnHoverForeColor As Color = Color.White
    Private m_OnHoverImage As Image
    Private m_OnPressedColor As Color = Color.Black
    ''' <summary>
    ''' Blend weight passed to GetColorScale when the button is pressed without animation. When
    ''' Animated is set, a value of 0 turns the ripple off.
    ''' </summary>
    Private m_OnPressedDepth As Integer = 30
    Private m_Animated As Boolean
    Private m_AnimationSpeed As Single = 0.03F
    Private m_AnimationHoverSpeed As Single = 0.07F
    Private m_AnimationManager, m_OnHoverAnimationManager As AnimationManager
    ''' <summary>
    ''' Written by the mouse handlers and read by OnPaint to choose colors and the image. It is
    ''' public, so outside code can also set it.
    ''' </summary>
    Public MouseState As MouseState = MouseState.OUT
    ''' <summary>
    ''' Set by DrawBorders, and in the disabled branch of OnPaint, only when Radius is above 0.
    ''' DrawFocus and the rounded ripple fill it, so it must be built earlier in the same paint.
    ''' </summary>
    Private graphicPath As GraphicsPath
    ''' <summary>
    ''' Fixed extra gap between image and text with no property of its own; DrawText adds it to
    ''' TextImageOffsetY.
    ''' </summary>
    Private m_TextSpacing As Integer = 2
#End Region
    Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
        Get
            Return m_DialogResult
        End Get
        Set(ByVal value As DialogResult)
            m_DialogResult = value
        End Set
    End Property
    Public Sub NotifyDefault(value As Boolean) Implements IButtonControl.NotifyDefault
    End Sub
    Public Sub PerformClick() Implements IButtonControl.PerformClick
        ' Disabled buttons ignore keyboard and programmatic clicks, so DialogResult is not set for
        ' them either.
        If Enabled Then OnClick(EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Gets or sets a value that determines the rounding of the control's corners.
    ''' </summary>
    <DefaultValue(0)>
    Public Property Radius() As Integer
        Get
            Return m_Radius
        End Get
        Set(ByVal value As Integer)
            m_Radius = value
            ' Rounded corners leave areas outside the path unpainted; a transparent BackColor
            ' makes the parent's background show there instead of the control's own color. Setting
            ' Radius back to 0 does not restore the old BackColor.
            If value > 0 And BackColor <> Color.Transparent Then BackColor = Color.Transparent
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the base color of the control.
    ''' </summary>
    Public Property BaseColor() As Color
        Get
            Return m_BaseColor
        End Get
        Set(ByVal value As Color)
            m_BaseColor = value
            Invalidate()
        End Set
    End Property
    <DefaultValue(0)>
    Public Property TextImageOffsetY() As Integer
        Get
            Return m_TextImageOffsetY
        End Get
        Set(ByVal value As Integer)
            m_TextImageOffsetY = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the size of the control's border.
    ''' </summary>
    <DefaultValue(0)>
    Public Property BorderSize() As Integer
        Get
            Return m_BorderSize
        End Get
        Set(ByVal value As Integer)
            ' Caps only the upper end: 5 becomes 3, while 0 or a negative value is stored as
            ' given.
            m_BorderSize = Math.Min(3, value)
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the border color of the control.
    ''' </summary>
    Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal value As Color)
            m_BorderColor = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the border color of the control when hovered over.
    ''' </summary>
    Public Property OnHoverBorderColor() As Color
        Get
            Return m_OnHoverBorderColor
        End Get
        Set(ByVal value As Color)
            m_OnHoverBorderColor = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the base color of the control when hovered over.
    ''' </summary>
    Public Property OnHoverBaseColor() As Color
        Get
            Return m_OnHoverBaseColor
        End Get
        Set(ByVal value As Color)
            m_OnHoverBaseColor = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether the control's background is transparent.
    ''' </summary>
    <DefaultValue(False)>
    Public Property UseTransfarantBackground() As Boolean
        Get
            Return m_UseTransfarantBackground
        End Get
        Set(ByVal value As Boolean)
            m_UseTransfarantBackground = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the focused color.
    ''' </summary>
    Public Property FocusedColor() As Color
        Get
            Return m_FocusedColor
        End Get
        Set(ByVal value As Color)
            m_FocusedColor = value
            Invalidate()
        End Set
    End Property
    <DefaultValue(5)>
    Public Property TextRenderingHint() As Drawing.Text.TextRenderingHint
        Get
            Return m_TextRenderingHint
        End Get
        Set(ByVal value As Drawing.Text.TextRenderingHint)
            m_TextRenderingHint = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the text shown on the control.
    ''' </summary>
    <Localizable(True)>
    <Category("Options")>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the control's image.
    ''' </summary>
    Public Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal value As Image)
            m_Image = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the control's image size.
    ''' </summary>
    Public Property ImageSize() As Size
        Get
            Return m_ImageSize
        End Get
        Set(ByVal value As Size)
            m_ImageSize = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the color of the text when the control is hovered over.
    ''' </summary>
    Public Property OnHoverForeColor() As Color
        Get
            Return m_OnHoverForeColor
        End Get
        Set(ByVal value As Color)
            m_OnHoverForeColor = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the image shown when the control is hovered over.
    ''' </summary>
    Public Property OnHoverImage() As Image
        Get
            Return m_OnHoverImage
        End Get
        Set(ByVal value As Image)
            m_OnHoverImage = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the color of the control when pressed.
    ''' </summary>
    Public Property OnPressedColor() As Color
        Get
            Return m_OnPressedColor
        End Get
        Set(ByVal value As Color)
            m_OnPressedColor = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating the control's pressed depth.
    ''' </summary>
    <DefaultValue(30)>
    Public Property OnPressedDepth() As Integer
        Get
            Return m_OnPressedDepth
        End Get
        Set(ByVal value As Integer)
            m_OnPressedDepth = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether the button is animated.
    ''' </summary>
    <DefaultValue(False)>
    Public Property Animated() As Boolean
        Get
            Return m_Animated
        End Get
        Set(ByVal value As Boolean)
            m_Animated = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the animation speed of the moving circle.
    ''' </summary>
    <DefaultValue(0.03)>
    Public Property AnimationSpeed() As Single
        Get
            Return m_AnimationSpeed
        End Get
        Set(ByVal value As Single)
            ' Values outside (0, 10] are reset to 1.0, not clamped: 12 becomes 1.0, not 10. The
            ' new speed is pushed to a running manager at once.
            If value <= 0 OrElse value > 10 Then
                m_AnimationSpeed = 1.0F
            Else
                m_AnimationSpeed = value
            End If
            If m_AnimationManager IsNot Nothing Then m_AnimationManager.Increment = m_AnimationSpeed
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the animation hover speed of the button.
    ''' </summary>
    <DefaultValue(0.07)>
    Public Property AnimationHoverSpeed() As Single
        Get
            Return m_AnimationHoverSpeed
        End Get
        Set(ByVal value As Single)
            ' Same rule as AnimationSpeed: a value of 0 or one above 10 becomes 1.0, and the hover
            ' manager's Increment follows right away.
            If value <= 0 OrElse value > 10 Then
                m_AnimationHoverSpeed = 1.0F
            Else
                m_AnimationHoverSpeed = value
            End If
            If m_OnHoverAnimationManager IsNot Nothing Then m_OnHoverAnimationManager.Increment = m_AnimationHoverSpeed
        End Set
    End Property
    ''' <summary>
    ''' Gets the manager of the moving circle animation.
    ''' </summary>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property AnimationManager() As AnimationManager
        Get
            Return m_AnimationManager
        End Get
    End Property
    ''' <summary>
    ''' Gets the manager of the on hover animation.
    ''' </summary>
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property OnHoverAnimationManager() As AnimationManager
        Get
            Return m_OnHoverAnimationManager
        End Get
    End Property
    ''' <summary>
    ''' Sets the default values.
    ''' </summary>
    Private Sub SetDefaults()
        'Animation manager
        If (m_AnimationManager Is Nothing) Then
            ' Press ripple manager with ease-out timing. Each progress tick only invalidates, and
            ' OnPaint reads the ripple's progress and origin back from it.
            m_AnimationManager = New AnimationManager(False) With {.Increment = m_AnimationSpeed, .AnimationType = AnimationType.EaseOut}
            AddHandler m_AnimationManager.OnAnimationProgress, AddressOf OnAnimationProgress
        End If
        'OnHover animation manager
        If (m_OnHoverAnimationManager Is Nothing) Then
            ' Hover manager with linear timing. OnPaint turns its progress into the blend between
            ' normal and hover colors.
            m_OnHoverAnimationManager = New AnimationManager(True) With {.Increment = m_AnimationHoverSpeed, .AnimationType = AnimationType.Linear}
            AddHandler m_OnHoverAnimationManager.OnAnimationProgress, AddressOf OnImplHoverProgress
        End If
    End Sub

    Private Sub OnImplHoverProgress(ByVal sender As Object)
        Invalidate()
    End Sub

    Private Sub OnAnimationProgress(ByVal sender As Object)
        Invalidate()
    End Sub
#Region "Mouse states + ripple effect"
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        ' Without animation, any mouse button gives the pressed look. With animation, only the
        ' left button counts, and design-time clicks are ignored.
        If Not Animated Then
            MouseState = MouseState.DOWN
            Invalidate()
        Else
            If Not DesignMode Then
                If e.Button = MouseButtons.Left Then
                    MouseState = MouseState.DOWN
                    ' A new ripple starts only when none is running, so fast repeated clicks do
                    ' not stack circles. It spreads from the cursor position.
                    If Not (m_AnimationManager.IsAnimating()) Then
                        m_AnimationManager.StartNewAnimation(AnimationDirection.In, e.Location, Nothing)
                    End If
                End If
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        ' Releasing the button returns to the hover state rather than OUT, because the cursor is
        ' still over the control.
        MouseState = MouseState.HOVER
        If Not Animated Then
            Invalidate()
        Else
            If Not DesignMode Then
                ' Restarts the hover animation in the In direction, so colors move back toward the
                ' hover set after a press.
                m_OnHoverAnimationManager.StartNewAnimation(AnimationDirection.In, Nothing)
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
                m_OnHoverAnimationManager.StartNewAnimation(AnimationDirection.In, Nothing)
            End If
        End If
        MyBase.OnMouseEnter(e)
    End Sub
    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MouseState = MouseState.OUT
        If Not Animated Then
            Invalidate()
        Else
            If Not DesignMode Then
                ' The Out direction runs the hover blend back toward the normal colors.
                m_OnHoverAnimationManager.StartNewAnimation(AnimationDirection.Out, Nothing)
            End If
        End If
        MyBase.OnMouseLeave(e)
    End Sub
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        ' Draws whatever overlapping siblings sit behind this control onto its background, so a
        ' transparent button shows them and not just the parent.
        If m_UseTransfarantBackground Then
            Dim p As Graphics = e.Graphics
            p.SmoothingMode = SmoothingMode.AntiAlias
            p.PixelOffsetMode = PixelOffsetMode.HighQuality
            p.CompositingQuality = CompositingQuality.GammaCorrected
            If ((Parent IsNot Nothing)) Then
                'Translate transparent portions
                BackColor = Color.Transparent
                ' In a Controls collection, index 0 is front-most in z-order, so higher indices
                ' are siblings behind this control.
                Dim index As Integer = Parent.Controls.GetChildIndex(Me)
                For i As Integer = index + 1 To Parent.Controls.Count - 1
                    Dim sibling As Control = Parent.Controls(i)
                    If (sibling.Bounds.IntersectsWith(Bounds) AndAlso sibling.Visible) Then
                        Dim siblingBitmap As New Bitmap(sibling.Width, sibling.Height, p)
                        sibling.DrawToBitmap(siblingBitmap, sibling.ClientRectangle)
                        ' Moves the origin into this control's coordinates. For example, with the
                        ' sibling at (10,10) and this control at (30,20), it shifts by (-20,-10),
                        ' and the next transform undoes it.
                        p.TranslateTransform(sibling.Left - Me.Left, sibling.Top - Me.Top)
                        p.DrawImage(siblingBitmap, Point.Empty)
                        p.TranslateTransform(Me.Left - sibling.Left, Me.Top - sibling.Top)
                        siblingBitmap.Dispose()
                    End If
                Next
            End If
        End If
    End Sub
#End Region
#Region "Events Handling"
    Protected Overrides Sub OnClick(e As EventArgs)
        ' Taking focus on click lets DrawFocus show the ring and lets Space or Enter work
        ' afterwards.
        Focus()
        ' As a form's button does: a DialogResult closes the modal dialog.
        If DialogResult <> Windows.Forms.DialogResult.None AndAlso FindForm() IsNot Nothing Then FindForm().DialogResult = DialogResult
        MyBase.OnClick(e)
    End Sub
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        Invalidate()
        MyBase.OnGotFocus(e)
    End Sub
    Protected Overrides Sub OnLostFocus(e As EventArgs)
        Invalidate()
        MyBase.OnLostFocus(e)
    End Sub
    Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
        ' Space and Enter act as a click through PerformClick, which does nothing when disabled.
        ' SuppressKeyPress stops a KeyPress from following.
        If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Return Then
            PerformClick()
            kevent.SuppressKeyPress = True
        End If
        MyBase.OnKeyDown(kevent)
    End Sub
    Protected Overrides Sub OnResize(e As EventArgs)
        ' Layout depends on Width and Height, for example centering and the rounded path, so a
        ' resize needs a full repaint.
        Invalidate()
        MyBase.OnResize(e)
    End Sub
#End Region
    ''' <summary>
    ''' Draws the complete outer border.
    ''' </summary>
    Private Sub DrawBorders(ByVal graph As Graphics, ByVal borderColor As Color, ByVal baseColor As Color)
        ' Default offset here, while DrawText later switches to HighQuality. Each drawing step
        ' sets the mode it needs.
        graph.PixelOffsetMode = PixelOffsetMode.Default
        If Radius = 0 Then
            graph.FillRectangle(New SolidBrush(baseColor), ClientRectangle)
            ' The square border is drawn only when enabled. A disabled square button shows just
            ' the fill and the overlay that OnPaint adds later.
            If BorderSize > 0 And Enabled Then
                PaintHelper.DrawBrushBorder(graph, New SolidBrush(borderColor), ClientRectangle, BorderSize)
                Return
            End If
        Else
            graphicPath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
            graph.SmoothingMode = SmoothingMode.AntiAlias
            graph.FillPath(New SolidBrush(baseColor), graphicPath)
            ' The rounded outline is always drawn at least 1 pixel thick. With no border it uses
            ' the base color, so the anti-aliased edge matches the fill.
            PaintHelper.DrawRoundedBorder(graph, If(BorderSize > 0, borderColor, baseColor), New Rectangle(0, 0, Width, Height), m_Radius, Math.Max(1, BorderSize))
        End If
    End Sub
    ''' <summary>
    ''' Draws the ring onto a transparent bitmap the size of the control. The caller owns the bitmap
    ''' and must dispose it.
    ''' </summary>
    Private Function CreateBorderBitmap(ByVal ringColor As Color, ByVal bounds As Rectangle, ByVal cornerRadius As Integer, ByVal thickness As Integer) As Bitmap
        Dim bmp As Bitmap = New Bitmap(Width, Height)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.SmoothingMode = SmoothingMode.AntiAlias

        PaintHelper.DrawRoundedBorder(g, ringColor, bounds, _
                             cornerRadius, thickness)

        g.Dispose()
        Return bmp
    End Function
    ''' <summary>
    ''' Draws the custom ripple effect.
    ''' </summary>
    Private Function DrawRipple(ByVal g As Graphics) As Object
        ' With a Graphics given, circles are drawn straight onto it and the result is Nothing.
        ' With Nothing, they go onto a new control-sized bitmap that is returned and must be
        ' disposed by the caller.
        Dim rippleWidth As Integer = Width
        Dim rippleImage As Bitmap = If(g Is Nothing, New Bitmap(rippleWidth, Height), Nothing)
        Dim rippleGraphics As Graphics = If(g IsNot Nothing, g, Graphics.FromImage(rippleImage))
        rippleGraphics.SmoothingMode = SmoothingMode.AntiAlias
        For i As Integer = 0 To AnimationManager.GetAnimationCount() - 1
            Dim progress As Double = AnimationManager.GetProgress(i)
            Dim source As Point = AnimationManager.GetSource(i)
            ' Fades as the ripple grows. Progress 0.25 gives alpha CInt(101 - 25) = 76, and
            ' progress 1 gives alpha 1.
            Dim rippleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101 - progress * 100), OnPressedColor))
            Try
                ' The diameter is twice the progress times the width. At progress 0.25 on a
                ' 160-wide button it is 80, and from source (50,60) the ellipse is
                ' Rectangle(10,20,80,80). At progress 1 the circle reaches across the whole width
                ' from any start point.
                Dim rippleSize As Integer = CInt(progress * rippleWidth * 2)
                rippleGraphics.FillEllipse(rippleBrush, New Rectangle(CInt(source.X - rippleSize / 2), CInt(source.Y - rippleSize / 2), rippleSize, rippleSize))
            Finally
                If (rippleBrush IsNot Nothing) Then rippleBrush.Dispose()
            End Try
        Next
        ' Only the Graphics created here is disposed; a caller's Graphics stays open.
        If g Is Nothing Then rippleGraphics.Dispose()
        Return rippleImage
    End Function

    Private Sub DrawFocus(ByVal g As Graphics)
        ' The focus ring shows only when focused, enabled and FocusedColor is set. With the
        ' default Empty color, no focus ring is drawn.
        If Radius = 0 Then
            If Focused And Enabled And FocusedColor <> Color.Empty Then
                PaintHelper.DrawBrushBorder(g, New SolidBrush(FocusedColor), ClientRectangle, 3)
                Return
            End If
        Else
            If Focused And Enabled And FocusedColor <> Color.Empty Then
                ' The ring is drawn into a bitmap and used as a texture fill of graphicPath, so
                ' its anti-aliased corners stay inside the rounded shape.
                Dim textureImage As Image = CreateBorderBitmap(FocusedColor, New Rectangle(0, 0, Width, Height), m_Radius, 3)
                Dim focusBrush As TextureBrush = New TextureBrush(textureImage)
                Try
                    focusBrush.TranslateTransform(0, 0)
                    g.FillPath(focusBrush, graphicPath)
                Finally
                    If focusBrush IsNot Nothing Then focusBrush.Dispose()
                    textureImage.Dispose()
                End Try
            End If
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        'InitializeGraphics
        Dim graph As Graphics = e.Graphics

        'Initialize colors
        Dim drawBorderColor As Color = Me.BorderColor
        Dim drawBaseColor As Color = Me.BaseColor
        Dim drawForeColor As Color = Me.ForeColor

        'Manipulate colors with states + animation managers
        If Not Animated Then
            ' Without animation, press builds on hover: the hover colors are picked first, then
            ' the next block blends them toward OnPressedColor by OnPressedDepth.
            If MouseState = MouseState.DOWN Or MouseState = MouseState.HOVER Then
                drawBaseColor = OnHoverBaseColor
                drawBorderColor = OnHoverBorderColor
                drawForeColor = OnHoverForeColor
            End If
            If MouseState = MouseState.DOWN Then
                drawBaseColor = GraphicsHelper.GetColorScale(OnPressedDepth, drawBaseColor, OnPressedColor)
                drawBorderColor = GraphicsHelper.GetColorScale(OnPressedDepth, drawBorderColor, OnPressedColor)
            End If
        Else
            ' With animation, MouseState does not change colors. They follow hover progress times
            ' 100, so progress 0.5 gives scale 50 between each normal and hover color. Press
            ' feedback comes only from the ripple.
            drawBaseColor = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100), Me.BaseColor, OnHoverBaseColor)
            drawBorderColor = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100), Me.BorderColor, OnHoverBorderColor)
            drawForeColor = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100), Me.ForeColor, OnHoverForeColor)
        End If

        DrawBorders(graph, drawBorderColor, drawBaseColor) 'Draw borders

        ' Runs after DrawBorders because the rounded branch fills the graphicPath that DrawBorders
        ' just built.
        DrawFocus(graph)
        If Radius = 0 Then

            ' In hover or pressed state, OnHoverImage is used when set; otherwise the normal Image
            ' stays.
            DrawText(graph, drawForeColor, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image))

            If Animated Then 'Animation manager
                If OnPressedDepth <> 0 Then
                    ' On square buttons the ripple goes straight onto the paint surface, which the
                    ' control's bounds clip.
                    Dim ripple As Object = DrawRipple(graph)
                End If
            End If
        Else

            DrawText(graph, drawForeColor, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image))

            If Animated And OnPressedDepth <> 0 Then 'Animation manager
                ' On rounded buttons the ripple is drawn into a bitmap and used as a texture fill
                ' of graphicPath, so the circles are clipped to the rounded shape. This happens
                ' only while a ripple is running.
                If AnimationManager.IsAnimating() Then
                    Dim textureImage As Image = CType(DrawRipple(Nothing), Bitmap)
                    Dim textureBrush As TextureBrush = New TextureBrush(textureImage)
                    Try
                        textureBrush.TranslateTransform(0, 0)
                        graph.FillPath(textureBrush, graphicPath)
                    Finally
                        If textureBrush IsNot Nothing Then textureBrush.Dispose()
                        textureImage.Dispose()
                    End Try
                End If
            End If
        End If
        ' The disabled overlay is drawn last, over everything else. On rounded buttons the path is
        ' rebuilt first so it matches the current size.
        If Not Enabled Then
            graph.PixelOffsetMode = PixelOffsetMode.Default
            If (m_Radius = 0) Then
                PaintHelper.FillBorderRectangle(graph, ClientRectangle)
            Else
                graphicPath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                PaintHelper.FillAndOutlinePath(graph, graphicPath)
            End If
        End If
        MyBase.OnPaint(e)
    End Sub
    Private Sub DrawText(ByVal graph As Graphics, ByVal foreColor As Color, ByVal image As Image)
        ' Half of this gap moves the image up and half moves the text down. The default spacing of
        ' 2 with offset 0 gives 1 pixel each way.
        Dim imageOffsetY As Integer = m_TextSpacing + TextImageOffsetY
        PaintHelper.ApplyTextRenderingHint(graph, TextRenderingHint)
        graph.PixelOffsetMode = PixelOffsetMode.HighQuality
        If Text <> String.Empty Then
            Dim textBrush As SolidBrush = New SolidBrush(foreColor)
            Try
                ' Without an image, the text is centered in the whole client area by
                ' PaintHelper.DrawCenteredText.
                If image Is Nothing Then
                    PaintHelper.DrawCenteredText(graph, Text, Font, foreColor, ClientRectangle, StringAlignment.Center)
                    Return
                Else
                    Dim center As Integer = CInt(Height / 2)
                    Dim textSize As SizeF = graph.MeasureString(Text, Font)
                    ' Centers the image-and-text block vertically. With Height 160, a 52-pixel
                    ' image, text height 20 and no padding, location is 80 - 36 = 44. The image
                    ' top is then 43 and the text top is 44 + 52 + 1 = 97.
                    Dim location As Integer = center - CInt(CInt(ImageSize.Height + textSize.Height) / 2)
                    ' Top padding moves the block down and bottom padding moves it up, so equal
                    ' values cancel.
                    location = location + Padding.Top
                    location = location - Padding.Bottom
                    PaintHelper.DrawImageInBounds(graph, image, ImageSize, GetImageHorizontalCenter(), location - CInt(imageOffsetY / 2))
                    Using textFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
                        ' The text box starts at the left padding and is narrowed by twice the
                        ' right padding. Its height is the full control height, starting below the
                        ' image.
                        graph.DrawString(Text, Font, textBrush, New Rectangle(Padding.Left, location + ImageSize.Height + CInt(imageOffsetY / 2), Width - Padding.Right * 2, Height), textFormat)
                    End Using
                End If
            Finally
                If textBrush IsNot Nothing Then textBrush.Dispose()
            End Try
        Else
            ' With no text, the image is centered on both axes by the two helpers below.
            If image IsNot Nothing Then
                PaintHelper.DrawImageInBounds(graph, image, ImageSize, GetImageHorizontalCenter(), GetImageVerticalCenter())
            End If
        End If
    End Sub

    Private Function GetImageVerticalCenter() As Integer
        ' Top edge that centers the image: Height 160 with a 52-pixel image gives 80 - 26 = 54.
        Return CInt(Height / 2) - CInt(ImageSize.Height / 2)
    End Function

    Private Function GetImageHorizontalCenter() As Integer
        ' Left edge that centers the image: Width 160 with a 52-pixel image gives 80 - 26 = 54.
        Return CInt(Width / 2) - CInt(ImageSize.Width / 2)
    End Function
End Class
End Namespace
