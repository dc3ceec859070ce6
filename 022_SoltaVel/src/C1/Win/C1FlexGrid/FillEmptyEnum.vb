Namespace Global.C1.Win.C1FlexGrid
    ''' <summary>
    ''' Sets how fixed cells and gridlines are extended to fill empty space after the
    ''' last column.
    ''' </summary>
    Public Enum FillEmptyEnum
        ''' <summary>
        ''' ExtendAll is zero, so it is the default value.
        ''' </summary>
        ExtendAll = 0
        None = 1
        ExtendLastCol = 2
    End Enum
End Namespace
