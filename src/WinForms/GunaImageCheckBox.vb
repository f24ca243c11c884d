' A two-state toggle drawn as one of two images, centered in the control and scaled to ImageSize.
' Each click flips Checked, and the setter repaints and raises CheckedChanged. When checked with
' no ImageCheckedOn set, ImageCheckedOff is drawn instead. When the control is disabled, the
' chosen image goes through PaintHelper.DrawTintedImage with BackColor.
Imports System.ComponentModel
Imports Singletons

Namespace WinForms
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.CheckBox))> _
<DefaultEvent("CheckedChanged")> _
Public Class GunaImageCheckBox
    Inherits Control

    Sub New()
        MyBase.New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        DoubleBuffered = True
        Size = New Size(24, 24)
        ' At the default sizes the image sits at x = y = CInt(12) - CInt(10) = 2, which leaves a
        ' 2-pixel margin on every side.
        _imageSize = New Size(20, 20)
    End Sub

    Public Event CheckedChanged As EventHandler


    <EditorBrowsable(EditorBrowsableState.Never)> <Browsable(False)> _
    Public Shadows Property Font As Font

    <EditorBrowsable(EditorBrowsableState.Never)> <Browsable(False)> _
    Public Shadows Property Text As String

    <EditorBrowsable(EditorBrowsableState.Never)> <Browsable(False)> _
    Public Shadows Property ForeColor As Color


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


    Private _imageCheckedOff As Image
    Public Property ImageCheckedOff As Image
        Get
            Return _imageCheckedOff
        End Get
        Set(value As Image)
            _imageCheckedOff = value
            Invalidate()
        End Set
    End Property


    Private _imageCheckedOn As Image
    Public Property ImageCheckedOn As Image
        Get
            Return _imageCheckedOn
        End Get
        Set(value As Image)
            _imageCheckedOn = value
            Invalidate()
        End Set
    End Property


    Private _checked As Boolean
    <DefaultValue(False)> _
    Public Property Checked As Boolean
        Get
            Return _checked
        End Get
        Set(value As Boolean)
            ' CheckedChanged is raised on every assignment, including one that does not change the
            ' value.
            _checked = value
            Invalidate()
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Protected Overrides Sub OnResize(e As EventArgs)
        Invalidate()
        MyBase.OnResize(e)
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        ' Checked is toggled before the base call, so CheckedChanged fires before Click, and Click
        ' handlers already see the new state.
        If Not Checked Then Checked = True Else Checked = False
        MyBase.OnClick(e)
    End Sub
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim x As Integer = CInt(Width / 2) - CInt(ImageSize.Width / 2)
        Dim y As Integer = CInt(Height / 2) - CInt(ImageSize.Height / 2)

        Dim img As Image

        If Checked Then
            img = If(ImageCheckedOn IsNot Nothing, ImageCheckedOn, ImageCheckedOff)
        Else
            ' An unchecked box never shows ImageCheckedOn; if ImageCheckedOff is Nothing, nothing
            ' is drawn.
            img = ImageCheckedOff
        End If

        If img IsNot Nothing Then
            If Enabled Then
                g.DrawImage(img, New Rectangle(x, y, ImageSize.Width, ImageSize.Height))
            Else
                ' The disabled state has no image of its own; the helper receives the current
                ' image with BackColor.
                PaintHelper.DrawTintedImage(g, img, x, y, ImageSize, BackColor)
            End If
        End If

        ' Paint handlers run after the image is drawn, so they draw over it.
        MyBase.OnPaint(e)
    End Sub
End Class
End Namespace
