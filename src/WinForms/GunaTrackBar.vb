' Implements a Windows Forms slider control that draws its own track and round thumb and keeps an
' integer value between a minimum and a maximum. Keyboard keys, mouse clicks and drags, and the
' mouse wheel all change the value, and each change raises ValueChanged; keys and dragging also
' raise Scroll. Two flags, mMouseInControl and mPressed, are shared by the input handlers and the
' painting code, and they pick the hover, pressed or normal track color. Every state change calls
' Invalidate, and the drawing happens in OnPaintForeground and DrawTrackBar.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Singletons

Namespace WinForms
<ToolboxBitmap(GetType(TrackBar))>
<DefaultEvent("Scroll")>
Public Class GunaTrackBar : Inherits Control

    Sub New(min As Integer, max As Integer, value As Integer)
        MyBase.New()
        'Colors/APPEARANCE (Custom properties)
        mTrackHoverColor = Color.FromArgb(200, 200, 200)
        mTrackIdleColor = Color.FromArgb(200, 200, 200)
        mTrackColor = Color.SlateBlue
        mTrackPressedColor = Color.FromArgb(200, 200, 200)

        'Numbers/BEHAVIOR (Custom properties)
        mValue = 50
        mMaximum = 100
        mSmallChange = 1
        mLargeChange = 5
        mMouseWheelBarPartitions = 10

        'Others
        ControlInitializer.Initialize()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or
                 ControlStyles.UserMouse Or ControlStyles.SupportsTransparentBackColor Or
                 ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        ' The order Minimum, Maximum, then Value matters because each setter checks against the
        ' bounds already stored. These assignments may raise ValueChanged while the control is
        ' still being constructed.
        Me.Minimum = min
        Me.Maximum = max
        Me.Value = value
        Me.Width = 100
        Me.Height = 23
    End Sub

    Sub New()
        Me.New(0, 100, 50)
    End Sub

    'Helper methods
    Public Event ValueChanged As EventHandler
    Private Sub ChangeValue()
        RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The ForeColor, Font and Text properties hide the base properties from the designer and only
    ''' store values in private fields. Painting never reads them.
    ''' </summary>
    Private mForeColor As Color
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property ForeColor As Color
        Get
            Return mForeColor
        End Get
        Set(value As Color)
            mForeColor = value
        End Set
    End Property

    Private mFont As Font
    <Browsable(False)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property Font As Font
        Get
            Return mFont
        End Get
        Set(value As Font)
            mFont = value
        End Set
    End Property

    Private mText As String
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Browsable(False)>
    Public Overloads Property Text As String
        Get
            Return mText
        End Get
        Set(value As String)
            mText = value
        End Set
    End Property

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Invalidate()
    End Sub

    'EVENTS/HANDLERS
    Public Event Scroll As ScrollEventHandler

    Private Sub ChangeValueAndScroll(type As ScrollEventType, newValue As Integer)
        RaiseEvent Scroll(Me, New ScrollEventArgs(type, newValue))
    End Sub

    <DefaultValue(False)>
    Public Property DisplayFocus As Boolean
        Get
            Return mDisplayFocus
        End Get

        Set(value As Boolean)
            mDisplayFocus = value
        End Set
    End Property

    <DefaultValue(50)>
    Public Property Value As Integer
        Get
            Return mValue
        End Get
        Set(value As Integer)
            ' Any value outside the range throws, so internal code clamps through
            ' ValueCheckAndAssign instead. ValueChanged fires even when the new value equals the
            ' old one.
            If value >= mMinimum And value <= mMaximum Then
                mValue = value
                ChangeValue()
                Invalidate()
            Else
                Throw New ArgumentOutOfRangeException("Value")
            End If
        End Set
    End Property

    <DefaultValue(0)>
    Public Property Minimum As Integer
        Get
            Return mMinimum
        End Get
        Set(value As Integer)
            ' The check is strict, so Minimum can never equal Maximum, and the (mMaximum -
            ' mMinimum) divisor used in painting never becomes zero. If the current value falls
            ' below the new minimum, it is raised to match, bypassing the Value setter.
            If value < mMaximum Then
                mMinimum = value
                If mValue < mMinimum Then
                    mValue = mMinimum
                    RaiseEvent ValueChanged(Me, New EventArgs())
                End If
                Invalidate()
            Else
                Throw New ArgumentOutOfRangeException("Minimum")
            End If
        End Set
    End Property

    <DefaultValue(100)>
    Public Property Maximum As Integer
        Get
            Return mMaximum
        End Get
        Set(value As Integer)
            ' Mirrors Minimum: the new maximum must exceed mMinimum, and a value above it is
            ' pulled down to it.
            If value > mMinimum Then
                mMaximum = value
                If mValue > mMaximum Then
                    mValue = mMaximum
                    RaiseEvent ValueChanged(Me, New EventArgs())
                End If
                Invalidate()
            Else
                Throw New ArgumentOutOfRangeException("Maximum")
            End If
        End Set
    End Property

    ''' <summary>
    ''' SmallChange and LargeChange are not validated. Negative values reverse the direction of the
    ''' arrow and page keys, but the results are still clamped by ValueCheckAndAssign.
    ''' </summary>
    <DefaultValue(1)>
    Public Property SmallChange As Integer
        Get
            Return mSmallChange
        End Get
        Set(value As Integer)
            mSmallChange = value
        End Set
    End Property

    <DefaultValue(5)>
    Public Property LargeChange As Integer
        Get
            Return mLargeChange
        End Get
        Set(value As Integer)
            mLargeChange = value
        End Set
    End Property

    <DefaultValue(10)>
    Public Property MouseWheelBarPartitions As Integer
        Get
            Return mMouseWheelBarPartitions
        End Get
        Set(value As Integer)
            ' Must be positive because OnMouseWheel divides the range by this value.
            If value > 0 Then
                mMouseWheelBarPartitions = value
            Else
                Throw New ArgumentOutOfRangeException("MouseWheelBarPartitions")
            End If
        End Set
    End Property

    'DETAILS
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Any exception thrown while drawing is swallowed, and another paint is requested.
        Try
            OnPaintForeground(e)
        Catch
            Invalidate()
        End Try
    End Sub

    'APPEARANCE
    Private mTrackHoverColor As Color
    Public Property TrackHoverColor As Color
        Get
            Return mTrackHoverColor
        End Get
        Set(value As Color)
            mTrackHoverColor = value
            Invalidate()
        End Set
    End Property

    Private mTrackIdleColor As Color
    Public Property TrackIdleColor As Color
        Get
            Return mTrackIdleColor
        End Get
        Set(value As Color)
            mTrackIdleColor = value
            Invalidate()
        End Set
    End Property

    Private mTrackColor As Color
    Public Property TrackColor As Color
        Get
            Return mTrackColor
        End Get
        Set(value As Color)
            mTrackColor = value
            Invalidate()
        End Set
    End Property

    Private mTrackPressedColor As Color
    Public Property TrackPressedColor As Color
        Get
            Return mTrackPressedColor
        End Get
        Set(value As Color)
            mTrackPressedColor = value
            Invalidate()
        End Set
    End Property

    Protected Overridable Sub OnPaintForeground(e As PaintEventArgs)
        Dim activeColor, idleColor As Color

        ' Hover color applies when the pointer or a held key marks the control as in use without a
        ' press, and pressed color applies during a press. A disabled control, or one without the
        ' pointer, uses TrackColor. The idle part of the track always uses mTrackIdleColor.
        If mMouseInControl AndAlso Not mPressed AndAlso Enabled Then
            activeColor = TrackHoverColor
            idleColor = mTrackIdleColor
        ElseIf mMouseInControl AndAlso mPressed AndAlso Enabled Then
            activeColor = TrackPressedColor
            idleColor = mTrackIdleColor
        Else
            activeColor = TrackColor
            idleColor = mTrackIdleColor
        End If

        DrawTrackBar(e.Graphics, activeColor, idleColor)

        If mDisplayFocus AndAlso mHasFocus Then
            ControlPaint.DrawFocusRectangle(e.Graphics, ClientRectangle)
        End If
    End Sub

    Private Sub DrawTrackBar(g As Graphics, active As Color, inactive As Color)
        ' The thumb's left edge is scaled across Width - 19 pixels. With Width 100, range 0 to 100
        ' and value 50, the calculation is 50 * 81 / 100 = 40.5, which converts to 40 under the
        ' Integer banker's rounding.
        Dim thumbLeft As Integer = (mValue - mMinimum) * (Width - 19) / (mMaximum - mMinimum)
        ' With Height 23, the top of the thumb is 11.5 - 8 = 3.5, which rounds to 4.
        Dim thumbSize As Integer = 17, thumbTop As Integer = (Height / 2) - (thumbSize \ 2)

        Dim x As Integer = thumbLeft, y As Integer = thumbTop
        ' Keeps the filled part of the track at least 1 pixel wide when the value is at the
        ' minimum.
        x = Math.Max(1, x)

        Using br As New SolidBrush(active)
            ' Both bars are 3 pixels tall and sit around the vertical middle. The active bar spans
            ' from 0 to x, and the idle bar spans from the right edge of the thumb (x + 17) to
            ' Width. A disabled control paints BorderColor over both bars.
            g.FillRectangle(br, New Rectangle(0, Height / 2 - 2, x, 3))
            If Not Enabled Then g.FillRectangle(New SolidBrush(PaintHelper.BorderColor), New Rectangle(0, Height / 2 - 2, x, 3))
        End Using

        Using br As New SolidBrush(inactive)
            g.FillRectangle(br, New Rectangle(x + thumbSize, Height / 2 - 2, Width - (x + thumbSize), 3))
            If Not Enabled Then g.FillRectangle(New SolidBrush(PaintHelper.BorderColor), New Rectangle(x + thumbSize, Height / 2 - 2, Width - (x + thumbSize), 3))
        End Using

        g.SmoothingMode = SmoothingMode.AntiAlias
        ' The ring uses a 3-pixel pen, and its 17-pixel circle is drawn 1 pixel above thumbTop.
        ' During a press on an enabled control, the ring is also filled solid.
        Using thumbPen As New Pen(If(Enabled, active, PaintHelper.BorderColor), 3.0F)
            g.DrawEllipse(thumbPen, x, y - 1, thumbSize, thumbSize)
        End Using

        If mMouseInControl AndAlso mPressed Then
            If Enabled Then
                g.FillEllipse(New SolidBrush(active), x, y - 1, thumbSize, thumbSize)
            End If
        End If
    End Sub

    'BEHAVIOR
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        mHasFocus = True
        Invalidate()
        MyBase.OnGotFocus(e)
    End Sub

    ''' <summary>
    ''' Losing focus clears the hover and press flags so the thumb does not stay drawn as pressed.
    ''' OnLeave does the same.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(e As EventArgs)
        mHasFocus = False
        mMouseInControl = False
        mPressed = False
        Invalidate()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
        mHasFocus = True
        Invalidate()
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnLeave(e As EventArgs)
        mHasFocus = False
        mMouseInControl = False
        mPressed = False
        Invalidate()
        MyBase.OnLeave(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' A key press sets the same flags as a mouse press, so the thumb is drawn in the pressed
        ' color while a key is held.
        mMouseInControl = True
        mPressed = True
        Invalidate()
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        mMouseInControl = False
        mPressed = False
        Invalidate()
        MyBase.OnKeyUp(e)

        Select Case e.KeyCode
            ' The value changes on key release. Page and arrow keys clamp through
            ' ValueCheckAndAssign and then raise Scroll with the resulting value. End and Home
            ' assign the bound directly and raise only ValueChanged here.
            Case Keys.PageUp : Me.ValueCheckAndAssign(Value + LargeChange) : ChangeValueAndScroll(ScrollEventType.LargeIncrement, Value)
            Case Keys.PageDown : Me.ValueCheckAndAssign(Value - LargeChange) : ChangeValueAndScroll(ScrollEventType.LargeDecrement, Value)
            Case Keys.[End] : Value = mMaximum
            Case Keys.Home : Value = mMinimum
            Case Keys.Left, Keys.Down : Me.ValueCheckAndAssign(Value - SmallChange) : ChangeValueAndScroll(ScrollEventType.SmallDecrement, Value)
            Case Keys.Up, Keys.Right : Me.ValueCheckAndAssign(Value + SmallChange) : ChangeValueAndScroll(ScrollEventType.SmallIncrement, Value)
        End Select

        ' Landing on a bound raises an extra First or Last Scroll event. For example, PageDown
        ' from 3 with LargeChange 5 raises LargeDecrement with value 0 and then First.
        If Value = mMinimum Then ChangeValueAndScroll(ScrollEventType.First, Value)
        If Value = mMaximum Then ChangeValueAndScroll(ScrollEventType.Last, Value)
        ' The synthetic move carries no button, so OnMouseMove changes no value here. It only
        ' re-runs the base mouse-move handling at the current cursor position.
        Dim p As Point = Me.PointToClient(Cursor.Position)
        OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0))
    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Tab and any key pressed while Shift is held go to the base for focus navigation. For
        ' example, Shift+Tab does not equal Keys.Tab, but ModifierKeys is Shift. Other keys go
        ' through OnKeyDown and are reported as handled.
        If keyData = Keys.Tab Or Control.ModifierKeys = Keys.Shift Then
            Return MyBase.ProcessDialogKey(keyData)
        Else
            OnKeyDown(New KeyEventArgs(keyData))
            Return True
        End If
    End Function

    'MOUSE
    Private mDisplayFocus As Boolean
    ''' <summary>
    ''' mValue, mMinimum and mMaximum are written directly by the Minimum, Maximum and mouse-drag
    ''' code, skipping the Value setter's range check and Invalidate call.
    ''' </summary>
    Private mValue As Integer
    Private mMinimum As Integer
    Private mMaximum As Integer
    ''' <summary>
    ''' mPressed and mMouseInControl are set by both mouse and keyboard handlers and read by
    ''' painting to choose the thumb colors.
    ''' </summary>
    Private mPressed As Boolean
    Private mMouseInControl As Boolean
    Private mHasFocus As Boolean
    Private mLargeChange As Integer
    Private mSmallChange As Integer
    Private mMouseWheelBarPartitions As Integer

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        mMouseInControl = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            mPressed = True
            Invalidate()
        End If
        MyBase.OnMouseDown(e)

        ' A left press captures the mouse so that later moves keep dragging the thumb. It first
        ' reports ThumbTrack with the current value and then jumps the value to the click position
        ' through OnMouseMove.
        If e.Button = MouseButtons.Left Then
            MyClass.Capture = True
            ChangeValueAndScroll(ScrollEventType.ThumbTrack, mValue)
            Me.ChangeValue()
            OnMouseMove(e)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Me.Capture And (e.Button = MouseButtons.Left) Then
            Dim scrollEvent As ScrollEventType = ScrollEventType.ThumbPosition
            Dim xPosition As Integer = e.Location.X
            ' The mapping spreads the range over Width - 3 pixels. With Width 100 and a range of 0
            ' to 100, x = 50 gives 50 * 100 / 97 ≈ 51.55, which becomes 52. A pointer left of the
            ' control gives the minimum and a First event, and one past the right end gives the
            ' maximum and a Last event.
            Dim ratio As Single = CSng(mMaximum - mMinimum) / (Size.Width - 3)
            mValue = CInt(xPosition * ratio + mMinimum)
            If mValue <= mMinimum Then
                mValue = mMinimum
                scrollEvent = ScrollEventType.First
            ElseIf mValue >= mMaximum Then
                mValue = mMaximum
                scrollEvent = ScrollEventType.Last
            End If
            ' Scroll and ValueChanged fire on every captured move, even when the value did not
            ' change.
            ChangeValueAndScroll(scrollEvent, mValue)
            Me.ChangeValue()
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        mPressed = False
        Invalidate()
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        mMouseInControl = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        MyBase.OnMouseWheel(e)

        ' One wheel notch (Delta 120) moves the value by range / partitions. With a range of 0 to
        ' 100 and 10 partitions, that is 10 per notch, and -10 for a notch toward the user. No
        ' Scroll event is raised for wheel changes.
        Dim steps As Integer = CInt((e.Delta / 120) * (mMaximum - mMinimum) / MouseWheelBarPartitions)
        ValueCheckAndAssign(Value + steps)
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        MyBase.OnEnabledChanged(e)
        Invalidate()
    End Sub

    'FUNCTIONS
    Private Sub ValueCheckAndAssign(newValue As Integer)
        ' Clamps into the current range before using the Value setter, so this call never throws
        ' and always raises ValueChanged and repaints.
        If newValue < mMinimum Then
            Me.Value = mMinimum
        ElseIf newValue > mMaximum Then
            Me.Value = mMaximum
        Else
            Me.Value = newValue
        End If
    End Sub

End Class
End Namespace
