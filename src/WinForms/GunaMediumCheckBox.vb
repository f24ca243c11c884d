' Draws a fixed 20x20 toggle box that flips its Checked state on each click and repaints. Painting
' runs from OnPaint into DrawCheckBox. DrawCheckBox fills a square in the on or off colour, then
' either draws the bitmap from DrawCheckMark or covers the centre with BaseColor, and adds a
' disabled overlay through PaintHelper. Each colour, radius and Checked setter calls Invalidate,
' so a change shows on the next paint. AdjustSize runs from the constructor and from every resize;
' it pins the size and recomputes boxOffset, which the drawing code uses for positions.
Namespace WinForms
<System.ComponentModel.DefaultEvent("CheckedChanged")> _
<System.Drawing.ToolboxBitmap(GetType(CheckBox))> _
Public Class GunaMediumCheckBox
    Inherits Control

    ''' <summary>
    ''' Polyline vertices in the 18x18 check bitmap's own coordinates, used by DrawCheckMark; the
    ''' bitmap is later scaled into 17x17, so the mark shrinks slightly.
    ''' </summary>
    Private checkMarkPoints As Point() = New Point() {New Point(3, 8), New Point(7, 12), New Point(14, 5)}
    ''' <summary>
    ''' The constructor's AdjustSize call replaces this starting value before any paint.
    ''' </summary>
    Private boxOffset As Integer = 3
    Private _checked As Boolean
    Private _radius As Integer = 2
    Private _font As Font
    Private _text As String
    Private _foreColor As Color
    Private _checkedOnColor As Color = Singletons.PaintHelper.AccentColors.PrimaryAccent
    Private _baseColor As Color
    Private _checkedOffColor As Color = Color.FromArgb(197, 197, 197)
    Private _fillColor As Color = Color.White

    Public Sub New()
        ' UserPaint hands all drawing to OnPaint, and double buffering keeps the frequent
        ' Invalidate repaints from flickering.
        Me.SetStyle(ControlStyles.UserPaint Or _
                    ControlStyles.SupportsTransparentBackColor, True)
        MyBase.DoubleBuffered = True
        Me._baseColor = Color.White
        ' Fixes the control at 20x20, which gives boxOffset = CInt(20 / 2 - 9) = 1, so the box
        ' occupies (1,1) to (18,18).
        Me.AdjustSize()
    End Sub

    Public Event CheckedChanged As EventHandler

    ''' <summary>
    ''' Font, Text and ForeColor shadow the base properties with plain fields hidden from the
    ''' designer and code editor; nothing in the drawing reads them.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Shadows Property Font As Font
        Get
            Return Me._font
        End Get
        Set(value As Font)
            Me._font = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Shadows Property Text As String
        Get
            Return Me._text
        End Get
        Set(value As String)
            Me._text = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Shadows Property ForeColor As Color
        Get
            Return Me._foreColor
        End Get
        Set(value As Color)
            Me._foreColor = value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(2)> _
    Public Property Radius As Integer
        Get
            Return Me._radius
        End Get
        Set(value As Integer)
            ' Values below 3 are raised to 3, so assigning 0 or 1 stores 3; DrawCheckBox passes
            ' the stored value doubled to RoundRect.
            Me._radius = Math.Max(3, value)
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(False)> _
    Public Property Checked As Boolean
        Get
            Return Me._checked
        End Get
        Set(value As Boolean)
            Me._checked = value
            Me.Invalidate()
            ' The event is raised on every assignment, even when the value does not change, and
            ' after Invalidate has queued the repaint.
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property BaseColor As Color
        Get
            Return Me._baseColor
        End Get
        Set(value As Color)
            Me._baseColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property CheckedOnColor As Color
        Get
            Return Me._checkedOnColor
        End Get
        Set(value As Color)
            Me._checkedOnColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property CheckedOffColor As Color
        Get
            Return Me._checkedOffColor
        End Get
        Set(value As Color)
            Me._checkedOffColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property FillColor As Color
        Get
            Return Me._fillColor
        End Get
        Set(value As Color)
            Me._fillColor = value
            Me.Invalidate()
        End Set
    End Property

    Private Sub DrawCheckBox(g As Graphics, clrActiveOn As Color, clrActiveOff As Color)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        Dim rect As Drawing2D.GraphicsPath = Nothing

        ' A zero radius is drawn with plain rectangle calls. Any other radius builds a rounded
        ' path, which the disabled overlay below reuses.
        If Me.Radius = 0 Then

            Using sb As New SolidBrush(If(Me.Checked, clrActiveOn, clrActiveOff))
                g.FillRectangle(sb, 1, 1, 18 - Me.boxOffset, 18 - Me.boxOffset)
            End Using

            Using pn As New Pen(If(Me.Checked, clrActiveOn, clrActiveOff))
                g.DrawRectangle(pn, 1, 1, 18 - Me.boxOffset, 18 - Me.boxOffset)
            End Using

        Else

            ' With boxOffset = 1 the rectangle starts at (1,1) and is 17x17, reaching pixel 18
            ' inside the 20x20 client area.
            rect = Guna.UI.Lib.GraphicsHelper.RoundRect(New Rectangle(1, 1, 18 - Me.boxOffset, 18 - Me.boxOffset), Me.Radius * 2)

            Using sb As New SolidBrush(If(Me.Checked, clrActiveOn, clrActiveOff))
                g.FillPath(sb, rect)
            End Using

            Using pn As New Pen(If(Me.Checked, clrActiveOn, clrActiveOff))
                g.DrawPath(pn, rect)
            End Using

        End If

        ' When checked, the mark is drawn in FillColor over the coloured square; when unchecked,
        ' the square is hollowed out with BaseColor.
        If Me.Checked Then
            ' The 18x18 check bitmap is scaled into a 17x17 square at (boxOffset,
            ' boxOffset).
            Using checkMark As Bitmap = DrawCheckMark(Me.FillColor)
                g.DrawImage(checkMark, New Rectangle(Me.boxOffset, Me.boxOffset, 17, 17))
            End Using
        Else
            Using sb As New SolidBrush(Me.BaseColor)
                ' With boxOffset = 1 this covers (3,3) to (16,16), leaving a 2-pixel ring of
                ' the off colour showing.
                g.FillRectangle(sb, Me.boxOffset + 2, Me.boxOffset + 2, 13, 13)
            End Using

            Using pn As New Pen(Me.BaseColor)
                g.DrawRectangle(pn, Me.boxOffset + 2, Me.boxOffset + 2, 13, 13)
            End Using
        End If

        ' The disabled overlay. Outside the Radius = 0 branch, rect is the rounded path built
        ' above.
        If Not Enabled Then
            ' A zero radius passes the whole client rectangle to the helper and returns early;
            ' otherwise the rounded path from above is handed over.
            If Me._radius = 0 Then
                g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Default
                Singletons.PaintHelper.FillBorderRectangle(g, Me.ClientRectangle)
                Return
            End If
            Singletons.PaintHelper.FillAndOutlinePath(g, rect)
        End If
    End Sub

    ''' <summary>
    ''' Returns a new 18x18 bitmap holding a 2-pixel polyline through checkMarkPoints; the caller
    ''' owns it and disposes it through Using.
    ''' </summary>
    Private Function DrawCheckMark(c As Color) As Bitmap
        Dim bmp As New Bitmap(18, 18)
        Dim gfx As Graphics = Graphics.FromImage(bmp)

        Using checkPen As New Pen(c, 2)
            gfx.DrawLines(checkPen, Me.checkMarkPoints)
        End Using
        gfx.Dispose()

        Return bmp
    End Function

    ''' <summary>
    ''' Checked is toggled before the base call, so CheckedChanged handlers run before Click
    ''' handlers and both see the new state.
    ''' </summary>
    Protected Overrides Sub OnClick(e As EventArgs)
        If Not Me.Checked Then
            Me.Checked = True
        Else
            Me.Checked = False
        End If

        MyBase.OnClick(e)
    End Sub

    Private Sub AdjustSize()
        ' Forces 20x20 whatever size was asked for; boxOffset is then derived from that width.
        MyBase.Size = New Size(20, 20)
        Me.boxOffset = CInt(Me.Width / 2 - 9)
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' This runs after the base has raised Resize, so a new size set by the designer or a
        ' layout snaps back to 20x20.
        Me.AdjustSize()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim gfx As Graphics = e.Graphics
        ' The checked-on and checked-off colours become the square's fill colours, and the base
        ' call afterwards lets Paint handlers draw over the box.
        Me.DrawCheckBox(gfx, Me.CheckedOnColor, Me.CheckedOffColor)
        MyBase.OnPaint(e)
    End Sub

End Class
End Namespace
