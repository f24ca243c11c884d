' A component that holds a source image and two colors, and exposes in Value the image that
' GraphicsHelper.ImageReplaceColor produces from them. Replace does the work, and Apply simply
' calls it. IsDesignMode is stored but never read here.
Imports System.ComponentModel
Imports Guna.UI.Lib

Namespace WinForms
Public Class GunaImageReplaceColor
    Inherits Component

    ''' <summary>
    ''' The default comes from GraphicsHelper.GetMainColor when the component is constructed.
    ''' </summary>
    Private _oldColor As Color = GraphicsHelper.GetMainColor()
    Public Property OldColor As Color
        Get
            Return _oldColor
        End Get
        Set(ByVal Value As Color)
            _oldColor = Value
            Replace()
        End Set
    End Property

    Private _isDesignMode As Boolean = False
    <DefaultValue(False)> _
    Public Property IsDesignMode As Boolean
        Get
            Return _isDesignMode
        End Get
        Set(ByVal Value As Boolean)
            _isDesignMode = Value
        End Set
    End Property

    Private _newColor As Color
    Public Property NewColor As Color
        Get
            Return _newColor
        End Get
        Set(ByVal Value As Color)
            _newColor = Value
            ' Setting NewColor, OldColor or Image recomputes Value at once.
            Dim img As Image = Replace()
        End Set
    End Property

    Private _img As Image
    Public Property Image As Image
        Get
            Return _img
        End Get
        Set(ByVal Value As Image)
            _img = Value
            Replace()
        End Set
    End Property

    Private _imgProduct As Image
    Public ReadOnly Property Value As Image
        Get
            Return _imgProduct
        End Get
    End Property

    Public Function Replace() As Image
        ' With no source image, Replace returns Nothing and leaves _imgProduct untouched, so after
        ' Image is set to Nothing, Value still returns the last produced image.
        If _img Is Nothing Then
            Return _img
        End If

        _imgProduct = GraphicsHelper.ImageReplaceColor(_img, OldColor, NewColor)

        Return _imgProduct
    End Function

    ''' <summary>
    ''' Returns the same image as Replace and updates Value the same way.
    ''' </summary>
    Public Function Apply() As Image
        Return Replace()
    End Function
End Class
End Namespace
