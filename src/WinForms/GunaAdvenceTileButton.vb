' A tile-style button control drawn entirely in OnPaint: a filled square or rounded shape,
' optional coloured edge lines, an image stacked above its text, a focus ring and, when Animated
' is on, a press ripple and a hover colour fade. Each appearance property stores its value and
' calls Invalidate, so state changes all meet in one OnPaint pass. That pass picks colours from
' Checked, MouseState and hover progress, then calls DrawBackground, the edge-line drawing,
' DrawFocus, DrawContent and DrawRipple in that order. The mouse handlers write the shared
' MouseState field and start the two AnimationManager instances created in the constructor, whose
' progress callbacks only repaint. OnClick and the IButtonControl members give it default, radio
' and toggle behaviour and let a DialogResult close the owning form.
#Region "Imports "

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing.Text
Imports System.Windows.Forms.Design
Imports System.Drawing.Drawing2D
Imports Guna.UI.Animation.Material
Imports Guna.UI.Lib
Imports System.Runtime.InteropServices
Imports Singletons

#End Region

Namespace WinForms

    <ToolboxBitmap(GetType(Button))>
    Partial Public Class GunaAdvenceTileButton
        Inherits Control
        Implements IButtonControl

#Region "Dialog Result"

        ''' <summary>
        ''' Stored only; OnClick copies it to the owning form when it is not None.
        ''' </summary>
        Dim _dialogResult As DialogResult = DialogResult.None
        Public Property DialogResult As DialogResult Implements IButtonControl.DialogResult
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
        ''' Routes through OnClick, so keyboard and code-driven clicks get the same radio and toggle
        ''' handling and DialogResult copy as a mouse click; a disabled control does nothing.
        ''' </summary>
        Public Sub PerformClick() Implements IButtonControl.PerformClick
            If Enabled Then OnClick(EventArgs.Empty)
        End Sub

