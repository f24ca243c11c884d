' Keeps a Guna custom scroll bar in step with a DataGridView, with one helper class per direction.
' Each constructor of the outer class builds either the vertical or the horizontal helper, and
' UpdateScrollBar refreshes whichever one was built. Each helper finds the grid's built-in scroll
' bars among its child controls, lays the custom bar over them, copies range and position from the
' grid when grid events fire, and moves the grid when the custom bar is scrolled. A counter that
' is raised while the bar is being written keeps those writes from feeding back into grid
' scrolling.
Imports System.ComponentModel
Imports Guna.UI.WinForms


Namespace [Lib].ScrollBar

    Public Class DataGridViewScrollHelper

        ''' <summary>
        ''' Only the constructor that ran sets one of these two helpers; the other stays Nothing,
        ''' which is why UpdateScrollBar checks both.
        ''' </summary>
        Private HScroll As HorizontalScrollBarHelper
        Private VScroll As VerticalScrollBarHelper

        Sub New(dataGridView As DataGridView, gunaVScrollBar As GunaVScrollBar, autoSizeAndLocationOfScrollBar As Boolean)
            VScroll = New VerticalScrollBarHelper(dataGridView, gunaVScrollBar, autoSizeAndLocationOfScrollBar)
        End Sub

        Sub New(dataGridView As DataGridView, gunaHScrollBar As GunaHScrollBar, autoSizeAndLocationOfScrollBar As Boolean)
            HScroll = New HorizontalScrollBarHelper(dataGridView, gunaHScrollBar, autoSizeAndLocationOfScrollBar)
        End Sub

        Public Sub UpdateScrollBar()
            If HScroll IsNot Nothing Then
                HScroll.RefreshScrollBar()
            End If

            If VScroll IsNot Nothing Then
                VScroll.RefreshScrollBar()
            End If
        End Sub


        ''' <summary>
        ''' Maps the vertical custom bar onto row indexes, so one bar unit is one row rather than
        ''' one pixel.
        ''' </summary>
        Friend Class VerticalScrollBarHelper


            Sub New(ByVal gridView As DataGridView, ByVal scrollBarControl As GunaVScrollBar, Optional ByVal autoSizeAndLocationOfScrollBar As Boolean = True)
                customScrollBar = scrollBarControl
                grid = gridView
                setScrollBarSizeAndLocation = autoSizeAndLocationOfScrollBar

                ' The type match is exact, so subclasses of VScrollBar or HScrollBar are not
                ' picked up. A field with no match stays Nothing.
                For Each o As Object In grid.Controls
                    If o.GetType() Is GetType(VScrollBar) Then
                        vertScrollBar = DirectCast(o, VScrollBar)
                    End If

                    If o.GetType() Is GetType(HScrollBar) Then
                        horzScrollBar = DirectCast(o, HScrollBar)
                    End If
                Next


                ' Row additions, user deletions, grid scrolls and rebinding all resync the custom
                ' bar from the grid.
                AddHandler grid.RowsAdded, AddressOf dataGridView_RowsAdded

                AddHandler grid.UserDeletedRow, AddressOf dataGridView_UserDeletedRow

                AddHandler grid.Scroll, AddressOf dataGridView_Scroll
                AddHandler grid.DataSourceChanged, AddressOf dataGridView_DataSourceChanged

                AddHandler customScrollBar.Scroll, AddressOf customScrollBar_Scroll
                RefreshScrollBar()
            End Sub

            ''' <summary>
            ''' Refresh failures are swallowed here, so a grid scroll never throws out of this
            ''' handler.
            ''' </summary>
            Private Sub dataGridView_Scroll(ByVal o As Object, ByVal e As EventArgs)
                ' Set so the Scroll handler ignores events raised while this refresh rewrites
                ' Value.
                isGridScroll = True
                If customScrollBar IsNot Nothing Then
                    Try
                        RefreshScrollBar()
                    Catch ex As Exception
                    End Try
                End If

                isGridScroll = False
            End Sub

            Private Sub dataGridView_UserDeletedRow(ByVal o As Object, ByVal e As DataGridViewRowEventArgs)
                RefreshScrollBar()
            End Sub

            Private Sub dataGridView_RowsAdded(ByVal o As Object, ByVal e As DataGridViewRowsAddedEventArgs)
                RefreshScrollBar()
            End Sub

            Private Sub customScrollBar_Scroll(ByVal o As Object, ByVal e As ScrollEventArgs)
                ' The counter is above zero while RefreshScrollBar writes the bar's properties,
                ' and the flag is set while a grid scroll refreshes it. Any Scroll event raised then does
                ' not move the grid back.
                If Not isGridScroll AndAlso Not disableScrollUpdate > 0 Then
                    Try
                        Dim rowIndex As Integer
                        If customScrollBar.Value >= 0 Then
                            If customScrollBar.Value < grid.Rows.Count Then
                                ' The bar value is the row index: value 0 gives row 0.
                                rowIndex = customScrollBar.Value

                                ' Clamps to the last row.
                                If rowIndex >= grid.Rows.Count Then
                                    rowIndex = grid.Rows.Count - 1
                                Else
                                    rowIndex = customScrollBar.Value
                                End If

                            Else
                                ' A value at or past the row count maps one row back. For example,
                                ' with 50 rows the Maximum is 50, so dragging to the end gives row
                                ' 49.
                                rowIndex = customScrollBar.Value - 1
                            End If
                        Else
                            ' A negative value gives a negative index, which makes the Rows lookup
                            ' throw, and the catch then falls back to row 0.
                            rowIndex = customScrollBar.Value - 1
                        End If

                        ' The grid cannot make a hidden row the first displayed row, so this walks
                        ' back to a visible one. At row 0 it goes on to the first visible row after it.
                        While Not grid.Rows(rowIndex).Visible
                            If rowIndex < 1 Then
                                rowIndex = grid.Rows.GetNextRow(rowIndex, DataGridViewElementStates.Visible)
                            Else
                                rowIndex -= 1
                            End If
                        End While

                        ' If the grid raises its Scroll event in response, dataGridView_Scroll
                        ' rewrites the bar from the row that the grid actually shows.
                        grid.FirstDisplayedScrollingRowIndex = rowIndex
                    Catch ex As Exception
                        ' Any failure in the mapping or the assignment resets the view to the top
                        ' row.
                        grid.FirstDisplayedScrollingRowIndex = 0
                    End Try
                End If
            End Sub
            ''' <summary>
            ''' This is a counter rather than a flag, so nested refreshes keep the Scroll handler
            ''' disabled until the outermost one finishes.
            ''' </summary>
            Private Sub incrementDisableScrollUpdate()
                disableScrollUpdate = disableScrollUpdate + 1
            End Sub

            ''' <summary>
            ''' The counter never goes below zero, even if decrement calls outnumber increment
            ''' calls.
            ''' </summary>
            Private Sub decrementDisableScrollUpdate()
                If disableScrollUpdate > 0 Then
                    disableScrollUpdate = disableScrollUpdate - 1
                End If
            End Sub

            ''' <summary>
            ''' Writes the layout first and then the range and position. The counter is raised for
            ''' the whole step, so Scroll events caused by these writes are ignored.
            ''' </summary>
            Public Sub RefreshScrollBar()
                If grid IsNot Nothing Then

                    Try
                        incrementDisableScrollUpdate()
                        Try
                            ' Layout errors, such as a built-in bar that was never found, are
                            ' caught here, so the range and position below are still written.
                            If setScrollBarSizeAndLocation Then
                                If horzScrollBar.Visible Then
                                    ' OffsetY is set only when the horizontal bar shows; the
                                    ' height is the grid height either way.
                                    customScrollBar.OffsetY = Math.Max(18, SystemInformation.HorizontalScrollBarHeight)
                                    customScrollBar.Height = grid.Height
                                Else
                                    customScrollBar.Height = grid.Height
                                End If
                                customScrollBar.Width = Math.Max(18, SystemInformation.VerticalScrollBarWidth)

                                ' The bar sits flush with the grid's right edge in the parent's
                                ' coordinates, and the anchors keep it there when the grid is
                                ' resized.
                                customScrollBar.Location = New Point(grid.Location.X + (grid.Width - customScrollBar.Width), grid.Location.Y)
                                customScrollBar.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
                                customScrollBar.BringToFront()

                            End If
                        Catch ex As Exception
                        End Try

                        Dim rowsShown As Integer = DisplayedRowCount()
                        ' The Maximum is set before the Value, so a first-displayed row index up
                        ' to the row count falls inside the range.
                        customScrollBar.Maximum = grid.RowCount
                        customScrollBar.Minimum = 0
                        customScrollBar.SmallChange = 1
                        ' A page is one row less than the number of rows shown, counting partly
                        ' shown rows. For example, 10 rows shown gives a LargeChange of 9, and 0
                        ' or 1 rows shown gives 1.
                        customScrollBar.LargeChange = Math.Max(1, rowsShown - 1)
                        customScrollBar.Value = grid.FirstDisplayedScrollingRowIndex
                        ' The custom bar is shown exactly when the grid's own vertical bar is.
                        customScrollBar.Visible = vertScrollBar.Visible

                    Finally
                        ' This runs even when a write throws, so the counter cannot stay raised
                        ' and shut out the custom bar's Scroll handler.
                        decrementDisableScrollUpdate()
                    End Try
                End If
            End Sub

            Private Function DisplayedRowCount() As Integer
                Return grid.DisplayedRowCount(True)
            End Function


            Private Function DisplayedColumnCount() As Integer
                Return grid.DisplayedColumnCount(True)
            End Function

            Private Function HasVerticalScrollBar() As Boolean
                Dim result As Boolean = False
                ' Counts the column header as one row. For example, 20 rows with a visible header
                ' and 15 rows shown gives 15 < 21, which is True.
                If grid.DisplayedRowCount(True) < grid.RowCount + If(grid.ColumnHeadersVisible, 1, 0) Then
                    result = True
                End If
                Return result
            End Function

            Private Function HasHorizontalScrollBar() As Boolean
                Dim result As Boolean = False
                Dim displayed As Integer = grid.DisplayedColumnCount(True)
                Dim total As Integer = grid.ColumnCount
                ' Counts the row header as one column, in the same way as the vertical check
                ' counts the column header.
                If displayed < total + If(grid.RowHeadersVisible, 1, 0) Then
                    result = True
                End If
                Return result
            End Function

            Private Sub dataGridView_DataSourceChanged(ByVal sender As Object, ByVal e As EventArgs)
                RefreshScrollBar()
            End Sub

            Private Sub dataSource_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
                RefreshScrollBar()
            End Sub

            ''' <summary>
            ''' When False, RefreshScrollBar leaves the bar's size, position and anchors to the
            ''' caller.
            ''' </summary>
            Private setScrollBarSizeAndLocation As Boolean = True
            ''' <summary>
            ''' True only while dataGridView_Scroll runs, so that the bar's Value writes are not
            ''' turned back into grid scrolling.
            ''' </summary>
            Private isGridScroll As Boolean = False
            Private customScrollBar As Guna.UI.WinForms.GunaVScrollBar
            Private grid As DataGridView
            ''' <summary>
            ''' Above zero while RefreshScrollBar is writing the bar's properties;
            ''' customScrollBar_Scroll does nothing while it is above zero.
            ''' </summary>
            Private disableScrollUpdate As Integer
            Private vertScrollBar As VScrollBar
            Private horzScrollBar As HScrollBar
        End Class

        ''' <summary>
        ''' Maps the horizontal custom bar onto the grid's pixel scroll offset by reusing the
        ''' built-in horizontal bar's range.
        ''' </summary>
        Friend Class HorizontalScrollBarHelper


            Sub New(ByVal gridView As DataGridView, ByVal scrollBarControl As Guna.UI.WinForms.GunaHScrollBar, Optional ByVal autoSizeAndLocationOfScrollBar As Boolean = True)
                customScrollBar = scrollBarControl
                grid = gridView
                setScrollBarSizeAndLocation = autoSizeAndLocationOfScrollBar

                For Each o As Object In grid.Controls
                    If o.GetType() Is GetType(VScrollBar) Then
                        vertScrollBar = DirectCast(o, VScrollBar)
                    End If

                    If o.GetType() Is GetType(HScrollBar) Then
                        horzScrollBar = DirectCast(o, HScrollBar)
                    End If
                Next


                AddHandler grid.RowsAdded, AddressOf dataGridView_RowsAdded

                AddHandler grid.UserDeletedRow, AddressOf dataGridView_UserDeletedRow

                ' The grid's Scroll event is not subscribed to here, so scrolling done by the grid
                ' itself reaches this bar only through these events or through UpdateScrollBar.
                AddHandler grid.DataSourceChanged, AddressOf dataGridView_DataSourceChanged

                AddHandler customScrollBar.Scroll, AddressOf customScrollBar_Scroll
                RefreshScrollBar()
            End Sub


            Private Sub dataGridView_UserDeletedRow(ByVal o As Object, ByVal e As DataGridViewRowEventArgs)
                RefreshScrollBar()
            End Sub

            Private Sub dataGridView_RowsAdded(ByVal o As Object, ByVal e As DataGridViewRowsAddedEventArgs)
                RefreshScrollBar()
            End Sub

            Private Sub customScrollBar_Scroll(ByVal o As Object, ByVal e As ScrollEventArgs)
                ' There is no grid-scroll flag in this class; only the refresh counter blocks
                ' feedback.
                If Not disableScrollUpdate > 0 Then
                    Try
                        ' The range was copied from the built-in bar, so the value is already a
                        ' pixel offset that both the built-in bar and the grid accept. Failures
                        ' are swallowed.
                        horzScrollBar.Value = customScrollBar.Value
                        grid.HorizontalScrollingOffset = customScrollBar.Value
                    Catch ex As Exception
                    End Try
                End If
            End Sub

            Private Sub incrementDisableScrollUpdate()
                disableScrollUpdate = disableScrollUpdate + 1
            End Sub

            Private Sub decrementDisableScrollUpdate()
                If disableScrollUpdate > 0 Then
                    disableScrollUpdate = disableScrollUpdate - 1
                End If
            End Sub

            Public Sub RefreshScrollBar()
                If grid IsNot Nothing Then

                    Try
                        incrementDisableScrollUpdate()
                        Try
                            If setScrollBarSizeAndLocation Then
                                If vertScrollBar.Visible Then
                                    ' Leaves room for the vertical bar when it shows, so the two
                                    ' bars do not overlap in the corner.
                                    customScrollBar.Width = grid.Width - Math.Max(18, SystemInformation.VerticalScrollBarWidth)
                                Else
                                    customScrollBar.Width = grid.Width
                                End If
                                customScrollBar.Height = Math.Max(18, SystemInformation.HorizontalScrollBarHeight)

                                ' The height used here is the built-in bar's height, not the
                                ' custom bar's, and the bar is placed against the grid's bottom
                                ' edge.
                                customScrollBar.Location = New Point(grid.Location.X, grid.Location.Y + (grid.Height - horzScrollBar.Height))
                                customScrollBar.BringToFront()

                            End If
                        Catch ex As Exception
                        End Try

                        ' Copies the built-in bar's range unchanged, so both bars share the same
                        ' units and limits.
                        customScrollBar.Maximum = Me.horzScrollBar.Maximum
                        customScrollBar.Minimum = Me.horzScrollBar.Minimum
                        customScrollBar.SmallChange = Me.horzScrollBar.SmallChange
                        customScrollBar.LargeChange = Me.horzScrollBar.LargeChange
                        customScrollBar.Visible = horzScrollBar.Visible
                        ' Value is written after the range is copied from the built-in bar, so it
                        ' falls within the new Minimum and Maximum.
                        customScrollBar.Value = Me.horzScrollBar.Value

                    Finally
                        decrementDisableScrollUpdate()
                    End Try
                End If
            End Sub

            Private Function DisplayedRowCount() As Integer
                Return grid.DisplayedRowCount(True)
            End Function

            Private Function DisplayedColumnCount() As Integer
                Return grid.DisplayedColumnCount(True)
            End Function

            Private Function HasVerticalScrollBar() As Boolean
                Dim result As Boolean = False
                If grid.DisplayedRowCount(True) < grid.RowCount + If(grid.ColumnHeadersVisible, 1, 0) Then
                    result = True
                End If
                Return result
            End Function

            Private Function HasHorizontalScrollBar() As Boolean
                Dim result As Boolean = False
                Dim displayed As Integer = grid.DisplayedColumnCount(True)
                Dim total As Integer = grid.ColumnCount
                If displayed < total + If(grid.RowHeadersVisible, 1, 0) Then
                    result = True
                End If
                Return result
            End Function

            Private Sub dataGridView_DataSourceChanged(ByVal sender As Object, ByVal e As EventArgs)
                RefreshScrollBar()
            End Sub

            Private Sub dataSource_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
                RefreshScrollBar()
            End Sub


            Private setScrollBarSizeAndLocation As Boolean = True

            Private customScrollBar As Guna.UI.WinForms.GunaHScrollBar
            Private grid As DataGridView
            Private disableScrollUpdate As Integer
            Private horzScrollBar As HScrollBar
            Private vertScrollBar As VScrollBar
        End Class
    End Class
End Namespace
