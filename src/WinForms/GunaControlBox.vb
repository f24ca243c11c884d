' A caption button for a form that closes the form, toggles it between maximized and normal, or
' minimizes it, depending on ControlBoxType, unless CustomClick is set. Setters for colors, theme
' and type rebuild cached icon bitmaps through ConstructImages and then repaint. Mouse handlers
' update the public MouseState and either repaint at once or start an AnimationManager whose
' progress events repaint. OnPaint picks DrawControlBox when Animated and DrawControlBox2
' otherwise; both fill the background, then draw a cached bitmap for the Windows10 theme or a font
' glyph for any other theme. The constructor creates the animators, because the animated mouse
' handlers and DrawControlBox use them without checking for Nothing.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.Animation.Material
Imports Guna.UI.Lib

Namespace WinForms
    Public Class GunaControlBox
        Inherits Control

        ''' <summary>
        ''' Hidden from the designer and from IntelliSense, and shadows Control.Text; nothing in
        ''' this class reads it.
        ''' </summary>
        <Browsable(False)> <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overloads Property Text As String

        ''' <summary>
        ''' Shadows Control.ForeColor, so every ForeColor read in this class, including IconColor
        ''' and both draw methods, goes to this property and not to the base one.
        ''' </summary>
        <Browsable(False)> <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overloads Property ForeColor As Color

        ''' <summary>
        ''' Shadows Control.Font; DrawTextControlBox draws glyphs with this Font, and IconSize reads
        ''' and replaces it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> <Browsable(False)>
        Public Overloads Property Font As Font

        ''' <summary>
        ''' Cached recolored icons, one normal and one hover bitmap per glyph. ConstructImages
        ''' builds only the ones for the current ControlBoxType, and the draw methods skip drawing
        ''' when the chosen bitmap is Nothing.
        ''' </summary>
        Friend Property imgClose As Image

        Friend Property imgMinimize As Image

        Friend Property imgMaximize As Image

        Friend Property imgNormalize As Image

        Friend Property imgOnHoverClose As Image

        Friend Property imgOnHoverMinimize As Image

        Friend Property imgOnHoverMaximize As Image

        Friend Property imgOnHoverNormalize As Image

        ''' <summary>
        ''' Builds bitmaps only for the Windows10 theme, because other themes draw font glyphs. Each
        ''' resource is recolored twice, to IconColor and to _onHoverIconColor. The close resource
        ''' passes Color.Empty as the color to replace, while the others pass Color.White.
        ''' MaximizeBox needs two pairs because the bitmap shown depends on the form's current
        ''' WindowState.
        ''' </summary>
        Private Sub ConstructImages()
            If ControlBoxTheme = FormControlBoxTheme.Windows10 Then
                Select Case ControlBoxType
                    Case FormControlBoxType.CloseBox
                        imgOnHoverClose = GraphicsHelper.ImageReplaceColor(Singletons.Resources.boxclose3_10px, Color.Empty, _onHoverIconColor)
                        imgClose = GraphicsHelper.ImageReplaceColor(Singletons.Resources.boxclose3_10px, Color.Empty, IconColor)
                        Exit Select
                    Case FormControlBoxType.MaximizeBox
                        imgOnHoverNormalize = GraphicsHelper.ImageReplaceColor(Singletons.Resources.boxnormal, Color.White, _onHoverIconColor)
                        imgNormalize = GraphicsHelper.ImageReplaceColor(Singletons.Resources.boxnormal, Color.White, IconColor)
                        imgOnHoverMaximize = GraphicsHelper.ImageReplaceColor(Singletons.Resources.boxmaximize, Color.White, _onHoverIconColor)
                        imgMaximize = GraphicsHelper.ImageReplaceColor(Singletons.Resources.boxmaximize, Color.White, IconColor)
                        Exit Select
                    Case FormControlBoxType.MinimizeBox
                        imgOnHoverMinimize = GraphicsHelper.ImageReplaceColor(Singletons.Resources.boxminimize, Color.White, _onHoverIconColor)
                        imgMinimize = GraphicsHelper.ImageReplaceColor(Singletons.Resources.boxminimize, Color.White, IconColor)
                        Exit Select
                End Select
            End If
        End Sub

        ''' <summary>
        ''' When True, OnClick leaves the form's state alone and only raises Click, so a handler
        ''' decides what happens.
        ''' </summary>
        <DefaultValue(False)>
        Public Property CustomClick As Boolean = False

        ''' <summary>
        ''' Kept in the shadowed ForeColor. Setting it rebuilds the normal-state bitmaps so they
        ''' match the new color, then repaints.
        ''' </summary>
        Public Property IconColor As Color
            Get
                Return ForeColor
            End Get
            Set(value As Color)
                ForeColor = value
                ConstructImages()
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Maps to the size of Font, which only the glyph themes use; bitmaps are always drawn at
        ''' 10x10. Setting it builds a new Font with the same family and Regular style, so any other
        ''' style is dropped.
        ''' </summary>
        Public Property IconSize As Single
            Get
                Return Font.Size
            End Get
            Set(value As Single)
                Font = New Font(Font.FontFamily, value, FontStyle.Regular)
                Invalidate()
            End Set
        End Property

        Private _controlBoxTheme As FormControlBoxTheme = FormControlBoxTheme.Windows10

        <DefaultValue(FormControlBoxTheme.Windows10)>
        Public Property ControlBoxTheme As FormControlBoxTheme
            Get
                Return _controlBoxTheme
            End Get
            Set(value As FormControlBoxTheme)
                ' Switching to Windows10 needs fresh bitmaps; for other themes ConstructImages
                ' does nothing and painting uses DrawTextControlBox.
                _controlBoxTheme = value
                ConstructImages()
                Invalidate()
            End Set
        End Property

        Private _controlBoxType As FormControlBoxType = FormControlBoxType.CloseBox

        <DefaultValue(FormControlBoxType.CloseBox)>
        Public Property ControlBoxType As FormControlBoxType
            Get
                Return _controlBoxType
            End Get
            Set(value As FormControlBoxType)
                ' The type decides both which bitmaps are built and which window action OnClick
                ' performs.
                _controlBoxType = value
                ConstructImages()
                Invalidate()
            End Set
        End Property

        Private _textRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault

        ''' <summary>
        ''' Applied to the Graphics only on the glyph path in DrawTextControlBox.
        ''' </summary>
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

        ''' <summary>
        ''' White, as the icon itself, until set; the constructor builds the first images with it.
        ''' </summary>
        Private _onHoverIconColor As Color = Color.White

        Public Property OnHoverIconColor As Color
            Get
                Return _onHoverIconColor
            End Get
            Set(value As Color)
                ' Rebuilds the hover bitmaps. In animated mode the glyph color is also blended
                ' toward this value.
                _onHoverIconColor = value
                ConstructImages()
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' DrawControlBox blends toward this color according to hover progress. DrawControlBox2
        ''' switches to it outright while the mouse hovers or presses.
        ''' </summary>
        Private _onHoverBackColor As Color = Color.FromArgb(103, 58, 183)

        Public Property OnHoverBackColor As Color
            Get
                Return _onHoverBackColor
            End Get
            Set(value As Color)
                _onHoverBackColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Only used while MouseState is DOWN, on top of the hover color.
        ''' </summary>
        Private _onPressedColor As Color = Color.White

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
        ''' Passed as the first argument of GetColorScale, the same slot the animated path fills
        ''' with hover progress scaled to 0 to 100. A depth of 30 therefore weighs like 30 percent
        ''' of a hover fade, here toward OnPressedColor.
        ''' </summary>
        Private _onPressedDepth As Integer = 30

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

#Region " Animators "

        ''' <summary>
        ''' Selects the draw method and whether the mouse handlers start animations instead of
        ''' repainting directly.
        ''' </summary>
        <DefaultValue(False)>
        Public Property Animated As Boolean = False

        Private _animationSpeed As Single = 0.03F

        <DefaultValue(0.03)>
        Public Property AnimationSpeed As Single
            Get
                Return _animationSpeed
            End Get
            Set(value As Single)
                ' Values outside (0, 10] are not rejected but fall back to 1.0: 0 or -0.5 becomes
                ' 1.0, 12 becomes 1.0, and 0.5 is kept. The live animator gets the value too, so
                ' changes after construction take effect.
                If value <= 0.0F OrElse value > 10.0F Then
                    _animationSpeed = 1.0F
                    If animator IsNot Nothing Then animator.Increment = _animationSpeed
                    Return
                End If

                _animationSpeed = value
                If animator IsNot Nothing Then animator.Increment = _animationSpeed
            End Set
        End Property

        Private _animationHoverSpeed As Single = 0.07F

        <DefaultValue(0.07)>
        Public Property AnimationHoverSpeed As Single
            Get
                Return _animationHoverSpeed
            End Get
            Set(value As Single)
                ' Same fallback as AnimationSpeed, applied to the hover animator's Increment.
                If value <= 0.0F OrElse value > 10.0F Then
                    _animationHoverSpeed = 1.0F
                    If hoverAnimator IsNot Nothing Then hoverAnimator.Increment = _animationHoverSpeed
                    Return
                End If

                _animationHoverSpeed = value
                If hoverAnimator IsNot Nothing Then hoverAnimator.Increment = _animationHoverSpeed
            End Set
        End Property

        ''' <summary>
        ''' Creates each manager only once, so repeated calls are harmless. The press animator eases
        ''' out and the hover animator runs linearly. Both repaint on every progress tick, which is
        ''' what makes the blended colors in DrawControlBox move over time.
        ''' </summary>
        Private Sub InitAnimationManagers()
            If animator Is Nothing Then
                animator = New AnimationManager(False) With {
                    .Increment = _animationSpeed,
                    .AnimationType = AnimationType.EaseOut
                }
                AddHandler animator.OnAnimationProgress, AddressOf AnimationProgress
            End If

            If hoverAnimator Is Nothing Then
                hoverAnimator = New AnimationManager(True) With {
                    .Increment = _animationHoverSpeed,
                    .AnimationType = AnimationType.Linear
                }
                AddHandler hoverAnimator.OnAnimationProgress, AddressOf HoverAnimationProgress
            End If
        End Sub

        ''' <summary>
        ''' Only repaints; DrawControlBox reads the hover progress itself.
        ''' </summary>
        Private Sub HoverAnimationProgress(ByVal sender As Object)
            Me.Invalidate()
        End Sub

        Private Sub AnimationProgress(sender As Object)
            Invalidate()
        End Sub

#End Region

#Region " Input "

        Private animator As AnimationManager
        Private hoverAnimator As AnimationManager
        ''' <summary>
        ''' Written by the mouse handlers and read by both draw methods. It is public, so outside
        ''' code may set it, but the change shows only at the next paint.
        ''' </summary>
        Public MouseState As MouseState = MouseState.OUT

        ''' <summary>
        ''' Without animation, any mouse button sets DOWN. With animation, only the left button
        ''' counts and design mode is ignored. A new press animation starts only when none is
        ''' already running.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If Not Animated Then
                MouseState = MouseState.DOWN
                Invalidate()
            Else
                If Not DesignMode Then
                    If e.Button = MouseButtons.Left Then
                        MouseState = MouseState.DOWN
                        If Not animator.IsAnimating() Then
                            animator.StartNewAnimation(AnimationDirection.In, e.Location, Nothing)
                        End If
                    End If
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            ' Always returns to HOVER, since the pointer is still over the control after the
            ' button is released.
            MouseState = MouseState.HOVER
            If Not Animated Then
                Invalidate()
            Else
                If Not DesignMode Then
                    ' Restarts the hover animation inward, so the hover colors build up again
                    ' after the press.
                    hoverAnimator.StartNewAnimation(AnimationDirection.In, Nothing)
                End If
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MouseState = MouseState.HOVER
            If Not Animated Then
                Invalidate()
            Else
                If Not DesignMode Then
                    hoverAnimator.StartNewAnimation(AnimationDirection.In, Nothing)
                End If
            End If
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            ' In animated mode the hover animation runs outward, so the background fades back
            ' toward BackColor instead of switching at once.
            MouseState = MouseState.OUT
            If Not Animated Then
                Invalidate()
            Else
                If Not DesignMode Then
                    hoverAnimator.StartNewAnimation(AnimationDirection.Out, Nothing)
                End If
            End If
            MyBase.OnMouseLeave(e)
        End Sub

#End Region

        ''' <summary>
        ''' Routes through OnClick, so code and keyboard clicks get the same window action and Click
        ''' event as a mouse click.
        ''' </summary>
        Public Sub PerformClick()
            OnClick(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
            ' Space and Enter act as clicks. SuppressKeyPress keeps the key from also producing a
            ' KeyPress.
            If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Enter Then
                PerformClick()
                kevent.SuppressKeyPress = True
            End If
            MyBase.OnKeyDown(kevent)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            ' Takes focus first so Space or Enter can trigger the next click.
            Focus()

            If Not CustomClick Then
                Select Case ControlBoxType
                    Case FormControlBoxType.CloseBox
                        FindForm().Close()
                        Exit Select
                    Case FormControlBoxType.MaximizeBox
                        ' Toggles: Normal or Minimized becomes Maximized, and Maximized becomes
                        ' Normal.
                        If FindForm().WindowState <> FormWindowState.Maximized Then
                            FindForm().WindowState = FormWindowState.Maximized
                        Else
                            FindForm().WindowState = FormWindowState.Normal
                        End If
                        Exit Select
                    Case FormControlBoxType.MinimizeBox
                        FindForm().WindowState = FormWindowState.Minimized
                        Exit Select
                End Select
            End If
            ' Repaints so the maximize button swaps between its maximize and normalize icon to
            ' match the new WindowState. The base call raises Click even when CustomClick is
            ' False.
            Invalidate()
            MyBase.OnClick(e)
        End Sub

#Region " Draw Methods - Раскраска "

        Private mainPath As GraphicsPath

        ''' <summary>
        ''' Animated painting. Hover progress is multiplied by 100 and converted with CInt, so a
        ''' progress of 0.5 is passed as 50, and both background and glyph color are blended between
        ''' their normal and hover values by that amount.
        ''' </summary>
        Private Sub DrawControlBox(ByVal g As Graphics)

            Dim bgColor As Color = GraphicsHelper.GetColorScale(CInt(hoverAnimator.GetProgress() * 100), BackColor, OnHoverBackColor)
            Dim icnColor As Color = GraphicsHelper.GetColorScale(CInt(hoverAnimator.GetProgress() * 100), ForeColor, OnHoverIconColor)

            ' The pressed tint is applied on top of the already blended background.
            If MouseState = MouseState.DOWN Then
                bgColor = GraphicsHelper.GetColorScale(OnPressedDepth, bgColor, OnPressedColor)
            End If

            g.FillRectangle(New SolidBrush(bgColor), ClientRectangle)

            If ControlBoxTheme <> FormControlBoxTheme.Windows10 Then
                DrawTextControlBox(g, icnColor)
                Exit Sub
            End If
            Dim icn As Image
            Select Case ControlBoxType
                Case FormControlBoxType.CloseBox

                    ' The bitmap is picked by MouseState, not by progress, so the icon switches at
                    ' once while the background fades.
                    icn = If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, imgOnHoverClose, imgClose)
                    If icn Is Nothing Then Exit Select
                    ' Centers a 10x10 icon. For the default 45x29 size, x = CInt(17.5) = 18 and y
                    ' = CInt(9.5) = 10, because CInt rounds halves to even.
                    g.DrawImage(icn, New Rectangle(CInt((Width / 2) - 5), CInt((Height / 2) - 5), 10, 10))
                    Exit Select
                Case FormControlBoxType.MaximizeBox

                    ' The double negative means a maximized form shows the normalize icon, the
                    ' same choice DrawControlBox2 makes.
                    If Not (FindForm.WindowState <> FormWindowState.Maximized) Then
                        icn = If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, imgOnHoverNormalize, imgNormalize)
                    Else
                        icn = If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, imgOnHoverMaximize, imgMaximize)
                    End If
                    If icn Is Nothing Then Exit Select
                    g.DrawImage(icn, New Rectangle(CInt((Width / 2) - 5), CInt((Height / 2) - 5), 10, 10))
                    Exit Select
                Case FormControlBoxType.MinimizeBox
                    icn = If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, imgOnHoverMinimize, imgMinimize)
                    If icn Is Nothing Then Exit Select
                    g.DrawImage(icn, New Rectangle(CInt((Width / 2) - 5), CInt((Height / 2) - 5), 10, 10))
                    Exit Select
            End Select
        End Sub
        ''' <summary>
        ''' Non-animated painting: HOVER and DOWN both switch straight to the hover colors, and DOWN
        ''' adds the pressed tint.
        ''' </summary>
        Private Sub DrawControlBox2(ByVal g As Graphics)

            Dim bgColor As Color = BackColor
            Dim fgColor As Color = ForeColor

            If MouseState = MouseState.DOWN Or MouseState = MouseState.HOVER Then
                bgColor = OnHoverBackColor
                fgColor = OnHoverIconColor
            End If

            If MouseState = MouseState.DOWN Then
                bgColor = GraphicsHelper.GetColorScale(OnPressedDepth, bgColor, OnPressedColor)
            End If

            g.FillRectangle(New SolidBrush(bgColor), ClientRectangle)

            If ControlBoxTheme <> FormControlBoxTheme.Windows10 Then
                DrawTextControlBox(g, fgColor)
                Exit Sub
            End If
            Dim icn As Image
            Select Case ControlBoxType

                Case FormControlBoxType.CloseBox

                    icn = If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, imgOnHoverClose, imgClose)
                    If icn Is Nothing Then Exit Select
                    g.DrawImage(icn, New Rectangle(CInt((Width / 2) - 5), CInt((Height / 2) - 5), 10, 10))
                    Exit Select
                Case FormControlBoxType.MaximizeBox

                    If FindForm.WindowState <> FormWindowState.Maximized Then
                        icn = If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, imgOnHoverMaximize, imgMaximize)
                    Else
                        icn = If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, imgOnHoverNormalize, imgNormalize)
                    End If
                    If icn Is Nothing Then Exit Select
                    g.DrawImage(icn, New Rectangle(CInt((Width / 2) - 5), CInt((Height / 2) - 5), 10, 10))
                    Exit Select
                Case FormControlBoxType.MinimizeBox
                    icn = If(MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN, imgOnHoverMinimize, imgMinimize)
                    If icn Is Nothing Then Exit Select
                    g.DrawImage(icn, New Rectangle(CInt((Width / 2) - 5), CInt((Height / 2) - 5), 10, 10))
                    Exit Select
            End Select
        End Sub

        ''' <summary>
        ''' Draws a single glyph from Font, centered in a rectangle the size of the control. The
        ''' rectangle origin shifts by one or two pixels per glyph, (1,2), (1,1) or (2,0), to adjust
        ''' where that glyph sits.
        ''' </summary>
        Private Sub DrawTextControlBox(g As Graphics, glyphColor As Color)
            PaintHelper.ApplyTextRenderingHint(g, Me.TextRenderingHint)
            g.PixelOffsetMode = PixelOffsetMode.HighQuality

            Select Case ControlBoxType
                Case FormControlBoxType.CloseBox
                    Using sf As StringFormat = New StringFormat() With {
                    .Alignment = StringAlignment.Center,
                    .LineAlignment = StringAlignment.Center
                }
                        g.DrawString(ChrW(&HE711), Font, New SolidBrush(glyphColor), New Rectangle(1, 2, Width, Height), sf)
                    End Using
                Case FormControlBoxType.MaximizeBox
                    ' A form that is not maximized gets one glyph and a maximized form gets
                    ' another, mirroring the bitmap choice.
                    If FindForm.WindowState <> FormWindowState.Maximized Then

                        Using sf As StringFormat = New StringFormat() With {
                        .Alignment = StringAlignment.Center,
                        .LineAlignment = StringAlignment.Center
                    }
                            g.DrawString(ChrW(&HE739), Font, New SolidBrush(glyphColor), New Rectangle(1, 1, Width, Height), sf)
                        End Using
                    Else

                        Using sf As StringFormat = New StringFormat() With {
                        .Alignment = StringAlignment.Center,
                        .LineAlignment = StringAlignment.Center
                    }
                            g.DrawString(ChrW(&HE923), Font, New SolidBrush(glyphColor), New Rectangle(1, 1, Width, Height), sf)
                        End Using
                    End If
                Case FormControlBoxType.MinimizeBox

                    Using sf As StringFormat = New StringFormat() With {
                    .Alignment = StringAlignment.Center,
                    .LineAlignment = StringAlignment.Center
                }
                        g.DrawString(ChrW(&HE738), Font, New SolidBrush(glyphColor), New Rectangle(2, 0, Width, Height), sf)
                    End Using
            End Select
        End Sub

#End Region

        Protected Overrides Sub OnPaint(e As PaintEventArgs)

            ' Animated selects the blended painter, which needs hoverAnimator; the instant painter
            ' uses no animator.
            If Not Animated Then
                DrawControlBox2(e.Graphics)
            Else
                DrawControlBox(e.Graphics)
            End If
            MyBase.OnPaint(e)
        End Sub

        Sub New()
            MyBase.New()

            ' Anchored top-right so the button stays in the caption corner when the form resizes.
            Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Font = New Font(GunaWinCommonResources.FontFamily, 15)
            Size = New Size(45, 29)
            ' Sets the shadowed ForeColor, so IconColor starts as White before any bitmaps are
            ' built.
            ForeColor = Color.White

            ' UserPaint lets OnPaint draw everything, and transparent BackColor is allowed.
            ' DoubleBuffered avoids flicker during the repaints on each animation tick.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True

            InitAnimationManagers()
            ' Assigns through the setter, although the field already holds CloseBox, so
            ' ConstructImages runs and the close bitmaps exist in white before the first paint.
            ControlBoxType = FormControlBoxType.CloseBox
        End Sub

    End Class

End Namespace
