' Panel that draws lines along its client edges in place of the standard border. LineTop,
' LineLeft, LineRight and LineBottom each repaint when set. After the base panel paints, OnPaint
' passes all four values with LineColor to PaintHelper.DrawBorders, skipping that call when all
' four are zero.
Imports System.Drawing.Drawing2D, System.ComponentModel, System.Windows.Forms, Singletons

Namespace WinForms

    <ToolboxBitmap(GetType(Panel))>
    Public Class GunaLinePanel : Inherits Panel

        ''' <summary>
        ''' LineStyle is shadowed and hidden; the constructor sets it to None and OnPaint does not
        ''' read it.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Shadows Property LineStyle As BorderStyle


        Private _lineColor As Color
        Public Property LineColor As Color
            Get
                Return _lineColor
            End Get
            Set(value As Color)
                _lineColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' These four values reach PaintHelper.DrawBorders in the order top, left, right, bottom,
        ''' which differs from the order the properties are declared.
        ''' </summary>
        Private _bottom As Integer
        <DefaultValue(0)>
        Public Property LineBottom As Integer
            Get
                Return _bottom
            End Get
            Set(value As Integer)
                _bottom = value
                Invalidate()
            End Set
        End Property

        Private _top As Integer
        <DefaultValue(0)>
        Public Property LineTop As Integer
            Get
                Return _top
            End Get
            Set(value As Integer)
                _top = value
                Invalidate()
            End Set
        End Property

        Private _left As Integer
        <DefaultValue(0)>
        Public Property LineLeft As Integer
            Get
                Return _left
            End Get
            Set(value As Integer)
                _left = value
                Invalidate()
            End Set
        End Property

        Private _right As Integer
        <DefaultValue(0)>
        Public Property LineRight As Integer
            Get
                Return _right
            End Get
            Set(value As Integer)
                _right = value
                Invalidate()
            End Set
        End Property

        Sub New()
            Me.LineStyle = BorderStyle.None
            DoubleBuffered = True
            ' The initial line color comes from DefaultTrackPressedColor. Setting it through the
            ' property also triggers an early Invalidate.
            LineColor = DefaultTrackPressedColor.GetColor()
            Size = New Size(200, 200)
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub


        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            ' Repainting after a resize makes the lines follow the new ClientRectangle.
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            ' The base panel paints first so the lines are drawn over its background.
            MyBase.OnPaint(e)
            ' Any exception raised while drawing is caught and discarded, so the borders go
            ' undrawn for that paint and nothing propagates.
            Try
                ' A panel whose four values are all zero draws no lines at all.
                If (_top = 0) And (_left = 0) And (_right = 0) And (_bottom = 0) Then
                Else
                    Dim g As Graphics = e.Graphics()
                    g.SmoothingMode = SmoothingMode.HighSpeed
                    PaintHelper.DrawBorders(g, _lineColor, ClientRectangle, _top, _left, _right, _bottom)
                End If
            Catch ex As Exception
            End Try
        End Sub


    End Class


End Namespace
