' Draws a small resize grip of six dots in the bottom-right corner and, when pressed with the left
' button, hands a bottom-right resize of the assigned target control to Windows. Painting is split
' in two steps: OnPaintBackground can copy the overlapping siblings behind the grip into its
' background, then OnPaint draws the dots with ForeColor at the ForeColorDepth alpha. Setting the
' transparency and depth properties repaints at once. Without a target control, pressing the grip
' has no effect.
Imports Guna.UI.WinForms
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms
Namespace WinForms
Public Class GunaResizeControl : Inherits Control

    ''' <summary>
    ''' Font and Text are hidden from the designer and code completion because neither paint method
    ''' draws them.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.ComponentModel.Browsable(False)>
    Public Overloads Property Font As System.Drawing.Font

    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Overloads Property Text As String

    Private m_TargetControl As Control
    ''' <summary>
    ''' This is the control resized when the grip is dragged; while it is Nothing, mouse-down is
    ''' ignored.
    ''' </summary>
    Public Property TargetControl As Control
        Get
            Return m_TargetControl
        End Get
        Set(value As Control)
            m_TargetControl = value
        End Set
    End Property
    Dim m_UseTransparentBackground As Boolean = False
    <System.ComponentModel.DefaultValue(False)>
    Public Property UseTransfarantBackground() As Boolean
        Get
            Return m_UseTransparentBackground
        End Get
        Set(value As Boolean)
            m_UseTransparentBackground = value
            Invalidate()
        End Set
    End Property

    Private m_ForeColorDepth As Integer = 255
    ''' <summary>
    ''' This is the alpha used for the grip dots. Values above 255 are clamped to 255, and each set
    ''' repaints.
    ''' </summary>
    Public Property ForeColorDepth As Integer
        Get
            Return m_ForeColorDepth
        End Get
        Set(ByVal value As Integer)
            If value > 255 Then value = 255
            m_ForeColorDepth = value
            Invalidate()
        End Set
    End Property

    Private WithEvents T As New Timer() With {.Interval = 100}

    ''' <summary>
    ''' Double buffering keeps repaints from flickering. The right and bottom anchor keeps the grip
    ''' in its parent's bottom-right corner as the parent resizes.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or
                    ControlStyles.SupportsTransparentBackColor, True)

        DoubleBuffered = True
        Size = New Size(20, 20)
        Cursor = Cursors.SizeNWSE
        Anchor = (AnchorStyles.Right Or AnchorStyles.Bottom)
    End Sub

    Protected Overloads Overrides Sub OnPaintBackground(e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If m_UseTransparentBackground Then
            Dim G As Graphics = e.Graphics
            G.SmoothingMode = SmoothingMode.AntiAlias
            G.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            G.CompositingQuality = CompositingQuality.GammaCorrected
            If Parent IsNot Nothing Then
                BackColor = Color.Transparent
                ' In WinForms index 0 is the frontmost child. The loop therefore walks from the
                ' backmost sibling up to the one just behind this control and paints each visible
                ' sibling that overlaps it in back-to-front order, so those siblings show through
                ' the grip.
                Dim start As Integer = Parent.Controls.GetChildIndex(Me)
                Dim [end] As Integer = Parent.Controls.Count - 1
                For i As Integer = [end] To start + 1 Step -1
                    Dim frontControl = Parent.Controls(i)
                    Dim relativeBounds = frontControl.Bounds
                    If relativeBounds.IntersectsWith(Bounds) Then
                        If frontControl.Visible Then
                            Dim bmp = New Bitmap(frontControl.Width, frontControl.Height, G)
                            frontControl.DrawToBitmap(bmp, frontControl.ClientRectangle)
                            G.TranslateTransform(frontControl.Left - Left, frontControl.Top - Top)
                            G.DrawImageUnscaled(bmp, Point.Empty)
                            G.TranslateTransform(Left - frontControl.Left, Top - frontControl.Top)
                            bmp.Dispose()
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    Protected Overloads Overrides Sub OnForeColorChanged(e As EventArgs)
        Invalidate()
        MyBase.OnForeColorChanged(e)
    End Sub

    Protected Overloads Overrides Sub OnPaint(e As PaintEventArgs)
        Dim brush = New SolidBrush(Color.FromArgb(ForeColorDepth, ForeColor))
        Try
            ' Six 2x2 squares offset 6, 10 and 14 pixels from the bottom-right corner form a
            ' stepped triangle. In a 20x20 client they sit at (14,14), (10,10), (10,14), (14,10),
            ' (6,14) and (14,6).
            Dim rectSize As New Size(2, 2)
            Dim G As Graphics = e.Graphics
            G.FillRectangles(brush, New Rectangle() {
                New Rectangle(New Point(ClientRectangle.Right - 6, ClientRectangle.Bottom - 6), rectSize),
                New Rectangle(New Point(ClientRectangle.Right - 10, ClientRectangle.Bottom - 10), rectSize),
                New Rectangle(New Point(ClientRectangle.Right - 10, ClientRectangle.Bottom - 6), rectSize),
                New Rectangle(New Point(ClientRectangle.Right - 6, ClientRectangle.Bottom - 10), rectSize),
                New Rectangle(New Point(ClientRectangle.Right - 14, ClientRectangle.Bottom - 6), rectSize),
                New Rectangle(New Point(ClientRectangle.Right - 6, ClientRectangle.Bottom - 14), rectSize)
            })
        Finally
            If brush IsNot Nothing Then brush.Dispose()
        End Try
        MyBase.OnPaint(e)
    End Sub

    Protected Overloads Overrides Sub OnMouseDown(e As MouseEventArgs)
        If m_TargetControl IsNot Nothing Then
            If e.Button = MouseButtons.Left Then
                ' Capture is released and WM_NCLBUTTONDOWN with HTBOTTOMRIGHT (17) is sent for the
                ' target's handle. This lets Windows run the drag and resize the target from its
                ' bottom-right corner, as if that border had been grabbed.
                Capture = False
                Dim m = Message.Create(m_TargetControl.Handle, &HA1, New IntPtr(17), IntPtr.Zero)
                DefWndProc(m)
            End If
            ' The MouseDown event is raised only when a target is set.
            MyBase.OnMouseDown(e)
        End If
    End Sub

    Private Sub T_Tick(sender As Object, e As EventArgs) Handles T.Tick

    End Sub

End Class
End Namespace
