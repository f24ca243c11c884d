Namespace Animation
    ''' <summary>
    ''' Specifies the type of animation.
    ''' </summary>
    Public Enum AnimationType
        ''' <summary>
        ''' Values are implicit from zero, so Custom is the default; reordering members changes
        ''' their numbers.
        ''' </summary>
        Custom
        Rotate
        HorizSlide
        VertSlide
        Scale
        ScaleAndRotate
        HorizSlideAndRotate
        ScaleAndHorizSlide
        Transparent
        Leaf
        Mosaic
        Particles
        VertBlind
        HorizBlind
    End Enum

    ''' <summary>
    ''' Specifies the type of decoration.
    ''' </summary>
    Public Enum DecorationType
        ''' <summary>
        ''' None is zero, so an unset DecorationType means no decoration.
        ''' </summary>
        None
        BottomMirror
        Custom
    End Enum

    ''' <summary>
    ''' Specifies the mode of the image transform.
    ''' </summary>
    Public Enum AnimateMode
        Show
        Hide
        Update
        BeginUpdate
    End Enum
End Namespace
