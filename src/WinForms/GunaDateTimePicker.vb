' Draws a custom-painted date picker face over a standard DateTimePicker that sits just past its
' own right edge. That inner picker still holds the value, the format, the checkbox state and the
' drop-down calendar. Most public properties pass straight through to it and then repaint, and its
' ValueChanged, focus and key events are relayed back to this control. OnPaint chooses colors from
' MouseState or from the hover animation's progress, then calls DrawBackground, DrawFocusBorder
' and DrawContent in that order, because the rounded path built by DrawBackground is reused to
' clip the focus border and the ripple. Clicks and focus are forwarded to the inner picker so that
' it can open its calendar.
Imports Guna.UI.Animation.Material
Imports Guna.UI.Lib
Imports Singletons
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Globalization

Namespace WinForms
''' <summary>
''' DefaultEvent makes ValueChanged the handler the designer generates on double-click, and the
''' toolbox icon is taken from the standard DateTimePicker.
''' </summary>
<DefaultEvent("ValueChanged"), ToolboxBitmap(GetType(DateTimePicker))> _
Public Class GunaDateTimePicker
    Inherits Control

    ''' <summary>
    ''' Raised by DateTimePicker1_ValueChanged with this control as sender, so it fires both for
    ''' code assignments to Value and for edits made through the inner picker.
    ''' </summary>
    Public Event ValueChanged As EventHandler
    Public Event FormatChanged As EventHandler

    ''' <summary>
    ''' Shadowed so that each assignment also rebuilds _image, the calendar glyph recolored to the
    ''' new color; the constructor sets ForeColor through this property so the glyph exists before
    ''' the first paint.
    ''' </summary>
    Public Shadows Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As Color)
            _image = GraphicsHelper.ImageReplaceColor(Resources.Calendar_13px, value)
            MyBase.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor overwrites this initializer with white.
    ''' </summary>
    Private _onHoverBaseColor As Color = Color.FromArgb(103, 58, 183)
    Public Property OnHoverBaseColor As Color
        Get
            Return _onHoverBaseColor
        End Get
        Set(value As Color)
            _onHoverBaseColor = value
            Invalidate()
        End Set
    End Property

    Private _baseColor As Color
    Public Property BaseColor As Color
        Get
            Return _baseColor
        End Get
        Set(value As Color)
            _baseColor = value
            Invalidate()
        End Set
    End Property

    Private _radius As Integer = 0
    <DefaultValue(0)>
    Public Property Radius As Integer
        Get
            Return _radius
        End Get
        Set(value As Integer)
            ' A positive radius forces a transparent BackColor so the corners outside the rounded
            ' path show what lies behind; setting the radius back to 0 does not restore the old
            ' BackColor.
            _radius = value
            If value > 0 And BackColor <> Color.Transparent Then
                BackColor = Color.Transparent
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Offsets added to the icon and text start positions in DrawContent; with both at 0 the icon
    ''' starts at x = 10 and the text inset is 5.
    ''' </summary>
    Private _imageOffset As Integer
    Private _textOffset As Integer = 0
    Private _borderSize As Integer = 0
    <DefaultValue(2)>
    Public Property BorderSize As Integer
        Get
            Return _borderSize
        End Get
        Set(value As Integer)
            ' Capped at 3, so 5 becomes 3; values at or below 0 pass through, which means no
            ' border in square mode and a 1 px border in rounded mode.
            _borderSize = Math.Min(3, value)
            Invalidate()
        End Set
    End Property

    Private _borderColor As Color = Color.Black
    Public Property BorderColor As Color
        Get
            Return _borderColor
        End Get
        Set(value As Color)
            _borderColor = value
            Invalidate()
        End Set
    End Property

    Private _onHoverBorderColor As Color = Color.Black
    Public Property OnHoverBorderColor As Color
        Get
            Return _onHoverBorderColor
        End Get
        Set(value As Color)
            _onHoverBorderColor = value
            Invalidate()
        End Set
    End Property

    Private _textAlign As HorizontalAlignment = _
    HorizontalAlignment.Left
    Private _imageAlign As HorizontalAlignment = _
    HorizontalAlignment.Left

    ''' <summary>
    ''' When set, OnPaintBackground copies the overlapping siblings behind this control into its
    ''' background.
    ''' </summary>
    Private _useTransparentBackground As Boolean = False
    <DefaultValue(False)>
    Public Property UseTransfarantBackground As Boolean
        Get
            Return _useTransparentBackground
        End Get
        Set(value As Boolean)
            _useTransparentBackground = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Color.Empty turns the focus border off entirely, since DrawFocusBorder checks for it before
    ''' drawing.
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

    Private _textRenderingHint As TextRenderingHint = _
    TextRenderingHint.SystemDefault
    <DefaultValue(TextRenderingHint.SystemDefault)>
    Public Property TextRenderingHint As TextRenderingHint
        Get
            Return _textRenderingHint
        End Get
        Set(value As TextRenderingHint)
            _textRenderingHint = value
            Invalidate()
        End Set
    End Property

    Private _image As Image
    ''' <summary>
    ''' A fixed 13x13 layout box for the glyph, the checkbox row and the text shift, whatever the
    ''' actual image size.
    ''' </summary>
    Private _imageSize As Size = New Size(13, 13)

    Private _onHoverForeColor As Color = Color.White
    ''' <summary>
    ''' Built only by the OnHoverForeColor setter; the constructor writes _onHoverForeColor
    ''' directly, so until that property is assigned, OnPaint falls back to _image on hover.
    ''' </summary>
    Private _onHoverImage As Image
    Public Property OnHoverForeColor As Color
        Get
            Return _onHoverForeColor
        End Get
        Set(value As Color)
            _onHoverImage = GraphicsHelper.ImageReplaceColor(Resources.Calendar_13px, value)
            _onHoverForeColor = value
            Invalidate()
        End Set
    End Property

    'On Pressed
    Private _onPressedColor As Color = Color.Black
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
    ''' In non-animated mode this is the scale passed to GetColorScale while pressed; in animated
    ''' mode any nonzero value turns on the press ripple.
    ''' </summary>
    Private _onPressedDepth As Integer = 0
    <DefaultValue(0)>
    Public Property OnPressedDepth As Integer
        Get
            Return _onPressedDepth
        End Get
        Set(value As Integer)
            _onPressedDepth = value
            Invalidate()
        End Set
    End Property

    Private _animated As Boolean
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)>
    <DefaultValue(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Friend Property Animated As Boolean
        Get
            Return _animated
        End Get
        Set(value As Boolean)
            _animated = value
        End Set
    End Property

    Private _animationSpeed As Single = 0.03F
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)>
    <DefaultValue(0.03)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Friend Property AnimationSpeed As Single
        Get
            Return _animationSpeed
        End Get
        Set(value As Single)
            ' Out-of-range speeds fall back to 1.0 rather than being clamped, so 0 or 12 both
            ' become 1.0, while 0.5 stays 0.5; the value is pushed into the live manager when one
            ' exists.
            If value <= 0.0F OrElse value > 10.0F Then
                _animationSpeed = 1.0F
            Else
                _animationSpeed = value
            End If
            If _animationManager IsNot Nothing Then _animationManager.Increment = _animationSpeed
        End Set
    End Property

    Private _animationHoverSpeed As Single = 0.07F
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)>
    <DefaultValue(0.07)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Friend Property AnimationHoverSpeed As Single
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
            If _hoverAnimationManager IsNot Nothing Then _hoverAnimationManager.Increment = _animationHoverSpeed
        End Set
    End Property

    ''' <summary>
    ''' Drives the press ripples; DrawRipple reads each running animation's progress and source
    ''' point from it.
    ''' </summary>
    Private _animationManager As AnimationManager
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property AnimationManager As AnimationManager
        Get
            Return _animationManager
        End Get
    End Property

    Private _hoverAnimationManager As AnimationManager
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property OnHoverAnimationManager As AnimationManager
        Get
            Return _hoverAnimationManager
        End Get
    End Property

    ''' <summary>
    ''' Runs in the constructor before anything else can use the managers, which matters because the
    ''' mouse handlers dereference them without a null check when Animated is set outside design
    ''' mode. The press ripple eases out, while the hover fade is linear.
    ''' </summary>
    Private Sub InitializeAnimations()
        If _animationManager Is Nothing Then
            _animationManager = New AnimationManager(False)
            _animationManager.Increment = _animationSpeed
            _animationManager.AnimationType = AnimationType.EaseOut
            AddHandler _animationManager.OnAnimationProgress, AddressOf AnimationProgress
        End If

        If _hoverAnimationManager Is Nothing Then
            _hoverAnimationManager = New AnimationManager(True)
            _hoverAnimationManager.Increment = _animationHoverSpeed
            _hoverAnimationManager.AnimationType = AnimationType.Linear
            AddHandler _hoverAnimationManager.OnAnimationProgress, AddressOf HoverAnimationProgress
        End If
    End Sub

    ''' <summary>
    ''' Each animation step just repaints; OnPaint pulls the current progress itself.
    ''' </summary>
    Private Sub HoverAnimationProgress(ByVal sender As Object)
        Invalidate()
    End Sub

    Private Sub AnimationProgress(ByVal sender As Object)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Last pointer X in client coordinates, read by OnClick to decide whether a click hit the
    ''' checkbox area.
    ''' </summary>
    Private _mouseX As Integer = 0
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        _mouseX = e.Location.X
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Shared between the mouse handlers and OnPaint; non-animated painting switches colors on
    ''' HOVER and DOWN, and DrawContent picks the hover glyph for both.
    ''' </summary>
    Public MouseState As MouseState = MouseState.OUT
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Without animation any mouse button marks the control pressed; with animation only the
        ' left button does, and a new ripple starts at the click point only when none is running.
        If Not Animated Then
            MouseState = MouseState.DOWN
            Invalidate()
        ElseIf Not MyBase.DesignMode Then
            If e.Button = MouseButtons.Left Then
                MouseState = MouseState.DOWN
                If Not _animationManager.IsAnimating() Then
                    _animationManager.StartNewAnimation(AnimationDirection.In, e.Location, Nothing)
                End If
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Releasing returns to HOVER, and in animated mode restarts the hover fade inward so the
        ' colors settle on the hover values.
        MouseState = MouseState.HOVER
        If Not Animated Then
            Invalidate()
        ElseIf Not MyBase.DesignMode Then
            _hoverAnimationManager.StartNewAnimation(AnimationDirection.In, Nothing)
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MouseState = MouseState.HOVER
        If Not Animated Then
            Invalidate()
        ElseIf Not MyBase.DesignMode Then
            _hoverAnimationManager.StartNewAnimation(AnimationDirection.In, Nothing)
        End If
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' Leaving runs the hover animation outward, so GetProgress falls back toward the normal
        ' colors.
        MouseState = MouseState.OUT
        If Not Animated Then
            Invalidate()
        ElseIf Not MyBase.DesignMode Then
            _hoverAnimationManager.StartNewAnimation(AnimationDirection.Out, Nothing)
        End If
        MyBase.OnMouseLeave(e)
    End Sub


    ''' <summary>
    ''' Hidden from the designer; reads return the inner picker's formatted text and assignments are
    ''' discarded, so the shown text always follows Value and the format.
    ''' </summary>
    <Browsable(False)>
    Public Overrides Property Text As String
        Get
            Return DateTimePicker1.Text
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the inner picker's string form rather than the control's default.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return DateTimePicker1.ToString()
    End Function

    ''' <summary>
    ''' The Calendar* properties below pass straight through to the drop-down calendar of the inner
    ''' picker and trigger no repaint, since this control never draws the calendar.
    ''' </summary>
    <Browsable(False)>
    Friend Property CalendarFont As Font
        Get
            Return DateTimePicker1.CalendarFont
        End Get
        Set(value As Font)
            DateTimePicker1.CalendarFont = value
        End Set
    End Property

    <Browsable(False)>
    Friend Property CalendarForeColor As Color
        Get
            Return DateTimePicker1.CalendarForeColor
        End Get
        Set(value As Color)
            DateTimePicker1.CalendarForeColor = value
        End Set
    End Property

    <Browsable(False)>
    Friend Property CalendarMonthBackground As Color
        Get
            Return DateTimePicker1.CalendarMonthBackground
        End Get
        Set(value As Color)
            DateTimePicker1.CalendarMonthBackground = value
        End Set
    End Property

    <Browsable(False)>
    Friend Property CalendarTitleBackColor As Color
        Get
            Return DateTimePicker1.CalendarTitleBackColor
        End Get
        Set(value As Color)
            DateTimePicker1.CalendarTitleBackColor = value
        End Set
    End Property

    <Browsable(False)>
    Friend Property CalendarTitleForeColor As Color
        Get
            Return DateTimePicker1.CalendarTitleForeColor
        End Get
        Set(value As Color)
            DateTimePicker1.CalendarTitleForeColor = value
        End Set
    End Property

    <Browsable(False)>
    Friend Property CalendarTrailingForeColor As Color
        Get
            Return DateTimePicker1.CalendarTrailingForeColor
        End Get
        Set(value As Color)
            DateTimePicker1.CalendarTrailingForeColor = value
        End Set
    End Property

    <DefaultValue(True), Bindable(True)>
    Public Property Checked As Boolean
        Get
            Return DateTimePicker1.Checked
        End Get
        Set(ByVal value As Boolean)
            ' Repaint because DrawContent fills the checkbox from this value.
            DateTimePicker1.Checked = value
            Invalidate()
        End Set
    End Property

    <DefaultValue(""), Localizable(True), RefreshProperties(RefreshProperties.Repaint)>
    Public Property CustomFormat As String
        Get
            Return DateTimePicker1.CustomFormat
        End Get
        Set(ByVal value As String)
            ' The format is stored on the inner picker first, so FormatChanged handlers already
            ' see the new text when the event fires.
            DateTimePicker1.CustomFormat = value

            RaiseEvent FormatChanged(Me, EventArgs.Empty)

            Invalidate()
        End Set
    End Property

    <DefaultValue(LeftRightAlignment.Left), Localizable(True)>
    Public Property DropDownAlign As LeftRightAlignment
        Get
            Return DateTimePicker1.DropDownAlign
        End Get
        Set(ByVal value As LeftRightAlignment)
            DateTimePicker1.DropDownAlign = value
            Invalidate()
        End Set
    End Property

    <DefaultValue(DateTimePickerFormat.Long), RefreshProperties(RefreshProperties.Repaint)>
    Public Property Format As DateTimePickerFormat
        Get
            Return DateTimePicker1.Format
        End Get
        Set(ByVal value As DateTimePickerFormat)
            DateTimePicker1.Format = value
            Invalidate()
        End Set
    End Property

    Public Property MaxDate As DateTime
        Get
            Return DateTimePicker1.MaxDate
        End Get
        Set(ByVal value As DateTime)
            DateTimePicker1.MaxDate = value
            Invalidate()
        End Set
    End Property

    Public Shared ReadOnly Property MaximumDateTime As DateTime
        Get
            ' Uses the current culture calendar's upper bound unless its year runs past the
            ' DateTimePicker limit; only the years are compared.
            Dim maxSupported As DateTime = CultureInfo.CurrentCulture.Calendar.MaxSupportedDateTime
            If maxSupported.Year > DateTimePicker.MaxDateTime.Year Then
                Return DateTimePicker.MaxDateTime
            End If

            Return maxSupported
        End Get
    End Property

    Public Property MinDate As DateTime
        Get
            Return DateTimePicker1.MinDate
        End Get
        Set(ByVal value As DateTime)
            DateTimePicker1.MinDate = value
            Invalidate()
        End Set
    End Property

    Public Shared ReadOnly Property MinimumDateTime As DateTime
        Get
            ' Culture calendars reaching back before year 1753, such as the Gregorian calendar
            ' starting in year 1, are clamped up to the fixed floor built on the next line.
            Dim minSupported As DateTime = CultureInfo.CurrentCulture.Calendar.MinSupportedDateTime
            If minSupported.Year < 1753 Then
                Return New DateTime(1753, 1, 1)
            End If
            Return minSupported
        End Get
    End Property

    <DefaultValue(False)>
    Public Property ShowCheckBox As Boolean
        Get
            Return DateTimePicker1.ShowCheckBox
        End Get
        Set(ByVal value As Boolean)
            DateTimePicker1.ShowCheckBox = value
            Invalidate()
        End Set
    End Property

    <RefreshProperties(RefreshProperties.All)>
    Public Property Value As DateTime
        Get
            Return DateTimePicker1.Value
        End Get
        Set(ByVal value As DateTime)
            ' The inner picker's ValueChanged raises this control's, as for keys and calendar
            ' picks.
            DateTimePicker1.Value = value

            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        ' The base background is painted first; sibling images are then layered over it.
        MyBase.OnPaintBackground(e)

        If _useTransparentBackground Then
            Dim g = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.PixelOffsetMode = PixelOffsetMode.HighQuality
            g.CompositingQuality = CompositingQuality.GammaCorrected
            If Parent IsNot Nothing Then
                BackColor = Color.Transparent
                ' In WinForms a higher index in Parent.Controls is further back in z-order, so
                ' this loop walks from the rearmost sibling to the one just behind this control
                ' and paints them back to front.
                Dim ownIndex = Parent.Controls.IndexOf(Me)
                For index = Parent.Controls.Count - 1 _
                    To ownIndex + 1 Step -1
                    Dim sibling = Parent.Controls(index)
                    Dim siblingBounds As Rectangle = sibling.Bounds
                    If siblingBounds.IntersectsWith(Bounds) Then
                        If sibling.Visible Then
                            Dim siblingBitmap As New Bitmap(sibling.Width, sibling.Height, g)
                            sibling.DrawToBitmap(siblingBitmap, sibling.ClientRectangle)
                            ' Shifts the origin to the sibling's position relative to this
                            ' control, so a sibling at Left 50 under a control at Left 40 is drawn
                            ' 10 px in; the next translation but one undoes the shift.
                            g.TranslateTransform(sibling.Left - Left, sibling.Top - Top)
                            g.DrawImage(siblingBitmap, Point.Empty)
                            g.TranslateTransform(Left - sibling.Left, Top - sibling.Top)
                            siblingBitmap.Dispose()
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    Private _path As GraphicsPath

    ''' <summary>
    ''' Also sets _path in rounded mode, which DrawFocusBorder and the rounded ripple reuse, so it
    ''' must run before them on every paint.
    ''' </summary>
    Private Sub DrawBackground(ByVal g As Graphics, ByVal borderColorValue As Color, ByVal fillColor As Color)
        g.PixelOffsetMode = PixelOffsetMode.[Default]
        If Radius = 0 Then
            g.FillRectangle(New SolidBrush(fillColor), ClientRectangle)
            ' In square mode the border is drawn only while enabled and with a positive size.
            If BorderSize > 0 And Enabled Then
                PaintHelper.DrawBrushBorder(g, New SolidBrush(borderColorValue), ClientRectangle, _
                                            BorderSize)
            End If
        Else
            ' The rectangle is shrunk by one pixel so the anti-aliased right and bottom edges stay
            ' inside the client area; Radius is doubled because RoundRect receives a corner
            ' diameter.
            _path = _
            GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.FillPath(New SolidBrush(fillColor), _
                       _path)
            ' A border is always stroked in rounded mode, at least 1 px thick; with BorderSize 0
            ' it uses the fill color, which only smooths the curved edge.
            PaintHelper.DrawRoundedBorder(g, If(BorderSize > 0, borderColorValue, fillColor), _
                                          New Rectangle(0, 0, Width, Height), _radius, Math.Max(1, BorderSize))
        End If
    End Sub

    ''' <summary>
    ''' Renders a rounded border into a control-sized bitmap so it can serve as a texture clipped to
    ''' _path.
    ''' </summary>
    Private Function CreateBorderBitmap(ByVal color As Color, ByVal bounds As Rectangle, ByVal cornerRadius As Integer, ByVal thickness As Integer) As Bitmap
        Dim result = New Bitmap(Width, Height)
        Using g = Graphics.FromImage(result)
            g.SmoothingMode = SmoothingMode.AntiAlias
            PaintHelper.DrawRoundedBorder(g, color, bounds, cornerRadius, thickness)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' With a Graphics it draws straight onto it and returns Nothing; with Nothing it draws into a
    ''' new control-sized bitmap and returns it, and the caller must dispose that bitmap.
    ''' </summary>
    Private Function DrawRipple(ByVal target As Graphics) As Object
        Dim rippleWidth = Width
        Dim result = If(target Is Nothing, New Bitmap(rippleWidth, Height), Nothing)
        Dim g = If(target IsNot Nothing, target, Graphics.FromImage(result))
        g.SmoothingMode = SmoothingMode.AntiAlias
        For index = 0 To AnimationManager.GetAnimationCount() - 1
            Dim progress As Double = AnimationManager.GetProgress(index)
            Dim source As Point = AnimationManager.GetSource(index)
            ' Alpha fades as the ripple grows: progress 0.25 gives 101 - 25 = 76, and progress 1
            ' gives 1.
            Using rippleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101 - progress * 100), OnPressedColor))
                ' Diameter grows to twice the control width; at width 223 and progress 0.25, 0.25
                ' * 446 = 111.5, which CInt rounds to 112, centered on the click point.
                Dim rippleSize = CInt(progress * rippleWidth * 2)
                g.FillEllipse(rippleBrush, New Rectangle(CInt(source.X - rippleSize / 2), CInt(source.Y - rippleSize / 2), rippleSize, rippleSize))
            End Using
        Next
        ' Only the Graphics this method created is disposed; a caller's Graphics is left open.
        If target Is Nothing Then g.Dispose()
        Return result
    End Function

    Private Sub DrawFocusBorder(ByVal g As Graphics)
        If Radius = 0 Then
            ' The focus border follows the inner picker's focus, since OnGotFocus passes focus
            ' down to it, and it is skipped when disabled or when FocusedColor is Empty.
            If DateTimePicker1.Focused And Enabled And FocusedColor <> Color.Empty Then
                PaintHelper.DrawBrushBorder(g, New SolidBrush(FocusedColor), ClientRectangle, _
                                            3)
            End If
        Else
            If DateTimePicker1.Focused And Enabled And FocusedColor <> Color.Empty Then
                ' The 3 px border bitmap becomes a texture and is filled through the rounded
                ' _path, so only the border pixels inside the rounded shape appear.
                Using border = CreateBorderBitmap(FocusedColor, New Rectangle(0, 0, Width, Height), _radius, 3), focusBrush As New TextureBrush(border)
                    focusBrush.TranslateTransform(0, 0)
                    g.FillPath(focusBrush, _path)
                End Using
            End If
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim currentBorderColor As Color = BorderColor
        Dim currentBaseColor As Color = BaseColor
        Dim currentForeColor As Color = ForeColor

        If Not Animated Then
            ' Pressed also counts as hover, so DOWN first takes the hover colors and then scales
            ' the fill and border toward OnPressedColor; the text color keeps the hover value.
            If (MouseState = MouseState.DOWN Or MouseState = MouseState.HOVER) Then
                currentBaseColor = OnHoverBaseColor
                currentBorderColor = OnHoverBorderColor
                currentForeColor = OnHoverForeColor
            End If

            If MouseState = MouseState.DOWN Then
                currentBaseColor = _
                GraphicsHelper.GetColorScale(OnPressedDepth, currentBaseColor, OnPressedColor)
                currentBorderColor = _
                GraphicsHelper.GetColorScale(OnPressedDepth, currentBorderColor, OnPressedColor)
            End If
        Else
            ' The hover progress is multiplied by 100 and rounded, e.g. 0.35 becomes 35, and
            ' passed as the scale between each normal color and its hover counterpart.
            currentBaseColor = _
            GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100), BaseColor, OnHoverBaseColor)
            currentBorderColor = _
            GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100), BorderColor, OnHoverBorderColor)
            currentForeColor = _
            GraphicsHelper.GetColorScale(CInt(OnHoverAnimationManager.GetProgress() * 100), ForeColor, OnHoverForeColor)
        End If

        DrawBackground(g, currentBorderColor, currentBaseColor)
        DrawFocusBorder(g)

        If Radius = 0 Then
            ' Both hover and pressed states use the hover glyph when one has been built, otherwise
            ' the normal glyph.
            DrawContent(g, currentForeColor, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(_onHoverImage IsNot Nothing, _onHoverImage, _image), _image))

            ' In square mode the ripple is drawn straight onto the control with no clipping and no
            ' IsAnimating check.
            If Animated AndAlso OnPressedDepth <> 0 Then
                DrawRipple(g)
            End If

        Else
            DrawContent(g, currentForeColor, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(_onHoverImage IsNot Nothing, _onHoverImage, _image), _image))

            ' In rounded mode the ripple goes into a bitmap that fills _path as a texture, so it
            ' is clipped to the rounded shape.
            If Animated And OnPressedDepth <> 0 Then
                If AnimationManager.IsAnimating() Then
                    Using textureImage As Image = CType(DrawRipple(Nothing), Bitmap), rippleBrush As New TextureBrush(textureImage)
                        rippleBrush.TranslateTransform(0, 0)
                        g.FillPath(rippleBrush, _path)
                    End Using
                End If
            End If
        End If

        ' The disabled overlay goes last so it covers the background, text, arrow and icon; in
        ' rounded mode the path is rebuilt with the same geometry as in DrawBackground.
        If Not Enabled Then
            g.PixelOffsetMode = PixelOffsetMode.[Default]

            If _radius = 0 Then
                PaintHelper.FillBorderRectangle(g, ClientRectangle)
            Else
                _path = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                PaintHelper.FillAndOutlinePath(g, _path)
            End If
        End If

        MyBase.OnPaint(e)
    End Sub

    Private _imagePadding As Integer = 10
    Private _textPadding As Integer = 8
    ''' <summary>
    ''' With defaults, imageLeft = 10, textLeft = 8 + 0 - 3 = 5 and imageRight = 13 + 10 = 23; all
    ''' text, arrow, checkbox and icon positions are derived from these.
    ''' </summary>
    Private Sub DrawContent(ByVal g As Graphics, ByVal textColor As Color, ByVal glyph As Image)
        Dim imageLeft As Integer = _
        _imagePadding + _imageOffset
        Dim textLeft As Integer = _
        _textPadding + _textOffset - 3
        Dim imageRight As Integer = _
        _imageSize.Width + imageLeft
        PaintHelper.ApplyTextRenderingHint(g, TextRenderingHint)
        g.PixelOffsetMode = PixelOffsetMode.HighQuality

        ' An empty text skips only the text; the arrow and the icon or checkbox are still drawn.
        If DateTimePicker1.Text <> "" Then
            Using textBrush = New SolidBrush(textColor)
                Select Case _textAlign
                    Case HorizontalAlignment.Left
                        ' The text moves past the icon only when a glyph exists and the icon
                        ' shares the text's alignment; with both on the left and defaults, the
                        ' text starts at 13 + 10 + 5 = 28.
                        If glyph Is Nothing _
                        Or Not _imageAlign = _textAlign Then
                            PaintHelper.DrawCenteredText(g, DateTimePicker1.Text, Font, textColor, _
                                                         New Rectangle(textLeft, 0, Width, Height), StringAlignment.Near)
                        Else
                            PaintHelper.DrawCenteredText(g, DateTimePicker1.Text, Font, textColor, _
                                                         New Rectangle(_imageSize.Width + imageLeft + textLeft, 0, Width, Height), StringAlignment.Near)
                        End If
                    Case HorizontalAlignment.Center
                        If glyph Is Nothing _
                        Or Not _imageAlign = _textAlign Then
                            PaintHelper.DrawCenteredText(g, DateTimePicker1.Text, Font, textColor, _
                                                         ClientRectangle, StringAlignment.Center)
                        Else
                            Dim halfWidth = CInt(Width / 2)
                            Dim glyphWidth As Single = _imageSize.Width
                            Dim textSize As SizeF = g.MeasureString(Text, Font)
                            ' The icon and text are centered as one block: at width 223, with a 13
                            ' px icon and 100 px text, 112 - CInt(56.5) = 112 - 56 = 56; the icon
                            ' lands at 56 - CInt(2.5) = 54 and the text at 56 + 13 + 2 = 71. CInt
                            ' rounds halves to even.
                            Dim contentLeft = halfWidth - CInt(CInt(glyphWidth + textSize.Width) / 2)
                            PaintHelper.DrawImageInBounds(g, glyph, _imageSize, contentLeft - CInt(textLeft / 2), GetImageTop())
                            PaintHelper.DrawCenteredText(g, DateTimePicker1.Text, Font, textColor, _
                                                         New Rectangle(contentLeft + _imageSize.Width + CInt(textLeft / 2), 0, Width, Height), StringAlignment.Near)
                        End If

                    Case HorizontalAlignment.Right
                        If glyph Is Nothing _
                        Or Not _imageAlign = _textAlign Then
                            ' Right-aligned text is pulled in from the right edge by textLeft - 3,
                            ' which is 2 px with defaults, or by imageRight + textLeft - 3 = 25 px
                            ' when the icon is also on the right, so the text ends before the
                            ' icon.
                            PaintHelper.DrawCenteredText(g, DateTimePicker1.Text, Font, textColor, _
                                                         New Rectangle(0 - (textLeft - 3), 0, Width, Height), StringAlignment.Far)

                        Else
                            PaintHelper.DrawCenteredText(g, DateTimePicker1.Text, Font, textColor, _
                                                         New Rectangle(0 - (imageRight + textLeft - 3), 0, Width, Height), StringAlignment.Far)
                        End If
                End Select
            End Using
        End If

        Using arrowBrush = New SolidBrush(textColor)
            ' A small downward triangle near the right edge, centered on the height; at 223x30 its
            ' corners are (203,13), (214,13) and (208,19).
            g.FillPolygon(arrowBrush, New Point() {New Point(Width - 20, CInt(Height / 2 - 2)), New Point(Width - 9, CInt(Height / 2 - 2)), New Point(Width - 15, CInt(Height / 2 + 4))})
        End Using

        ' The checkbox takes the icon's place, so the glyph is not drawn while ShowCheckBox is on;
        ' its 11x11 box sits at imageLeft, one pixel below the icon row.
        If ShowCheckBox Then
            g.PixelOffsetMode = PixelOffsetMode.[Default]
            Using boxPen = New Pen(textColor)
                Dim boxBounds = New Rectangle(imageLeft, GetImageTop() + 1, 11, 11)
                g.DrawRectangle(boxPen, boxBounds)
            End Using

            ' The check mark is an 8x8 square inset 2 px from the box's left edge and 2 px below
            ' its top.
            If Checked Then
                Using checkBrush = New SolidBrush(textColor)
                    Dim checkBounds = New Rectangle(imageLeft + 2, GetImageTop() + 3, 8, 8)
                    g.FillRectangle(checkBrush, checkBounds)
                End Using
            End If
        Else
            If glyph IsNot Nothing Then
                Select Case _imageAlign
                    Case HorizontalAlignment.Center
                        PaintHelper.DrawImageInBounds(g, glyph, _imageSize, GetImageCenterX(), GetImageTop())
                    Case HorizontalAlignment.Left
                        PaintHelper.DrawImageInBounds(g, glyph, _imageSize, imageLeft, GetImageTop())
                    Case HorizontalAlignment.Right
                        PaintHelper.DrawImageInBounds(g, glyph, _imageSize, Width - imageRight, GetImageTop())
                End Select
            End If
        End If

    End Sub

    Private Function GetImageCenterX() As Integer
        ' Left edge that centers the 13 px glyph box: at width 223, CInt(111.5) = 112 minus
        ' CInt(6.5) = 6 gives 106.
        Return CInt(Width / 2) - CInt(_imageSize.Width / 2)
    End Function

    Private Function GetImageTop() As Integer
        ' Top edge of the glyph box, raised by one pixel: at height 30, 15 - CInt(6.5) - 1 = 15 -
        ' 6 - 1 = 8.
        Return CInt(Height / 2) - CInt(_imageSize.Height / 2) - 1
    End Function

    ''' <summary>
    ''' The focus border depends on the inner picker's focus, so its focus changes must repaint this
    ''' control.
    ''' </summary>
    Private Sub DateTimePicker1_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles DateTimePicker1.GotFocus
        Invalidate()
    End Sub

    Private Sub DateTimePicker1_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles DateTimePicker1.LostFocus
        Invalidate()
    End Sub

    Private Sub DateTimePicker1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DateTimePicker1.KeyDown
        ' Space is swallowed and replaced by the keystrokes in FontFamilyResources entry 3322, the
        ' same sequence OnClick sends to the inner picker.
        If e.KeyCode = Keys.Space Then
            e.SuppressKeyPress = True
            SendKeys.Send(FontFamilyResources.GetString(3322))
        End If
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        If ShowCheckBox Then
            ' With the checkbox shown, a click within the left 30 px toggles Checked and returns
            ' at once, so the calendar does not open and the base Click event is not raised; the
            ' box itself spans x = 10 to 21 with defaults.
            If _mouseX <= 30 Then
                If Checked = False Then
                    Checked = True
                    Return
                End If
                Checked = False
                Return
            End If
        End If

        ' The inner picker is selected first so the keystrokes sent next reach it rather than this
        ' control.
        DateTimePicker1.Select()
        SendKeys.Send(FontFamilyResources.GetString(3322))
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnGotFocus(e As EventArgs)
        ' Focus is handed to the inner picker so keyboard input reaches it and DrawFocusBorder
        ' sees it as focused.
        DateTimePicker1.Focus()
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        ' The inner picker sits just past the right edge, out of view, while keeping this
        ' control's height; only the custom face is seen, and the picker still receives focus,
        ' keys and the calendar drop-down.
        DateTimePicker1.Left = Width
        DateTimePicker1.Top = 0
        DateTimePicker1.Height = Height
        Invalidate()
        MyBase.OnResize(e)
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        ' The check keeps the inner picker from being added a second time when the handle is
        ' created again.
        If Not Controls.Contains(DateTimePicker1) Then
            Controls.Add(DateTimePicker1)
        End If
    End Sub

    ''' <summary>
    ''' The relayed event carries this control as sender and fresh empty arguments, and the repaint
    ''' refreshes the displayed text.
    ''' </summary>
    Private Sub DateTimePicker1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DateTimePicker1.ValueChanged
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
        Invalidate()
    End Sub

    Public Sub New()
        ' SupportsTransparentBackColor is needed for the Radius setter and OnPaintBackground to
        ' assign Color.Transparent, and UserPaint with double buffering lets OnPaint draw the
        ' whole face without flicker.
        SetStyle(ControlStyles.UserPaint Or
                 ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True

        InitializeAnimations()
        InitializeComponent()

        ' Defaults are written to the fields directly, which skips the per-property repaints
        ' during construction.
        _baseColor = Color.White
        _onHoverBaseColor = Color.White
        _borderColor = Color.Silver
        _onHoverBorderColor = PaintHelper.AccentColors.PrimaryAccent
        _borderSize = 2
        _focusedColor = PaintHelper.AccentColors.PrimaryAccent
        _onHoverForeColor = PaintHelper.AccentColors.PrimaryAccent

        Font = PaintHelper.DefaultFont
        ' Set through the property so the normal glyph gets built.
        ForeColor = Color.Black
        Size = New Size(223, 30)

        ' Places the inner picker for the initial 223x30 size before any real resize event
        ' arrives.
        OnResize(Nothing)
        ControlInitializer.Initialize()
    End Sub
End Class
End Namespace
