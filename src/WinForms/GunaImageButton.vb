' Draws one image as a clickable button, centered in the control and scaled to ImageSize. While
' the pointer is over the control or pressing it, OnHoverImage is drawn instead, shifted by
' OnHoverImageOffset. The mouse handlers write the public MouseState field and invalidate, and
' OnPaint reads that field to choose the image. A click can come from the mouse, from Space or
' Enter through PerformClick, or from a form through IButtonControl. OnClick takes focus, passes
' any DialogResult to the containing form, and then raises Click. When the control is disabled,
' the image goes through PaintHelper.DrawTintedImage with BackColor instead of being drawn
' directly.
Imports System.ComponentModel
Imports Singletons

Namespace WinForms
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.Button))> _
Public Class GunaImageButton
    Inherits Control
    Implements IButtonControl

    ''' <summary>
    ''' With the default None, a click leaves the form's DialogResult untouched.
    ''' </summary>
    Private m_DialogResult As DialogResult = Windows.Forms.DialogResult.None

    Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
        Get
            Return m_DialogResult
        End Get
        Set(ByVal Value As DialogResult)
            m_DialogResult = Value
        End Set
    End Property

    Public Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
    End Sub

    Public Sub PerformClick() Implements IButtonControl.PerformClick
        ' A disabled button ignores PerformClick, so Space, Enter and a form's call through
        ' IButtonControl do nothing.
        If Enabled Then Me.OnClick(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Font, Text and ForeColor are hidden from the designer and IntelliSense because painting uses
    ''' none of them; these Shadows auto-properties keep their own values, apart from the base
    ''' Control's.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> <Browsable(False)> _
    Public Shadows Property Font As Font

    <EditorBrowsable(EditorBrowsableState.Never)> <Browsable(False)> _
    Public Shadows Property Text As String

    <EditorBrowsable(EditorBrowsableState.Never)> <Browsable(False)> _
    Public Shadows Property ForeColor As Color

    ''' <summary>
    ''' This is the drawn image size, independent of the control's Size; the image is stretched to
    ''' it.
    ''' </summary>
    Private _imageSize As Size
    Public Property ImageSize As Size
        Get
            Return _imageSize
        End Get
        Set(value As Size)
            _imageSize = value
            Invalidate()
        End Set
    End Property

    Private _image As Image
    Public Property Image As Image
        Get
            Return _image
        End Get
        Set(value As Image)
            _image = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Applied only in the HOVER and DOWN states; for example, (1,1) moves the image one pixel
    ''' right and one down.
    ''' </summary>
    Private _onHoverImageOffset As New Point(0, 0)
    Public Property OnHoverImageOffset As Point
        Get
            Return _onHoverImageOffset
        End Get
        Set(value As Point)
            _onHoverImageOffset = value
            Invalidate()
        End Set
    End Property

    Private _hoverImage As Image
    Public Property OnHoverImage As Image
        Get
            Return _hoverImage
        End Get
        Set(value As Image)
            _hoverImage = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Written only by the mouse handlers below and read by OnPaint to pick the image and offset.
    ''' </summary>
    Public MouseState As MouseState = MouseState.OUT

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        MouseState = MouseState.DOWN
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' After release the pointer is taken to still be over the control; a later MouseLeave sets
        ' OUT.
        MouseState = MouseState.HOVER
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        MyBase.OnMouseEnter(e)
        MouseState = MouseState.HOVER
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        MouseState = MouseState.OUT
        Invalidate()
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        ' Focus comes first so later Space or Enter presses reach this control's OnKeyDown.
        Focus()
        ' As a form's button does: a DialogResult closes the modal dialog.
        If DialogResult <> Windows.Forms.DialogResult.None AndAlso FindForm() IsNot Nothing Then FindForm().DialogResult = DialogResult
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
        ' SuppressKeyPress keeps the key from also producing a KeyPress character.
        If kevent.KeyCode = Keys.Space Or kevent.KeyCode = Keys.Enter Then
            PerformClick()
            kevent.SuppressKeyPress = True
        End If

        MyBase.OnKeyDown(kevent)
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        ' The image position is derived from Width and Height, so any resize needs a repaint.
        Invalidate()
        MyBase.OnResize(e)
    End Sub

    Sub New()
        MyBase.New()
        ' UserPaint routes drawing through OnPaint, and SupportsTransparentBackColor permits a
        ' transparent BackColor.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True
        Size = New Size(64, 64)
        _imageSize = New Size(64, 64)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' CInt rounds halves to even: with Width 25 and ImageSize.Width 15, x = CInt(12.5) -
        ' CInt(7.5) = 12 - 8 = 4.
        Dim x As Integer = CInt(Width / 2) - CInt(ImageSize.Width / 2)
        Dim y As Integer = CInt(Height / 2) - CInt(ImageSize.Height / 2)

        If MouseState = MouseState.HOVER Or MouseState = MouseState.DOWN Then
            ' Without OnHoverImage, hovering still draws Image, but with the hover offset applied.
            Dim img As Image = If(OnHoverImage IsNot Nothing, OnHoverImage, Me.Image)
            If img IsNot Nothing Then
                If Enabled Then
                    g.DrawImage(img, New Rectangle(x + OnHoverImageOffset.X, y + OnHoverImageOffset.Y, ImageSize.Width, ImageSize.Height))
                Else
                    PaintHelper.DrawTintedImage(g, img, x + OnHoverImageOffset.X, y + OnHoverImageOffset.Y, ImageSize, BackColor)
                End If
            End If
        Else
            Dim img As Image = Me.Image
            If img IsNot Nothing Then
                If Enabled Then
                    g.DrawImage(img, New Rectangle(x, y, ImageSize.Width, ImageSize.Height))
                Else
                    PaintHelper.DrawTintedImage(g, img, x, y, ImageSize, BackColor)
                End If
            End If
        End If

        ' Calling the base method last raises Paint after the image is drawn, so Paint handlers
        ' draw on top of it.
        MyBase.OnPaint(e)
    End Sub

End Class
End Namespace
