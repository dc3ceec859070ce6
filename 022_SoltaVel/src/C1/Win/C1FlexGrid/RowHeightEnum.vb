Namespace Global.C1.Win.C1FlexGrid
    ''' <summary>
    ''' Sets how the row heights will be determined.
    ''' </summary>

    Public Enum RowHeightEnum
        ''' <summary>
        ''' StretchToFit is zero, so it is the default value.
        ''' </summary>
        StretchToFit = 0
        LikeGrid = 1
        StretchToMax = 2
    End Enum
End Namespace
