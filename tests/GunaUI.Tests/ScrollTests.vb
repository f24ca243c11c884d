''' <summary>
''' Checks the custom scroll bars and the helpers that tie a bar to a Panel, DataGridView or
''' ListView by feeding input straight into protected handlers and reading the results from Value,
''' scroll positions and painted pixels. PressKey, ThumbSpan and DragThumb are the shared tools.
''' ThumbSpan finds the thumb by its colour in a UI.Snap image, so each test sets ThumbColor to red
''' and Radius to 0. DragThumb presses inside the thumb found by ThumbSpan and releases where the
''' test wants the thumb's top edge, which moves the bar the way a user's drag would.
''' </summary>
Public Class ScrollTests
    Private Shared Sub PressKey(c As Control, k As Keys)
        ' Invokes the protected ProcessDialogKey by reflection, so arrow and Home keys reach the
        ' bar without focus or a real keyboard message; its Boolean result is ignored.
        c.GetType().GetMethod("ProcessDialogKey", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {k})
    End Sub

    ''' <summary>
    ''' Where the thumb's colour is along the bar: its first and last pixel.
    ''' </summary>
    Private Shared Function ThumbSpan(b As GunaHScrollBar, vertical As Boolean) As Point
        ' Samples one line through the middle of the bar: the centre column when vertical, the
        ' centre row otherwise.
        Dim shot = UI.Snap(b)
        Dim first As Integer = -1, last As Integer = -1
        For i = 0 To If(vertical, b.Height, b.Width) - 1
            Dim c = If(vertical, shot.GetPixel(b.Width \ 2, i), shot.GetPixel(i, b.Height \ 2))
            ' The tolerance of 2 keeps anti-aliased or blended edge pixels out of the span. With
            ' no match the result stays (-1, -1), and its length is Y - X + 1, since both ends are
            ' inclusive.
            If UI.Near(c, b.ThumbColor, 2) Then
                If first < 0 Then first = i
                last = i
            End If
        Next
        Return New Point(first, last)
    End Function

    <Fact>
    Public Sub GunaHScrollBar_DragClickKeysAndWheelMoveTheValue()
        Dim b As New GunaHScrollBar With {.Size = New Size(200, 10), .Radius = 0, .ThumbColor = Color.Red}
        Dim changes As Integer = 0, scrolls As New List(Of ScrollEventType)
        AddHandler b.ValueChanged, Sub() changes += 1
        AddHandler b.Scroll, Sub(s, e) scrolls.Add(e.Type)
        Using f = UI.Show(b)
            ' The 30 px thumb travels 170 px: dragging its left edge to 85 is half the range.
            UI.Down(b, 15, 5)
            UI.Move(b, 100, 5, MouseButtons.Left)
            Assert.Equal(50, b.Value)
            UI.Move(b, 400, 5, MouseButtons.Left)
            Assert.Equal(100, b.Value)
            UI.Up(b, 400, 5)
            ' The two moves are expected to record one ThumbTrack, between First and EndScroll.
            Assert.Equal(New ScrollEventType() {ScrollEventType.First, ScrollEventType.ThumbTrack, ScrollEventType.EndScroll}, scrolls.ToArray())
            ' At Value 100 the thumb fills the last 30 px, 170 to 199.
            Assert.Equal(New Point(170, 199), ThumbSpan(b, False))
            Assert.True(changes >= 2)
            ' A press left of the thumb pages down by 10, from 100 to 90, and 0.9 × 170 = 153 puts
            ' the thumb at 153 to 182.
            UI.Down(b, 5, 5)
            UI.Up(b, 5, 5)
            Assert.Equal(90, b.Value)
            Assert.Equal(New Point(153, 182), ThumbSpan(b, False))
            PressKey(b, Keys.Right)
            Assert.Equal(91, b.Value)
            PressKey(b, Keys.Home)
            Assert.Equal(0, b.Value)
            ' On this bar a -120 delta at Value 0 stays at 0, while +120 adds 10.
            UI.Wheel(b, -120)
            Assert.Equal(0, b.Value)
            UI.Wheel(b, 120)
            Assert.Equal(10, b.Value)
        End Using
    End Sub

    <Fact>
    Public Sub GunaVScrollBar_DrawsAndDragsVerticallyAndStopsOffsetYAboveTheBottom()
        Dim b As New GunaVScrollBar With {.Radius = 0, .ThumbColor = Color.Red, .OffsetY = 20}
        Using f = UI.Show(b)
            ' At Value 0 the thumb covers 0 to 29, so it is 30 px long.
            Assert.Equal(New Point(0, 29), ThumbSpan(b, True))
            UI.Down(b, 5, 15)
            UI.Move(b, 5, 90, MouseButtons.Left)
            ' The grab is 15 px into the thumb, so y = 90 puts its top at 75. The travel is 150
            ' px, since the thumb stops at 179 and not at the bottom, and 75 / 150 gives 50.
            Assert.Equal(CInt(75 / 150 * 100), b.Value)
            UI.Move(b, 5, 500, MouseButtons.Left)
            UI.Up(b, 5, 500)
            Assert.Equal(100, b.Value)
            Assert.Equal(New Point(150, 179), ThumbSpan(b, True))
            PressKey(b, Keys.Up)
            Assert.Equal(99, b.Value)
            ' On the vertical bar +120 takes 10 off Value, so 99 becomes 89.
            UI.Wheel(b, 120)
            Assert.Equal(89, b.Value)
            ' Between BeginUpdate and EndUpdate the layout waits: the thumb keeps its length.
            b.BeginUpdate()
            b.LargeChange = 50
            b.Value = 100
            Assert.Equal(30, ThumbSpan(b, True).Y - ThumbSpan(b, True).X + 1)
            b.EndUpdate()
            ' After EndUpdate, LargeChange 50 gives a 90 px thumb, which still ends at 179 because
            ' Value is at Maximum.
            Assert.Equal(New Point(90, 179), ThumbSpan(b, True))
        End Using
    End Sub
    ''' <summary>
    ''' Drags the bar's thumb from its top to the given y.
    ''' </summary>
    Private Shared Sub DragThumb(b As GunaVScrollBar, y As Integer)
        ' Grabbing 2 px below the thumb's top and releasing at y + 2 lands the top edge on y,
        ' clamped by the bar; 0 and bar.Height drive it to either end.
        Dim grab As Integer = ThumbSpan(b, True).X + 2
        UI.Down(b, b.Width \ 2, grab)
        UI.Move(b, b.Width \ 2, y + 2, MouseButtons.Left)
        UI.Up(b, b.Width \ 2, y + 2)
        ' Gives the message loop a moment to apply the bar's change to the linked control.
        UI.Pump(10)
    End Sub

    <Fact>
    Public Sub PanelScrollHelper_BarScrollsThePanelFollowsItAndHidesWithItsRange()
        Dim p As New Panel With {.Size = New Size(150, 100)}
        ' The label at y = 400 overflows the 100 px high panel, so the panel has a vertical range
        ' for the helper to mirror.
        Dim content As New Label With {.Text = "end", .Location = New Point(0, 400), .AutoSize = True}
        p.Controls.Add(content)
        Dim bar As New GunaVScrollBar With {.ThumbColor = Color.Red, .Radius = 0}
        Using f = UI.Show(p, bar)
            Dim helper As New [Lib].ScrollBar.PanelScrollHelper(p, bar, True)
            Assert.True(bar.Visible)
            ' The panel and bar are siblings on the form, and the helper places the bar against
            ' the panel's right edge.
            Assert.Equal(p.Right - bar.Width, bar.Left)
            DragThumb(bar, bar.Height)
            ' The bar's Maximum equals the panel's largest scroll value, so a full drag brings the
            ' label into view.
            Assert.Equal(bar.Maximum, p.VerticalScroll.Value)
            Assert.True(content.Bottom <= p.ClientSize.Height)
            DragThumb(bar, 0)
            Assert.Equal(0, p.VerticalScroll.Value)
            ' The panel's own wheel handler scrolls it, and the helper copies the new position
            ' into bar.Value.
            p.GetType().GetMethod("OnMouseWheel", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(p, {New MouseEventArgs(MouseButtons.None, 0, 5, 5, -120)})
            Assert.True(p.VerticalScroll.Value > 0)
            Assert.Equal(p.VerticalScroll.Value, bar.Value)
            p.Controls.Remove(content)
            ' With the label gone nothing overflows, and the helper hides the bar.
            Assert.False(bar.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DataGridViewScrollHelper_BarReachesFirstAndLastRowAndFollowsTheGrid()
        Dim g As New GunaDataGridView With {.Size = New Size(200, 150)}
        g.Columns.Add("A", "A")
        For i = 1 To 30
            g.Rows.Add("row " & i)
        Next
        Dim bar As New GunaVScrollBar With {.ThumbColor = Color.Red, .Radius = 0}
        Using f = UI.Show(g, bar)
            Dim helper As New [Lib].ScrollBar.DataGridViewScrollHelper(g, bar, True)
            Assert.True(bar.Visible)
            DragThumb(bar, bar.Height)
            ' Here bar values are row indices: the full drag makes row 29, the last of 30, the
            ' first displayed.
            Assert.Equal(g.Rows.Count - 1, g.FirstDisplayedScrollingRowIndex)
            DragThumb(bar, 0)
            Assert.Equal(0, g.FirstDisplayedScrollingRowIndex)
            ' The grid scrolls (as by its wheel) and raises Scroll: the bar follows.
            g.FirstDisplayedScrollingRowIndex = 12
            g.GetType().GetMethod("OnScroll", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(g, {New ScrollEventArgs(ScrollEventType.SmallIncrement, 12)})
            Assert.Equal(12, bar.Value)
            ' A bar value on a hidden row at the top shows the first visible row after it.
            For i = 0 To 3
                g.Rows(i).Visible = False
            Next
            bar.Value = 2
            ' Rows 0 to 3 are hidden, so Value 2 falls on a hidden row and row 4 becomes the first
            ' displayed.
            Assert.Equal(4, g.FirstDisplayedScrollingRowIndex)
        End Using
    End Sub

    <Fact>
    Public Sub ListViewScrollHelper_BarValueBringsTheMatchingItemToTheTop()
        Dim lv As New ListView With {.View = View.Details, .Size = New Size(200, 100)}
        lv.Columns.Add("Item", 150)
        For i = 1 To 40
            lv.Items.Add("item " & i)
        Next
        Dim bar As New GunaVScrollBar With {.ThumbColor = Color.Red, .Radius = 0}
        Using f = UI.Show(lv, bar)
            Dim helper As New [Lib].ScrollBar.ListViewScrollHelper(lv, bar, True)
            Dim h As Integer = lv.GetItemRect(0).Height
            ' The ListView helper works in pixels: Maximum is item count × row height, and Value
            ' 10 × h puts item 10 on top.
            Assert.Equal(40 * h, bar.Maximum)
            bar.Value = 10 * h
            Assert.Equal(10, lv.TopItem.Index)
            DragThumb(bar, 0)
            Assert.Equal(0, lv.TopItem.Index)
            lv.GetType().GetMethod("OnMouseWheel", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lv, {New MouseEventArgs(MouseButtons.None, 0, 5, 5, -120)})
            Assert.True(lv.TopItem.Index > 0)
            ' After the wheel scrolls the list, the bar reports the top item's index times the row
            ' height.
            Assert.Equal(lv.TopItem.Index * h, bar.Value)
        End Using
    End Sub
End Class
