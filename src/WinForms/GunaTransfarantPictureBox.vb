' Makes a PictureBox look see-through by painting copies of the sibling controls that lie behind
' it, plus an optional colour tint, as its own background before the image is drawn.
' OnPaintBackground rebuilds this backdrop on every paint. Moving, resizing, RefreshImage and
' Refresh each ask the parent to redraw this control's area and then invalidate the control, so
' the copied backdrop stays current.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace WinForms
    <ToolboxBitmap(GetType(PictureBox))>
    Public Class GunaTransfarantPictureBox
        Inherits PictureBox

        Public Sub New()
            _baseColor = Color.Black
            _baseDepth = 0
            Call Singletons.ControlInitializer.Initialize()
            Me.DoubleBuffered = True
            Call SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Me.Size = New Size(120, 120)
            Me.SizeMode = PictureBoxSizeMode.StretchImage
        End Sub

        Private _baseColor As Color
        Public Property BaseColor As Color
            Get
                Return _baseColor
            End Get
            Set(value As Color)
                _baseColor = value
                Call Me.Invalidate()
            End Set
        End Property

        Private _baseDepth As Integer
        <DefaultValue(0)>
        Public Property BaseDepth As Integer
            Get
                Return _baseDepth
            End Get
            Set(value As Integer)
                ' Values outside 0-255 are clamped rather than rejected: 300 becomes 255 and -5
                ' becomes 0.
                _baseDepth = Math.Max(0, Math.Min(255, value))
                Call Me.Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            Call MyBase.OnPaintBackground(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.PixelOffsetMode = PixelOffsetMode.HighQuality
            g.CompositingQuality = CompositingQuality.GammaCorrected

            If Me.Parent IsNot Nothing Then
                ' With a transparent BackColor, base background painting draws the parent's
                ' background, and the sibling copies are laid over it.
                Me.BackColor = Color.Transparent

                Dim ownIndex As Integer = Me.Parent.Controls.GetChildIndex(Me)
                Dim lastIndex As Integer = Me.Parent.Controls.Count - 1
                ' Lower child indices are nearer the front in Windows Forms. Walking from the last
                ' index down to just past this control's index draws the farthest sibling first,
                ' so nearer siblings paint over it.
                For i As Integer = lastIndex To ownIndex + 1 Step -1
                    Dim c As Control = Me.Parent.Controls(i)
                    Dim siblingBounds As Rectangle = c.Bounds

                    ' Only visible siblings that overlap this control are rendered, which avoids a
                    ' bitmap copy for controls that could not show through.
                    If siblingBounds.IntersectsWith(Me.Bounds) Then
                        If c.Visible Then
                            Dim b As Bitmap = New Bitmap(c.Width, c.Height, g)
                            Call c.DrawToBitmap(b, c.ClientRectangle)
                            ' Shifts drawing by the sibling's offset from this control in parent
                            ' coordinates. For example, a sibling at Left 10 under a control at
                            ' Left 40 is drawn at x = -30.
                            Call g.TranslateTransform(c.Left - Me.Left, c.Top - Me.Top)
                            Call g.DrawImage(b, Point.Empty)
                            ' Reverses the shift so the next sibling and the tint start from the
                            ' original origin.
                            Call g.TranslateTransform(Me.Left - c.Left, Me.Top - c.Top)

                            Call b.Dispose()
                        End If
                    End If
                Next
            End If

            ' BaseDepth is the tint's alpha, which its setter holds within 0-255. For example, 128
            ' blends about half of BaseColor over the copied background.
            If _baseDepth > 0 Then
                Using tint As New SolidBrush(Color.FromArgb(_baseDepth, _baseColor))
                    Call g.FillRectangle(tint, ClientRectangle)
                End Using
            End If
        End Sub

        Protected Overrides Sub OnMove(e As EventArgs)
            MyBase.OnMove(e)
            ' The parent and its children repaint this control's bounds, and then the control
            ' invalidates itself to rebuild its backdrop.
            If Me.Parent IsNot Nothing Then Call Me.Parent.Invalidate(Bounds, True)
            Me.Invalidate()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            If Me.Parent IsNot Nothing Then Call Me.Parent.Invalidate(Me.Bounds, True)
            Call Me.Invalidate()
        End Sub

        Public Sub RefreshImage()
            If Me.Parent IsNot Nothing Then
                Call Me.Parent.Invalidate(Bounds, True)
            End If
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Behaves like RefreshImage, but Update then paints the invalidated area at once instead
        ''' of waiting for the next paint message.
        ''' </summary>
        Public Overloads Sub Refresh()
            If Me.Parent IsNot Nothing Then
                Call Me.Parent.Invalidate(Bounds, True)
            End If
            Me.Invalidate()
            Call Me.Update()
        End Sub
    End Class
End Namespace
