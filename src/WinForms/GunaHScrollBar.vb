' Draws and drives a custom scroll bar for either orientation, where mouse, wheel and keyboard
' input all end up in one integer value between Minimum and Maximum. SetupBarVariables turns the
' control size, the range and ThumbSize into a thumb rectangle and pixel limits. GetThumbPosition
' maps the value to a pixel offset, and the drag code maps the thumb's pixels back to a value.
' Pressing the track pages by LargeChange, and a hold timer keeps paging until the thumb reaches
' the pointer. Value changes from the Value setter, dragging and track paging go through OnScroll,
' which raises ValueChanged and Scroll, and painting reads the hover and pressed flags that the
' input handlers set.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.Lib
Imports Singletons

Namespace WinForms
<DefaultEvent("Scroll"), DefaultProperty("Value")>
Public Class GunaHScrollBar
    Inherits Control
    ''' <summary>
    ''' The public parameterless constructor always builds a horizontal bar.
    ''' </summary>
    Public Sub New()
        Me.New(ScrollOrientation.HorizontalScroll)
    End Sub

    ''' <summary>
    ''' Builds the bar for the orientation given (GunaVScrollBar passes the vertical one).
    ''' </summary>
    Protected Sub New(ByVal orientation As ScrollOrientation)
        ' UserPaint with OptimizedDoubleBuffer lets OnPaint draw everything itself without
        ' flicker, and SupportsTransparentBackColor must be set before the Transparent BackColor
        ' below is assigned.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer, True)
        ' This must run before SetupBarVariables so that the layout of this orientation is built.
        barOrientation = orientation
        ' The default 200 by 10 size gives a 30-pixel thumb, because the ThumbSize floor beats 10
        ' * 200 / 100 = 20, and leaves it 170 pixels of travel.
        Width = 200
        Height = 10
        SetupBarVariables()
        BackColor = Color.Transparent
        ' StartHoldTimer replaces this interval as soon as paging starts: 600 ms before the first
        ' repeat, then 10 ms.
        timerContinuousScroll.Interval = 20
        AddHandler timerContinuousScroll.Tick, AddressOf ContinuousScrollTimer_Tick
        SetupBarVariables()
    End Sub

    ''' <summary>
    ''' Raised only from OnScroll, which rewrites the event type so that each scroll gesture starts
    ''' with First.
    ''' </summary>
    Public Event Scroll As ScrollEventHandler

    ''' <summary>
    ''' Font, Text and ForeColor are hidden from the designer and from IntelliSense, and no drawing
    ''' code in this class reads these shadowing auto-properties.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property Font As Font

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property Text As String

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property ForeColor As Color

    ''' <summary>
    ''' Per orientation, these flags say whether the next Scroll event is turned into First; an
    ''' EndScroll sets them back to True.
    ''' </summary>
    Private firstVerticalScroll As Boolean = True
    Private firstHorizontalScroll As Boolean = True
    Private barOrientation As ScrollOrientation = ScrollOrientation.VerticalScroll

    ''' <summary>
    ''' The Value setter calls this with oldValue -1, and since Minimum is never negative, -1 never
    ''' equals the new value, so those calls always raise ValueChanged.
    ''' </summary>
    Private Sub OnScroll(eventType As ScrollEventType, oldValue As Integer, newValue As Integer, orientation As ScrollOrientation)
        If oldValue <> newValue Then
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End If
        ' ScrollEvent is the hidden delegate field behind the Scroll event, so with no listeners
        ' the First/EndScroll bookkeeping below is skipped as well.
        If ScrollEvent IsNot Nothing Then

            If orientation = ScrollOrientation.HorizontalScroll Then
                ' The first event after the bar is built or after an EndScroll is raised as First;
                ' the ones after it keep their own type until the next EndScroll.
                If eventType <> ScrollEventType.EndScroll AndAlso firstHorizontalScroll Then
                    eventType = ScrollEventType.First
                    firstHorizontalScroll = False
                ElseIf Not firstHorizontalScroll AndAlso eventType = ScrollEventType.EndScroll Then
                    firstHorizontalScroll = True
                End If
            Else
                If eventType <> ScrollEventType.EndScroll AndAlso firstVerticalScroll Then
                    eventType = ScrollEventType.First
                    firstVerticalScroll = False
                ElseIf Not firstVerticalScroll AndAlso eventType = ScrollEventType.EndScroll Then
                    firstVerticalScroll = True
                End If
            End If

            RaiseEvent Scroll(Me, New ScrollEventArgs(eventType, oldValue, newValue, orientation))
        End If
    End Sub
    ''' <summary>
    ''' The number of steps a single wheel notch splits the whole range into.
    ''' </summary>
    Private _mouseWheelBarPartitions As Integer = 10
    <DefaultValue(10)>
    Public Property MouseWheelBarPartitions As Integer
        Get
            Return _mouseWheelBarPartitions
        End Get
        Set(ByVal value As Integer)
            ' Zero and negatives are refused because OnMouseWheel divides the range by this value.
            If value > 0 Then
                _mouseWheelBarPartitions = value
            Else
                Throw New ArgumentOutOfRangeException("MouseWheelBarPartitions", "Scroll parts must be > 0")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The thickness in pixels of the painted track and thumb; the control may be thicker, and the
    ''' drawing centres this strip in it.
    ''' </summary>
    Private _scrollbarSize As Integer = 10
    <DefaultValue(10)>
    Public Property ScrollbarSize As Integer
        Get
            Return _scrollbarSize
        End Get
        Set(value As Integer)
            _scrollbarSize = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When set, a Value change from the wheel or keyboard paints the thumb in the hover color for
    ''' one second.
    ''' </summary>
    <DefaultValue(False)> Public Property HighlightOnWheel As Boolean

    ''' <summary>
    ''' The lower bound; the setter ignores negative values and any value that is not below Maximum.
    ''' </summary>
    Private barMinimum As Integer
    <DefaultValue(0)>
    Public Property Minimum As Integer
        Get
            Return barMinimum
        End Get
        Set(ByVal value As Integer)
            If (barMinimum = value) Then
                Return
            End If
            If ((value < 0) OrElse (value >= barMaximum)) Then
                Return
            End If
            barMinimum = value
            ' Raising the minimum above the current value moves barValue directly, so this shift
            ' raises no ValueChanged or Scroll event.
            If (barValue < value) Then
                barValue = value
            End If
            ' Keeps LargeChange within the range: for example, Minimum 95 with Maximum 100 cuts a
            ' LargeChange of 10 down to 5.
            If (Me.LargeChange > (barMaximum - barMinimum)) Then
                Me.LargeChange = (barMaximum - barMinimum)
            End If
            ' The thumb length depends on LargeChange, so the layout is rebuilt before the thumb
            ' is placed.
            SetupBarVariables()
            If (barValue < value) Then
                suppressWheelHighlight = True
                Me.Value = value
                Return
            End If
            SetupThumbPosition(GetThumbPosition())
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The upper bound; values below 1 or not above Minimum are ignored, which also keeps the
    ''' divisor in CalculateThumbSize above zero.
    ''' </summary>
    Private barMaximum As Integer = 100
    Public Property Maximum As Integer
        Get
            Return barMaximum
        End Get
        Set(ByVal value As Integer)
            If (value = barMaximum) Then
                Return
            End If
            If (value < 1) Then
                Return
            End If
            If (value <= barMinimum) Then
                Return
            End If
            barMaximum = value
            ' Shrinking the range first shrinks LargeChange: Maximum 5 with Minimum 0 makes it 5,
            ' which its setter accepts because 5 is at least 2 and at least SmallChange.
            If (Me.LargeChange > (barMaximum - barMinimum)) Then
                Me.LargeChange = (barMaximum - barMinimum)
            End If
            SetupBarVariables()
            ' A value beyond the new maximum is moved through the Value setter so that listeners
            ' hear of it, and suppressWheelHighlight keeps this move from lighting the thumb.
            If (barValue > value) Then
                suppressWheelHighlight = True
                Me.Value = barMaximum
                Return
            End If
            SetupThumbPosition(GetThumbPosition())
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The arrow-key step; a value that is below 1 or not strictly below LargeChange is ignored.
    ''' </summary>
    Private barSmallChange As Integer = 1
    <DefaultValue(1)>
    Public Property SmallChange As Integer
        Get
            Return barSmallChange
        End Get
        Set(ByVal value As Integer)
            If (value = Me.SmallChange) Then
                Return
            End If
            If (value < 1) Then
                Return
            End If
            If (value >= Me.LargeChange) Then
                Return
            End If
            barSmallChange = value
            SetupBarVariables()
        End Set
    End Property
    ''' <summary>
    ''' The step for PageUp, PageDown and track presses, and the numerator of the thumb length in
    ''' CalculateThumbSize.
    ''' </summary>
    Private barLargeChange As Integer = 10
    <DefaultValue(5)>
    Public Property LargeChange As Integer
        Get
            Return barLargeChange
        End Get
        Set(ByVal value As Integer)
            If (value = Me.LargeChange) Then
                Return
            End If
            ' The new value must be at least SmallChange and at least 2; a value larger than the
            ' range is cut down to the range rather than ignored.
            If (value < Me.SmallChange) Then
                Return
            End If
            If (value < 2) Then
                Return
            End If
            If (value > (Me.Maximum - Me.Minimum)) Then
                barLargeChange = (Me.Maximum - Me.Minimum)
            Else
                barLargeChange = value
            End If
            SetupBarVariables()
        End Set
    End Property

    ''' <summary>
    ''' Raised from OnScroll whenever the old and new values differ, whether or not Scroll has
    ''' listeners.
    ''' </summary>
    Public Event ValueChanged As ScrollValueChangedDelegate
    Public Delegate Sub ScrollValueChangedDelegate(sender As Object, e As EventArgs)
    Private barValue As Integer
    <DefaultValue(0)>
    Public Property Value As Integer
        Get
            Return barValue
        End Get
        Set(ByVal value As Integer)
            If (barValue = value) Then
                Return
            End If
            ' Out-of-range values are ignored, not clamped: with Value 95 and Maximum 100, a wheel
            ' step of 10 asks for 105, which is dropped, so the value stays at 95.
            If (value < Me.Minimum) Then
                Return
            End If
            If (value > Me.Maximum) Then
                Return
            End If
            ' The value is stored first, then the thumb moves, then Scroll is raised as
            ' ThumbPosition, which OnScroll may turn into First.
            barValue = value
            SetupThumbPosition(GetThumbPosition())
            OnScroll(ScrollEventType.ThumbPosition, -1, value, barOrientation)

            ' Only the Minimum and Maximum setters raise suppressWheelHighlight. Wheel and
            ' keyboard changes therefore start the one-second highlight, and the flag is cleared
            ' again after one suppressed pass.
            If Not suppressWheelHighlight AndAlso HighlightOnWheel Then
                If Not isHovered Then
                    isHovered = True
                End If

                ' The hover timer is created on first use, and switching it off and on restarts
                ' the one-second countdown, so a run of wheel notches keeps the thumb lit.
                If hoverTimer Is Nothing Then
                    hoverTimer = New Timer()
                    hoverTimer.Interval = 1000
                    AddHandler hoverTimer.Tick, AddressOf ThumbHoverTimer_Tick
                    hoverTimer.Enabled = True
                Else
                    hoverTimer.Enabled = False
                    hoverTimer.Enabled = True
                End If
            Else
                suppressWheelHighlight = False
            End If
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Ends the wheel or keyboard highlight one second after the last change, then stops its own
    ''' timer.
    ''' </summary>
    Private Sub ThumbHoverTimer_Tick(sender As Object, e As EventArgs)
        isHovered = False
        Invalidate()
        hoverTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' Returns True when the point, in client coordinates, lies on the thumb.
    ''' </summary>
    Public Function HitTest(point As Point) As Boolean
        Return thumbRect.Contains(point)
    End Function

    <System.Security.SecuritySafeCritical>
    Public Sub BeginUpdate()
        ' Sends a message to the control's own window with a False flag, and sets isUpdating so
        ' that SetupBarVariables skips all layout work until EndUpdate.
        WinApi.SendMessage(Handle, 11, False, 0)
        isUpdating = True
    End Sub

    <System.Security.SecuritySafeCritical>
    Public Sub EndUpdate()
        ' Sends the same message with True and clears isUpdating, then rebuilds the layout,
        ' because range or size changes made in between were not laid out.
        WinApi.SendMessage(Handle, 11, True, 0)
        isUpdating = False
        SetupBarVariables()
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaintBackground(e As System.Windows.Forms.PaintEventArgs)
        Try
            ' An opaque BackColor is cleared directly, and any other alpha goes to the base class
            ' so the background behind the control shows through; exceptions while painting are
            ' swallowed, and Update is called instead.
            Dim back As Color = BackColor
            If back.A = 255 Then
                e.Graphics.Clear(back)
            Else
                MyBase.OnPaintBackground(e)
            End If
        Catch ex As Exception
            Update()
        End Try
    End Sub

    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        Try
            ' The background is repainted here only when AllPaintingInWmPaint is set, and this
            ' constructor does not set that style.
            If GetStyle(ControlStyles.AllPaintingInWmPaint) Then
                OnPaintBackground(e)
            End If
            OnPaintForeground(e)
        Catch ex As Exception
            Update()
        End Try
    End Sub

    ''' <summary>
    ''' The defaults give a mid-gray thumb that turns darker when hovered and darker still when
    ''' pressed, on a near-white track.
    ''' </summary>
    Private _thumbHoverColor As Color = Color.FromArgb(209, 209, 209)
    Private _thumbColor As Color = Color.FromArgb(221, 221, 221)
    Private _thumbPressedColor As Color = Color.FromArgb(159, 159, 159)
    Private _scrollIdleColor As Color = Color.FromArgb(239, 239, 242)

    Public Property ThumbHoverColor As Color
        Get
            Return _thumbHoverColor
        End Get
        Set(ByVal value As Color)
            _thumbHoverColor = value
            Invalidate()
        End Set
    End Property
    Public Property ThumbColor As Color
        Get
            Return _thumbColor
        End Get
        Set(ByVal value As Color)
            _thumbColor = value
            Invalidate()
        End Set
    End Property
    Public Property ThumbPressedColor As Color
        Get
            Return _thumbPressedColor
        End Get
        Set(ByVal value As Color)
            _thumbPressedColor = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The corner radius of both track and thumb: 0 switches the drawing to plain rectangles, and
    ''' any other value is doubled before it is passed to GraphicsHelper.RoundRect.
    ''' </summary>
    Private _thumbRadius As Integer = 4
    <DefaultValue(4)>
    Public Property Radius As Integer
        Get
            Return _thumbRadius
        End Get
        Set(value As Integer)
            _thumbRadius = value

            If value > 0 And BackColor = Color.Transparent Then
                BackColor = Color.Transparent
            End If
            Invalidate()
        End Set
    End Property
    Public Property ScrollIdleColor As Color
        Get
            Return _scrollIdleColor
        End Get
        Set(ByVal value As Color)
            _scrollIdleColor = value
            Invalidate()
        End Set
    End Property

    Protected Overridable Sub OnPaintForeground(e As PaintEventArgs)
        Dim thumbPaintColor As Color
        ' The hover and pressed colors also need focus, so an unfocused bar always draws
        ' ThumbColor; the key handlers set both flags, so holding a key shows the pressed color.
        If isHovered AndAlso Not isPressed AndAlso Focused Then
            thumbPaintColor = ThumbHoverColor
        ElseIf isHovered AndAlso isPressed AndAlso Focused Then
            thumbPaintColor = ThumbPressedColor
        Else
            thumbPaintColor = ThumbColor
        End If
        DrawScrollBar(e.Graphics, _scrollIdleColor, thumbPaintColor)
    End Sub

    ''' <summary>
    ''' Paints the track first and the thumb over it, each with its own brush disposed in a Finally
    ''' block. Horizontal shapes are centred across the height: Height 16 with ScrollbarSize 10 puts
    ''' the strip at y = 3.
    ''' </summary>
    Private Sub DrawScrollBar(g As Graphics, trackColor As Color, barColor As Color)

        Dim barBrush As New SolidBrush(trackColor)
        Try
            If barOrientation = ScrollOrientation.VerticalScroll Then
                ' The vertical track is centred horizontally and ends at barEnd.
                FillVerticalPart(g, barBrush, New Rectangle(CInt(Width / 2 - _scrollbarSize / 2), 0, _scrollbarSize, barEnd), trackColor)
            ElseIf _thumbRadius <> 0 Then
                g.SmoothingMode = SmoothingMode.HighQuality
                ' The rounded path is one pixel narrower and shorter than the strip so that its
                ' outline stays inside the control.
                Dim path = GraphicsHelper.RoundRect(New Rectangle(0, CInt(Me.Height / 2 - _scrollbarSize / 2), Me.Width - 1, _scrollbarSize - 1), _thumbRadius * 2)
                g.FillPath(barBrush, path)
                PaintHelper.DrawAlphaPathOutline(g, path, 100, trackColor, 1)
            Else
                g.FillRectangle(barBrush, New Rectangle(0, CInt(Height / 2 - _scrollbarSize / 2), Width, _scrollbarSize))
            End If
        Finally
            If barBrush IsNot Nothing Then
                barBrush.Dispose()
            End If
        End Try

        Dim thumbBrush As New SolidBrush(barColor)
        Try
            If barOrientation = ScrollOrientation.VerticalScroll Then
                ' Only the thumb's position and length along the bar come from thumbRect; its
                ' thickness is always ScrollbarSize.
                FillVerticalPart(g, thumbBrush, New Rectangle(CInt(Width / 2 - _scrollbarSize / 2), thumbRect.Y, _scrollbarSize, thumbRect.Height), barColor)
            ElseIf _thumbRadius <> 0 Then
                Dim path = GraphicsHelper.RoundRect(New Rectangle(thumbRect.X, CInt(Me.Height / 2 - _scrollbarSize / 2), thumbRect.Width - 1, _scrollbarSize - 1), _thumbRadius * 2)
                g.FillPath(thumbBrush, path)
                PaintHelper.DrawAlphaPathOutline(g, path, 100, barColor, 1)
            Else
                g.FillRectangle(thumbBrush,
                                    New Rectangle(thumbRect.X, CInt(Height / 2 - _scrollbarSize / 2), thumbRect.Width, _scrollbarSize))
            End If
        Finally
            If thumbBrush IsNot Nothing Then
                thumbBrush.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the vertical track or thumb as the horizontal ones are filled: rounded with an outline,
    ''' or a plain rectangle when the radius is 0.
    ''' </summary>
    Private Sub FillVerticalPart(g As Graphics, brush As Brush, part As Rectangle, outline As Color)
        If _thumbRadius <> 0 Then
            g.SmoothingMode = SmoothingMode.HighQuality
            ' As in the horizontal case, the path is one pixel smaller than the part so that the
            ' outline fits.
            Dim path = GraphicsHelper.RoundRect(New Rectangle(part.X, part.Y, part.Width - 1, part.Height - 1), _thumbRadius * 2)
            g.FillPath(brush, path)
            PaintHelper.DrawAlphaPathOutline(g, path, 100, outline, 1)
        Else
            g.FillRectangle(brush, part)
        End If
    End Sub

    Protected Overrides Sub OnGotFocus(e As EventArgs)
        ' Focus changes repaint because the thumb color depends on Focused.
        Invalidate()
        MyBase.OnGotFocus(e)
    End Sub
    Protected Overrides Sub OnLostFocus(e As EventArgs)
        ' Losing focus clears hover and pressed so that the thumb does not stay highlighted.
        isHovered = False
        isPressed = False
        Invalidate()
        MyBase.OnLostFocus(e)
    End Sub
    Protected Overrides Sub OnEnter(e As EventArgs)
        Invalidate()
        MyBase.OnEnter(e)
    End Sub
    Protected Overrides Sub OnLeave(e As EventArgs)
        isHovered = False
        isPressed = False
        Invalidate()
        MyBase.OnLeave(e)
    End Sub
    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        MyBase.OnMouseWheel(e)

        ' One notch (Delta 120) moves by range divided by partitions: range 100 with 10 partitions
        ' gives 10, and Delta -120 gives -10. CInt rounds halves to even, so range 15 gives 1.5,
        ' which becomes 2.
        Dim scrollCount As Integer = CInt(e.Delta / 120 * (Maximum - Minimum) / MouseWheelBarPartitions)
        If barOrientation = ScrollOrientation.VerticalScroll Then
            ' A vertical bar subtracts and a horizontal one adds, and a step that would pass an
            ' end is dropped by the Value setter.
            Value -= scrollCount
        Else
            Value += scrollCount
        End If
    End Sub


    ''' <summary>
    ''' Input state shared by the mouse, key and paint code; mouseDownPosition holds the pointer
    ''' coordinate along the bar at the last press.
    ''' </summary>
    Private isPressed As Boolean
    Private isHovered As Boolean
    Private scrollbarDragging As Boolean
    Private mouseDownPosition As Integer

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            isPressed = True
            Invalidate()
        End If
        MyBase.OnMouseDown(e)
        ' Taking focus lets the arrow and page keys reach ProcessDialogKey and lets the focused
        ' colors apply.
        Focus()

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim pointCoord As Point = e.Location
            If thumbRect.Contains(pointCoord) Then
                scrollbarDragging = True
                ' The grab offset inside the thumb is kept so that the thumb does not jump to
                ' centre itself under the pointer during the drag.
                thumbMousePosition = If(barOrientation = ScrollOrientation.VerticalScroll, pointCoord.Y - thumbRect.Top, pointCoord.X - thumbRect.Left)
                Invalidate(thumbRect)
                Return
            End If

            ' A press on the track records which side of the thumb was hit, then pages once
            ' straight away; PerformScrollAndUpdate then starts the hold timer.
            mouseDownPosition = If(barOrientation = ScrollOrientation.VerticalScroll, pointCoord.Y, pointCoord.X)
            If mouseDownPosition < (If(barOrientation = ScrollOrientation.VerticalScroll, thumbRect.Top, thumbRect.Left)) Then
                trackBeforeThumbPressed = True
            Else
                trackAfterThumbPressed = True
            End If

            PerformScrollAndUpdate(True)
            Return

        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right press only records the position and does not scroll.
            mouseDownPosition = If(barOrientation = ScrollOrientation.VerticalScroll,
                e.Y,
                e.X)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        ' Mouse up ends whichever left-button gesture is running: a drag ends with EndScroll,
        ' which also lets the next gesture start with First again, and track paging stops its
        ' timer.
        isPressed = False
        MyBase.OnMouseUp(e)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If scrollbarDragging Then
                scrollbarDragging = False
                OnScroll(ScrollEventType.EndScroll, -1, barValue, barOrientation)
            ElseIf trackBeforeThumbPressed Then
                trackBeforeThumbPressed = False
                StopTimer()
            ElseIf trackAfterThumbPressed Then
                trackAfterThumbPressed = False
                StopTimer()
            End If
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        isHovered = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub
    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        isHovered = False
        Invalidate()
        MyBase.OnMouseLeave(e)
        ' Leaving the control stops track paging even while the button is still down.
        ContinuousScrollStop()
    End Sub
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If scrollbarDragging Then
                Dim lastValue As Integer = Me.barValue
                Dim dragPosition As Integer = If(barOrientation <> ScrollOrientation.VerticalScroll, e.Location.X, e.Location.Y)

                Dim thumbLength As Integer = If(barOrientation = ScrollOrientation.VerticalScroll, thumbHeight, thumbWidth)
                ' Moving the pointer to within the grab offset of the start pins the thumb to its
                ' first position and the value to Minimum; the far end pins it to Maximum in the
                ' same way.
                If dragPosition <= thumbTopLimit + thumbMousePosition Then
                    SetupThumbPosition(thumbTopLimit)
                    barValue = Minimum
                    Invalidate()
                ElseIf dragPosition >= thumbBottomLimit + thumbMousePosition Then
                    SetupThumbPosition(thumbBottomLimit)
                    barValue = Maximum
                    Invalidate()
                Else
                    ' Between the ends the thumb follows the pointer and the value is read back
                    ' from its position: with a 30-pixel thumb on a 200-pixel bar, a left edge at
                    ' 85 gives 85 / 170 = 0.5, so the range 0 to 100 yields 50.
                    SetupThumbPosition(dragPosition - thumbMousePosition)
                    Dim thumbTravel, thumbPos As Integer
                    thumbTravel = barEnd - thumbLength
                    If barOrientation = ScrollOrientation.VerticalScroll Then
                        thumbPos = thumbRect.Top
                    Else
                        thumbPos = thumbRect.Left
                    End If
                    Dim thumbPercent As Single = If(thumbTravel = 0, 0F, thumbPos / CSng(thumbTravel))
                    ' barValue is set directly here, bypassing the Value setter, so no wheel
                    ' highlight runs; ThumbTrack is raised only when the value actually changed.
                    barValue = CInt(thumbPercent * (Maximum - Minimum) + Minimum)
                End If

                If lastValue <> barValue Then
                    OnScroll(ScrollEventType.ThumbTrack, lastValue, barValue, barOrientation)
                    Me.Invalidate()
                End If
            End If
        Else
            ' Without the left button, moving outside stops paging, and moving inside only
            ' repaints.
            If Not ClientRectangle.Contains(e.Location) Then
                ContinuousScrollStop()
                Return
            End If
            If e.Button = Windows.Forms.MouseButtons.None Then
                If thumbRect.Contains(e.Location) Then
                    Invalidate(thumbRect)
                    Return
                End If
                If ClientRectangle.Contains(e.Location) Then
                    Invalidate()
                End If
            End If
        End If
    End Sub
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' While any key is held the thumb shows the pressed color, and releasing the key clears
        ' it.
        isHovered = True
        isPressed = True
        Invalidate()
        MyBase.OnKeyDown(e)
    End Sub
    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        isHovered = False
        isPressed = False
        Invalidate()
        MyBase.OnKeyUp(e)
    End Sub
    Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, widthValue As Integer, heightValue As Integer, specified As BoundsSpecified)
        MyBase.SetBoundsCore(x, y, widthValue, heightValue, specified)
        ' Bounds changes made before the handle exists are left to OnSizeChanged, which rebuilds
        ' the layout in any case.
        If IsHandleCreated Then
            SetupBarVariables()
        End If
    End Sub
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
        SetupBarVariables()
    End Sub
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' The arrow keys along the bar step by SmallChange through the Value setter, so a step
        ' past an end is ignored rather than clamped; PageUp, PageDown, Home and End clamp to the
        ' range. Returning True keeps the form from using these keys to move focus.
        Dim decreaseKey As Keys = Keys.Up
        Dim increaseKey As Keys = Keys.Down
        If barOrientation = ScrollOrientation.HorizontalScroll Then
            decreaseKey = Keys.Left
            increaseKey = Keys.Right
        End If
        If keyData = decreaseKey Then
            Me.Value -= Me.SmallChange
            Return True
        End If
        If keyData = increaseKey Then
            Me.Value += Me.SmallChange
            Return True
        End If
        If keyData = Keys.PageUp Then
            ' This is barValue minus LargeChange, but never below Minimum: a value of 4 with
            ' LargeChange 10 gives 0.
            Me.Value = GetChangeByScrollEvent(False, True)
            Return True
        End If
        If keyData = Keys.PageDown Then
            ' PageDown applies the same clamping rule by hand at the upper end.
            If (Me.barValue + Me.LargeChange) > Me.Maximum Then
                Me.Value = Me.Maximum
            Else
                Me.Value += Me.LargeChange
            End If
            Return True
        End If

        If keyData = Keys.Home Then
            Me.Value = Me.Minimum
            Return True
        End If

        If keyData = Keys.[End] Then
            Me.Value = Me.Maximum
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        MyBase.OnEnabledChanged(e)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Layout fields written by SetupBarVariables: barEnd is where the track ends along the bar,
    ''' and thumbTopLimit and thumbBottomLimit are the smallest and largest thumb offsets.
    ''' </summary>
    Private thumbWidth As Integer = 6
    Private thumbHeight As Integer
    Private barEnd, thumbBottomLimit, thumbTopLimit As Integer
    ''' <summary>
    ''' How far above the bottom the vertical track ends (GunaVScrollBar.OffsetY).
    ''' </summary>
    Protected barEndOffset As Integer
    Private barRect As Rectangle
    Private thumbRect As Rectangle
    ''' <summary>
    ''' Which side of the thumb was pressed; PerformScrollAndUpdate pages only toward that side.
    ''' </summary>
    Private trackBeforeThumbPressed As Boolean
    Private trackAfterThumbPressed As Boolean
    ''' <summary>
    ''' Set by the Minimum and Maximum setters just before they assign Value; the Value setter
    ''' clears it after skipping one highlight.
    ''' </summary>
    Private suppressWheelHighlight As Boolean
    Private thumbMousePosition As Integer

    ''' <summary>
    ''' Drives repeated paging while the track is held; each Tick calls PerformScrollAndUpdate.
    ''' </summary>
    Private timerContinuousScroll As New Timer()
    Private isUpdating As Boolean

    ''' <summary>
    ''' Rebuilds the thumb size, limits and position from the current size, range and ThumbSize, and
    ''' does nothing between BeginUpdate and EndUpdate. It must run after any change to these, or to
    ''' barEndOffset, because GetThumbPosition reads the limits stored here.
    ''' </summary>
    Protected Sub SetupBarVariables()
        If Not isUpdating Then

            If barOrientation = ScrollOrientation.VerticalScroll Then
                ' Across the bar the thumb takes the full control thickness, or 10 when that is
                ' zero.
                thumbWidth = If(Me.Width > 0, Me.Width, 10)
                thumbHeight = CalculateThumbSize()
                barRect = ClientRectangle
                barRect.Inflate(-1, -1)
                'Thumb Parameters
                thumbRect = New Rectangle(ClientRectangle.Left, ClientRectangle.Top, thumbWidth, thumbHeight)
                ' The grab offset resets to the middle of the thumb.
                thumbMousePosition = CInt(thumbRect.Height / 2)
                barEnd = ClientRectangle.Bottom - barEndOffset
                thumbBottomLimit = barEnd - thumbRect.Height
                thumbTopLimit = ClientRectangle.Top
            Else
                thumbHeight = If(Me.Height > 0, Me.Height, 10)
                thumbWidth = CalculateThumbSize()
                barRect = ClientRectangle
                barRect.Inflate(-1, -1)
                'Thumb Parameters
                thumbRect = New Rectangle(ClientRectangle.Left, ClientRectangle.Top, thumbWidth, thumbHeight)
                thumbMousePosition = CInt(thumbRect.Width / 2)
                ' With Width 200 and a 30-pixel thumb, barEnd is 200, thumbBottomLimit is 170 and
                ' thumbTopLimit is 0.
                barEnd = ClientRectangle.Right
                thumbBottomLimit = barEnd - thumbRect.Width
                thumbTopLimit = ClientRectangle.Left
            End If

            SetupThumbPosition(GetThumbPosition())
            Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Stops paging from either side, e.g. when the pointer leaves the control.
    ''' </summary>
    Private Sub ContinuousScrollStop()
        trackBeforeThumbPressed = False
        trackAfterThumbPressed = False
        StopTimer()
        Me.Invalidate()
    End Sub

    Private Sub ContinuousScrollTimer_Tick(sender As Object, e As EventArgs)
        ' Ticks keep coming until mouse up or mouse leave stops the timer; once the thumb has
        ' reached the pointer they change nothing.
        PerformScrollAndUpdate(True)
    End Sub

    ''' <summary>
    ''' smallOrLarge True picks SmallChange and False picks LargeChange, and the result is clamped
    ''' to the range.
    ''' </summary>
    Private Function GetChangeByScrollEvent(smallOrLarge As Boolean, decrease As Boolean) As Integer
        Dim result As Integer

        If (decrease = True) Then
            result = Me.barValue - If(smallOrLarge, Me.SmallChange, Me.LargeChange)
            If (result < Me.Minimum) Then
                result = Me.Minimum
            End If
        Else
            result = Me.barValue + If(smallOrLarge, Me.SmallChange, Me.LargeChange)
            If (result > Me.Maximum) Then
                result = Me.Maximum
            End If
        End If

        Return result

    End Function
    ''' <summary>
    ''' Maps barValue to an offset of (value - Minimum) / range * (barEnd - thumb length), clamped
    ''' to the limits: 50 in 0 to 100 on a 200-pixel bar with a 30-pixel thumb gives 0.5 * 170 = 85.
    ''' Before the thumb sizes are known it returns 0.
    ''' </summary>
    Private Function GetThumbPosition() As Integer
        Dim retVal As Integer
        If thumbHeight = 0 OrElse thumbWidth = 0 Then
            retVal = 0
        Else
            Dim thumbLength As Integer
            If barOrientation = ScrollOrientation.VerticalScroll Then
                thumbLength = thumbHeight
            Else
                thumbLength = thumbWidth
            End If

            ' The thumb's left (top) edge travels over the bar less the thumb's own length.
            Dim pixelRange As Integer = barEnd - thumbLength
            Dim totalValues As Integer = (Maximum - Minimum)
            Dim thumbPercent As Single = If(totalValues = 0, 0.0F, (CSng(barValue) - CSng(Minimum)) / totalValues)
            retVal = Math.Max(thumbTopLimit, Math.Min(thumbBottomLimit, CInt(thumbPercent * pixelRange)))
        End If
        Return retVal
    End Function


    ''' <summary>
    ''' The minimum thumb length in pixels.
    ''' </summary>
    Private _thumbSize As Integer = 30
    <DefaultValue(30)>
    Public Property ThumbSize As Integer
        Get
            Return _thumbSize
        End Get
        Set(value As Integer)
            _thumbSize = value
            SetupBarVariables()
            SetupThumbPosition(GetThumbPosition())
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' The thumb length is LargeChange * bar length / Maximum, at least ThumbSize and at most the
    ''' bar length: LargeChange 10, Width 200 and Maximum 100 give 20, which is raised to 30. For a
    ''' vertical bar the length excludes barEndOffset.
    ''' </summary>
    Private Function CalculateThumbSize() As Integer
        Dim result As Integer
        Dim barLength As Integer = If(barOrientation = ScrollOrientation.VerticalScroll,
            Height - barEndOffset, Width)
        If Maximum = 0 OrElse LargeChange = 0 Then
            result = barLength
        Else
            Dim sizeInPixel As Single = (CSng(Me.LargeChange) * CSng(barLength)) / Me.Maximum

            result = CInt(Math.Min(barLength, Math.Max(sizeInPixel, _thumbSize)))
        End If
        Return result
    End Function
    ''' <summary>
    ''' The first call enables the timer with a 600 ms delay, and later calls from its ticks shorten
    ''' it to 10 ms, so a held press repeats quickly.
    ''' </summary>
    Private Sub StartHoldTimer()
        If (Not (timerContinuousScroll.Enabled)) Then
            timerContinuousScroll.Interval = 600
            timerContinuousScroll.Enabled = True
            Return
        End If
        timerContinuousScroll.Interval = 10
    End Sub

    Private Sub StopTimer()
        timerContinuousScroll.Enabled = False
    End Sub

    ''' <summary>
    ''' Only the coordinate along the bar changes; the other coordinate stays where
    ''' SetupBarVariables put it.
    ''' </summary>
    Private Sub SetupThumbPosition(position As Integer)
        If (barOrientation = ScrollOrientation.VerticalScroll) Then
            thumbRect.Y = position
            Return
        End If
        thumbRect.X = position
    End Sub

    ''' <summary>
    ''' Pages one LargeChange toward the pressed side while the thumb has not yet reached the press
    ''' point. Reaching Maximum pins the thumb and reports Last, and reaching Minimum reports First.
    ''' The hold timer is started only when the value changed and keepTimer is True.
    ''' </summary>
    Private Sub PerformScrollAndUpdate(keepTimer As Boolean)
        Dim lastValue As Integer = barValue
        Dim eventType As ScrollEventType = ScrollEventType.First
        Dim thumbMin, thumbLength As Integer
        If barOrientation = ScrollOrientation.VerticalScroll Then
            thumbMin = thumbRect.Top
            thumbLength = thumbRect.Height
        Else
            thumbMin = thumbRect.Left
            thumbLength = thumbRect.Width
        End If

        ' The thumb's far edge must still lie before the pointer; for the other side, its near
        ' edge must lie after the pointer.
        If trackAfterThumbPressed AndAlso ((thumbMin + thumbLength) < mouseDownPosition) Then
            eventType = ScrollEventType.LargeIncrement
            barValue = GetChangeByScrollEvent(False, False)
            If barValue = Maximum Then
                SetupThumbPosition(thumbBottomLimit)
                eventType = ScrollEventType.Last
            Else
                SetupThumbPosition(Math.Min(thumbBottomLimit, GetThumbPosition()))
            End If

        ElseIf trackBeforeThumbPressed AndAlso thumbMin > mouseDownPosition Then

            eventType = ScrollEventType.LargeDecrement
            barValue = GetChangeByScrollEvent(False, True)
            If barValue = Minimum Then
                SetupThumbPosition(thumbTopLimit)
                eventType = ScrollEventType.First
            Else
                SetupThumbPosition(Math.Max(thumbTopLimit, GetThumbPosition()))
            End If
        End If

        If lastValue <> barValue Then
            OnScroll(eventType, lastValue, barValue, barOrientation)
            Invalidate()
            If keepTimer Then
                StartHoldTimer()
            End If
        End If
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        ' A resize only repaints here, because OnSizeChanged rebuilds the layout.
        MyBase.OnResize(e)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Created on the first highlighted Value change and reused after that.
    ''' </summary>
    Private hoverTimer As Timer

    ''' <summary>
    ''' Declarations of the user32 SendMessage function; BeginUpdate and EndUpdate call the overload
    ''' that takes a Boolean wParam.
    ''' </summary>
    Public Class WinApi

        ''' <summary>
        ''' The SendMessage function sends a message to a window or windows. 
        ''' It calls the window procedure for the specified window and does not return until the window procedure has processed the message.
        ''' </summary>
        ''' <param name="hWnd">
        ''' Handle to the window whose window procedure will receive the message. If this parameter is HWND_BROADCAST, 
        ''' the message is sent to all top-level windows in the system, including disabled or invisible unowned windows, 
        ''' overlapped windows, and pop-up windows; but the message is not sent to child windows.
        ''' Use HWND_BROADCAST with registered messages obtained by using the RegisterWindowMessage function.
        ''' </param>
        ''' <param name="Msg">Specifies the message to be sent.</param>
        ''' <param name="wParam">Specifies additional message-specific information.</param>
        ''' <param name="lParam">Specifies additional message-specific information.</param>
        ''' <returns>The return value specifies the result of the message processing and depends on the message sent.</returns>
        Public Declare Function SendMessage Lib "user32.dll" (hWnd As IntPtr, Msg As Integer, wParam As Integer, lParam As Integer) As Integer

        ''' <summary>
        ''' The SendMessage function sends a message to a window or windows. 
        ''' It calls the window procedure for the specified window and does not
        ''' return until the window procedure has processed the message.
        ''' </summary>
        ''' <param name="wnd">
        ''' Handle to the window whose window procedure will receive the message. If this parameter is HWND_BROADCAST,
        ''' the message is sent to all top-level windows in the system, including disabled or invisible unowned windows,
        ''' overlapped windows, and pop-up windows; but the message is not sent to child windows.
        ''' Use HWND_BROADCAST with registered messages obtained by using the RegisterWindowMessage function.
        ''' </param>
        ''' <param name="msg">Specifies the message to be sent.</param>
        ''' <param name="param">Specifies additional message-specific information. </param>
        ''' <param name="lparam">Specifies additional message-specific information.</param>
        ''' <returns>The return value specifies the result of the message processing and depends on the message sent.</returns>
        Public Declare Function SendMessage Lib "user32.dll" (wnd As IntPtr, msg As Integer, param As Boolean, lparam As Integer) As Integer

    End Class
End Class

End Namespace
