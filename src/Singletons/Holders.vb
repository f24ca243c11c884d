Namespace Global.Singletons
    ''' <summary>
    ''' Default colours read by field initialisers; the values are those of the twin controls
    ''' (GunaTrackBar's track colours, the sibling switches' off and thumb colours).
    ''' </summary>
    Friend NotInheritable Class DefaultTrackHoverColor
        Public Shared Function Invoke() As Color
            Return Color.FromArgb(200, 200, 200)
        End Function
    End Class

    Friend NotInheritable Class DefaultTrackIdleColor
        Public Shared Function Invoke() As Color
            Return Color.FromArgb(200, 200, 200)
        End Function
    End Class

    Friend NotInheritable Class DefaultTrackColor
        Public Shared Function Invoke() As Color
            Return Color.SlateBlue
        End Function
    End Class

    Friend NotInheritable Class DefaultTrackPressedColor
        Public Shared Function Invoke() As Color
            Return Color.FromArgb(200, 200, 200)
        End Function

        Public Shared Function GetColor() As Color
            Return Invoke()
        End Function
    End Class

    Friend NotInheritable Class DefaultSwitchOffColor
        Public Shared Function Value() As Color
            Return Color.Gray
        End Function
    End Class

    Friend NotInheritable Class DefaultSwitchFillColor
        Public Shared Function Value() As Color
            Return Color.WhiteSmoke
        End Function
    End Class

    ''' <summary>
    ''' GunaComboBox's default colours.
    ''' </summary>
    Friend NotInheritable Class ComboBoxColors
        Public Shared ReadOnly GrayActive As Color = Color.Gainsboro
        Public Shared ReadOnly White As Color = Color.White
        Public Shared ReadOnly Gray As Color = Color.Gray
    End Class

    Friend NotInheritable Class GraphicsValueHelper
        ''' <summary>
        ''' Caps a border size at max, as the other BorderSize setters do with Math.Min.
        ''' </summary>
        Public Shared Function BorderValue(max As Integer, value As Integer) As Integer
            Return Math.Min(max, value)
        End Function
    End Class

    ''' <summary>
    ''' The parameter names GunaVTrackBar reports in ArgumentOutOfRangeException, as GunaTrackBar
    ''' names them.
    ''' </summary>
    Friend Module ArgNames
        Friend Const ArgNameValue As String = "Value"
        Friend Const ArgNameMinimum As String = "Minimum"
        Friend Const ArgNameMaximum As String = "Maximum"
        Friend Const ArgNameMouseWheelBarPartitions As String = "MouseWheelBarPartitions"
    End Module
End Namespace

Namespace Global.Singletons
    Friend NotInheritable Class ToolStripRendererHelper
        ''' <summary>
        ''' Makes the renderer paint the strip.
        ''' </summary>
        Public Shared Sub AttachRenderer(ByVal strip As ToolStrip, ByVal renderer As ToolStripRenderer)
            strip.Renderer = renderer
        End Sub
    End Class
End Namespace
