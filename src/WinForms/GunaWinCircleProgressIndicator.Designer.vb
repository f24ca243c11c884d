Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace WinForms
    Partial Public Class GunaWinCircleProgressIndicator
        Inherits UserControl

        <DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        Private components As IContainer

        Friend WithEvents Timer1 As Timer

        Friend WithEvents PictureBox1 As PictureBox

        <DebuggerStepThrough()>
        Private Sub InitializeComponent()
            components = New Container()
            Timer1 = New Timer(components)
            PictureBox1 = New PictureBox()
            CType(PictureBox1, ISupportInitialize).BeginInit()
            SuspendLayout()
            '
            'Timer1
            '
            '
            'PictureBox1
            '
            PictureBox1.Dock = DockStyle.Fill
            PictureBox1.Location = New Point(0, 0)
            PictureBox1.Margin = New Padding(4467)
            PictureBox1.Size = New Size(150, 150)
            PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
            PictureBox1.TabIndex = 1
            PictureBox1.TabStop = False
            '
            'GunaWinCircleProgressIndicator
            '
            AutoScaleDimensions = New SizeF(6.0!, 13.0!)
            AutoScaleMode = AutoScaleMode.Font
            Controls.Add(PictureBox1)
            Margin = New Padding(4467)
            CType(PictureBox1, ISupportInitialize).EndInit()
            ResumeLayout(False)

        End Sub
    End Class
End Namespace
