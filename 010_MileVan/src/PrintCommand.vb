Imports System.Drawing.Printing

Friend NotInheritable Class PrintCommand
    Inherits Command

    Private mWin32Printer As New Win32Printer

    Public Sub New()
        MyBase.New("PRINT")
    End Sub

#Region " IDisposable Support "
    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        If Not HasBeenDisposed Then
            Try
                If blnDisposing Then
                    mWin32Printer.Dispose()
                    mWin32Printer = Nothing
                End If
            Finally
                MyBase.Dispose(blnDisposing)
            End Try
        End If
    End Sub
#End Region ' IDisposable Support

    Public Overrides Sub Execute()
        Try
            Dim PrinterName As String
            Dim PrinterSettings As PrinterSettings 'PrinterSettings are 
            'properties of a PrintDocument such as page orientation (portrait/landscape); and
            'papersize (default is 8.5 x 11 inches). In this procedure we are NOT
            'instanciating a print doc. This procedure simply
            'determines the system default printer & sends it to our Win32Printer method
            Dim intCount As Integer

            PrinterSettings = New PrinterSettings 'instanciate

            ' This code avoids the presence of Interop code; we want to
            'completely avoid PInvoke; "Interop" is Pinvokes next step and therefore an area removed from stable code;
            'it is prudent to avoid this area, if possible.

            'If you have specified a "null" destination .....
            If mstrArguments Is Nothing OrElse mstrArguments(0).Trim.Length = 0 OrElse _
            mstrArguments(0).ToUpper.Trim = "DEFAULT" Then

                'to discover the name of the default printer we use
                'PrinterSettings, which avoids PInvoke
                If PrinterSettings.IsDefaultPrinter Then
                    PrinterName = PrinterSettings.PrinterName
                Else
                    For intCount = 0 To PrinterSettings.InstalledPrinters.Count - 1
                        PrinterSettings.PrinterName = PrinterSettings.InstalledPrinters(intCount)
                        If PrinterSettings.IsDefaultPrinter Then
                            PrinterName = PrinterSettings.PrinterName

                            Exit For
                        End If
                    Next
                End If
            Else
                PrinterName = mstrArguments(0).Trim
            End If

            'for some reason PrinterSettings infers a PrintDocument - even though this PrintDocument is
            'implicit it can be instanciated by borrowing its PrinterSettings
            Dim PrintDoc As New PrintDocument

            'Here we explicitly set the PrinterName property of PrintDocument's 
            PrintDoc.PrinterSettings.PrinterName = PrinterName

            'make sure we are working with a valid printer name
            If PrintDoc.PrinterSettings.IsValid = False Then
                Throw New Exception("Printer name " & PrintDoc.PrinterSettings.PrinterName & " is invalid.")
            End If

            If Not PrinterName Is Nothing Then
                If mstrArguments Is Nothing Then
                    mstrArguments = New String(0) {}
                End If
                'copy manipulated printer name to 'expected' (mstrArguments(0)) printer name
                '(this is probably for the benefit of the log file)
                mstrArguments(0) = PrinterName
            End If

            With mWin32Printer 'this is an alias for the mWin32Printer which is passed
                'to a module using its alias name (Win32Printer)
                .Open(mstrArguments(0)) 'to operate, printer must be opened.... a 
                'precaution, since the Win32Printer class (module) expects a 
                'PrinterName but checks that a PrinterHandle has been obtained
                .StartDoc(String.Empty)
                .StartPage()
            End With

        Catch ex As Exception 'A final "catch all" error handler (for any error 
            'which might not be intercepted elsewhere - can further class this error
            '(to print error) if need be
            Throw New Exception(ex.Message, ex)
        Finally
        End Try
    End Sub

    Public Overrides ReadOnly Property CommandProcessorType() As CommandProcessor.Type
        Get
            Return CommandProcessor.Type.D
        End Get
    End Property

    Public Overrides Sub PutNextMsg(ByVal msg As AgentMsg)
        With mWin32Printer
            Select Case msg.Type
                Case AgentMsg.MT_DATA, AgentMsg.MT_DATA_END
                    If Not IsNothing(msg.Data) Then
                        .Write(msg.Data, msg.Data.Length)
                    End If
                Case AgentMsg.MT_STATUS
            End Select
        End With
    End Sub
End Class
