' Vertical track bar that paints itself as a thin track split by a round thumb, with Minimum at
' the top and Maximum at the bottom. Keyboard and wheel input change the value through the
' validating Value setter, mostly via SetValue, which clamps first. Mouse drags clamp and write
' m_Value directly. Input and focus handlers set shared hover, pressed and focus flags and call
' Invalidate, and painting reads those flags to pick colors. Value changes raise ValueChanged, and
' input-driven moves also raise Scroll with a ScrollEventType that describes the move.
#Region " Imports "

Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports Singletons

#End Region

#Region " Guna VTrackBar "

Namespace WinForms
''' <summary>
''' Scroll is the default event, so the designer creates a Scroll handler when the control is
''' double-clicked.
''' </summary>
<DefaultEvent("Scroll"), ToolboxBitmap(GetType(TrackBar))>
Public Class GunaVTrackBar : Inherits Control

#Region " Constructors "

    ''' <summary>
    ''' Bounds are assigned before Value because each setter validates against the current opposite
    ''' bound. Minimum is checked against the stored maximum, which is 100 by default, and Maximum
    ''' against the new minimum. Value comes last and is checked against the final range; any
    ''' failure throws ArgumentOutOfRangeException.
    ''' </summary>
    Sub New(ByVal min As Integer, ByVal max As Integer, ByVal value As Integer)
        MyBase.New()

        ControlInitializer.InitializeComponent()
        ' Owner-drawn with double buffering and a repaint on resize. Selectable lets the control
        ' take focus, so the keyboard handlers below receive keys.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.UserMouse Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)

        Me.Minimum = min
        Me.Maximum = max
        Me.Value = value

        Me.Height = 23
        Me.Width = 100

    End Sub

    Sub New()
        Me.New(0I, 100I, 50I)
    End Sub

#End Region

#Region " Public Property "

    Event ValueChanged As EventHandler
    ''' <summary>
    ''' These auto properties hide the inherited ones by signature and keep them out of the designer
    ''' and IntelliSense. Painting never reads them.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property ForeColor As Color
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property Font As Font
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property Text As String

#End Region

#Region " Paint Control Area "

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Invalidate()
    End Sub

#End Region

#Region " Public Events "

    Private Sub OnValueChanged()
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    Shadows Event Scroll As ScrollEventHandler
    ''' <summary>
    ''' Reports the value after the move has been applied and clamped, not the value requested.
    ''' </summary>
    Private Sub OnScroll(ByVal eventType As ScrollEventType, ByVal newValue As Integer)
        RaiseEvent Scroll(Me, New ScrollEventArgs(eventType, newValue))
    End Sub

#End Region

#Region " Variables Declarations "

    Private m_DisplayFocus As Boolean
    Private m_Value As Integer = 50
    Private m_BarMin As Integer
    Private m_BarMax As Integer = 100
    Private m_SmallChange As Integer = 1
    Private m_LargeChange As Integer = 5
    Private m_MouseWheelBarPartitions As Integer = 10
    ''' <summary>
    ''' These flags are written by the mouse, keyboard and focus handlers and read only while
    ''' painting. They never affect Value.
    ''' </summary>
    Private m_HoverState As Boolean
    Private m_PressedState As Boolean
    Private m_Focused As Boolean

    ''' <summary>
    ''' Initial colors come from the shared defaults and are evaluated once per instance, when the
    ''' control is created.
    ''' </summary>
    Private m_TrackHoverColor As Color = DefaultTrackHoverColor.Invoke()
    Private m_TrackIdleColor As Color = DefaultTrackIdleColor.Invoke()
    Private m_TrackColor As Color = DefaultTrackColor.Invoke()
    Private m_TrackPressedColor As Color = DefaultTrackPressedColor.Invoke()

#End Region

