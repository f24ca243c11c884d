' Tracks the mouse over this control as one of three states, OUT, HOVER or DOWN, and raises
' MouseStateChanged whenever a handler changes it. Its background is made to look see-through: the
' siblings that lie behind it in the parent's z-order and overlap its bounds are drawn onto it.
' Listeners read the state from the event argument or from the MouseState property.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Namespace WinForms
    Public Class GunaMouseStateHelper
        Inherits Control
        'Properties
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property ForeColor As Color
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property Font As Font
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property Text As String
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property BackgroundImage As Image
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property BackgroundImageLayout As ImageLayout
        ''' <summary>
        ''' Starts as OUT; every mouse override writes it before raising the event, and
        ''' RefreshMouseState raises it again unchanged.
        ''' </summary>
        Public _MouseState As MouseState = MouseState.OUT

        Public ReadOnly Property MouseState As MouseState
            Get
                Return _MouseState
            End Get
        End Property

        'Constructors
        Sub New()
            Size = New Size(200, 200)

            SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.Selectable, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.UserPaint, True)
            ' Required because OnPaintBackground assigns Color.Transparent to BackColor, which a
            ' control without this style rejects.
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        'Events
        Event MouseStateChanged(ByVal sender As Object, ByVal state As MouseState)

        'Methods
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' State is updated and the event raised before the base handler, so MouseDown
            ' subscribers already see DOWN.
            _MouseState = MouseState.DOWN
            RaiseEvent MouseStateChanged(Me, _MouseState)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            _MouseState = MouseState.HOVER
            RaiseEvent MouseStateChanged(Me, _MouseState)
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            _MouseState = MouseState.HOVER
            RaiseEvent MouseStateChanged(Me, _MouseState)
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            _MouseState = MouseState.OUT
            RaiseEvent MouseStateChanged(Me, _MouseState)
            MyBase.OnMouseLeave(e)
        End Sub

        ''' <summary>
        ''' Lets listeners resynchronise to the current state without any mouse input, then
        ''' repaints.
        ''' </summary>
        Public Sub RefreshMouseState()
            RaiseEvent MouseStateChanged(Me, _MouseState)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)

            Dim G As Graphics = e.Graphics
            G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            G.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            G.CompositingQuality = Drawing2D.CompositingQuality.GammaCorrected

            'Draw background parent image.
            If Parent IsNot Nothing Then
                BackColor = Color.Transparent
                Dim ownIndex As Integer = Parent.Controls.GetChildIndex(Me)
                ' In WinForms index 0 is frontmost, so higher indexes sit behind this control;
                ' looping downward paints them back to front. With ownIndex 1 and four controls,
                ' index 3 is drawn, then index 2.
                For i = Parent.Controls.Count - 1 To ownIndex + 1 Step -1
                    Dim sibling As Control = Parent.Controls(i)
                    Dim siblingBounds As Rectangle = sibling.Bounds
                    If siblingBounds.IntersectsWith(Bounds) AndAlso sibling.Visible Then
                        ' The sibling is rendered at its own size into an offscreen bitmap that
                        ' shares G's resolution.
                        Dim foreBmp As Bitmap = New Bitmap(sibling.Width, sibling.Height, G)
                        sibling.DrawToBitmap(foreBmp, sibling.ClientRectangle)

                        ' Both positions are in parent coordinates, so the difference places the
                        ' sibling relative to this control; a sibling at Left 10 under this
                        ' control at Left 30 is drawn at x -20.
                        G.TranslateTransform(sibling.Left - Left, sibling.Top - Top)
                        G.DrawImage(foreBmp, Point.Empty)
                        ' Reverses the shift so the next sibling starts from the original
                        ' transform.
                        G.TranslateTransform(Left - sibling.Left, Top - sibling.Top)
                        foreBmp.Dispose()
                    End If
                Next
            End If
        End Sub
    End Class
End Namespace
