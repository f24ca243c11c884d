Namespace WinForms
    ''' <summary>
    ''' Where the pointer is relative to a control: over it, pressing it, or away from it.
    ''' </summary>
    Public Enum MouseState
        HOVER
        DOWN
        OUT
    End Enum

    ''' <summary>
    ''' The text rendering hints, in alphabetical order (SystemDefault = 5, as the controls'
    ''' DefaultValue(5) implies), not numbered as System.Drawing.Text.TextRenderingHint;
    ''' PaintHelper.ApplyTextRenderingHint maps each by name.
    ''' </summary>
    Public Enum DrawingTextRenderingHint
        AntiAlias = 0
        AntiAliasGridFit = 1
        ClearTypeGridFit = 2
        SingleBitPerPixel = 3
        SingleBitPerPixelGridFit = 4
        SystemDefault = 5
    End Enum

    Public Enum VerHorAlign
        VerticalLeft = 0
        VerticalRight = 1
        HoriziontalTop = 2
        HorizontalBottom = 3
    End Enum

    Public Enum AddOrRemove
        Add
        Remove
    End Enum

    ''' <summary>
    ''' Default fills the progress with a gradient from the minimum to the maximum colour; Solid
    ''' fills it with the one colour that lies between them at the current percent.
    ''' </summary>
    Public Enum ColorStyle
        [Default] = 0
        Solid = 1
    End Enum

    Public Enum AdvenceButtonType
        DefaultButton = 0
        RadioButton = 1
        ToogleButton = 2
    End Enum

    Public Enum FormControlBoxType
        CloseBox
        MaximizeBox
        MinimizeBox
    End Enum

    ''' <summary>
    ''' Windows10 draws the icon images; Glyph draws the icons as characters of the box's font.
    ''' </summary>
    Public Enum FormControlBoxTheme
        Windows10
        Glyph
    End Enum

    Public Enum GunaDataGridViewPresetThemes
        Guna
        Light
        LightGrid
        White
        WhiteGrid
        Dark
        Alizarin
        Carrot
        Orange
        SunFlower
        Amethyst
        FeterRiver
        Emerald
        GreenSea
        Turquoise
        WetAsphalt
        Red
        Pink
        Indigo
        Blue
        LightBlue
        Cyan
        Purple
        DeepPurple
        Teal
        Green
        LightGreen
        Lime
        Yellow
        Ember
        DeepOrange
    End Enum
End Namespace
