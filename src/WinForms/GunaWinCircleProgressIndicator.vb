Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports Singletons

Namespace WinForms
    <ToolboxBitmap(GetType(ProgressBar))>
    Partial Public Class GunaWinCircleProgressIndicator

        ''' <summary>
        ''' Cache of the eight animation frames at the control's current size and color. updateImage
        ''' rebuilds them all, and changeImage shows them one at a time in order.
        ''' </summary>
        Private _frame1 As Image
        Private _frame2 As Image
        Private _frame3 As Image
        Private _frame4 As Image
        Private _frame5 As Image
        Private _frame6 As Image
        Private _frame7 As Image
        Private _frame8 As Image
        ''' <summary>
        ''' These fields back the shadowed BackgroundImage, BackgroundImageLayout, Font and
        ''' ForeColor properties. Setting those properties through this type only stores the value
        ''' here and leaves the base Control's own value unchanged.
        ''' </summary>
        Private _backgroundImage As Image
        Private _backgroundImageLayout As ImageLayout
        Private _font As Font
        Private _foreColor As Color
        Private _brushColor As Color = Color.FromArgb(0, 120, 204)
        ''' <summary>
        ''' Index of the frame that the next changeImage call shows, not the frame currently on
        ''' screen.
        ''' </summary>
        Private _frameIndex As Integer = 0

        Public Sub New()
            InitializeComponent()
            ' If this changes the size, OnResize already rebuilds the frames. The explicit call
            ' that follows makes sure the frames exist even when the size stays the same.
            Me.Size = New Size(64, 64)
            updateImage()
        End Sub

        ''' <summary>
        ''' Each resize builds eight new bitmaps at the new Width and Height, so a frame is never
        ''' shown stretched from an old size.
        ''' </summary>
        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            'sets output px en Imagen
            updateImage()
        End Sub

        ''' <summary>
        ''' Hidden from the designer and IntelliSense. The setter raises no change event and does
        ''' not trigger a redraw.
        ''' </summary>
        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property BackgroundImage As Image
            Get
                Return _backgroundImage
            End Get
            Set
                _backgroundImage = Value
            End Set
        End Property

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property BackgroundImageLayout As ImageLayout
            Get
                Return _backgroundImageLayout
            End Get
            Set
                _backgroundImageLayout = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        Public Shadows Property Font As Font
            Get
                Return _font
            End Get
            Set
                _font = Value
            End Set
        End Property

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set
                _foreColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Of all the color properties, only this one re-renders the frames when it is set.
        ''' </summary>
        Public Property ProgressColor() As Color
            Get
                Return _brushColor
            End Get
            Set(value As Color)
                _brushColor = value
                updateImage()
            End Set
        End Property

        ''' <summary>
        ''' Runs when the base ForeColor changes, for example when it is inherited from the parent.
        ''' The frames are built from DefaultForeColor and ProgressColor, not from ForeColor.
        ''' </summary>
        Protected Overrides Sub OnForeColorChanged(e As EventArgs)
            MyBase.OnForeColorChanged(e)
            updateImage()
        End Sub

        ''' <summary>
        ''' Rebuilds all eight frames at the current size and color. The timer is held off during
        ''' the rebuild so a tick cannot show a mix of old and new frames. It is restarted only
        ''' while the control is enabled, so a disabled indicator stays paused.
        ''' </summary>
        Public Sub updateImage()
            Timer1.Enabled = False

            ' Frame n comes from Resources.Image00n. It is recolored with the progress color
            ' first, then scaled to the full client size.
            _frame1 = ImageResizer(
            ColorOverlay(Resources.Image001, DefaultForeColor, Me._brushColor), Width, Height)
            _frame2 = ImageResizer(
            ColorOverlay(Resources.Image002, DefaultForeColor, Me._brushColor), Width, Height)
            _frame3 = ImageResizer(
            ColorOverlay(Resources.Image003, DefaultForeColor, Me._brushColor), Width, Height)
            _frame4 = ImageResizer(
            ColorOverlay(Resources.Image004, DefaultForeColor, Me._brushColor), Width, Height)
            _frame5 = ImageResizer(
            ColorOverlay(Resources.Image005, DefaultForeColor, Me._brushColor), Width, Height)
            _frame6 = ImageResizer(
            ColorOverlay(Resources.Image006, DefaultForeColor, Me._brushColor), Width, Height)
            _frame7 = ImageResizer(
            ColorOverlay(Resources.Image007, DefaultForeColor, Me._brushColor), Width, Height)
            _frame8 = ImageResizer(
            ColorOverlay(Resources.Image008, DefaultForeColor, Me._brushColor), Width, Height)

            ' Because _frameIndex is not reset, a rebuild keeps the animation's place. If the
            ' index was 5, the new _frame6 appears at once and the index becomes 6.
            changeImage()
            ' The timer is restarted through Enabled rather than Start, so it stays off while the
            ' control is disabled.
            Timer1.Enabled = Enabled
        End Sub

        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            MyBase.OnEnabledChanged(e)
            ' Pausing the timer keeps the current frame on screen. Resuming continues from
            ' _frameIndex.
            If Me.Enabled Then
                Timer1.Start()
            Else
                Timer1.Stop()
            End If
        End Sub

        'methods
        Public Function ImageResizer(img As Image, w As Integer, h As Integer) As Bitmap
            ' The bitmap takes the requested size. With a width or height of 0 the Bitmap
            ' constructor throws, so a control resized to zero fails here.
            Dim bmp As New Bitmap(w, h)

            ' Drawing into the full target rectangle stretches the image to fit and ignores its
            ' aspect ratio.
            Graphics.FromImage(bmp).DrawImage(img, New Rectangle(0, 0, bmp.Width, bmp.Height))

            Return bmp
        End Function

        'events
        Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
            ' In the designer the ticks are ignored, so the control shows a single still frame
            ' there.
            If Not DesignMode Then
                changeImage()
            End If
        End Sub

        Private Sub changeImage()
            ' _frameIndex only takes values 0 to 7, because case 7 wraps it back to 0. At the Timer
            ' default interval of 100 ms, one full turn takes 8 × 100 = 800 ms.
            Select Case _frameIndex
                Case 0
                    PictureBox1.Image = _frame1
                    ' Each case shows its frame and then advances the index, so the next tick
                    ' shows the following frame.
                    _frameIndex += 1
                    Exit Select
                Case 1
                    PictureBox1.Image = _frame2
                    _frameIndex += 1
                    Exit Select
                Case 2
                    PictureBox1.Image = _frame3
                    _frameIndex += 1
                    Exit Select
                Case 3
                    PictureBox1.Image = _frame4
                    _frameIndex += 1
                    Exit Select
                Case 4
                    PictureBox1.Image = _frame5
                    _frameIndex += 1
                    Exit Select
                Case 5
                    PictureBox1.Image = _frame6
                    _frameIndex += 1
                    Exit Select
                Case 6
                    PictureBox1.Image = _frame7
                    _frameIndex += 1
                    Exit Select
                Case 7
                    PictureBox1.Image = _frame8
                    _frameIndex = 0
                    Exit Select
            End Select
        End Sub
    End Class
End Namespace
