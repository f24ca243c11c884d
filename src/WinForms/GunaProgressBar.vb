' A Windows Forms control that paints its own progress bar: flat or with rounded corners,
' horizontal or vertical, with a gradient or a single-colour fill. The Minimum, Maximum and Value
' setters clamp one another. Each visual setter calls Invalidate, so painting reads only the
' fields. OnPaint uses OnFlatPaint when Radius is 0 and OnNormalPaint otherwise, and both size the
' fill the same way. In Marquee style a 20 ms timer moves xProgress and repaints, so a block one
' third of the bar long slides across it.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.Lib
Imports Singletons

#End Region

Namespace WinForms

    ''' <summary>
    ''' The control draws everything itself through UserPaint and does not wrap the native
    ''' ProgressBar; that type is used here only to borrow its toolbox icon.
    ''' </summary>
    <ToolboxBitmap(GetType(ProgressBar))>
    Public Class GunaProgressBar : Inherits Control

#Region " Properties "

        <DefaultValue(0)>
        Public Property BorderSize() As Integer
            Get
                Return _BorderSize
            End Get
            Set(value As Integer)
                ' The stored width is whatever GraphicsValueHelper.BorderValue returns for a limit
                ' of 3 and the requested value; it is not the raw input.
                _BorderSize = GraphicsValueHelper.BorderValue(3, value)
                Invalidate()
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return _BorderColor
            End Get
            Set(value As Color)
                _BorderColor = value
                Invalidate()
            End Set
        End Property

        Public Property IdleColor() As Color
            Get
                Return _IdleColor
            End Get
            Set(value As Color)
                _IdleColor = value
                Invalidate()
            End Set
        End Property

        Public Property ProgressMinColor() As Color
            Get
                Return _ProgressMinColor
            End Get
            Set(value As Color)
                _ProgressMinColor = value
                Invalidate()
            End Set
        End Property

        Public Property ProgressMaxColor() As Color
            Get
                Return _ProgressMaxColor
            End Get
            Set(value As Color)
                _ProgressMaxColor = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(100)>
        Public Property Maximum() As Integer
            Get
                Return _Maximum
            End Get
            Set(value As Integer)
                ' Setting the current Maximum again changes nothing and only repaints.
                If Maximum <> value Then
                    If (value < 0) Then
                        value = 0
                    End If
                    ' The range never inverts. For example, with Minimum 10, Maximum 100 and Value
                    ' 50, setting Maximum to 5 gives Minimum 5, Maximum 5 and Value 5.
                    If _Minimum > value Then _Minimum = value
                    _Maximum = value
                    ' This clamps the field directly, so ValueChanged is not raised even when
                    ' Value moves.
                    If _Value > _Maximum Then _Value = _Maximum
                End If
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Raised by the Value setter and by Increment and Decrement. It is not raised by the
        ''' clamps in Maximum, Minimum or SetProgressBar.
        ''' </summary>
        Public Event [ValueChanged] As EventHandler

        <DefaultValue(0)>
        Public Property Value() As Integer
            Get
                Return _Value
            End Get
            Set(value As Integer)
                ' Out-of-range input is pinned, not rejected. With Minimum 0 and Maximum 100,
                ' assigning 150 stores 100.
                If value < _Minimum Then value = _Minimum
                If value > _Maximum Then value = _Maximum
                _Value = value

                ' Fires on every assignment, even when the clamped value equals the old one.
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property Minimum() As Integer
            Get
                Return _Minimum
            End Get
            Set(value As Integer)
                If _Minimum <> value Then
                    If (value < 0) Then
                        value = 0
                    End If
                    ' This mirrors the Maximum setter: raising Minimum above Maximum pushes
                    ' Maximum up with it, and a Value left below the new Minimum is pulled up
                    ' without raising ValueChanged.
                    If _Maximum < value Then _Maximum = value
                    _Minimum = value
                    If _Value < Minimum Then _Value = Minimum
                End If
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property Radius() As Integer
            Get
                Return _Radius
            End Get
            Set(value As Integer)
                _Radius = value
                ' A rounded bar paints only inside its rounded outline. The transparent BackColor,
                ' allowed by SupportsTransparentBackColor, lets the corners outside that outline
                ' show the parent.
                If value > 0 And BackColor <> Color.Transparent Then
                    BackColor = Color.Transparent
                End If
                Invalidate()
            End Set
        End Property

        Public Sub Increment(ByVal Value As Integer)
            ' This goes through the Value setter, so the result is clamped to the range and
            ' ValueChanged fires. Decrement below does the same.
            Me.Value += Value
        End Sub

        Public Sub Decrement(ByVal Value As Integer)
            Me.Value -= Value
        End Sub

        <Browsable(False)>
        Public ReadOnly Property ProgressPercentText() As String
            Get
                ' Math.Round rounds midpoints to even by default, so 62.5 shows as "62%" and 63.5
                ' as "64%".
                Return String.Format("{0}%", Math.Round(ProgressTotalPercent))
            End Get
        End Property

        'Totally Completed
        <Browsable(False)>
        Public ReadOnly Property ProgressTotalPercent() As Double
            Get
                ' Computed from Value and Maximum only, which reduces to Value / Maximum * 100.
                ' For example, Maximum 200 and Value 50 give (1 - 150/200) * 100 = 25.
                Return CDbl(1 - ((Maximum - Value) / CDbl(Maximum))) * 100.0
            End Get
        End Property

        'Totally Completed
        <Browsable(False)>
        Public ReadOnly Property ProgressTotalValue() As Double
            Get
                ' The same ratio as ProgressTotalPercent without the factor of 100, so 50 of 200
                ' gives 0.25.
                Return CDbl(1 - ((Maximum - Value) / CDbl(Maximum)))
            End Get
        End Property

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property ForeColor() As Color
            Get
                ' ForeColor, Font and Text are shadowed into private fields that never reach the
                ' base Control, and they are hidden from the designer and IntelliSense. No
                ' painting code reads them.
                Return _ForeColor
            End Get
            Set(value As Color)
                _ForeColor = value
            End Set
        End Property

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property Font() As Font
            Get
                Return _Font
            End Get
            Set(value As Font)
                _Font = value
            End Set
        End Property

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property [Text]() As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value
            End Set
        End Property

        Public Property ColorStyle() As ColorStyle
            Get
                Return _ColorStyle
            End Get
            Set(value As ColorStyle)
                _ColorStyle = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property Style() As ProgressBarStyle
            Get
                Return _Style
            End Get
            Set(value As ProgressBarStyle)
                _Style = value
                ' The check skips the timer when it has not been created yet. Every style other
                ' than Blocks, Continuous included, runs the timer, but only Marquee uses
                ' xProgress when painting.
                If TM IsNot Nothing Then
                    If _Style = ProgressBarStyle.Blocks Then
                        TM.Enabled = False
                    Else
                        TM.Enabled = True
                    End If
                End If
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnResize(e As EventArgs)
            ' Fill length and the marquee block size are both derived from Width and Height, so
            ' any resize needs a full repaint.
            Invalidate()
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' This resets the bar to a default size of 200 by 23 for horizontal or 23 by 200 for
        ''' vertical, and to the range 0 to 100 with Value 0. It writes the fields directly, so
        ''' ValueChanged is not raised; the Size change still leads to a repaint through OnResize.
        ''' xProgress is left as it was.
        ''' </summary>
        Public Sub SetProgressBar(ByVal orientation As Orientation)
            _Orientation = orientation

            If _Orientation = System.Windows.Forms.Orientation.Horizontal Then
                Me.Size = New Size(200, 23)
            Else
                Me.Size = New Size(23, 200)
            End If

            _Maximum = 100
            _Minimum = 0
            _Value = 0
        End Sub

