' A square or rounded tile button that fills itself with a two-color linear gradient and draws an
' image stacked above its text, reacting to hover, press, focus and keys. Mouse handlers record
' MouseState and either repaint at once or start one of two AnimationManagers, whose progress
' ticks only call Invalidate. OnPaint then works out the colors from MouseState or from hover
' progress, and draws the body, the focus outline, image and text, the press ripple and the
' disabled overlay in that order. In rounded mode DrawControl stores the outline in gradientPath,
' and the focus outline and ripple fill that path later in the same paint. As an IButtonControl,
' Space, Enter and PerformClick all go through OnClick, which hands DialogResult to the owning
' form.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.Animation.Material
Imports Guna.UI.Lib
Imports Singletons

#End Region

#Region " Gradient Tile Button "

Namespace WinForms
<ToolboxBitmap(GetType(System.Windows.Forms.Button))>
Public Class GunaGradientTileButton
    Inherits Control
    Implements IButtonControl

#Region " Private Fields "

    ''' <summary>
    ''' Default None means OnClick leaves the form's DialogResult alone.
    ''' </summary>
    Private _dialogResult As DialogResult = DialogResult.None

    ''' <summary>
    ''' SupportsTransparentBackColor is what lets Radius and the transparent-background mode set
    ''' BackColor to Transparent without an exception. Field initializers run before this body, so
    ''' InitializeAnimation reads speeds of 0.03 and 0.07.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True
        InitializeAnimation()
        Image = Resources.Cat_Profile_52px
        Font = PaintHelper.HeaderFont
        ForeColor = Color.White
        Size = New Size(160, 160)
        ControlInitializer.Initialize()
    End Sub

    ''' <summary>
    ''' OnClick hands it to the form, which closes a modal dialog with it.
    ''' </summary>
    Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
        Get
            Return _dialogResult
        End Get
        Set(ByVal value As DialogResult)
            _dialogResult = value
        End Set
    End Property

    Public Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
    End Sub

    ''' <summary>
    ''' Does nothing while disabled. Otherwise it takes the same route as a mouse click, so it also
    ''' focuses the control and sets the form's DialogResult.
    ''' </summary>
    Public Sub PerformClick() Implements IButtonControl.PerformClick
        If Enabled Then Me.OnClick(EventArgs.Empty)
    End Sub

    Private _gradientMode As LinearGradientMode = LinearGradientMode.Horizontal
    Private _radius As Integer = 0
    Private _baseColor1 As Color = Color.SlateBlue
    Private _baseColor2 As Color = Color.Fuchsia
    Private _textImageOffsetY As Integer = 0
    Private _borderSize As Integer = 0
    Private _borderColor As Color = Color.Black
    Private _onHoverBorderColor As Color = Color.Black
    Private _onHoverBaseColor1 As Color = Color.FromArgb(155, 145, 221)
    Private _onHoverBaseColor2 As Color = Color.FromArgb(255, 85, 255)
    Private _useTransfarantBackground As Boolean = False
    Private _focusedColor As Color = Drawing.Color.Empty
    Private _textRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault

    Private _image As Image
    Private _imageSize As Size = New Size(52, 52)

    Private _onHoverForeColor As Color = Color.White
    Private _onHoverImage As Image

    Private _onPressedColor As Color = Color.Black
    Private _onPressedDepth As Integer = 30

    Private _animated As Boolean = False
    Private _animationSpeed As Single = 0.03F
    Private _onHoverAnimationSpeed As Single = 0.07F


    Private _animationManager As AnimationManager
    Private _onHoverAnimationManager As AnimationManager
    ''' <summary>
    ''' Written by the mouse handlers. OnPaint reads it to pick colors in non-animated mode and to
    ''' pick the hover image in both modes.
    ''' </summary>
    Public MouseState As MouseState = MouseState.OUT
    ''' <summary>
    ''' Rounded outline built by DrawControl when Radius &gt; 0. DrawFocusOutline and the ripple
    ''' fill it later in the same paint. It is not rebuilt while Radius is 0.
    ''' </summary>
    Private gradientPath As GraphicsPath
    ''' <summary>
    ''' Added to TextImageOffsetY. DrawText puts half of the sum above the image and half between
    ''' the image and the text.
    ''' </summary>
    Private _textOffsetBase As Integer = 2

