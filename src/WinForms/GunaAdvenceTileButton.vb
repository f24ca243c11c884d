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

        Dim btnDialog As DialogResult = DialogResult.None
        Public Property DialogResult As DialogResult Implements IButtonControl.DialogResult
            Get
                Return btnDialog
            End Get
            Set(ByVal value As DialogResult)
                btnDialog = value
            End Set
        End Property

        ''' <summary>
        ''' Being the form's default button does not change how this control paints.
        ''' </summary>
        Public Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
        End Sub

        Public Sub PerformClick() Implements IButtonControl.PerformClick
            ' This goes through OnClick, so toggle and radio rules apply just as they do for a
            ' mouse click.
            If Enabled Then OnClick(EventArgs.Empty)
        End Sub

#End Region


        Private btnFocusedColor As Color = Color.Empty
        Public Property FocusedColor As Color
            Get
                Return btnFocusedColor
            End Get
            Set(value As Color)
                btnFocusedColor = value
                Invalidate()
            End Set
        End Property

        Private btnUTB As Boolean = False
        ''' <summary>
        ''' When on, every paint renders each visible sibling behind that overlaps this control, so
        ''' the cost grows with overlapping controls.
        ''' </summary>
        <DefaultValue(False)>
        Public Property UseTransfarantBackground As Boolean
            Get
                Return btnUTB
            End Get
            Set(value As Boolean)
                btnUTB = value
                Invalidate()
            End Set
        End Property

        Private btnType As AdvenceButtonType = AdvenceButtonType.DefaultButton
        <DefaultValue(AdvenceButtonType.DefaultButton)>
        Public Property ButtonType As AdvenceButtonType
            Get
                Return btnType
            End Get
            Set(value As AdvenceButtonType)
                btnType = value
                Invalidate()
            End Set
        End Property

        Private txtTR As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault
        <DefaultValue(DrawingTextRenderingHint.SystemDefault)>
        Public Property TextRenderingHint As DrawingTextRenderingHint
            Get
                Return txtTR
            End Get
            Set(value As DrawingTextRenderingHint)
                txtTR = value
                Invalidate()
            End Set
        End Property

        Public Event CheckedChanged As EventHandler
        Dim boolT As Boolean
        <DefaultValue(False)>
        Public Property Checked As Boolean
            Get
                Return boolT
            End Get
            Set(value As Boolean)
                ' UncheckOthers runs only in RadioButton mode and only when set to True.
                ' CheckedChanged is raised on every assignment, even if the value is the same.
                boolT = value
                If btnType = AdvenceButtonType.RadioButton Then
                    If value Then
                        UncheckOthers()
                    End If
                End If
                Invalidate()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Dim imgChecked As Image
        Public Property CheckedImage As Image
            Get
                Return imgChecked
            End Get
            Set(value As Image)
                imgChecked = value
                Invalidate()
            End Set
        End Property

        Dim clCheckedBase As Color
        Public Property CheckedBaseColor As Color
            Get
                Return clCheckedBase
            End Get
            Set(value As Color)
                clCheckedBase = value
                Invalidate()
            End Set
        End Property

        Dim clCheckedFore As Color
        Public Property CheckedForeColor As Color
            Get
                Return clCheckedFore
            End Get
            Set(value As Color)
                clCheckedFore = value
                Invalidate()
            End Set
        End Property

        Dim clCheckedBorder As Color
        Public Property CheckedBorderColor As Color
            Get
                Return clCheckedBorder
            End Get
            Set(value As Color)
                clCheckedBorder = value
                Invalidate()
            End Set
        End Property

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

        Dim stImg As Image
        Public Property Image As Image
            Get
                Return stImg
            End Get
            Set(value As Image)
                stImg = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The default matches the 52 px default image set in the constructor.
        ''' </summary>
        Dim stImgS As Size = New Size(52, 52)
        Public Property ImageSize As Size
            Get
                Return stImgS
            End Get
            Set(value As Size)
                stImgS = value
                Invalidate()
            End Set
        End Property

        Dim intR As Integer = 0
        <DefaultValue(0)>
        Public Property Radius As Integer
            Get
                Return intR
            End Get
            Set(value As Integer)
                intR = value
                ' Rounded corners need the area outside the path to show the parent, so any
                ' positive radius forces a transparent BackColor.
                If (value > 0) And (BackColor <> Color.Transparent) Then
                    BackColor = Color.Transparent
                End If
                Invalidate()
            End Set
        End Property

        Dim clBase As Color
        Public Property BaseColor As Color
            Get
                Return clBase
            End Get
            Set(value As Color)
                clBase = value
                Invalidate()
            End Set
        End Property

        Dim intTextOffsetY As Integer = 0
        <DefaultValue(0)>
        Public Property TextImageOffsetY As Integer
            Get
                Return intTextOffsetY
            End Get
            Set(value As Integer)
                intTextOffsetY = value
                Invalidate()
            End Set
        End Property

        Dim intBS As Integer = 0
        <DefaultValue(0)>
        Public Property BorderSize As Integer
            Get
                Return intBS
            End Get
            Set(value As Integer)
                ' Values above 3 are stored as 3, so 5 becomes 3.
                intBS = Math.Min(3, value)
                Invalidate()
            End Set
        End Property

        Dim clBorder As Color = Color.Black
        Public Property BorderColor As Color
            Get
                Return clBorder
            End Get
            Set(value As Color)
                clBorder = value
                Invalidate()
            End Set
        End Property

        Dim clBorderOnHover As Color = Color.Black
        Public Property OnHoverBorderColor As Color
            Get
                Return clBorderOnHover
            End Get
            Set(value As Color)
                clBorderOnHover = value
                Invalidate()
            End Set
        End Property

        Dim clFontOnHover As Color = Color.White
        Public Property OnHoverForeColor As Color
            Get
                Return clFontOnHover
            End Get
            Set(value As Color)
                clFontOnHover = value
                Invalidate()
            End Set
        End Property

        Dim clBaseOnHover As Color = Color.FromArgb(103, 58, 183)
        Public Property OnHoverBaseColor As Color
            Get
                Return clBaseOnHover
            End Get
            Set(value As Color)
                clBaseOnHover = value
                Invalidate()
            End Set
        End Property

        Dim imgOH As Image
        Public Property OnHoverImage As Image
            Get
                Return imgOH
            End Get
            Set(value As Image)
                imgOH = value
                Invalidate()
            End Set
        End Property

        Dim clOnPressed As Color = Color.Black
        Public Property OnPressedColor As Color
            Get
                Return clOnPressed
            End Get
            Set(value As Color)
                clOnPressed = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Without animation this is the blend amount toward OnPressedColor; with animation, 0
        ''' turns the ripple off.
        ''' </summary>
        Dim intOPD As Integer = 30
        <DefaultValue(30)>
        Public Property OnPressedDepth As Integer
            Get
                Return intOPD
            End Get
            Set(value As Integer)
                intOPD = value
                Invalidate()
            End Set
        End Property

        Dim boolAnimated As Boolean
        <DefaultValue(False)>
        Public Property Animated As Boolean
            Get
                Return boolAnimated
            End Get
            Set(value As Boolean)
                ' No Invalidate here; the new mode shows on the next repaint.
                boolAnimated = value
            End Set
        End Property

        Dim intLineBottom As Integer
        <DefaultValue(0)>
        Public Property LineBottom As Integer
            Get
                Return intLineBottom
            End Get
            Set(value As Integer)
                intLineBottom = value
                Invalidate()
            End Set
        End Property

        Dim intLineTop As Integer
        <DefaultValue(0)>
        Public Property LineTop As Integer
            Get
                Return intLineTop
            End Get
            Set(value As Integer)
                intLineTop = value
                Invalidate()
            End Set
        End Property

        Dim intLineLeft As Integer
        <DefaultValue(0)>
        Public Property LineLeft As Integer
            Get
                Return intLineLeft
            End Get
            Set(value As Integer)
                intLineLeft = value
                Invalidate()
            End Set
        End Property

        Dim intLineRight As Integer
        <DefaultValue(0)>
        Public Property LineRight As Integer
            Get
                Return intLineRight
            End Get
            Set(value As Integer)
                intLineRight = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' This field backs OnHoverLineColor, while clLineOnHover below backs LineColor. OnPaint
        ''' uses clLineOnHover as the resting line colour.
        ''' </summary>
        Dim clLine As Color = PaintHelper.AccentColors.PressedAccent
        Public Property OnHoverLineColor As Color
            Get
                Return clLine
            End Get
            Set(value As Color)
                clLine = value
                Invalidate()
            End Set
        End Property

        Dim clLineOnHover As Color = PaintHelper.AccentColors.PressedAccent
        Public Property LineColor As Color
            Get
                Return clLineOnHover
            End Get
            Set(value As Color)
                clLineOnHover = value
                Invalidate()
            End Set
        End Property

        Dim clLinec As Color
        Public Property CheckedLineColor As Color
            Get
                Return clLinec
            End Get
            Set(value As Color)
                clLinec = value
                Invalidate()
            End Set
        End Property

        Dim flatSpeed As Single = 0.03F
        <DefaultValue(0.03)>
        Public Property AnimationSpeed As Single
            Get
                Return flatSpeed
            End Get
            Set(value As Single)
                ' Out-of-range values (0 or less, or above 10) fall back to 1.0, not to the
                ' default. This value is read only by InitializeAnimator, which builds the
                ' managers once, from the constructor.
                If (value <= 0.0F) Or (value > 10.0F) Then
                    flatSpeed = 1.0F
                Else
                    flatSpeed = value
                End If
                If AnimationMngr IsNot Nothing Then AnimationMngr.Increment = flatSpeed
            End Set
        End Property


        Dim flatSpeedHv As Single = 0.07F
        <DefaultValue(0.07)>
        Public Property AnimationHoverSpeed As Single
            Get
                Return flatSpeedHv
            End Get
            Set(value As Single)
                ' Same range rule as AnimationSpeed: 0 or less, or above 10, becomes 1.0.
                If (value <= 0.0F) Or (value > 10.0F) Then
                    flatSpeedHv = 1.0F
                Else
                    flatSpeedHv = value
                End If
                If SwitchAnimationMngr IsNot Nothing Then SwitchAnimationMngr.Increment = flatSpeedHv
            End Set
        End Property

