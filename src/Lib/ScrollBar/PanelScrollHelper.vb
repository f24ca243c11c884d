' Keeps a Guna scroll bar in step with a WinForms panel's own auto-scroll state, so the styled bar
' can take the place of the panel's built-in one. A PanelScrollHelper is built with either a
' vertical or a horizontal bar and creates only the matching nested helper. UpdateScrollBar
' forwards to whichever helper exists. Each nested helper hooks the bar's Scroll event and the
' panel's visibility and child-control events, then copies range, step sizes, value and visibility
' from the panel's scroll properties into the bar. Scrolling the bar writes its value back into
' the panel.
Imports System.Windows.Forms
Imports Guna.UI.WinForms

Namespace [Lib].ScrollBar

Public Class PanelScrollHelper

    Dim helperH As HScrollBarPanelHelper
    Dim helperV As VScrollBarPanelHelper

    ''' <summary>
    ''' This overload is picked when a vertical bar is passed; helperH stays Nothing, so
    ''' UpdateScrollBar refreshes only the vertical helper.
    ''' </summary>
    Public Sub New(panel As Panel, gunaVScrollBar As GunaVScrollBar, autoSizeAndLocationOfScrollBar As Boolean)
        helperV = New VScrollBarPanelHelper(panel, gunaVScrollBar, autoSizeAndLocationOfScrollBar)
    End Sub

    ''' <summary>
    ''' This overload is picked for a horizontal bar; helperV stays Nothing.
    ''' </summary>
    Public Sub New(panel As Panel, gunaHScrollBar As GunaHScrollBar, autoSizeAndLocationOfScrollBar As Boolean)
        helperH = New HScrollBarPanelHelper(panel, gunaHScrollBar, autoSizeAndLocationOfScrollBar)
    End Sub

    ''' <summary>
    ''' Call this after panel changes the helpers do not listen for, such as a resize. They refresh
    ''' themselves only on visibility and child-control changes, and on the wheel for the vertical
    ''' bar.
    ''' </summary>
    Public Sub UpdateScrollBar()
        If (helperH IsNot Nothing) Then
            helperH.updateScrollBar()
        End If
        If (helperV IsNot Nothing) Then
            helperV.updateScrollBar()
        End If
    End Sub


    Public Class VScrollBarPanelHelper
        Dim gunaVScrollBar As Guna.UI.WinForms.GunaVScrollBar
        Dim panel As Panel
        Dim autoSizeAndLocation As Boolean = True
        ''' <summary>
        ''' While True, scrollBar_Scroll does not write the bar's value back to the panel, so during a
        ''' wheel scroll the bar follows the panel and not the reverse.
        ''' </summary>
        Dim isWheelScroll As Boolean = False

        ''' <summary>
        ''' AutoScroll is forced on so the panel computes the VerticalScroll Maximum, LargeChange
        ''' and Visible values that updateScrollBar copies. The final updateScrollBar call syncs the
        ''' bar before any event fires.
        ''' </summary>
        Public Sub New(panel As Panel, gunaVScrollBar As Guna.UI.WinForms.GunaVScrollBar, Optional autoSizeAndLocation As Boolean = True)
            Me.panel = panel
            Me.gunaVScrollBar = gunaVScrollBar
            Me.autoSizeAndLocation = autoSizeAndLocation

            panel.AutoSizeMode = AutoSizeMode.GrowAndShrink
            panel.AutoScroll = True
            AddHandler gunaVScrollBar.Scroll, AddressOf scrollBar_Scroll
            AddHandler panel.MouseWheel, AddressOf panel_MouseWheel
            AddHandler panel.VisibleChanged, AddressOf panel_VisibleChanged
            AddHandler panel.ControlAdded, AddressOf panel_ControlAdded
            AddHandler panel.ControlRemoved, AddressOf panel_ControlRemoved

            updateScrollBar()
        End Sub

        Private Sub panel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            updateScrollBar()
        End Sub

        Private Sub panel_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
            updateScrollBar()
        End Sub

        Private Sub panel_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
            updateScrollBar()
        End Sub

        ''' <summary>
        ''' The panel has already scrolled natively, so its VerticalScroll.Value is copied into the
        ''' bar. Any exception from the copy or the refresh is discarded, and the flag is cleared
        ''' afterwards either way.
        ''' </summary>
        Private Sub panel_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            isWheelScroll = True
            If (gunaVScrollBar IsNot Nothing) Then
                Try
                    gunaVScrollBar.Value = panel.VerticalScroll.Value
                    updateScrollBar()
                Catch ex As Exception
                End Try
            End If
            isWheelScroll = False
        End Sub

        ''' <summary>
        ''' Assigning VerticalScroll.Value moves the panel's children to match the bar's position.
        ''' </summary>
        Private Sub scrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
            If Not isWheelScroll Then
                panel.VerticalScroll.Value = gunaVScrollBar.Value
            End If
        End Sub

        Sub updateScrollBar()
            ' Any exception while syncing is discarded, leaving the bar with whatever properties
            ' were set before it.
            Try
                If (gunaVScrollBar IsNot Nothing) Then

                    ' The bar is sized to the panel's full height and placed over the panel's
                    ' right edge. Its width is 18 pixels or the system scroll bar width, whichever
                    ' is larger. For example, a panel at (10,20) that is 300 wide with an 18-pixel
                    ' bar puts the bar at (10+300-18, 20) = (292,20).
                    If (autoSizeAndLocation) Then
                        ' OffsetY is set only when the panel's horizontal bar shows; otherwise it
                        ' is left unchanged.
                        If (panel.HorizontalScroll.Visible) Then
                            gunaVScrollBar.OffsetY = Math.Max(18, SystemInformation.HorizontalScrollBarHeight)
                            gunaVScrollBar.Height = panel.Height
                        Else
                            gunaVScrollBar.Height = panel.Height
                        End If
                        gunaVScrollBar.Height = panel.Height
                        gunaVScrollBar.Width = Math.Max(18, SystemInformation.VerticalScrollBarWidth)

                        gunaVScrollBar.Location = New Point(panel.Location.X + (panel.Width - gunaVScrollBar.Width), panel.Location.Y)
                        gunaVScrollBar.BringToFront()
                    End If

                    ' Range and step sizes are copied before Value, so Value is applied against
                    ' the panel's current range rather than the previous one.
                    gunaVScrollBar.Maximum = panel.VerticalScroll.Maximum
                    gunaVScrollBar.Minimum = panel.VerticalScroll.Minimum
                    gunaVScrollBar.LargeChange = panel.VerticalScroll.LargeChange
                    gunaVScrollBar.SmallChange = panel.VerticalScroll.SmallChange

                    gunaVScrollBar.Value = panel.VerticalScroll.Value
                    ' The bar is shown only while the panel itself would show a vertical scroll
                    ' bar.
                    gunaVScrollBar.Visible = panel.VerticalScroll.Visible
                End If

            Catch ex As Exception
            End Try
        End Sub

    End Class

    Public Class HScrollBarPanelHelper
        Dim gunaHScrollBar As Guna.UI.WinForms.GunaHScrollBar
        Dim panel As Panel
        Dim autoSizeAndLocation As Boolean = True

        ''' <summary>
        ''' The setup matches the vertical helper, but there is no MouseWheel hook.
        ''' </summary>
        Public Sub New(panel As Panel, gunaHScrollBar As Guna.UI.WinForms.GunaHScrollBar, Optional autoSizeAndLocation As Boolean = True)
            Me.panel = panel
            Me.gunaHScrollBar = gunaHScrollBar
            Me.autoSizeAndLocation = autoSizeAndLocation

            panel.AutoSizeMode = AutoSizeMode.GrowAndShrink
            panel.AutoScroll = True
            AddHandler gunaHScrollBar.Scroll, AddressOf scrollBar_Scroll
            AddHandler panel.ControlAdded, AddressOf panel_ControlAdded
            AddHandler panel.ControlRemoved, AddressOf panel_ControlRemoved
            AddHandler panel.VisibleChanged, AddressOf panel_VisibleChanged

            updateScrollBar()
        End Sub

        Private Sub panel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            updateScrollBar()
        End Sub

        Private Sub panel_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
            updateScrollBar()
        End Sub

        Private Sub panel_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
            updateScrollBar()
        End Sub

        ''' <summary>
        ''' There is no wheel handler or guard flag here, so every bar scroll writes straight into
        ''' the panel.
        ''' </summary>
        Private Sub scrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
            panel.HorizontalScroll.Value = gunaHScrollBar.Value
        End Sub

        Sub updateScrollBar()
            Try
                If (gunaHScrollBar IsNot Nothing) Then

                    ' The bar spans the bottom edge and leaves room at the right when the vertical
                    ' bar shows. For example, a panel 300 wide with an 18-pixel vertical bar gets
                    ' a width of 282. With the panel at y=20 and 200 high, an 18-high bar sits at
                    ' y = 20+200-18 = 202.
                    If (autoSizeAndLocation) Then
                        If (panel.VerticalScroll.Visible) Then
                            gunaHScrollBar.Width = panel.Width - Math.Max(18, SystemInformation.VerticalScrollBarWidth)
                        Else
                            gunaHScrollBar.Width = panel.Width
                        End If
                        gunaHScrollBar.Height = Math.Max(18, SystemInformation.HorizontalScrollBarHeight)
                        gunaHScrollBar.Location = New Point(panel.Location.X, panel.Location.Y + panel.Height - gunaHScrollBar.Height)
                        gunaHScrollBar.BringToFront()
                    End If

                    ' As in the vertical helper, range and steps are set before Value so the value
                    ' is applied within the panel's current limits.
                    gunaHScrollBar.Maximum = panel.HorizontalScroll.Maximum
                    gunaHScrollBar.Minimum = panel.HorizontalScroll.Minimum
                    gunaHScrollBar.LargeChange = panel.HorizontalScroll.LargeChange
                    gunaHScrollBar.SmallChange = panel.HorizontalScroll.SmallChange
                    gunaHScrollBar.Value = panel.HorizontalScroll.Value

                    gunaHScrollBar.Visible = panel.HorizontalScroll.Visible
                End If
            Catch ex As Exception
            End Try
        End Sub

    End Class

End Class
End Namespace
