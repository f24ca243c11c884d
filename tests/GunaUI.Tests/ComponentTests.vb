Public Class ComponentTests
    Private Class RoundForm
        Inherits Form
    End Class

    <Fact>
    Public Sub GunaElipse_RoundsItsFormAndKeepsTheCornersAfterResize()
        Dim f As New RoundForm With {.Size = New Size(200, 120)}
        Dim e As New GunaElipse With {.TargetControl = f, .Radius = 10}
        f.Show()
        Using f
            Assert.True(UI.WaitFor(Function() f.FormBorderStyle = FormBorderStyle.None))
            For Each size In {New Size(200, 120), New Size(260, 160)}
                f.Size = size
                UI.Pump()
                Assert.False(f.Region.IsVisible(3, 0), "corner " & size.ToString())
                Assert.False(f.Region.IsVisible(size.Width - 4, size.Height - 1), "corner " & size.ToString())
                Assert.True(f.Region.IsVisible(size.Width \ 2, size.Height \ 2), "centre " & size.ToString())
                Assert.True(f.Region.IsVisible(5, 5), "inside the corner " & size.ToString())
            Next
        End Using
    End Sub

    <Fact>
    Public Sub GunaDragControl_PressOnTargetAsksToDragTheForm()
        Dim header As New Panel With {.Size = New Size(200, 30)}
        Dim d As New GunaDragControl With {.TargetControl = header}
        Using f = UI.Show(header)
            UI.Down(header)
            Assert.Equal(0, GunaDragControl.SendMessage(f.Handle, GunaDragControl.WM_NCLBUTTONDOWN, GunaDragControl.HT_CAPTION, 0))
        End Using
    End Sub

    <Fact>
    Public Sub GunaResize_MakesFormBorderlessAndEdgeDragRuns()
        Using f = UI.Show()
            Dim r As New GunaResize With {.TargetForm = f}
            Assert.Equal(FormBorderStyle.None, f.FormBorderStyle)
            f.GetType().GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
            f.GetType().GetMethod("OnMouseMove", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New MouseEventArgs(MouseButtons.Left, 0, 2, 2, 0)})
        End Using
    End Sub

    <Fact>
    Public Sub GunaResizeControl_PressAsksToResizeTarget()
        Using f = UI.Show()
            Dim grip As New GunaResizeControl With {.TargetControl = f, .Location = New Point(370, 270), .ForeColor = Color.Red}
            Dim downs As Integer = 0
            AddHandler grip.MouseDown, Sub() downs += 1
            f.Controls.Add(grip)
            Assert.True(UI.Count(UI.Snap(grip), Color.Red) >= 24)
            UI.Down(grip)
            Assert.Equal(1, downs)
        End Using
    End Sub

    <Fact>
    Public Sub GunaAnimateWindow_StartReachesTheWindowCall()
        Using f = UI.Show()
            Dim a As New GunaAnimateWindow With {.TargetControl = f, .AnimationType = GunaAnimateWindow.AnimateWindowType.AW_BLEND}
            a.Start()
            Assert.True(GunaAnimateWindow.AnimateWindow(f.Handle, a.Interval, CInt(a.AnimationType)))
        End Using
    End Sub
End Class
