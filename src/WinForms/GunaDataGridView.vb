' Turns the stock WinForms grid into a themed grid by fixing its layout and fonts once in the
' constructor and then repainting its colours from a chosen preset. Assigning Theme calls
' SetTheme, which picks eight colours for the chosen preset and hands them to SetColors. SetColors
' writes them into the grid's header, cell, alternating-row and grid-line styles, rebuilds
' ThemeStyle and asks for a repaint. The constructor finishes by assigning Theme, so a new grid
' always starts with the Guna colours.
Imports System.ComponentModel

Namespace WinForms

    ''' <summary>
    ''' The toolbox shows the standard DataGridView icon for this control.
    ''' </summary>
    <ToolboxBitmap(GetType(DataGridView))>
    Public Class GunaDataGridView
        Inherits DataGridView

        Dim MouseDownState As Integer = 0

#Region " Properties "

        ''' <summary>
        ''' Backing field for Theme; the constructor assigns Theme before it returns, so this
        ''' initial Light value is replaced by Guna on every new instance.
        ''' </summary>
        Private _Theme As GunaDataGridViewPresetThemes = GunaDataGridViewPresetThemes.Light

        ''' <summary>
        ''' The designer writes Theme into generated code only when it differs from Guna, which is
        ''' the preset the constructor applies.
        ''' </summary>
        <DefaultValue(GunaDataGridViewPresetThemes.Guna)>
        <DisplayName("Theme")>
        <Description("Lets you choose and apply a preset theme from the current list of preset themes.")>
        <Category("Guna Properties")>
        Public Property Theme() As GunaDataGridViewPresetThemes
            Get
                ' Returns the last preset assigned, not a reading of the current colours, so it no
                ' longer matches the grid if the cell styles are later edited by hand.
                Return _Theme
            End Get
            Set(ByVal value As GunaDataGridViewPresetThemes)
                ' Colours are applied before the field is stored, so if SetTheme throws, Theme
                ' still reports the previous preset. Every assignment, even of the same value,
                ' reapplies the preset and overwrites any colours set directly on the cell styles
                ' since.
                SetTheme(value)
                _Theme = value
            End Set
        End Property

        ''' <summary>
        ''' Content visibility makes the designer serialize the members of this object rather than
        ''' the object itself. Its initializer passes this grid to the new style object before the
        ''' constructor body runs.
        ''' </summary>
        <Category("Guna Properties")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        <Browsable(True)>
        Public Property ThemeStyle As New GunaDataGridViewThemeStyle(Me)

