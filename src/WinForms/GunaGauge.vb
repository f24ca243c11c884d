' A half-circle gauge control that holds an integer Value against a maximum of 100 and exposes it
' as a fraction and as a percentage. Setting Value or Thickness, or changing the control's size,
' fore color or font, runs UpdateGauge; the color, back-thickness and line-cap setters only call
' Invalidate. The constructor sets the default colors and hooks the size, font and fore color
' events. It then places the labels lblmin, lblmax and lblpass once, and they are placed again
' from the control's width and height on every resize.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Singletons

Namespace WinForms

    Public Class GunaGauge
        Private _progressColor As Color = Color.FromArgb(0, 230, 157)
        Private _trackColor As Color = Color.Silver
        Private _minimumColor, _maximumColor, _idleColor As Color

        ''' <summary>
        ''' Maps a percentage onto the 0 to 180 degree span of the half circle, rounding to whole
        ''' degrees; for example, 37 gives 66.6 and then 67.
        ''' </summary>
        Private Function getAngle(ByVal Percent As Integer) As Integer
            Dim angle As Double = Math.Round(Percent * 180.0 / 100, 0)
            Return CInt(angle.ToString())
        End Function

        Public Property MinimumColor As Color
            Get
                Return _minimumColor
            End Get
            Set(value As Color)
                _minimumColor = value
                Invalidate()
            End Set
        End Property

        Public Property MaximumColor As Color
            Get
                Return _maximumColor
            End Get
            Set(value As Color)
                _maximumColor = value
                Invalidate()
            End Set
        End Property

        Public Property IdleColor As Color
            Get
                Return _idleColor
            End Get
            Set(value As Color)
                _idleColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Goes through the Value setter, so UpdateGauge runs and ValueChanged is raised; the
        ''' setter does no range check, so the sum is stored as it is.
        ''' </summary>
        Public Sub Increment(Value As Integer)
            Me.Value += Value
        End Sub

        Public Sub Decrement(Value As Integer)
            Me.Value -= Value
        End Sub

        <Browsable(False)>
        Public ReadOnly Property ProgressPercentText As String
            Get
                ' Rounds the percentage to a whole number and inserts it into a localized format
                ' string taken from the resources.
                Return String.Format(FontFamilyResources.GetLocaleString(3466), Math.Round(ProgressTotalPercent))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ProgressTotalPercent As Double
            Get
                ' In VB, "/" on integers returns a Double, so nothing is truncated; with Value 40:
                ' (100 - 40) / 100 = 0.6, 1 - 0.6 = 0.4, times 100 = 40.
                Return (1.0 - ((_maxNumber - Value) / _maxNumber)) * 100.0
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ProgressTotalValue As Double
            Get
                Return 1.0 - ((_maxNumber - Value) / _maxNumber)
            End Get
        End Property

        Public Property ShowText As Boolean
            Get
                Return _showText
            End Get
            Set(value As Boolean)
                ' Shows or hides the three labels together; this setter does not repaint the
                ' gauge.
                lblmax.Visible = value
                lblmin.Visible = value
                lblpass.Visible = value
                _showText = value
            End Set
        End Property


        Public Event ValueChanged As EventHandler

        Private _Value As Integer
        <DefaultValue(0)>
        Public Property Value As Integer
            Get
                Return _Value
            End Get
            Set(value As Integer)
                ' The field is stored before UpdateGauge so the gauge reads the new value, and the
                ' event comes last; it is raised on every assignment, even when the value is
                ' unchanged.
                _Value = value
                UpdateGauge()

                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private _backThickness As Integer = 30
        <DefaultValue(30)>
        Public Property BackThickness As Integer
            Get
                Return _backThickness
            End Get
            Set(value As Integer)
                _backThickness = value
                Invalidate()
            End Set
        End Property

        Private _GaugeThickness As Integer = 30
        <DefaultValue(30)>
        Public Property Thickness As Integer
            Get
                Return _GaugeThickness
            End Get
            Set(value As Integer)
                _GaugeThickness = value
                ' Unlike BackThickness, this setter calls UpdateGauge instead of only
                ' invalidating.
                UpdateGauge()
            End Set
        End Property

        Private _showText As Boolean = True

        Private _maxNumber As Integer = 100

        Private _LineStartCap As LineCap = LineCap.Flat
        ''' <summary>
        ''' 0 matches LineCap.Flat, the field's starting value.
        ''' </summary>
        <DefaultValue(0)>
        Public Property LineStartCap() As LineCap
            Get
                Return _LineStartCap
            End Get
            Set(ByVal Value As LineCap)
                _LineStartCap = Value
                Invalidate()
            End Set
        End Property

        Private _LineEndCap As LineCap = LineCap.Flat
        <DefaultValue(0)>
        Public Property LineEndCap() As LineCap
            Get
                Return _LineEndCap
            End Get
            Set(ByVal Value As LineCap)
                _LineEndCap = Value
                Invalidate()
            End Set
        End Property

        Private _ColorStyle As ColorStyle = Guna.UI.WinForms.ColorStyle.Default
        <DefaultValue(0)>
        Public Property ColorStyle As ColorStyle
            Get
                Return _ColorStyle
            End Get
            Set(ByVal Value As ColorStyle)
                _ColorStyle = Value
                Invalidate()
            End Set
        End Property

        Public Sub New()
            MyBase.New()
            ControlInitializer.Initialize()
            InitializeComponent()

            Me.DoubleBuffered = True

            SetStyle(ControlStyles.SupportsTransparentBackColor, True)

            ' The minimum and maximum colors both start as the primary accent; the idle color
            ' starts as silver.
            _maximumColor = PaintHelper.AccentColors.PrimaryAccent
            _minimumColor = PaintHelper.AccentColors.PrimaryAccent
            _idleColor = Color.Silver

            AddHandler Me.FontChanged, New EventHandler(AddressOf Me_FontChanged)
            AddHandler Me.ForeColorChanged, New EventHandler(AddressOf Me_ForeColorChanged)
            AddHandler Me.SizeChanged, New EventHandler(AddressOf Me_SizeChanged)

            ' Called by hand because SizeChanged does not fire for the initial size, so the labels
            ' are placed before the first resize.
            Me_SizeChanged(Me, New EventArgs())
            UpdateGauge()

        End Sub

        Private Sub Me_SizeChanged(sender As Object, e As EventArgs)
            setTextLocation(False)
        End Sub

        Private Sub setTextLocation(Optional nopaint As Boolean = False)
            If Not (nopaint) Then
                UpdateGauge()
            End If

            ' With a height of 200 and a label 20 high, lblpass sits at top 150, which is 30
            ' pixels above the bottom.
            lblpass.Top = Me.Height - lblpass.Height - 30

            Dim labelTop As Integer = Me.Height - lblmax.Height - 10

            lblmax.Top = labelTop
            lblmin.Top = labelTop

            Dim sideMargin As Integer = 20
            lblmin.Left = sideMargin
            ' With a width of 300 and a label 40 wide: 300 - 40 - 20 + 5 = 245, which leaves a
            ' right margin of 15 against a left margin of 20.
            lblmax.Left = Me.Size.Width - lblmax.Width - sideMargin + 5
            ' Centers lblpass; a width of 300 and a label 60 wide give a left of 150 - 30 = 120.
            lblpass.Left = CInt((Me.Width / 2) - (lblpass.Width / 2))

        End Sub

        Private Sub Me_ForeColorChanged(sender As Object, e As EventArgs)
            ' All three labels follow the control's fore color.
            lblmax.ForeColor = Me.ForeColor
            lblmin.ForeColor = Me.ForeColor
            lblpass.ForeColor = Me.ForeColor
            UpdateGauge()
        End Sub

        Private Sub Me_FontChanged(sender As Object, e As EventArgs)
            ' Only lblpass takes the control's font; lblmin and lblmax keep their own fonts.
            lblpass.Font = Me.Font
            UpdateGauge()
        End Sub

    End Class

End Namespace