#Region " Track Colors "

    ''' <summary>
    ''' Each color setter repaints at once. OnPaintForeground chooses between these colors by hover
    ''' and pressed state.
    ''' </summary>
    Public Property TrackHoverColor As Color
        Get
            Return m_TrackHoverColor
        End Get
        Set(ByVal value As Color)
            m_TrackHoverColor = value
            Invalidate()
        End Set
    End Property

    Public Property TrackIdleColor As Color
        Get
            Return m_TrackIdleColor
        End Get
        Set(ByVal value As Color)
            m_TrackIdleColor = value
            Invalidate()
        End Set
    End Property

    Public Property TrackColor As Color
        Get
            Return m_TrackColor
        End Get
        Set(ByVal value As Color)
            m_TrackColor = value
            Invalidate()
        End Set
    End Property

    Public Property TrackPressedColor As Color
        Get
            Return m_TrackPressedColor
        End Get
        Set(ByVal value As Color)
            m_TrackPressedColor = value
            Invalidate()
        End Set
    End Property

#End Region

#Region " Paint Control "

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Any exception while painting is swallowed, and another repaint is queued instead of the
        ' error propagating.
        Try
            OnPaintForeground(e)
        Catch ex As Exception
            Invalidate()
        End Try
    End Sub

    Protected Overridable Sub OnPaintForeground(ByVal e As PaintEventArgs)

        Dim activeColor As Color
        Dim idleColor As Color

        ' Hover without press gives the hover color, and hover with press gives the pressed color.
        ' Every other case uses TrackColor, including a disabled control and a drag continued
        ' after the pointer left the control. The lower track always uses the idle color.
        If (m_HoverState AndAlso Not m_PressedState) AndAlso Enabled Then
            activeColor = Me.TrackHoverColor : idleColor = m_TrackIdleColor
        ElseIf (m_HoverState AndAlso m_PressedState) AndAlso Enabled Then
            activeColor = Me.TrackPressedColor : idleColor = m_TrackIdleColor
        Else ' Normal State
            activeColor = Me.TrackColor : idleColor = m_TrackIdleColor
        End If

        Draw_Track(e.Graphics, activeColor, idleColor)

        ' The focus rectangle needs both the DisplayFocus option and current focus, and it covers
        ' the whole client area.
        If m_DisplayFocus AndAlso m_Focused Then _
        ControlPaint.DrawFocusRectangle(e.Graphics, ClientRectangle)

    End Sub

#Region " Draw Track "

    Private Sub Draw_Track(ByVal g As Graphics, ByVal ActiveColor As Color, ByVal IdleColor As Color)

        'Sliding Calibration
        Dim valueOffset As Integer = m_Value - m_BarMin
        Dim range As Integer = m_BarMax - m_BarMin
        ' Maps Value onto Height - 19 pixels of thumb travel. The range is never zero because
        ' Minimum always stays below Maximum. Example: Height 200, range 0-100, Value 50 gives 50
        ' * 181 / 100 = 90.5, which CInt rounds to 90.
        Dim thumbOffset As Integer = CInt(valueOffset * (Me.Height - 19) / range)

        'Layouts & Others
        Dim thumbSize As Integer = 17
        ' Centers the 17-pixel thumb horizontally. For Width 100, CInt(8.5) rounds to even, giving
        ' 8, so thumbLeft = 42. The ellipse drawn at 41 spans 41 to 58, centered on 49.5, the same
        ' center as the 3-pixel track at 48 to 51.
        Dim thumbLeft As Integer = CInt(Me.Width / 2 - CInt(thumbSize / 2))
        Dim thumbTop As Integer = thumbOffset
        ' Keeps at least one pixel above the thumb for its 3-pixel outline. At Maximum with Height
        ' 200, thumbTop is 181 and the ellipse ends at 198.
        thumbTop = Math.Max(1, thumbTop)

        Using upperBrush As New SolidBrush(ActiveColor)
            ' The part of the track above the thumb is drawn in the active color, so it grows as
            ' Value rises toward Maximum.
            g.FillRectangle(upperBrush, New Rectangle(CInt(Me.Width / 2 - 2), 0, 3, thumbTop))
            ' A disabled control paints the border color over the segment just drawn.
            If Enabled = False Then
                g.FillRectangle(New SolidBrush(PaintHelper.BorderColor), New Rectangle(CInt(Me.Width / 2 - 2), 0, 3, thumbTop))
            End If
        End Using

        Using lowerBrush As New SolidBrush(IdleColor)
            ' The part below the thumb runs from the thumb's bottom edge to the bottom of the
            ' control in the idle color.
            g.FillRectangle(lowerBrush, New Rectangle(CInt(Me.Width / 2 - 2), thumbTop + thumbSize, 3, Me.Height - (thumbTop + thumbSize)))
            If Enabled = False Then
                g.FillRectangle(New SolidBrush(PaintHelper.BorderColor), New Rectangle(CInt(Me.Width / 2 - 2), thumbTop + thumbSize, 3, Me.Height - (thumbTop + thumbSize)))
            End If
        End Using


        With g
            ' Anti-aliasing is turned on only after the axis-aligned rectangles, so it affects
            ' just the ellipses.
            .SmoothingMode = SmoothingMode.AntiAlias
            Using thumbPen As New Pen(If(Enabled, ActiveColor, PaintHelper.BorderColor), 3)
                .DrawEllipse(thumbPen, thumbLeft - 1, thumbTop, thumbSize, thumbSize)
            End Using
            ' The thumb is filled solid only while it is being pressed, whether by mouse or by a
            ' held key. Otherwise it stays a ring.
            If m_HoverState AndAlso m_PressedState AndAlso Enabled Then
                ' Pressed Draw
                Using thumbBrush As New SolidBrush(ActiveColor)
                    .FillEllipse(thumbBrush, thumbLeft - 1, thumbTop, thumbSize, thumbSize)
                End Using
            End If
        End With

    End Sub

