' Stand-in for a mail client's set-up (outside code): "MailClient.exe /register" makes this stand-in
' the user's default mail client as Windows records it (Software\Clients\Mail in the current user's
' registry: the client's name, its Simple MAPI library DLLPath and, for the Outlook-style client, its
' Extended MAPI library DLLPathEx; and Outlook.Application\CurVer for the Outlook version).
' "/register simple" registers a client with Simple MAPI only; "/unregister" removes the entries.
' Mono keeps this registry in files (the current user's under ~/.mono/registry).
Imports System.IO
Imports Microsoft.Win32

Namespace MailClient

    Public Module Program

        Public Const OutlookClient As String = "Outlook"
        Public Const SimpleMapiClient As String = "Simple MAPI Mail"
        Private Const MailClientsKey As String = "Software\Clients\Mail"

        Public Function Main(ByVal args As String()) As Integer
            Dim command As String = If(args.Length > 0, args(0).ToLowerInvariant(), "")
            Select Case command
                Case "/register", "-register"
                    Dim simple As Boolean = args.Length > 1 AndAlso args(1).ToLowerInvariant() = "simple"
                    Register(Not simple)
                    Console.WriteLine("Registered " & If(simple, SimpleMapiClient, OutlookClient) & " as the default mail client; outbox: " & Outbox.Folder())
                    Return 0
                Case "/unregister", "-unregister"
                    Unregister()
                    Console.WriteLine("Unregistered the mail client.")
                    Return 0
                Case Else
                    Console.WriteLine("MailClient.exe /register [simple] | /unregister")
                    Return 1
            End Select
        End Function

        ''' <summary>
        ''' Registers the stand-in as the default mail client: Outlook-style (Extended and Simple
        ''' MAPI) or a client with Simple MAPI only.
        ''' </summary>
        Public Sub Register(ByVal outlookStyle As Boolean)
            Dim library As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libMAPI32.so")
            Dim clientName As String = If(outlookStyle, OutlookClient, SimpleMapiClient)
            Using mailKey As RegistryKey = Registry.CurrentUser.CreateSubKey(MailClientsKey)
                mailKey.SetValue("", clientName)
                Using clientKey As RegistryKey = mailKey.CreateSubKey(clientName)
                    clientKey.SetValue("", clientName)
                    clientKey.SetValue("DLLPath", library)
                    If outlookStyle Then
                        clientKey.SetValue("DLLPathEx", library)
                    ElseIf clientKey.GetValue("DLLPathEx") IsNot Nothing Then
                        clientKey.DeleteValue("DLLPathEx")
                    End If
                End Using
            End Using
            If outlookStyle Then
                Try
                    Using curVer As RegistryKey = Registry.ClassesRoot.CreateSubKey("Outlook.Application\CurVer")
                        curVer.SetValue("", "Outlook.Application.16")
                    End Using
                Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is Security.SecurityException
                    Console.Error.WriteLine("The Outlook version (HKEY_CLASSES_ROOT\Outlook.Application\CurVer) could not be registered: " & ex.Message)
                End Try
            End If
        End Sub

        Public Sub Unregister()
            Using mailKey As RegistryKey = Registry.CurrentUser.OpenSubKey(MailClientsKey, True)
                If mailKey Is Nothing Then Return
                For Each clientName As String In New String() {OutlookClient, SimpleMapiClient}
                    mailKey.DeleteSubKeyTree(clientName, False)
                Next
                mailKey.DeleteValue("", False)
            End Using
        End Sub

    End Module

End Namespace
