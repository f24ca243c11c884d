' A toggle switch control that flips its checked state on each click and paints itself as a
' rounded track with a circular thumb. A click runs through OnClick into the Checked setter, which
' stores the value, requests a repaint and raises CheckedChanged; each color setter also requests
' a repaint. OnPaint hands off to DrawGoogleSwitch, which picks the track color from Checked,
' places the thumb at the left or right end, and adds disabled shading when Enabled is false.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Guna.UI.Lib
Imports Singletons
Namespace WinForms

<DefaultEvent("CheckedChanged"), ToolboxBitmap(GetType(CheckBox))>
Public Class GunaGoogleSwitch
    Inherits Control

    ''' <summary>
    ''' The Checked setter raises this on every assignment, even one that sets the value it already
    ''' holds.
    ''' </summary>
    Event CheckedChanged As EventHandler

    Private checkMarkPoints As Point() = {
        (New Point(3, 8)),
        (New Point(7, 12)),
        (New Point(14, 5))
    }

    'Props
    Private _checked As Boolean
    ''' <summary>
    ''' Shadows auto-properties keep their own storage, so assigning them never reaches the base
    ''' control's Font, Text or ForeColor; the attributes hide them from the designer and
    ''' IntelliSense.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> Shadows Property Font As Font
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> Shadows Property Text As String
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> Shadows Property ForeColor As Color

    Private _baseColor As Color
    Private _checkedOnColor As Color = PaintHelper.AccentColors.PrimaryAccent
    Private _checkedOffColor As Color = Color.White
    Private _fillColor As Color = Color.WhiteSmoke

    ''' <summary>
    ''' The track is drawn at (2, 3) with size _trackWidth - 1 by _trackHeight - 1, here 31 by 11.
    ''' </summary>
    Private _trackHeight As Integer = 12
    Private _trackWidth As Integer = 32

    Public Sub New()
        ' UserPaint makes OnPaint responsible for all drawing, and SupportsTransparentBackColor
        ' allows a transparent BackColor.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True
        Size = New Size(38, 20)
        ' _baseColor copies BackColor once, here, so later BackColor changes leave it unchanged.
        _baseColor = BackColor
    End Sub

    <DefaultValue(False)> Property Checked As Boolean
        Get
            Return _checked
        End Get
        Set(value As Boolean)
            _checked = value
            Invalidate()
            ' The event follows the store and Invalidate, so handlers read the new value.
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Property BaseColor As Color
        Get
            Return _baseColor
        End Get
        Set(value As Color)
            _baseColor = value
            Invalidate()
        End Set
    End Property

    Property CheckedOnColor As Color
        Get
            Return _checkedOnColor
        End Get
        Set(value As Color)
            _checkedOnColor = value
            Invalidate()
        End Set
    End Property

    Property CheckedOffColor As Color
        Get
            Return _checkedOffColor
        End Get
        Set(value As Color)
            _checkedOffColor = value
            Invalidate()
        End Set
    End Property

    Property FillColor As Color
        Get
            Return _fillColor
        End Get
        Set(value As Color)
            _fillColor = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnClick(e As EventArgs)
        If Not [Checked] Then
            [Checked] = True
        Else
            [Checked] = False
        End If
        ' The base call comes after the toggle, so Click handlers already see the new Checked
        ' state.
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        DrawGoogleSwitch(g, CheckedOnColor, CheckedOffColor)
        MyBase.OnPaint(e)
    End Sub

    Private Sub DrawGoogleSwitch(g As Graphics, checked_on_color As Color, checked_off_color As Color)
        'init
        g.SmoothingMode = SmoothingMode.AntiAlias
        'track
        Using p As GraphicsPath = GraphicsHelper.RoundRect(New Rectangle(2, 3, _trackWidth - 1, _trackHeight - 1), 10)
            ' Fill and outline share the state color; the outline uses it at alpha 150 of 255.
            Using b As New SolidBrush(If(Checked = True, checked_on_color, checked_off_color))
                g.FillPath(b, p)
                Using outline As New Pen(Color.FromArgb(150, If(Checked = True, checked_on_color, checked_off_color)), 1.0F)
                    g.DrawPath(outline, p)
                End Using
                ' The disabled overlay.
                If Not Me.Enabled Then
                    ' Drawn after the fill and outline so the shading covers both.
                    PaintHelper.FillAndOutlinePath(g, p)
                End If
            End Using
            'thumb
            If _checked Then
                ' With _trackWidth at 32 the on thumb starts at x 18 and ends at 35, inside the default
                ' 38-pixel width. The two translucent ellipses form its shadow and must come
                ' before the solid fill.
                g.FillEllipse(New SolidBrush(Color.FromArgb(50, Color.DarkGray)), New Rectangle(_trackWidth - 14, 0, 17, 18))
                g.FillEllipse(New SolidBrush(Color.FromArgb(20, Color.DarkGray)), New Rectangle(_trackWidth - 15, 0, 19, 19))
                g.FillEllipse(New SolidBrush(FillColor), New Rectangle(_trackWidth - 14, 0, 17, 17))
                ' When disabled, the BorderColor ellipse is drawn over the FillColor thumb at the
                ' same bounds, so it shows instead.
                If Not Me.Enabled Then g.FillEllipse(New SolidBrush(PaintHelper.BorderColor), New Rectangle(_trackWidth - 14, 0, 17, 17))
            Else
                ' The off thumb sits at the left, spanning x 1 to 18, while its shadow ellipses
                ' reach from x 0 to 19.
                g.FillEllipse(New SolidBrush(Color.FromArgb(50, Color.DarkGray)), New Rectangle(1, 0, 17, 18))
                g.FillEllipse(New SolidBrush(Color.FromArgb(20, Color.DarkGray)), New Rectangle(0, 0, 19, 19))
                g.FillEllipse(New SolidBrush(FillColor), New Rectangle(1, 0, 17, 17))
                If Not Me.Enabled Then g.FillEllipse(New SolidBrush(PaintHelper.BorderColor), New Rectangle(1, 0, 17, 17))
            End If
        End Using
    End Sub

End Class

End Namespace
