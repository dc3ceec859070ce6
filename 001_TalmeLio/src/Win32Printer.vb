' Wraps one winspool printer handle. Open obtains it with use access, GetPrinterInfo2 and
' DocumentProperties query the printer through it, and Close or Dispose release it. The handle
' lives in mhPrinter, which is IntPtr.Zero whenever no printer is open. Open refuses to run while
' a handle is held, so a caller must Close before opening another printer. A failed open or close
' raises an exception that includes the Win32 error code.
Option Strict On

Imports Draderex.Utils
Imports System.Runtime.InteropServices

Public NotInheritable Class Win32Printer
    Implements IDisposable

    ''' <summary>
    ''' Carries the Win32 error code as exceptionCode, so callers can compare it with the ERROR_
    ''' constants below.
    ''' </summary>
    Public Class Win32PrinterException
        Inherits RVException

        Public Sub New(ByVal strMessage As String, ByVal exceptionCode As Integer, ByVal strSource As String)
            MyBase.New(strMessage, exceptionCode, strSource)
        End Sub

        Public Sub New(ByVal strMessage As String, ByVal strSource As String)
            MyBase.New(strMessage, strSource)
        End Sub
    End Class

    ''' <summary>
    ''' Takes the printer name as an ANSI string and writes the handle into phPrinter; a return of 0
    ''' means failure.
    ''' </summary>
    Private Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" ( _
                ByVal pPrinterName As String, _
                ByRef phPrinter As IntPtr, _
                ByRef pDefault As Win32Printer.PRINTER_DEFAULTS) As Integer

    Private Declare Function ClosePrinter Lib "winspool.drv" ( _
                ByVal hPrinter As IntPtr) As Integer

    ''' <summary>
    ''' fMode combines the DM_ flags; with fMode 0 and no buffers the call returns the byte size of
    ''' DEVMODE buffer the driver needs.
    ''' </summary>
    Public Declare Function DocumentProperties Lib "winspool.drv" _
        Alias "DocumentPropertiesA" _
        (ByVal hwnd As IntPtr, _
         ByVal hPrinter As IntPtr, _
         ByVal pDeviceName As String, _
         ByVal pDevModeOutput() As Byte, _
         ByVal pDevModeInput() As Byte, _
         ByVal fMode As Integer) As Integer

    ''' <summary>
    ''' Fills a PRINTER_INFO level structure into pPrinter, with cbBuf counted in bytes; when the
    ''' buffer is too small it returns False and sets pcbNeeded.
    ''' </summary>
    Private Declare Function GetPrinterInfo2 Lib "winspool.drv" _
        Alias "GetPrinterA" ( _
        ByVal hPrinter As IntPtr, _
        ByVal Level As Integer, _
        ByVal pPrinter() As Integer, _
        ByVal cbBuf As Integer, _
        ByRef pcbNeeded As Integer) As Boolean

    ''' <summary>
    ''' Field order must follow the native PRINTER_DEFAULTS, because the structure is passed by
    ''' reference to OpenPrinter.
    ''' </summary>
    Private Structure PRINTER_DEFAULTS
        Public pDatatype As String
        Public pDevMode As IntPtr
        Public intAccessMask As Integer
    End Structure

    Public Const DM_ORIENTATION As Integer = &H1
    Public Const DMORIENT_PORTRAIT As Integer = &H1
    Public Const DMORIENT_LANDSCAPE As Integer = &H2

    ''' <summary>
    ''' Both groups are the same fMode bits under two naming schemes, e.g. DM_IN_BUFFER Or
    ''' DM_OUT_BUFFER = 10 = DM_MODIFY Or DM_COPY.
    ''' </summary>
    Public Const DM_MODIFY As Integer = 8
    Public Const DM_PROMPT As Integer = 4
    Public Const DM_COPY As Integer = 2
    Public Const DM_UPDATE As Integer = 1

    Public Const DM_IN_BUFFER As Integer = 8
    Public Const DM_IN_PROMPT As Integer = 4
    Public Const DM_OUT_BUFFER As Integer = 2
    Public Const DM_OUT_DEFAULT As Integer = 1

    ''' <summary>
    ''' Win32 error codes, for comparing with the code held by a Win32PrinterException.
    ''' </summary>
    Public Const ERROR_PRINTER_DRIVER_ALREADY_INSTALLED As Integer = 1795
    Public Const ERROR_UNKNOWN_PRINTER_DRIVER As Integer = 1797
    Public Const ERROR_INVALID_PRINTER_NAME As Integer = 1801
    Public Const ERROR_PRINTER_ALREADY_EXISTS As Integer = 1802
    Public Const ERROR_INVALID_PRINTER_COMMAND As Integer = 1803
    Public Const ERROR_PRINTER_DELETED As Integer = 1905
    Public Const ERROR_INVALID_PRINTER_STATE As Integer = 1906
    Public Const ERROR_PRINTER_DRIVER_IN_USE As Integer = 3001
    Public Const ERROR_PRINTER_HAS_JOBS_QUEUED As Integer = 3009
    Public Const ERROR_PRINTER_NOT_FOUND As Integer = 3012
    Public Const ERROR_PRINTER_DRIVER_WARNED As Integer = 3013
    Public Const ERROR_PRINTER_DRIVER_BLOCKED As Integer = 3014

    ''' <summary>
    ''' Access level requested by Open, enough to print on and query the printer.
    ''' </summary>
    Private Const PRINTER_ACCESS_USE As Integer = 8

    ''' <summary>
    ''' IntPtr.Zero means no printer is open; Open and Close both test it.
    ''' </summary>
    Private mhPrinter As IntPtr = IntPtr.Zero
    Private mblnDisposed As Boolean = False

    Public Sub Open(ByVal strPrinterName As String)

        If mhPrinter.Equals(IntPtr.Zero) = False Then
            'The job object is already open.  It should be closed before being reopened.
            Throw New System.Exception("Printer device is already open.")
        End If

        ' pDatatype is left Nothing, so the printer's default datatype applies.
        Dim printerDefaults As PRINTER_DEFAULTS
        printerDefaults.pDevMode = IntPtr.Zero
        printerDefaults.intAccessMask = PRINTER_ACCESS_USE

        ' OpenPrinter writes the handle straight into mhPrinter through its ByRef argument.
        If OpenPrinter(strPrinterName, mhPrinter, printerDefaults) = 0 Then
            'Raise an exception.
            Dim strMessage As String
            Dim strPrinter As String
            ' An empty or Nothing name gets generic wording in the message.
            If strPrinterName IsNot Nothing AndAlso strPrinterName.Length > 0 Then
                strPrinter = "printer " & strPrinterName
            Else
                strPrinter = "selected printer"
            End If
            strMessage = "The DRADEREX Report Viewer is unable to use the " & _
                    strPrinter & " because the driver is returning an error." & ControlChars.NewLine & _
                    Win32API.GetLastError & ControlChars.NewLine & _
                    "Please select a different printer or correct the problem with the driver or printer." + ControlChars.NewLine + _
                    "This may require updating the printer driver by downloading an updated driver from the" + ControlChars.NewLine + _
                    "printer manufacturer's website."
            Throw New Win32PrinterException(strMessage, _
                        Win32API.GetLastError, "Win32Printer.Open")
        End If

    End Sub

    Public Sub Close()

        If mhPrinter.Equals(IntPtr.Zero) Then
            'The job object is already closed.
        Else
            ' If ClosePrinter fails, the throw leaves mhPrinter set, so Open keeps refusing and a
            ' later Close tries again.
            If ClosePrinter(mhPrinter) = 0 Then
                'Raise exception.
                Throw New System.Exception("Failed to close the printer device.  Error = " & _
                            Win32API.GetLastError.ToString)
            End If
            mhPrinter = IntPtr.Zero
        End If

    End Sub

    ''' <summary>
    ''' Forwards to the shared Declare with the open handle. Typical use is two calls: one with a
    ''' small buffer to learn pcbNeeded, then one with a buffer of pcbNeeded bytes, allocated as
    ''' pcbNeeded \ 4 rounded up because the buffer is Integer.
    ''' </summary>
    Public Function GetPrinterInfo2(ByVal Level As Integer, _
            ByVal pPrinter() As Integer, ByVal cbBuf As Integer, _
            ByRef pcbNeeded As Integer) As Boolean

        GetPrinterInfo2 = Win32Printer.GetPrinterInfo2(mhPrinter, _
            Level, pPrinter, cbBuf, pcbNeeded)

    End Function

    ''' <summary>
    ''' The open printer handle, or IntPtr.Zero, for passing to DocumentProperties as hPrinter.
    ''' </summary>
    Public ReadOnly Property Handle() As IntPtr
        Get
            Return mhPrinter
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' If Close throws, the error is shown to the user instead of propagating, and mblnDisposed
    ''' stays False, so a later Dispose calls Close again.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not Me.mblnDisposed Then
                If disposing Then
                    Close()
                End If
            End If
            mblnDisposed = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in Win32Printer.Dispose.", ex)
        End Try
    End Sub

End Class