#End Region

#End Region

#Region " DisplayFocus Property "

    ''' <summary>
    ''' Read only by OnPaintForeground. The setter does not invalidate, so a change appears at the
    ''' next repaint.
    ''' </summary>
    <DefaultValue(False)>
    Property DisplayFocus() As Boolean
        Get
            Return m_DisplayFocus
        End Get
        Set(ByVal V As Boolean)
            m_DisplayFocus = V
        End Set
    End Property

#End Region

#Region " Bar Min & Max & Values "

    <DefaultValue(50)>
    Property Value() As Integer
        Get
            Return m_Value
        End Get
        Set(ByVal v As Integer)

            ' The range is inclusive. ValueChanged is raised even when v equals the current value,
            ' and then the control repaints.
            If v >= m_BarMin And v <= m_BarMax Then
                m_Value = v
                OnValueChanged()
                Invalidate()
            Else
                Throw New ArgumentOutOfRangeException(ArgNameValue)
            End If

        End Set
    End Property

    <DefaultValue(0)>
    Property Minimum() As Integer
        Get
            Return m_BarMin
        End Get
        Set(ByVal v As Integer)

            ' Minimum must stay strictly below Maximum. If the current value falls outside the new
            ' range it is pulled up. For example, with Value 10, setting Minimum to 20 gives Value
            ' 20 and raises ValueChanged.
            If v < m_BarMax Then
                m_BarMin = v
                If m_Value < m_BarMin Then
                    m_Value = m_BarMin
                    RaiseEvent ValueChanged(Me, New EventArgs())
                End If
                Invalidate()
            Else
                Throw New ArgumentOutOfRangeException(ArgNameMinimum)
            End If

        End Set
    End Property

    <DefaultValue(100)>
    Property Maximum() As Integer
        Get
            Return m_BarMax
        End Get
        Set(ByVal v As Integer)

            ' This is the mirror of Minimum. Raising the minimum above Maximum is rejected, and a
            ' value above the new maximum is pulled down to it.
            If v > m_BarMin Then
                m_BarMax = v
                If m_Value > m_BarMax Then
                    m_Value = m_BarMax
                    RaiseEvent ValueChanged(Me, New EventArgs())
                End If
                Invalidate()
            Else
                Throw New ArgumentOutOfRangeException(ArgNameMaximum)
            End If

        End Set
    End Property

