' Paints a single solid band in LineColor across the control, centered along its other dimension,
' either horizontally or vertically depending on the orientation field. Changing the color, the
' thickness or the size repaints. ForeColor, Font and Text are hidden because the paint code does
' not use them.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.ComponentModel
Namespace WinForms
Public Class GunaSeparator : Inherits Control

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property ForeColor As Color

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property Font As Font

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
    Public Overloads Property Text As String

    Private m_LineColor As Color
    Public Property LineColor As Color
        Get
            Return m_LineColor
        End Get
        Set(value As Color)
            m_LineColor = value
            Invalidate()
        End Set
    End Property

    Private m_Thickness As Integer = 1
    <DefaultValue(1)>
    Public Property Thickness As Integer
        Get
            Return m_Thickness
        End Get
        Set(value As Integer)
            ' Values below 1 become 1, so 0 or -3 still draws a one-pixel line.
            m_Thickness = Math.Max(1, value)
            Invalidate()
        End Set
    End Property

    Private m_Orientation As Orientation = Orientation.Horizontal


    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or
                    ControlStyles.SupportsTransparentBackColor, True)

        DoubleBuffered = True
        Size = New Size(200, 10)
        m_LineColor = Color.Silver
    End Sub

    ''' <summary>
    ''' The band spans the full length and is centered, so every size change needs a repaint.
    ''' </summary>
    Protected Overloads Overrides Sub OnResize(e As EventArgs)
        Invalidate()
        MyBase.OnResize(e)
    End Sub

    Protected Overloads Overrides Sub OnPaint(e As PaintEventArgs)
        Dim G As Graphics = e.Graphics
        Dim line As Rectangle
        Dim x As Integer
        Dim y As Integer
        If m_Orientation = Orientation.Horizontal Then
            x = 0
            ' This centers the band vertically: Height 10 and Thickness 3 give 5 - 1 = 4, filling
            ' rows 4 to 6.
            y = CInt(Math.Truncate(Height / 2.0) - (Thickness \ 2))
            line = New Rectangle(x, y, Width, Thickness)
        Else
            y = 0
            ' This centers the band across the width in the same way: Width 10 and Thickness 2
            ' give 5 - 1 = 4, filling columns 4 and 5.
            x = CInt(Math.Truncate(Width / 2.0) - CInt(Math.Truncate(Thickness / 2.0)))
            line = New Rectangle(x, y, Thickness, Height)
        End If
        Using lineBrush As New SolidBrush(m_LineColor)
            G.FillRectangle(lineBrush, line)
        End Using
        MyBase.OnPaint(e)
    End Sub

End Class
End Namespace
