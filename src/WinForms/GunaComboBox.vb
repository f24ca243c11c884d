' A drop-down list control that paints both its closed box and its list rows itself. The closed
' box can have a flat or rounded border, and it shows text, an arrow, a focus ring and an overlay
' when disabled. The highlighted row has its own colour pair. Every appearance property stores its
' field and calls Invalidate, so drawing happens only in the next OnPaint; focus, resize and
' selection changes invalidate as well. Rows take their text indent from the last OnPaint that
' drew text, and the focus ring on a rounded box fills the path that OnPaint built just before it.
#Region "Imports"
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports Singletons
#End Region

Namespace WinForms

    ''' <summary>
    ''' Owner-drawn drop-down list. The closed box is painted in OnPaint and the list rows in
    ''' OnDrawItem, and the two share one text offset, m_TextLeft.
    ''' </summary>
    <ToolboxBitmap(GetType(System.Windows.Forms.ComboBox))>
    Public Class GunaComboBox
        Inherits ComboBox

#Region "Declarations"

        Private m_TextRenderingHint As DrawingTextRenderingHint = DrawingTextRenderingHint.SystemDefault
        Private m_BorderColor As Color = ComboBoxColors.GrayActive
        Private m_BaseColor As Color
        ''' <summary>
        ''' Zero gives a square box with a flat border. Any positive value switches OnPaint,
        ''' DrawFocus and the disabled overlay to the rounded path, and indents the text by a third
        ''' of the radius.
        ''' </summary>
        Private m_Radius As Integer = 0
        ''' <summary>
        ''' Border width in pixels; the setter caps it at 3.
        ''' </summary>
        Private m_BorderSize As Integer = 2
        ''' <summary>
        ''' Stays -1 until StartIndex is given a value that SelectedIndex accepts.
        ''' </summary>
        Private m_StartIndex As Integer = -1

        Private m_OnHoverItemBaseColor As Color
        Private m_OnHoverItemForeColor As Color = ComboBoxColors.White
        ''' <summary>
        ''' Color.Empty turns the focus ring off entirely.
        ''' </summary>
        Private m_FocusedColor As Color = Color.Empty
        ''' <summary>
        ''' Stays 0 until OnPaint draws non-empty text, so rows painted before that start at the
        ''' left edge.
        ''' </summary>
        Private m_TextLeft As Integer = 0

        ''' <summary>
        ''' Rebuilt in OnPaint when Radius &gt; 0. DrawFocus fills through it, so it must run
        ''' after OnPaint builds it.
        ''' </summary>
        Private GraphPath As GraphicsPath

#End Region

#Region " Constructors "

        Sub New()
            MyBase.New()

            ' UserPaint routes the closed box through OnPaint instead of the native control.
            ' SupportsTransparentBackColor allows the Transparent BackColor set below.
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer _
                     Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint _
                     Or ControlStyles.SupportsTransparentBackColor, True)

            ForeColor = Color.FromArgb(17, 44, 78)
            DoubleBuffered = True
            ' The list style that CreateHandle forces, set first: Mono gives an editable combo box
            ' an inner text box that refuses the transparent colour below.
            DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
            ' Transparent lets the parent show through the corners that a rounded border leaves
            ' unpainted.
            BackColor = Color.Transparent
            m_BaseColor = ComboBoxColors.White
            m_OnHoverItemBaseColor = PaintHelper.AccentColors.PrimaryAccent
            m_OnHoverItemForeColor = ComboBoxColors.White
            ForeColor = ComboBoxColors.Gray
            Font = New Font(GunaGlobalFonts.SegoeUI.Families(0), 10)
        End Sub

#End Region

