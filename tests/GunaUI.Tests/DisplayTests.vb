Public Class DisplayTests
    <Fact>
    Public Sub GunaWinCircleProgressIndicator_SpinsInProgressColorAndPausesWhenDisabled()
        Dim p As New GunaWinCircleProgressIndicator With {.ProgressColor = Color.Red}
        Using f = UI.Show(p)
            Dim first = UI.Snap(p)
            Assert.True(UI.Count(first, Color.Red, 40) > 30)
            Assert.Equal(0, UI.Count(first, Color.Black, 40))
            Dim moved = Function()
                            Dim now = UI.Snap(p)
                            For y = 0 To now.Height - 1 Step 2
                                For x = 0 To now.Width - 1 Step 2
                                    If now.GetPixel(x, y) <> first.GetPixel(x, y) Then Return True
                                Next
                            Next
                            Return False
                        End Function
            Assert.True(UI.WaitFor(moved, 2))
            p.Enabled = False
            first = UI.Snap(p)
            UI.Pump(300)
            Assert.False(moved())
        End Using
    End Sub
    <Fact>
    Public Sub GunaDataGridView_EveryPresetThemePaintsItsOwnColours()
        Dim g As New GunaDataGridView With {.Size = New Size(200, 150)}
        g.Columns.Add("A", "A")
        For i = 1 To 4
            g.Rows.Add("")
        Next
        Dim seen As New HashSet(Of String)
        Using f = UI.Show(g)
            For Each theme As GunaDataGridViewPresetThemes In [Enum].GetValues(GetType(GunaDataGridViewPresetThemes))
                g.Theme = theme
                Dim shot = UI.Snap(g)
                Dim rowY = Function(r As Integer) g.GetRowDisplayRectangle(r, False).Top + 4
                Assert.True(UI.Near(shot.GetPixel(150, 4), g.ColumnHeadersDefaultCellStyle.BackColor, 2), theme.ToString())
                Assert.True(UI.Near(shot.GetPixel(150, rowY(2)), g.DefaultCellStyle.BackColor, 2), theme.ToString())
                Assert.True(UI.Near(shot.GetPixel(150, rowY(3)), g.AlternatingRowsDefaultCellStyle.BackColor, 2), theme.ToString())
                seen.Add(String.Join(",", g.ColumnHeadersDefaultCellStyle.BackColor, g.ColumnHeadersDefaultCellStyle.ForeColor, g.DefaultCellStyle.BackColor,
                                     g.DefaultCellStyle.SelectionBackColor, g.AlternatingRowsDefaultCellStyle.BackColor, g.GridColor))
            Next
        End Using
        Assert.Equal([Enum].GetValues(GetType(GunaDataGridViewPresetThemes)).Length, seen.Count)
    End Sub
End Class
