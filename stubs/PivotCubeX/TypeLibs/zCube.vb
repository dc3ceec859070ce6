' Stand-in for the zCube type library (the PivotCube OLAP kernel that the PivotCubeX ActiveX control
' is built on). The PivotCubeX interop (037) and its wrapper (016) name these types only in member
' signatures; no code reads their members. The enum members mirror the PivotCubeXLib enums of the
' same role (TxDimensionCaptionFormat, TxMapMeasureViewType, TxCalcType) and the measure operations
' listed in the control's language file.
Namespace zCube

    ''' <summary>A header cell of the cube's map, handed to the drop-down chart event.</summary>
    Public Interface ICell
    End Interface

    Public Enum TDimensionCaptionFormat
        dcfValue = 0
        dcfDescription = 1
        dcfFormatted = 2
        dcfDescAsHint = 3
    End Enum

    Public Enum TMeasureViewType
        mvtValue = 0
        mvtRowPercent = 1
        mvtColumnPercent = 2
        mvtRecordCount = 3
        mvtRankByColumn = 4
        mvtRankByRow = 5
        mvtSubPrevCol = 6
        mvtSubPrevRow = 7
        mvtAddPrevCol = 8
        mvtAddPrevRow = 9
        mvtRunningTotal = 10
    End Enum

    Public Enum TMeasureViewOperation
        mvoValue = 0
        mvoSubtract = 1
        mvoAdd = 2
        mvoDivide = 3
        mvoMultiply = 4
    End Enum

    Public Enum TMeasureType
        ctSumma = 0
        ctCount = 1
        ctAverage = 2
        ctMax = 3
        ctMin = 4
    End Enum

End Namespace
