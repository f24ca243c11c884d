Namespace WinForms
    ''' <summary>
    ''' A borderless, dark, semi-transparent window that stands behind a form, a little larger than
    ''' it, and follows it: it moves and resizes with it, shows and hides with it, and closes with
    ''' it. Made by GraphicsHelper.ShadowForm.
    ''' </summary>
    Public Class ShadowForm
        Inherits Form

        Private Const Spread As Integer = 6
        Private ReadOnly _target As Form

        Public Sub New(ByVal target As Form)
            _target = target
            FormBorderStyle = FormBorderStyle.None
            ControlBox = False
            Text = String.Empty
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            BackColor = Color.Black
            Opacity = 0.3
            AddHandler target.Move, AddressOf Follow
            AddHandler target.Resize, AddressOf Follow
            AddHandler target.VisibleChanged, AddressOf Follow
            AddHandler target.FormClosed, Sub() Close()
            Follow(target, EventArgs.Empty)
        End Sub

        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Takes the target's bounds grown by Spread on each side and keeps the target in front;
        ''' hidden while the target is hidden, minimized or maximized.
        ''' </summary>
        Private Sub Follow(ByVal sender As Object, ByVal e As EventArgs)
            Bounds = Rectangle.Inflate(_target.Bounds, Spread, Spread)
            Dim shown As Boolean = _target.Visible AndAlso _target.WindowState = FormWindowState.Normal
            If shown AndAlso Not Visible Then
                Show()
                _target.BringToFront()
            ElseIf Not shown AndAlso Visible Then
                Hide()
            End If
        End Sub
    End Class
End Namespace