#Region "Control animator"

        Private AnimationMngr As AnimationManager
        Private SwitchAnimationMngr As AnimationManager

        Private Sub InitializeAnimator()
            ' The press ripple uses EaseOut, and the hover fade below is Linear. Both progress
            ' handlers only repaint.
            If AnimationMngr Is Nothing Then
                AnimationMngr = New AnimationManager(False) With {
                    .Increment = flatSpeed,
                    .AnimationType = AnimationType.EaseOut
                }
                AddHandler AnimationMngr.OnAnimationProgress, AddressOf onAnimationProgress
            End If

            If SwitchAnimationMngr Is Nothing Then
                SwitchAnimationMngr = New AnimationManager(True) With {
                    .Increment = flatSpeedHv,
                    .AnimationType = AnimationType.Linear
                }
                AddHandler SwitchAnimationMngr.OnAnimationProgress, AddressOf onAnimationProgress2
            End If
        End Sub

        Private Sub onAnimationProgress2(sender As Object)
            Invalidate()
        End Sub

        Private Sub onAnimationProgress(sender As Object)
            Invalidate()
        End Sub

#End Region

#Region "Internal rendering logic"
        Public MouseState As MouseState = MouseState.OUT
        Private shapePath As GraphicsPath
        Private Radius2 As Integer = 2

        Public Sub New()
            stImg = Resources.Cat_Profile_52px
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True
            Font = PaintHelper.HeaderFont
            ForeColor = Color.White
            Size = New Size(160, 160)
            InitializeAnimator()

            clCheckedBase = Color.Gray
            clCheckedBorder = Color.Black
            clLinec = Color.DimGray
            clCheckedFore = Color.White
            ' CheckedImage starts as the default image. Assigning Image later does not change
            ' CheckedImage.
            imgChecked = stImg
            clBase = PaintHelper.AccentColors.PrimaryAccent
            clBaseOnHover = PaintHelper.AccentColors.HoverAccent
        End Sub

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            If btnUTB Then
                Dim graph As Graphics = e.Graphics
                graph.SmoothingMode = SmoothingMode.AntiAlias
                graph.PixelOffsetMode = PixelOffsetMode.HighQuality
                graph.CompositingQuality = CompositingQuality.GammaCorrected
                If Parent IsNot Nothing Then
                    ' The base background paint must show the parent through the control, so
                    ' BackColor is forced to Transparent whenever this mode paints with a parent.
                    BackColor = Color.Transparent
                    Dim index As Integer = Parent.Controls.GetChildIndex(Me)
                    ' Walk the siblings behind this control, from the back forward, so nearer ones
                    ' overdraw farther ones. In WinForms a higher child index is further back, so
                    ' only indices above our own are behind us.
                    For i As Integer = Parent.Controls.Count - 1 To index + 1 Step -1
                        Dim c As Control = Parent.Controls(i)
                        Dim controlRect As Rectangle = c.Bounds
                        If controlRect.IntersectsWith(Bounds) AndAlso c.Visible Then
                            Dim bmpImage As Bitmap = New Bitmap(c.Width, c.Height, graph)
                            c.DrawToBitmap(bmpImage, c.ClientRectangle)
                            ' Move the origin to the sibling's position relative to this control.
                            ' For example, a sibling at Left 10 under a button at Left 40 is drawn
                            ' at x = -30. The next transform undoes this shift.
                            graph.TranslateTransform(c.Left - Left, c.Top - Top)
                            graph.DrawImage(bmpImage, Point.Empty)
                            graph.TranslateTransform(Left - c.Left, Top - c.Top)
                            bmpImage.Dispose()
                        End If
                    Next i
                End If
            End If
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            Select Case btnType
                Case AdvenceButtonType.RadioButton
                    ' In radio mode a click can only check; unchecking happens through another
                    ' button in the group.
                    If Not boolT Then
                        Checked = True
                    End If
                Case AdvenceButtonType.ToogleButton
                    If Not boolT Then
                        Checked = True
                    Else
                        Checked = False
                    End If
            End Select
            ' Checked is already updated here, so a toggle that has just become checked does not
            ' take focus.
            If Not boolT Then
                Focus()
            End If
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

        Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
            ' Space and Return act as a click, including the toggle and radio handling.
            If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Return Then
                PerformClick()
                kevent.Handled = True
            End If
            MyBase.OnKeyDown(kevent)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            ' A checked button ignores press styling and resets to OUT, because OnPaint uses the
            ' checked colours anyway.
            If Not Checked Then
                If Not Animated Then
                    MouseState = MouseState.DOWN
                    Invalidate()
                ElseIf Not (btnType = AdvenceButtonType.RadioButton AndAlso boolT) Then
                    If Not DesignMode Then
                        ' Ripples start only for the left button, outside the designer, and only
                        ' when no ripple is running.
                        If e.Button = MouseButtons.Left Then
                            MouseState = MouseState.DOWN
                            If Not AnimationMngr.IsAnimating() Then
                                AnimationMngr.StartNewAnimation(AnimationDirection.In, e.Location)
                            End If
                        End If
                    End If
                End If
            Else
                MouseState = MouseState.OUT
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If Not Checked Then
                ' Releasing returns to hover, since the pointer is still over the control.
                MouseState = MouseState.HOVER
                If Not Animated Then
                    Invalidate()
                ElseIf Not DesignMode Then
                    SwitchAnimationMngr.StartNewAnimation(AnimationDirection.In)
                End If
            Else
                MouseState = MouseState.OUT
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            If Not Checked Then
                MouseState = MouseState.HOVER
                If Not Animated Then
                    Invalidate()
                ElseIf Not DesignMode Then
                    SwitchAnimationMngr.StartNewAnimation(AnimationDirection.In)
                End If
            Else
                ' A checked button never enters HOVER, so hover colours and images do not override
                ' checked ones.
                MouseState = MouseState.OUT
            End If
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            ' Leaving always clears the state, checked or not; in animated mode the hover colours
            ' fade out.
            MouseState = MouseState.OUT
            If Not Animated Then
                Invalidate()
            ElseIf Not DesignMode Then
                SwitchAnimationMngr.StartNewAnimation(AnimationDirection.Out)
            End If
            MyBase.OnMouseLeave(e)
        End Sub

        ''' <summary>
        ''' Draws a full-size rounded rectangle shifted so that only one edge strip lands in the W x
        ''' H bitmap. The strip then keeps the control's rounded corners.
        ''' </summary>
        Private Function DrawBorder(W As Integer, H As Integer, pos As Posisition, lineColor As Color) As Image
            Dim bmg = New Bitmap(W, H)
            Dim stringRect As Rectangle
            Select Case pos
                Case Posisition.Top
                    stringRect = New Rectangle(0, 0, Width - 1, Height - 1)
                Case Posisition.Left
                    stringRect = New Rectangle(0, 0, Width - 1, Height - 1)
                Case Posisition.Right
                    ' For the right strip the rectangle starts at -(Width - LineRight). With Width
                    ' 160 and LineRight 4 it spans -156..3, so the 4-pixel bitmap holds its right
                    ' edge.
                    stringRect = New Rectangle(0 - Width + intLineRight, 0, Width - 1, Height - 1)
                Case Posisition.Bottom
                    ' For the bottom strip the rectangle is shifted up by Height - LineBottom, so
                    ' its bottom edge falls inside the strip bitmap.
                    stringRect = New Rectangle(0, 0 - (Height - intLineBottom), Width - 1, Height - 1)
            End Select
            Dim g = Graphics.FromImage(bmg)
            g.SmoothingMode = SmoothingMode.HighQuality
            Dim path = GraphicsHelper.RoundRect(stringRect, Radius * 2)
            Using brush = New SolidBrush(lineColor)
                g.FillPath(brush, path)
            End Using
            Using pen = New Pen(lineColor, 1.0F)
                g.DrawPath(pen, path)
            End Using
            g.Dispose()
            Return bmg
        End Function

        Private Sub DrawBackground(graph As Graphics, borderClr As Color, fillClr As Color)
            graph.PixelOffsetMode = PixelOffsetMode.Default
            If Radius = 0 Then
                graph.FillRectangle(New SolidBrush(fillClr), ClientRectangle)
                If BorderSize > 0 And Enabled Then
                    PaintHelper.DrawBrushBorder(graph, New SolidBrush(borderClr), ClientRectangle, BorderSize)
                End If
            Else
                ' shapePath is rebuilt here and reused later by DrawFocus and the ripple fill.
                ' DrawBackground must therefore run before them in every rounded paint.
                shapePath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                graph.SmoothingMode = SmoothingMode.AntiAlias
                graph.FillPath(New SolidBrush(fillClr), shapePath)
                ' When BorderSize is 0, the outline is still drawn at thickness 1 but in the fill
                ' colour, so the edge shows no separate border colour.
                PaintHelper.DrawRoundedBorder(graph, If(BorderSize > 0, borderClr, fillClr), New Rectangle(0, 0, Width, Height), intR, Math.Max(1, BorderSize))
            End If
        End Sub

        Private Function CreateBorderBitmap(borderClr As Color, rect As Rectangle, cornerRadius As Integer, thickness As Integer) As Bitmap
            Dim bmp As Bitmap = New Bitmap(Width, Height)
            Dim g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = SmoothingMode.AntiAlias
            PaintHelper.DrawRoundedBorder(g, borderClr, rect, cornerRadius, thickness)
            g.Dispose()
            Return bmp
        End Function

        Private Function DrawRipple(graph As Graphics) As Object
            Dim w As Integer = Width
            ' When graph is Nothing, the ripple is drawn into a new control-sized bitmap and that
            ' bitmap is returned. Otherwise it is drawn straight onto graph and Nothing is
            ' returned.
            Dim bmp As Bitmap = If(graph Is Nothing, New Bitmap(w, Height), Nothing)
            Dim g As Graphics = If(graph IsNot Nothing, graph, Graphics.FromImage(bmp))
            g.SmoothingMode = SmoothingMode.AntiAlias
            ' Several ripples can run at once; each one keeps its own progress and source point.
            For i As Integer = 0 To AnimationMngr.GetAnimationCount() - 1
                Dim progress As Double = AnimationMngr.GetProgress(i)
                Dim source As Point = AnimationMngr.GetSource(i)
                ' Alpha fades as progress grows. Progress 0 gives 101, progress 0.5 gives 51 and
                ' progress 1 gives 1.
                Using rippleBrush As Brush = New SolidBrush(Color.FromArgb(CInt(101 - progress * 100), OnPressedColor))
                    ' The diameter grows to twice the width and is centred on the press point.
                    ' With progress 0.5 and Width 160 it is 160 px.
                    Dim rippleSize As Integer = CInt(progress * w * 2)
                    g.FillEllipse(rippleBrush, New Rectangle(CInt(source.X - rippleSize / 2), CInt(source.Y - rippleSize / 2), rippleSize, rippleSize))
                End Using
            Next
            If graph Is Nothing Then g.Dispose()
            Return bmp
        End Function

        Private Sub DrawFocus(graph As Graphics)
            If Radius = 0 Then
                If Focused And Enabled And FocusedColor <> Color.Empty Then
                    PaintHelper.DrawBrushBorder(graph, New SolidBrush(FocusedColor), ClientRectangle, 3)
                End If
            ElseIf Focused And Enabled And FocusedColor <> Color.Empty Then
                ' The focus ring is drawn into a bitmap and used as a texture. Filling shapePath
                ' with it keeps the ring inside the rounded corners.
                Using textureImage As Image = CreateBorderBitmap(FocusedColor, New Rectangle(0, 0, Width, Height), intR, 3), focusBrush As New TextureBrush(textureImage)
                    focusBrush.TranslateTransform(0.0F, 0.0F)
                    graph.FillPath(focusBrush, shapePath)
                End Using
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim graph As Graphics = e.Graphics
            Dim borderClr As Color = clBorder
            Dim fillClr As Color = BaseColor
            Dim foreClr As Color = ForeColor
            Dim lineClr As Color = clLineOnHover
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
                        ' The fill and border are blended toward OnPressedColor by OnPressedDepth.
                        ' This happens on top of the hover colours chosen just above.
                        fillClr = GraphicsHelper.GetColorScale(intOPD, fillClr, clOnPressed)
                        borderClr = GraphicsHelper.GetColorScale(intOPD, borderClr, clOnPressed)
                    End If
                End If
            ElseIf Checked Then
                fillClr = CheckedBaseColor
                borderClr = CheckedBorderColor
                foreClr = CheckedForeColor
                lineClr = CheckedLineColor
            Else
                ' Hover progress 0..1 is scaled to 0..100 for GetColorScale, so 0.35 gives 35
                ' between the resting and hover colours.
                fillClr = GraphicsHelper.GetColorScale(CInt(SwitchAnimationMngr.GetProgress() * 100), BaseColor, OnHoverBaseColor)
                borderClr = GraphicsHelper.GetColorScale(CInt(SwitchAnimationMngr.GetProgress() * 100), BorderColor, OnHoverBorderColor)
                foreClr = GraphicsHelper.GetColorScale(CInt(SwitchAnimationMngr.GetProgress() * 100), ForeColor, OnHoverForeColor)
                lineClr = GraphicsHelper.GetColorScale(CInt(SwitchAnimationMngr.GetProgress() * 100), LineColor, OnHoverLineColor)
            End If
            DrawBackground(graph, borderClr, fillClr)
            ' Square tiles draw edge lines directly. Rounded tiles use clipped strip bitmaps so
            ' the lines follow the corners.
            If Radius = 0 Then
                PaintHelper.DrawBorders(graph, lineClr, ClientRectangle, intLineTop, intLineLeft, intLineRight, intLineBottom)
                DrawFocus(graph)
                ' A checked button always shows CheckedImage. On hover or press, OnHoverImage is
                ' shown when set; otherwise Image is shown.
                DrawContent(graph, foreClr, If(Checked, imgChecked, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image)))
                If Animated Then
                    If OnPressedDepth <> 0 Then
                        DrawRipple(graph)
                    End If
                End If
            Else
                If intLineTop > 0 Then
                    Using strip As Image = DrawBorder(Width, intLineTop, Posisition.Top, lineClr)
                        graph.DrawImage(strip, New Rectangle(0, 0, Width, intLineTop))
                    End Using
                End If
                If intLineLeft > 0 Then
                    Using strip As Image = DrawBorder(intLineLeft, Height, Posisition.Left, lineClr)
                        graph.DrawImage(strip, New Rectangle(0, 0, intLineLeft, Height))
                    End Using
                End If
                If intLineRight > 0 Then
                    Using strip As Image = DrawBorder(intLineRight, Height, Posisition.Right, lineClr)
                        graph.DrawImage(strip, New Rectangle(Width - intLineRight, 0, intLineRight, Height))
                    End Using
                End If
                If intLineBottom > 0 Then
                    Using strip As Image = DrawBorder(Width, intLineBottom, Posisition.Bottom, lineClr)
                        graph.DrawImage(strip, New Rectangle(0, Height - intLineBottom, Width, intLineBottom))
                    End Using
                End If
                DrawFocus(graph)
                DrawContent(graph, foreClr, If(Checked, imgChecked, If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, If(OnHoverImage IsNot Nothing, OnHoverImage, Image), Image)))
                ' In the rounded case the ripple is drawn only while it is animating, and it is
                ' clipped to shapePath so it stays inside the corners.
                If Animated And OnPressedDepth <> 0 Then
                    If AnimationMngr.IsAnimating() Then
                        Using textureImage As Image = CType(DrawRipple(Nothing), Bitmap), rippleBrush As New TextureBrush(textureImage)
                            rippleBrush.TranslateTransform(0.0F, 0.0F)
                            graph.FillPath(rippleBrush, shapePath)
                        End Using
                    End If
                End If
            End If
            ' The disabled overlay is painted last so it covers the content, lines and ripple.
            If Not Enabled Then
                graph.PixelOffsetMode = PixelOffsetMode.Default
                If intR = 0 Then
                    PaintHelper.FillBorderRectangle(graph, ClientRectangle)
                Else
                    shapePath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
                    PaintHelper.FillAndOutlinePath(graph, shapePath)
                End If
            End If
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawContent(graph As Graphics, textColor As Color, img As Image)
            ' Half the offset moves the image up and half moves the text down. With
            ' TextImageOffsetY 10 the offset is 12, giving a 12 px gap between image and text.
            Dim offset As Integer = Radius2 + TextImageOffsetY
            PaintHelper.ApplyTextRenderingHint(graph, txtTR)
            graph.PixelOffsetMode = PixelOffsetMode.HighQuality
            If Text <> "" Then
                Using textBrush As New SolidBrush(textColor)
                    If img Is Nothing Then
                        ' With no image, the text alone is centred both ways.
                        PaintHelper.DrawCenteredText(graph, Text, Font, textColor, ClientRectangle, StringAlignment.Center)
                        Return
                    End If
                    Dim centerY As Integer = CInt(Height / 2)
                    Dim y As Integer
                    Dim textSize As SizeF = graph.MeasureString(Text, Font)
                    ' This centres the image-plus-text block vertically. With Height 160,
                    ' ImageSize 52 and text 20 high, y = 80 - 36 = 44. CInt rounds halves to even,
                    ' so a height of 161 gives a centre of 80.
                    y = centerY - CInt(CInt(ImageSize.Height + textSize.Height) / 2)
                    ' Top padding pushes the block down and bottom padding pushes it up.
                    y = y + Padding.Top
                    y = y - Padding.Bottom
                    PaintHelper.DrawImageInBounds(graph, img, ImageSize, GetImageX(), y - CInt(offset / 2))
                    Using format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
                        graph.DrawString(Text, Font, textBrush, New Rectangle(Padding.Left, y + ImageSize.Height + CInt(offset / 2), Width - Padding.Right * 2, Height), format)
                        Return
                    End Using
                End Using
            End If
            ' With no text, the image is centred on both axes.
            If img IsNot Nothing Then
                PaintHelper.DrawImageInBounds(graph, img, ImageSize, GetImageX(), GetImageY())
            End If
        End Sub

        Private Function GetImageX() As Integer
            ' Example: Width 160 and an image 52 wide give x = 80 - 26 = 54.
            Return CInt(Width / 2) - CInt(ImageSize.Width / 2)
        End Function

        Private Function GetImageY() As Integer
            Return CInt(Height / 2) - CInt(ImageSize.Height / 2)
        End Function

#End Region

        Public Enum Posisition As Integer
            Top = 0
            Left = 1
            Right = 2
            Bottom = 3
            None = 4
        End Enum

    End Class

End Namespace
