' Builds rounded-rectangle GraphicsPaths and fills or outlines them with anti-aliasing. The path
' builder traces the outline clockwise from the top-left corner. It joins the straight edges with
' quarter arcs whose bounding square is twice the radius, and it can bend the bottom edge upward
' as a Bézier curve. The fill and draw helpers build a straight-bottomed path, switch the Graphics
' to anti-aliasing for one call, restore the caller's mode, and hand the path back.
Imports Guna.UI
Imports System.Drawing.Drawing2D

Namespace Global.Singletons
Friend Class RoundRectHelper
    Public Shared Function CreateRoundRectPath(rect As Rectangle, radius As Integer) As GraphicsPath
        ' Uses a straight bottom edge.
        Return CreateRoundRectPath(rect, radius, False)
    End Function
    Public Shared Function CreateRoundRectPath(rect As Rectangle, radius As Integer, curvedBottom As Boolean) As GraphicsPath
        Dim x As Integer = rect.X
        Dim y As Integer = rect.Y
        Dim width As Integer = rect.Width
        Dim height As Integer = rect.Height
        Dim right As Integer = x + width
        Dim bottom As Integer = y + height
        Dim innerRight As Integer = right - radius
        Dim innerBottom As Integer = bottom - radius
        Dim innerLeft As Integer = x + radius
        Dim innerTop As Integer = y + radius
        Dim diameter As Integer = radius * 2
        Dim arcLeft As Integer = right - diameter
        Dim arcTop As Integer = bottom - diameter
        Dim curveX As Integer = CInt(x + width / 2)
        ' The curve's control point sits one twentieth of the height above the bottom, centred
        ' horizontally; for rect (0,0,100,40) this gives curveX 50 and curveY 38.
        Dim curveY As Integer = CInt(bottom - height / 20)
        Dim p As GraphicsPath = New GraphicsPath()
        p.StartFigure()

        ' With radius 0 every arc is skipped and the inner coordinates equal the edges, so the
        ' lines meet at the corners and form a plain rectangle.
        If diameter > 0 Then
            p.AddArc(x, y, diameter, diameter, 180, 90)
        End If

        p.AddLine(innerLeft, y, innerRight, y)

        If diameter > 0 Then
            ' arcLeft puts the arc's square flush with the right edge; for rect (0,0,100,40) and
            ' radius 10 the square spans x 80 to 100.
            p.AddArc(arcLeft, y, diameter, diameter, 270, 90)
        End If

        p.AddLine(right, innerTop, right, innerBottom)

        If diameter > 0 Then
            p.AddArc(arcLeft, arcTop, diameter, diameter, 0, 90)
        End If

        If curvedBottom Then
            ' Both control points coincide, so the bottom edge bows up toward one point just above
            ' the bottom midpoint instead of running straight.
            p.AddBezier(New Point(innerRight, bottom), New Point(curveX, curveY), New Point(curveX, curveY), New Point(innerLeft, bottom))
        Else
            p.AddLine(innerRight, bottom, innerLeft, bottom)
        End If

        If diameter > 0 Then
            p.AddArc(x, arcTop, diameter, diameter, 90, 90)
        End If

        p.AddLine(x, innerBottom, x, innerTop)
        ' Closing the figure joins the last left-edge line back to the start of the top-left arc.
        p.CloseFigure()
        Return p
    End Function
    Public Shared Function FillRoundRect(g As Graphics, fillBrush As Brush, rect As Rectangle, radius As Integer) As GraphicsPath
        Dim p As GraphicsPath = RoundRectHelper.CreateRoundRectPath(rect, radius)
        Dim sm As SmoothingMode = g.SmoothingMode
        ' Anti-aliasing is turned on only for this fill, and the previous mode is put back so the
        ' caller's setting is unchanged.
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.FillPath(fillBrush, p)
        g.SmoothingMode = sm
        ' The path is returned rather than disposed, so the caller owns it and should dispose it.
        Return p
    End Function
    Public Shared Function DrawRoundRect(g As Graphics, borderPen As Pen, rect As Rectangle, radius As Integer) As GraphicsPath
        Dim p As GraphicsPath = RoundRectHelper.CreateRoundRectPath(rect, radius)
        Dim sm As SmoothingMode = g.SmoothingMode
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.DrawPath(borderPen, p)
        g.SmoothingMode = sm
        Return p
    End Function
End Class
End Namespace
