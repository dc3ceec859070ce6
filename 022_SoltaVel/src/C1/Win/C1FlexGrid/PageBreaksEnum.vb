Namespace Global.C1.Win.C1FlexGrid
    ''' <summary>
    ''' Sets how the pages should be broken in Print and Preview mode.
    ''' </summary>
    Public Enum PageBreaksEnum
        ''' <summary>
        ''' FitIntoArea is zero, so it is the default value.
        ''' </summary>
        FitIntoArea = 0
        OnColumn = 1
    End Enum
End Namespace
