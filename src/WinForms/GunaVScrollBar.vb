Imports System.ComponentModel

Namespace WinForms
    ''' <summary>
    ''' The vertical GunaHScrollBar: Up and Down keys step it, the wheel scrolls it up and down.
    ''' </summary>
    <DefaultEvent("Scroll"), DefaultProperty("Value")>
    Public Class GunaVScrollBar
        Inherits GunaHScrollBar

        Public Sub New()
            MyBase.New(ScrollOrientation.VerticalScroll)
            Size = New Size(10, 200)
        End Sub

        ''' <summary>
        ''' The track and the thumb's travel end this many pixels above the bottom, leaving room
        ''' for the host's horizontal scroll bar.
        ''' </summary>
        <DefaultValue(0)>
        Public Property OffsetY As Integer
            Get
                Return barEndOffset
            End Get
            Set(value As Integer)
                barEndOffset = value
                SetupBarVariables()
            End Set
        End Property
    End Class
End Namespace
