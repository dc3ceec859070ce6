''' <summary>
''' Enumerations shared by the DRADEREX controls.
''' </summary>
Public Module Main
#Region " Enumerations"
    ''' <summary>Enumeration of possible valid DRADEREX data types.</summary>
    ''' <remarks> <list>
    ''' <item>dtChar = A mnemonic identifier AlphaNumeric data type.</item>
    ''' <item>dtNum = A mnemonic identifier numerical data type (up to 31 digits).</item>
    ''' <item>dtNum0 to dtNum9 = mnemonic identifier numerical data type for 0 to 9 decimal places.</item>
    ''' <item>dtDig = A mnemonic identifier single numeric digit data type.</item>
    ''' <item>dtImp = A mnemonic identifier implied (blank filled.)</item>
    ''' <item>dtImp0 to dtImp9 = mnemonic identifier implied (0 filled) data type for 0 to 9 decimal places.</item>
    ''' <item>dtMDY = A mnemonic identifier month/day/year date format, mm/dd/yyyy.</item>
    ''' <item>dtDMY = A mnemonic identifier day/month/year date format, dd/mm/yyyy.</item>
    ''' <item>dtYMD = A mnemonic identifier year/month/day date format, yyyy/mm/dd.</item>
    ''' </list> </remarks>
    Enum draderexDataTypes
        ''' <summary>
        ''' Values are implicit and follow declaration order, e.g. dtNum0 = 2 and dtNum2 = 4.
        ''' Inserting a member shifts every later value.
        ''' </summary>
        dtChar
        dtNum
        dtNum0
        dtNum1
        dtNum2
        dtNum3
        dtNum4
        dtNum5
        dtNum6
        dtNum7
        dtNum8
        dtNum9
        dtDig
        dtImp
        dtImp0
        dtImp1
        dtImp2
        dtImp3
        dtImp4
        dtImp5
        dtImp6
        dtImp7
        dtImp8
        dtImp9
        dtMDY
        dtDMY
        dtYMD
    End Enum

    ''' <summary>Enumeration of possible valid DRADEREX field types.</summary>
    ''' <remarks>
    ''' <list>
    ''' <item>ftOptional</item>
    ''' <item>ftRequired</item>
    ''' <item>ftDisplay</item>
    ''' <item>ftProcess</item>
    ''' </list>
    ''' </remarks>
    Enum draderexFieldTypes
        ''' <summary>
        ''' The explicit values do not follow the remarks order: ftDisplay is 1 and ftRequired is 2.
        ''' </summary>
        ftOptional = 0
        ftDisplay = 1
        ftRequired = 2
        ftProcess = 3
    End Enum

    ''' <summary>Enumeration of possible valid date separators.</summary>
    ''' <remarks> <list>
    ''' <item>dash = '-'</item>
    ''' <item>slash = '/'</item>
    ''' </list> </remarks>
    Enum draderexDateSeparator
        ''' <summary>
        ''' dash is 0, so it is the default separator.
        ''' </summary>
        dash
        slash
    End Enum
#End Region

End Module
