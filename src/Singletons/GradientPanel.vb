' A control that paints a gradient strip along one edge, fading from GradientColor at
' GradientOpacity to BackColor at the inner side of the strip. Setting a gradient property
' invalidates the control so that OnPaint redraws the strip. ForeColor, Font and Text are hidden
' from the designer and are only stored. With ShowChildShadows on, the background pass first
' copies the images of overlapping siblings that lie behind it onto its own surface.
Imports Guna.UI
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace Global.Singletons
	Friend Class GradientPanel
		Inherits Control

		Private _foreColor As Color
		Private _font As Font
		Private _text As String

		''' <summary>
		''' Used as the alpha in Color.FromArgb, so it must be between 0 and 255 or painting throws.
		''' </summary>
		Private _opacity As Integer = 100
		''' <summary>
		''' Pixel depth of the strip, measured inward from the chosen edge.
		''' </summary>
		Private _thickness As Integer = 10
		Private _alignment As Guna.UI.WinForms.VerHorAlign = Guna.UI.WinForms.VerHorAlign.VerticalLeft
		Private _color As Color = Color.Black
		''' <summary>
		''' Read only in OnPaintBackground; setting it does not invalidate the control.
		''' </summary>
		Private _showChildShadows As Boolean

		Public Sub New()
			Size = New Size(100, 100)
			' Double buffering lets the gradient and the copied sibling images appear together
			' without flicker.
			DoubleBuffered = True
			SetStyle(ControlStyles.SupportsTransparentBackColor, True)
		End Sub

		<EditorBrowsable(EditorBrowsableState.Never)>
		<Browsable(False)>
		Public Shadows Property ForeColor As Color
			Get
				Return _foreColor
			End Get
			Set(value As Color)
				_foreColor = value
			End Set
		End Property

		<Browsable(False)>
		<EditorBrowsable(EditorBrowsableState.Never)>
		Public Shadows Property Font As Font
			Get
				Return _font
			End Get
			Set(value As Font)
				_font = value
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)>
		<Browsable(False)>
		Public Shadows Property Text As String
			Get
				Return _text
			End Get
			Set(value As String)
				_text = value
			End Set
		End Property

		<DefaultValue(100)>
		Public Property GradientOpacity As Integer
			Get
				Return _opacity
			End Get
			Set(value As Integer)
				_opacity = value
				Invalidate()
			End Set
		End Property

		<DefaultValue(10)>
		Public Property GradientThickness As Integer
			Get
				Return _thickness
			End Get
			Set(value As Integer)
				_thickness = value
				Invalidate()
			End Set
		End Property

		<DefaultValue(0)>
		Public Property GradientAlignment As Guna.UI.WinForms.VerHorAlign
			Get
				Return _alignment
			End Get
			Set(value As Guna.UI.WinForms.VerHorAlign)
				_alignment = value
				Invalidate()
			End Set
		End Property

		Public Property GradientColor As Color
			Get
				Return _color
			End Get
			Set(value As Color)
				_color = value
				Invalidate()
			End Set
		End Property

		Public Property ShowChildShadows As Boolean
			Get
				Return _showChildShadows
			End Get
			Set(value As Boolean)
				_showChildShadows = value
			End Set
		End Property

		Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
			MyBase.OnPaintBackground(e)
			If _showChildShadows Then
				Dim g As Graphics = e.Graphics
				g.SmoothingMode = SmoothingMode.AntiAlias
				g.PixelOffsetMode = PixelOffsetMode.HighQuality
				g.CompositingQuality = CompositingQuality.GammaCorrected
				If Parent Is Nothing Then
					Return
				End If
				' A transparent back color lets the parent's background show through. This depends
				' on the SupportsTransparentBackColor style set in the constructor.
				BackColor = Color.Transparent
				Dim index As Integer = Parent.Controls.GetChildIndex(Me)
				' Higher child indexes lie further back in z-order, so this walks from the
				' rearmost sibling up to the one just behind this control. Nearer siblings are
				' drawn last and end up on top.
				For num As Integer = Parent.Controls.Count - 1 To index + 1 Step -1
					Dim c As Control = Parent.Controls(num)
					Dim rectangle As Rectangle = c.Bounds
					If Not rectangle.IntersectsWith(Bounds) Then
						Continue For
					End If
					If c.Visible Then
						Dim bitmap As New Bitmap(c.Width, c.Height, g)
						c.DrawToBitmap(bitmap, c.ClientRectangle)
						' Shifts the origin to the sibling's position relative to this control.
						' For example, a sibling at (50,20) and this control at (40,10) draw at
						' (10,10). The next translation undoes the shift.
						g.TranslateTransform(c.Left - Left, c.Top - Top)
						g.DrawImage(bitmap, Point.Empty)
						g.TranslateTransform(Left - c.Left, Top - c.Top)
						bitmap.Dispose()
					End If
				Next
			End If
		End Sub

		Public Sub UpdateLayout()
			If Parent IsNot Nothing Then
				' Passing True also invalidates the parent's children in that area, and Update
				' then paints at once.
				Parent.Invalidate(Bounds, True)
			End If
			Invalidate()
			Update()
		End Sub

		Protected Overrides Sub OnResize(e As EventArgs)
			Invalidate()
			MyBase.OnResize(e)
		End Sub

		Protected Overrides Sub OnPaint(e As PaintEventArgs)
			Dim g As Graphics = e.Graphics
			Dim rect As Rectangle
			Select Case _alignment
				Case Guna.UI.WinForms.VerHorAlign.HoriziontalTop
					rect = New Rectangle(0, 0, Width, _thickness)
					' With thickness 10, this fills rows 0 to 9, with GradientColor at the top
					' fading to BackColor.
					Using brush As New LinearGradientBrush(rect, Color.FromArgb(_opacity, GradientColor), BackColor, LinearGradientMode.Vertical)
						g.FillRectangle(brush, rect)
					End Using
				Case Guna.UI.WinForms.VerHorAlign.HorizontalBottom
					rect = New Rectangle(0, Height - _thickness, Width, _thickness)
					' The colors are reversed here so that GradientColor still sits at the outer,
					' bottom edge.
					Using brush As New LinearGradientBrush(rect, BackColor, Color.FromArgb(_opacity, GradientColor), LinearGradientMode.Vertical)
						g.FillRectangle(brush, rect)
					End Using
				Case Guna.UI.WinForms.VerHorAlign.VerticalLeft
					rect = New Rectangle(0, 0, _thickness, Height)
					Using brush As New LinearGradientBrush(rect, Color.FromArgb(_opacity, GradientColor), BackColor, LinearGradientMode.Horizontal)
						g.FillRectangle(brush, rect)
					End Using
				Case Guna.UI.WinForms.VerHorAlign.VerticalRight
					rect = New Rectangle(Width - _thickness, 0, _thickness, Height)
					Using brush As New LinearGradientBrush(rect, BackColor, Color.FromArgb(_opacity, GradientColor), LinearGradientMode.Horizontal)
						g.FillRectangle(brush, rect)
					End Using
			End Select
			' Raising Paint after the strip lets handlers draw over it.
			MyBase.OnPaint(e)
		End Sub
	End Class
End Namespace
