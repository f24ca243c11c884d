' Implements a custom-painted Windows Forms button that can act as a plain push button, a toggle
' or a radio-style button, and implements IButtonControl so a form can use it for a DialogResult.
' Almost every appearance property stores its value and calls Invalidate, so all drawing happens
' in OnPaint. OnPaint picks fill, border, text and edge-line colours from Checked, the shared
' MouseState field and, when Animated, the hover animation's progress. It then runs DrawBackground
' before the edge lines, DrawFocus, DrawContent and the ripple, because DrawBackground rebuilds
' the RoundedPath that later steps clip to when Radius is above zero. Mouse and click handlers
' only update MouseState, Checked and the two animation managers, whose progress callbacks
' invalidate the control to drive repainting.
#Region "GunaAdvanceButon"
#Region "Imports"

Imports System.Drawing.Drawing2D
Imports Guna.UI.Lib
Imports System.ComponentModel
Imports Guna.UI.Animation.Material
Imports Singletons

#End Region
Namespace WinForms
    <ToolboxBitmap(GetType(Button))> Partial Public Class GunaAdvenceButton
        Inherits Control
        Implements IButtonControl
        ''' <summary>
        ''' Selects which edge DrawLine builds a strip for; OnPaint passes only Top, Left, Right and
        ''' Bottom.
        ''' </summary>
        Public Enum Posisition
            Top
            Left
            Right
            Bottom
            None
        End Enum
        Private _DialogResult As DialogResult = System.Windows.Forms.DialogResult.None

        ''' <summary>
        ''' Colours are assigned through the backing fields rather than the properties, so no
        ''' Invalidate or CheckedChanged runs during construction. The checked colours and
        ''' CheckedImage get defaults here, so a checked toggle or radio button looks different even
        ''' if none is set. CheckedImage starts as the same image as Image, and later changes to
        ''' Image do not update it.
        ''' </summary>
        Public Sub New()
            _Image = Resources.Cat_Profile_20px
            ' SupportsTransparentBackColor must be on, because Radius and UseTransfarantBackground
            ' assign Color.Transparent to BackColor, and WinForms rejects a transparent BackColor
            ' on a control without this style.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            ' Double buffering keeps the frequent Invalidate calls from the animation managers
            ' from flickering.
            DoubleBuffered = True
            Font = PaintHelper.DefaultFont
            ForeColor = Color.White
            Size = New Size(180, 42)
            ' This must run before any animated paint or mouse event, because OnPaint and the
            ' mouse handlers use manager and hoverManager without null checks when Animated is
            ' True.
            InitializeManagers()
            _CheckedBaseColor = Color.Gray
            _CheckedBorderColor = Color.Black
            _CheckedLineColor = Color.DimGray
            _CheckedForeColor = Color.White
            _CheckedImage = _Image
            _baseColor = PaintHelper.AccentColors.PrimaryAccent
            _OnHoverBaseColor = PaintHelper.AccentColors.HoverAccent
        End Sub

        ''' <summary>
        ''' The value is only stored here; OnClick copies any value other than None onto the
        ''' containing form.
        ''' </summary>
        Public Property DialogResult() As System.Windows.Forms.DialogResult Implements System.Windows.Forms.IButtonControl.DialogResult
            Get
                Return _DialogResult
            End Get
            Set(ByVal value As System.Windows.Forms.DialogResult)
                _DialogResult = value
            End Set
        End Property
        ''' <summary>
        ''' Left empty, so the control looks the same whether or not a form makes it its default
        ''' button.
        ''' </summary>
        Public Sub NotifyDefault(ByVal value As Boolean) Implements System.Windows.Forms.IButtonControl.NotifyDefault
        End Sub

        ''' <summary>
        ''' Disabled buttons are skipped. The click goes through OnClick, so keyboard activation
        ''' from OnKeyDown also toggles Checked and applies DialogResult.
        ''' </summary>
        Public Sub PerformClick() Implements System.Windows.Forms.IButtonControl.PerformClick
            If Enabled Then OnClick(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Color.Empty means no focus ring; DrawFocus compares against it before drawing.
        ''' </summary>
        Dim _FocusedColor As Color = Color.Empty
        Dim _UseTransfarantBackground As Boolean = False
        Dim _buttonType As AdvenceButtonType
        Dim _TextRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault
        Dim _Checked As Boolean
        ''' <summary>
        ''' The mouse handlers set this and OnPaint reads it to choose hover and pressed colours and
        ''' images. Because it is a public field, outside code can also change it, and the next
        ''' paint follows the new value.
        ''' </summary>
        Public MouseState As MouseState = UI.WinForms.MouseState.OUT
        Public Property FocusedColor As Color
            Get
                Return _FocusedColor
            End Get
            Set(value As Color)
                _FocusedColor = value
                Invalidate()
            End Set
        End Property
        <DefaultValue(False)> Public Property UseTransfarantBackground As Boolean
            Get
                Return _UseTransfarantBackground
            End Get
            Set(value As Boolean)
                _UseTransfarantBackground = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)> Public Property ButtonType As AdvenceButtonType
            Get
                Return _buttonType
            End Get
            Set(ByVal value As AdvenceButtonType)
                _buttonType = value
                Invalidate()
            End Set
        End Property
        <DefaultValue(5)> Public Property TextRenderingHint As DrawingTextRenderingHint
            Get
                Return _TextRenderingHint
            End Get
            Set(ByVal value As DrawingTextRenderingHint)
                _TextRenderingHint = value
                Invalidate()
            End Set
        End Property
        Public Event CheckedChanged As EventHandler
        ''' <summary>
        ''' The setter raises CheckedChanged on every assignment, even when the value does not
        ''' change, and only after Invalidate. For the RadioButton type, setting True first calls
        ''' UncheckOtherButtons; setting False never touches other buttons.
        ''' </summary>
        <DefaultValue(False)> Public Property Checked As Boolean
            Get
                Return _Checked
            End Get
            Set(v As Boolean)
                _Checked = v
                If (_buttonType = AdvenceButtonType.RadioButton) Then
                    If v Then
                        UncheckOtherButtons()
                    End If
                End If

                Invalidate()

                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property
        ''' <summary>
        ''' Replaces Image and OnHoverImage whenever Checked is True; if it is Nothing, no image is
        ''' drawn while the button is checked.
        ''' </summary>
        Dim _CheckedImage As Image

        Public Property CheckedImage As Image
            Get
                Return _CheckedImage
            End Get
            Set(value As Image)
                _CheckedImage = value
                Invalidate()
            End Set
        End Property
        Dim _CheckedBaseColor As Color
        Public Property CheckedBaseColor As Color
            Get
                Return _CheckedBaseColor
            End Get
            Set(value As Color)
                _CheckedBaseColor = value
                Invalidate()
            End Set
        End Property
        Dim _CheckedForeColor As Color
        Public Property CheckedForeColor As Color
            Get
                Return _CheckedForeColor
            End Get
            Set(value As Color)
                _CheckedForeColor = value
                Invalidate()
            End Set
        End Property
        Dim _CheckedBorderColor As Color
        Public Property CheckedBorderColor As Color
            Get
                Return _CheckedBorderColor
            End Get
            Set(value As Color)
                _CheckedBorderColor = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' The override exists only to repaint on change; the text itself stays in the base Text.
        ''' </summary>
        <Category("Options"), Localizable(True)> Public Overrides Property Text As String
            Get
                Return MyBase.Text

            End Get
            Set(v As String)
                MyBase.Text = v
                Invalidate()
            End Set
        End Property
        Dim _Image As Image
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
        ''' DrawContent, CenterLeft and MiddleLeft lay out the image using this size, not the
        ''' image's own pixel size.
        ''' </summary>
        Dim _ImageSize As Size = New Size(20, 20)

        Public Property ImageSize As Drawing.Size
            Get
                Return _ImageSize
            End Get
            Set(ByVal value As Drawing.Size)
                _ImageSize = value
                Invalidate()
            End Set
        End Property
        Dim _baseColor As Color
        Public Property BaseColor As Color
            Get
                Return _baseColor
            End Get
            Set(ByVal value As Color)
                _baseColor = value
                Invalidate()
            End Set
        End Property

        Dim _ImageOffsetX As Integer = 0
        <DefaultValue(0)> Public Property ImageOffsetX As Integer
            Get
                Return _ImageOffsetX
            End Get
            Set(ByVal value As Integer)
                _ImageOffsetX = value
                Invalidate()
            End Set
        End Property
        Dim _TextOffsetX As Integer = 0
        <DefaultValue(0)> Public Property TextOffsetX As Integer
            Get
                Return _TextOffsetX
            End Get
            Set(ByVal value As Integer)
                _TextOffsetX = value
                Invalidate()
            End Set
        End Property
        Dim _borderSize As Integer = 0
        <DefaultValue(0)> Public Property BorderSize As Integer
            Get
                Return _borderSize
            End Get
            Set(ByVal value As Integer)
                ' Values above 3 are clamped, so 5 becomes 3. Negative values pass through and act
                ' like zero when drawn: the square branch skips the border, and the rounded branch
                ' uses width 1 through Math.Max.
                _borderSize = Math.Min(3, value)
                Invalidate()
            End Set
        End Property
        Dim _borderColor As Color = Color.Black
        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(ByVal value As Color)
                _borderColor = value
                Invalidate()
            End Set
        End Property
        Dim _OnHoverBorderColor As Color = Color.Black
        Public Property OnHoverBorderColor As Color
            Get
                Return _OnHoverBorderColor
            End Get
            Set(ByVal value As Color)
                _OnHoverBorderColor = value
                Invalidate()
            End Set
        End Property
        Dim _OnHoverForeColor As Color = Color.White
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
        ''' The constructor replaces this initial value with PaintHelper.AccentColors.HoverAccent.
        ''' </summary>
        Dim _OnHoverBaseColor As Color = Color.FromArgb(103, 58, 183)
        Public Property OnHoverBaseColor As Color
            Get
                Return _OnHoverBaseColor
            End Get
            Set(ByVal value As Color)
                _OnHoverBaseColor = value
                Invalidate()
            End Set
        End Property
        Dim _OnHoverImage As Image
        Public Property OnHoverImage As Image
            Get
                Return _OnHoverImage
            End Get
            Set(ByVal value As Image)
                _OnHoverImage = value
                Invalidate()
            End Set
        End Property
        Dim _OnPressedColor As Color = Color.Black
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
        ''' In non-animated mode this is the first argument to GetColorScale for the pressed
        ''' colours. In Animated mode, a value of 0 turns off the ripple.
        ''' </summary>
        Dim _OnPressedDepth As Integer = 30
        <DefaultValue(30)> Public Property OnPressedDepth As Integer
            Get
                Return _OnPressedDepth
            End Get
            Set(ByVal value As Integer)
                _OnPressedDepth = value
                Invalidate()
            End Set
        End Property
        Dim _TextAlign As HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left
        <DefaultValue(HorizontalAlignment.Left)> Public Property TextAlign As System.Windows.Forms.HorizontalAlignment
            Get
                Return _TextAlign
            End Get
            Set(ByVal value As System.Windows.Forms.HorizontalAlignment)
                _TextAlign = value
                Invalidate()
            End Set
        End Property
        Dim _ImageAlign As HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left

        <DefaultValue(HorizontalAlignment.Left)> Public Property ImageAlign As System.Windows.Forms.HorizontalAlignment
            Get
                Return _ImageAlign
            End Get
            Set(ByVal value As System.Windows.Forms.HorizontalAlignment)
                _ImageAlign = value
                Invalidate()
            End Set
        End Property
        Dim _Animated As Boolean = False
        <DefaultValue(False)> Public Property Animated As Boolean
            Get
                Return _Animated
            End Get
            Set(ByVal value As Boolean)
                ' No Invalidate here, so switching modes shows only at the next repaint.
                _Animated = value
            End Set
        End Property
        ''' <summary>
        ''' Each Line* value is the thickness in pixels of an accent line along that edge, and 0
        ''' draws nothing. With Radius 0 these go to PaintHelper.DrawBorders; otherwise each becomes
        ''' the strip size of a DrawLine bitmap.
        ''' </summary>
        Dim _LineBottom As Integer = 0
        <DefaultValue(0)> Property LineBottom As Integer
            Get
                Return _LineBottom
            End Get
            Set(ByVal value As Integer)
                _LineBottom = value : Invalidate()
            End Set
        End Property
        Dim _LineTop As Integer = 0
        <DefaultValue(0)> Property LineTop As Integer
            Get
                Return _LineTop
            End Get
            Set(ByVal value As Integer)
                _LineTop = value : Invalidate()
            End Set
        End Property
        Dim _LineLeft As Integer = 0
        <DefaultValue(0)> Property LineLeft As Integer
            Get
                Return _LineLeft
            End Get
            Set(ByVal value As Integer)
                _LineLeft = value : Invalidate()
            End Set
        End Property
        Dim _LineRight As Integer = 0
        <DefaultValue(0)> Property LineRight As Integer
            Get
                Return _LineRight
            End Get
            Set(ByVal value As Integer)
                _LineRight = value : Invalidate()
            End Set
        End Property
        Dim _OnHoverLineColor As Color = PaintHelper.AccentColors.PressedAccent
        Public Property OnHoverLineColor As Color
            Get
                Return _OnHoverLineColor
            End Get
            Set(ByVal value As Color)
                _OnHoverLineColor = value : Invalidate()
            End Set
        End Property
        Dim _LineColor As Color = PaintHelper.AccentColors.PressedAccent
        Public Property LineColor As Color
            Get
                Return _LineColor
            End Get
            Set(ByVal value As Color)
                _LineColor = value : Invalidate()
            End Set
        End Property
        Dim _CheckedLineColor As Color
        Public Property CheckedLineColor As Color
            Get
                Return _CheckedLineColor
            End Get
            Set(ByVal value As Color)
                _CheckedLineColor = value : Invalidate()
            End Set
        End Property

        Dim _Radius As Integer = 0
        <DefaultValue(0)> Public Property Radius As Integer
            Get
                Return _Radius
            End Get
            Set(v As Integer)
                ' Any positive radius forces BackColor to Transparent so the area outside the
                ' rounded path shows the parent. Setting the radius back to 0 leaves BackColor
                ' Transparent.
                _Radius = v
                If v > 0 And BackColor <> Color.Transparent Then
                    BackColor = Color.Transparent
                End If
                Invalidate()
            End Set
        End Property

        Dim _AnimationSpeed As Single = 0.03
        <DefaultValue(0.03)> Public Property AnimationSpeed As Single
            Get
                Return _AnimationSpeed
            End Get
            Set(ByVal value As Single)
                ' Out-of-range values (zero, negative or above 10) become 1, not the default 0.03;
                ' for example, 12 gives 1 and 0.5 stays 0.5. The result is pushed to the existing
                ' manager's Increment, so later animation steps use it without rebuilding the
                ' manager.
                If value <= 0 OrElse value > 10 Then
                    _AnimationSpeed = 1
                Else
                    _AnimationSpeed = value
                End If
                If manager IsNot Nothing Then manager.Increment = _AnimationSpeed
            End Set
        End Property
        Dim _AnimationHoverSpeed As Single = 0.07
        <DefaultValue(0.07)> Public Property AnimationHoverSpeed As Single
            Get
                Return _AnimationHoverSpeed
            End Get
            Set(ByVal value As Single)
                ' The same range rule applies to the hover speed, so -1 becomes 1 and 0.2 stays
                ' 0.2.
                If value <= 0 OrElse value > 10 Then
                    _AnimationHoverSpeed = 1
                Else
                    _AnimationHoverSpeed = value
                End If
                If hoverManager IsNot Nothing Then hoverManager.Increment = _AnimationHoverSpeed
            End Set
        End Property
        ''' <summary>
        ''' This imitates transparency. After the base background is painted, it draws on top the
        ''' rendered images of sibling controls that lie behind this one and overlap its bounds.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            If _UseTransfarantBackground Then
                Dim graph As Graphics = e.Graphics
                graph.SmoothingMode = SmoothingMode.AntiAlias
                graph.PixelOffsetMode = PixelOffsetMode.HighQuality
                graph.CompositingQuality = CompositingQuality.GammaCorrected
                If Parent IsNot Nothing Then
                    ' BackColor is reassigned on every such paint, so the base background stays
                    ' transparent even if something else changes BackColor; without a Parent,
                    ' nothing beyond the base background is drawn.
                    BackColor = Color.Transparent
                    Dim index As Integer = Parent.Controls.GetChildIndex(Me)
                    ' In a WinForms child collection, index 0 is the front of the z-order, so
                    ' indices above this control's index are siblings behind it. Walking from the
                    ' highest index down paints the farthest sibling first and the nearest last.
                    For i As Integer = Parent.Controls.Count - 1 To index + 1 Step -1
                        Dim c As Control = Parent.Controls(i)
                        Dim bc As Rectangle = c.Bounds
                        If bc.IntersectsWith(Bounds) Then
                            If c.Visible Then
                                ' Each visible, overlapping sibling is rendered to a bitmap of its
                                ' own size and disposed after it is drawn.
                                Dim bmp As Bitmap = New Bitmap(c.Width, c.Height, graph)
                                c.DrawToBitmap(bmp, c.ClientRectangle)
                                ' The shift is relative to this control. A sibling at Left 10
                                ' under this control at Left 30 shifts by -20, so its image lands
                                ' where it sits underneath. The second TranslateTransform undoes
                                ' the shift before the next sibling.
                                graph.TranslateTransform(c.Left - Left, c.Top - Top)
                                graph.DrawImageUnscaled(bmp, Point.Empty)
                                graph.TranslateTransform(Left - c.Left, Top - c.Top)
                                bmp.Dispose()
                            End If
                        End If
                    Next

                End If

            End If
        End Sub

        ''' <summary>
        ''' A toggle flips Checked. A radio button only sets it to True, so clicking an already
        ''' checked radio keeps it checked. Any other ButtonType leaves Checked alone. Focus is
        ''' taken only when the button ends up unchecked. MyBase.OnClick runs last, so Click
        ''' handlers already see the new Checked value.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            If _buttonType = AdvenceButtonType.ToogleButton Then
                If Not _Checked Then
                    Checked = True
                Else
                    Checked = False
                End If
            ElseIf _buttonType = AdvenceButtonType.RadioButton Then
                If Not _Checked Then
                    Checked = True
                End If
            End If
            If Not _Checked Then
                Focus()
            End If
            ' As a form's button does: a DialogResult closes the modal dialog.
            If DialogResult <> Windows.Forms.DialogResult.None AndAlso FindForm() IsNot Nothing Then FindForm().DialogResult = DialogResult
            MyBase.OnClick(e)
        End Sub

        ''' <summary>
        ''' Repaints so DrawFocus can add the focus ring.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub

        ''' <summary>
        ''' Repaints so the focus ring disappears.
        ''' </summary>
        Protected Overrides Sub OnLostFocus(e As EventArgs)
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
            ' Enter and Space both click here, whether or not the form has made this its default
            ' button. SuppressKeyPress stops a KeyPress event from following.
            If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Enter Then
                PerformClick()
                kevent.SuppressKeyPress = True
            End If
            MyBase.OnKeyDown(kevent)
        End Sub
        ''' <summary>
        ''' Every shape and layout position is computed from the current Width and Height, so any
        ''' resize needs a full repaint.
        ''' </summary>
        Protected Overrides Sub OnResize(e As EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub
        Private manager As AnimationManager
        Private hoverManager As AnimationManager
        ''' <summary>
        ''' The Nothing checks make a repeated call harmless, with no second handler added. manager
        ''' drives the press ripple with EaseOut, and hoverManager drives the hover colour blend
        ''' linearly. Their progress callbacks only invalidate; OnPaint reads the progress values.
        ''' </summary>
        Private Sub InitializeManagers()
            If manager Is Nothing Then
                manager = New AnimationManager(False) With {.Increment = _AnimationSpeed, .AnimationType = AnimationType.EaseOut}
                AddHandler manager.OnAnimationProgress, AddressOf OnAnimation
            End If

            If hoverManager Is Nothing Then
                hoverManager = New AnimationManager(True) With {.Increment = _AnimationHoverSpeed, .AnimationType = AnimationType.Linear}
                AddHandler hoverManager.OnAnimationProgress, AddressOf OnHoverAnimation
            End If
        End Sub

        Private Sub OnHoverAnimation(ByVal sender As Object)
            Invalidate()
        End Sub

        Private Sub OnAnimation(ByVal sender As Object)
            Invalidate()
        End Sub

        ''' <summary>
        ''' A checked button gets no press feedback and MouseState resets to OUT, so the checked
        ''' look wins. Without animation, any mouse button sets DOWN. With animation, only the left
        ''' button outside the designer sets DOWN, and a ripple starts at e.Location only if none is
        ''' running. In animated mode, DOWN affects only the image choice, because OnPaint takes
        ''' colours from hover progress there.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If Not Checked Then
                If Not Animated Then
                    MouseState = UI.WinForms.MouseState.DOWN
                    Invalidate()
                Else
                    Dim checkedButton = If(_buttonType = AdvenceButtonType.RadioButton, _Checked, False)
                    If Not checkedButton Then
                        If Not DesignMode Then
                            If e.Button = Windows.Forms.MouseButtons.Left Then
                                MouseState = UI.WinForms.MouseState.DOWN
                                If Not manager.IsAnimating() Then
                                    manager.StartNewAnimation(AnimationDirection.In, e.Location)
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                MouseState = UI.WinForms.MouseState.OUT
            End If
            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>
        ''' Releasing returns to HOVER, because the pointer is still over the control. In animated
        ''' mode the hover-in animation restarts, and nothing runs in the designer.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If Not Checked Then
                MouseState = UI.WinForms.MouseState.HOVER
                If Not Animated Then
                    Invalidate()
                Else
                    If Not DesignMode Then
                        hoverManager.StartNewAnimation(AnimationDirection.In)
                    End If
                End If
            Else
                MouseState = UI.WinForms.MouseState.OUT
            End If
            MyBase.OnMouseUp(e)
        End Sub

        ''' <summary>
        ''' Behaves the same as OnMouseUp: unchecked buttons go to HOVER, and checked ones stay at
        ''' OUT.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            If Not Checked Then
                MouseState = UI.WinForms.MouseState.HOVER
                If Not Animated Then
                    Invalidate()
                Else
                    If Not DesignMode Then
                        hoverManager.StartNewAnimation(AnimationDirection.In)
                    End If
                End If
            Else
                MouseState = UI.WinForms.MouseState.OUT
            End If
            MyBase.OnMouseEnter(e)
        End Sub

        ''' <summary>
        ''' Unlike the other mouse handlers, this one ignores Checked and always sets OUT. In
        ''' animated mode the hover animation runs Out, so the colours blend back to their resting
        ''' values.
        ''' </summary>
        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MouseState = UI.WinForms.MouseState.OUT
            If Not Animated Then
                Invalidate()
            Else
                If Not DesignMode Then
                    hoverManager.StartNewAnimation(AnimationDirection.Out)
                End If
            End If
            MyBase.OnMouseLeave(e)
        End Sub
        ''' <summary>
        ''' Draws one edge line as a strip of the control's rounded outline, so the line follows the
        ''' corners. The bitmap is only stripWidth by stripHeight, so the full-size rounded rectangle is clipped to
        ''' that strip. Right and Bottom shift the rectangle so its far edge lands inside the
        ''' bitmap.
        ''' </summary>
        Private Function DrawLine(ByVal stripWidth As Integer, ByVal stripHeight As Integer, ByVal position As Posisition, ByVal drawColor As Color) As Image
            Dim bmp As Bitmap = New Bitmap(stripWidth, stripHeight)
            Dim g As Graphics
            Dim rect As Rectangle
            Dim gp As GraphicsPath
            Select Case position
                Case Posisition.Top
                    ' Top and Left use the unshifted full rectangle; the strip bitmap crops it to
                    ' its first rows or columns.
                    rect = New Rectangle(0, 0, Width - 1, Height - 1)
                Case Posisition.Left
                    rect = New Rectangle(0, 0, Width - 1, Height - 1)
                Case Posisition.Right
                    ' The shift puts the rectangle's right edge inside the strip. With Width 180
                    ' and LineRight 4, x is -176 and the right edge falls at -176 + 179 = 3.
                    rect = New Rectangle(-Width + _LineRight, 0, Width - 1, Height - 1)
                Case Posisition.Bottom
                    ' With Height 42 and LineBottom 3, y is -39, so the bottom edge falls at -39 +
                    ' 41 = 2, the last row of the strip.
                    rect = New Rectangle(0, -(Height - LineBottom), Width - 1, Height - 1)
            End Select
            g = Graphics.FromImage(bmp)
            g.SmoothingMode = SmoothingMode.HighQuality
            gp = Guna.UI.Lib.GraphicsHelper.RoundRect(rect, _Radius * 2)
            ' The path is filled and then outlined in the same colour, so the antialiased edge is
            ' covered too. The returned bitmap belongs to the caller, which disposes it with
            ' Using.
            Using brush As New SolidBrush(drawColor)
                g.FillPath(brush, gp)
            End Using

            Using pen As Pen = New Pen(drawColor, 1)
                g.DrawPath(pen, gp)
            End Using
            gp.Dispose()
            g.Dispose()
            Return bmp
        End Function
        ''' <summary>
        ''' Paints the body and the border. With Radius above zero it also rebuilds RoundedPath,
        ''' which DrawFocus and the rounded ripple fill read afterwards, so it must run before them
        ''' in every paint. A zero BorderSize still gets a rounded outline at least 1 pixel wide,
        ''' drawn in the body colour.
        ''' </summary>
        Private Sub DrawBackground(ByVal g As Graphics, ByVal edgeColor As Color, ByVal bodyColor As Color)
            g.PixelOffsetMode = PixelOffsetMode.Default
            If _Radius = 0 Then
                g.FillRectangle(New SolidBrush(bodyColor), ClientRectangle)
                ' In square mode a disabled button gets no border, while the rounded branch draws
                ' its outline regardless of Enabled.
                If _borderSize > 0 And Enabled Then
                    PaintHelper.DrawBrushBorder(g, New SolidBrush(edgeColor), ClientRectangle, _borderSize)
                End If
            Else
                ' The rectangle is one pixel smaller than the control so the right and bottom
                ' outline stays inside the client area.
                RoundedPath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), _Radius * 2)
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.FillPath(New SolidBrush(bodyColor), RoundedPath)
                PaintHelper.DrawRoundedBorder(g, If(BorderSize > 0, edgeColor, bodyColor), New Rectangle(0, 0, Width, Height), _Radius, Math.Max(1, _borderSize))
            End If

        End Sub
        ''' <summary>
        ''' The bitmap is the full control size so that, used as a texture, it lines up with
        ''' RoundedPath at the origin. The caller owns and disposes it.
        ''' </summary>
        Private Function CreateBorderBitmap(ByVal borderColor As Color, ByVal rect As Rectangle, ByVal radius As Integer, ByVal border As Integer) As Bitmap
            Dim bmp As Bitmap = New Bitmap(Width, Height)
            Dim g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = SmoothingMode.AntiAlias
            PaintHelper.DrawRoundedBorder(g, borderColor, rect, radius, border)
            g.Dispose()
            Return bmp
        End Function

        ''' <summary>
        ''' With a Graphics, this draws straight onto it and returns Nothing. With Nothing, it draws
        ''' into a new Width by Height bitmap and returns that, disposing only the Graphics it
        ''' created itself. It has no declared return type, so the caller casts the result.
        ''' </summary>
        Private Function DrawRipple(ByVal graph As Graphics)
            Dim w As Integer = Width
            Dim tmp As Bitmap = If(graph Is Nothing, New Bitmap(w, Height), Nothing)
            Dim rippleGraphics As Graphics = If(graph IsNot Nothing, graph, Graphics.FromImage(tmp))
            rippleGraphics.SmoothingMode = SmoothingMode.AntiAlias

            ' One ellipse is drawn per running ripple; when the count is 0, the loop does not run.
            For t As Integer = 0 To manager.GetAnimationCount - 1

                Dim progress As Double = manager.GetProgress(t)
                Dim sourcePoint As Point = manager.GetSource(t)
                ' Opacity falls from alpha 101 at progress 0 to 1 at progress 1; progress 0.25
                ' gives 76.
                Dim brush As SolidBrush = New SolidBrush(Color.FromArgb(CInt(101 - progress * 100), OnPressedColor))

                Try
                    ' The diameter grows to twice the control width at progress 1, centred on the
                    ' press point. With Width 180 at progress 0.5, the diameter is 180, starting
                    ' 90 pixels left of and above the source point.
                    Dim rippleSize As Integer = CInt(progress * w * 2) : rippleGraphics.FillEllipse(brush, New Rectangle(CInt(sourcePoint.X - rippleSize / 2), CInt(sourcePoint.Y - rippleSize / 2), rippleSize, rippleSize))

                Finally
                    ' The Finally disposes the brush even if FillEllipse throws.
                    If brush IsNot Nothing Then brush.Dispose()
                End Try
            Next
            If graph Is Nothing Then rippleGraphics.Dispose()
            Return tmp
        End Function

        ''' <summary>
        ''' Both branches draw only when the control is focused and enabled and FocusedColor is not
        ''' Empty; the ring is 3 pixels wide. The rounded branch reads RoundedPath, so
        ''' DrawBackground must run earlier in the same paint.
        ''' </summary>
        Private Sub DrawFocus(ByVal g As Graphics)
            If _Radius = 0 Then
                If (Focused And Enabled) And _FocusedColor <> Color.Empty Then
                    PaintHelper.DrawBrushBorder(g, New SolidBrush(_FocusedColor), ClientRectangle, 3)
                End If
            Else
                If (Focused And Enabled) And _FocusedColor <> Color.Empty Then
                    ' The ring is drawn onto a full-size bitmap and applied as a texture through
                    ' RoundedPath, so it is clipped to the rounded shape.
                    Using textureImage As Image = CreateBorderBitmap(_FocusedColor, New Rectangle(0, 0, Width, Height), _Radius, 3), txc As New TextureBrush(textureImage)
                        txc.TranslateTransform(0, 0)
                        g.FillPath(txc, RoundedPath)
                    End Using
                End If
            End If
        End Sub
        ''' <summary>
        ''' This stays Nothing until the first paint with Radius above zero; the square branches
        ''' never read it.
        ''' </summary>
        Dim RoundedPath As GraphicsPath
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            ' Painting starts from the resting colours, and the branches below override them.
            Dim edgeColor As Color = _borderColor, fillColor As Color = BaseColor, textColor As Color = ForeColor, lineDrawColor As Color = _LineColor
            If Not Animated Then
                If Checked Then
                    fillColor = CheckedBaseColor
                    edgeColor = CheckedBorderColor
                    textColor = CheckedForeColor
                    lineDrawColor = _CheckedLineColor
                Else
                    ' DOWN also takes the hover colours first; the pressed step below builds on
                    ' them.
                    If MouseState = UI.WinForms.MouseState.DOWN Or MouseState = UI.WinForms.MouseState.HOVER Then
                        fillColor = OnHoverBaseColor
                        edgeColor = OnHoverBorderColor
                        textColor = OnHoverForeColor
                        lineDrawColor = _OnHoverLineColor
                    End If
                    If MouseState = UI.WinForms.MouseState.DOWN Then
                        ' Pressed colours start from the hover colours chosen above, then move
                        ' toward OnPressedColor by _OnPressedDepth.
                        fillColor = GraphicsHelper.GetColorScale(_OnPressedDepth, fillColor, _OnPressedColor)
                        edgeColor = GraphicsHelper.GetColorScale(_OnPressedDepth, edgeColor, _OnPressedColor)
                    End If
                End If
            Else
                ' Checked colours take priority over the hover blend in animated mode as well.
                If Checked Then
                    fillColor = CheckedBaseColor
                    edgeColor = CheckedBorderColor
                    textColor = CheckedForeColor
                    lineDrawColor = _CheckedLineColor
                Else
                    ' Hover progress is scaled to 0 to 100 as the blend amount, so progress 0.4
                    ' gives 40 between the resting and hover colours. The pressed darkening is not
                    ' used in this mode; the ripple gives press feedback instead.
                    fillColor = GraphicsHelper.GetColorScale(CInt(hoverManager.GetProgress() * 100), _baseColor, _OnHoverBaseColor)
                    edgeColor = GraphicsHelper.GetColorScale(CInt(hoverManager.GetProgress() * 100), _borderColor, _OnHoverBorderColor)
                    textColor = GraphicsHelper.GetColorScale(CInt(hoverManager.GetProgress() * 100), ForeColor, _OnHoverForeColor)
                    lineDrawColor = GraphicsHelper.GetColorScale(CInt(hoverManager.GetProgress() * 100), _LineColor, _OnHoverLineColor)
                End If
            End If

            ' This must come first: everything after it paints over the body, and the rounded
            ' branch needs the RoundedPath it builds.
            DrawBackground(g, edgeColor, fillColor)

            If _Radius = 0 Then
                PaintHelper.DrawBorders(g, lineDrawColor, ClientRectangle, _LineTop, _LineLeft, _LineRight, LineBottom)

                DrawFocus(g)
                ' A checked button shows CheckedImage. Hover or DOWN shows OnHoverImage, or Image
                ' when OnHoverImage is Nothing. Otherwise Image is shown.
                Dim newImage As Image = If(Checked, _CheckedImage, If(MouseState = UI.WinForms.MouseState.HOVER Or MouseState = UI.WinForms.MouseState.DOWN, If(_OnHoverImage IsNot Nothing, _OnHoverImage, Image), Image))
                DrawContent(g, textColor, newImage)
                ' The ripple is drawn after the content, so it overlays text and image. DrawRipple
                ' runs on every paint while Animated and the depth is nonzero; when no ripple is
                ' running it draws nothing, and its return value is not needed here.
                If Animated Then
                    If _OnPressedDepth <> 0 Then
                        DrawRipple(g)
                    End If
                End If
            Else
                ' Each strip bitmap has exactly the strip's size and is drawn at its edge. The
                ' right strip starts at Width - LineRight, for example 180 - 4 = 176. Later strips
                ' paint over the corner overlaps of earlier ones.
                If LineTop > 0 Then
                    Using line As Image = DrawLine(Width, LineTop, Posisition.Top, lineDrawColor)
                        g.DrawImageUnscaled(line, New Rectangle(0, 0, Width, LineTop))
                    End Using
                End If
                If LineLeft > 0 Then
                    Using line As Image = DrawLine(LineLeft, Height, Posisition.Left, lineDrawColor)
                        g.DrawImageUnscaled(line, New Rectangle(0, 0, LineLeft, Height))
                    End Using
                End If
                If LineRight > 0 Then
                    Using line As Image = DrawLine(LineRight, Height, Posisition.Right, lineDrawColor)
                        g.DrawImageUnscaled(line, New Rectangle(Width - LineRight, 0, LineRight, Height))
                    End Using
                End If
                If LineBottom > 0 Then
                    Using line As Image = DrawLine(Width, LineBottom, Posisition.Bottom, lineDrawColor)
                        g.DrawImageUnscaled(line, New Rectangle(0, Height - LineBottom, Width, LineBottom))
                    End Using
                End If
                ' The same order as the square branch is kept: focus ring, then content, then
                ' ripple.
                DrawFocus(g)
                Dim newImage As Image = If(Checked, _CheckedImage, If(MouseState = UI.WinForms.MouseState.HOVER Or MouseState = UI.WinForms.MouseState.DOWN, If(_OnHoverImage IsNot Nothing, _OnHoverImage, Image), Image))
                DrawContent(g, textColor, newImage)
                ' The ripple bitmap is built only while manager reports a running animation, which
                ' avoids a full-size allocation on every idle paint.
                If Animated And _OnPressedDepth <> 0 Then
                    If manager.IsAnimating Then
                        ' The ripple bitmap is applied as a texture through RoundedPath, so it
                        ' stays inside the rounded corners. In the square branch it is drawn
                        ' straight onto the control instead.
                        Using textureImage As Image = CType(DrawRipple(Nothing), Bitmap), fillBrush As New TextureBrush(textureImage)
                            fillBrush.TranslateTransform(0, 0)
                            g.FillPath(fillBrush, RoundedPath)
                        End Using
                    End If
                End If
            End If

            ' The disabled overlay is painted last so it covers everything drawn above. The
            ' rounded branch rebuilds RoundedPath itself instead of relying on the earlier one.
            If Not Enabled Then
                g.PixelOffsetMode = PixelOffsetMode.Default
                If _Radius = 0 Then
                    PaintHelper.FillBorderRectangle(g, ClientRectangle)
                Else
                    RoundedPath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), _Radius * 2)
                    PaintHelper.FillAndOutlinePath(g, RoundedPath)
                End If
            End If
            ' The base call raises the Paint event after the custom drawing, so Paint handlers
            ' draw on top of it.
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' These are fixed gaps: 10 pixels between the image and its edge, and 8 between the text
        ''' and the image or edge. ImageOffsetX and TextOffsetX add to them.
        ''' </summary>
        Dim _ImagePadding As Integer = 10
        Dim _TextPadding As Integer = 8

        ''' <summary>
        ''' Text is drawn before the image. The centred text-and-image case returns early after
        ''' drawing both, so the image is not drawn twice. With left alignment and defaults, the
        ''' image sits at x 10 and the text starts at 20 + 10 + 8 = 38.
        ''' </summary>
        Private Sub DrawContent(ByVal g As Graphics, ByVal textColor As Color, ByVal img As Image)
            Dim imageOffset As Integer = _ImagePadding + _ImageOffsetX
            Dim textOffset As Integer = _TextPadding + _TextOffsetX
            Dim imageSpace As Integer = _ImageSize.Width + imageOffset

            PaintHelper.ApplyTextRenderingHint(g, _TextRenderingHint)
            g.PixelOffsetMode = PixelOffsetMode.HighQuality
            If Not String.IsNullOrEmpty(Text) Then
                Using baseBrush As SolidBrush = New SolidBrush(textColor)
                    Select Case TextAlign
                        Case HorizontalAlignment.Center
                            ' When ImageAlign differs from TextAlign, the text is laid out as if
                            ' there were no image, so the two can overlap.
                            If img Is Nothing Or ImageAlign <> TextAlign Then
                                PaintHelper.DrawCenteredText(g, Text, Font, textColor, ClientRectangle, StringAlignment.Center)
                            Else
                                ' Centres image and text as one group. Example: Width 180,
                                ' ImageSize.Width 20 and text 60 wide give centerX 90 and contentLeft 90 - 40 =
                                ' 50. With textOffset 8 the image starts at 46 and the text at 74.
                                Dim centerX As Integer = CInt(Width / 2), contentLeft As Integer = centerX - CInt(CInt(ImageSize.Width + g.MeasureString(Text, Font).Width) / 2)
                                PaintHelper.DrawImageInBounds(g, img, ImageSize, contentLeft - CInt(textOffset / 2), MiddleLeft())
                                PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(contentLeft + ImageSize.Width + CInt(textOffset / 2), 0, Width, Height), StringAlignment.Near)
                                Return
                            End If
                        Case HorizontalAlignment.Left
                            If img Is Nothing Or ImageAlign <> TextAlign Then
                                PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(textOffset, 0, Width, Height), StringAlignment.Near)
                            Else
                                PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(ImageSize.Width + imageOffset + textOffset, 0, Width, Height), StringAlignment.Near)
                            End If
                        Case HorizontalAlignment.Right
                            If img Is Nothing Or ImageAlign <> TextAlign Then
                                ' Without an image, the rectangle shifts left by textOffset - 3,
                                ' which is 5 with defaults, so far-aligned text ends 5 pixels from
                                ' the right edge.
                                PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(-(textOffset - 3), 0, Width, Height), StringAlignment.Far)
                            Else
                                ' With default sizes imageSpace is 30, so the text's right edge sits 35
                                ' pixels in from the control's right edge. That is to the left of
                                ' the image, which starts at Width - 30.
                                PaintHelper.DrawCenteredText(g, Text, Font, textColor, New Rectangle(-(imageSpace + textOffset - 3), 0, Width, Height), StringAlignment.Far)
                            End If

                    End Select
                End Using
            End If
            ' The image is drawn even when Text is empty; each alignment uses MiddleLeft for the
            ' vertical position.
            If img IsNot Nothing Then
                Select Case ImageAlign
                    Case HorizontalAlignment.Center
                        PaintHelper.DrawImageInBounds(g, img, ImageSize, CenterLeft(), MiddleLeft())
                    Case HorizontalAlignment.Left
                        PaintHelper.DrawImageInBounds(g, img, ImageSize, imageOffset, MiddleLeft())
                    Case HorizontalAlignment.Right
                        PaintHelper.DrawImageInBounds(g, img, ImageSize, Width - imageSpace, MiddleLeft())
                End Select
            End If
        End Sub

        ''' <summary>
        ''' This returns the x at which an ImageSize-wide image is centred: Width 180 and width 20
        ''' give 90 - 10 = 80. CInt rounds halves to even, so Width 181 gives CInt(90.5) = 90.
        ''' </summary>
        Private Function CenterLeft() As Integer
            Return CInt(Width / 2) - CInt(_ImageSize.Width / 2)
        End Function

        ''' <summary>
        ''' Despite its name, this returns the top y that centres the image vertically: Height 42
        ''' and image height 20 give 21 - 10 = 11. Height 43 gives CInt(21.5) = 22, so 12.
        ''' </summary>
        Private Function MiddleLeft() As Integer
            Return CInt(Height / 2) - CInt(_ImageSize.Height / 2)
        End Function
    End Class
End Namespace
#End Region
