' Draws a self-painted button control with a fill colour, optional rounded corners and border,
' text and an image, and raises Click from the mouse or from Space and Enter. The mouse overrides
' set MouseState and then either repaint at once or start one of two AnimationManager instances,
' whose progress callbacks only invalidate. OnPaint then picks colours from MouseState, or from
' the hover animation's progress when Animated is on. It paints the background, focus ring,
' content, ripple and disabled overlay in that order. DrawBackground must run first because it
' rebuilds the shared _shapePath that the later rounded steps fill through.
Imports System.Drawing.Drawing2D
Imports Guna.UI.Lib
Imports Guna.UI.Animation.Material
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System
Imports Singletons

Namespace WinForms
<ToolboxBitmap(GetType(System.Windows.Forms.Button))> Public Class GunaButton
    Inherits Control
    Implements IButtonControl

#Region " Public Properties "

#Region " Under Developement "

    ''' <summary>
    ''' Defaults to None, which makes OnClick leave the owning form's DialogResult untouched.
    ''' </summary>
    Private _DialogResult As DialogResult = DialogResult.None

    Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
        Get
            Return _DialogResult
        End Get
        Set(ByVal value As DialogResult)
            _DialogResult = value
        End Set
    End Property

    Public Sub NotifyDefault(value As Boolean) Implements IButtonControl.NotifyDefault

    End Sub

    ''' <summary>
    ''' This raises Click directly while enabled; the keyboard handler uses it.
    ''' </summary>
    Public Sub PerformClick() Implements IButtonControl.PerformClick
        If Enabled Then OnClick(EventArgs.Empty)
    End Sub

