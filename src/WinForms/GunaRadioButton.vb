' A radio-button control that paints its own caption and 16×16 circle. Assigning Checked, directly
' or through a click, stores the value, calls ResetRadioButtons only when the value is True,
' repaints and raises CheckedChanged. OnPaint draws the text, then a circle bitmap that DrawCircle
' rebuilds from the colors and the checked and enabled state. Changes to AutoSize, Text or size
' all go through AdjustAuto, which sizes the control to the measured caption while AutoSize is on.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports Singletons

Namespace WinForms
<DefaultEvent("CheckedChanged"), ToolboxBitmap(GetType(RadioButton))>
Partial Public Class GunaRadioButton
    Inherits Control

    Event CheckedChanged As EventHandler
    Private _autoSize As Integer = 1

#Region "Declarations"
    Private _checked As Boolean
    Private _textRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault

#End Region

#Region "Properties"

    <DefaultValue(5)>
    Public Property TextRenderingHint As DrawingTextRenderingHint
        Get
            Return _textRenderingHint
        End Get
        Set(ByVal value As DrawingTextRenderingHint)
            _textRenderingHint = value
            Invalidate()

        End Set
    End Property

    <DefaultValue(False)>
    Public Property Checked As Boolean
        Get
            Return _checked
        End Get
        Set(ByVal value As Boolean)
            ' The field is stored before ResetRadioButtons runs, and CheckedChanged fires on every
            ' assignment, even when the value is unchanged.
            _checked = value
            ' Setting False leaves the other buttons alone.
            If value = True Then ResetRadioButtons()
            Invalidate()
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)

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

    Dim _checkedOnColor As Color = PaintHelper.AccentColors.PrimaryAccent
    Public Property CheckedOnColor As Color
        Get
            Return _checkedOnColor
        End Get
        Set(ByVal value As Color)
            _checkedOnColor = value
            Invalidate()

        End Set
    End Property

    Dim _checkedOffColor As Color = Color.Gray
    Public Property CheckedOffColor As Color
        Get
            Return _checkedOffColor
        End Get
        Set(ByVal value As Color)
            _checkedOffColor = value
            Invalidate()

        End Set
    End Property

    Dim _fillColor As Color = Color.White
    Public Property FillColor As Color
        Get
            Return _fillColor
        End Get
        Set(ByVal value As Color)
            _fillColor = value
            Invalidate()

        End Set
    End Property

    <Browsable(True), DefaultValue(True)>
    Public Overloads Property AutoSize As Boolean
    Get
        Return MyBase.AutoSize
    End Get
    Set(value As Boolean)
        ' Turning AutoSize off keeps the current size; only turning it on refits.
        MyBase.AutoSize = value
        If value Then
            Me.AdjustAuto()
        End If
    End Set
    End Property

    <Localizable(True), Category("Options")>
    Public Overrides Property Text As String
    Get
        Return MyBase.Text
    End Get
    Set(value As String)
        MyBase.Text = value
        ' Refits the control to the new caption when AutoSize is on.
        Me.AdjustAuto()
        Invalidate()
    End Set
    End Property
#End Region

#Region "End Properties"

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' A click only checks the button, so clicking one that is already checked neither unchecks
        ' it nor raises CheckedChanged again.
        If Not Checked Then Checked = True
        MyBase.OnClick(e)
    End Sub

    Private Sub AdjustAuto()
        If AutoSize = True Then
            Dim textSize As SizeF
            Using measure As Graphics = CreateGraphics()
                textSize = measure.MeasureString(Text, Font)
            End Using
            ' Width is the text width plus 26 for the circle and its gap, height the text height
            ' plus 2, neither under 20. Text 40 × 15 gives a 66 × 20 control.
            Width = CInt(Math.Max(20.0F, textSize.Width + 26.0F))
            ' A zero-height measurement falls back to the 20-pixel minimum.
            Height = CInt(Math.Max(20.0F, If(textSize.Height = 0.0F, 0.0F, textSize.Height + 2.0F)))
        End If
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' With AutoSize on, any manual resize is replaced by the text-fitted size. Assigning Width
        ' and Height inside AdjustAuto re-enters here, but the second pass computes the same size.
        Me.AdjustAuto()
    End Sub

    Private Function DrawCircle() As Image
        ' The ellipse spans 0 to 15 so its 1-pixel outline stays inside the bitmap.
        Dim bmp As New Bitmap(16, 16)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.SmoothingMode = SmoothingMode.HighQuality

        Using path = New GraphicsPath()
            path.AddEllipse(0, 0, 15, 15)

            ' The unchecked fill is BaseColor and the checked fill is CheckedOnColor. The outline
            ' uses CheckedOnColor or CheckedOffColor.
            g.FillPath(New SolidBrush(If(_checked = False, _baseColor, _checkedOnColor)), path)
            Using pen = New Pen(If(_checked = True, _checkedOnColor, _checkedOffColor), 1.0F)
                g.DrawPath(pen, path)

            End Using
            ' When disabled, BorderColor is painted over the whole circle.
            If Enabled = False Then g.FillPath(New SolidBrush(PaintHelper.BorderColor), path)

            If _checked = True Then

                Using path2 = New GraphicsPath()
                    ' The 7×7 dot at 4,4 has its center at 7.5, the same center as the 0–15 outer
                    ' ellipse.
                    path2.AddEllipse(4, 4, 7, 7)
                    g.FillPath(New SolidBrush(_fillColor), path2)

                    If Enabled = False Then g.FillPath(New SolidBrush(PaintHelper.BorderColor), path2)

                End Using
            End If
        End Using
        g.Dispose()

        Return bmp

    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics

        ' Centers the circle vertically, clamped to the top. Height 20 gives y = 2, and height 10
        ' gives y = 0.
        Dim rect = New Rectangle(0, CInt(Math.Max(0.0#, (CDbl(Height) / 2.0#) - 8.0#)), 16, 16)

        g.PixelOffsetMode = PixelOffsetMode.HighQuality
        PaintHelper.ApplyTextRenderingHint(g, _textRenderingHint)
        ' The text starts at x 19, just past the 16-pixel circle, and is centered vertically. It
        ' turns BorderColor when disabled.
        g.DrawString(Text, Font, New SolidBrush(If(Enabled = False, PaintHelper.BorderColor, ForeColor)), New Rectangle(19, 0, Width, Height),
                     New StringFormat() With {
                     .Alignment = StringAlignment.Near,
                     .LineAlignment = StringAlignment.Center
                     })

        ' A fresh bitmap is made on each paint and disposed once drawn.
        Using circle As Image = DrawCircle()
            g.DrawImage(circle, rect)
        End Using
        MyBase.OnPaint(e)

    End Sub

#End Region

    Public Sub New()
        ControlInitializer.Initialize()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True
        ' The base setter is used here, so the overload's AdjustAuto call is skipped; AdjustAuto
        ' is called explicitly two lines below.
        MyBase.AutoSize = True
        ' BaseColor copies BackColor only once, here, and later BackColor changes do not update
        ' it.
        _baseColor = BackColor
        AdjustAuto()

    End Sub
End Class
End Namespace
