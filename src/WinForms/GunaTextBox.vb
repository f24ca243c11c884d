' A custom-drawn input control that hosts a borderless standard TextBox and paints a filled
' background and border around it, optionally with rounded corners. The nested InnerTextBox does
' the editing and forwards key and focus changes to its owner, while the outer control relays text
' changes, keeps the hosted box laid out and draws the frame. Focus is the shared state: the inner
' box sets _hasFocus, calls back into the owner, and the owner repaints, with OnPaint choosing the
' focused or normal colours from that flag and copying them onto the inner box. Layout is
' recomputed by prepareTextBox whenever size, font, border, offset or multiline change.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.[Lib]
Imports Singletons

Namespace WinForms

    ''' <summary>
    ''' TextChanged is the default event because the inner box's TextChanged is re-raised as this
    ''' control's own TextChanged.
    ''' </summary>
    <DefaultEvent("TextChanged"), ToolboxBitmap(GetType(TextBox))>
    Public Class GunaTextBox
        Inherits Control

        ''' <summary>
        ''' The hosted editor starts borderless so only the border painted by OnPaint is visible,
        ''' and its owner link is what lets it push key and focus changes back here.
        ''' </summary>
        Private WithEvents TextBox1 As New InnerTextBox With {.BorderStyle = BorderStyle.None,
            .owner = Me}

        ''' <summary>
        ''' Hover and pressed state of the outer surface only; the inner box keeps its own
        ''' _mouseState, and each change triggers a repaint.
        ''' </summary>
        Public MouseState As MouseState = MouseState.OUT

        ''' <summary>
        ''' Does the actual text editing; its overrides report input and focus back to the owning
        ''' control.
        ''' </summary>
        Private Class InnerTextBox
            Inherits TextBox

            Public _mouseState As MouseState = Guna.UI.WinForms.MouseState.OUT
            Public WithEvents owner As GunaTextBox
            ''' <summary>
            ''' Read by the owner's OnPaint to pick focused or normal fill, border and text colours.
            ''' </summary>
            Public _hasFocus As Boolean = False

            Sub New()
                SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor, True)
            End Sub

            ''' <summary>
            ''' The owner's handlers run first, so this control's KeyDown, KeyPress and KeyUp events
            ''' fire before the inner box processes the key.
            ''' </summary>
            Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
                If Not owner Is Nothing Then owner.OnKeyDown(e)
                MyBase.OnKeyDown(e)
            End Sub

            Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
                If Not owner Is Nothing Then owner.OnKeyPress(e)
                MyBase.OnKeyPress(e)
            End Sub

            Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
                If Not owner Is Nothing Then owner.OnKeyUp(e)
                MyBase.OnKeyUp(e)
            End Sub

            ''' <summary>
            ''' Mouse overrides only track the inner box's own state and repaint it; they do not
            ''' notify the owner.
            ''' </summary>
            Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
                MyBase.OnMouseDown(e)
                _mouseState = Guna.UI.WinForms.MouseState.DOWN
                Invalidate()
            End Sub

            Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
                MyBase.OnMouseUp(e)
                _mouseState = Guna.UI.WinForms.MouseState.HOVER
                Invalidate()
            End Sub

            Protected Overrides Sub OnMouseEnter(e As EventArgs)
                MyBase.OnMouseEnter(e)
                _mouseState = Guna.UI.WinForms.MouseState.HOVER
                Invalidate()
            End Sub

            Protected Overrides Sub OnMouseLeave(e As EventArgs)
                MyBase.OnMouseLeave(e)
                _mouseState = Guna.UI.WinForms.MouseState.OUT
                Invalidate()
            End Sub

            ''' <summary>
            ''' The flag is set before notifying the owner so the repaint requested by SetOnGotFocus
            ''' already sees the focused state.
            ''' </summary>
            Protected Overrides Sub OnGotFocus(e As EventArgs)
                _hasFocus = True
                If Not owner Is Nothing Then owner.SetOnGotFocus()
                MyBase.OnGotFocus(e)
            End Sub

            ''' <summary>
            ''' Cleared before the owner repaints, so the normal colours are drawn on focus loss.
            ''' </summary>
            Protected Overrides Sub OnLostFocus(e As EventArgs)
                _hasFocus = False
                If Not owner Is Nothing Then owner.SetOnLostFocus()
                MyBase.OnLostFocus(e)
            End Sub

        End Class

        ''' <summary>
        ''' The Font assignment below goes through the overridden setter, which copies the font to
        ''' the inner box and runs prepareTextBox, so Height grows to fit it.
        ''' </summary>
        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True
            Size = TextBox1.Size
            _baseColor = Color.White
            ' Width is fixed after the size is copied from the inner box, so the control starts
            ' 160 pixels wide and as tall as the inner box at that point.
            Width = 160
            Font = PaintHelper.DefaultFont
            TextBox1.BackColor = _baseColor
            _focusedBorderColor = PaintHelper.AccentColors.PrimaryAccent
            _focusedBaseColor = Color.White
            ' FocusedForeColor starts as the fore colour at construction and does not follow later
            ' ForeColor changes.
            _focusedForeColor = ForeColor
        End Sub

        ''' <summary>
        ''' Reports whether the inner box has focus, since the outer control passes focus on to it.
        ''' </summary>
        Public ReadOnly Property Focused As Boolean
            Get
                If TextBox1 Is Nothing Then
                    Return False
                Else
                    Return TextBox1.Focused
                End If
            End Get
        End Property

        Public Overloads Sub Focus()
            TextBox1.Focus()
        End Sub

        Public Overloads Sub [Select]()
            TextBox1.Select()
        End Sub

        ''' <summary>
        ''' Any focus arriving at the outer control is redirected to the editor before GotFocus is
        ''' raised.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            TextBox1.Select()
            MyBase.OnGotFocus(e)
        End Sub

        ''' <summary>
        ''' Called by the inner box when it gains focus; raises this control's GotFocus and repaints
        ''' with the focused colours.
        ''' </summary>
        Public Sub SetOnGotFocus()
            OnGotFocus(EventArgs.Empty)
            Invalidate()
        End Sub

        ''' <summary>
        ''' Calls the base handler directly, raising LostFocus without any redirection, then
        ''' repaints with the normal colours.
        ''' </summary>
        Public Sub SetOnLostFocus()
            MyBase.OnLostFocus(EventArgs.Empty)
            Invalidate()
        End Sub

        Protected Overrides Sub OnCreateControl()

            MyBase.OnCreateControl()

            ' The inner box is added only once, and its layout is computed at that point; before
            ' this, property setters still position it through prepareTextBox.
            If Not Controls.Contains(TextBox1) Then
                Controls.Add(TextBox1)
                prepareTextBox()
            End If
        End Sub

        ''' <summary>
        ''' The outer mouse overrides update MouseState and repaint; they fire only for the area not
        ''' covered by the inner box.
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

        Private _radius As Integer = 0
        <DefaultValue(0)>
        Public Property Radius As Integer
            Get
                Return _radius
            End Get
            Set(value As Integer)
                _radius = value
                ' A positive radius forces a transparent back colour so the corners outside the
                ' rounded shape show the parent; going back to 0 does not restore the previous
                ' BackColor.
                If value > 0 And BackColor <> Color.Transparent Then
                    BackColor = Color.Transparent
                End If
                Invalidate()
            End Set
        End Property

        Private _focusedBorderColor As Color
        Public Property FocusedBorderColor As Color
            Get
                Return _focusedBorderColor
            End Get
            Set(value As Color)
                _focusedBorderColor = value
                Invalidate()
            End Set
        End Property

        Private _textOffsetX As Integer
        <DefaultValue(0)>
        Public Property TextOffsetX As Integer
            Get
                Return _textOffsetX
            End Get
            Set(value As Integer)
                ' The offset widens the inner box's margin on both sides, so it moves the text
                ' right and also narrows the editing area by twice the offset.
                _textOffsetX = value
                prepareTextBox()
                Invalidate()
            End Set
        End Property

        Private _borderSize As Integer = 2
        <DefaultValue(2)>
        Public Property BorderSize As Integer
            Get
                Return _borderSize
            End Get
            Set(value As Integer)
                ' Values above 3 are stored as 3 (for example 5 becomes 3); the layout is rerun
                ' because the border width is part of the inner box margins.
                _borderSize = Math.Min(3, value)
                Invalidate()
                prepareTextBox()
            End Set
        End Property

        Private _borderColor As Color = Color.Gainsboro
        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(value As Color)
                _borderColor = value
                Invalidate()
            End Set
        End Property

        <Category("Options"), DefaultValue(HorizontalAlignment.Left)>
        Public Property TextAlign As HorizontalAlignment
            Get
                Return TextBox1.TextAlign
            End Get
            Set(value As HorizontalAlignment)
                If Not TextBox1 Is Nothing Then TextBox1.TextAlign = value
            End Set
        End Property

        <Category("Options"), DefaultValue(32767)>
        Public Property MaxLength As Integer
            Get
                Return TextBox1.MaxLength
            End Get
            Set(value As Integer)
                TextBox1.MaxLength = value
                ' The getters of these option properties read the inner box directly, so they
                ' reflect its current state.
                If Not TextBox1 Is Nothing Then TextBox1.MaxLength = value
            End Set
        End Property

        <Category("Options"), DefaultValue(False)>
        Public Property [ReadOnly] As Boolean
            Get
                Return TextBox1.ReadOnly
            End Get
            Set(value As Boolean)
                If Not TextBox1 Is Nothing Then TextBox1.ReadOnly = value
            End Set
        End Property

        <Category("Options"), DefaultValue(False)>
        Public Property UseSystemPasswordChar As Boolean
            Get
                Return TextBox1.UseSystemPasswordChar
            End Get
            Set(value As Boolean)
                If Not TextBox1 Is Nothing Then TextBox1.UseSystemPasswordChar = value
            End Set
        End Property

        <Category("Options"), DefaultValue(False)>
        Public Property MultiLine As Boolean
            Get
                Return TextBox1.Multiline
            End Get
            Set(value As Boolean)
                If Not TextBox1 Is Nothing Then
                    TextBox1.Multiline = value
                    ' Switching mode reruns layout, since a multiline box is stretched to fill the
                    ' height while a single-line box is centred.
                    prepareTextBox()
                End If
            End Set
        End Property

        <Category("Options")>
        Public Property PasswordChar As Char
            Get
                Return TextBox1.PasswordChar
            End Get
            Set(value As Char)
                If Not TextBox1 Is Nothing Then TextBox1.PasswordChar = value
            End Set
        End Property

        <Localizable(True)>
        <Category("Options")>
        <Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
        Public Overrides Property Text As String
            Get
                Return TextBox1.Text
            End Get
            Set(value As String)
                ' Text is stored only in the inner box; its TextChanged is what raises this
                ' control's TextChanged.
                If Not TextBox1 Is Nothing Then TextBox1.Text = value
            End Set
        End Property

        <Category("Options")>
        Public Overrides Property Font As Font
            Get
                Return MyBase.Font
            End Get
            Set(value As Font)
                ' The font is copied to the inner box before layout so prepareTextBox measures the
                ' inner box at its new height.
                MyBase.Font = value
                If Not TextBox1 Is Nothing Then TextBox1.Font = value
                prepareTextBox()
                Invalidate()
            End Set
        End Property

        Private _baseColor As Color = Color.White
        Public Property BaseColor As Color
            Get
                Return _baseColor
            End Get
            Set(value As Color)
                _baseColor = value
                ' The inner box's background is kept equal to the fill so the editor blends into
                ' the painted surface; OnPaint also resyncs it on every paint.
                TextBox1.BackColor = value
                Invalidate()
            End Set
        End Property

        Private _focusedBaseColor As Color
        Public Property FocusedBaseColor As Color
            Get
                Return _focusedBaseColor
            End Get
            Set(value As Color)
                _focusedBaseColor = value
                Invalidate()
            End Set
        End Property

        Private _focusedForeColor As Color
        Public Property FocusedForeColor As Color
            Get
                Return _focusedForeColor
            End Get
            Set(value As Color)
                _focusedForeColor = value
                Invalidate()
            End Set
        End Property

        Private Sub prepareTextBox()
            ' The control is never shorter than the inner box plus 10 pixels; a larger Height is
            ' left as set.
            If Height < TextBox1.Height + 10 Then
                Height = TextBox1.Height + 10
            End If

            ' Margins are 5 pixels plus the border, and horizontally also the text offset; with
            ' BorderSize 2 and offset 0 both are 7.
            Dim sideMargin As Integer = 5 + TextOffsetX + BorderSize
            Dim topMargin As Integer = 5 + BorderSize

            TextBox1.Left = sideMargin

            ' Multiline boxes fill the height between the top and bottom margins, e.g. Height 60
            ' with margin 7 gives an inner height of 46 starting at 7.
            If TextBox1.Multiline Then
                TextBox1.Top = topMargin
                TextBox1.Height = Height - topMargin * 2
            Else
                ' Single-line boxes are centred vertically; Height 30 with an inner height of 20
                ' gives Top = 15 - 10 = 5. CInt rounds halves to even, so an odd height can shift
                ' this by a pixel.
                TextBox1.Top = CInt(Height / 2.0) - CInt(TextBox1.Height / 2.0)
            End If

            ' The same side margin is taken from both edges, e.g. Width 160 with margin 7 leaves
            ' an inner width of 146.
            TextBox1.Width = Width - sideMargin * 2
        End Sub

        ''' <summary>
        ''' Clicks on the frame or padding move focus into the editor; a double click also selects
        ''' all of its text.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            TextBox1.Focus()
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            TextBox1.Focus()
            TextBox1.SelectAll()
            MyBase.OnDoubleClick(e)
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
        End Sub

        ''' <summary>
        ''' Keeps the inner box's text colour in step with ForeColor; OnPaint overwrites it with
        ''' FocusedForeColor while focused.
        ''' </summary>
        Protected Overrides Sub OnForeColorChanged(e As EventArgs)
            TextBox1.ForeColor = ForeColor
            MyBase.OnForeColorChanged(e)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            MyBase.OnKeyUp(e)
        End Sub

        Public Overloads Sub [Select](start As Integer, length As Integer)
            TextBox1.Select(start, length)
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
        ''' The focus flag selects the fill and border colours, and the inner box's colours are
        ''' synced here so a change in focus is reflected on the next paint.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics

            If _radius > 0 Then
                Dim rectRounded As Rectangle

                g.SmoothingMode = SmoothingMode.HighQuality

                ' Thick borders inset the fill shape by half the border width, e.g. BorderSize 2
                ' on a 160 by 30 control gives a rectangle at (1,1) of size 157 by 27, keeping the
                ' fill inside the stroke.
                If BorderSize > 1 Then
                    rectRounded = New Rectangle(CInt(BorderSize / 2.0), CInt(BorderSize / 2.0), Width - (BorderSize + 1), Height - (BorderSize + 1))
                Else
                    rectRounded = New Rectangle(0, 0, Width - 1, Height - 1)
                End If

                ' The radius is passed doubled to RoundRect.
                Dim _path = GraphicsHelper.RoundRect(rectRounded, Radius * 2)

                If TextBox1._hasFocus Then
                    Using fill As New SolidBrush(_focusedBaseColor)
                        g.FillPath(fill, _path)
                    End Using
                    If TextBox1.BackColor <> _focusedBaseColor Then TextBox1.BackColor = _focusedBaseColor
                    If TextBox1.ForeColor <> _focusedForeColor Then TextBox1.ForeColor = _focusedForeColor
                Else
                    Using fill As New SolidBrush(_baseColor)
                        g.FillPath(fill, _path)
                    End Using
                    If TextBox1.BackColor <> _baseColor Then TextBox1.BackColor = _baseColor
                    If TextBox1.ForeColor <> ForeColor Then TextBox1.ForeColor = ForeColor

                End If

                ' With BorderSize 0 a one-pixel border is still drawn, in the base colour, so the
                ' edge is smoothed without a visible outline.
                If TextBox1._hasFocus Then
                    PaintHelper.DrawRoundedBorder(g, If(BorderSize > 0, FocusedBorderColor, _baseColor), New Rectangle(0, 0, Width, Height), _radius, Math.Max(1, BorderSize))
                Else
                    PaintHelper.DrawRoundedBorder(g, If(BorderSize > 0, BorderColor, _baseColor), New Rectangle(0, 0, Width, Height), _radius, Math.Max(1, BorderSize))
                End If
            Else
                ' Without rounding the whole client area is filled, and a border is drawn only
                ' when BorderSize is positive.
                If TextBox1._hasFocus Then
                    Using fill As New SolidBrush(_focusedBaseColor)
                        g.FillRectangle(fill, ClientRectangle)
                    End Using
                    If TextBox1.BackColor <> _focusedBaseColor Then TextBox1.BackColor = _focusedBaseColor
                    If TextBox1.ForeColor <> _focusedForeColor Then TextBox1.ForeColor = _focusedForeColor
                Else
                    Using fill As New SolidBrush(_baseColor)
                        g.FillRectangle(fill, ClientRectangle)
                    End Using
                    If TextBox1.BackColor <> _baseColor Then TextBox1.BackColor = _baseColor
                    If TextBox1.ForeColor <> ForeColor Then TextBox1.ForeColor = ForeColor

                End If

                If BorderSize > 0 Then
                    If TextBox1._hasFocus Then
                        PaintHelper.DrawUniformBorder(g, FocusedBorderColor, ClientRectangle, BorderSize)
                    Else
                        PaintHelper.DrawUniformBorder(g, BorderColor, ClientRectangle, BorderSize)
                    End If
                End If
            End If

            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Layout is rerun on every resize so margins, centring and width track the new size.
        ''' </summary>
        Protected Overrides Sub OnResize(e As EventArgs)
            prepareTextBox()
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' Relays the inner box's text changes so handlers of this control's TextChanged see edits
        ''' made by typing.
        ''' </summary>
        Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
            OnTextChanged(e)
        End Sub

    End Class

End Namespace
