' Provides a single-line text input drawn as a borderless standard text box above a coloured
' underline, plus a link label with a selectable text rendering hint. The outer control hosts a
' private text box subclass that keeps a reference back to it. That inner box forwards key and
' focus events to the owner, so KeyDown, KeyPress, KeyUp, GotFocus, LostFocus and TextChanged on
' the outer control fire for typing inside the box. Most text properties and methods pass straight
' through to the inner box. Layout places the box 5 pixels from the top and TextOffsetX in from
' each side, and OnPaint draws the underline, which can animate outward from the centre when focus
' changes.
Imports System.ComponentModel
Imports Guna.UI.Animation.Material
Imports Singletons

Namespace WinForms

    <DefaultEvent("TextChanged")>
    <ToolboxBitmap(GetType(TextBox))>
    Public Class GunaLineTextBox
        Inherits Control

        ''' <summary>
        ''' The owner back-reference is set when the field is created, so the inner box can forward
        ''' events from its first keystroke; WithEvents lets the Handles clauses below subscribe to
        ''' its focus and text events.
        ''' </summary>
        Private WithEvents TextBox1 As New InnerTextBox With {.BorderStyle = Windows.Forms.BorderStyle.None, .owner = Me}

        Private Class InnerTextBox
            Inherits TextBox

            ''' <summary>
            ''' Set true by OnGotFocus and false by OnLostFocus, so it reflects whether the last
            ''' focus event this box received was a gain.
            ''' </summary>
            Public HasFocus As Boolean = False

            Public Sub New()
                SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            End Sub

            ''' <summary>
            ''' The owner's handlers run before this box's own KeyDown subscribers and receive the
            ''' same argument object.
            ''' </summary>
            Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
                If owner IsNot Nothing Then
                    owner.OnKeyDown(e)
                End If
                MyBase.OnKeyDown(e)
            End Sub
            Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
                If owner IsNot Nothing Then
                    owner.OnKeyPress(e)
                End If
                MyBase.OnKeyPress(e)
            End Sub
            Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
                If owner IsNot Nothing Then
                    owner.OnKeyUp(e)
                End If
                MyBase.OnKeyUp(e)
            End Sub

            Public Property owner As GunaLineTextBox

            ''' <summary>
            ''' The owner is notified before MyBase raises this box's GotFocus event, so the owner's
            ''' GotFocus fires before OnTextBoxGotFocus starts the animation.
            ''' </summary>
            Protected Overrides Sub OnGotFocus(e As EventArgs)
                HasFocus = True
                If owner IsNot Nothing Then
                    owner.SetOnGotFocus()
                End If
                MyBase.OnGotFocus(e)
            End Sub
            Protected Overrides Sub OnLostFocus(e As EventArgs)
                HasFocus = False
                If owner IsNot Nothing Then
                    owner.SetOnLostFocus()
                End If
                MyBase.OnLostFocus(e)
            End Sub
        End Class

        ''' <summary>
        ''' Updated by the mouse overrides, each of which also requests a repaint.
        ''' </summary>
        Public MouseState As MouseState = MouseState.OUT
        Private mLineFocusColor As Color = Color.DodgerBlue
        Private mOffsetX As Integer = 5
        Private mLineSize As Integer = 3
        Private mLineColor As Color = Color.DimGray
        Private mAnimated As Boolean

        Private animationController As AnimationManager

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Cursor = TextBox1.Cursor
            mLineColor = Color.DimGray
            mLineFocusColor = PaintHelper.AccentColors.PrimaryAccent
            Font = PaintHelper.DefaultFont
            Width = 160
            BackColor = Color.White
            Font = PaintHelper.DefaultFont
            ' InterruptAnimation is False and Increment is 0.06 per step; every progress tick
            ' invalidates the control, so OnPaint redraws the partly grown line.
            animationController = New AnimationManager(True) With {.Increment = 0.06, .AnimationType = AnimationType.EaseInOut, .InterruptAnimation = False}
            AddHandler animationController.OnAnimationProgress, AddressOf OnInvalidate
        End Sub

        ''' <summary>
        ''' Shadows the base property so callers see the inner box's focus, since this control hands
        ''' its own focus straight to the inner box.
        ''' </summary>
        Public ReadOnly Property Focused() As Boolean
            Get
                Return If(TextBox1 IsNot Nothing, TextBox1.Focused, False)
            End Get
        End Property
        Public Overloads Sub Focus()
            TextBox1.Focus()
        End Sub
        Public Overloads Sub [Select]()
            TextBox1.Select()
        End Sub
        ''' <summary>
        ''' Focus reaching the outer control, for example by tabbing, is passed on to the inner box
        ''' so typing goes there.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            TextBox1.Select()
            MyBase.OnGotFocus(e)
        End Sub
        ''' <summary>
        ''' Called by the inner box; raising GotFocus here makes focus inside the box visible as
        ''' focus on this control, and the repaint switches the line colour.
        ''' </summary>
        Public Sub SetOnGotFocus()
            OnGotFocus(EventArgs.Empty)
            Invalidate()
        End Sub
        Public Sub SetOnLostFocus()
            OnLostFocus(EventArgs.Empty)
            Invalidate()
        End Sub
        ''' <summary>
        ''' The Contains check adds the inner box only once, even if this runs again, and the layout
        ''' call then sizes the control around it.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            If Not Controls.Contains(TextBox1) Then
                Controls.Add(TextBox1)
                InitializeComponent()
            End If
        End Sub

        ''' <summary>
        ''' The mouse overrides only record a MouseState value and request a repaint; OnPaint below
        ''' reads focus and animation, not MouseState.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            MouseState = MouseState.DOWN
            Invalidate()
        End Sub
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            MouseState = MouseState.HOVER
            Invalidate()
        End Sub
        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MyBase.OnMouseEnter(e)
            MouseState = MouseState.HOVER
            Invalidate()
        End Sub
        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            MouseState = MouseState.OUT
            Invalidate()
        End Sub

        Public Property FocusedLineColor As Color
            Get
                Return mLineFocusColor
            End Get
            Set(value As Color)
                mLineFocusColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Changing the offset re-runs layout, which insets the inner box by this amount on both
        ''' left and right.
        ''' </summary>
        <DefaultValue(5)>
        Public Property TextOffsetX As Integer
            Get
                Return mOffsetX
            End Get
            Set(value As Integer)
                mOffsetX = value
                InitializeComponent()
                Invalidate()
            End Set
        End Property

        <DefaultValue(3)>
        Public Property LineSize As Integer
            Get
                Return mLineSize
            End Get
            Set(value As Integer)
                ' Zero becomes 1 so a line still shows; any other value, negatives included, is
                ' stored as given.
                If value = 0 Then
                    mLineSize = 1
                Else
                    mLineSize = value
                End If
                Invalidate()
                InitializeComponent()
            End Set
        End Property

        Public Property LineColor As Color
            Get
                Return mLineColor
            End Get
            Set(value As Color)
                mLineColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' This and the following option properties read and write the inner box directly, so its
        ''' values are the single source of truth.
        ''' </summary>
        <Category("Options")>
        <DefaultValue(HorizontalAlignment.Left)>
        Public Property TextAlign As HorizontalAlignment
            Get
                Return TextBox1.TextAlign
            End Get
            Set(value As HorizontalAlignment)
                If TextBox1 IsNot Nothing Then
                    TextBox1.TextAlign = value
                End If
            End Set
        End Property

        <Category("Options")>
        <DefaultValue(32767)>
        Public Property MaxLength As Integer
            Get
                Return TextBox1.MaxLength
            End Get
            Set(value As Integer)
                TextBox1.MaxLength = value
                If TextBox1 IsNot Nothing Then
                    TextBox1.MaxLength() = value
                End If
            End Set
        End Property

        <Category("Options")>
        <DefaultValue(False)>
        Public Property [ReadOnly] As Boolean
            Get
                Return TextBox1.ReadOnly
            End Get
            Set(value As Boolean)
                If TextBox1 IsNot Nothing Then
                    TextBox1.ReadOnly() = value
                End If
            End Set
        End Property

        <Category("Options")>
        <DefaultValue(False)>
        Public Property UseSystemPasswordChar As Boolean
            Get
                Return TextBox1.UseSystemPasswordChar
            End Get
            Set(value As Boolean)
                If TextBox1 IsNot Nothing Then
                    TextBox1.UseSystemPasswordChar = value
                End If
            End Set
        End Property

        <Category("Options")>
        Public Property PasswordChar() As Char
            Get
                Return TextBox1.PasswordChar
            End Get
            Set(value As Char)
                If TextBox1 IsNot Nothing Then
                    TextBox1.PasswordChar = value
                End If
            End Set
        End Property

        <Category("Options")>
        <Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
        <Localizable(True)>
        Public Overrides Property Text() As String
            Get
                Return TextBox1.Text
            End Get
            Set(value As String)
                If TextBox1 IsNot Nothing Then
                    TextBox1.Text = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' A new font changes the inner box's height, so layout runs again and may make this
        ''' control taller to fit it.
        ''' </summary>
        <Category("Options")>
        Public Overrides Property Font As Font
            Get
                Return MyBase.Font
            End Get
            Set(value As Font)
                MyBase.Font = value
                If TextBox1 IsNot Nothing Then
                    TextBox1.Font = value
                End If
                InitializeComponent()
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Only read on focus changes and in OnPaint; setting it triggers no repaint of its own.
        ''' </summary>
        <DefaultValue(False)>
        Public Property Animated() As Boolean
            Get
                Return mAnimated
            End Get
            Set(value As Boolean)
                mAnimated = value
            End Set
        End Property

        Private Sub InitializeComponent()
            If Height < TextBox1.Height + 10 Then
                Height = TextBox1.Height + 10
            End If
            TextBox1.Top = 5
            TextBox1.Left = TextOffsetX
            TextBox1.Width = Width - TextOffsetX * 2
        End Sub

        ''' <summary>
        ''' A click on the area around the inner box, such as the underline strip, still puts the
        ''' caret in the box.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            TextBox1.Focus()
            MyBase.OnClick(e)
        End Sub
        ''' <summary>
        ''' A double click on the surrounding area focuses the box and selects all of its text.
        ''' </summary>
        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            TextBox1.Focus()
            TextBox1.SelectAll()
            MyBase.OnDoubleClick(e)
        End Sub
        ''' <summary>
        ''' These key overrides only call the base; the inner box calls them, which raises this
        ''' control's key events for typing in the box.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
        End Sub
        ''' <summary>
        ''' Colour changes are mirrored to the inner box so it blends into this control's surface.
        ''' </summary>
        Protected Overrides Sub OnForeColorChanged(e As EventArgs)
            TextBox1.ForeColor = ForeColor
            MyBase.OnForeColorChanged(e)
        End Sub
        Protected Overrides Sub OnBackColorChanged(e As EventArgs)
            TextBox1.BackColor = BackColor
            MyBase.OnBackColorChanged(e)
        End Sub
        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
        End Sub
        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            MyBase.OnKeyUp(e)
        End Sub
        ''' <summary>
        ''' These methods forward to the inner box, which holds the actual text and selection.
        ''' </summary>
        Public Overloads Sub [Select](start As Integer, length As Integer)
            TextBox1.[Select](start, length)
        End Sub
        Public Sub SelectAll()
            TextBox1.SelectAll()
        End Sub
        Public Sub ScrollToCaret()
            TextBox1.ScrollToCaret()
        End Sub
        Public Sub Paste()
            TextBox1.Paste()
        End Sub

        ''' <summary>
        ''' The line occupies the bottom LineSize rows; for example Height 30 and LineSize 3 give
        ''' lineTop 27, covering rows 27 to 29.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim G As Graphics = e.Graphics
            Dim lineTop = Height - LineSize

            ' Without a running animation, or with Animated off, the whole line takes a single
            ' colour chosen by whether the inner box is focused.
            If Not animationController.IsAnimating() Or Not mAnimated Then
                Using lineBrush As New SolidBrush(If(TextBox1.Focused, FocusedLineColor, LineColor))
                    G.FillRectangle(lineBrush, New Rectangle(0, lineTop, Width, LineSize))
                End Using
            Else
                ' The highlight is centred; for example Width 160 and progress 0.5 give
                ' highlightWidth 80, highlightHalf 40 and middle 80, so x runs from 40 to 120.
                Dim highlightWidth = CInt(Width * animationController.GetProgress())
                Dim highlightHalf = CInt(highlightWidth / 2)
                Dim middle = CInt(Width / 2)
                ' The base line is filled first over the full width so the focused segment paints
                ' on top of it.
                G.FillRectangle(New SolidBrush(LineColor), _
                          New Rectangle(0, lineTop, Width, LineSize))
                G.FillRectangle(New SolidBrush(FocusedLineColor), _
                          New Rectangle(middle - highlightHalf, lineTop, highlightWidth, LineSize))
            End If
            ' Called last, so Paint subscribers draw over the underline.
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Focus changes start the animation only when Animated is set; otherwise OnPaint switches
        ''' colours at once.
        ''' </summary>
        Private Sub OnTextBoxGotFocus(sender As Object, e As EventArgs) Handles TextBox1.GotFocus
            If mAnimated Then
                animationController.StartNewAnimation(AnimationDirection.[In])
            End If
        End Sub
        Private Sub OnTextBoxLostFocus(sender As Object, e As EventArgs) Handles TextBox1.LostFocus
            If mAnimated Then
                animationController.StartNewAnimation(AnimationDirection.Out)
            End If
        End Sub
        ''' <summary>
        ''' Layout keeps the box 5 pixels from the top and at least 10 pixels shorter than the
        ''' control; with an inner height of 20, a Width of 160 and an offset of 5, Height becomes
        ''' at least 30 and the box is 150 wide.
        ''' </summary>
        Protected Overrides Sub OnResize(e As EventArgs)
            InitializeComponent()
            MyBase.OnResize(e)
        End Sub
        ''' <summary>
        ''' Re-raises the inner box's TextChanged as this control's TextChanged event, which is the
        ''' default event for the designer.
        ''' </summary>
        Private Sub OnTextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
            MyBase.OnTextChanged(e)
        End Sub
        ''' <summary>
        ''' Its single parameter matches the progress event wired up in the constructor.
        ''' </summary>
        Private Sub OnInvalidate(sender As Object)
            Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' A link label that is double buffered, supports a transparent background and defaults to a 9
    ''' point generic sans serif font.
    ''' </summary>
    <ToolboxBitmap(GetType(LinkLabel))>
    Public Class GunaLinkLabel
        Inherits LinkLabel
        ''' <summary>
        ''' Defaults to SystemDefault and is applied on every paint.
        ''' </summary>
        Private mTextHintRendering As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault

        Public Sub New()
            DoubleBuffered = True
            Font = New Font(FontFamily.GenericSansSerif, 9)
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        ''' <summary>
        ''' Setting the hint repaints at once so the new text rendering shows right away.
        ''' </summary>
        <DefaultValue(5)>
        Public Property TextRenderingHint As DrawingTextRenderingHint
            Get
                Return mTextHintRendering
            End Get
            Set(value As DrawingTextRenderingHint)
                mTextHintRendering = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            ' The hint is applied to the Graphics before the base draws, so the label's text is
            ' rendered with it.
            PaintHelper.ApplyTextRenderingHint(e.Graphics, mTextHintRendering)
            MyBase.OnPaint(e)
        End Sub
    End Class
End Namespace
