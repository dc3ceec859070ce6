Namespace Global.C1.Win.C1FlexGrid
    ''' <summary>
    ''' Sets the text wrapping style.
    ''' </summary>
    Public Enum WrapTextEnum
        ''' <summary>
        ''' Wrap is zero, so it is the default value.
        ''' </summary>
        Wrap = 0
        NoWrap = 1
        LikeCell = 2
    End Enum
End Namespace
