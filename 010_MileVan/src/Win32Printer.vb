' Sends raw bytes to a Windows printer through the winspool spooler API, wrapping its handle-based
' calls in one disposable object. Callers go Open, StartDoc, StartPage, one or more Write calls,
' then EndPage, EndDoc and Close. The printer handle, job id and page-started flag are shared by
' all methods and reset when their stage ends, so each closing method returns early when its stage
' is not active. Dispose runs the three closing steps in order and swallows their errors.
Imports System.Runtime.InteropServices

Friend NotInheritable Class Win32Printer
    Inherits Disposable

#Region "Windows API Calls"

    Private Const PRINTER_ACCESS_USE As Integer = 8

    ''' <summary>
    ''' The "A" aliases bind the ANSI entry points, so String arguments and structure fields are
    ''' marshalled as ANSI text.
    ''' </summary>
    Private Declare Function OpenPrinter Lib "winspool.drv" _
        Alias "OpenPrinterA" _
        (ByVal pPrinterName As String, _
        ByRef phPrinter As IntPtr, _
        ByRef pDefault As PRINTER_DEFAULTS) As Integer


    Private Declare Function ClosePrinter Lib "winspool.drv" _
        (ByVal hPrinter As IntPtr) As Integer

    Private Declare Function WritePrinter Lib "winspool.drv" _
        (ByVal hPrinter As IntPtr, _
        ByVal pBuf As Byte(), _
        ByVal cbBuf As Integer, _
        ByRef pcWritten As Integer) As Integer


    Private Declare Function StartDocPrinter Lib "winspool.drv" _
        Alias "StartDocPrinterA" _
        (ByVal hPrinter As IntPtr, _
        ByVal Level As Integer, _
        ByRef pDocInfo As DOC_INFO_1) As Integer

    Private Declare Function EndDocPrinter Lib "winspool.drv" _
        (ByVal hPrinter As IntPtr) As Integer

    Private Declare Function StartPagePrinter Lib "winspool.drv" _
        (ByVal hPrinter As IntPtr) As Integer

    Private Declare Function EndPagePrinter Lib "winspool.drv" _
        (ByVal hPrinter As IntPtr) As Boolean

    Private Declare Function GetPrinterInfo2 Lib "winspool.drv" _
        Alias "GetPrinterA" _
    (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByVal pPrinter As Integer(), ByVal cbBuf As Integer, ByRef pcbNeeded As Integer) As Boolean

    Private Structure PRINTER_DEFAULTS
        Dim pDatatype As String
        Dim pDevMode As IntPtr
        Dim intAccessMask As Integer
    End Structure

    Private Structure DOC_INFO_1
        Dim pDocName As String
        Dim pOutputFile As String
        Dim pDatatype As String
    End Structure

#End Region

#Region "Private Class Variables"

    ''' <summary>
    ''' A zero handle means no printer is open; Open refuses to run unless it is zero, and Close
    ''' sets it back.
    ''' </summary>
    Private mhPrinter As IntPtr = IntPtr.Zero
    Private mintJobId As Integer = 0
    Private mblnPageStarted As Boolean = False

#End Region

#Region "Public Class Methods"


    '  Constructor
    Public Sub New()

    End Sub

#End Region

#Region "Protected Class Methods"

    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        ' Check to see if the object has already been disposed of.
        If Not Me.HasBeenDisposed Then
            Try
                If blnDisposing Then
                    ' Free other state (managed objects).  
                End If

                ' Each step sits in the Finally of the one before, so EndDoc and Close are still
                ' attempted when an earlier step throws, and every exception is dropped so
                ' disposal itself does not fail.
                Try
                    EndPage()
                Catch objException As Exception
                Finally
                    Try
                        EndDoc()
                    Catch objException As Exception
                    Finally
                        Try
                            Close()
                        Catch objException As Exception
                        End Try
                    End Try
                End Try

            Finally
                ' Sits in a Finally, so the base Dispose is reached even if the teardown above
                ' throws.
                MyBase.Dispose(blnDisposing)
            End Try
        End If
    End Sub

#End Region

