Imports System.Drawing.Drawing2D
Imports Guna.UI.Lib

Namespace WinForms
    Partial Class GunaGauge
        ''' <summary>
        ''' Shows the percent in the centre label, places the labels and repaints the arcs.
        ''' </summary>
        Private Sub UpdateGauge()
            lblpass.Text = ProgressPercentText
            setTextLocation(True)
            Invalidate()
        End Sub

        ''' <summary>
        ''' The upper half of a circle, as wide as the control allows with room for the thicker
        ''' of the two arcs.
        ''' </summary>
        Private Function GaugeBounds() As Rectangle
            Dim pad As Integer = CInt(Math.Max(_backThickness, _GaugeThickness) / 2) + 1
            Dim diameter As Integer = Math.Max(1, Math.Min(Width - 2 * pad, 2 * (Height - 2 * pad)))
            Return New Rectangle(CInt((Width - diameter) / 2), pad, diameter, diameter)
        End Function

        ''' <summary>
        ''' The track: a half circle in IdleColor at BackThickness. Over it, the value arc from the
        ''' left end, sweeping getAngle(percent) at Thickness with the line caps, in a gradient from
        ''' MinimumColor to MaximumColor (ColorStyle Default) or in the one colour between them at
        ''' the current percent.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim bounds As Rectangle = GaugeBounds()
            Using track As New Pen(_idleColor, _backThickness)
                g.DrawArc(track, bounds, 180, 180)
            End Using
            Dim percent As Integer = CInt(Math.Max(0, Math.Min(100, ProgressTotalPercent)))
            Dim sweep As Integer = getAngle(percent)
            If sweep = 0 Then Return
            Dim fill As Brush
            If _ColorStyle = Guna.UI.WinForms.ColorStyle.Default Then
                ' The pen reaches half its thickness past the arc's bounds: the brush covers all of it.
                Dim half As Integer = CInt(Math.Ceiling(_GaugeThickness / 2)) + 1
                fill = New LinearGradientBrush(Rectangle.Inflate(bounds, half, half), _minimumColor, _maximumColor, LinearGradientMode.Horizontal)
            Else
                fill = New SolidBrush(GraphicsHelper.GetColorScale(percent, _minimumColor, _maximumColor))
            End If
            Using arc As New Pen(fill, _GaugeThickness) With {.StartCap = _LineStartCap, .EndCap = _LineEndCap}
                g.DrawArc(arc, bounds, 180, sweep)
            End Using
            fill.Dispose()
        End Sub
    End Class
End Namespace