#End Region

#Region " Public Properties "

    <DefaultValue(0)>
    Public Property GradientMode() As LinearGradientMode
        Set(ByVal value As LinearGradientMode)
            _gradientMode = value
            Invalidate()
        End Set
        Get
            Return _gradientMode
        End Get
    End Property

    <DefaultValue(0)>
    Public Property Radius() As Integer
        Set(ByVal value As Integer)
            ' A positive radius forces a transparent BackColor, so the corners outside the rounded
            ' path show the parent instead of a filled back color. Setting Radius back to 0 does
            ' not restore the old BackColor.
            _radius = value
            If value > 0 And BackColor <> Color.Transparent Then
                BackColor = Color.Transparent
            End If
            Invalidate()
        End Set
        Get
            Return _radius
        End Get
    End Property

    Public Property BaseColor1() As Color
        Set(ByVal value As Color)
            _baseColor1 = value
            Invalidate()
        End Set
        Get
            Return _baseColor1
        End Get
    End Property

    Public Property BaseColor2() As Color
        Set(ByVal value As Color)
            _baseColor2 = value
            Invalidate()
        End Set
        Get
            Return _baseColor2
        End Get
    End Property

    <DefaultValue(0)>
    Public Property TextImageOffsetY() As Integer
        Set(ByVal value As Integer)
            _textImageOffsetY = value
            Invalidate()
        End Set
        Get
            Return _textImageOffsetY
        End Get
    End Property

    <DefaultValue(0)>
    Public Property BorderSize() As Integer
        Set(ByVal value As Integer)
            ' Only the upper end is clamped: 5 is stored as 3. A negative value is kept, and the
            ' later "> 0" checks treat it like 0.
            _borderSize = Math.Min(3, value)
            Invalidate()
        End Set
        Get
            Return _borderSize
        End Get
    End Property

    Public Property BorderColor() As Color
        Set(ByVal value As Color)
            _borderColor = value
            Invalidate()
        End Set
        Get
            Return _borderColor
        End Get
    End Property

    Public Property OnHoverBorderColor() As Color
        Set(ByVal value As Color)
            _onHoverBorderColor = value
            Invalidate()
        End Set
        Get
            Return _onHoverBorderColor
        End Get
    End Property

    Public Property OnHoverBaseColor1() As Color
        Set(ByVal value As Color)
            _onHoverBaseColor1 = value
            Invalidate()
        End Set
        Get
            Return _onHoverBaseColor1
        End Get
    End Property

    Public Property OnHoverBaseColor2() As Color
        Set(ByVal value As Color)
            _onHoverBaseColor2 = value
            Invalidate()
        End Set
        Get
            Return _onHoverBaseColor2
        End Get
    End Property

    <DefaultValue(False)>
    Public Property UseTransfarantBackground() As Boolean
        Set(ByVal value As Boolean)
            _useTransfarantBackground = value
            Invalidate()
        End Set
        Get
            Return _useTransfarantBackground
        End Get
    End Property

    Public Property FocusedColor() As Color
        Set(ByVal value As Color)
            _focusedColor = value
            Invalidate()
        End Set
        Get
            Return _focusedColor
        End Get
    End Property

    <DefaultValue(5)>
    Public Property TextRenderingHint() As DrawingTextRenderingHint
        Set(ByVal value As DrawingTextRenderingHint)
            _textRenderingHint = value
            Invalidate()
        End Set
        Get
            Return _textRenderingHint
        End Get
    End Property

    <Category("Options")>
    <Localizable(True)>
    Public Overrides Property Text() As String
        Set(ByVal value As String)
            MyBase.Text = value
            Invalidate()
        End Set
        Get
            Return MyBase.Text
        End Get
    End Property

    Public Property Image() As Image
        Set(ByVal value As Image)
            _image = value
            Invalidate()
        End Set
        Get
            Return _image
        End Get
    End Property

    Public Property ImageSize() As Size
        Set(ByVal value As Size)
            _imageSize = value
            Invalidate()
        End Set
        Get
            Return _imageSize
        End Get
    End Property

    Public Property OnHoverForeColor() As Color
        Set(ByVal value As Color)
            _onHoverForeColor = value
            Invalidate()
        End Set
        Get
            Return _onHoverForeColor
        End Get
    End Property

    Public Property OnHoverImage() As Image
        Set(ByVal value As Image)
            _onHoverImage = value
            Invalidate()
        End Set
        Get
            Return _onHoverImage
        End Get
    End Property

    Public Property OnPressedColor() As Color
        Set(ByVal value As Color)
            _onPressedColor = value
            Invalidate()
        End Set
        Get
            Return _onPressedColor
        End Get
    End Property

    <DefaultValue(30)>
    Public Property OnPressedDepth() As Integer
        Set(ByVal value As Integer)
            _onPressedDepth = value
            Invalidate()
        End Set
        Get
            Return _onPressedDepth
        End Get
    End Property

    <DefaultValue(False)>
    Public Property Animated() As Boolean
        Set(ByVal value As Boolean)
            ' Does not repaint. The new mode shows at the next paint or mouse event.
            _animated = value
        End Set
        Get
            Return _animated
        End Get
    End Property

    <DefaultValue(0.03)>
    Public Property AnimationSpeed() As Single
        Set(ByVal value As Single)
            ' Out-of-range values fall back to 1, so 0 or 20 gives 1 while 0.5 is kept. The result
            ' is pushed into the existing manager so later steps use it.
            If value <= 0 OrElse value > 10 Then
                _animationSpeed = 1
            Else
                _animationSpeed = value
            End If
            If _animationManager IsNot Nothing Then _animationManager.Increment = _animationSpeed
        End Set
        Get
            Return _animationSpeed
        End Get
    End Property

    <DefaultValue(0.07)>
    Public Property AnimationHoverSpeed() As Single
        Set(ByVal value As Single)
            ' Same range rule, applied to the manager that drives the hover color blend.
            If value <= 0 OrElse value > 10 Then
                _onHoverAnimationSpeed = 1
            Else
                _onHoverAnimationSpeed = value
            End If
            If _onHoverAnimationManager IsNot Nothing Then _onHoverAnimationManager.Increment = _onHoverAnimationSpeed
        End Set
        Get
            Return _onHoverAnimationSpeed
        End Get
    End Property

    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property AnimationManager() As AnimationManager
        Get
            Return _animationManager
        End Get
    End Property
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property OnHoverAnimationManager() As AnimationManager
        Get
            Return _onHoverAnimationManager
        End Get
    End Property

    ''' <summary>
    ''' Each manager is created only once. The EaseOut manager drives the press ripple and the
    ''' Linear one drives the hover blend. Both handlers only invalidate, so each progress step
    ''' triggers a repaint.
    ''' </summary>
    Private Sub InitializeAnimation()
        If _animationManager Is Nothing Then
            _animationManager = New AnimationManager(False) With {
                   .Increment = AnimationSpeed,
                   .AnimationType = AnimationType.EaseOut
                  }
            AddHandler _animationManager.OnAnimationProgress, AddressOf OnPressAnimationTick
        End If
        If _onHoverAnimationManager Is Nothing Then
            _onHoverAnimationManager = New AnimationManager(True) With {
                   .Increment = AnimationHoverSpeed,
                   .AnimationType = AnimationType.Linear
                  }
            AddHandler _onHoverAnimationManager.OnAnimationProgress, AddressOf OnHoverAnimationTick
        End If
    End Sub

    Private Sub OnHoverAnimationTick(sender As Object)
        Invalidate()
    End Sub
    Private Sub OnPressAnimationTick(sender As Object)
        Invalidate()
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' In non-animated mode any button sets DOWN. In animated mode only the left button does, and a
    ''' ripple starts at the cursor only if none is running. In design mode with Animated set,
    ''' nothing changes.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If Not Animated Then
            MouseState = MouseState.DOWN
            Invalidate()
        ElseIf Not DesignMode Then
            If e.Button = MouseButtons.Left Then
                MouseState = MouseState.DOWN
                If Not _animationManager.IsAnimating Then
                    _animationManager.StartNewAnimation(AnimationDirection.In, e.Location, Nothing)
                End If
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' The state returns to HOVER, and the hover animation is restarted inward so the colors settle
    ''' on the hover blend after a press.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MouseState = MouseState.HOVER
        If Not Animated Then
            Invalidate()
        ElseIf Not DesignMode Then
            _onHoverAnimationManager.StartNewAnimation(AnimationDirection.In, Nothing)
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        MouseState = MouseState.HOVER
        If Not Animated Then
            Invalidate()
        ElseIf Not DesignMode Then
            _onHoverAnimationManager.StartNewAnimation(AnimationDirection.In, Nothing)
        End If
        MyBase.OnMouseEnter(e)
    End Sub

    ''' <summary>
    ''' The Out direction blends the colors back from hover to base.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MouseState = MouseState.OUT
        If Not Animated Then
            Invalidate()
        ElseIf Not DesignMode Then
            _onHoverAnimationManager.StartNewAnimation(AnimationDirection.Out, Nothing)
        End If
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' When the transparent-background mode is on, this paints the parent's background and then
    ''' redraws the overlapping siblings that sit behind this control.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If _useTransfarantBackground Then
            Dim G As Graphics = e.Graphics
            G.SmoothingMode = SmoothingMode.AntiAlias
            G.PixelOffsetMode = PixelOffsetMode.HighQuality
            G.CompositingQuality = CompositingQuality.GammaCorrected
            If Parent IsNot Nothing Then
                ' Keeps BackColor Transparent, so the base call shows the parent before the
                ' siblings are copied over it.
                BackColor = Color.Transparent
                ' In a Controls collection a higher index is further back. The loop runs from the
                ' rearmost sibling to the one just behind this control, so nearer siblings paint
                ' over farther ones.
                Dim index As Integer = Parent.Controls.GetChildIndex(Me)
                For i As Integer = Parent.Controls.Count - 1 To index + 1 Step -1
                    Dim c As Control = Parent.Controls(i)
                    Dim bound As Rectangle = c.Bounds
                    If bound.IntersectsWith(Bounds) AndAlso c.Visible Then
                        ' The sibling is rendered to a bitmap and drawn at its offset from this
                        ' control. The second TranslateTransform undoes the first, so every
                        ' sibling starts from the same origin.
                        Dim b As Bitmap = New Bitmap(c.Width, c.Height, G)
                        c.DrawToBitmap(b, c.ClientRectangle)
                        G.TranslateTransform(c.Left - Left, c.Top - Top)
                        G.DrawImage(b, Point.Empty)
                        G.TranslateTransform(Left - c.Left, Top - c.Top)
                        b.Dispose()
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Focus comes first so the focus outline is drawn. The base call raises Click only after the
    ''' form's DialogResult is set.
    ''' </summary>
    Protected Overrides Sub OnClick(e As EventArgs)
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

    Protected Overrides Sub OnKeyDown(ByVal kevent As KeyEventArgs)
        ' Space or Enter clicks, which is ignored while disabled. SuppressKeyPress stops a
        ' KeyPress from following.
        If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Enter Then
            PerformClick()
            kevent.SuppressKeyPress = True
        End If
        MyBase.OnKeyDown(kevent)
    End Sub

    ''' <summary>
    ''' The gradient, rounded path and image centering all depend on the size.
    ''' </summary>
    Protected Overrides Sub OnResize(e As EventArgs)
        Invalidate()
        MyBase.OnResize(e)
    End Sub