#Region "Public Class Methods"

    Public Sub Open(ByVal strPrinterName As String)

        Dim defaults As PRINTER_DEFAULTS

        If Not (mhPrinter = IntPtr.Zero) Then _
            Throw New PrinterException("Printer device is already open.", "Win32Printer.Open")

        defaults.pDevMode = IntPtr.Zero
        ' Only use access is requested; pDatatype stays Nothing and pDevMode is zero.
        defaults.intAccessMask = PRINTER_ACCESS_USE

        If (OpenPrinter(strPrinterName, mhPrinter, defaults) = 0) Then _
            Throw New PrinterException("Failed to open the printer device.  Error = " & Win32API.GetLastError, "Win32Printer.Open")

    End Sub

    Public Sub StartDoc(ByVal strDocumentName As String)

        Dim docinfo As DOC_INFO_1

        ' With an empty name every DOC_INFO_1 field stays Nothing, so the "RAW" data type is set
        ' only when a name is supplied.
        If Not strDocumentName.Equals(String.Empty) Then
            docinfo.pDocName = strDocumentName
            docinfo.pDatatype = "RAW"
        End If

        ' StartDocPrinter returns the spooler job id, with zero meaning failure; the stored id is
        ' what later tells EndDoc a document is open.
        mintJobId = StartDocPrinter(mhPrinter, 1, docinfo)

        If (mintJobId = 0) Then _
            Throw New PrinterException("Failed to start the document on the printer device.  Error = " & Win32API.GetLastError, "Win32Printer.StartDocPrinter")

    End Sub

    Public Sub StartPage()

        If (StartPagePrinter(mhPrinter) = 0) Then _
            Throw New PrinterException("Failed to start the page on the printer device.  Error = " & Win32API.GetLastError, "Win32Printer.StartDocPrinter")

        mblnPageStarted = True

    End Sub

    Public Sub Write(ByVal bytes As Byte(), ByVal intBytesToWrite As Integer)

        Dim intBytesWritten As Integer
        Dim bytesRemaining As Byte() = bytes

        While intBytesToWrite > 0
            ' WritePrinter may accept fewer bytes than asked, and intBytesWritten reports how
            ' many, so the loop repeats until the count reaches zero; a count of zero or less
            ' sends nothing.
            If (WritePrinter(mhPrinter, bytesRemaining, intBytesToWrite, intBytesWritten) = 0) Then _
                Throw New PrinterException("Failed to write to the printer device.  Error = " & Win32API.GetLastError, "Win32Printer.StartDocPrinter")

            intBytesToWrite -= intBytesWritten

            ' Keep only the bytes not yet accepted, so the next call continues from there.
            If intBytesToWrite > 0 Then
                ' For example, asking for 100 bytes when 60 are accepted leaves 40, so bytes 60 to
                ' 99 are copied into a new 40-byte array for the next call.
                Dim bytesNext(intBytesToWrite - 1) As Byte
                System.Array.Copy(bytesRemaining, intBytesWritten, bytesNext, 0, intBytesToWrite)
                bytesRemaining = bytesNext
            End If

        End While

    End Sub

    Public Sub EndPage()

        ' Don't try to end the page if we never sucessfully started a page.
        If Not mblnPageStarted Then Exit Sub

        If Not EndPagePrinter(mhPrinter) Then
            Throw New PrinterException("Failed to end the page on the printer device.  Error = " & Win32API.GetLastError, "Win32Printer.StartDocPrinter")
        End If

        ' Clearing the flag makes a second EndPage, including the one in Dispose, return at once.
        mblnPageStarted = False

    End Sub

    Public Sub EndDoc()

        ' Don't try to end the doc if we never started it sucessfully.
        If (mintJobId = 0) Then Exit Sub

        If (EndDocPrinter(mhPrinter) = 0) Then _
            Throw New PrinterException("Failed to end the document on the printer device.  Error = " & Win32API.GetLastError, "Win32Printer.StartDocPrinter")

        ' Zeroing the id makes later EndDoc calls return at once.
        mintJobId = 0

    End Sub

    Public Sub Close()

        ' Don't try to close the printer if we're already closed.
        If (mhPrinter = IntPtr.Zero) Then Exit Sub

        If (ClosePrinter(mhPrinter) = 0) Then _
            Throw New PrinterException("Failed to close the printer device.  Error = " & Win32API.GetLastError, "Win32Printer.StartDocPrinter")

        ' Zeroing the handle lets Open be called again and makes the Close in Dispose return at
        ' once.
        mhPrinter = IntPtr.Zero

    End Sub

    ''' <summary>
    ''' Forwards to the five-argument GetPrinterA declaration, passing the handle from Open; the
    ''' caller supplies the buffer and receives the needed size in pcbNeeded.
    ''' </summary>
    Public Function GetPrinterInfo2(ByVal Level As Integer, ByVal pPrinter As Integer(), ByVal cbBuf As Integer, ByRef pcbNeeded As Integer) As Boolean

        GetPrinterInfo2 = GetPrinterInfo2(mhPrinter, Level, pPrinter, cbBuf, pcbNeeded)

    End Function


#End Region

End Class
