Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' 标准的Win32原始格式打印操作，所谓原始格式，在这里的意思是
''' 不通过打印驱动程序转换的格式
''' </summary>
Public NotInheritable Class Win32Printer
    Implements IDisposable

    '打开打印机时的打开方式，只能以写的方式打开
    Private Const PRINTER_ACCESS_USE As Integer = 8

    ''' <summary>
    ''' 要传入的文档数据结构
    ''' </summary>
    Private Structure DOC_INFO_1
        Public pDocName As String ' name of the document
        Public pOutputFile As String ' output file
        Public pDatatype As String ' data type of the document
    End Structure

    ''' <summary>
    ''' 打开打印机时所使用的打印机默认设置数据结构
    ''' </summary>
    Private Structure PRINTER_DEFAULTS
        Public pDatatype As String
        Public pDevMode As IntPtr
        Public intAccessMask As Integer
    End Structure

    ''' <summary>
    ''' OpenPrinter
    ''' </summary>
    ''' <param name="pPrinterName">打印机的名字</param>
    ''' <param name="phPrinter">当该函数返回时是一个打印机对象的句柄指针</param>
    ''' <param name="pDefault">打开打印机时的默认属性设置，可以为空</param>
    ''' <returns>TRUE表示成功，否则返回FALSE</returns>
    Private Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrinter As IntPtr, ByRef pDefault As PRINTER_DEFAULTS) As Integer

    ''' <summary>
    ''' ClosePrinter
    ''' </summary>
    ''' <param name="hPrinter">打印机对象的句柄</param>
    ''' <returns>true表示成功，否则返回false</returns>
    Private Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Integer

    ''' <summary>
    ''' WritePrinter
    ''' </summary>
    ''' <param name="hPrinter">打印机对象的句柄</param>
    ''' <param name="pBuf">用于打印的数据流</param>
    ''' <param name="cbBuf">这个数据流的长度</param>
    ''' <param name="pcWritten">返回时指示成功写入了多少字节</param>
    ''' <returns>如果返回值TRUE表示写入成功，否则失败</returns>
    Private Declare Function WritePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr, ByVal pBuf() As Byte, ByVal cbBuf As Integer, ByRef pcWritten As Integer) As Integer

    ''' <summary>
    ''' 启动一个文档打印
    ''' </summary>
    ''' <param name="hPrinter">打印机对象的句柄</param>
    ''' <param name="Level">所传入的pDocInfo的版本号</param>
    ''' <param name="pDocInfo">打印文档数据结构</param>
    ''' <returns>如果返回jobid则表示成功，&lt;=0都表示失败</returns>
    Private Declare Function StartDocPrinter Lib "winspool.drv" Alias "StartDocPrinterA" (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByRef pDocInfo As DOC_INFO_1) As Integer

    ''' <summary>
    ''' 结束打印文档，将文档最后的结尾写到打印机上
    ''' </summary>
    ''' <param name="hPrinter">打印机对象的句柄</param>
    ''' <returns>true表示成功，否则表示失败</returns>
    Private Declare Function EndDocPrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Integer

    ''' <summary>
    ''' 打印一个页面开始
    ''' </summary>
    ''' <param name="hPrinter">打印机对象的句柄</param>
    ''' <returns>true表示成功，否则表示失败</returns>
    Private Declare Function StartPagePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Integer

    ''' <summary>
    ''' 结束打印一个页面
    ''' </summary>
    ''' <param name="hPrinter">打印机对象的句柄</param>
    ''' <returns>true表示成功，否则表示失败</returns>
    Private Declare Function EndPagePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean

    ''' <summary>
    ''' 0 means no printer is open.
    ''' </summary>
    Private mhPrinter As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' 0 means no document has been started.
    ''' </summary>
    Private mintJobId As Integer = 0
    Private mblnPageStarted As Boolean = False
    Private mDisposed As Boolean

    ''' <summary>
    ''' 打印机对象的句柄
    ''' </summary>
    Public ReadOnly Property hPrinter() As IntPtr
        Get
            hPrinter = mhPrinter
        End Get
    End Property

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Throws if a handle is already held, so Close must run before the same instance opens another
    ''' printer.
    ''' </summary>
    Public Sub Open(ByVal strPrinterName As String)
        If mhPrinter <> IntPtr.Zero Then
            Throw New PrinterException("Printer device is already open.", "Win32Printer.Open")
        End If
        ' 设置以写的方式打开打印机

        Dim pd As PRINTER_DEFAULTS
        ' Zero passes no device mode; pDatatype stays Nothing.
        pd.pDevMode = IntPtr.Zero
        pd.intAccessMask = PRINTER_ACCESS_USE

        ' A failed open raises no exception and only shows a message box, so the caller cannot
        ' tell from this call alone that it failed.
        If OpenPrinter(strPrinterName, mhPrinter, pd) = 0 Then
            ' 打开打印机失败，例如当没有打印机时，打印机的名字为空
            DevExpress.XtraEditors.XtraMessageBox.Show("Failed to open printer '" & strPrinterName & "'. Please verify that your printer is turned on, on-line and is capable of printing.", "Print Failed!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
    End Sub

    Public Sub StartDoc(ByVal strDocumentName As String)
        Dim doc As DOC_INFO_1
        ' strDocumentName must not be Nothing, since Equals is called on it. An empty name leaves
        ' every field Nothing, so the RAW data type is not requested.
        If Not strDocumentName.Equals(String.Empty) Then
            doc.pDocName = strDocumentName
            doc.pDatatype = "RAW"
        End If
        ' 启动一个打印设备上的文档
        mintJobId = StartDocPrinter(mhPrinter, 1, doc)
        ' Only zero is treated as failure here.
        If mintJobId = 0 Then
            Throw New PrinterException("Failed to start the document on the printer device.  Error = " & Win32API.GetLastError(), "Win32Printer.StartDocPrinter")
        End If
    End Sub

    Public Sub StartPage()
        If StartPagePrinter(mhPrinter) = 0 Then
            Throw New PrinterException("Failed to start the page on the printer device.  Error = " & Win32API.GetLastError(), "Win32Printer.StartDocPrinter")
        End If

        ' Set only after success, so EndPage does nothing when StartPage failed.
        mblnPageStarted = True
    End Sub

    Public Sub Write(ByVal bytes() As Byte, ByVal intBytesToWrite As Integer)
        Dim intBytesWritten As Integer

        ' Make sure that all the bytes are written to the printer.  It is    
        ' possible for some written bytes to get lost if the printer is busy.
        Do While intBytesToWrite > 0
            If WritePrinter(mhPrinter, bytes, intBytesToWrite, intBytesWritten) = 0 Then
                Throw New PrinterException("Failed to write to the printer device.  Error = " & Win32API.GetLastError(), "Win32Printer.StartDocPrinter")
            End If

            ' Loops until the count reaches zero. For example, with 100 bytes and 60 written, the
            ' next call passes 40 as the count.
            intBytesToWrite -= intBytesWritten
            If intBytesToWrite > 0 AndAlso intBytesWritten > 0 Then
                Dim remaining(intBytesToWrite - 1) As Byte
                Array.Copy(bytes, intBytesWritten, remaining, 0, intBytesToWrite)
                bytes = remaining
            End If
        Loop
    End Sub

    Public Sub EndPage()
        ' Ending a page that was never started is a no-op, which lets Dispose call this
        ' unconditionally.
        If Not mblnPageStarted Then
            Exit Sub
        End If

        If Not EndPagePrinter(mhPrinter) Then
            Throw New PrinterException("Failed to end the page on the printer device.  Error = " & Win32API.GetLastError(), "Win32Printer.StartDocPrinter")
        End If

        mblnPageStarted = False
    End Sub

    Public Sub EndDoc()
        ' A job id of 0 means no document is active.
        If mintJobId = 0 Then
            Exit Sub
        End If

        If EndDocPrinter(mhPrinter) = 0 Then
            Throw New PrinterException("Failed to end the document on the printer device.  Error = " & Win32API.GetLastError(), "Win32Printer.StartDocPrinter")
        End If

        ' Cleared only after success, so a failed EndDoc leaves the state for another attempt.
        mintJobId = 0
    End Sub

    Public Sub Close()
        If mhPrinter = IntPtr.Zero Then
            Exit Sub
        End If

        If ClosePrinter(mhPrinter) = 0 Then
            Throw New PrinterException("Failed to close the printer device.  Error = " & Win32API.GetLastError(), "Win32Printer.StartDocPrinter")
        End If

        ' Zero marks the instance as closed, which allows Open to be called again.
        mhPrinter = IntPtr.Zero
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' When disposing is False, the instance is only marked as disposed and no printer calls are
    ''' made.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not mDisposed Then
            If disposing Then
                ' Finish the output to the printer device.
                Try
                    ' End the page in case the user forgot to do it.
                    EndPage()
                Catch ex As Exception

                Finally
                    ' End the document in case the user forgot to do it.
                    Try
                        ' Each step sits in a nested Finally, so a failure while ending the page
                        ' or document still lets the later steps run. Exceptions from all three
                        ' are discarded.
                        EndDoc()
                    Catch ex As Exception

                    Finally
                        ' Close the printer device in case the user forgot to do it.
                        Try
                            Close()
                        Catch ex As Exception

                        End Try
                    End Try
                End Try
            End If
            ' Set even if cleanup failed, so a second Dispose does nothing.
            mDisposed = True
        End If
    End Sub

End Class
