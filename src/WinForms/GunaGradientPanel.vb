' Paints a four-color gradient as the panel's background image. GenerateGradient builds a bitmap
' pixel by pixel. Each pixel mixes a color picked by column position from GradientColor1 and
' GradientColor4 with one picked by row position from GradientColor3 and GradientColor2. The
' result becomes a stretched BackgroundImage. The constructor, each resize and every property
' setter call it, so any change rebuilds the whole image at once.
Imports System.ComponentModel
Imports Guna.UI.Lib

Namespace WinForms


<ToolboxBitmap(GetType(Panel))>
Public Class GunaGradientPanel
    Inherits ContainerControl

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True
        Size = New Size(200, 200)
        GenerateGradient()
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        GenerateGradient()
    End Sub

    Private Sub GenerateGradient()
        ' Quality sets the side of a square bitmap that Stretch enlarges to the panel. It must be
        ' positive, since Bitmap rejects zero or negative sizes.
        Dim img As Bitmap = New Bitmap(Quality, Quality)
        ' Only 100 sizes the bitmap to the panel (at least 1 px), so only then does a resize
        ' change the result.
        If Quality = 100 Then img = New Bitmap(Math.Max(1, Width), Math.Max(1, Height))

        For x = 0 To img.Width - 1
            ' Position becomes a whole percent passed as text: with Quality 10, column 3 gives
            ' 3/10*100 = 30, so "30".
            Dim percent As Double = Math.Round((x / img.Width) * 100, 0)

            Dim columnColor As Color = GraphicsHelper.GetColorScale(percent.ToString(), GradientColor1, GradientColor4)

            For y = 0 To img.Height - 1
                percent = Math.Round((y / img.Height) * 100, 0)
                Dim rowColor = GraphicsHelper.GetColorScale(percent.ToString(), GradientColor3, GradientColor2)
                ' SetPixel runs for every pixel, so cost grows with Quality squared, or with panel
                ' area at 100.
                img.SetPixel(x, y, GraphicsHelper.AddColor(columnColor, rowColor))
            Next

        Next

        If BackgroundImageLayout <> ImageLayout.Stretch Then BackgroundImageLayout = ImageLayout.Stretch

        Dim oldImage As Image = BackgroundImage
        ' The old image is disposed only after the new one is assigned, so the control never holds
        ' a disposed image.
        BackgroundImage = img
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub

    Private Color1 As Color = GraphicsHelper.ColorFromHex("#4777e1")
    Public Property GradientColor1 As Color
        Get
            Return Color1
        End Get
        Set(value As Color)
            Color1 = value
            GenerateGradient()
        End Set
    End Property

    Private Color2 As Color = GraphicsHelper.ColorFromHex("#008eda")
    Public Property GradientColor2 As Color
        Get
            Return Color2
        End Get
        Set(value As Color)
            Color2 = value
            GenerateGradient()
        End Set
    End Property

    Private Color3 As Color = GraphicsHelper.ColorFromHex("#24b876")
    Public Property GradientColor3 As Color
        Get
            Return Color3
        End Get
        Set(value As Color)
            Color3 = value
            GenerateGradient()
        End Set
    End Property

    Private Color4 As Color = GraphicsHelper.ColorFromHex("#975bcb")
    Public Property GradientColor4 As Color
        Get
            Return Color4
        End Get
        Set(value As Color)
            Color4 = value
            GenerateGradient()
        End Set
    End Property

    Private _Quality As Integer = 10
    <DefaultValue(10)>
    Public Property Quality As Integer
        Get
            Return _Quality
        End Get
        Set(value As Integer)
            _Quality = value
            GenerateGradient()
        End Set
    End Property

End Class
End Namespace
