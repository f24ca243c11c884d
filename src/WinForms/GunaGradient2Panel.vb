' A panel that fills its background with a two-color linear gradient, either as a plain rectangle
' or, when Radius is above zero, as an anti-aliased rounded shape with a one-pixel gradient
' border. Each property setter stores its value and calls Invalidate, so OnPaintBackground reads
' the current fields on the next repaint. The rounded path is rebuilt on every paint and kept in a
' field, and the previous path is disposed first.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Singletons

Namespace WinForms
Public Class GunaGradient2Panel : Inherits Panel

    Sub New()
        MyBase.New()
        ' UserPaint lets the control draw itself, and SupportsTransparentBackColor allows a
        ' transparent BackColor to show through the corners outside the rounded path.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True
        Padding = New Padding(1)
    End Sub

    Private mGradientAngle As LinearGradientMode = LinearGradientMode.Horizontal

    <DefaultValue(0)>
    Public Property GradientMode As LinearGradientMode
        Get
            Return mGradientAngle
        End Get
        Set(ByVal value As LinearGradientMode)
            mGradientAngle = value
            Invalidate()
        End Set
    End Property

    Private mGradientColor1, mGradientColor2 As Color
    Public Property GradientColor1 As Color
        Get
            Return mGradientColor1
        End Get
        Set(ByVal value As Color)
            mGradientColor1 = value
            Invalidate()
        End Set
    End Property

    Private mBorderRadius As Integer = 0

    <DefaultValue(0)>
    Public Property Radius As Integer
        Get
            Return mBorderRadius
        End Get
        Set(ByVal value As Integer)
            mBorderRadius = value
            If (value > 0) And (Me.Padding = New Padding(1)) Then Me.Padding = New Padding(1)
            Invalidate()
        End Set
    End Property

    Public Property GradientColor2 As Color
        Get
            Return mGradientColor2
        End Get
        Set(ByVal value As Color)
            mGradientColor2 = value
            Invalidate()
        End Set
    End Property

    Private mPanelPath As Drawing2D.GraphicsPath

    ''' <summary>
    ''' Both the gradient rectangle and the rounded path depend on the size, so a resize forces a
    ''' full repaint.
    ''' </summary>
    Protected Overrides Sub OnResize(e As EventArgs)
        Invalidate()
        MyBase.OnResize(e)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        ' The base call paints BackColor first, and that color stays visible outside the rounded
        ' path.
        MyBase.OnPaintBackground(e)
        Dim G = e.Graphics
        G.PixelOffsetMode = Drawing2D.PixelOffsetMode.Default
        If Radius = 0 Then
            ' LinearGradientBrush needs a non-zero width and height, so the brush is at least 1 px
            ' tall even when the panel's height is zero.
            Using grad As New Drawing2D.LinearGradientBrush(New Rectangle(ClientRectangle.X - 1, ClientRectangle.Y, ClientRectangle.Width + 2, Math.Max(1, ClientRectangle.Height)), mGradientColor1, mGradientColor2, mGradientAngle)
                G.FillRectangle(grad, ClientRectangle)
            End Using
        Else
            If mPanelPath IsNot Nothing Then mPanelPath.Dispose()
            ' The rectangle is one pixel smaller than the control so the path stays inside the
            ' drawable area. The second argument is twice Radius, so a Radius of 5 passes 10.
            mPanelPath = Guna.UI.Lib.GraphicsHelper.RoundRect(New Rectangle(0, 0, Width - 1, Height - 1), Radius * 2)
            G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Using grad As New Drawing2D.LinearGradientBrush(New Rectangle(ClientRectangle.X - 1, ClientRectangle.Y, ClientRectangle.Width + 2, Math.Max(1, ClientRectangle.Height)), mGradientColor1, mGradientColor2, mGradientAngle)
                G.FillPath(grad, mPanelPath)
                ' The border reuses the fill brush and is drawn over the full Width and Height
                ' with a thickness of 1.
                PaintHelper.DrawGradientRoundedBorder(G, grad, New Rectangle(0, 0, Width, Height), mBorderRadius, 1)
            End Using
        End If
    End Sub

End Class
End Namespace
