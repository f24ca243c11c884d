' An owner-drawn toggle switch paints a rounded track in the on or off colour, with a circular
' knob at the right end when checked and at the left end when unchecked. Clicking flips Checked.
' Its setter repaints and raises CheckedChanged, and the colour setters also invalidate so that
' the next OnPaint redraws through DrawSwitch. Track and knob geometry come from fixed size
' fields, not from the control's Size, so a resize only causes a repaint.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Singletons

Namespace WinForms

    ''' <summary>
    ''' Double-clicking the control in the designer wires up CheckedChanged.
    ''' </summary>
    <DefaultEvent("CheckedChanged")>
    <ToolboxBitmap(GetType(CheckBox))>
    Public Class GunaSwitch
        Inherits Control

#Region "Designers properties"

        Public Event CheckedChanged As EventHandler

        ''' <summary>
        ''' Font, Text and ForeColor are hidden from the designer and kept in private fields;
        ''' because they shadow the base members, code using a Control reference still reaches the
        ''' base properties.
        ''' </summary>
        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overloads Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value
            End Set
        End Property

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overloads Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overloads Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value
            End Set
        End Property

        <DefaultValue(False)>
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                ' There is no equality check, so assigning the current value still repaints and
                ' raises CheckedChanged.
                _checked = value
                Me.Invalidate()
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BaseColor As Color
            Get
                Return _baseColor
            End Get
            Set(value As Color)
                _baseColor = value
                Me.Invalidate()
            End Set
        End Property

        Public Property CheckedOnColor As Color
            Get
                Return _checkedOnColor
            End Get
            Set(value As Color)
                _checkedOnColor = value
                Me.Invalidate()
            End Set
        End Property

        Public Property CheckedOffColor As Color
            Get
                Return _checkedOffColor
            End Get
            Set(value As Color)
                _checkedOffColor = value
                Me.Invalidate()
            End Set
        End Property

        Public Property FillColor As Color
            Get
                Return _fillColor
            End Get
            Set(value As Color)
                _fillColor = value
                Me.Invalidate()
            End Set
        End Property

#End Region

        Protected Overrides Sub OnResize(e As EventArgs)
            Me.Invalidate()
            MyBase.OnResize(e)
        End Sub

        Private Sub DrawSwitch(g As Graphics, onColor As Color, offColor As Color)
            ' Shifts the track down one pixel from the top of the control.
            Const CS_GAP As Integer = 1
            g.SmoothingMode = SmoothingMode.AntiAlias

            ' With the default fields the track is 27×17 at (0,1); shrinking by one pixel keeps
            ' the one-pixel outline inside the 28-pixel-wide area.
            Using shape As GraphicsPath = Guna.UI.Lib.GraphicsHelper.RoundRect(New Rectangle(0, CS_GAP, _switchWidth - 1, _switchHeight - 1), 16)

                Dim borderPen As Pen
                Using br As Brush = New SolidBrush(If(Me.Checked, onColor, offColor))
                    g.FillPath(br, shape)
                    ' An alpha of 180 out of 255 draws the outline in the fill's hue but partly
                    ' see-through.
                    Dim alpha As Integer = 180
                    Dim penColor As Color
                    If Not Me.Checked Then
                        penColor = offColor
                    Else
                        penColor = onColor
                    End If
                    borderPen = New Pen(Color.FromArgb(alpha, penColor), 1)
                    borderPen.StartCap = LineCap.Round
                    borderPen.EndCap = LineCap.Round
                    g.DrawPath(borderPen, shape)
                End Using

                ' A disabled switch has its track painted over again with PaintHelper.BorderColor.
                If Not Me.Enabled Then
                    g.FillPath(New SolidBrush(PaintHelper.BorderColor), shape)
                End If

                Using br As Brush = New SolidBrush(FillColor)
                    If Me.Checked Then
                        ' The checked knob starts at x = 28 − (18 − 4 + 3) = 11 and is 15 pixels
                        ' across, so it ends at 26, inside the track's right side.
                        g.FillEllipse(br, New Rectangle(_switchWidth - (_switchHeight - 4 + 3), 2, _switchHeight - 3, _switchHeight - 3))
                        If Not Me.Enabled Then
                            g.FillEllipse(New SolidBrush(PaintHelper.BorderColor), New Rectangle(_switchWidth - (_switchHeight - 4 + 3), 2, _switchHeight - 3, _switchHeight - 3))
                        End If
                    Else
                        ' The unchecked knob sits at x 1, which mirrors the checked position.
                        g.FillEllipse(br, New Rectangle(1, 2, _switchHeight - 3, _switchHeight - 3))
                        If Not Me.Enabled Then
                            g.FillEllipse(New SolidBrush(PaintHelper.BorderColor), New Rectangle(1, 2, _switchHeight - 3, _switchHeight - 3))
                        End If
                    End If
                End Using

            End Using
        End Sub

        ''' <summary>
        ''' Checked changes before the base OnClick raises Click, so CheckedChanged fires first and
        ''' Click handlers see the new state.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            If Not Me.Checked Then
                Me.Checked = True
            Else
                Me.Checked = False
            End If
            MyBase.OnClick(e)
        End Sub

        ''' <summary>
        ''' These sizes drive all painting; the constructor's Size of 28×20 leaves room for the
        ''' one-pixel downward gap.
        ''' </summary>
        Private _switchHeight As Integer = 18
        Private _switchWidth As Integer = 28
        Private _checkPoints As Point() = New Point(2) {
        New Point(3, 8),
        New Point(7, 12),
        New Point(14, 5)
    }

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            ' The current on and off colours are passed in, so the colour setters take effect on
            ' the next repaint.
            DrawSwitch(g, CheckedOnColor, CheckedOffColor)
            MyBase.OnPaint(e)
        End Sub

        Private _checkedOnColor As Color = PaintHelper.AccentColors.PrimaryAccent
        Private _checkedOffColor As Color = DefaultSwitchOffColor.Value()
        Private _fillColor As Color = DefaultSwitchFillColor.Value()
        Private _baseColor As Color

        Public Sub New()
            MyBase.New()
            ControlInitializer.Initialize()
            ' UserPaint routes drawing through OnPaint, and SupportsTransparentBackColor allows a
            ' transparent BackColor.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            ' Double buffering avoids flicker when repaints follow clicks and resizes.
            DoubleBuffered = True
            Size = New Size(28, 20)
            ' This is a one-time snapshot of BackColor, so later BackColor changes don't update
            ' it.
            _baseColor = BackColor
        End Sub

        Private _font As Font
        Private _text As String
        Private _foreColor As Color

        ''' <summary>
        ''' Starts False, which matches the DefaultValue(False) on Checked.
        ''' </summary>
        Private _checked As Boolean
    End Class
End Namespace