#End Region

#Region " Scroll Change "

    ''' <summary>
    ''' SmallChange and LargeChange are not validated. SetValue clamps every result, so any step
    ''' still leaves Value inside the range.
    ''' </summary>
    <DefaultValue(1)>
    Property SmallChange() As Integer
        Get
            Return m_SmallChange
        End Get
        Set(ByVal v As Integer)
            m_SmallChange = v
        End Set
    End Property

    <DefaultValue(5)>
    Property LargeChange() As Integer
        Get
            Return m_LargeChange
        End Get
        Set(ByVal v As Integer)
            m_LargeChange = v
        End Set
    End Property

#End Region

#Region " Mouse Wheel Bar Partitions "

    <DefaultValue(10)>
    Property MouseWheelBarPartitions() As Integer
        Get
            Return m_MouseWheelBarPartitions
        End Get
        Set(ByVal v As Integer)
            ' The partition count is the divisor in OnMouseWheel, so it must be positive.
            If v > 0 Then
                m_MouseWheelBarPartitions = v
            Else
                Throw New ArgumentOutOfRangeException(ArgNameMouseWheelBarPartitions)
            End If
        End Set
    End Property

#End Region

#Region " Control Focus & Select "

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        m_Focused = True
        Invalidate()
        MyBase.OnGotFocus(e)
    End Sub

    ''' <summary>
    ''' Losing focus also clears hover and pressed, so the thumb is not left drawn as pressed.
    ''' OnLeave does the same.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        m_Focused = False
        m_HoverState = False
        m_PressedState = False
        Invalidate()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        m_Focused = True
        Invalidate()
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        m_Focused = False
        m_HoverState = False
        m_PressedState = False
        Invalidate()
        MyBase.OnLeave(e)
    End Sub

#End Region

#Region " Keyboard Support "

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' A held key makes the control paint in its pressed state. The value itself changes only
        ' on key-up.
        m_HoverState = True
        m_PressedState = True
        Invalidate()
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        m_HoverState = False
        m_PressedState = False
        Invalidate()
        MyBase.OnKeyUp(e)

        ' Page and arrow keys go through SetValue, so they clamp instead of throwing. For example,
        ' Value 98 with LargeChange 5 becomes 100, and LargeIncrement reports 100.
        Select Case e.KeyCode

            Case Keys.PageUp
                ' Scroll up LargeChange #
                Call SetValue(Value + LargeChange)
                Call OnScroll(ScrollEventType.LargeIncrement, Value)
            Case Keys.PageDown
                ' Scroll down LargeChange #
                Call SetValue(Value - LargeChange)
                Call OnScroll(ScrollEventType.LargeDecrement, Value)
            ' End and Home set Value directly and raise no step event. Only the First or Last
            ' check below reports them.
            Case Keys.End
                ' Scroll to max value /end of bar
                Me.Value = m_BarMax
            Case Keys.Home
                ' Scroll to min value /start of bar
                Me.Value = m_BarMin
            Case Keys.Left, Keys.Up
                ' Minimum is at the top: Up moves the thumb up by SmallChange
                Call SetValue(Value - SmallChange)
                Call OnScroll(ScrollEventType.SmallDecrement, Value)
            Case Keys.Down, Keys.Right
                ' Down moves the thumb down by SmallChange
                Call SetValue(Value + SmallChange)
                Call OnScroll(ScrollEventType.SmallIncrement, Value)

        End Select

        ' This runs for any released key, so every key-up at a bound raises First or Last again,
        ' even one that did not move the value.
        If Value = m_BarMin Then Call OnScroll(ScrollEventType.First, Value)
        If Value = m_BarMax Then Call OnScroll(ScrollEventType.Last, Value)

        ' Force the thumb to repaint, notifying of the Value change.
        Dim p As Point = PointToClient(MousePosition)
        ' With Button None the drag branch in OnMouseMove is skipped. Value is unchanged, and only
        ' MouseMove subscribers run.
        OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0))

    End Sub

#End Region

#Region " Mouse Hover "

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean

        ' Tab, and any key pressed while Shift is the only modifier held (such as Shift+Tab), keep
        ' normal dialog handling for focus moves. Every other dialog key is routed to OnKeyDown
        ' and reported handled, so arrows and page keys cannot move focus.
        If keyData = Keys.Tab Or Control.ModifierKeys = Keys.Shift Then
            Return MyBase.ProcessDialogKey(keyData)
        Else
            OnKeyDown(New KeyEventArgs(keyData))
            Return True
        End If

    End Function

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        m_HoverState = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

#End Region

#Region " Mouse Down, Move + Up "

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)

        If e.Button = MouseButtons.Left Then
            m_PressedState = True
            Invalidate()
        End If

        MyBase.OnMouseDown(e)

        ' Set value on mouse down
        If e.Button = MouseButtons.Left Then
            ' Capture keeps mouse moves coming while the pointer is dragged outside the control,
            ' so the drag can reach the First and Last clamps.
            Me.Capture = True
            ' ThumbTrack and ValueChanged are raised with the value from before the click.
            ' OnMouseMove then jumps the value to the pointer.
            OnScroll(ScrollEventType.ThumbTrack, m_Value)
            OnValueChanged()
            OnMouseMove(e)
        End If

    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)

        MyBase.OnMouseMove(e)

        ' Set value on mouse move
        If CanFocus And e.Button = MouseButtons.Left Then

            ' Maps the pointer's Y onto the range. For example, with client height 200 and range 0
            ' to 100, unit is 100 / 197. Y = 100 gives 50.76, which rounds to 51.
            Dim eventType As ScrollEventType = ScrollEventType.ThumbPosition
            Dim pointerPos As Integer = e.Location.Y
            Dim unit As Single
            Dim thumbRange As Single = m_BarMax - m_BarMin
            unit = thumbRange / (ClientSize.Height - 3)
            m_Value = CInt(pointerPos * unit + m_BarMin)

            ' Positions above the top or below the bottom are clamped here, so the field stays in
            ' range without going through the Value setter.
            If m_Value <= m_BarMin Then
                m_Value = m_BarMin
                eventType = ScrollEventType.First
            ElseIf m_Value >= m_BarMax Then
                m_Value = m_BarMax
                eventType = ScrollEventType.Last
            End If

            ' Scroll and ValueChanged are raised on every move while the left button is held, even
            ' if the value did not change.
            OnScroll(eventType, m_Value)
            OnValueChanged()
            Invalidate()

        End If

    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)

        ' Only the pressed flag is cleared. Hover stays as it was, so a release over the control
        ' returns it to the hover color.
        m_PressedState = False
        Invalidate()

        MyBase.OnMouseUp(e)

    End Sub

#End Region

#Region " Mouse Leave "

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        m_HoverState = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

#End Region

#Region " Mouse Wheel "

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)

        ' Increase MouseWheelBar Value
        Dim wheelStep As Integer =
        CInt((e.Delta / 120) * (m_BarMax - m_BarMin) _
        / MouseWheelBarPartitions)
        ' One notch (Delta 120) moves Value by range divided by partitions. For 0 to 100 with 10
        ' partitions, that is 10. Wheeling up raises Value and moves the thumb down. SetValue
        ' clamps the result.
        SetValue(Value + wheelStep)

    End Sub

#End Region

#Region " Enabled Changed "

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        ' Repaint so the border color replaces the track colors while the control is disabled.
        Invalidate()
    End Sub

#End Region

#Region " Bar Value Changed Event "

    ''' <summary>
    ''' Clamps to the range before using the Value setter, so callers never hit its exception, and
    ''' ValueChanged is still raised through the setter.
    ''' </summary>
    Private Sub SetValue(ByVal newValue As Integer)
        If newValue < m_BarMin Then
            Value = m_BarMin
        ElseIf newValue > m_BarMax Then
            Value = m_BarMax
        Else
            Value = newValue
        End If
    End Sub

#End Region

End Class
End Namespace
#End Region