#Region "Properties"

        <DefaultValue(DrawingTextRenderingHint.SystemDefault)>
        Public Property TextRenderingHint() As DrawingTextRenderingHint
            Get
                Return m_TextRenderingHint
            End Get
            Set(ByVal value As DrawingTextRenderingHint)
                m_TextRenderingHint = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Runs once the native handle exists and forces owner-drawn fixed-height rows and the
        ''' list-only style. OnDrawItem then paints every row, and an editable style set earlier
        ''' does not stay in effect.
        ''' </summary>
        Protected Overrides Sub CreateHandle()
            MyBase.CreateHandle()
            DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
            DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
        End Sub

        Property BorderColor As Color
            Get
                Return m_BorderColor
            End Get
            Set(value As Color)
                m_BorderColor = value
                Invalidate()
            End Set
        End Property

        Property BaseColor As Color
            Get
                Return m_BaseColor
            End Get
            Set(value As Color)
                m_BaseColor = value
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Property Radius As Integer
            Get
                Return m_Radius
            End Get
            Set(value As Integer)
                m_Radius = value

                ' A rounded box leaves its corners unpainted, so any positive radius resets
                ' BackColor to Transparent. Setting Radius back to 0 does not restore the earlier
                ' colour.
                If value > 0 And BackColor <> Color.Transparent Then
                    BackColor = Color.Transparent
                End If

                Invalidate()
            End Set
        End Property

        <DefaultValue(2)>
        Property BorderSize As Integer
            Get
                Return m_BorderSize
            End Get
            Set(value As Integer)
                ' Only an upper cap: 5 becomes 3, while 0 or a negative value passes through
                ' unchanged. In the rounded case OnPaint still strokes at least 1 pixel.
                m_BorderSize = Math.Min(3, value)
                Invalidate()
            End Set
        End Property

        <DefaultValue(-1)>
        Property StartIndex As Integer
            Get
                Return m_StartIndex
            End Get
            Set(value As Integer)
                ' Ignored while the list is empty. The check lets value equal Items.Count, such as
                ' 3 with three items; SelectedIndex rejects that, and the catch leaves
                ' m_StartIndex unchanged. The value -1 with items present clears the selection and
                ' is stored.
                Try
                    If Items.Count >= value And Items.Count > 0 Then
                        MyBase.SelectedIndex = value
                        m_StartIndex = value
                    End If
                Catch ex As Exception
                End Try
                Invalidate()
            End Set
        End Property

        Property OnHoverItemBaseColor As Color
            Get
                Return m_OnHoverItemBaseColor
            End Get
            Set(value As Color)
                m_OnHoverItemBaseColor = value
                Invalidate()
            End Set
        End Property

        Property OnHoverItemForeColor As Color
            Get
                Return m_OnHoverItemForeColor
            End Get
            Set(value As Color)
                m_OnHoverItemForeColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Highlighted rows use the hover colour pair; all other rows use BaseColor and ForeColor.
        ''' </summary>
        Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)

            PaintHelper.ApplyTextRenderingHint(e.Graphics, m_TextRenderingHint)

            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then

                e.Graphics.FillRectangle(New SolidBrush(m_OnHoverItemBaseColor), e.Bounds)

                ' Index is -1 when the box paints with no item, so only the background is filled.
                If e.Index <> -1 Then

                    ' The text rectangle starts at m_TextLeft rather than e.Bounds.X, so row text
                    ' lines up with the text in the closed box.
                    PaintHelper.DrawCenteredText(e.Graphics, _
                                 GetItemText(Items(e.Index)) _
                                 , e.Font, m_OnHoverItemForeColor, _
                                 New Rectangle(m_TextLeft, _
                                               e.Bounds.Y, _
                                               e.Bounds.Width, _
                                               e.Bounds.Height), _
                                 StringAlignment.Near)

                End If

            Else
                e.Graphics.FillRectangle(New SolidBrush(m_BaseColor), e.Bounds)

                If e.Index <> -1 Then

                    PaintHelper.DrawCenteredText(e.Graphics, _
                                 GetItemText(Items(e.Index)), _
                                 e.Font, _
                                 ForeColor, _
                                 New Rectangle(m_TextLeft, _
                                               e.Bounds.Y, _
                                               e.Bounds.Width, _
                                               e.Bounds.Height), _
                                 StringAlignment.Near)

                End If
            End If

        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
            ' Repaints so DrawFocus adds or removes the focus ring.
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaintBackground(e)
        End Sub

        Property FocusedColor As Color
            Get
                Return m_FocusedColor
            End Get
            Set(value As Color)
                m_FocusedColor = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' Renders a rounded border onto a transparent bitmap the size of the whole control. The
        ''' caller owns the bitmap and must dispose it.
        ''' </summary>
        Private Function CreateBorderBitmap(ByVal color As Color, ByVal bounds As Rectangle, ByVal radius As Integer, ByVal thickness As Integer) As Bitmap
            Dim bmp As Bitmap = New Bitmap(Width, Height)
            Using graph As Graphics = Graphics.FromImage(bmp)
                graph.SmoothingMode = SmoothingMode.AntiAlias
                PaintHelper.DrawRoundedBorder(graph, color, bounds, radius, thickness)
            End Using
            Return bmp
        End Function

        ''' <summary>
        ''' The ring shows only when the control itself holds focus and FocusedColor is set.
        ''' </summary>
        Private Sub DrawFocus(ByVal g As Graphics)
            If Radius = 0 Then
                If Focused And ContainsFocus And FocusedColor <> Color.Empty Then
                    ' Square box: a 3-pixel ring is painted straight over the client rectangle.
                    PaintHelper.DrawBrushBorder(g, New SolidBrush(FocusedColor), ClientRectangle, 3)
                End If
            Else
                If Focused And ContainsFocus And FocusedColor <> Color.Empty Then

                    ' Rounded box: the 3-pixel border is drawn into a bitmap and used as a
                    ' texture. Filling GraphPath with that texture keeps only the parts of the
                    ' ring inside the rounded shape, so GraphPath must be the one OnPaint just
                    ' built.
                    Dim trim As Bitmap = CreateBorderBitmap(FocusedColor, New Rectangle(0, 0, Width, Height), m_Radius, 3)
                    Dim TextureFocus As TextureBrush = New TextureBrush(trim)

                    Try
                        TextureFocus.TranslateTransform(0, 0)
                        g.FillPath(TextureFocus, GraphPath)
                    Finally
                        If Not TextureFocus Is Nothing Then TextureFocus.Dispose()
                        trim.Dispose()
                    End Try

                End If
            End If
        End Sub

        ''' <summary>
        ''' Paints in layers, each over the last: background and border, text, arrow, focus ring,
        ''' then the disabled overlay. The base call comes last and raises Paint, so handlers draw
        ''' on top.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            PaintHelper.ApplyTextRenderingHint(e.Graphics, m_TextRenderingHint)
            Dim graph As Graphics = e.Graphics
            ' One pixel smaller than the control so the filled path stays inside the last row and
            ' column; the rounded border itself uses the full-size rectangle.
            Dim RectRounded As New Rectangle(0, 0, Width - 1, Height - 1)

            If m_Radius > 0 Then

                GraphPath = [Lib].GraphicsHelper.RoundRect(RectRounded, Radius * 2)

                graph.SmoothingMode = SmoothingMode.AntiAlias
                graph.FillPath(New SolidBrush(m_BaseColor), GraphPath)
                ' With BorderSize 0 the border is stroked in the base colour at 1 pixel, so the
                ' rounded edge gets a stroke that matches the fill instead of a visible outline.
                PaintHelper.DrawRoundedBorder(graph, If(BorderSize > 0, BorderColor, m_BaseColor), _
                                       New Rectangle(0, 0, Width, Height), _
                                       m_Radius, _
                                       Math.Max(1, BorderSize))
            Else

                graph.FillRectangle(New SolidBrush(m_BaseColor), ClientRectangle)
                PaintHelper.DrawUniformBorder(graph, BorderColor, ClientRectangle, BorderSize)

            End If

            Dim cornerIndent As Integer = 0

            If m_Radius > 0 Then
                ' Pushes text right on rounded boxes: Radius 10 gives 10/3 = 3.33, rounded to 3,
                ' so m_TextLeft becomes 9.
                cornerIndent = CInt(m_Radius / 3.0)
            End If

            ' Any exception from measuring or drawing the text is swallowed, so the arrow, ring
            ' and overlay are still painted.
            Try
                ' With empty Text nothing is drawn here and m_TextLeft keeps its previous value.
                If Text <> String.Empty Then

                    ' Centres the text vertically: Height 30 and a measured height of 19 give
                    ' middleY 14.5 and textTop CInt(14.5 - 9.5) = 5.
                    Dim middleY As Double = (Height - 1) / 2
                    Dim textSize As SizeF = graph.MeasureString(Text, Font)
                    Dim textTop As Integer = CInt(middleY - (textSize.Height / 2))
                    m_TextLeft = 6 + cornerIndent

                    graph.DrawString(Text, Font, New SolidBrush(ForeColor), New Point(m_TextLeft, textTop))

                End If
            Catch ex As Exception
            End Try

            ' HighQuality stays set for the arrow and the focus ring; only the disabled overlay
            ' resets it.
            graph.PixelOffsetMode = PixelOffsetMode.HighQuality
            Dim tbrush As New SolidBrush(ForeColor)

            Try

                ' A down-pointing triangle 11 pixels wide and 6 tall, with its right end 9 pixels
                ' from the right edge. At Height 30 the points are (Width-20, 13), (Width-9, 13)
                ' and (Width-15, 19).
                graph.FillPolygon(tbrush, New Point() {New Point(Width - 20, CInt(Height / 2.0 - 2.0)),
                                                       New Point(Width - 9, CInt(Height / 2.0 - 2.0)),
                                                       New Point(Width - 15, CInt(Height / 2.0 + 4.0))})

            Finally
                If Not tbrush Is Nothing Then
                    tbrush.Dispose()
                End If
            End Try

            ' Called after the background block, so GraphPath is current when Radius is above 0.
            DrawFocus(graph)

            ' The disabled overlay is drawn last so it covers the text, arrow and ring. In the
            ' rounded case the path is rebuilt from the same rectangle before the overlay uses it.
            If Not Enabled Then
                graph.PixelOffsetMode = PixelOffsetMode.Default
                If m_Radius = 0 Then
                    PaintHelper.FillBorderRectangle(graph, ClientRectangle)
                Else
                    GraphPath = [Lib].GraphicsHelper.RoundRect(RectRounded, Radius * 2)
                    PaintHelper.FillAndOutlinePath(graph, GraphPath)
                End If
            End If

            MyBase.OnPaint(e)

        End Sub

        ''' <summary>
        ''' Draws a 20 by 20 bitmap holding a down-pointing chevron in ForeColor. Two 2-pixel
        ''' strokes run from (18,10) to the tip at (14,14) and back up to (10,10), plus a 1-pixel
        ''' stub to (14,15). No return type is declared, so callers receive it as Object and own the
        ''' bitmap.
        ''' </summary>
        Function TriangleDraw()

            Dim bmp As New Bitmap(20, 20)

            Dim g As Graphics = Graphics.FromImage(bmp)
            g.DrawLine(New Pen(ForeColor, 2), New Point(18, 10), New Point(14, 14))
            g.DrawLine(New Pen(ForeColor, 2), New Point(14, 14), New Point(10, 10))
            g.DrawLine(New Pen(ForeColor), New Point(14, 15), New Point(14, 14))

            Return bmp

        End Function

        Protected Overrides Sub OnSelectedItemChanged(ByVal e As EventArgs)
            MyBase.OnSelectedItemChanged(e)
            ' Repaints so the closed box shows the Text of the new selection.
            Invalidate()
        End Sub

#End Region

    End Class

End Namespace
