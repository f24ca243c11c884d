Imports System.Drawing.Drawing2D

Namespace Global.Singletons
    ''' <summary>
    ''' The library's small images, drawn once each from a few simple shapes: the buttons' default
    ''' profile glyph, the date picker's calendar, the control box's icons and the eight frames of
    ''' the circle progress indicator.
    ''' </summary>
    Friend NotInheritable Class Resources
        Private Shared ReadOnly cache As New Dictionary(Of String, Bitmap)

        ''' <summary>
        ''' The image of that name, made once.
        ''' </summary>
        Private Shared Function Cached(name As String, make As Func(Of Bitmap)) As Bitmap
            SyncLock cache
                If Not cache.ContainsKey(name) Then cache(name) = make()
                Return cache(name)
            End SyncLock
        End Function

        Private Shared Function Draw(name As String, size As Integer, paint As Action(Of Graphics)) As Bitmap
            Return Cached(name, Function()
                                    Dim b As New Bitmap(size, size)
                                    Using g = Graphics.FromImage(b)
                                        paint(g)
                                    End Using
                                    Return b
                                End Function)
        End Function

        ''' <summary>
        ''' A white head and shoulders on transparent.
        ''' </summary>
        Private Shared Function Profile(size As Integer) As Bitmap
            Return Draw("profile" & size, size,
                Sub(g)
                    g.SmoothingMode = SmoothingMode.AntiAlias
                    Dim u As Single = size / 20.0F
                    g.FillEllipse(Brushes.White, 6 * u, 2 * u, 8 * u, 8 * u)
                    g.FillPie(Brushes.White, 2 * u, 11 * u, 16 * u, 14 * u, 180, 180)
                End Sub)
        End Function

        Public Shared ReadOnly Property Cat_Profile_20px As Bitmap
            Get
                Return Profile(20)
            End Get
        End Property

        Public Shared ReadOnly Property Cat_Profile_52px As Bitmap
            Get
                Return Profile(52)
            End Get
        End Property

        ''' <summary>
        ''' A calendar page in white on transparent black, with no anti-aliasing, so that
        ''' GraphicsHelper.ImageReplaceColor(image, color) turns exactly the page into the colour.
        ''' </summary>
        Public Shared ReadOnly Property Calendar_13px As Bitmap
            Get
                Return Draw("calendar", 13,
                    Sub(g)
                        g.DrawRectangle(Pens.White, 0, 1, 12, 11)
                        g.FillRectangle(Brushes.White, 0, 1, 13, 3)
                        g.FillRectangle(Brushes.White, 3, 0, 1, 2)
                        g.FillRectangle(Brushes.White, 9, 0, 1, 2)
                        For Each x In {3, 6, 9}
                            g.FillRectangle(Brushes.White, x, 6, 2, 2)
                            g.FillRectangle(Brushes.White, x, 9, 2, 1)
                        Next
                    End Sub)
            End Get
        End Property

        ''' <summary>
        ''' A 10 × 10 control box icon: the ink pixels set to exactly ink, the rest to back, with no
        ''' anti-aliasing, since the control box replaces exact colours.
        ''' </summary>
        Private Shared Function Glyph(name As String, ink As Color, back As Color, isInk As Func(Of Integer, Integer, Boolean)) As Bitmap
            Return Cached(name, Function()
                                    Dim b As New Bitmap(10, 10)
                                    For y As Integer = 0 To 9
                                        For x As Integer = 0 To 9
                                            b.SetPixel(x, y, If(isInk(x, y), ink, back))
                                        Next
                                    Next
                                    Return b
                                End Function)
        End Function

        ''' <summary>
        ''' The close ×, in Color.Empty (the colour GunaControlBox replaces for it) on transparent
        ''' white, which the replacement leaves alone.
        ''' </summary>
        Public Shared ReadOnly Property boxclose3_10px As Bitmap
            Get
                Return Glyph("close", Color.Empty, Color.Transparent, Function(x, y) x = y OrElse x = 9 - y)
            End Get
        End Property

        Public Shared ReadOnly Property boxmaximize As Bitmap
            Get
                Return Glyph("maximize", Color.White, Color.Empty, Function(x, y) x = 0 OrElse x = 9 OrElse y = 0 OrElse y = 9)
            End Get
        End Property

        ''' <summary>
        ''' Restore: a square with a second one showing behind it, up and to the right.
        ''' </summary>
        Public Shared ReadOnly Property boxnormal As Bitmap
            Get
                Return Glyph("normal", Color.White, Color.Empty,
                    Function(x, y) (x <= 7 AndAlso y >= 2 AndAlso (x = 0 OrElse x = 7 OrElse y = 2 OrElse y = 9)) OrElse
                                   ((y = 0 AndAlso x >= 2) OrElse (x = 9 AndAlso y <= 7)))
            End Get
        End Property

        Public Shared ReadOnly Property boxminimize As Bitmap
            Get
                Return Glyph("minimize", Color.White, Color.Empty, Function(x, y) y = 5)
            End Get
        End Property

        ''' <summary>
        ''' Frame n of the spinner: eight black dots on a ring, growing in size and opacity toward
        ''' the head, which stands n × 45° clockwise from the top.
        ''' </summary>
        Private Shared Function Frame(n As Integer) As Bitmap
            Return Draw("frame" & n, 64,
                Sub(g)
                    g.SmoothingMode = SmoothingMode.AntiAlias
                    For i As Integer = 0 To 7
                        Dim angle As Double = (n - i) * Math.PI / 4
                        Dim r As Single = 7 - i * 0.6F
                        Dim cx As Single = 32 + 24 * CSng(Math.Sin(angle))
                        Dim cy As Single = 32 - 24 * CSng(Math.Cos(angle))
                        Using br As New SolidBrush(Color.FromArgb(255 - i * 28, Color.Black))
                            g.FillEllipse(br, cx - r, cy - r, 2 * r, 2 * r)
                        End Using
                    Next
                End Sub)
        End Function

        Public Shared ReadOnly Property Image001 As Bitmap
            Get
                Return Frame(0)
            End Get
        End Property

        Public Shared ReadOnly Property Image002 As Bitmap
            Get
                Return Frame(1)
            End Get
        End Property

        Public Shared ReadOnly Property Image003 As Bitmap
            Get
                Return Frame(2)
            End Get
        End Property

        Public Shared ReadOnly Property Image004 As Bitmap
            Get
                Return Frame(3)
            End Get
        End Property

        Public Shared ReadOnly Property Image005 As Bitmap
            Get
                Return Frame(4)
            End Get
        End Property

        Public Shared ReadOnly Property Image006 As Bitmap
            Get
                Return Frame(5)
            End Get
        End Property

        Public Shared ReadOnly Property Image007 As Bitmap
            Get
                Return Frame(6)
            End Get
        End Property

        Public Shared ReadOnly Property Image008 As Bitmap
            Get
                Return Frame(7)
            End Get
        End Property
    End Class

    Friend Module ImageOverlay
        ''' <summary>
        ''' A copy of image in which the pixels of oldColor's hue (RGB) take newColor's, each
        ''' keeping its own alpha, so anti-aliased ink keeps its edges.
        ''' </summary>
        Public Function ColorOverlay(image As Image, oldColor As Color, newColor As Color) As Image
            Dim b As New Bitmap(image)
            For y As Integer = 0 To b.Height - 1
                For x As Integer = 0 To b.Width - 1
                    Dim p As Color = b.GetPixel(x, y)
                    If p.A > 0 AndAlso p.R = oldColor.R AndAlso p.G = oldColor.G AndAlso p.B = oldColor.B Then
                        b.SetPixel(x, y, Color.FromArgb(p.A, newColor))
                    End If
                Next
            Next
            Return b
        End Function
    End Module
End Namespace
