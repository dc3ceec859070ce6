' Turns the program's argument list into report-printing settings: a report path followed by slash
' options such as /P, /B, /S, /D, /C, /O, /PDF, /PB and /PE. Parse first rejoins arguments that
' were split at spaces inside double quotes. It shrinks the shared argument array in place while
' doing so, then hands off to ParseOptions. ParseOptions walks that array once and fills the
' private fields that the read-only properties expose. The string-array constructor runs Parse at
' once and reports any failure through GarreFenDlg.ShowError, while the parameterless one only
' loads the arguments, so its properties keep their defaults until Parse is called. Bad input
' stops parsing with a CommandLineException whose HResult is a CommandLineErrors code.
Option Explicit On
Imports System
Imports System.ApplicationException
Imports System.Drawing.Printing
Imports Draderex.Utils

Public Class CommandLine
    ''' <summary>
    ''' Argument array with the program name at index 0. Parse overwrites and resizes it, so after
    ''' parsing it holds the merged arguments and NumberOfProgramArguments counts those, not the
    ''' original pieces.
    ''' </summary>
    Private mstrCmdLineArgs As String()
    Private mstrReportPathName As String = String.Empty
    Private mstrPrinterName As String = String.Empty
    Private mblnPrintOnly As Boolean
    ''' <summary>
    ''' Stays zero until /B is parsed; zero is not one of the bins /B can set, which is why
    ''' mblnPaperSourceKindSpecified exists.
    ''' </summary>
    Private mPaperSourceKind As PaperSourceKind
    ''' <summary>
    ''' Stays zero, which is PaperKind.Custom, until /S is parsed, so mblnPaperKindSpecified is what
    ''' tells a chosen size from the default.
    ''' </summary>
    Private mPaperKind As PaperKind
    Private mblnExportToPDF As Boolean = False
    Private mintBeginPage As Integer = 0
    Private mintEndPage As Integer = 0
    Private mblnPaperKindSpecified As Boolean = False
    Private mblnPaperSourceKindSpecified As Boolean = False
    ''' <summary>
    ''' Remains NotSpecified unless /O supplies PORTRAIT or LANDSCAPE.
    ''' </summary>
    Private mReportOrientation As ReportOrientation = ReportOrientation.NotSpecified
    ''' <summary>
    ''' Zero is not Simplex, Vertical or Horizontal, the only values /D assigns, so zero here means
    ''' no duplex was requested.
    ''' </summary>
    Private mDuplex As Duplex = CType(0, Duplex)
    ''' <summary>
    ''' Zero means /C was not given; any value, even zero or negative, is taken from /C as converted
    ''' by CInt.
    ''' </summary>
    Private mintCopies As Integer = 0

    Public Sub New()
        'Constructors for the String array param version overload New() so that the
        'Environment.GetCommandLineArgs method is called internally to obtain the
        'command line arguments
        mintCopies = 0
        ' GetCommandLineArgs puts the executable name at index 0, matching the layout Parse and
        ' ParseOptions expect, but nothing is parsed here.
        mstrCmdLineArgs = System.Environment.GetCommandLineArgs()
    End Sub

    ''' <summary>
    ''' The caller's array must also carry a program name at index 0, because parsing starts at
    ''' index 1.
    ''' </summary>
    Public Sub New(ByVal commandLineArgs() As String)
        Try
            ' The caller's array itself is stored, so the in-place merging in Parse writes into
            ' the array the caller passed.
            mstrCmdLineArgs = commandLineArgs
            ' Parsing happens during construction, so the properties are ready as soon as New
            ' returns without error.
            Call Parse()
        Catch ex As Exception
            ' The exception is shown and not rethrown, so the object is still created, holding
            ' whatever fields were set before the failing option.
            GarreFenDlg.ShowError("An error occurred in New.", ex)
        Finally
        End Try
    End Sub

    'Properties
    Public ReadOnly Property NumberOfProgramArguments() As Integer
        Get
            'Ignore the first argument as it is the program name
            Return mstrCmdLineArgs.Length - 1
        End Get
    End Property

    ''' <summary>
    ''' True only after a /B value matched one of the known bin names.
    ''' </summary>
    Public ReadOnly Property PaperSouceKindSpecified() As Boolean
        Get
            PaperSouceKindSpecified = mblnPaperSourceKindSpecified
        End Get
    End Property

    Public ReadOnly Property PaperSourceKind() As PaperSourceKind
        Get
            PaperSourceKind = mPaperSourceKind
        End Get
    End Property

    ''' <summary>
    ''' True only after a /S value matched one of the known paper size names.
    ''' </summary>
    Public ReadOnly Property PaperKindSpecified() As Boolean
        Get
            PaperKindSpecified = mblnPaperKindSpecified
        End Get
    End Property

    Public ReadOnly Property PaperKind() As PaperKind
        Get
            PaperKind = mPaperKind
        End Get
    End Property

    ''' <summary>
    ''' Returns zero when /D was absent; LONG and SHORT arrive here already mapped to Vertical and
    ''' Horizontal.
    ''' </summary>
    Public ReadOnly Property Duplex() As Duplex
        Get
            Duplex = mDuplex
        End Get
    End Property

    ''' <summary>
    ''' Zero when /C was not given.
    ''' </summary>
    Public ReadOnly Property Copies() As Integer
        Get
            Copies = mintCopies
        End Get
    End Property

    Public ReadOnly Property ReportOrientationType() As ReportOrientation
        Get
            ReportOrientationType = mReportOrientation
        End Get
    End Property

    ''' <summary>
    ''' Empty until ParseOptions accepts the first argument, and stays empty when only the program
    ''' name was passed.
    ''' </summary>
    Public ReadOnly Property ReportPathName() As String
        Get
            ReportPathName = mstrReportPathName
        End Get
    End Property

    ''' <summary>
    ''' Empty when /P was absent or was followed directly by another slash option or by nothing.
    ''' </summary>
    Public ReadOnly Property PrinterName() As String
        Get
            PrinterName = mstrPrinterName
        End Get
    End Property

    Public ReadOnly Property PrintOnly() As Boolean
        Get
            PrintOnly = mblnPrintOnly
        End Get
    End Property

    Public ReadOnly Property ExportToPDF() As Boolean
        Get
            ExportToPDF = mblnExportToPDF
        End Get
    End Property

    ''' <summary>
    ''' Zero unless /PB was given; it is not compared with EndPage.
    ''' </summary>
    Public ReadOnly Property BeginPage() As Integer
        Get
            BeginPage = mintBeginPage
        End Get
    End Property

    Public ReadOnly Property EndPage() As Integer
        Get
            EndPage = mintEndPage
        End Get
    End Property

    'Method to parse the arguments
    Public Sub Parse()
        ' Index being scanned; it is moved back after a merge so scanning resumes just past the
        ' merged argument.
        Dim intCnt As Integer
        Dim intEndArgCntr As Integer
        ' Index of the argument that opened a quote, or -1 while none is pending.
        Dim intPosArg_Beg As Integer
        Dim intLastArg_End As Integer
        Dim strComposite As String
        Dim intJoinCntr As Integer
        Dim intUBound As Integer
        Dim intShiftCntr As Integer

        ' With only the program name present no options are parsed and no exception is raised,
        ' leaving every property at its default.
        If mstrCmdLineArgs.Length = 1 Then
            ' Only app specified on command line, no options necessary.
        Else
            'May need to concatenate program arguments
            'that have been incorrectly separated with spaces
            'Start with initial values for the doublequote counters
            'These are needed because multiple enclosing doublequotes
            'may exist
            intPosArg_Beg = -1
            ' Both markers start at -1 so that a pending quote is recognised by the marker no
            ' longer being -1.
            intEndArgCntr = -1
            ' The For bound is evaluated once, before any merge shrinks the array.
            For intCnt = 1 To mstrCmdLineArgs.Length - 1
                ' Because the bound above is fixed, this guard stops the loop once merges have
                ' shortened the array below it.
                If intCnt > mstrCmdLineArgs.Length - 1 Then Exit For
                ' The opening marker is set only once per quoted group, so a later argument that
                ' also starts with a quote does not move it.
                If intPosArg_Beg = -1 Then
                    'It is still possible that intPosArg_Beg may become
                    'determined in a subsequent pass through the code in
                    'this module.  To allow it to happen, the following
                    'test is tried if it is still -1.
                    If mstrCmdLineArgs(intCnt).Chars(0) = """"c Then
                        intPosArg_Beg = intCnt
                    End If
                End If
                ' The closing marker is likewise set only once, at the first argument ending in a
                ' quote.
                If intEndArgCntr = -1 Then
                    'Ditto for intEndArgCntr
                    If mstrCmdLineArgs(intCnt).Chars(mstrCmdLineArgs(intCnt).Length - 1) = """"c Then
                        intEndArgCntr = intCnt
                    End If
                End If
                ' A closing quote after the opening one triggers a merge; e.g. app, "C:\My,
                ' Reports\x.rpt", /P gives opening 1 and closing 2, so items 1 and 2 are joined.
                If intEndArgCntr > intPosArg_Beg Then
                    strComposite = String.Empty
                    For intJoinCntr = intPosArg_Beg To intEndArgCntr
                        ' Pieces are joined with one space between them, and an empty piece adds
                        ' only a space, so the spacing between the original words is rebuilt.
                        If mstrCmdLineArgs(intJoinCntr).Length > 0 Then
                            strComposite = strComposite & mstrCmdLineArgs(intJoinCntr)
                            If intJoinCntr < intEndArgCntr Then
                                strComposite = strComposite & Space(1)
                            End If
                        Else
                            strComposite = strComposite & Space(1)
                        End If
                    Next
                    ' The joined text, quote characters included, replaces the opening argument;
                    ' with the example it becomes "C:\My Reports\x.rpt" with both quotes kept.
                    mstrCmdLineArgs(intPosArg_Beg) = strComposite
                    'Remove the arguments which were concatenated above
                    intLastArg_End = mstrCmdLineArgs.Length - 1
                    ' Arguments after the closing one slide left to sit just after the merged one;
                    ' in the example /P moves from index 3 to index 2.
                    For intShiftCntr = intEndArgCntr + 1 To intLastArg_End
                        mstrCmdLineArgs(intPosArg_Beg + 1 + intShiftCntr - (intEndArgCntr + 1)) = mstrCmdLineArgs(intShiftCntr)
                    Next intShiftCntr
                    ' The new upper bound drops the number of absorbed arguments: 3 - (2 - 1) = 2,
                    ' so the example ends as app, the merged path, /P.
                    intUBound = intLastArg_End - (intEndArgCntr - intPosArg_Beg)
                    'Readjust size of argument array
                    ReDim Preserve mstrCmdLineArgs(intUBound)
                    ' Setting the counter to the merged index makes Next continue with the
                    ' argument that followed the group.
                    intCnt = intPosArg_Beg
                    intPosArg_Beg = -1
                    intEndArgCntr = -1
                ElseIf intEndArgCntr = intPosArg_Beg Then
                    intPosArg_Beg = -1
                    intEndArgCntr = -1
                End If
            Next
            'Parse all the command line options
            Call ParseOptions()
        End If
    End Sub

    'Function that parses the command line options entered by the user (if any)
    Private Sub ParseOptions()
        ' Set when an option has consumed the next argument as its value, so the loop skips that
        ' value on its next pass.
        Dim blnOptionSet As Boolean = False
        Dim intCntr As Integer
        Dim strOption As String
        Dim intUBound As Integer
        Dim strBinName As String
        Dim strSizeName As String
        Dim strDuplexString As String
        Dim strOrientationString As String

        ' The first argument after the program name is always taken as the report path, never as
        ' an option.
        If mstrCmdLineArgs.Length > 1 Then
            'Get first command line argument - this value must be
            'a valid pathspec to a vbreport layout
            ' An absolute path of a system whose paths start with "/" is a report path too, when the
            ' file is there.
            If mstrCmdLineArgs(1).Chars(0) <> "/"c OrElse System.IO.File.Exists(mstrCmdLineArgs(1)) Then
                ' A first argument starting with "/" counts as a path only when a file exists
                ' there; otherwise it is taken as a misplaced option.
                mstrReportPathName = mstrCmdLineArgs(1)
            Else
                Throw New CommandLineException( _
                    "First command argument must be the report pathname.", _
                    CommandLineErrors.CME_FIRST_COMMAND_ARGUMENT_MUST_BE_PATHNAME, _
                    "CommandLine.ParseOptions")
            End If
        End If
        intUBound = mstrCmdLineArgs.Length - 1
        ' Options begin at index 2 because index 1 already holds the report path.
        For intCntr = 2 To intUBound
            If blnOptionSet Then
                blnOptionSet = False
            Else
                ' Only the option itself is upper-cased; the values that follow it are matched as
                ' typed, so /b standard is rejected while /b STANDARD is accepted.
                strOption = mstrCmdLineArgs(intCntr).ToUpper()
                Select Case strOption
                    ' The printer name is optional, so /P with nothing after it, or with another
                    ' option after it, turns on print-only mode with an empty printer name.
                    Case "/P"
                        mblnPrintOnly = True
                        ' The check against the last index keeps the look-ahead at intCntr + 1
                        ' inside the array.
                        If intCntr < mstrCmdLineArgs.Length - 1 Then
                            If mstrCmdLineArgs(intCntr + 1).Chars(0) <> "/"c Then
                                'Printer name is expected to follow
                                mstrPrinterName = mstrCmdLineArgs(intCntr + 1)
                                blnOptionSet = True
                            End If
                        End If
                    Case "/B"
                        If intCntr < mstrCmdLineArgs.Length - 1 Then
                            If mstrCmdLineArgs(intCntr + 1).Chars(0) <> "/"c Then
                                blnOptionSet = True
                                strBinName = mstrCmdLineArgs(intCntr + 1)
                                Select Case strBinName
                                    ' Several names share a bin: STANDARD and UPPER both give
                                    ' Upper, ALTERNATE and LOWER both give Lower, while ENVMANUAL
                                    ' gives ManualFeed and MANUAL gives Manual.
                                    Case "STANDARD"
                                        mPaperSourceKind = PaperSourceKind.Upper
                                    Case "ALTERNATE"
                                        mPaperSourceKind = PaperSourceKind.Lower
                                    Case "AUTO"
                                        mPaperSourceKind = PaperSourceKind.AutomaticFeed
                                    Case "CASSETTE"
                                        mPaperSourceKind = PaperSourceKind.Cassette
                                    Case "ENVELOPE"
                                        mPaperSourceKind = PaperSourceKind.Envelope
                                    Case "ENVMANUAL"
                                        mPaperSourceKind = PaperSourceKind.ManualFeed
                                    Case "LARGECAPACITY"
                                        mPaperSourceKind = PaperSourceKind.LargeCapacity
                                    Case "LARGEFMT"
                                        mPaperSourceKind = PaperSourceKind.LargeFormat
                                    Case "LOWER"
                                        mPaperSourceKind = PaperSourceKind.Lower
                                    Case "MANUAL"
                                        mPaperSourceKind = PaperSourceKind.Manual
                                    Case "MIDDLE"
                                        mPaperSourceKind = PaperSourceKind.Middle
                                    Case "SMALLFMT"
                                        mPaperSourceKind = PaperSourceKind.SmallFormat
                                    Case "TRACTOR"
                                        mPaperSourceKind = PaperSourceKind.TractorFeed
                                    Case "UPPER"
                                        mPaperSourceKind = PaperSourceKind.Upper
                                    Case Else
                                        Throw New CommandLineException( _
                                            "Invalid paper bin.", _
                                            CommandLineErrors.CME_INVALID_PAPER_BIN, _
                                            "CommandLine.ParseOptions")
                                End Select
                                ' Reached only after a bin name matched, since any other name
                                ' throws before this flag is set.
                                mblnPaperSourceKindSpecified = True
                            Else
                                ' Both a following option and a missing value raise the same error
                                ' code, so callers cannot tell the two apart.
                                Throw New CommandLineException( _
                                    "Paper bin argument expected following /B option.", _
                                    CommandLineErrors.CME_PAPER_BIN_ARGUMENT_EXPECTED, _
                                    "CommandLine.ParseOptions")
                            End If
                        Else
                            Throw New CommandLineException( _
                                "Paper bin argument expected following /B option.", _
                                CommandLineErrors.CME_PAPER_BIN_ARGUMENT_EXPECTED, _
                                "CommandLine.ParseOptions")
                        End If
                    Case "/S"
                        ' UBound gives the same last index as Length - 1 used by /P and /B, so the
                        ' look-ahead rule is the same for every option.
                        If intCntr < UBound(mstrCmdLineArgs) Then
                            If Left(mstrCmdLineArgs(intCntr + 1), 1) <> "/" Then
                                blnOptionSet = True
                                strSizeName = mstrCmdLineArgs(intCntr + 1)
                                ' Each size name maps to the matching
                                ' System.Drawing.Printing.PaperKind member; the ENV names select
                                ' envelope sizes.
                                Select Case strSizeName
                                    Case "LETTER"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Letter
                                    Case "LEGAL"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Legal
                                    Case "10X14"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Standard10x14
                                    Case "11X17"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Standard11x17
                                    Case "A3"
                                        mPaperKind = System.Drawing.Printing.PaperKind.A3
                                    Case "A4"
                                        mPaperKind = System.Drawing.Printing.PaperKind.A4
                                    Case "A4SMALL"
                                        mPaperKind = System.Drawing.Printing.PaperKind.A4Small
                                    Case "A5"
                                        mPaperKind = System.Drawing.Printing.PaperKind.A5
                                    Case "B4"
                                        mPaperKind = System.Drawing.Printing.PaperKind.B4
                                    Case "B5"
                                        mPaperKind = System.Drawing.Printing.PaperKind.B5
                                    Case "CSHEET"
                                        mPaperKind = System.Drawing.Printing.PaperKind.CSheet
                                    Case "DSHEET"
                                        mPaperKind = System.Drawing.Printing.PaperKind.DSheet
                                    Case "ESHEET"
                                        mPaperKind = System.Drawing.Printing.PaperKind.ESheet
                                    Case "ENV9"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Number9Envelope
                                    Case "ENV10"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Number10Envelope
                                    Case "ENV11"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Number11Envelope
                                    Case "ENV12"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Number12Envelope
                                    Case "ENV14"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Number14Envelope
                                    Case "ENVB4"
                                        mPaperKind = System.Drawing.Printing.PaperKind.B4Envelope
                                    Case "ENVB5"
                                        mPaperKind = System.Drawing.Printing.PaperKind.B5Envelope
                                    Case "ENVB6"
                                        mPaperKind = System.Drawing.Printing.PaperKind.B6Envelope
                                    Case "ENVC3"
                                        mPaperKind = System.Drawing.Printing.PaperKind.C3Envelope
                                    Case "ENVC4"
                                        mPaperKind = System.Drawing.Printing.PaperKind.C4Envelope
                                    Case "ENVC5"
                                        mPaperKind = System.Drawing.Printing.PaperKind.C5Envelope
                                    Case "ENVC6"
                                        mPaperKind = System.Drawing.Printing.PaperKind.C6Envelope
                                    Case "ENVC65"
                                        mPaperKind = System.Drawing.Printing.PaperKind.C65Envelope
                                    Case "ENVDL"
                                        mPaperKind = System.Drawing.Printing.PaperKind.DLEnvelope
                                    Case "ENVITALY"
                                        mPaperKind = System.Drawing.Printing.PaperKind.ItalyEnvelope
                                    Case "ENVMONARCH"
                                        mPaperKind = System.Drawing.Printing.PaperKind.MonarchEnvelope
                                    Case "ENVPERSONAL"
                                        mPaperKind = System.Drawing.Printing.PaperKind.PersonalEnvelope
                                    Case "EXECUTIVE"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Executive
                                    Case "FANFOLDLGLGERMAN"
                                        mPaperKind = System.Drawing.Printing.PaperKind.GermanLegalFanfold
                                    Case "FANFOLDSTDGERMAN"
                                        mPaperKind = System.Drawing.Printing.PaperKind.GermanStandardFanfold
                                    Case "FANFOLDUS"
                                        mPaperKind = System.Drawing.Printing.PaperKind.USStandardFanfold
                                    Case "FOLIO"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Folio
                                    Case "LEDGER"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Ledger
                                    Case "LETTERSMALL"
                                        mPaperKind = System.Drawing.Printing.PaperKind.LetterSmall
                                    Case "NOTE"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Note
                                    Case "QUARTO"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Quarto
                                    Case "STATEMENT"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Statement
                                    Case "TABLOID"
                                        mPaperKind = System.Drawing.Printing.PaperKind.Tabloid
                                    Case Else
                                        Throw New CommandLineException( _
                                            "Invalid paper size.", _
                                            CommandLineErrors.CME_INVALID_PAPER_SIZE, _
                                            "CommandLine.ParseOptions")
                                End Select
                                ' As with /B, the flag is set only after a size name matched.
                                mblnPaperKindSpecified = True
                            Else
                                Throw New CommandLineException( _
                                    "Paper size argument expected following /S option.", _
                                    CommandLineErrors.CME_PAPER_SIZE_ARGUMENT_EXPECTED, _
                                    "CommandLine.ParseOptions")
                            End If
                        Else
                            Throw New CommandLineException( _
                                "Paper size argument expected following /S option.", _
                                CommandLineErrors.CME_PAPER_SIZE_ARGUMENT_EXPECTED, _
                                "CommandLine.ParseOptions")
                        End If
                    Case "/D"
                        If intCntr < UBound(mstrCmdLineArgs) Then
                            If Left(mstrCmdLineArgs(intCntr + 1), 1) <> "/" Then
                                blnOptionSet = True
                                strDuplexString = mstrCmdLineArgs(intCntr + 1)
                                ' Unlike /B and /S, no flag records that /D was given; callers
                                ' rely on mDuplex staying zero when it was not.
                                Select Case strDuplexString
                                    Case "SIMPLEX"
                                        mDuplex = System.Drawing.Printing.Duplex.Simplex
                                    Case "HORIZONTAL"
                                        mDuplex = System.Drawing.Printing.Duplex.Horizontal
                                    Case "VERTICAL"
                                        mDuplex = System.Drawing.Printing.Duplex.Vertical
                                    ' LONG and SHORT are aliases, so /D LONG and /D VERTICAL give
                                    ' the same setting.
                                    Case "LONG"
                                        'Equivalent to DMDUP_VERTICAL
                                        mDuplex = System.Drawing.Printing.Duplex.Vertical
                                    Case "SHORT"
                                        'Equivalent to DMDUP_HORIZONTAL
                                        mDuplex = System.Drawing.Printing.Duplex.Horizontal
                                    Case Else
                                        Throw New CommandLineException("Invalid duplex type.", _
                                            CommandLineErrors.CME_INVALID_DUPLEX_TYPE, _
                                            "CommandLine.ParseOptions")
                                End Select
                            Else
                                Throw New CommandLineException( _
                                    "Duplex type argument expected following /D option.", _
                                    CommandLineErrors.CME_DUPLEX_TYPE_ARGUMENT_EXPECTED, _
                                    "CommandLine.ParseOptions")
                            End If
                        Else
                            Throw New CommandLineException( _
                                "Duplex type argument expected following /D option.", _
                                CommandLineErrors.CME_DUPLEX_TYPE_ARGUMENT_EXPECTED, _
                                "CommandLine.ParseOptions")
                        End If
                    Case "/C"
                        If intCntr < UBound(mstrCmdLineArgs) Then
                            If Left(mstrCmdLineArgs(intCntr + 1), 1) <> "/" Then
                                blnOptionSet = True
                                ' CInt converts the text, so a non-numeric value raises a
                                ' conversion exception rather than a CommandLineException, and a
                                ' value like 2.5 is rounded.
                                mintCopies = CInt(mstrCmdLineArgs(intCntr + 1))
                            Else
                                Throw New CommandLineException( _
                                    "# of copies argument expected following /C option.", _
                                    CommandLineErrors.CME_NO_OF_COPIES_ARGUMENT_EXPECTED, _
                                    "CommandLine.ParseOptions")
                            End If
                        Else
                            Throw New CommandLineException( _
                                "# of copies argument expected following /C option.", _
                                CommandLineErrors.CME_NO_OF_COPIES_ARGUMENT_EXPECTED, _
                                "CommandLine.ParseOptions")
                        End If
                    Case "/O"
                        If intCntr < UBound(mstrCmdLineArgs) Then
                            If Left(mstrCmdLineArgs(intCntr + 1), 1) <> "/" Then
                                blnOptionSet = True
                                strOrientationString = mstrCmdLineArgs(intCntr + 1)
                                Select Case strOrientationString
                                    Case "PORTRAIT"
                                        mReportOrientation = ReportOrientation.Portrait
                                    Case "LANDSCAPE"
                                        mReportOrientation = ReportOrientation.Landscape
                                    Case Else
                                        Throw New CommandLineException( _
                                            "Invalid orientation type.", _
                                            CommandLineErrors.CME_INVALID_ORIENTATION, _
                                            "CommandLine.ParseOptions")
                                End Select
                            Else
                                Throw New CommandLineException( _
                                    "Orientation argument expected following /O option.", _
                                    CommandLineErrors.CME_ORIENTATION_ARGUMENT_EXPECTED, _
                                    "CommandLine.ParseOptions")
                            End If
                        Else
                            Throw New CommandLineException( _
                                "Orientation argument expected following /O option.", _
                                CommandLineErrors.CME_ORIENTATION_ARGUMENT_EXPECTED, _
                                "CommandLine.ParseOptions")
                        End If
                    ' /PDF takes no value, so the next argument is treated as a new option.
                    Case "/PDF"
                        mblnExportToPDF = True
                    Case "/PB"
                        If intCntr < UBound(mstrCmdLineArgs) Then
                            If Left(mstrCmdLineArgs(intCntr + 1), 1) <> "/" Then
                                blnOptionSet = True
                                ' Converted the same way as /C, so a non-numeric page number fails
                                ' in CInt.
                                mintBeginPage = CInt(mstrCmdLineArgs(intCntr + 1))
                            Else
                                Throw New CommandLineException( _
                                    "Argument expected following /PB option.", _
                                    CommandLineErrors.CME_PAGE_BEGIN_ARGUMENT_EXPECTED, _
                                    "CommandLine.ParseOptions")
                            End If
                        Else
                            Throw New CommandLineException( _
                                "Argument expected following /PB option.", _
                                CommandLineErrors.CME_PAGE_BEGIN_ARGUMENT_EXPECTED, _
                                "CommandLine.ParseOptions")
                        End If
                    Case "/PE"
                        If intCntr < UBound(mstrCmdLineArgs) Then
                            If Left(mstrCmdLineArgs(intCntr + 1), 1) <> "/" Then
                                blnOptionSet = True
                                ' The end page is stored as given, with no check that it is at
                                ' least BeginPage.
                                mintEndPage = CInt(mstrCmdLineArgs(intCntr + 1))
                            Else
                                Throw New CommandLineException( _
                                    "Argument expected following /PE option.", _
                                    CommandLineErrors.CME_PAGE_END_ARGUMENT_EXPECTED, _
                                    "CommandLine.ParseOptions")
                            End If
                        Else
                            Throw New CommandLineException( _
                                "Argument expected following /PE option.", _
                                CommandLineErrors.CME_PAGE_END_ARGUMENT_EXPECTED, _
                                "CommandLine.ParseOptions")
                        End If
                    ' Any token that is not a known option lands here, including a stray value
                    ' such as a second path or a printer name after an option that takes none.
                    Case Else
                        Throw New CommandLineException( _
                            "Unrecognized command option.", _
                            CommandLineErrors.CME_UNRECOGNIZED_COMMAND_OPTION, _
                            "CommandLine.ParseOptions")
                End Select
            End If
        Next
    End Sub

    '*** Exception class implementation ***
    Public Class CommandLineException : Inherits System.ApplicationException

        ''' <summary>
        ''' The exception carries both a message and a numeric code, so callers can branch on
        ''' HResult instead of matching message text.
        ''' </summary>
        Public Sub New(ByVal strMessage As String, _
                       ByVal exceptionCode As Integer, _
                       ByVal strSource As String)
            MyBase.New(strMessage)
            ' Source records the method that threw, always given here as CommandLine.ParseOptions.
            MyBase.Source = strSource
            ' HResult holds a CommandLineErrors value, such as 1002 for an unknown paper bin.
            MyBase.HResult = exceptionCode
        End Sub

    End Class

    'Here are the possible exceptions that can be thrown by the courses of this class.
    Public Enum CommandLineErrors As Integer
        ''' <summary>
        ''' The codes run from 1001 to 1013, one for each distinct failure raised in ParseOptions.
        ''' </summary>
        CME_FIRST_COMMAND_ARGUMENT_MUST_BE_PATHNAME = 1001
        CME_INVALID_PAPER_BIN = 1002
        CME_PAPER_BIN_ARGUMENT_EXPECTED = 1003
        CME_NO_OF_COPIES_ARGUMENT_EXPECTED = 1004
        CME_INVALID_PAPER_SIZE = 1005
        CME_PAPER_SIZE_ARGUMENT_EXPECTED = 1006
        CME_INVALID_DUPLEX_TYPE = 1007
        CME_DUPLEX_TYPE_ARGUMENT_EXPECTED = 1008
        CME_UNRECOGNIZED_COMMAND_OPTION = 1009
        CME_ORIENTATION_ARGUMENT_EXPECTED = 1010
        CME_INVALID_ORIENTATION = 1011
        CME_PAGE_BEGIN_ARGUMENT_EXPECTED = 1012
        CME_PAGE_END_ARGUMENT_EXPECTED = 1013
    End Enum

    Public Enum enmNonStdDuplexValues As Integer
        DUPLEX_NOT_SPECIFIED = 0
        LONG_DUPLEX = -1
        SHORT_DUPLEX = -2
    End Enum

    ''' <summary>
    ''' NotSpecified is first and therefore zero, so it is the value mReportOrientation holds until
    ''' /O is parsed.
    ''' </summary>
    Public Enum ReportOrientation As Integer
        NotSpecified
        Portrait
        Landscape
    End Enum

End Class
