' Keeps a Guna vertical scroll bar in step with a ListView by treating the list's position as the
' top item's index times the height of the first item. The outer class only builds the inner
' synchronizer and forwards refresh requests to it. The synchronizer's constructor subscribes to
' the list's Resize and MouseWheel events and the bar's Scroll event, then refreshes once. Wheel
' moves push the list position into the bar, and bar scrolls set the list's TopItem from the bar
' value. Most methods swallow exceptions and fall back to 0 or leave things unchanged.
Imports System.Windows.Forms

Namespace [Lib].ScrollBar
    Public Class ListViewScrollHelper
        Private synchronizer As ScrollSynchronizer

        Public Sub New(listView As ListView, gunaVScrollBar As Guna.UI.WinForms.GunaVScrollBar, autoSizeAndLocationOfScrollBar As Boolean)
            synchronizer = New ScrollSynchronizer(listView, gunaVScrollBar, autoSizeAndLocationOfScrollBar)
        End Sub

        ''' <summary>
        ''' Call this after the items change, because no handler here reacts to items being added or
        ''' removed.
        ''' </summary>
        Public Sub UpdateScrollBar()
            synchronizer.RefreshScrollBar()
        End Sub

        Friend Class ScrollSynchronizer

            Private ownerListView As ListView
            Private scrollBar As Guna.UI.WinForms.GunaVScrollBar
            Private autoSizeAndLocationOfScrollBar As Boolean = True
            ''' <summary>
            ''' Set while a wheel move writes the bar value, so any Scroll event raised meanwhile
            ''' does not feed back into SetScrollPosition.
            ''' </summary>
            Private suppressScrollEvent As Boolean = False

            Public Sub New(list As ListView, vScrollBar As Guna.UI.WinForms.GunaVScrollBar, Optional autoSizeAndLocationOfScrollBar As Boolean = True)
                Me.ownerListView = list
                Me.scrollBar = vScrollBar
                Me.autoSizeAndLocationOfScrollBar = autoSizeAndLocationOfScrollBar

                AddHandler Me.ownerListView.Resize, AddressOf ListViewOnResize
                AddHandler Me.ownerListView.MouseWheel, AddressOf ListViewOnMouseWheel
                AddHandler Me.scrollBar.Scroll, AddressOf ScrollBarOnScroll

                ' The initial refresh sizes the bar and sets its range before any user input.
                RefreshScrollBar()
            End Sub

            Private Sub ListViewOnResize(sender As Object, e As EventArgs)
                RefreshScrollBar()
            End Sub

            Private Sub ListViewOnMouseWheel(sender As Object, e As EventArgs)
                suppressScrollEvent = True

                If Me.scrollBar IsNot Nothing Then
                    Try
                        ' For example, top item index 5 with a 17-pixel first item gives a bar
                        ' value of 85.
                        Me.scrollBar.Value = GetScrollValue()
                        Me.RefreshScrollBar()
                    Catch ex As Exception
                    End Try
                End If

                suppressScrollEvent = False
            End Sub

            Private Sub ScrollBarOnScroll(sender As Object, e As ScrollEventArgs)
                If Not suppressScrollEvent Then
                    Me.SetScrollPosition(Me.scrollBar.Value)
                End If
            End Sub

            ''' <summary>
            ''' The first item's height stands for every row. It returns 0 for an empty list or on
            ''' any exception.
            ''' </summary>
            Friend Function GetItemHeight() As Integer
                Try
                    If Me.ownerListView.Items IsNot Nothing Then
                        If Me.ownerListView.Items.Count > 0 Then
                            Return Me.ownerListView.GetItemRect(0).Height
                        End If
                    End If
                Catch ex As Exception
                End Try

                Return 0
            End Function

            Public Function GetScrollValue() As Integer
                Try
                    If Me.ownerListView.TopItem IsNot Nothing Then
                        Return Me.ownerListView.TopItem.Index * Me.GetItemHeight()
                    End If
                Catch ex As Exception
                End Try

                Return 0
            End Function

            ''' <summary>
            ''' For example, 20 items of 17 pixels give a maximum of 340.
            ''' </summary>
            Friend Function GetScrollMaximum() As Integer
                Try
                    If Me.ownerListView.Items IsNot Nothing Then
                        If Me.ownerListView.Items.Count > 0 Then
                            Return Me.GetItemHeight() * Me.ownerListView.Items.Count
                        End If
                    End If
                Catch ex As Exception
                End Try

                Return 0
            End Function

            Public Sub SetScrollPosition(scrollbarValue As Integer)
                Try
                    If Me.ownerListView.Items IsNot Nothing Then
                        If Me.ownerListView.Items.Count > 0 Then
                            Dim averageItemHeight As Integer = Me.GetItemHeight()

                            ' A value of 0 pins the first item, and values at or past the maximum
                            ' pin the last. Anything else is divided by the row height and rounded
                            ' half away from zero: 93/17 ≈ 5.47 selects item 5, and 94/17 ≈ 5.53
                            ' selects item 6. Math.Min keeps the index in range.
                            If scrollbarValue = 0 Then
                                Me.ownerListView.TopItem = Me.ownerListView.Items(0)
                            ElseIf scrollbarValue >= averageItemHeight * Me.ownerListView.Items.Count Then
                                Me.ownerListView.TopItem = Me.ownerListView.Items(Me.ownerListView.Items.Count - 1)
                            Else
                                Dim itemIndex As Integer = CInt(System.Math.Round(CDbl(scrollbarValue) / CDbl(averageItemHeight), 0, MidpointRounding.AwayFromZero))
                                Me.ownerListView.TopItem = Me.ownerListView.Items(Math.Min(itemIndex, Me.ownerListView.Items.Count - 1))
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Sub

            ''' <summary>
            ''' Returns one and a half times the first item's full-bounds height. For example, 17 +
            ''' 8.5 = 25.5, which CInt rounds to even, giving 26. It has no Try of its own and
            ''' relies on RefreshScrollBar's.
            ''' </summary>
            Private Function ReturnFullyVisibleTopPartialVisibleItemHeight() As Integer
                If Me.ownerListView.Items.Count > 0 Then

                    Dim firstVisibleRectHeight As Double = Me.ownerListView.Items(0).GetBounds(ItemBoundsPortion.Entire).Height
                    Return CInt(firstVisibleRectHeight + Me.ownerListView.Items(0).GetBounds(ItemBoundsPortion.Entire).Height / 2)
                End If

                Return 0
            End Function

            Public Sub RefreshScrollBar()
                Try
                    If Me.scrollBar IsNot Nothing Then
                        If Me.autoSizeAndLocationOfScrollBar Then
                            Me.scrollBar.Height = Me.ownerListView.Height
                            ' Matches the list's height and places the bar over the list's
                            ' rightmost strip, inside the list's bounds. BringToFront then draws
                            ' it above the list.
                            Me.scrollBar.Location = New Point(Me.ownerListView.Location.X + (Me.ownerListView.Width - Me.scrollBar.Width), Me.ownerListView.Location.Y)

                            Me.scrollBar.BringToFront()
                        End If

                        If Me.ownerListView.Items.Count > 0 Then
                            Me.scrollBar.Maximum = Me.GetScrollMaximum()
                            ' The thumb is height × height / maximum, with a floor of 30. The
                            ' *100/100 cancels out. For example, height 170 and maximum 340 give
                            ' 85.
                            Me.scrollBar.ThumbSize = CInt(System.Math.Max(30, Me.scrollBar.Height * (Me.scrollBar.Height / Me.GetScrollMaximum() * 100 / 100)))
                            ' Each small step is at least 18 pixels, or the system arrow height if
                            ' that is larger.
                            Me.scrollBar.SmallChange = System.Math.Max(18, SystemInformation.VerticalScrollBarArrowHeight)

                            ' For example, 340 + 26 ≥ 170 enables the bar, while three 17-pixel
                            ' items give 51 + 26 = 77, which leaves a 170-pixel list's bar
                            ' disabled.
                            If Me.GetScrollMaximum() + Me.ReturnFullyVisibleTopPartialVisibleItemHeight() >= Me.ownerListView.Height Then
                                Me.scrollBar.Enabled = True
                            Else
                                Me.scrollBar.Enabled = False
                            End If
                        Else
                            ' An empty list always disables the bar.
                            Me.scrollBar.Enabled = False
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Sub
        End Class
    End Class
End Namespace
