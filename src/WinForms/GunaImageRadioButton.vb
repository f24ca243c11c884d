' Draws a radio-style toggle that shows one of two images centered in its bounds and never draws
' text. Setting Checked, by code or by a click, calls UncheckSiblings only when the new value is
' True, repaints, and raises CheckedChanged. OnPaint then picks an image from Checked. It draws
' that image plainly while Enabled, or through PaintHelper.DrawTintedImage with BackColor when
' disabled.
Imports System.Drawing.Drawing2D, System.ComponentModel, System.Runtime.InteropServices, Singletons

Namespace WinForms

    <ToolboxBitmap(GetType(RadioButton))>
    <DefaultEvent("CheckedChanged")>
    Partial Public Class GunaImageRadioButton : Inherits Control

        ''' <summary>
        ''' UserPaint routes drawing through OnPaint. The default 24x24 control with a 20x20 image
        ''' leaves a 2-pixel margin on every side.
        ''' </summary>
        Sub New()
            SetStyle(ControlStyles.UserPaint Or
                     ControlStyles.SupportsTransparentBackColor, True)
            DoubleBuffered = True
            Size = New Size(24, 24)
            _imageSize = New Size(20, 20)
        End Sub


        Public Event CheckedChanged As EventHandler

        ''' <summary>
        ''' Font, Text and ForeColor are shadowed and hidden from the designer and code completion;
        ''' OnPaint reads none of them.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property Font As Font

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property Text As String
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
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
        <DefaultValue(False)>
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                ' The field is stored before UncheckSiblings runs. CheckedChanged is raised on
                ' every assignment, including one that repeats the current value.
                _checked = value
                If value Then UncheckSiblings()
                Invalidate()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property


        Protected Overrides Sub OnResize(e As EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            ' A click can only turn the control on. Clicking one that is already checked leaves it
            ' checked and raises no CheckedChanged.
            If Not Checked Then Checked = True
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            ' CInt rounds halves to even. Width 25 with ImageSize.Width 20 gives CInt(12.5) = 12
            ' minus 10, so the image starts at x = 2.
            Dim centerX As Integer = CInt(Width / 2) - CInt(ImageSize.Width / 2)
            Dim centerY As Integer = CInt(Height / 2) - CInt(ImageSize.Height / 2)
            ' When checked with no ImageCheckedOn, ImageCheckedOff is shown instead. When neither
            ' image is set, nothing is drawn.
            Dim img As Image = If(Checked, If(ImageCheckedOn IsNot Nothing, ImageCheckedOn, ImageCheckedOff), ImageCheckedOff)
            If img IsNot Nothing Then
                If Enabled Then
                    g.DrawImage(img, New Rectangle(centerX, centerY, ImageSize.Width, ImageSize.Height))
                Else
                    PaintHelper.DrawTintedImage(g, img, centerX, centerY, ImageSize, BackColor)
                End If
            End If
            MyBase.OnPaint(e)
        End Sub

    End Class

End Namespace
