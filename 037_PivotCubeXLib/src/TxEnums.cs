/*
 * Declares the integer-valued option sets that the pivot cube library uses for alignment,
 * aggregation, charting, data types, layout, printing, sorting and input state. Each enum carries
 * a fixed Guid from System.Runtime.InteropServices, which gives the type a stable identity for COM
 * interop. Every member has an explicit value, so these numbers stay the same even if members are
 * reordered or inserted. Three enums add alias members that reuse an existing value under a second
 * name.
 */
namespace PivotCubeXLib
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid is the type's interop identity, so changing it makes the type a different type to
    /// COM clients. The same holds for every enum below.
    /// </summary>
    [Guid("36843796-1281-41AB-BE14-DD721F9B92CE")]
    public enum TxAlignType
    {
        /// <summary>
        /// Zero is the default for an unset field of this type, so a fresh value reads as atNone.
        /// </summary>
        atNone = 0,
        atTop = 1,
        atBottom = 2,
        atLeft = 3,
        atRight = 4,
        atClient = 5,
        atCustom = 6,
    }

    [Guid("29452C3D-945A-472F-BA7B-7118CC74377B")]
    public enum TxCalcType
    {
        /// <summary>
        /// ctSumma is zero, so an unassigned TxCalcType reads as ctSumma rather than as a neutral
        /// choice.
        /// </summary>
        ctSumma = 0,
        ctCount = 1,
        ctAverage = 2,
        ctMax = 3,
        ctMin = 4,
        ctWAverage = 5,
        ctMedian = 6,
        ctVariance = 7,
        ctDeviation = 8,
        ctCoeffDeviation = 9,
        ct1stQuartile = 10,
        ct3rdQuartile = 11,
        ctInterQuartile = 12,
        ctQuartileDeviation = 13,
        ctCoeffQuartVariance = 14,
        ctSkewness = 15,
        ctKurtosis = 16,
        ctMeanAbsDiviation = 17,
        ctMeanStdError = 18,
        ctRepeatableSet = 19,
        ctCustom = 20,
    }

    [Guid("AE257BC1-E05B-4B05-B4F5-E01BDD276DF2")]
    public enum TxChartAxis
    {
        /// <summary>
        /// Members are listed out of numeric order. Because each value is explicit, only the
        /// numbers matter, and caNone (0) is the default.
        /// </summary>
        caRows = 2,
        caColumns = 3,
        caMeasures = 1,
        caNone = 0,
    }

    [Guid("DD3B073D-40DF-454C-972E-9547B2C6B8ED")]
    public enum TxChartSeriesType
    {
        cstLine = 0,
        cstBar = 1,
        cstHorizBar = 2,
        cstArea = 3,
        cstPoint = 4,
        cstPie = 5,
        cstFastLine = 6,
        cstShape = 7,
        cstGantt = 8,
        cstArrow = 9,
        cstBubble = 10,
    }

    [Guid("1A435550-EFE3-454E-8FE5-39CE5E9CB37C")]
    public enum TxCollapseStyleType
    {
        /// <summary>
        /// C# accepts a cast of any int, so (TxCollapseStyleType)5 compiles and carries no name.
        /// Use Enum.IsDefined where such input must be rejected.
        /// </summary>
        cstButtons = 0,
        cstGlyphs = 1,
    }

    [Guid("197D75EA-4A16-48A9-8169-69A1136DB639")]
    public enum TxDataSourceType
    {
        dstADO = 0,
        dstBDE = 1,
    }

    [Guid("DF09F44F-62AF-4FF7-AE77-343180EFC753")]
    public enum TxDataType
    {
        /// <summary>
        /// The numbers run without gaps from 0 to 37. Adding a new member needs the next free
        /// number, so existing values do not shift.
        /// </summary>
        dtUnknown = 0,
        dtString = 1,
        dtSmallInt = 2,
        dtInteger = 3,
        dtWord = 4,
        dtBoolean = 5,
        dtFloat = 6,
        dtCurrency = 7,
        dtBCD = 8,
        dtDate = 9,
        dtTime = 10,
        dtDateTime = 11,
        dtBytes = 12,
        dtVarBytes = 13,
        dtAutoInc = 14,
        dtBlob = 15,
        dtMemo = 16,
        dtGraphic = 17,
        dtFmtMemo = 18,
        dtParadoxOle = 19,
        dtDBaseOle = 20,
        dtTypeBinary = 21,
        dtCursor = 22,
        dtFixedChar = 23,
        dtWideString = 24,
        dtLargeInt = 25,
        dtADT = 26,
        dtArray = 27,
        dtReference = 28,
        dtDataSet = 29,
        dtOraBlob = 30,
        dtOraClob = 31,
        dtVariant = 32,
        dtInterface = 33,
        dtDispatch = 34,
        dtGuid = 35,
        dtTimeStamp = 36,
        dtMTBcd = 37,
    }

    [Guid("159081E8-5CF2-4298-8FB3-09F74BCEE7C2")]
    public enum TxDimensionCaptionFormat
    {
        dcfValue = 0,
        dcfDescription = 1,
        dcfFormatted = 2,
        dcfDescAsHint = 3,
    }

    [Guid("1B49F5E4-E812-4780-9449-BA8CE1D816AF")]
    public enum TxDimensionToolBar
    {
        dtbDim = 0,
        dtbCol = 1,
        dtbRow = 2,
    }

    [Guid("21A70569-6852-4554-B3C7-E3B8ACEABA64")]
    public enum TxDimensionType
    {
        /// <summary>
        /// dtFact is zero and is therefore the default dimension type.
        /// </summary>
        dtFact = 0,
        dtTable = 1,
        dtSQL = 2,
        dtRuntime = 3,
    }

    [Guid("290E170A-3B80-42B5-98F9-09A89B6F2959")]
    public enum TxDirectionType
    {
        dtAuto = 0,
        dtBottom = 1,
        dtLeft = 2,
        dtPop = 3,
        dtPush = 4,
        dtRight = 5,
        dtTop = 6,
    }

    [Guid("493C95DB-A88A-4BC1-9049-458E25DD3522")]
    public enum TxFactTableType
    {
        fttTable = 0,
        fttSQL = 1,
    }

    [Guid("C7D61CFC-8A31-466D-B0FC-6762A7589A25")]
    public enum TxForecastingType
    {
        ftMovingAverage = 0,
        ftWeightedMovingAverage = 1,
        ftDoubleExponentialSmoothing = 2,
        ftTripleExponentialSmoothing = 3,
    }

    [Guid("41B94D39-E1D5-4493-9F32-857646DE1A9B")]
    public enum TxGridPrintQuality
    {
        gpqNative = 0,
        gpqFlat = 1,
        /// <summary>
        /// The name is spelled gpqBlackWite. Code that looks it up by name, for example with
        /// Enum.Parse, must use that exact spelling.
        /// </summary>
        gpqBlackWite = 2,
        /// <summary>
        /// Name the cube control code uses for printing as the grid is drawn on screen.
        /// </summary>
        gpqAdaptive = gpqNative,
    }

    [Guid("65EFC83E-846A-4167-8AD5-4940D11C0C40")]
    public enum TxHeaderCellType
    {
        hctCell = 0,
        hctMeasure = 1,
        hctView = 2,
    }

    [Guid("327190A6-08D0-4E27-AA6B-EC99DC59F7D3")]
    public enum TxIntensityType
    {
        itLarge = 0,
        itLittle = 1,
        itLow = 2,
        itNormal = 3,
        itSmall = 4,
    }

    [Guid("957D76E3-8327-499C-94E0-25D4804E668F")]
    public enum TxMapMeasureViewType
    {
        mvtValue = 0,
        mvtRowPercent = 1,
        mvtColumnPercent = 2,
        mvtRecordCount = 3,
        mvtRankByColumn = 4,
        mvtRankByRow = 5,
        mvtSubPrevCol = 6,
        mvtSubPrevRow = 7,
        mvtAddPrevCol = 8,
        mvtAddPrevRow = 9,
        mvtRunningTotal = 10,
    }

    [Guid("7748A7EE-77A0-4424-AD83-AE2652B381A9")]
    public enum TxMeasureFilterType
    {
        /// <summary>
        /// mftNoFilter is zero, so a default-initialized filter type means no filter.
        /// </summary>
        mftNoFilter = 0,
        mftValue = 1,
        mftRowPercent = 2,
        mftColumnPercent = 3,
    }

    [Guid("F0C7D9AD-E613-4F36-8E07-F447580064D8")]
    public enum TxMouseButton
    {
        mbLeft = 0,
        mbRight = 1,
        mbMiddle = 2,
    }

    [Guid("1AB66B10-C3CF-4B00-AFA3-60A3F7E42B14")]
    public enum TxOptimizeType
    {
        otNone = 0,
        otLow = 1,
        otNormal = 2,
        otGood = 3,
        otHigh = 4,
        otFull = 5,
    }

    [Guid("51D82343-3F55-434B-B622-83EA68FB2E50")]
    public enum TxPivotGridTotalsType
    {
        pvgtDisabled = 0,
        pvgtFixed = 1,
        pvgtAtEnd = 2,
        pvgtAtStart = 3,
        /// <summary>
        /// Name the cube control code uses for totals shown after the rows and columns they sum.
        /// </summary>
        gtRunTotals3 = pvgtAtEnd,
    }

    [Guid("1B538371-C661-4AF7-8EEB-59EB489BD9FD")]
    public enum TxPrintScale
    {
        poNone = 0,
        poProportional = 1,
        poPrintToFit = 2,
    }

    [Guid("206E45DE-9A7A-4714-82A9-D4D5B36A56ED")]
    public enum TxShiftState
    {
        /// <summary>
        /// These values run in sequence; they are not bit flags, so they cannot be combined. For
        /// example, ssAlt | ssCtrl gives 1 | 2 = 3, which is ssLeft, not both keys.
        /// </summary>
        ssShift = 0,
        ssAlt = 1,
        ssCtrl = 2,
        ssLeft = 3,
        ssRight = 4,
        ssMiddle = 5,
        ssDouble = 6,
    }

    [Guid("6C222020-7C05-49E4-9BFD-5264896370F5")]
    public enum TxSortType
    {
        /// <summary>
        /// stNoSort is zero, so sorting is off unless a value is set.
        /// </summary>
        stNoSort = 0,
        stKeySort = 1,
        stNameSort = 2,
    }

    [Guid("A8D63959-6EF2-42E0-872E-BC34FEA4C89F")]
    public enum TxStyleType
    {
        stFlat = 0,
        /// <summary>
        /// stWinXP (2) is declared before stCtrl3D (1). The explicit numbers, not the listing
        /// order, decide the values.
        /// </summary>
        stWinXP = 2,
        stCtrl3D = 1,
        /// <summary>
        /// Names the cube control code uses for the same styles: a plain colour fill is the flat
        /// style, a gradient fill the XP style.
        /// </summary>
        gssColor = stFlat,
        /// <summary>
        /// gssGradient has the same value as stWinXP (2), just as gssColor matches stFlat (0).
        /// Enum.GetValues lists both names of each pair, and ToString on 2 may return either name,
        /// so compare by value, not by name string.
        /// </summary>
        gssGradient = stWinXP,
    }

    [Guid("4CACF5DE-C040-49C2-95CD-7DEFA5B1C8AF")]
    public enum TxToolBarType
    {
        ttDimensions = 0,
        ttColumns = 1,
        ttRows = 2,
        ttMeasures = 3,
    }

    [Guid("28B81A7B-FC4D-4346-9125-203069385873")]
    public enum TxWrapType
    {
        /// <summary>
        /// wtNone is zero and is the default wrap setting.
        /// </summary>
        wtNone = 0,
        wtYears = 1,
        wtMonth = 2,
        wtDays = 3,
        wtCustom = 4,
    }
}
