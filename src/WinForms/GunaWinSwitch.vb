' A toggle switch control that paints itself: a rounded track filled with the on or off color and
' a round thumb drawn at the right end when checked and the left end when not. A click flips
' Checked, whose setter repaints and raises CheckedChanged, and each color setter also
' invalidates, so OnPaint redraws through DrawSwitch. Font, Text and ForeColor are shadowed with
' private backing fields and hidden from the designer, so their setters never touch the base
' Control values. The track size comes from fixed fields, not from the control's Size.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace WinForms

    <DefaultEvent("CheckedChanged")>
    <ToolboxBitmap(GetType(System.Windows.Forms.CheckBox))>
    Public Class GunaWinSwitch
        Inherits Control

        Public Event CheckedChanged As EventHandler
        Public Sub New()
            ' Everything is drawn in OnPaint, and double buffering keeps repaints from flickering.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True

            ' The default size leaves room for the 40 by 20 track, which is drawn one pixel down
            ' from the top.
            Size = New Size(40, 22)
            ' The base BackColor is read once here, so BaseColor starts out equal to it.
            _baseColor = MyBase.BackColor
        End Sub


        'Properties
#Region "Properties"
        Private CheckmarkPoints() As Point = New Point(2) {New Point(3, 8), New Point(7, 12), New Point(14, 5)}
        Private _checked As Boolean
        Private _font As Font
        Private _text As String
        Private _foreColor As Color

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property Font As Font
            Get
                Return _font
            End Get
            Set(ByVal value As Font)
                _font = value
            End Set
        End Property

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property Text As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
            End Set
        End Property

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal value As Color)
                _foreColor = value
            End Set
        End Property

        <DefaultValue(False)>
        Public Property Checked() As Boolean
            Get
                Return _checked
            End Get
            Set(ByVal value As Boolean)
                ' CheckedChanged is raised on every assignment, even when the value is the same as
                ' before.
                _checked = value
                Invalidate()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private _baseColor As Color
        Public Property BaseColor As Color
            Get
                Return _baseColor
            End Get
            Set(value As Color)
                _baseColor = value
                Invalidate()
            End Set
        End Property

        Private _checkedOnColor As Color = Singletons.PaintHelper.AccentColors.PrimaryAccent
        Public Property CheckedOnColor As Color
            Get
                Return _checkedOnColor
            End Get
            Set(value As Color)
                _checkedOnColor = value
                Invalidate()
            End Set
        End Property

        Private _checkedOffColor As Color = Color.Gray
        Public Property CheckedOffColor As Color
            Get
                Return _checkedOffColor
            End Get
            Set(value As Color)
                _checkedOffColor = value
                Invalidate()
            End Set
        End Property

        Private _fillColor As Color = Color.WhiteSmoke
        Public Property FillColor As Color
            Get
                Return _fillColor
            End Get
            Set(value As Color)
                _fillColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The track is always drawn at these sizes, whatever size the control is resized to.
        ''' </summary>
        Private _trackHeight As Integer = 20
        Private _trackWidth As Integer = 40

        ''' <summary>
        ''' Fills a rounded track in checkedColor or uncheckedColor and outlines it in the same
        ''' color at alpha 180. It then draws a thumb of diameter _trackHeight - 9, which is 11 with
        ''' the defaults, at y = 5. When disabled, BorderColor is painted over both the track and
        ''' the thumb.
        ''' </summary>
        Private Sub DrawSwitch(ByVal graph As Graphics, ByVal checkedColor As Color, ByVal uncheckedColor As Color)
            Dim trackTop As Integer = 1
            graph.SmoothingMode = SmoothingMode.AntiAlias
            ' One pixel is taken off the width and height so the one-pixel outline stays inside
            ' the track.
            Using gp As GraphicsPath = [Lib].GraphicsHelper.RoundRect(New Rectangle(0, trackTop, _trackWidth - 1, _trackHeight - 1), 18)
                Using trackBrush As Brush = New SolidBrush(If(Checked, checkedColor, uncheckedColor))
                    graph.FillPath(trackBrush, gp)
                    Dim p As Pen = New Pen(Color.FromArgb(180, If(Checked = False, uncheckedColor, checkedColor)), 1)
                    graph.DrawPath(p, gp)
                    If Enabled = False Then graph.FillPath(New SolidBrush(Singletons.PaintHelper.BorderColor), gp)
                End Using
                Using brush As New SolidBrush(FillColor)
                    If _checked Then
                        ' With the defaults the thumb's x is 40 - (20 - 4) = 24, so it spans 24 to
                        ' 35 inside the track's 0 to 39.
                        graph.FillEllipse(brush, New Rectangle(_trackWidth - (_trackHeight - 4), 5, _trackHeight - 9, _trackHeight - 9))
                        If Enabled = False Then graph.FillEllipse(New SolidBrush(Singletons.PaintHelper.BorderColor), New Rectangle(_trackWidth - (_trackHeight - 4), 5, _trackHeight - 9, _trackHeight - 9))
                    Else
                        ' The unchecked thumb sits at x = 4, a small inset from the left end of
                        ' the track.
                        graph.FillEllipse(brush, New Rectangle(4, 5, _trackHeight - 9, _trackHeight - 9))
                        If Enabled = False Then graph.FillEllipse(New SolidBrush(Singletons.PaintHelper.BorderColor), New Rectangle(4, 5, _trackHeight - 9, _trackHeight - 9))
                    End If
                End Using

            End Using
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)

            If Checked = False Then
                Checked = True
            Else
                Checked = False
            End If

            ' The base OnClick runs after the toggle, so Click handlers already see the new
            ' Checked value.
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim graph As Graphics = e.Graphics
            ' Passes the current on and off colors, so changes to those properties appear on the
            ' next repaint.
            DrawSwitch(graph, CheckedOnColor, CheckedOffColor)
            MyBase.OnPaint(e)
        End Sub

#End Region

    End Class

End Namespace
