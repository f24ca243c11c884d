' A custom-drawn numeric up/down control that holds a Long kept between Minimum and Maximum, with
' a 24-pixel button column on its right edge. Clicks in that column step the value through the
' Value setter. Clicks elsewhere toggle a typing mode, in which OnKeyPress appends each typed
' character to the value. Backspace resets the value to zero. Each paint draws into an off-screen
' bitmap, rounded or square depending on Radius, then copies that bitmap to the screen.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Imports Guna.UI.Lib
Imports Singletons

Namespace WinForms
<DefaultEvent("ValueChanged")>
<ToolboxBitmap(GetType(NumericUpDown))>
Public Class GunaNumeric
    Inherits Control

    Public Sub New()
        ControlInitializer.Initialize()
        ' User painting with double buffering avoids flicker from the bitmap copy in OnPaint, and
        ' transparent-background support is what allows BackColor to be set to Transparent below.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or _
                 ControlStyles.SupportsTransparentBackColor Or ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.OptimizedDoubleBuffer, True)
        DoubleBuffered = True
        _baseColor = Color.White
        Font = New Font(FontFamilyResources.GetString(1724), 10.0F)
        BackColor = Color.Transparent
        _min = 0
        _max = 9999999
    End Sub

#Region " Property "
    Public Event ValueChanged As EventHandler

    Private currentWidth, currentHeight As Integer

    Private mState As MouseState = MouseState.OUT

    ''' <summary>
    ''' Centers each glyph on the point passed to DrawString, which is how the two button labels are
    ''' placed in the middle of the 24-pixel column.
    ''' </summary>
    Friend _textFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

    Private _radius As Integer = 0
    <DefaultValue(0)>
    Property Radius() As Integer
        Get
            Return _radius
        End Get
        Set(ByVal value As Integer)
            ' A positive radius clears Padding, so setting Radius to 4 on a control with a padding
            ' of 3 leaves Padding empty.
            _radius = value
            If value > 0 And Padding <> Padding.Empty Then
                Padding = Padding.Empty
            End If
            Invalidate()
        End Set
    End Property

    Public Enum Posisition
        Top
        Left
        Right
        Bottom
        None
    End Enum

    Private _borderSize As Integer = 1
    <DefaultValue(1)>
    Property BorderSize As Integer
        Get
            Return _borderSize
        End Get
        Set(ByVal value As Integer)
            ' Only an upper cap is applied: 5 becomes 3, while 0 is kept and makes the rounded
            ' branch of OnPaint draw the border in the base color.
            _borderSize = Math.Min(3, value)
            Invalidate()
        End Set
    End Property

    Private _borderColor As Color = Color.DarkGray
    Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(ByVal value As Color)
            _borderColor = value
            Invalidate()
        End Set
    End Property

    Private _value As Long
    <DefaultValue(0)>
    Property Value() As Long
        Get
            Return _value
        End Get
        Set(ByVal newValue As Long)
            ' An out-of-range value keeps the old one: with Maximum 100, setting 150 leaves _value
            ' as it was. ValueChanged and Invalidate run in either case.
            If newValue <= _max And newValue >= _min Then
                _value = newValue
            End If
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
            Invalidate()
        End Set
    End Property

    Private _max As Long
    <DefaultValue(9999999)>
    Property Maximum As Long
        Get
            Return _max
        End Get
        Set(ByVal value As Long)
            ' The new maximum must be strictly greater than Minimum, otherwise it is ignored. A
            ' current value above it is pulled down directly on the field, without raising
            ' ValueChanged.
            If value > _min Then
                _max = value
            End If
            If _value > _max Then
                _value = _max
            End If
            Invalidate()
        End Set
    End Property

    Private _min As Long
    <DefaultValue(0)>
    Property Minimum As Long
        Get
            Return _min
        End Get
        Set(ByVal value As Long)
            ' Mirrors Maximum: the new minimum must be strictly below Maximum, and a smaller
            ' current value is raised to it without raising ValueChanged.
            If value < _max Then
                _min = value
            End If
            If _value < _min Then
                _value = Minimum
            End If
            Invalidate()
        End Set
    End Property

    Private mX As Integer
    Private mY As Integer

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        mX = e.Location.X
        mY = e.Location.Y
        Invalidate()
        ' The right 23 pixels hold the buttons and show the default cursor, while the text area
        ' shows an I-beam.
        If e.X < Width - 23 Then
            Cursor = Cursors.IBeam
        Else
            Cursor = Cursors.Default
        End If
    End Sub

    Private isTyping As Boolean
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Uses the position stored by OnMouseMove. An x between Width-21 and Width-3 is a button
        ' click, and y below 15, the upper half of the fixed 30-pixel height, steps up. The bound
        ' checks keep a step from being rejected by the setter.
        If mX > Width - 21 AndAlso mX < Width - 3 Then
            If mY < 15 Then
                If Value + 1 <= _max Then
                    Value += 1
                End If
            Else
                If Value - 1 >= _min Then
                    Value -= 1
                End If
            End If
        Else
            ' A second click outside the buttons turns typing off again. Focus lets the control
            ' receive the key events that OnKeyPress and OnKeyDown handle.
            isTyping = Not isTyping
            Focus()
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)

        Dim before As Long = _value
        Try

            If isTyping Then
                ' Appends the key to the decimal text of the value: 12 followed by '3' parses as
                ' 123, and 0 followed by '5' parses "05" as 5. A non-digit or a Long overflow
                ' throws, and the empty Catch leaves the value as it was.
                _value = Long.Parse(_value & e.KeyChar)
            End If
            ' Only the upper bound is enforced here. A typed digit that changes the value raises
            ' ValueChanged.
            If _value > _max Then
                _value = _max
            End If
            ' Comparing with the value saved before parsing means a clamped or unchanged value
            ' raises no event.
            If _value <> before Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
            Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.Back Then
            ' Goes through the Value setter, so if 0 lies outside Minimum..Maximum the value is
            ' kept and only the event fires.
            Value = 0
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Height is pinned to 30 because the click split at y 15 and the label centers at y 9 and
        ' 22 all assume that height.
        Height = 30
    End Sub

    ''' <summary>
    ''' Fills the button column in both paint branches. ButtonForeColor is the brush for the two
    ''' labels drawn on it.
    ''' </summary>
    Private _buttonColor As Color = PaintHelper.AccentColors.PrimaryAccent
    <Category("Colors")>
    Property ButtonColor() As Color
        Get
            Return _buttonColor
        End Get
        Set(ByVal value As Color)
            _buttonColor = value
        End Set
    End Property

    Dim _buttonFore As Color = Color.White
    <Category("Colors")>
    Property ButtonForeColor() As Color
        Get
            Return _buttonFore
        End Get
        Set(ByVal value As Color)
            _buttonFore = value
        End Set
    End Property

    Dim _baseColor As Color
    Property BaseColor As Color
        Get
            Return _baseColor
        End Get
        Set(ByVal value As Color)
            _baseColor = value
            Invalidate()
        End Set
    End Property

    Private Function CreateButtonStrip(ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal position As Integer) As Image
        Dim strip As New Bitmap(imageWidth, imageHeight)
        ' The rounded shape is as wide as the whole control but shifted left, so only its right
        ' end lands in the bitmap. With Width 120 and imageWidth 24 the rectangle starts at x -96
        ' and the bitmap shows control x 96 to 119, which gives the strip rounded right corners
        ' and a straight left edge.
        Dim stripRect As New Rectangle(-Me.Width + imageWidth, 0, Me.Width - 1, Me.Height - 1)
        Dim G As Graphics = Graphics.FromImage(strip)
        G.SmoothingMode = SmoothingMode.HighQuality
        Dim Path As GraphicsPath = GraphicsHelper.RoundRect(stripRect, Radius * 2)
        G.FillPath(New SolidBrush(_buttonColor), Path)
        Using penB As New Pen(_buttonColor, 1)
            G.DrawPath(penB, Path)
        End Using
        G.Dispose()
        Return strip
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)

        ' Everything is drawn into this bitmap first and copied onto e.Graphics at the end.
        Dim b As New Bitmap(Width, Height)
        Dim G As Graphics = Graphics.FromImage(b)
        currentWidth = Width
        currentHeight = Height

        Dim path As GraphicsPath = Nothing
        G.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        Dim imgRect As New Rectangle(0, 0, currentWidth, currentHeight)

        If _radius > 0 Then
            G.SmoothingMode = SmoothingMode.AntiAlias
            path = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
            G.FillPath(New SolidBrush(_baseColor), path)
            ' The border is drawn at least 1 pixel wide.
            PaintHelper.DrawRoundedBorder(G, If(_borderSize = 0, _baseColor, _borderColor), New Rectangle(0, 0, Width, Height), _radius, Math.Max(1, BorderSize))
            Using buttons As Image = CreateButtonStrip(24, Height, 24)
                G.DrawImage(buttons, New Rectangle(Width - 24, 0, 24, Height))
            End Using
            ' x Width-12 is the middle of the 24-pixel column, and y 9 and 22 center the labels in
            ' the upper and lower halves that OnMouseDown uses.
            G.DrawString(FontFamilyResources.GetString(4201), New Font(FontFamilyResources.GetString(1724), 12.0F), New SolidBrush(_buttonFore), New Point(Width - 12, 9), _textFormat)
            G.DrawString(FontFamilyResources.GetString(4204), New Font(FontFamilyResources.GetString(1724), 10.0F, FontStyle.Bold), New SolidBrush(_buttonFore), New Point(Width - 12, 22), _textFormat)
        Else
            G.SmoothingMode = SmoothingMode.HighQuality
            G.PixelOffsetMode = PixelOffsetMode.HighQuality
            G.FillRectangle(New SolidBrush(_baseColor), imgRect)
            PaintHelper.DrawBrushBorder(G, New SolidBrush(_borderColor), ClientRectangle, _borderSize)
            G.FillRectangle(New SolidBrush(_buttonColor), New Rectangle(Width - 24, 0, 24, currentHeight))
            G.DrawString(FontFamilyResources.GetString(4201), New Font(FontFamilyResources.GetString(1724), 12.0F), New SolidBrush(_buttonFore), New Point(Width - 12, 9), _textFormat)
            G.DrawString(FontFamilyResources.GetString(4204), New Font(FontFamilyResources.GetString(1724), 10.0F, FontStyle.Bold), New SolidBrush(_buttonFore), New Point(Width - 12, 22), _textFormat)
        End If

        ' The value text starts 5 pixels in and is centered only vertically.
        G.DrawString(CStr(Value), Font, New SolidBrush(ForeColor), New Rectangle(5, 1, currentWidth, currentHeight), New StringFormat With {.LineAlignment = StringAlignment.Center})

        If Not Enabled Then
            If Radius = 0 Then
                ' The square branch gets a rectangular overlay, and the rounded branch reuses the
                ' path it built, so the disabled shading follows the outline that was filled.
                PaintHelper.FillBorderRectangle(G, ClientRectangle)
            Else
                PaintHelper.FillAndOutlinePath(G, path)
            End If
        End If

        MyBase.OnPaint(e)

        G.Dispose()
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        e.Graphics.DrawImage(b, 0, 0)
        b.Dispose()
    End Sub

#End Region

End Class
End Namespace
