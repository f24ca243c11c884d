Imports Singletons

Namespace WinForms

    Partial Class GunaGauge
        Inherits UserControl

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        Private Sub InitializeComponent()
            Me.lblpass = New Label()
            Me.lblmax = New Label()
            Me.lblmin = New Label()
            Me.SuspendLayout()

            Me.lblpass.AutoSize = True
            Me.lblpass.BackColor = Color.Transparent
            Me.lblpass.Font = New Font(FontFamilyResources.GetLocaleString(3250), 15.75F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            Me.lblpass.Location = New Point(65, 34)
            Me.lblpass.Margin = New Padding(6, 0, 6, 0)
            Me.lblpass.Name = FontFamilyResources.GetLocaleString(3758)
            Me.lblpass.Size = New Size(43, 25)
            Me.lblpass.TabIndex = 1
            Me.lblpass.Text = FontFamilyResources.GetLocaleString(3773)

            Me.lblmax.AutoSize = True
            Me.lblmax.BackColor = Color.Transparent
            Me.lblmax.Font = New Font(FontFamilyResources.GetLocaleString(3250), 9.75F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            Me.lblmax.Location = New Point(145, 60)
            Me.lblmax.Margin = New Padding(6, 0, 6, 0)
            Me.lblmax.Name = FontFamilyResources.GetLocaleString(3778)
            Me.lblmax.Size = New Size(29, 16)
            Me.lblmax.TabIndex = 3
            Me.lblmax.Text = FontFamilyResources.GetLocaleString(3791)

            Me.lblmin.AutoSize = True
            Me.lblmin.BackColor = Color.Transparent
            Me.lblmin.Font = New Font(FontFamilyResources.GetLocaleString(3250), 9.75F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            Me.lblmin.Location = New Point(21, 60)
            Me.lblmin.Margin = New Padding(6, 0, 6, 0)
            Me.lblmin.Name = FontFamilyResources.GetLocaleString(3798)
            Me.lblmin.Size = New Size(15, 16)
            Me.lblmin.TabIndex = 2
            Me.lblmin.Text = FontFamilyResources.GetLocaleString(3403)

            Me.Controls.Add(Me.lblmin)
            Me.Controls.Add(Me.lblmax)
            Me.Controls.Add(Me.lblpass)
            Me.Font = New Font(FontFamilyResources.GetLocaleString(3250), 15.75F)
            Me.Margin = New Padding(6)
            Me.Name = FontFamilyResources.GetLocaleString(3811)
            Me.Size = New Size(174, 117)
            Me.DoubleBuffered = False
            Me.ResumeLayout()

        End Sub

        Friend WithEvents lblpass As Label
        Friend WithEvents lblmax As Label
        Friend WithEvents lblmin As Label

    End Class

End Namespace
