' Paints a translucent gradient strip along one edge of a control by hooking its Paint event.
' Attach stores the colour, alpha, thickness and edge in fields, registers or removes the handler,
' and triggers a repaint. PaintBorder reads those fields on every paint. One instance holds a
' single set of settings, so controls attached to the same painter share the latest settings and
' size.
Imports Guna.UI
Imports System.Drawing.Drawing2D
Imports Guna.UI.WinForms

Namespace Global.Singletons
Friend Class GradientBorderPainter
    Private alpha As Integer = 100
    Private thickness As Integer = 10
    Private align As VerHorAlign = VerHorAlign.VerticalLeft
    Private borderColor As Color = Color.Black
    Private controlSize As Size

    Public Sub Attach(target As Control, borderColor As Color, alpha As Integer, thickness As Integer, align As VerHorAlign, Optional mode As AddOrRemove = AddOrRemove.Add)
        ' A default Color, which is equal to Color.Empty, falls back to black.
        If borderColor = Nothing Then borderColor = Color.Black
        Me.align = align
        Me.alpha = alpha
        Me.thickness = thickness
        Me.borderColor = borderColor
        If mode = AddOrRemove.Add Then
            ' Removing before adding keeps at most one handler subscribed when Add is called
            ' repeatedly.
            RemoveHandler target.Paint, AddressOf PaintBorder
            AddHandler target.Paint, AddressOf PaintBorder
            target.Invalidate()
        Else
            RemoveHandler target.Paint, AddressOf PaintBorder
            target.Invalidate()
        End If
        ' The size is captured only here, so a later resize keeps the old strip geometry until
        ' Attach runs again.
        controlSize = target.Size
    End Sub

    Private Sub PaintBorder(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim area As Rectangle
        Select Case align
            Case VerHorAlign.HoriziontalTop
                area = New Rectangle(0, 0, controlSize.Width, thickness)
                ' The strip fades from the alpha-scaled colour at the edge to transparent
                ' Color.Empty inward.
                Using linearBrush As LinearGradientBrush = New LinearGradientBrush(area, Color.FromArgb(alpha, borderColor), Color.Empty, LinearGradientMode.Vertical)
                    g.FillRectangle(linearBrush, area)
                End Using
            Case VerHorAlign.HorizontalBottom
                ' For example, a height of 50 and a thickness of 10 start the strip at y = 40.
                area = New Rectangle(0, controlSize.Height - thickness, controlSize.Width, thickness)
                ' The colours are reversed so the solid end sits on the bottom edge.
                Using linearBrush As LinearGradientBrush = New LinearGradientBrush(area, Color.Empty, Color.FromArgb(alpha, borderColor), LinearGradientMode.Vertical)
                    g.FillRectangle(linearBrush, area)
                End Using
            Case VerHorAlign.VerticalLeft
                area = New Rectangle(0, 0, thickness, controlSize.Height)
                Using linearBrush As LinearGradientBrush = New LinearGradientBrush(area, Color.FromArgb(alpha, borderColor), Color.Empty, LinearGradientMode.Horizontal)
                    g.FillRectangle(linearBrush, area)
                End Using
            Case VerHorAlign.VerticalRight
                area = New Rectangle(controlSize.Width - thickness, 0, thickness, controlSize.Height)
                Using linearBrush As LinearGradientBrush = New LinearGradientBrush(area, Color.Empty, Color.FromArgb(alpha, borderColor), LinearGradientMode.Horizontal)
                    g.FillRectangle(linearBrush, area)
                End Using
        End Select
    End Sub
End Class
End Namespace