#End Region

        ''' <summary>
        ''' Sets layout and behaviour first, then fonts and borders, and applies the colour preset
        ''' last through the Theme property so the backing field and the visible colours agree.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' If any assignment in this block throws, the ones after it in the block are skipped
            ' and construction carries on with the font and border setup below.
            Try
                ' Double buffering draws each frame off-screen first, which reduces flicker when
                ' the grid repaints after a theme change or scroll.
                DoubleBuffered = True
                RowHeadersVisible = False
                BorderStyle = BorderStyle.None
                ' With header visual styles enabled, the grid draws column headers with the system
                ' theme and ignores ColumnHeadersDefaultCellStyle colours. Turning them off lets
                ' SetColors' header colours show.
                EnableHeadersVisualStyles = False
                ' Clicking any cell selects its whole row, so the selection colours set in
                ' SetColors fill entire rows.
                SelectionMode = DataGridViewSelectionMode.FullRowSelect
                ' Columns stretch to share the grid's full width, so no horizontal scroll bar
                ' appears unless column minimum widths force one.
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Catch ex As Exception
            End Try

            ' Header and body text use the font family at index 1 of InternalFonts at 10.5 points.
            ' Each style gets its own Font instance.
            ColumnHeadersDefaultCellStyle.Font = New Font(InternalFonts.Families(1), 10.5)
            DefaultCellStyle.Font = New Font(InternalFonts.Families(1), 10.5)
            ' With no header borders, headers appear as one solid band of the header background
            ' colour.
            ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            ' Only horizontal lines are drawn between rows. These are the lines that take their
            ' colour from GridColor, which each preset sets as its last argument.
            CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
            ' Header height is fixed: it does not grow to fit the header font and users cannot
            ' drag it taller.
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            ' This colour fills the area below the last row and beside the columns. No preset
            ' changes it, so it stays white even under the Dark preset.
            BackgroundColor = Color.White

            ' Going through the property, not SetTheme, keeps the backing field in step with the
            ' colours just applied.
            Theme = GunaDataGridViewPresetThemes.Guna
        End Sub

        ''' <summary>
        ''' Maps a preset to eight colours in SetColors' parameter order: header back, header text,
        ''' row back, row text, selection back, selection text, alternating row back, grid lines. A
        ''' value with no matching Case leaves every colour unchanged.
        ''' </summary>
        Private Sub SetTheme(ByVal Theme As GunaDataGridViewPresetThemes)
            Select Case Theme
                ' Differs from Light only in using white for alternate rows and a slightly darker
                ' line colour (239, 241, 243), so rows are told apart by lines instead of banding.
                Case GunaDataGridViewPresetThemes.LightGrid
                    SetColors(Color.FromArgb(232, 234, 237),
                              Color.Black,
                              Color.White,
                              Color.Black,
                              Color.FromArgb(239, 241, 243),
                              Color.Black,
                              Color.White,
                              Color.FromArgb(239, 241, 243))
                ' Same as LightGrid except the header is white instead of light grey.
                Case GunaDataGridViewPresetThemes.WhiteGrid
                    SetColors(Color.White,
                              Color.Black,
                              Color.White,
                              Color.Black,
                              Color.FromArgb(239, 241, 243),
                              Color.Black,
                              Color.White,
                              Color.FromArgb(239, 241, 243))
                ' Rows use an off-white (247, 248, 249) with pure white alternates, and the grid
                ' lines use that same off-white, so lines blend into the odd rows.
                Case GunaDataGridViewPresetThemes.White
                    SetColors(Color.White,
                              Color.Black,
                              Color.FromArgb(247, 248, 249),
                              Color.Black,
                              Color.FromArgb(239, 241, 243),
                              Color.Black,
                              Color.White,
                              Color.FromArgb(247, 248, 249))
                Case GunaDataGridViewPresetThemes.Light
                    SetColors(Color.FromArgb(232, 234, 237),
                              Color.Black,
                              Color.White,
                              Color.Black,
                              Color.FromArgb(239, 241, 243),
                              Color.Black,
                              Color.FromArgb(247, 248, 249),
                              Color.FromArgb(244, 245, 247))
                ' The only preset with light text on dark rows. For example, it gives a header of
                ' (15, 16, 18) with white text, rows of (33, 37, 41), selected rows of (114, 117,
                ' 119), alternate rows of (44, 48, 52) and lines of (50, 56, 62).
                Case GunaDataGridViewPresetThemes.Dark
                    SetColors(Color.FromArgb(15, 16, 18),
                              Color.White,
                              Color.FromArgb(33, 37, 41),
                              Color.White,
                              Color.FromArgb(114, 117, 119),
                              Color.White,
                              Color.FromArgb(44, 48, 52),
                              Color.FromArgb(50, 56, 62))
                ' From here on, the coloured presets share one pattern: a saturated header with
                ' white text, a pale tint for rows, a mid tint for selection, and black text on
                ' rows and selection. The alternate-row and line colours sit between the row and
                ' selection tints.
                Case GunaDataGridViewPresetThemes.Alizarin
                    SetColors(Color.FromArgb(231, 76, 60),
                              Color.White,
                              Color.FromArgb(249, 219, 216),
                              Color.Black,
                              Color.FromArgb(239, 135, 125),
                              Color.Black,
                              Color.FromArgb(247, 201, 197),
                              Color.FromArgb(245, 192, 188))
                Case GunaDataGridViewPresetThemes.Carrot
                    SetColors(Color.FromArgb(230, 126, 34),
                              Color.White,
                              Color.FromArgb(249, 229, 211),
                              Color.Black,
                              Color.FromArgb(238, 169, 107),
                              Color.Black,
                              Color.FromArgb(247, 216, 189),
                              Color.FromArgb(245, 209, 177))
                Case GunaDataGridViewPresetThemes.Orange
                    SetColors(Color.FromArgb(243, 156, 18),
                              Color.White,
                              Color.FromArgb(252, 235, 207),
                              Color.Black,
                              Color.FromArgb(247, 189, 97),
                              Color.Black,
                              Color.FromArgb(251, 225, 184),
                              Color.FromArgb(250, 218, 171))
                Case GunaDataGridViewPresetThemes.SunFlower
                    SetColors(Color.FromArgb(241, 196, 15),
                              Color.White,
                              Color.FromArgb(251, 243, 207),
                              Color.Black,
                              Color.FromArgb(245, 215, 95),
                              Color.Black,
                              Color.FromArgb(250, 237, 183),
                              Color.FromArgb(249, 233, 170))
                Case GunaDataGridViewPresetThemes.Amethyst
                    SetColors(Color.FromArgb(155, 89, 182),
                              Color.White,
                              Color.FromArgb(235, 221, 240),
                              Color.Black,
                              Color.FromArgb(188, 144, 206),
                              Color.Black,
                              Color.FromArgb(225, 205, 233),
                              Color.FromArgb(222, 201, 231))
                Case GunaDataGridViewPresetThemes.FeterRiver
                    SetColors(Color.FromArgb(52, 152, 219),
                              Color.White,
                              Color.FromArgb(214, 234, 247),
                              Color.Black,
                              Color.FromArgb(119, 186, 231),
                              Color.Black,
                              Color.FromArgb(194, 224, 244),
                              Color.FromArgb(187, 220, 242))
                Case GunaDataGridViewPresetThemes.Emerald
                    SetColors(Color.FromArgb(46, 204, 113),
                              Color.White,
                              Color.FromArgb(213, 244, 226),
                              Color.Black,
                              Color.FromArgb(115, 221, 160),
                              Color.Black,
                              Color.FromArgb(192, 239, 212),
                              Color.FromArgb(187, 238, 208))
                Case GunaDataGridViewPresetThemes.GreenSea
                    SetColors(Color.FromArgb(22, 160, 133),
                              Color.White,
                              Color.FromArgb(208, 235, 230),
                              Color.Black,
                              Color.FromArgb(99, 191, 173),
                              Color.Black,
                              Color.FromArgb(185, 226, 218),
                              Color.FromArgb(182, 224, 216))
                ' Unlike its neighbours, this preset uses the same colour (223, 179, 241) for
                ' alternate rows and grid lines, so lines vanish against the banded rows.
                Case GunaDataGridViewPresetThemes.Turquoise
                    SetColors(Color.FromArgb(148, 0, 211),
                              Color.White,
                              Color.FromArgb(233, 204, 245),
                              Color.Black,
                              Color.FromArgb(183, 85, 225),
                              Color.Black,
                              Color.FromArgb(223, 179, 241),
                              Color.FromArgb(223, 179, 241))
                Case GunaDataGridViewPresetThemes.WetAsphalt
                    SetColors(Color.FromArgb(52, 73, 94),
                              Color.White,
                              Color.FromArgb(214, 218, 223),
                              Color.Black,
                              Color.FromArgb(119, 133, 147),
                              Color.Black,
                              Color.FromArgb(194, 200, 207),
                              Color.FromArgb(193, 199, 206))
                Case GunaDataGridViewPresetThemes.Red
                    SetColors(Color.FromArgb(243, 67, 54),
                              Color.White,
                              Color.FromArgb(252, 217, 215),
                              Color.Black,
                              Color.FromArgb(247, 129, 121),
                              Color.Black,
                              Color.FromArgb(251, 199, 195),
                              Color.FromArgb(250, 189, 184))
                Case GunaDataGridViewPresetThemes.Pink
                    SetColors(Color.FromArgb(232, 30, 99),
                              Color.White,
                              Color.FromArgb(249, 210, 223),
                              Color.Black,
                              Color.FromArgb(239, 105, 151),
                              Color.Black,
                              Color.FromArgb(247, 188, 208),
                              Color.FromArgb(245, 180, 203))
                Case GunaDataGridViewPresetThemes.Indigo
                    SetColors(Color.FromArgb(63, 81, 181),
                              Color.White,
                              Color.FromArgb(216, 220, 239),
                              Color.Black,
                              Color.FromArgb(127, 139, 205),
                              Color.Black,
                              Color.FromArgb(197, 203, 232),
                              Color.FromArgb(194, 201, 231))
                Case GunaDataGridViewPresetThemes.Blue
                    SetColors(Color.FromArgb(33, 150, 242),
                              Color.White,
                              Color.FromArgb(211, 233, 252),
                              Color.Black,
                              Color.FromArgb(107, 185, 246),
                              Color.Black,
                              Color.FromArgb(189, 223, 251),
                              Color.FromArgb(187, 222, 251))
                Case GunaDataGridViewPresetThemes.LightBlue
                    SetColors(Color.FromArgb(3, 169, 243),
                              Color.White,
                              Color.FromArgb(205, 237, 252),
                              Color.Black,
                              Color.FromArgb(87, 197, 247),
                              Color.Black,
                              Color.FromArgb(180, 229, 251),
                              Color.FromArgb(179, 230, 251))
                Case GunaDataGridViewPresetThemes.Cyan
                    SetColors(Color.FromArgb(0, 188, 211),
                              Color.White,
                              Color.FromArgb(204, 241, 245),
                              Color.Black,
                              Color.FromArgb(85, 210, 225),
                              Color.Black,
                              Color.FromArgb(179, 235, 241),
                              Color.FromArgb(177, 235, 241))
                Case GunaDataGridViewPresetThemes.Purple
                    SetColors(Color.FromArgb(156, 39, 176),
                              Color.White,
                              Color.FromArgb(235, 212, 239),
                              Color.Black,
                              Color.FromArgb(189, 111, 202),
                              Color.Black,
                              Color.FromArgb(225, 191, 231),
                              Color.FromArgb(224, 188, 231))
                Case GunaDataGridViewPresetThemes.DeepPurple
                    SetColors(Color.FromArgb(103, 58, 183),
                              Color.White,
                              Color.FromArgb(224, 215, 240),
                              Color.Black,
                              Color.FromArgb(153, 123, 207),
                              Color.Black,
                              Color.FromArgb(209, 196, 233),
                              Color.FromArgb(207, 193, 232))
                Case GunaDataGridViewPresetThemes.Teal
                    SetColors(Color.FromArgb(0, 150, 136),
                              Color.White,
                              Color.FromArgb(204, 233, 231),
                              Color.Black,
                              Color.FromArgb(85, 185, 175),
                              Color.Black,
                              Color.FromArgb(179, 223, 219),
                              Color.FromArgb(177, 222, 218))
                Case GunaDataGridViewPresetThemes.Green
                    SetColors(Color.FromArgb(76, 175, 80),
                              Color.White,
                              Color.FromArgb(219, 239, 220),
                              Color.Black,
                              Color.FromArgb(135, 201, 138),
                              Color.Black,
                              Color.FromArgb(201, 231, 203),
                              Color.FromArgb(199, 231, 201))
                Case GunaDataGridViewPresetThemes.LightGreen
                    SetColors(Color.FromArgb(139, 194, 74),
                              Color.White,
                              Color.FromArgb(231, 242, 219),
                              Color.Black,
                              Color.FromArgb(177, 214, 134),
                              Color.Black,
                              Color.FromArgb(220, 236, 201),
                              Color.FromArgb(219, 235, 199))
                Case GunaDataGridViewPresetThemes.Lime
                    SetColors(Color.FromArgb(204, 219, 57),
                              Color.White,
                              Color.FromArgb(244, 247, 215),
                              Color.Black,
                              Color.FromArgb(221, 231, 123),
                              Color.Black,
                              Color.FromArgb(239, 244, 196),
                              Color.FromArgb(238, 243, 194))
                ' Header text stays white on this bright yellow header, as in the other coloured
                ' presets.
                Case GunaDataGridViewPresetThemes.Yellow
                    SetColors(Color.FromArgb(254, 234, 59),
                              Color.White,
                              Color.FromArgb(254, 250, 215),
                              Color.Black,
                              Color.FromArgb(254, 241, 124),
                              Color.Black,
                              Color.FromArgb(254, 248, 196),
                              Color.FromArgb(254, 248, 188))
                ' Rows and alternate rows reuse the Yellow preset's tints (254, 250, 215) and
                ' (254, 248, 196). Only the header, selection and line colours differ.
                Case GunaDataGridViewPresetThemes.Ember
                    SetColors(Color.FromArgb(254, 192, 7),
                              Color.White,
                              Color.FromArgb(254, 250, 215),
                              Color.Black,
                              Color.FromArgb(254, 213, 89),
                              Color.Black,
                              Color.FromArgb(254, 248, 196),
                              Color.FromArgb(254, 235, 177))
                Case GunaDataGridViewPresetThemes.DeepOrange
                    SetColors(Color.FromArgb(254, 87, 34),
                              Color.White,
                              Color.FromArgb(254, 221, 211),
                              Color.Black,
                              Color.FromArgb(254, 143, 107),
                              Color.Black,
                              Color.FromArgb(254, 205, 189),
                              Color.FromArgb(254, 203, 186))
                ' The default preset. Row and selection text share a muted dark colour, (71, 69,
                ' 94), instead of black. Rows and alternates are both white, while selection and
                ' grid lines share the light tint (231, 229, 255).
                Case GunaDataGridViewPresetThemes.Guna
                    SetColors(Color.FromArgb(100, 88, 255),
                              Color.White,
                              Color.White,
                              Color.FromArgb(71, 69, 94),
                              Color.FromArgb(231, 229, 255),
                              Color.FromArgb(71, 69, 94),
                              Color.White,
                              Color.FromArgb(231, 229, 255))
            End Select
        End Sub

        ''' <summary>
        ''' Writes the eight colours into the grid's shared styles, so cells without their own style
        ''' override pick them up. Colours set on individual columns, rows or cells still take
        ''' precedence.
        ''' </summary>
        Private Sub SetColors(header_background_color As Color, header_text_color As Color,
                              row_background_color As Color, row_text_color As Color,
                              selection_background_color As Color, selection_text_color As Color,
                              alt_row_background_color As Color,
                              grid_color As Color)
            ' Visible only as the horizontal separators, because the constructor limits cell
            ' borders to SingleHorizontal.
            GridColor = grid_color

            ' Takes effect only because the constructor turned off EnableHeadersVisualStyles.
            ColumnHeadersDefaultCellStyle.BackColor = header_background_color
            ColumnHeadersDefaultCellStyle.ForeColor = header_text_color

            DefaultCellStyle.BackColor = row_background_color
            DefaultCellStyle.ForeColor = row_text_color
            ' With full-row selection, these two colours paint the entire selected row.
            DefaultCellStyle.SelectionBackColor = selection_background_color
            DefaultCellStyle.SelectionForeColor = selection_text_color

            ' Only the background is set for alternate rows, so their text and selection colours
            ' come from DefaultCellStyle.
            AlternatingRowsDefaultCellStyle.BackColor = alt_row_background_color

            ' Each call replaces the ThemeStyle object with a new one bound to this grid. Any
            ' reference to the previous instance held elsewhere is no longer the grid's
            ' ThemeStyle.
            ThemeStyle = New GunaDataGridViewThemeStyle(Me)
            ' Mono's grid does not repaint when a style's colour changes.
            Invalidate()
        End Sub

    End Class

End Namespace