#End Region

#Region " Fields "

        Private _BorderSize As Integer = 0
        Private _BorderColor As Color = Color.Transparent
        Private _ProgressMinColor As Color
        Private _ProgressMaxColor As Color
        Private _Maximum As Integer = 100
        Private _Value As Integer
        Private _Minimum As Integer
        Private _Radius As Integer = 0
        Private _IdleColor As Color
        Private _ForeColor As Color
        Private _Font As Font
        Private _Text As String
        Private _Orientation As Orientation = Orientation.Horizontal
        Private _ColorStyle As ColorStyle = UI.WinForms.ColorStyle.Default
        Private _Style As ProgressBarStyle = ProgressBarStyle.Blocks
        ''' <summary>
        ''' A Timer with Tick and Interval, which runs on the UI thread, so TMTick can call
        ''' Invalidate directly.
        ''' </summary>
        Private WithEvents TM As Timer
        ''' <summary>
        ''' The marquee block's offset in pixels along the bar. It is measured from the left edge
        ''' when horizontal and up from the bottom edge when vertical.
        ''' </summary>
        Private xProgress As Integer

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
            ' ControlInitializer.Initialize runs before any field is touched by the constructor
            ' body.
            ControlInitializer.Initialize()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            ' Double buffering keeps the 20 ms marquee repaints from flickering.
            DoubleBuffered = True

            TM = New Timer()
            ' At 20 ms per tick and 2 px per tick, the marquee block moves about 100 px per
            ' second.
            Me.TM.Interval = 20
            Me.TM.Enabled = False
            AddHandler TM.Tick, AddressOf TMTick

            _ProgressMaxColor = PaintHelper.AccentColors.PrimaryAccent
            _ProgressMinColor = PaintHelper.AccentColors.PrimaryAccent
            _IdleColor = Color.Gainsboro

            ' Called last so the default size and range are set through the same path that callers
            ' use.
            SetProgressBar(Orientation.Horizontal)
        End Sub