#End Region

    ''' <summary>
    ''' The constructor overwrites this literal with PaintHelper.AccentColors.HoverAccent, so it
    ''' only holds until New finishes.
    ''' </summary>
    Private _OnHoverBaseColor As Color = Color.FromArgb(103, 58, 183)
    Public Property OnHoverBaseColor As Color
        Get
            Return _OnHoverBaseColor
        End Get
        Set(ByVal value As Color)
            _OnHoverBaseColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Set by the constructor to the primary accent. It is the fill when not hovered, and the start
    ''' colour of the hover blend when Animated is on.
    ''' </summary>
    Private _BaseColor As Color
    Public Property BaseColor As Color
        Get
            Return _BaseColor
        End Get
        Set(ByVal value As Color)
            _BaseColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' A value of 0 selects the rectangular drawing branches everywhere. Any other value selects
    ''' the rounded ones, which pass Radius * 2 to GraphicsHelper.RoundRect, so Radius 5 gives 10.
    ''' </summary>
    Private _Radius As Integer = 0
    <DefaultValue(0)>
    Public Property Radius As Integer
        Get
            Return _Radius
        End Get
        Set(ByVal value As Integer)
            _Radius = value
            ' A positive radius forces a transparent BackColor so the corners outside the rounded
            ' path show what lies behind. Setting Radius back to 0 does not restore the old
            ' BackColor.
            If value > 0 And BackColor <> Color.Transparent Then
                BackColor = Color.Transparent
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Added to the 10 px image base. For a right-aligned image it also grows imageSpace, which
    ''' moves the image and any right-aligned text further left.
    ''' </summary>
    Private _ImageOffsetX As Integer
    <DefaultValue(0)>
    Public Property ImageOffsetX As Integer
        Get
            Return _ImageOffsetX
        End Get
        Set(ByVal value As Integer)
            _ImageOffsetX = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Added to the 8 px text base in DrawContent for every text alignment.
    ''' </summary>
    Private _TextOffsetX As Integer = 0
    <DefaultValue(0)>
    Public Property TextOffsetX As Integer
        Get
            Return _TextOffsetX
        End Get
        Set(ByVal value As Integer)
            _TextOffsetX = value
            Invalidate()
        End Set
    End Property

    Private _BorderSize As Integer = 0
    <DefaultValue(0)>
    Public Property BorderSize As Integer
        Get
            Return _BorderSize
        End Get
        Set(ByVal value As Integer)
            ' Only an upper bound is applied, so 5 becomes 3. A negative value is stored as is,
            ' and the BorderSize > 0 checks then treat it as no border.
            _BorderSize = Math.Min(3, value)
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Used when not hovered. OnPaint swaps in OnHoverBorderColor on hover, or blends towards it
    ''' when Animated.
    ''' </summary>
    Private _BorderColor As Color = Color.Black
    Public Property BorderColor As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal value As Color)
            _BorderColor = value
            Invalidate()
        End Set
    End Property

    Private _OnHoverBorderColor As Color = Color.Black
    Public Property OnHoverBorderColor As Color
        Get
            Return _OnHoverBorderColor
        End Get
        Set(ByVal value As Color)
            _OnHoverBorderColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' DrawContent branches on this. When it equals ImageAlign and an image is present, the text is
    ''' moved to leave room for the image.
    ''' </summary>
    Private _TextAlign As HorizontalAlignment = HorizontalAlignment.Left
    <DefaultValue(0)>
    Public Property TextAlign As HorizontalAlignment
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
    Public Property ImageAlign As HorizontalAlignment
        Get
            Return _ImageAlign
        End Get
        Set(value As HorizontalAlignment)
            _ImageAlign = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When True, OnPaintBackground also copies the overlapping sibling controls that lie behind
    ''' this one into its background.
    ''' </summary>
    Private _UseTransfarantBackground As Boolean = False
    <DefaultValue(False)>
    Public Property UseTransfarantBackground As Boolean
        Get
            Return _UseTransfarantBackground
        End Get
        Set(value As Boolean)
            _UseTransfarantBackground = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Color.Empty turns the focus ring off. DrawFocus draws it only while the control is focused
    ''' and enabled and this is not Empty.
    ''' </summary>
    Private _FocusedColor As Color = Color.Empty
    Public Property FocusedColor As Color
        Get
            Return _FocusedColor
        End Get
        Set(ByVal value As Color)
            _FocusedColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Applied to the Graphics by PaintHelper.ApplyTextRenderingHint at the start of DrawContent.
    ''' </summary>
    Private _TextRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault
    <DefaultValue(5)>
    Public Property TextRenderingHint As DrawingTextRenderingHint
        Get
            Return _TextRenderingHint
        End Get
        Set(ByVal value As DrawingTextRenderingHint)
            _TextRenderingHint = value
            Invalidate()
        End Set
    End Property

    <Category("Options"), Localizable(True)>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            ' DrawContent reads Text, and an empty string skips all text drawing, so a change
            ' needs a repaint.
            MyBase.Text = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Drawn when not hovered, and also while hovered if OnHoverImage is Nothing. The constructor
    ''' assigns a resource image.
    ''' </summary>
    Private _Image As Image
    Public Property Image As Image
        Get
            Return _Image
        End Get
        Set(ByVal value As Image)
            _Image = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Both the drawn size of the image and its width and height in every layout calculation in
    ''' DrawContent and in the two centring helpers.
    ''' </summary>
    Private _ImageSize As Size = New Size(20, 20)
    Public Property ImageSize As Size
        Get
            Return _ImageSize
        End Get
        Set(ByVal value As Size)
            _ImageSize = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Used as the text colour while hovered or pressed, or as the end of the text blend when
    ''' Animated.
    ''' </summary>
    Private _OnHoverForeColor As Color = Color.White
    Public Property OnHoverForeColor As Color
        Get
            Return _OnHoverForeColor
        End Get
        Set(ByVal value As Color)
            _OnHoverForeColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Chosen by OnPaint whenever MouseState is HOVER or DOWN, whether or not Animated is on.
    ''' </summary>
    Private _OnHoverImage As Image
    Public Property OnHoverImage As Image
        Get
            Return _OnHoverImage
        End Get
        Set(ByVal value As Image)
            _OnHoverImage = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Without animation, the fill and border are blended towards this colour while DOWN. With
    ''' animation, it is the ripple colour.
    ''' </summary>
    Private _OnPressedColor As Color = Color.Black
    Public Property OnPressedColor As Color
        Get
            Return _OnPressedColor
        End Get
        Set(ByVal value As Color)
            _OnPressedColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Without animation, this is the blend amount passed to GetColorScale for the pressed state.
    ''' With animation, 0 turns the ripple off entirely. No range is enforced.
    ''' </summary>
    Private _OnPressedDepth As Integer = 30
    <DefaultValue(30)>
    Public Property OnPressedDepth As Integer
        Get
            Return _OnPressedDepth
        End Get
        Set(ByVal value As Integer)
            _OnPressedDepth = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Switches the mouse handlers between repainting directly and starting animations, and OnPaint
    ''' between state colours and progress blends. The setter does not invalidate, so the change
    ''' appears on the next repaint.
    ''' </summary>
    Private _Animated As Boolean
    <DefaultValue(False)>
    Public Property Animated As Boolean
        Get
            Return _Animated
        End Get
        Set(value As Boolean)
            _Animated = value
        End Set
    End Property

    ''' <summary>
    ''' Any value at or below 0 or above 10 is replaced by 1, so 0 and 12 both become 1 while 0.5 is
    ''' kept. The result is also pushed into the live ripple manager.
    ''' </summary>
    Private _AnimationSpeed As Single = 0.03
    <DefaultValue(0.03)>
    Public Property AnimationSpeed As Single
        Get
            Return _AnimationSpeed
        End Get
        Set(ByVal value As Single)
            If value <= 0 OrElse value > 10 Then
                _AnimationSpeed = 1
            Else
                _AnimationSpeed = value
            End If
            If _AnimationManager IsNot Nothing Then _AnimationManager.Increment = _AnimationSpeed
        End Set
    End Property

    ''' <summary>
    ''' Uses the same clamping as AnimationSpeed, and writes the result into the hover manager's
    ''' Increment.
    ''' </summary>
    Private _AnimationHoverSpeed As Single = 0.07
    <DefaultValue(0.07)>
    Public Property AnimationHoverSpeed As Single
        Get
            Return _AnimationHoverSpeed
        End Get
        Set(ByVal value As Single)
            If value <= 0 OrElse value > 10 Then
                _AnimationHoverSpeed = 1
            Else
                _AnimationHoverSpeed = value
            End If
            If _OnHoverAnimationManager IsNot Nothing Then _OnHoverAnimationManager.Increment = _AnimationHoverSpeed
        End Set
    End Property