#End Region


        ''' <summary>
        ''' Color.Empty means no focus ring, because DrawFocus checks for it before drawing.
        ''' </summary>
        Private _focusedColor As Color = Color.Empty
        Public Property FocusedColor As Color
            Get
                Return _focusedColor
            End Get
            Set(value As Color)
                _focusedColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' When True, OnPaintBackground paints overlapping sibling controls that sit behind this
        ''' one into the background.
        ''' </summary>
        Private _useTransfarantBackground As Boolean = False
        <DefaultValue(False)>
        Public Property UseTransfarantBackground As Boolean
            Get
                Return _useTransfarantBackground
            End Get
            Set(value As Boolean)
                _useTransfarantBackground = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Selects how OnClick treats Checked: RadioButton only ever sets it, ToogleButton flips
        ''' it, and DefaultButton leaves it untouched.
        ''' </summary>
        Private _buttonType As AdvenceButtonType = AdvenceButtonType.DefaultButton
        <DefaultValue(AdvenceButtonType.DefaultButton)>
        Public Property ButtonType As AdvenceButtonType
            Get
                Return _buttonType
            End Get
            Set(value As AdvenceButtonType)
                _buttonType = value
                Invalidate()
            End Set
        End Property

        Private _textRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault
        <DefaultValue(DrawingTextRenderingHint.SystemDefault)>
        Public Property TextRenderingHint As DrawingTextRenderingHint
            Get
                Return _textRenderingHint
            End Get
            Set(value As DrawingTextRenderingHint)
                _textRenderingHint = value
                Invalidate()
            End Set
        End Property

        Public Event CheckedChanged As EventHandler
        Dim _checked As Boolean
        <DefaultValue(False)>
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                ' The event fires on every assignment, including one that repeats the current
                ' value. In RadioButton mode a True value calls UncheckOthers before the repaint,
                ' and the field is written first so that call already sees this control as
                ' checked.
                _checked = value
                If _buttonType = AdvenceButtonType.RadioButton Then
                    If value Then
                        UncheckOthers()
                    End If
                End If
                Invalidate()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Dim _checkedImage As Image
        Public Property CheckedImage As Image
            Get
                Return _checkedImage
            End Get
            Set(value As Image)
                _checkedImage = value
                Invalidate()
            End Set
        End Property

        Dim _checkedBaseColor As Color
        Public Property CheckedBaseColor As Color
            Get
                Return _checkedBaseColor
            End Get
            Set(value As Color)
                _checkedBaseColor = value
                Invalidate()
            End Set
        End Property

        Dim _checkedForeColor As Color
        Public Property CheckedForeColor As Color
            Get
                Return _checkedForeColor
            End Get
            Set(value As Color)
                _checkedForeColor = value
                Invalidate()
            End Set
        End Property

        Dim _checkedBorderColor As Color
        Public Property CheckedBorderColor As Color
            Get
                Return _checkedBorderColor
            End Get
            Set(value As Color)
                _checkedBorderColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Overridden so that a text change repaints and the text shows as a localizable value
        ''' under the Options category.
        ''' </summary>
        <Localizable(True)>
        <Category("Options")>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                Invalidate()
            End Set
        End Property

        Dim _image As Image
        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' DrawContent lays out and draws the image at this size rather than the image's own size.
        ''' </summary>
        Dim _imageSize As Size = New Size(52, 52)
        Public Property ImageSize As Size
            Get
                Return _imageSize
            End Get
            Set(value As Size)
                _imageSize = value
                Invalidate()
            End Set
        End Property

        Dim _radius As Integer = 0
        <DefaultValue(0)>
        Public Property Radius As Integer
            Get
                Return _radius
            End Get
            Set(value As Integer)
                _radius = value
                ' A positive radius switches BackColor to Transparent so the corners outside the
                ' rounded shape show what lies behind; this relies on SupportsTransparentBackColor
                ' set in the constructor. Returning Radius to 0 does not restore the earlier
                ' BackColor.
                If (value > 0) And (BackColor <> Color.Transparent) Then
                    BackColor = Color.Transparent
                End If
                Invalidate()
            End Set
        End Property

        Dim _baseColor As Color
        Public Property BaseColor As Color
            Get
                Return _baseColor
            End Get
            Set(value As Color)
                _baseColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Extra gap between image and text: DrawContent adds it to a base of 2 and splits the
        ''' total, half moving the image up and half moving the text down.
        ''' </summary>
        Dim _textImageOffsetY As Integer = 0
        <DefaultValue(0)>
        Public Property TextImageOffsetY As Integer
            Get
                Return _textImageOffsetY
            End Get
            Set(value As Integer)
                _textImageOffsetY = value
                Invalidate()
            End Set
        End Property

        Dim _borderSize As Integer = 0
        <DefaultValue(0)>
        Public Property BorderSize As Integer
            Get
                Return _borderSize
            End Get
            Set(value As Integer)
                ' Values above 3 are capped, so 5 becomes 3; smaller values, negatives included,
                ' are kept as given, and DrawBackground only draws a square border when the value
                ' is positive.
                _borderSize = Math.Min(3, value)
                Invalidate()
            End Set
        End Property

        Dim _borderColor As Color = Color.Black
        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(value As Color)
                _borderColor = value
                Invalidate()
            End Set
        End Property

        Dim _onHoverBorderColor As Color = Color.Black
        Public Property OnHoverBorderColor As Color
            Get
                Return _onHoverBorderColor
            End Get
            Set(value As Color)
                _onHoverBorderColor = value
                Invalidate()
            End Set
        End Property

        Dim _onHoverForeColor As Color = Color.White
        Public Property OnHoverForeColor As Color
            Get
                Return _onHoverForeColor
            End Get
            Set(value As Color)
                _onHoverForeColor = value
                Invalidate()
            End Set
        End Property

        Dim _onHoverBaseColor As Color = Color.FromArgb(103, 58, 183)
        Public Property OnHoverBaseColor As Color
            Get
                Return _onHoverBaseColor
            End Get
            Set(value As Color)
                _onHoverBaseColor = value
                Invalidate()
            End Set
        End Property

        Dim _onHoverImage As Image
        Public Property OnHoverImage As Image
            Get
                Return _onHoverImage
            End Get
            Set(value As Image)
                _onHoverImage = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Target colour of the pressed tint without animation, and the ripple colour with
        ''' animation.
        ''' </summary>
        Dim _onPressedColor As Color = Color.Black
        Public Property OnPressedColor As Color
            Get
                Return _onPressedColor
            End Get
            Set(value As Color)
                _onPressedColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Without animation this is the amount passed to GetColorScale to tint fill and border
        ''' while pressed; with animation a value of 0 turns the ripple off.
        ''' </summary>
        Dim _onPressedDepth As Integer = 30
        <DefaultValue(30)>
        Public Property OnPressedDepth As Integer
            Get
                Return _onPressedDepth
            End Get
            Set(value As Integer)
                _onPressedDepth = value
                Invalidate()
            End Set
        End Property

        Dim _animated As Boolean
        <DefaultValue(False)>
        Public Property Animated As Boolean
            Get
                Return _animated
            End Get
            Set(value As Boolean)
                ' No repaint here; the mouse handlers and OnPaint read the flag each time, so the
                ' switch takes effect on the next event or paint.
                _animated = value
            End Set
        End Property

        ''' <summary>
        ''' Thickness in pixels of a coloured line along the bottom edge; 0 draws none. LineTop,
        ''' LineLeft and LineRight work the same way for their edges.
        ''' </summary>
        Dim _lineBottom As Integer
        <DefaultValue(0)>
        Public Property LineBottom As Integer
            Get
                Return _lineBottom
            End Get
            Set(value As Integer)
                _lineBottom = value
                Invalidate()
            End Set
        End Property

        Dim _lineTop As Integer
        <DefaultValue(0)>
        Public Property LineTop As Integer
            Get
                Return _lineTop
            End Get
            Set(value As Integer)
                _lineTop = value
                Invalidate()
            End Set
        End Property

        Dim _lineLeft As Integer
        <DefaultValue(0)>
        Public Property LineLeft As Integer
            Get
                Return _lineLeft
            End Get
            Set(value As Integer)
                _lineLeft = value
                Invalidate()
            End Set
        End Property

        Dim _lineRight As Integer
        <DefaultValue(0)>
        Public Property LineRight As Integer
            Get
                Return _lineRight
            End Get
            Set(value As Integer)
                _lineRight = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' This field backs OnHoverLineColor, while _lineColor below backs LineColor. OnPaint
        ''' uses _lineColor as the resting line colour.
        ''' </summary>
        Dim _onHoverLineColor As Color = PaintHelper.AccentColors.PressedAccent
        Public Property OnHoverLineColor As Color
            Get
                Return _onHoverLineColor
            End Get
            Set(value As Color)
                _onHoverLineColor = value
                Invalidate()
            End Set
        End Property

        Dim _lineColor As Color = PaintHelper.AccentColors.PressedAccent
        Public Property LineColor As Color
            Get
                Return _lineColor
            End Get
            Set(value As Color)
                _lineColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Replaces the line colour while Checked, with or without animation.
        ''' </summary>
        Dim _checkedLineColor As Color
        Public Property CheckedLineColor As Color
            Get
                Return _checkedLineColor
            End Get
            Set(value As Color)
                _checkedLineColor = value
                Invalidate()
            End Set
        End Property

        Dim _animationSpeed As Single = 0.03F
        <DefaultValue(0.03)>
        Public Property AnimationSpeed As Single
            Get
                Return _animationSpeed
            End Get
            Set(value As Single)
                ' Out-of-range values are replaced by 1.0, not clamped: 0 or 12 both become 1.0,
                ' while 0.5 is kept. The result is pushed into the existing ripple manager so the
                ' change applies without recreating it.
                If (value <= 0.0F) Or (value > 10.0F) Then
                    _animationSpeed = 1.0F
                Else
                    _animationSpeed = value
                End If
                If _animationManager IsNot Nothing Then _animationManager.Increment = _animationSpeed
            End Set
        End Property


        Dim _animationHoverSpeed As Single = 0.07F
        <DefaultValue(0.07)>
        Public Property AnimationHoverSpeed As Single
            Get
                Return _animationHoverSpeed
            End Get
            Set(value As Single)
                ' Same replacement rule as AnimationSpeed, applied to the hover fade manager.
                If (value <= 0.0F) Or (value > 10.0F) Then
                    _animationHoverSpeed = 1.0F
                Else
                    _animationHoverSpeed = value
                End If
                If _onHoverAnimationManager IsNot Nothing Then _onHoverAnimationManager.Increment = _animationHoverSpeed
            End Set
        End Property

#Region "Control animator"

        ''' <summary>
        ''' Ripple animation: started on a left-button press with the press point as source;
        ''' DrawRipple reads each ripple's progress and source from it.
        ''' </summary>
        Private _animationManager As AnimationManager
        ''' <summary>
        ''' Hover fade: started In on enter and mouse-up and Out on leave; animated OnPaint scales
        ''' every colour by its single progress value.
        ''' </summary>
        Private _onHoverAnimationManager As AnimationManager

        ''' <summary>
        ''' The null checks keep a second call from creating extra managers or adding duplicate
        ''' handlers. Mouse handlers and OnPaint use both managers without null checks, so they must
        ''' exist before the first event.
        ''' </summary>
        Private Sub InitializeAnimator()
            If _animationManager Is Nothing Then
                _animationManager = New AnimationManager(False) With {
                    .Increment = _animationSpeed,
                    .AnimationType = AnimationType.EaseOut
                }
                AddHandler _animationManager.OnAnimationProgress, AddressOf onAnimationProgress
            End If

            If _onHoverAnimationManager Is Nothing Then
                _onHoverAnimationManager = New AnimationManager(True) With {
                    .Increment = _animationHoverSpeed,
                    .AnimationType = AnimationType.Linear
                }
                AddHandler _onHoverAnimationManager.OnAnimationProgress, AddressOf onHoverAnimationProgress
            End If
        End Sub

        ''' <summary>
        ''' Each animation step only repaints; OnPaint reads the progress itself.
        ''' </summary>
        Private Sub onHoverAnimationProgress(sender As Object)
            Invalidate()
        End Sub

        Private Sub onAnimationProgress(sender As Object)
            Invalidate()
        End Sub

#End Region

#Region "Internal rendering logic"
        ''' <summary>
        ''' Written by the mouse handlers and read by OnPaint to pick hover, pressed or resting
        ''' colours and the hover image.
        ''' </summary>
        Public MouseState As MouseState = MouseState.OUT
        ''' <summary>
        ''' Rounded outline rebuilt by DrawBackground whenever Radius is not 0; DrawFocus and the
        ''' ripple fill reuse it, so they must run after DrawBackground in the same paint.
        ''' </summary>
        Private shapePath As GraphicsPath
        ''' <summary>
        ''' Fixed part of the image-to-text gap, added to TextImageOffsetY.
        ''' </summary>
        Private _textOffsetBase As Integer = 2

        Public Sub New()
            ' The default image also becomes the checked image below, so both states show the same
            ' picture until one is replaced.
            _image = Resources.Cat_Profile_52px
            ' UserPaint lets OnPaint draw the whole control, and SupportsTransparentBackColor
            ' allows the Color.Transparent assignments in the Radius setter and OnPaintBackground,
            ' which WinForms otherwise rejects with an exception.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True
            Font = PaintHelper.HeaderFont
            ForeColor = Color.White
            Size = New Size(160, 160)
            ' Both managers are needed before any mouse event or paint.
            InitializeAnimator()

            _checkedBaseColor = Color.Gray
            _checkedBorderColor = Color.Black
            _checkedLineColor = Color.DimGray
            _checkedForeColor = Color.White
            _checkedImage = _image
            _baseColor = PaintHelper.AccentColors.PrimaryAccent
            _onHoverBaseColor = PaintHelper.AccentColors.HoverAccent
        End Sub

        ''' <summary>
        ''' After the normal background is drawn, imitates transparency by painting the sibling
        ''' controls that lie behind this one and overlap it.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            If _useTransfarantBackground Then
                Dim graph As Graphics = e.Graphics
                graph.SmoothingMode = SmoothingMode.AntiAlias
                graph.PixelOffsetMode = PixelOffsetMode.HighQuality
                graph.CompositingQuality = CompositingQuality.GammaCorrected
                If Parent IsNot Nothing Then
                    BackColor = Color.Transparent
                    ' In WinForms z-order index 0 is topmost, so siblings with a higher index lie
                    ' behind this control. The loop walks from the back-most sibling forward to
                    ' the one just behind, so nearer siblings are painted over farther ones.
                    Dim index As Integer = Parent.Controls.GetChildIndex(Me)
                    For i As Integer = Parent.Controls.Count - 1 To index + 1 Step -1
                        Dim c As Control = Parent.Controls(i)
                        Dim controlRect As Rectangle = c.Bounds
                        ' Both Bounds values are in parent coordinates, so the overlap test needs
                        ' no conversion; hidden siblings are skipped.
                        If controlRect.IntersectsWith(Bounds) AndAlso c.Visible Then
                            Dim bmpImage As Bitmap = New Bitmap(c.Width, c.Height, graph)
                            c.DrawToBitmap(bmpImage, c.ClientRectangle)
                            ' Moves the origin by the sibling's offset from this control: a
                            ' sibling at (10,20) under a control at (30,25) is drawn at (-20,-5).
                            ' The second translate undoes the shift before the next sibling.
                            graph.TranslateTransform(c.Left - Left, c.Top - Top)
                            graph.DrawImage(bmpImage, Point.Empty)
                            graph.TranslateTransform(Left - c.Left, Top - c.Top)
                            bmpImage.Dispose()
                        End If
                    Next i
                End If
            End If
        End Sub

        ''' <summary>
        ''' Checked is updated before MyBase.OnClick raises Click, so Click handlers see the new
        ''' state. A checked radio button stays checked when clicked again, while a toggle flips on
        ''' each click.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            Select Case _buttonType
                Case AdvenceButtonType.RadioButton
                    If Not _checked Then
                        Checked = True
                    End If
                Case AdvenceButtonType.ToogleButton
                    If Not _checked Then
                        Checked = True
                    Else
                        Checked = False
                    End If
            End Select
            ' Focus is taken only when the click leaves the control unchecked, so a radio or
            ' toggle that has just become checked does not take focus, while a default button
            ' always does.
            If Not _checked Then
                Focus()
            End If
            ' As a form's button does: a DialogResult closes the modal dialog.
            If DialogResult <> Windows.Forms.DialogResult.None AndAlso FindForm() IsNot Nothing Then FindForm().DialogResult = DialogResult
            MyBase.OnClick(e)
        End Sub

        ''' <summary>
        ''' Repaints so DrawFocus can add the ring; OnLostFocus repaints to remove it.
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
            ' Space and Return click through PerformClick, so a disabled control ignores them;
            ' Handled marks the key as consumed.
            If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Return Then
                PerformClick()
                kevent.Handled = True
            End If
            MyBase.OnKeyDown(kevent)
        End Sub

        ''' <summary>
        ''' Image, text and line positions depend on Width and Height, so every resize repaints.
        ''' </summary>
        Protected Overrides Sub OnResize(e As EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' While checked the pressed look is suppressed: the state is forced to OUT so OnPaint
        ''' shows only the checked colours. Without animation any mouse button sets DOWN; with
        ''' animation only the left button does, and a ripple starts at the press point unless one
        ''' is already running, so presses during a ripple add none. In the designer, animated mode
        ''' ignores the press.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If Not Checked Then
                If Not Animated Then
                    MouseState = MouseState.DOWN
                    Invalidate()
                ElseIf Not (_buttonType = AdvenceButtonType.RadioButton AndAlso _checked) Then
                    If Not DesignMode Then
                        If e.Button = MouseButtons.Left Then
                            MouseState = MouseState.DOWN
                            If Not _animationManager.IsAnimating() Then
                                _animationManager.StartNewAnimation(AnimationDirection.In, e.Location)
                            End If
                        End If
                    End If
                End If
            Else
                MouseState = MouseState.OUT
            End If
            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>
        ''' The pointer is still over the control after release, so the state returns to HOVER
        ''' rather than OUT; with animation the hover fade is restarted inward instead of an
        ''' immediate repaint.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If Not Checked Then
                MouseState = MouseState.HOVER
                If Not Animated Then
                    Invalidate()
                ElseIf Not DesignMode Then
                    _onHoverAnimationManager.StartNewAnimation(AnimationDirection.In)
                End If
            Else
                MouseState = MouseState.OUT
            End If
            MyBase.OnMouseUp(e)
        End Sub

        ''' <summary>
        ''' Same state rules as OnMouseUp: HOVER unless checked, then either an immediate repaint or
        ''' a hover fade in.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            If Not Checked Then
                MouseState = MouseState.HOVER
                If Not Animated Then
                    Invalidate()
                ElseIf Not DesignMode Then
                    _onHoverAnimationManager.StartNewAnimation(AnimationDirection.In)
                End If
            Else
                MouseState = MouseState.OUT
            End If
            MyBase.OnMouseEnter(e)
        End Sub

        ''' <summary>
        ''' Leaving always resets to OUT, even when checked; with animation the hover colours fade
        ''' back out instead of changing at once.
        ''' </summary>
        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MouseState = MouseState.OUT
            If Not Animated Then
                Invalidate()
            ElseIf Not DesignMode Then
                _onHoverAnimationManager.StartNewAnimation(AnimationDirection.Out)
            End If
            MyBase.OnMouseLeave(e)
        End Sub

        ''' <summary>
        ''' Builds a W by H strip showing one edge of the rounded outline, filled with the line
        ''' colour. The rounded rectangle always has the full control size and is shifted so the
        ''' wanted edge falls inside the strip, whose bounds crop the rest. For Right with Width 160
        ''' and LineRight 4 the shape starts at x = -156 and its right edge lands at x = 3, the
        ''' strip's last column; Bottom shifts upward the same way. Top and Left need no shift
        ''' because their strips start at the control's origin.
        ''' </summary>
        Private Function DrawBorder(W As Integer, H As Integer, pos As Posisition, lineColor As Color) As Image
            Dim band = New Bitmap(W, H)
            Dim shapeRect As Rectangle
            Select Case pos
                Case Posisition.Top
                    shapeRect = New Rectangle(0, 0, Width - 1, Height - 1)
                Case Posisition.Left
                    shapeRect = New Rectangle(0, 0, Width - 1, Height - 1)
                Case Posisition.Right
                    shapeRect = New Rectangle(0 - Width + _lineRight, 0, Width - 1, Height - 1)
                Case Posisition.Bottom
                    shapeRect = New Rectangle(0, 0 - (Height - _lineBottom), Width - 1, Height - 1)
            End Select
            Dim g = Graphics.FromImage(band)
            g.SmoothingMode = SmoothingMode.HighQuality
            ' Radius is doubled as in DrawBackground, so the strip's curve matches the background
            ' corners.
            Dim path = GraphicsHelper.RoundRect(shapeRect, Radius * 2)
            Using brush = New SolidBrush(lineColor)
                g.FillPath(brush, path)
            End Using
            Using pen = New Pen(lineColor, 1.0F)
                g.DrawPath(pen, path)
            End Using
            g.Dispose()
            Return band
        End Function

        ''' <summary>
        ''' Square controls get a plain fill and, only when enabled with a positive BorderSize, a
        ''' brush border. Rounded controls store their path in shapePath for later steps and always
        ''' outline it: with BorderSize 0 the outline uses the fill colour and is at least 1 pixel
        ''' thick.
        ''' </summary>
        Private Sub DrawBackground(graph As Graphics, borderClr As Color, fillClr As Color)
            graph.PixelOffsetMode = PixelOffsetMode.Default
            If Radius = 0 Then
                graph.FillRectangle(New SolidBrush(fillClr), ClientRectangle)
                If BorderSize > 0 And Enabled Then
                    PaintHelper.DrawBrushBorder(graph, New SolidBrush(borderClr), ClientRectangle, BorderSize)
                End If
            Else
                shapePath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                graph.SmoothingMode = SmoothingMode.AntiAlias
                graph.FillPath(New SolidBrush(fillClr), shapePath)
                PaintHelper.DrawRoundedBorder(graph, If(BorderSize > 0, borderClr, fillClr), New Rectangle(0, 0, Width, Height), _radius, Math.Max(1, BorderSize))
            End If
        End Sub

        ''' <summary>
        ''' Control-sized bitmap holding only a rounded border; DrawFocus turns it into a texture.
        ''' </summary>
        Private Function CreateBorderBitmap(borderClr As Color, rect As Rectangle, cornerRadius As Integer, thickness As Integer) As Bitmap
            Dim bmp As Bitmap = New Bitmap(Width, Height)
            Dim g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = SmoothingMode.AntiAlias
            PaintHelper.DrawRoundedBorder(g, borderClr, rect, cornerRadius, thickness)
            g.Dispose()
            Return bmp
        End Function

        ''' <summary>
        ''' Given a Graphics it paints straight onto it and returns Nothing; given Nothing it paints
        ''' onto a new control-sized bitmap and returns it for the caller to dispose. Each running
        ''' ripple is a circle centred on its press point whose diameter grows to twice the width
        ''' while its alpha falls: at progress 0.5 on a 160-wide control the circle is 160 across
        ''' with alpha 101 - 50 = 51.
        ''' </summary>
        Private Function DrawRipple(graph As Graphics) As Object
            Dim w As Integer = Width
            Dim bmp As Bitmap = If(graph Is Nothing, New Bitmap(w, Height), Nothing)
            Dim g As Graphics = If(graph IsNot Nothing, graph, Graphics.FromImage(bmp))
            g.SmoothingMode = SmoothingMode.AntiAlias
            For i As Integer = 0 To _animationManager.GetAnimationCount() - 1
                Dim progress As Double = _animationManager.GetProgress(i)
                Dim source As Point = _animationManager.GetSource(i)
                Using rippleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101 - progress * 100), OnPressedColor))
                    Dim rippleSize As Integer = CInt(progress * w * 2)
                    g.FillEllipse(rippleBrush, New Rectangle(CInt(source.X - rippleSize / 2), CInt(source.Y - rippleSize / 2), rippleSize, rippleSize))
                End Using
            Next
            ' Only a Graphics created here is disposed; the caller's stays open.
            If graph Is Nothing Then g.Dispose()
            Return bmp
        End Function

        ''' <summary>
        ''' Draws only when focused, enabled and FocusedColor is set. Square controls get a 3-pixel
        ''' brush border; rounded ones fill shapePath with a texture of a border bitmap, so only
        ''' ring pixels inside the rounded shape appear.
        ''' </summary>
        Private Sub DrawFocus(graph As Graphics)
            If Radius = 0 Then
                If Focused And Enabled And FocusedColor <> Color.Empty Then
                    PaintHelper.DrawBrushBorder(graph, New SolidBrush(FocusedColor), ClientRectangle, 3)
                End If
            ElseIf Focused And Enabled And FocusedColor <> Color.Empty Then
                Using textureImage As Image = CreateBorderBitmap(FocusedColor, New Rectangle(0, 0, Width, Height), _radius, 3), focusBrush As New TextureBrush(textureImage)
                    focusBrush.TranslateTransform(0.0F, 0.0F)
                    graph.FillPath(focusBrush, shapePath)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Picks fill, border, text and line colours, then draws background, edge lines, focus
        ''' ring, content, ripple and, for a disabled control, an overlay, in that order so each
        ''' layer covers the one before.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim graph As Graphics = e.Graphics
            Dim borderClr As Color = _borderColor
            Dim fillClr As Color = BaseColor
            Dim foreClr As Color = ForeColor
            Dim lineClr As Color = _lineColor
            ' Without animation, checked colours win outright; hover and pressed both use the
            ' hover colours, and pressed also tints fill and border toward OnPressedColor by
            ' OnPressedDepth, while text and line keep their hover colours.
            If Not Animated Then
                If Checked Then
                    fillClr = CheckedBaseColor
                    borderClr = CheckedBorderColor
                    foreClr = CheckedForeColor
                    lineClr = CheckedLineColor
                Else
                    If MouseState = MouseState.DOWN Or MouseState = MouseState.HOVER Then
                        fillClr = OnHoverBaseColor
                        borderClr = OnHoverBorderColor
                        foreClr = OnHoverForeColor
                        lineClr = OnHoverLineColor
                    End If
                    If MouseState = MouseState.DOWN Then
                        fillClr = GraphicsHelper.GetColorScale(_onPressedDepth, fillClr, _onPressedColor)
                        borderClr = GraphicsHelper.GetColorScale(_onPressedDepth, borderClr, _onPressedColor)
                    End If
                End If
            ElseIf Checked Then
                fillClr = CheckedBaseColor
                borderClr = CheckedBorderColor
                foreClr = CheckedForeColor
                lineClr = CheckedLineColor
            Else
                ' With animation each colour is scaled between its resting and hover value by the
                ' hover progress times 100, so a progress of 0.4 passes 40. No pressed tint is
                ' applied here; the ripple shows the press instead.
                fillClr = GraphicsHelper.GetColorScale(CInt(_onHoverAnimationManager.GetProgress() * 100), BaseColor, OnHoverBaseColor)
                borderClr = GraphicsHelper.GetColorScale(CInt(_onHoverAnimationManager.GetProgress() * 100), BorderColor, OnHoverBorderColor)
                foreClr = GraphicsHelper.GetColorScale(CInt(_onHoverAnimationManager.GetProgress() * 100), ForeColor, OnHoverForeColor)
                lineClr = GraphicsHelper.GetColorScale(CInt(_onHoverAnimationManager.GetProgress() * 100), LineColor, OnHoverLineColor)
            End If
            DrawBackground(graph, borderClr, fillClr)
            ' Square controls draw straight edge lines with one helper call and paint the ripple
            ' directly onto the control.
            If Radius = 0 Then
                PaintHelper.DrawBorders(graph, lineClr, ClientRectangle, _lineTop, _lineLeft, _lineRight, _lineBottom)
                DrawFocus(graph)
                ' Image choice: the checked image while checked; while hovered or pressed the
                ' hover image if set, else the normal image; otherwise the normal image. The image
                ' switches at once even while colours fade.
                DrawContent(graph, foreClr, If(Checked, _checkedImage, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image)))
                If Animated Then
                    If OnPressedDepth <> 0 Then
                        ' Called even with no ripple running; with no active animations its loop
                        ' draws nothing.
                        DrawRipple(graph)
                    End If
                End If
            Else
                ' Rounded controls build each edge line as a strip from DrawBorder so it follows
                ' the rounded corners, drawn top, left, right, bottom, so later strips cover
                ' earlier ones where they meet.
                If _lineTop > 0 Then
                    Using strip As Image = DrawBorder(Width, _lineTop, Posisition.Top, lineClr)
                        graph.DrawImage(strip, New Rectangle(0, 0, Width, _lineTop))
                    End Using
                End If
                If _lineLeft > 0 Then
                    Using strip As Image = DrawBorder(_lineLeft, Height, Posisition.Left, lineClr)
                        graph.DrawImage(strip, New Rectangle(0, 0, _lineLeft, Height))
                    End Using
                End If
                If _lineRight > 0 Then
                    Using strip As Image = DrawBorder(_lineRight, Height, Posisition.Right, lineClr)
                        graph.DrawImage(strip, New Rectangle(Width - _lineRight, 0, _lineRight, Height))
                    End Using
                End If
                If _lineBottom > 0 Then
                    Using strip As Image = DrawBorder(Width, _lineBottom, Posisition.Bottom, lineClr)
                        graph.DrawImage(strip, New Rectangle(0, Height - _lineBottom, Width, _lineBottom))
                    End Using
                End If
                DrawFocus(graph)
                DrawContent(graph, foreClr, If(Checked, _checkedImage, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image)))
                If Animated And OnPressedDepth <> 0 Then
                    If _animationManager.IsAnimating() Then
                        ' The ripple is rendered off-screen and used as a texture to fill
                        ' shapePath, which keeps it inside the rounded corners; the texture origin
                        ' matches the control's, so circles stay at the press point.
                        Using textureImage As Image = CType(DrawRipple(Nothing), Bitmap), rippleBrush As New TextureBrush(textureImage)
                            rippleBrush.TranslateTransform(0.0F, 0.0F)
                            graph.FillPath(rippleBrush, shapePath)
                        End Using
                    End If
                End If
            End If
            ' A disabled control gets a PaintHelper overlay over its whole shape; the rounded path
            ' is rebuilt from the current size.
            If Not Enabled Then
                graph.PixelOffsetMode = PixelOffsetMode.Default
                If _radius = 0 Then
                    PaintHelper.FillBorderRectangle(graph, ClientRectangle)
                Else
                    shapePath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                    PaintHelper.FillAndOutlinePath(graph, shapePath)
                End If
            End If
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Lays out image and text as one vertically centred block. Text without an image is
        ''' centred alone, an image without text is centred alone, and with both the image sits
        ''' above the text.
        ''' </summary>
        Private Sub DrawContent(graph As Graphics, textColor As Color, img As Image)
            Dim offset As Integer = _textOffsetBase + TextImageOffsetY
            PaintHelper.ApplyTextRenderingHint(graph, _textRenderingHint)
            graph.PixelOffsetMode = PixelOffsetMode.HighQuality
            If Text <> "" Then
                Using textBrush As New SolidBrush(textColor)
                    If img Is Nothing Then
                        PaintHelper.DrawCenteredText(graph, Text, Font, textColor, ClientRectangle, StringAlignment.Center)
                        Return
                    End If
                    Dim centerY As Integer = CInt(Height / 2)
                    Dim y As Integer
                    Dim textSize As SizeF = graph.MeasureString(Text, Font)
                    ' Example: Height 160, image height 52, measured text height 20 and
                    ' TextImageOffsetY 0, so offset is 2. The block is 72 high, so y = 80 - 36 =
                    ' 44; the image goes at 44 - 1 = 43 and the text starts at 44 + 52 + 1 = 97.
                    ' CInt rounds halves to even, so an offset of 1 gives a half-step of 0.
                    y = centerY - CInt(CInt(ImageSize.Height + textSize.Height) / 2)
                    ' Top padding pushes the block down and bottom padding pushes it up, so only
                    ' their difference moves it.
                    y = y + Padding.Top
                    y = y - Padding.Bottom
                    PaintHelper.DrawImageInBounds(graph, img, ImageSize, GetImageX(), y - CInt(offset / 2))
                    Using format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
                        ' The text box starts at Padding.Left, is narrowed by twice Padding.Right
                        ' and is as tall as the control; the text is centred across that width,
                        ' starting at its top.
                        graph.DrawString(Text, Font, textBrush, New Rectangle(Padding.Left, y + ImageSize.Height + CInt(offset / 2), Width - Padding.Right * 2, Height), format)
                        Return
                    End Using
                End Using
            End If
            ' Reached only when Text is empty, because every branch with text returns earlier.
            If img IsNot Nothing Then
                PaintHelper.DrawImageInBounds(graph, img, ImageSize, GetImageX(), GetImageY())
            End If
        End Sub

        Private Function GetImageX() As Integer
            ' Centres horizontally: Width 160 and image width 52 give 80 - 26 = 54.
            Return CInt(Width / 2) - CInt(ImageSize.Width / 2)
        End Function

        Private Function GetImageY() As Integer
            ' Same centring vertically; used only for an image shown without text.
            Return CInt(Height / 2) - CInt(ImageSize.Height / 2)
        End Function

#End Region

        ''' <summary>
        ''' Edge selector for DrawBorder; OnPaint passes only the four sides.
        ''' </summary>
        Public Enum Posisition As Integer
            Top = 0
            Left = 1
            Right = 2
            Bottom = 3
            None = 4
        End Enum

    End Class

End Namespace