#End Region

#Region " Handlers "

        Private Sub TMTick(ByVal sender As Object, ByVal e As EventArgs)
            ' In the designer the marquee stays still.
            If DesignMode = False Then
                If _Orientation = Orientation.Horizontal Then
                    If (xProgress >= Width) Then
                        ' Once the block has fully left the far edge, it restarts one block length
                        ' before the near edge so it slides back in. For Width 200 the block is
                        ' CInt(66.67) = 67 px, so xProgress jumps from 200 to -67.
                        xProgress = -CInt(Width / 3)
                    Else
                        xProgress += 2
                    End If
                Else
                    If xProgress >= Height Then
                        xProgress = -CInt(Height / 3)
                    Else
                        xProgress += 2
                    End If
                End If
                Invalidate()
            End If
        End Sub

        Private Sub OnFlatPaint(ByVal G As Graphics)
            ' The progress drawing runs only when Value is positive or the style is Marquee. A bar
            ' whose Value is 0 shows just the idle background, border and disabled overlay.
            G.PixelOffsetMode = PixelOffsetMode.HighQuality
            'Draw base (background)

            G.FillRectangle(New SolidBrush(IdleColor), ClientRectangle)
            'Draw progress
            If Me.Value > 0 Or Style = ProgressBarStyle.Marquee Then
                Dim targetSize As Integer
                Dim target As Rectangle
                Dim Brush As LinearGradientBrush
                If _Orientation = Orientation.Horizontal Then
                    If Style = ProgressBarStyle.Marquee Then
                        ' The marquee block ignores Value and is always one third of the bar,
                        ' placed at xProgress.
                        targetSize = CInt(Width / 3)
                        target = New Rectangle(xProgress, 0, targetSize, Height)
                    Else
                        ' Fill length is scaled over the Minimum..Maximum span. For example, Width
                        ' 200, Minimum 0, Maximum 100 and Value 25 give 50 px. An empty span, where
                        ' Value can only be Maximum, fills it all.
                        targetSize = If(Maximum = Minimum, Width, CInt(Width * CSng(Value - Minimum) / (Maximum - Minimum)))
                        target = New Rectangle(0, 0, targetSize, Height)
                    End If
                    If _ColorStyle = UI.WinForms.ColorStyle.Default Then
                        ' Horizontal gradients run from ProgressMinColor at the left to
                        ' ProgressMaxColor at the right edge of the filled part.
                        Brush = New LinearGradientBrush(New Rectangle(target.Left - 1, target.Top, target.Width + 2, target.Height), _ProgressMinColor, _ProgressMaxColor, LinearGradientMode.Horizontal)

                        Using Brush
                            G.FillRectangle(Brush, target)
                        End Using
                    Else
                        ' With any ColorStyle other than Default, the whole fill takes one colour.
                        ' GraphicsHelper.GetColorScale picks it from the rounded completion
                        ' percent and the two progress colours.
                        G.FillRectangle(New SolidBrush(GraphicsHelper.GetColorScale(CInt(ProgressTotalPercent), _ProgressMinColor, _ProgressMaxColor)), target)
                    End If
                    'Default Style
                Else
                    If Style = ProgressBarStyle.Marquee Then
                        targetSize = CInt(Height / 3)
                        ' Vertical bars grow upward. The marquee block starts at the bottom and
                        ' rises as xProgress increases.
                        target = New Rectangle(0, Height - targetSize - xProgress, Width, targetSize)
                    Else
                        targetSize = If(Maximum = Minimum, Height, CInt(Height * CSng(Value - Minimum) / (Maximum - Minimum)))
                        ' The fill is anchored at the bottom. For Height 200 and 25 % progress it
                        ' covers y 150 to 200.
                        target = New Rectangle(0, Height - targetSize, Width, targetSize)
                    End If
                    If _ColorStyle = UI.WinForms.ColorStyle.Default Then
                        ' ProgressMaxColor is passed first, so it sits at the top and
                        ' ProgressMinColor at the base, where the fill starts.
                        Brush = New LinearGradientBrush(New Rectangle(target.X, target.Top - 1, target.Width, target.Height + 2), _ProgressMaxColor, _ProgressMinColor, LinearGradientMode.Vertical)

                        Using Brush
                            G.FillRectangle(Brush, target)
                        End Using
                    Else
                        G.FillRectangle(New SolidBrush(GraphicsHelper.GetColorScale(CInt(ProgressTotalPercent), _ProgressMinColor, _ProgressMaxColor)), target)
                    End If
                    'Vertical Style
                End If
            End If


            ' The border is drawn after the fill so the progress cannot cover it.
            If _BorderSize > 0 Then
                PaintHelper.DrawBorders(G, _BorderColor, ClientRectangle, _BorderSize, _BorderSize, _BorderSize, _BorderSize)
            End If

            ' The disabled overlay comes last, over both fill and border.
            If Not Enabled Then
                PaintHelper.FillBorderRectangle(G, ClientRectangle)
            End If
        End Sub

        Private Sub OnNormalPaint(ByVal G As Graphics)
            ' Background and fill go into an offscreen bitmap first. The bitmap is then used as a
            ' texture to fill the rounded outline, so square corners of the fill are clipped to
            ' the bar's shape.
            Dim barImage As New Bitmap(Width, Height)
            Dim barGraphics As Graphics = Graphics.FromImage(barImage)
            barGraphics.SmoothingMode = SmoothingMode.HighQuality
            G.SmoothingMode = SmoothingMode.HighQuality
            'Draw base (background)
            Dim BaseRoundPath As GraphicsPath = GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
            Using idleBrush As New SolidBrush(IdleColor)
                barGraphics.FillPath(idleBrush, BaseRoundPath)
            End Using
            ' An outline in the idle colour is drawn around the idle background inside the bitmap.
            PaintHelper.DrawRoundedBorder(barGraphics, IdleColor, New Rectangle(0, 0, Width, Height), Radius, 1)
            'Draw progress
            If Me.Value > 0 Or Style = ProgressBarStyle.Marquee Then
                Dim targetSize As Integer
                Dim target As Rectangle
                Dim Brush As LinearGradientBrush
                If _Orientation = Orientation.Horizontal Then
                    If Style = ProgressBarStyle.Marquee Then
                        targetSize = CInt(Width / 3)
                        target = New Rectangle(xProgress, 0, targetSize, Height)
                    Else
                        targetSize = If(Maximum = Minimum, Width, CInt(Width * CSng(Value - Minimum) / (Maximum - Minimum)))
                        ' The rectangle is one pixel narrower and shorter than in OnFlatPaint,
                        ' matching the base path, which is built on Width - 1 by Height - 1.
                        target = New Rectangle(0, 0, targetSize - 1, Height - 1)
                    End If
                    If _ColorStyle = UI.WinForms.ColorStyle.Default Then
                        ' Widened by 1 px on each side, as in OnFlatPaint, so a fill of 1 px or
                        ' less still gives the brush a non-empty rectangle.
                        Brush = New LinearGradientBrush(New Rectangle(target.Left - 1, target.Top, target.Width + 2, target.Height), _ProgressMinColor, _ProgressMaxColor, LinearGradientMode.Horizontal)

                        Using Brush
                            barGraphics.FillPath(Brush, GraphicsHelper.RoundRect(target, Radius * 2))
                        End Using
                    Else
                        barGraphics.FillPath(New SolidBrush(GraphicsHelper.GetColorScale(CInt(ProgressTotalPercent), _ProgressMinColor, _ProgressMaxColor)), GraphicsHelper.RoundRect(target, Radius * 2))
                    End If
                    'Default Style
                Else
                    If Style = ProgressBarStyle.Marquee Then
                        targetSize = CInt(Height / 3)
                        target = New Rectangle(0, Height - targetSize - xProgress, Width, targetSize)
                    Else
                        targetSize = If(Maximum = Minimum, Height, CInt(Height * CSng(Value - Minimum) / (Maximum - Minimum)))
                        ' The vertical fill is also bottom-anchored and trimmed by one pixel, like
                        ' the horizontal case.
                        target = New Rectangle(0, Height - targetSize, Width - 1, targetSize - 1)
                    End If
                    If _ColorStyle = UI.WinForms.ColorStyle.Default Then
                        Brush = New LinearGradientBrush(New Rectangle(target.X, target.Top - 1, target.Width, target.Height + 2), _ProgressMaxColor, _ProgressMinColor, LinearGradientMode.Vertical)

                        Using Brush
                            barGraphics.FillPath(Brush, GraphicsHelper.RoundRect(target, Radius * 2))
                        End Using
                    Else
                        barGraphics.FillPath(New SolidBrush(GraphicsHelper.GetColorScale(CInt(ProgressTotalPercent), _ProgressMinColor, _ProgressMaxColor)), GraphicsHelper.RoundRect(target, Radius * 2))
                    End If
                    'Vertical Style
                End If
            End If

            'Render
            Using TBrush As New TextureBrush(barImage)
                TBrush.TranslateTransform(0, 0)
                ' Only pixels inside BaseRoundPath are copied from the bitmap, which clips the
                ' marquee block and the fill to the rounded bar.
                G.FillPath(TBrush, BaseRoundPath)
            End Using
            'Render
            PaintHelper.DrawRoundedBorder(G, _BorderColor, New Rectangle(0, 0, Width, Height), Radius, BorderSize)
            If Not Enabled Then
                PaintHelper.FillAndOutlinePath(G, BaseRoundPath)
            End If
            ' The path is disposed only after the disabled overlay, which still uses it.
            BaseRoundPath.Dispose()
            barGraphics.Dispose()
            barImage.Dispose()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)

            ' The same Radius test that forces a transparent BackColor picks the painter here.
            If _Radius > 0 Then
                OnNormalPaint(e.Graphics)
            Else
                OnFlatPaint(e.Graphics)
            End If

            ' The base call comes after custom drawing, so Paint event handlers draw on top of the
            ' bar.
            MyBase.OnPaint(e)
        End Sub

#End Region


    End Class

End Namespace