#End Region

#Region " Drawing Methods "
    ''' <summary>
    ''' The color parameters are the ones OnPaint worked out. They hide the properties of the same
    ''' names inside this method.
    ''' </summary>
    Private Sub DrawControl(ByVal G As Graphics, ByVal BorderColor As Color,
                            ByVal BaseColor1 As Color, ByVal BaseColor2 As Color)

        G.PixelOffsetMode = PixelOffsetMode.Default
        Dim bodyBrush As LinearGradientBrush
        Dim bound As Rectangle

        If Radius = 0 Then

            bound = ClientRectangle
            ' The brush rectangle is one pixel wider than the client area on each side, so the
            ' edge columns fall inside the gradient rather than on its boundary.
            bodyBrush = New LinearGradientBrush(New Rectangle(bound.X - 1, bound.Y, bound.Width + 2, bound.Height), BaseColor1, BaseColor2, _gradientMode)

            Try
                G.FillRectangle(bodyBrush, ClientRectangle)
            Finally
                If bodyBrush IsNot Nothing Then
                    bodyBrush.Dispose()
                End If
            End Try

            ' The square border is drawn only while Enabled. The rounded border below is drawn
            ' either way.
            If BorderSize > 0 And Enabled Then
                PaintHelper.DrawBrushBorder(G, New SolidBrush(BorderColor), ClientRectangle, BorderSize)
            End If

            Return
        End If

        ' Built from a rectangle one pixel smaller than the control. The corner diameter is Radius
        ' * 2, so Radius 10 gives 20.
        gradientPath = Guna.UI.Lib.GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)

        G.SmoothingMode = SmoothingMode.AntiAlias
        bound = ClientRectangle
        Dim roundedBodyBrush As LinearGradientBrush = New LinearGradientBrush(New Rectangle(bound.X - 1, bound.Y, bound.Width + 2, bound.Height), BaseColor1, BaseColor2, _gradientMode)
        Try
            G.FillPath(roundedBodyBrush, gradientPath)
            ' A positive BorderSize draws a solid ring. Otherwise a ring of width Math.Max(1, 0) =
            ' 1 is painted with the body gradient itself to edge the fill.
            If BorderSize > 0 Then
                PaintHelper.DrawRoundedBorder(G, BorderColor, New Rectangle(0, 0, Width, Height), _radius, Math.Max(1, BorderSize))
            Else
                PaintHelper.DrawGradientRoundedBorder(G, roundedBodyBrush, New Rectangle(0, 0, Width, Height), _radius, Math.Max(1, BorderSize))
            End If
        Finally
            If roundedBodyBrush IsNot Nothing Then
                roundedBodyBrush.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns a control-sized bitmap that holds only the ring. The caller owns the bitmap and must
    ''' dispose it.
    ''' </summary>
    Private Function CreateBorderBitmap(ByVal ringColor As Color,
                                      ByVal bound As Rectangle,
                                      ByVal edgeRadius As Integer,
                                      ByVal borderSize As Integer) As Bitmap

        Dim bmp As Bitmap = New Bitmap(Width, Height)
        Dim G As Graphics = Graphics.FromImage(bmp)
        G.SmoothingMode = SmoothingMode.AntiAlias
        PaintHelper.DrawRoundedBorder(G, ringColor, bound, edgeRadius, borderSize)

        G.Dispose()
        Return bmp
    End Function
    ''' <summary>
    ''' With a Graphics it draws the ripples straight onto it and returns Nothing. With Nothing it
    ''' draws into a new control-sized bitmap and returns that bitmap for the caller to dispose.
    ''' </summary>
    Private Function DrawRipple(ByVal G As Graphics)
        Dim rippleWidth As Integer = Width
        Dim toBitmap = G Is Nothing

        Dim rippleImage As Bitmap = If(toBitmap, New Bitmap(rippleWidth, Height), Nothing)

        Dim rippleGraphics As Graphics = If(G IsNot Nothing, G, Graphics.FromImage(rippleImage))

        rippleGraphics.SmoothingMode = SmoothingMode.AntiAlias

        For I As Integer = 0 To AnimationManager.GetAnimationCount() - 1

            Dim animationValue = AnimationManager.GetProgress(I)
            Dim animationSource = AnimationManager.GetSource(I)

            ' Alpha is 101 - progress*100, so progress 0 gives 101, 0.5 gives 51 and 1 gives 1:
            ' the ripple fades as it grows.
            Using rippleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101 - (animationValue * 100)), OnPressedColor))
                ' The diameter is progress * Width * 2, centered on the press point. At Width 160
                ' and progress 0.5 it is 160.
                Dim rippleSize = CInt(animationValue * rippleWidth * 2)

                rippleGraphics.FillEllipse(rippleBrush, New Rectangle(CInt(animationSource.X - rippleSize / 2), CInt(animationSource.Y - rippleSize / 2), rippleSize, rippleSize))

            End Using
        Next

        If toBitmap Then rippleGraphics.Dispose()
        Return rippleImage
    End Function

    ''' <summary>
    ''' The outline appears only while focused and enabled, and only if FocusedColor is not Empty.
    ''' Square mode draws a 3-pixel border.
    ''' </summary>
    Private Sub DrawFocusOutline(ByVal G As Graphics)
        If Radius = 0 Then
            If Focused And Enabled And Not FocusedColor = Color.Empty Then
                PaintHelper.DrawBrushBorder(G, New SolidBrush(FocusedColor), ClientRectangle, 3)
                Return
            End If
        Else
            If Focused And Enabled And Not FocusedColor = Color.Empty Then
                ' The ring bitmap becomes a texture that fills gradientPath, so only ring pixels
                ' inside the rounded outline show. This needs DrawControl to have set the path in
                ' this paint.
                Using textureImage As Image = CreateBorderBitmap(FocusedColor, New Rectangle(0, 0, Width, Height), _radius, 3), p As New TextureBrush(textureImage)
                    p.TranslateTransform(0, 0)
                    G.FillPath(p, gradientPath)
                End Using
            End If
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim G As Graphics = e.Graphics
        Dim currentBorderColor As Color = Me.BorderColor
        Dim currentBaseColor1 As Color = Me.BaseColor1
        Dim currentBaseColor2 As Color = Me.BaseColor2
        Dim currentForeColor = Me.ForeColor

        ' Hover and press both use the hover colors. A press also blends them toward
        ' OnPressedColor by OnPressedDepth, which is 30 by default.
        If Not Animated Then
            If MouseState = MouseState.DOWN Or MouseState = MouseState.HOVER Then
                currentBaseColor1 = OnHoverBaseColor1
                currentBaseColor2 = OnHoverBaseColor2
                currentBorderColor = OnHoverBorderColor
                currentForeColor = OnHoverForeColor
            End If

            If MouseState = MouseState.DOWN Then
                currentBaseColor1 = Guna.UI.Lib.GraphicsHelper.GetColorScale(OnPressedDepth, currentBaseColor1, OnPressedColor)
                currentBaseColor2 = Guna.UI.Lib.GraphicsHelper.GetColorScale(OnPressedDepth, currentBaseColor2, OnPressedColor)
                currentBorderColor = Guna.UI.Lib.GraphicsHelper.GetColorScale(OnPressedDepth, currentBorderColor, OnPressedColor)
            End If
        Else
            ' Hover progress from 0 to 1 becomes a blend amount from 0 to 100, so 0.4 gives 40.
            ' MouseState is ignored here, and press feedback comes only from the ripple.
            currentBaseColor1 = Guna.UI.Lib.GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100.0), _baseColor1, _onHoverBaseColor1)
            currentBaseColor2 = Guna.UI.Lib.GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100.0), _baseColor2, _onHoverBaseColor2)
            currentForeColor = Guna.UI.Lib.GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100.0), Me.ForeColor, Me.OnHoverForeColor)
            currentBorderColor = Guna.UI.Lib.GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100.0), Me.BorderColor, Me.OnHoverBorderColor)
        End If

        DrawControl(G, currentBorderColor, currentBaseColor1, currentBaseColor2)
        DrawFocusOutline(G)
        If Radius = 0 Then
            ' OnHoverImage is used while hovered or pressed if it is set. Otherwise Image is used.
            DrawText(G, currentForeColor, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image))
            If Animated Then
                If OnPressedDepth <> 0 Then
                    ' Square mode draws the ripple directly onto the control, after the text, so
                    ' it tints the text too. An OnPressedDepth of 0 turns the ripple off in both
                    ' modes.
                    Dim ripple As Object = DrawRipple(G)
                End If
            End If
        Else
            DrawText(G, currentForeColor, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image))
            If Animated And OnPressedDepth <> 0 Then
                If AnimationManager.IsAnimating() Then

                    ' The ripple is drawn only while the press animation runs. It goes into a
                    ' bitmap that fills gradientPath as a texture, which keeps it inside the
                    ' rounded corners.
                    Using textureImage As Image = CType(DrawRipple(Nothing), Bitmap), p As New TextureBrush(textureImage)
                        p.TranslateTransform(0, 0)
                        G.FillPath(p, gradientPath)
                    End Using
                End If
            End If
        End If

        ' The disabled overlay is drawn last, over everything else. The rounded branch rebuilds
        ' the path itself.
        If Not Enabled Then
            G.PixelOffsetMode = PixelOffsetMode.Default
            If _radius = 0 Then
                PaintHelper.FillBorderRectangle(G, ClientRectangle)
            Else
                gradientPath = Guna.UI.Lib.GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                PaintHelper.FillAndOutlinePath(G, gradientPath)
            End If
        End If

        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' Stacks the image above the text as one block centered in the control.
    ''' </summary>
    Private Sub DrawText(ByVal G As Graphics, ByVal textColor As Color, ByVal img As Image)
        Dim textOffset As Integer = _textOffsetBase + TextImageOffsetY
        PaintHelper.ApplyTextRenderingHint(G, TextRenderingHint)
        G.PixelOffsetMode = PixelOffsetMode.HighQuality
        ' With no text the image alone is centered. With neither text nor image nothing is drawn.
        If Text <> String.Empty Then

            Using b As SolidBrush = New SolidBrush(textColor)
                ' With text but no image, the text is centered and TextImageOffsetY has no effect.
                If img Is Nothing Then
                    PaintHelper.DrawCenteredText(G, Text, Font, textColor, ClientRectangle, StringAlignment.Center)
                    Return
                Else
                    Dim imgOffset As Integer = CInt((Height / 2))

                    ' Example: Height 160, image height 52 and text height 20 give 80 - 36 = 44,
                    ' then Padding.Top is added and Padding.Bottom subtracted. The image is drawn
                    ' one offset-half higher, at 43.
                    Dim imageLocationY As Integer = imgOffset - CInt(CInt(ImageSize.Height + G.MeasureString(Text, Font).Height) / 2)

                    imageLocationY += Padding.Top
                    imageLocationY -= Padding.Bottom

                    PaintHelper.DrawImageInBounds(G, img, ImageSize, GetImageLocationX(), imageLocationY - CInt(textOffset / 2))

                    Using format As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
                        ' The text starts one offset-half below the image, at 44 + 52 + 1 = 97. It
                        ' is centered horizontally in a box that starts at Padding.Left and is
                        ' Width - 2 * Padding.Horizontal wide.
                        G.DrawString(Text, Font, b, New Rectangle(Padding.Left, (imageLocationY + ImageSize.Height) + CInt(textOffset / 2), Width - Padding.Horizontal * 2, Height), format)
                    End Using
                End If
            End Using
        Else
            If img IsNot Nothing Then
                PaintHelper.DrawImageInBounds(G, img, ImageSize, GetImageLocationX(), GetImageLocationY())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used only when there is no text. Height 160 and image height 52 give 80 - 26 = 54. CInt
    ''' rounds halves to even, so 161 / 2 = 80.5 becomes 80.
    ''' </summary>
    Private Function GetImageLocationY() As Integer
        Dim imgOffset As Integer = CInt((Height / 2))
        Return imgOffset - CInt(ImageSize.Height / 2)
    End Function
    Private Function GetImageLocationX() As Integer
        Dim imgOffset As Integer = CInt((Width / 2))
        Return imgOffset - CInt(ImageSize.Width / 2)
    End Function

#End Region

End Class
End Namespace
#End Region
