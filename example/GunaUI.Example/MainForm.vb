Namespace Example
    Public Module Program
        ''' <summary>
        ''' Visual styles have to be enabled before the first control is created, which is why this
        ''' call comes before New MainForm builds every control in its constructor.
        ''' </summary>
        Public Sub Main()
            Application.EnableVisualStyles()
            Application.Run(New MainForm())
        End Sub
    End Module

    ''' <summary>
    ''' One control of each kind of the library, each in a captioned cell, so a person can use it.
    ''' </summary>
    Public Class MainForm
        Inherits Form

        ''' <summary>
        ''' Every cell made by Add goes into this panel. AutoScroll lets the cells that flow past
        ''' the bottom of the 1260 × 840 client area be scrolled to.
        ''' </summary>
        Private ReadOnly cells As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
        ''' <summary>
        ''' Each event handler in the form writes to this one label through Say.
        ''' </summary>
        Private ReadOnly status As New Label With {.Dock = DockStyle.Bottom, .Height = 20, .Text = "Ready"}

        ''' <summary>
        ''' Adds the control under a caption.
        ''' </summary>
        Private Sub Add(caption As String, ParamArray controls As Control())
            ' Each cell stacks its caption above its controls. WrapContents False keeps them in a
            ' single column instead of starting a second one. AutoSize lets the cell grow to fit
            ' them, and the 6 px margin spaces the cells apart in the outer flow.
            Dim cell As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .WrapContents = False, .Margin = New Padding(6)}
            cell.Controls.Add(New Label With {.Text = caption, .AutoSize = True})
            ' Controls are added under the caption in the order given. Because the parameter is a
            ' ParamArray, a cell can also hold several controls, or none and show only its
            ' caption.
            cell.Controls.AddRange(controls)
            cells.Controls.Add(cell)
        End Sub

        ''' <summary>
        ''' A box holding a scrollable control and the bar that its scroll helper places beside it.
        ''' </summary>
        Private Shared Function Beside(host As Control, bar As GunaVScrollBar) As Panel
            ' The box is exactly the host's size and keeps no room of its own for the bar. Placing
            ' the bar is left to the scroll helper that the Shown handler creates.
            Dim box As New Panel With {.Size = host.Size, .Margin = New Padding(0, 3, 0, 3)}
            box.Controls.Add(host)
            box.Controls.Add(bar)
            Return box
        End Function

        ''' <summary>
        ''' Each call overwrites the last message, so only the most recent event stays visible.
        ''' </summary>
        Private Sub Say(text As String)
            status.Text = text
        End Sub

        ''' <summary>
        ''' A small picture for the image controls: a filled circle in the colour.
        ''' </summary>
        Private Shared Function Dot(c As Color, Optional size As Integer = 32) As Bitmap
            ' A new Bitmap starts fully transparent, so only the circle is painted. It is inset 2
            ' px on every side: for size 32 the ellipse is drawn at (2, 2) with a size of 28 × 28.
            ' The Graphics and brush are disposed here, and the returned bitmap belongs to the
            ' caller.
            Dim b As New Bitmap(size, size)
            Using g = Graphics.FromImage(b), br As New SolidBrush(c)
                g.FillEllipse(br, 2, 2, size - 4, size - 4)
            End Using
            Return b
        End Function

        ''' <summary>
        ''' A modal dialog whose OK and Cancel are library buttons with a DialogResult.
        ''' </summary>
        Private Function AskInDialog() As DialogResult
            ' Using disposes the dialog once ShowDialog returns. Passing Me makes the main form
            ' its owner, which is what CenterParent centres it on.
            Using d As New Form With {.Text = "Dialog", .Size = New Size(320, 140), .StartPosition = FormStartPosition.CenterParent}
                Dim ok As New GunaButton With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(20, 40), .Size = New Size(120, 36), .Image = Nothing, .TextAlign = HorizontalAlignment.Center}
                Dim cancel As New GunaGradientButton With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(160, 40), .Size = New Size(120, 36), .Image = Nothing, .TextAlign = HorizontalAlignment.Center}
                d.Controls.AddRange({ok, cancel})
                ' AcceptButton and CancelButton are typed as IButtonControl, so both library
                ' buttons implement that interface. Enter and Esc are routed to them.
                d.AcceptButton = ok
                d.CancelButton = cancel
                ' The value returned here is what the Dialog button's handler writes to the status
                ' line, for example "Dialog closed with OK".
                Return d.ShowDialog(Me)
            End Using
        End Function

        ''' <summary>
        ''' A small window made borderless by GunaResize, rounded by GunaElipse, dragged by its header
        ''' (GunaDragControl), sized by a GunaResizeControl grip and shown by GunaAnimateWindow.
        ''' </summary>
        Private Sub ShowBorderless()
            ' The window is 300 × 180, so the grip at (278, 158) sits 22 px in from the right and
            ' bottom edges. The header uses the same height and colour as the main form's bar.
            Dim w As New Form With {.Size = New Size(300, 180), .StartPosition = FormStartPosition.CenterParent, .BackColor = Color.White}
            Dim header As New Panel With {.Dock = DockStyle.Top, .Height = 29, .BackColor = Color.FromArgb(100, 88, 255)}
            header.Controls.Add(New GunaControlBox With {.Dock = DockStyle.Right, .BackColor = header.BackColor, .OnHoverBackColor = Color.Crimson})
            w.Controls.Add(header)
            w.Controls.Add(New GunaResizeControl With {.TargetControl = w, .Location = New Point(278, 158), .ForeColor = Color.Gray})
            ' Each component is linked to its window only through its Target property. Nothing
            ' else here keeps a reference to these locals.
            Dim drag As New GunaDragControl With {.TargetControl = header}
            Dim resize As New GunaResize With {.TargetForm = w}
            Dim round As New GunaElipse With {.TargetControl = w, .Radius = 8}
            Dim animate As New GunaAnimateWindow With {.TargetControl = w, .AnimationType = GunaAnimateWindow.AnimateWindowType.AW_BLEND, .Interval = 200}
            ' AnimateWindow shows a window that is not yet visible: it starts as the window loads.
            AddHandler w.Load, Sub() animate.Start()
            ' Load is raised during the first Show, so the handler that starts the animation has
            ' to be attached before this call.
            w.Show(Me)
        End Sub

        Public Sub New()
            Text = "Library example"
            ClientSize = New Size(1260, 840)
            ' Shown is raised once, after the form is first displayed. Only then is the form
            ' passed to ShadowForm.
            AddHandler Shown, Sub() [Lib].GraphicsHelper.ShadowForm(Me)
            ' Docked controls are laid out from the back of the z-order. Cells is added first, so
            ' it is laid out last and fills whatever the status label and the bar (added later)
            ' leave over.
            Controls.Add(cells)
            Controls.Add(status)
            Dim bar As New Panel With {.Dock = DockStyle.Top, .Height = 29, .BackColor = Color.FromArgb(100, 88, 255)}
            ' Each box is docked to the right of the bar, so the three sit side by side at its
            ' right end.
            For Each t In {FormControlBoxType.CloseBox, FormControlBoxType.MaximizeBox, FormControlBoxType.MinimizeBox}
                bar.Controls.Add(New GunaControlBox With {.ControlBoxType = t, .Dock = DockStyle.Right, .Animated = True, .BackColor = bar.BackColor, .OnHoverBackColor = Color.FromArgb(151, 143, 255)})
            Next
            Controls.Add(bar)
            ' The bar is the drag handle for the form.
            Dim dragBar As New GunaDragControl With {.TargetControl = bar}

            ' Toggles and choices
            Dim sw As New GunaSwitch()
            ' The lambdas capture the switch itself, so Checked is read when the event is raised
            ' and shows the new state.
            AddHandler sw.CheckedChanged, Sub() Say("GunaSwitch: " & sw.Checked)
            Dim ws As New GunaWinSwitch()
            AddHandler ws.CheckedChanged, Sub() Say("GunaWinSwitch: " & ws.Checked)
            Dim gs As New GunaGoogleSwitch()
            AddHandler gs.CheckedChanged, Sub() Say("GunaGoogleSwitch: " & gs.Checked)
            Add("Switches", sw, ws, gs)
            Dim mc As New GunaMediumCheckBox()
            AddHandler mc.CheckedChanged, Sub() Say("GunaMediumCheckBox: " & mc.Checked)
            ' Dot is called once per state, so the on and off pictures are separate bitmaps.
            Dim ic As New GunaImageCheckBox With {.ImageCheckedOn = Dot(Color.SeaGreen), .ImageCheckedOff = Dot(Color.IndianRed), .Size = New Size(36, 36), .ImageSize = New Size(32, 32)}
            AddHandler ic.CheckedChanged, Sub() Say("GunaImageCheckBox: " & ic.Checked)
            Add("Check boxes", mc, ic)

            Dim radios As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True}
            For i = 1 To 2
                Dim r As New GunaRadioButton With {.Text = "Radio " & i, .AutoSize = True}
                ' The If skips the change in which a button loses its check. Switching from one
                ' radio button to the other therefore gives one message, naming the newly checked
                ' button.
                AddHandler r.CheckedChanged, Sub(o, e) If CType(o, GunaRadioButton).Checked Then Say(CType(o, GunaRadioButton).Text & " checked")
                radios.Controls.Add(r)
            Next
            Dim imageRadios As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
            ' Each image radio button gets its own coloured on picture and a grey off picture.
            ' These buttons sit in a separate panel from the text radio buttons.
            For Each c In {Color.SeaGreen, Color.DarkOrange}
                imageRadios.Controls.Add(New GunaImageRadioButton With {.ImageCheckedOn = Dot(c), .ImageCheckedOff = Dot(Color.LightGray), .Size = New Size(36, 36), .ImageSize = New Size(32, 32)})
            Next
            Add("Radio buttons", radios, imageRadios)

            ' Buttons
            Dim ib As New GunaImageButton With {.Image = Dot(Color.SteelBlue), .OnHoverImage = Dot(Color.Orange), .Size = New Size(40, 40), .ImageSize = New Size(32, 32)}
            AddHandler ib.Click, Sub() Say("GunaImageButton clicked")
            Add("Image button", ib)
            Dim bt As New GunaButton With {.Text = "GunaButton", .Animated = True, .Radius = 6, .Size = New Size(140, 40)}
            AddHandler bt.Click, Sub() Say("GunaButton clicked")
            Dim gb As New GunaGradientButton With {.Text = "Gradient", .Animated = True, .Size = New Size(140, 40)}
            AddHandler gb.Click, Sub() Say("GunaGradientButton clicked")
            Dim openDialog As New Button With {.Text = "Dialog (DialogResult)", .AutoSize = True}
            ' AskInDialog is modal, so Say runs only after the dialog has closed, using the result
            ' it returned.
            AddHandler openDialog.Click, Sub() Say("Dialog closed with " & AskInDialog().ToString())
            Add("Buttons", bt, gb, openDialog)
            Dim tl As New GunaTileButton With {.Text = "Tile", .Animated = True, .Size = New Size(90, 90)}
            AddHandler tl.Click, Sub() Say("GunaTileButton clicked")
            Dim gtl As New GunaGradientTileButton With {.Text = "Gradient tile", .Animated = True, .Size = New Size(90, 90)}
            AddHandler gtl.Click, Sub() Say("GunaGradientTileButton clicked")
            Add("Tile buttons", tl, gtl)
            Dim advenced As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True}
            For Each t In {"Option A", "Option B"}
                ' Both RadioButton-type buttons share a panel with the toggle added below.
                advenced.Controls.Add(New GunaAdvenceButton With {.Text = t, .ButtonType = AdvenceButtonType.RadioButton, .Animated = True, .Size = New Size(140, 36)})
            Next
            Dim toggle As New GunaAdvenceButton With {.Text = "Toggle", .ButtonType = AdvenceButtonType.ToogleButton, .Animated = True, .Size = New Size(140, 36)}
            AddHandler toggle.CheckedChanged, Sub() Say("GunaAdvenceButton toggle: " & toggle.Checked)
            advenced.Controls.Add(toggle)
            Dim advencedTiles As New FlowLayoutPanel With {.AutoSize = True}
            For Each t In {"Tile A", "Tile B"}
                advencedTiles.Controls.Add(New GunaAdvenceTileButton With {.Text = t, .ButtonType = AdvenceButtonType.RadioButton, .Animated = True, .Size = New Size(80, 80)})
            Next
            Add("Advence buttons (radio, toggle)", advenced, advencedTiles)
            Dim cb As New GunaCircleButton With {.Text = "Circle", .Animated = True, .Size = New Size(70, 70)}
            AddHandler cb.Click, Sub() Say("GunaCircleButton clicked")
            Dim gcb As New GunaGradientCircleButton With {.Text = "Gradient", .Animated = True, .Size = New Size(70, 70)}
            AddHandler gcb.Click, Sub() Say("GunaGradientCircleButton clicked")
            Add("Circle buttons", cb, gcb)

            ' Input
            Dim tb As New GunaTextBox With {.Text = "Type here"}
            AddHandler tb.TextChanged, Sub() Say("GunaTextBox: " & tb.Text)
            Dim pw As New GunaTextBox With {.PasswordChar = "*"c, .Text = "secret"}
            ' With MultiLine set, vbCrLf splits the text into two lines, and the 60 px height
            ' gives room for both.
            Dim ml As New GunaTextBox With {.MultiLine = True, .Height = 60, .Text = "Multi" & vbCrLf & "line"}
            Add("Text boxes", tb, pw, ml)
            Dim lt As New GunaLineTextBox With {.Animated = True, .Text = "Line text box"}
            Add("Line text box", lt, New GunaLinkLabel With {.Text = "GunaLinkLabel", .AutoSize = True})
            Dim nu As New GunaNumeric With {.Width = 120}
            AddHandler nu.ValueChanged, Sub() Say("GunaNumeric: " & nu.Value)
            Add("Numeric", nu)
            Dim cbx As New GunaComboBox With {.Width = 160}
            cbx.Items.AddRange({"First", "Second", "Third"})
            ' The index is zero-based, so picking "Second" reports 1.
            AddHandler cbx.SelectedIndexChanged, Sub() Say("GunaComboBox: " & cbx.SelectedIndex)
            Add("Combo box", cbx)
            Dim dp As New GunaDateTimePicker With {.Width = 200, .ShowCheckBox = True}
            ' ToShortDateString formats the date in the current culture.
            AddHandler dp.ValueChanged, Sub() Say("GunaDateTimePicker: " & dp.Value.ToShortDateString())
            Add("Date picker", dp)
            Dim tr As New GunaTrackBar()
            ' This is the first of three handlers on the track bar's ValueChanged. The other two,
            ' added further down, copy the value into the progress bar and the gauge, so one move
            ' updates all three.
            AddHandler tr.ValueChanged, Sub() Say("GunaTrackBar: " & tr.Value)
            Dim vt As New GunaVTrackBar With {.Size = New Size(23, 100)}
            AddHandler vt.ValueChanged, Sub() Say("GunaVTrackBar: " & vt.Value)
            Add("Track bars", tr, vt)
            Dim hs As New GunaHScrollBar()
            AddHandler hs.ValueChanged, Sub() Say("GunaHScrollBar: " & hs.Value)
            Dim vs As New GunaVScrollBar With {.Height = 100}
            AddHandler vs.ValueChanged, Sub() Say("GunaVScrollBar: " & vs.Value)
            Add("Scroll bars", hs, vs)

            ' Display
            Dim pb As New GunaProgressBar With {.Value = 60, .ColorStyle = ColorStyle.Solid, .ProgressMinColor = Color.SteelBlue, .ProgressMaxColor = Color.Crimson}
            Dim pm As New GunaProgressBar With {.Style = ProgressBarStyle.Marquee}
            Dim vp As New GunaVProgressBar With {.Value = 40}
            ' The progress bar starts at 60 and follows the track bar from its first change.
            AddHandler tr.ValueChanged, Sub() pb.Value = tr.Value
            Add("Progress bars", pb, pm, vp)
            Add("Label and separator", New GunaLabel With {.Text = "GunaLabel", .AutoSize = True}, New GunaSeparator With {.LineColor = Color.SteelBlue})
            Dim gauge As New GunaGauge With {.Value = 50}
            AddHandler tr.ValueChanged, Sub() gauge.Value = tr.Value
            Add("Gauge (follows the track bar)", gauge)
            Dim menu As New GunaContextMenuStrip()
            For Each t In {"Cut", "Copy", "Paste"}
                ' This overload of Items.Add takes a text, an image and a click handler. The
                ' sender is the clicked item, so its Text names the entry that was chosen.
                menu.Items.Add(t, Nothing, Sub(o, e) Say("Menu: " & CType(o, ToolStripItem).Text))
            Next
            Dim menuButton As New Button With {.Text = "Open menu", .AutoSize = True, .ContextMenuStrip = menu}
            ' The button opens its menu on right-click through ContextMenuStrip. This handler also
            ' opens it on a left click, just below the button at (0, Height).
            AddHandler menuButton.Click, Sub() menu.Show(menuButton, New Point(0, menuButton.Height))
            Add("Context menu", menuButton)
            Add("Circle progress", New GunaWinCircleProgressIndicator With {.ProgressColor = Color.MediumVioletRed, .Margin = New Padding(3)})
            Dim grid As New GunaDataGridView With {.Size = New Size(260, 120)}
            grid.Columns.Add("Name", "Name")
            grid.Columns.Add("Value", "Value")
            For i = 1 To 20
                ' Twenty rows are more than the 120 px grid can show, so it has something to
                ' scroll. Row i holds i × 10, for example "Row 3" with 30.
                grid.Rows.Add("Row " & i, i * 10)
            Next
            Dim themes As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
            themes.Items.AddRange([Enum].GetNames(GetType(GunaDataGridViewPresetThemes)))
            ' DropDownList allows only the names listed from the enum, so Parse turns the selected
            ' name back into its theme value.
            AddHandler themes.SelectedIndexChanged, Sub() grid.Theme = CType([Enum].Parse(GetType(GunaDataGridViewPresetThemes), CStr(themes.SelectedItem)), GunaDataGridViewPresetThemes)
            Dim gridBar As New GunaVScrollBar()
            Add("Data grid (pick a theme)", themes, Beside(grid, gridBar))
            Dim scrolled As New Panel With {.Size = New Size(140, 120), .BorderStyle = BorderStyle.FixedSingle}
            For i = 0 To 9
                ' Ten labels spaced 30 px apart run from y = 0 to y = 270, well past the panel's
                ' 120 px height.
                scrolled.Controls.Add(New Label With {.Text = "Panel line " & (i + 1), .Location = New Point(4, i * 30), .AutoSize = True})
            Next
            Dim panelBar As New GunaVScrollBar()
            Dim list As New ListView With {.View = View.Details, .Size = New Size(140, 120)}
            list.Columns.Add("Item", 110)
            For i = 1 To 30
                ' Thirty items overflow the 120 px list in the same way.
                list.Items.Add("List item " & i)
            Next
            Dim listBar As New GunaVScrollBar With {.Width = 18}
            Add("Panel and list with scroll bars", Beside(scrolled, panelBar), Beside(list, listBar))
            ' The helpers bind once the hosts are laid out, so their own scroll bars are known.
            AddHandler Shown, Sub()
                                  ' The Shown handler runs once, so each helper is created a
                                  ' single time. None is kept in a field.
                                  Dim gridHelper As New [Lib].ScrollBar.DataGridViewScrollHelper(grid, gridBar, True)
                                  Dim panelHelper As New [Lib].ScrollBar.PanelScrollHelper(scrolled, panelBar, True)
                                  Dim listHelper As New [Lib].ScrollBar.ListViewScrollHelper(list, listBar, True)
                              End Sub
            ' The transparent picture box stands over a striped panel and paints it behind its image, tinted.
            Dim stripes As New GunaLinePanel With {.Size = New Size(120, 70), .BackColor = Color.LightSkyBlue, .LineColor = Color.Orange, .LineTop = 20, .LineBottom = 20}
            ' The overlay matches the striped panel's size. The picture box is added first, so it
            ' is in front of the stripes in the z-order. Its 60 × 60 bounds at (30, 5) end at (90,
            ' 65), inside the 120 × 70 panel.
            Dim overlay As New Panel With {.Size = stripes.Size}
            overlay.Controls.Add(New GunaTransfarantPictureBox With {.Image = Dot(Color.Purple, 40), .Bounds = New Rectangle(30, 5, 60, 60), .BaseColor = Color.Black, .BaseDepth = 60})
            overlay.Controls.Add(stripes)
            ' The first picture is an 80 px dot. The second is the overlay built above.
            Add("Picture boxes", New GunaPictureBox With {.Image = Dot(Color.Goldenrod, 80), .Radius = 12, .BaseColor = Color.LightGray}, overlay)

            ' Containers
            Add("Panels", New GunaPanel With {.Size = New Size(80, 40), .BackColor = Color.LightSteelBlue},
                New GunaLinePanel With {.Size = New Size(80, 40), .LineColor = Color.Red, .LineLeft = 3},
                New GunaGradientPanel With {.Size = New Size(80, 40)},
                New GunaGradient2Panel With {.Size = New Size(80, 40), .Radius = 8, .GradientColor1 = Color.MediumSlateBlue, .GradientColor2 = Color.HotPink})
            Add("Group box", New GunaGroupBox With {.Text = "GunaGroupBox", .Size = New Size(160, 80)})

            ' Components and helpers
            Dim rounded As New GunaPanel With {.Size = New Size(80, 50), .BackColor = Color.SteelBlue}
            ' The ellipse component is linked to the panel only through TargetControl.
            Dim el As New GunaElipse With {.TargetControl = rounded, .Radius = 10}
            Dim openWindow As New Button With {.Text = "Borderless window", .AutoSize = True}
            AddHandler openWindow.Click, Sub() ShowBorderless()
            Add("Elipse; drag, resize, animate", rounded, openWindow)
            ' The helper is a transparent area over a label; the status line shows its mouse state.
            Dim msArea As New Panel With {.Size = New Size(120, 40)}
            ' The helper matches the area's size and is added before the label, so it is in front
            ' of the label, which fills the area.
            Dim ms As New GunaMouseStateHelper With {.Size = msArea.Size}
            ' The second argument carries the new state, and ToString writes its name to the
            ' status line.
            AddHandler ms.MouseStateChanged, Sub(s, st) Say("GunaMouseStateHelper: " & st.ToString())
            msArea.Controls.Add(ms)
            msArea.Controls.Add(New Label With {.Text = "Hover or press here", .Dock = DockStyle.Fill, .BackColor = Color.Linen, .TextAlign = ContentAlignment.MiddleCenter})
            Add("Mouse state", msArea)
            Dim rc As New GunaImageReplaceColor With {.Image = Dot(Color.Black, 32), .NewColor = Color.Crimson, .OldColor = Color.Black}
            ' rc.Value is read once, when the PictureBox is created, using the black dot and the
            ' colours set above.
            Add("Image replace colour", New PictureBox With {.Image = rc.Value, .Size = New Size(32, 32)})
        End Sub
    End Class
End Namespace