#End Region

#Region " Private Properties "

    ''' <summary>
    ''' Drives the press ripples with an EaseOut curve. DrawRipple reads the progress and click
    ''' point of every running ripple from it by index.
    ''' </summary>
    Private _AnimationManager As AnimationManager
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property AnimationManager As AnimationManager
        Get
            Return _AnimationManager
        End Get
    End Property

    ''' <summary>
    ''' Drives the hover blend with a Linear curve. OnPaint multiplies its progress by 100 to get
    ''' the blend amount.
    ''' </summary>
    Private _OnHoverAnimationManager As AnimationManager
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property OnHoverAnimationManager As AnimationManager
        Get
            Return _OnHoverAnimationManager
        End Get
    End Property

    ''' <summary>
    ''' Written by the shown code only in the mouse overrides: OUT on leave, HOVER on enter and
    ''' release, and DOWN on press.
    ''' </summary>
    Public MouseState As MouseState = MouseState.OUT

    ''' <summary>
    ''' Fixed gaps that DrawContent adds to ImageOffsetX and TextOffsetX.
    ''' </summary>
    Private _ImageOffsetBase As Integer = 10
    Private _TextOffsetBase As Integer = 8

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Creates each manager only once, so a second call cannot attach a duplicate progress handler.
    ''' Each handler invalidates, which makes every animation step trigger a repaint.
    ''' </summary>
    Private Sub InitializeManagers()
        If _AnimationManager Is Nothing Then
            _AnimationManager = New AnimationManager(False) With {
                .Increment = _AnimationSpeed,
                .AnimationType = AnimationType.EaseOut
            }
            AddHandler _AnimationManager.OnAnimationProgress, AddressOf Animationcallback
        End If
        If _OnHoverAnimationManager Is Nothing Then
            _OnHoverAnimationManager = New AnimationManager(True) With {
                .Increment = _AnimationHoverSpeed,
                .AnimationType = AnimationType.Linear
            }
            AddHandler _OnHoverAnimationManager.OnAnimationProgress, AddressOf OnHoverAnimationCallBack
        End If
    End Sub

#End Region

    Public Sub New()
        ' UserPaint makes OnPaint draw the whole button. SupportsTransparentBackColor lets Radius
        ' and OnPaintBackground set BackColor to Transparent.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        ' Double buffering avoids flicker from the repeated invalidation during animation.
        DoubleBuffered = True
        ' Created before any property setter can run, so the speed setters and mouse handlers find
        ' the managers present.
        InitializeManagers()
        _BaseColor = PaintHelper.AccentColors.PrimaryAccent
        _OnHoverBaseColor = PaintHelper.AccentColors.HoverAccent
        Font = PaintHelper.DefaultFont
        ' The base ForeColor is the idle text colour and the start of the animated text blend.
        MyBase.ForeColor = Color.White
        Size = New Size(160, 42)
        _Image = Resources.Cat_Profile_20px
        ControlInitializer.Initialize()
    End Sub

    ''' <summary>
    ''' Both callbacks only request a repaint; OnPaint reads the animation state itself.
    ''' </summary>
    Private Sub OnHoverAnimationCallBack(ByVal sender As Object)
        Invalidate()
    End Sub

    Private Sub Animationcallback(ByVal sender As Object)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Without animation, any button sets DOWN. With animation, only a left press outside the
    ''' designer sets DOWN, and a new ripple is started at the press point only when none is
    ''' running. A right press therefore leaves MouseState unchanged.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If Not Animated Then
            Me.MouseState = MouseState.DOWN
            Invalidate()
        Else
            If MyBase.DesignMode = False AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                Me.MouseState = MouseState.DOWN
                If Not _AnimationManager.IsAnimating Then
                    _AnimationManager.StartNewAnimation(AnimationDirection.In, e.Location)
                End If
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Release always returns to HOVER. Animated mode replays the hover animation inwards and
    ''' leaves the ripple manager to finish on its own.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        Me.MouseState = MouseState.HOVER
        If Not Animated Then
            Invalidate()
        Else
            If MyBase.DesignMode = False Then
                _OnHoverAnimationManager.StartNewAnimation(AnimationDirection.In)
            End If
        End If
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' In design mode no animation starts, so an animated button keeps whatever hover progress it
    ''' already had.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        Me.MouseState = MouseState.HOVER
        If Not Animated Then
            Invalidate()
        Else
            If MyBase.DesignMode = False Then
                _OnHoverAnimationManager.StartNewAnimation(AnimationDirection.In)
            End If
        End If
        MyBase.OnMouseEnter(e)
    End Sub

    ''' <summary>
    ''' Runs the hover animation outwards, so the animated colours blend back towards the base
    ''' colours.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        Me.MouseState = MouseState.OUT
        If Not Animated Then
            Invalidate()
        Else
            If MyBase.DesignMode = False Then
                _OnHoverAnimationManager.StartNewAnimation(AnimationDirection.Out)
            End If
        End If
        MyBase.OnMouseLeave(e)
    End Sub

#Region " Painting Methods "

    ''' <summary>
    ''' The base background is painted first, and then the overlapping siblings are composited on
    ''' top of it.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If _UseTransfarantBackground Then
            Dim G As Graphics = e.Graphics
            G.SmoothingMode = SmoothingMode.AntiAlias
            G.PixelOffsetMode = PixelOffsetMode.HighQuality
            G.CompositingQuality = CompositingQuality.GammaCorrected

            If Parent IsNot Nothing Then
                BackColor = Color.Transparent
                ' In a WinForms Controls collection a higher index lies further back in z-order.
                ' The loop goes from the back-most sibling forward to the one just behind this
                ' control, so nearer siblings are painted last.
                Dim myIndex As Integer = Parent.Controls.IndexOf(Me)

                For i As Integer = Parent.Controls.Count - 1 To myIndex + 1 Step -1
                    Dim child As Control = Parent.Controls(i)
                    Dim childBounds As Rectangle = child.Bounds

                    If childBounds.IntersectsWith(Bounds) Then
                        If child.Visible Then
                            ' Each sibling is rendered to its own bitmap and drawn at its offset
                            ' from this control. A child 10 px right of this control is drawn at x
                            ' 10, and the second transform undoes the first so the next sibling
                            ' starts from the same origin.
                            Dim bmp As New Bitmap(child.Width, child.Height, G)
                            child.DrawToBitmap(bmp, child.ClientRectangle)

                            G.TranslateTransform(child.Left - Left, child.Top - Top)
                            G.DrawImage(bmp, Point.Empty)
                            G.TranslateTransform(Left - child.Left, Top - child.Top)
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
        MyBase.OnClick(e)
    End Sub

    ''' <summary>
    ''' Gaining or losing focus changes whether DrawFocus draws the ring, so both handlers repaint.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        Invalidate()
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        Invalidate()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal kevent As KeyEventArgs)
        ' Space or Enter goes through PerformClick, so a disabled button ignores it.
        ' SuppressKeyPress stops the key from also producing a KeyPress.
        If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Enter Then
            PerformClick()
            kevent.SuppressKeyPress = True
        End If
        MyBase.OnKeyDown(kevent)
    End Sub

    ''' <summary>
    ''' Every layout value is derived from Width and Height, so a resize needs a full repaint.
    ''' </summary>
    Protected Overrides Sub OnResize(e As EventArgs)
        Invalidate()
        MyBase.OnResize(e)
    End Sub

    ''' <summary>
    ''' In the rectangular case the border is drawn only when BorderSize is positive and the control
    ''' is enabled. In the rounded case an outline is always drawn, in the fill colour when there is
    ''' no border, with a thickness of at least 1.
    ''' </summary>
    Private Sub DrawBackground(ByVal g As Graphics, ByVal borderClr As Color, ByVal fillClr As Color)
        ' Reset here because DrawContent later switches the same Graphics to HighQuality.
        g.PixelOffsetMode = PixelOffsetMode.Default
        If Radius = 0 Then
            g.FillRectangle(New SolidBrush(fillClr), ClientRectangle)
            If BorderSize > 0 And Enabled Then
                PaintHelper.DrawBrushBorder(g, New SolidBrush(borderClr), ClientRectangle, BorderSize)
            End If
        Else
            ' Rebuilt on every paint from a rectangle one pixel smaller than the control, so it
            ' follows the current size and Radius.
            _shapePath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.FillPath(New SolidBrush(fillClr), _shapePath)
            PaintHelper.DrawRoundedBorder(g, If(BorderSize > 0, borderClr, fillClr), New Rectangle(0, 0, Width, Height), _Radius, Math.Max(1, BorderSize))
        End If
    End Sub

    ''' <summary>
    ''' Holds the rounded outline built by DrawBackground, or by the disabled overlay. DrawFocus
    ''' and the rounded ripple fill read it, so DrawBackground must run before them in each paint. It
    ''' stays Nothing until the first paint with a radius.
    ''' </summary>
    Private _shapePath As GraphicsPath

    ''' <summary>
    ''' Returns a control-sized bitmap that holds only the rounded border. The caller owns and
    ''' disposes it, and DrawFocus uses it as a texture.
    ''' </summary>
    Private Function CreateBorderBitmap(ByVal borderClr As Color, ByVal bounds As Rectangle, ByVal radius As Integer, ByVal thickness As Integer) As Bitmap
        Dim bmp As Bitmap = New Bitmap(Width, Height)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.SmoothingMode = SmoothingMode.AntiAlias
        PaintHelper.DrawRoundedBorder(g, borderClr, bounds, radius, thickness)
        g.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' With a Graphics, it draws the ripples directly and returns Nothing. Without one, it renders
    ''' them into a new bitmap that the caller owns, which the rounded path clips through a
    ''' TextureBrush.
    ''' </summary>
    Private Function DrawRipple(Optional ByVal g As Graphics = Nothing)
        Dim w As Integer = Width
        Dim rippleImage As Bitmap = If(g Is Nothing, New Bitmap(w, Height), Nothing)
        Dim rippleGraphics As Graphics = If(g IsNot Nothing, g, Graphics.FromImage(rippleImage))
        rippleGraphics.SmoothingMode = SmoothingMode.AntiAlias

        For i As Integer = 0 To AnimationManager.GetAnimationCount - 1
            Dim progress As Double = AnimationManager.GetProgress(i)
            Dim source As Point = AnimationManager.GetSource(i)
            ' Alpha falls as a ripple grows: progress 0 gives 101, 0.5 gives 51 and 1 gives 1.
            Using rippleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101 - (progress * 100)), OnPressedColor))
                ' The diameter is twice the width at full progress. On a 160 px button at progress
                ' 0.25 it is 80, and the circle is centred on the click point by subtracting 40.
                Dim rippleSize As Integer = CInt(progress * w * 2)
                rippleGraphics.FillEllipse(rippleBrush, New Rectangle(CInt(source.X - rippleSize / 2), CInt(source.Y - rippleSize / 2), rippleSize, rippleSize))
            End Using
        Next
        ' Only a Graphics created here is disposed; one passed in by the caller is left alone.
        If g Is Nothing Then rippleGraphics.Dispose()
        Return rippleImage
    End Function

    ''' <summary>
    ''' The rectangular ring is a 3 px brush border. The rounded ring fills _shapePath with a
    ''' texture of a 3 px rounded border, so only the border pixels inside the outline are painted.
    ''' </summary>
    Private Sub DrawFocus(ByVal g As Graphics)
        If Radius = 0 Then
            If MyBase.Focused And Enabled And FocusedColor <> Color.Empty Then
                PaintHelper.DrawBrushBorder(g, New SolidBrush(FocusedColor), ClientRectangle, 3)
                Return
            End If
        Else
            If MyBase.Focused And Enabled And FocusedColor <> Color.Empty Then
                Using textureImage As Image = CreateBorderBitmap(FocusedColor, New Rectangle(0, 0, Width, Height), _Radius, 3), b As New TextureBrush(textureImage)
                    b.TranslateTransform(0, 0)
                    g.FillPath(b, _shapePath)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without animation, HOVER and DOWN use the hover colours, and DOWN further blends fill and
    ''' border towards OnPressedColor. The text colour is never pressed-blended. With animation,
    ''' hover progress 0.5 gives 50 for all three blends.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim G As Graphics = e.Graphics
        Dim borderClr As Color = BorderColor
        Dim fillClr As Color = BaseColor
        Dim foreClr As Color = MyBase.ForeColor
        If Not Animated Then
            If Me.MouseState = MouseState.DOWN Or Me.MouseState = MouseState.HOVER Then
                fillClr = OnHoverBaseColor
                borderClr = OnHoverBorderColor
                foreClr = OnHoverForeColor
            End If
            If Me.MouseState = MouseState.DOWN Then
                fillClr = GraphicsHelper.GetColorScale(OnPressedDepth, fillClr, OnPressedColor)
                borderClr = GraphicsHelper.GetColorScale(OnPressedDepth, borderClr, OnPressedColor)
            End If
        Else
            fillClr = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress * 100), BaseColor, OnHoverBaseColor)
            borderClr = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress * 100), BorderColor, OnHoverBorderColor)
            foreClr = GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress * 100), MyBase.ForeColor, OnHoverForeColor)
        End If
        DrawBackground(G, borderClr, fillClr)
        DrawFocus(G)
        If Radius = 0 Then
            ' The hover image is used while HOVER or DOWN, falling back to Image when none is set.
            DrawContent(G, foreClr, If(Me.MouseState = MouseState.HOVER Or Me.MouseState = MouseState.DOWN,
                If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image))
            ' In the rectangular case ripples are drawn straight onto the control over the
            ' content, whenever Animated is on and OnPressedDepth is not 0.
            If Animated Then
                If OnPressedDepth <> 0 Then
                    DrawRipple(G)
                End If
            End If
        Else
            DrawContent(G, foreClr, If(Me.MouseState = MouseState.HOVER Or Me.MouseState = MouseState.DOWN,
                If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image))
            If Animated And OnPressedDepth <> 0 Then
                ' In the rounded case ripples are drawn only while one is running. They are
                ' rendered to a bitmap and painted through this paint's _shapePath so they stay
                ' inside the corners.
                If AnimationManager.IsAnimating Then
                    Using textureImage As Image = CType(DrawRipple(), Bitmap), shadebrush As New TextureBrush(textureImage)
                        shadebrush.TranslateTransform(0, 0)
                        G.FillPath(shadebrush, _shapePath)
                    End Using
                End If
            End If
        End If
        ' The disabled overlay is painted last, over everything else. The rounded branch replaces
        ' _shapePath with a freshly built outline of the same size.
        If Not Enabled Then
            G.PixelOffsetMode = PixelOffsetMode.Default
            If _Radius = 0 Then
                PaintHelper.FillBorderRectangle(G, ClientRectangle)
            Else
                _shapePath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                PaintHelper.FillAndOutlinePath(G, _shapePath)
            End If
        End If
        ' The base call comes after all custom drawing, so Paint subscribers draw on top of the
        ' button.
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Base offsets are 10 px for the image and 8 px for the text, plus the user offsets. imageSpace
    ''' is the image width plus its offset, for example 20 + 10 = 30.
    ''' </summary>
    Private Sub DrawContent(ByVal g As Graphics, ByVal textColor As Color, ByVal img As Image)
        ' The text rectangles below start at an x offset but keep the full control Width, so they
        ' extend past the right edge.
        Dim imgOffset As Integer = _ImageOffsetBase + ImageOffsetX
        Dim textOffset As Integer = _TextOffsetBase + TextOffsetX
        Dim imageSpace As Integer = ImageSize.Width + imgOffset
        PaintHelper.ApplyTextRenderingHint(g, TextRenderingHint)
        g.PixelOffsetMode = PixelOffsetMode.HighQuality

        If Not Text = String.Empty Then
            Using textClr As Brush = New SolidBrush(textColor)
                Select Case TextAlign
                    Case HorizontalAlignment.Left
                        ' Left-aligned text starts at textOffset, 8 px by default. If a
                        ' left-aligned image is present it starts after the image instead: 20 + 10
                        ' + 8 = 38.
                        If img Is Nothing Or ImageAlign <> TextAlign Then
                            PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(textOffset, 0, Width, Height), StringAlignment.Near)
                        Else
                            PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(ImageSize.Width + imgOffset + textOffset, 0, Width, Height), StringAlignment.Near)
                        End If
                        Exit Select
                    Case HorizontalAlignment.Right
                        If img Is Nothing Or ImageAlign <> TextAlign Then
                            ' Without a right-side image, the far-aligned text is shifted left by
                            ' textOffset − 3, which is 5 with the defaults.
                            PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(-(textOffset - 3), 0, Width, Height), StringAlignment.Far)
                        Else
                            ' The text rectangle shifts left by imageSpace + textOffset − 3, which
                            ' is 35 with the defaults, so right-aligned text clears the right-hand
                            ' image.
                            PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(-(imageSpace + textOffset - 3), 0, Width, Height), StringAlignment.Far)
                        End If
                        Exit Select
                    Case HorizontalAlignment.Center
                        ' When an image shares the centre, image and text are centred as one
                        ' block. With Width 160, a 20 px image and 60 px text, stringStart is 40,
                        ' the image sits at 36 and the text at 64. Return skips the image drawing
                        ' below, which has already been done.
                        If img Is Nothing Or ImageAlign <> TextAlign Then
                            PaintHelper.DrawCenteredText(g, Text, Font, textColor, ClientRectangle, StringAlignment.Center)
                        Else
                            Dim t As Integer = CInt(Width / 2)
                            Dim contentWidth As Single = ImageSize.Width + g.MeasureString(Text, Font).Width
                            Dim stringStart As Integer = t - CInt(CInt(contentWidth) / 2)
                            PaintHelper.DrawImageInBounds(g, img, ImageSize, stringStart - CInt(textOffset / 2), GetImageTopBounds)
                            PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(stringStart + ImageSize.Width + CInt(textOffset / 2), 0, Width, Height), StringAlignment.Near)
                            Return
                        End If
                        Exit Select
                End Select
            End Using
        End If

        ' Reached only when the text branch did not already draw the image. A right-aligned image
        ' sits at Width − imageSpace, which is 130 on a 160 px button.
        If img IsNot Nothing Then
            Select Case ImageAlign
                Case HorizontalAlignment.Left
                    PaintHelper.DrawImageInBounds(g, img, ImageSize, imgOffset, GetImageTopBounds)
                Case HorizontalAlignment.Center
                    PaintHelper.DrawImageInBounds(g, img, ImageSize, GetCenterValue, GetImageTopBounds)
                Case HorizontalAlignment.Right
                    PaintHelper.DrawImageInBounds(g, img, ImageSize, Width - imageSpace, GetImageTopBounds)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' With Width 160 and a 20 px image this returns 80 − 10 = 70. CInt rounds halves to even, so
    ''' Width 161 also gives a centre of 80.
    ''' </summary>
    Private Function GetCenterValue() As Integer
        Dim center As Integer = CInt(Width / 2)
        Return center - CInt(ImageSize.Width / 2)
    End Function

    ''' <summary>
    ''' Centres the image vertically: Height 42 with a 20 px image gives 21 − 10 = 11.
    ''' </summary>
    Private Function GetImageTopBounds() As Integer
        Dim center As Integer = CInt(Height / 2)
        Return center - CInt(ImageSize.Height / 2)
    End Function

#End Region

End Class
End Namespace
