Imports System.Runtime.InteropServices

Namespace FenvoZa.Launcher64

''' <summary>
''' The result SimpleMAPI.Hresult holds after a call: the Simple MAPI return code, zero on success.
''' </summary>
Public Enum HRESULT
    Success = 0
End Enum

''' <summary>
''' The Simple MAPI return codes the handler tells apart: the user cancelled the compose window
''' (MAPI_USER_ABORT) and the logon to the mail client failed (MAPI_E_LOGIN_FAILURE).
''' </summary>
Public Enum MapiMessages
    MAPI_E_USER_CANCEL = 1
    MAPI_E_LOGON_FAILURE = 3
End Enum

''' <summary>
''' Sends one message through the default mail client with the Simple MAPI functions of MAPI32.DLL:
''' Logon opens a session, the Add methods collect recipients and files, a SendMail method hands the
''' message over (in the client's compose window, or straight out), Logoff ends the session. Each
''' call leaves the function's return code in Hresult; recipients and files are cleared after every
''' send.
''' </summary>
Public Class SimpleMAPI

    Private Const MAPI_LOGON_UI As Integer = &H1
    Private Const MAPI_DIALOG As Integer = &H8
    Private Const MAPI_TO As Integer = 1
    Private Const MAPI_CC As Integer = 2
    Private Const MAPI_BCC As Integer = 3

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiMessage
        Public Reserved As Integer
        Public Subject As String
        Public NoteText As String
        Public MessageType As String
        Public DateReceived As String
        Public ConversationID As String
        Public Flags As Integer
        Public Originator As IntPtr
        Public RecipCount As Integer
        Public Recips As IntPtr
        Public FileCount As Integer
        Public Files As IntPtr
    End Class

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Structure MapiRecipDesc
        Public Reserved As Integer
        Public RecipClass As Integer
        Public Name As String
        Public Address As String
        Public EIDSize As Integer
        Public EntryID As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Structure MapiFileDesc
        Public Reserved As Integer
        Public Flags As Integer
        Public Position As Integer
        Public PathName As String
        Public FileName As String
        Public FileType As IntPtr
    End Structure

    <DllImport("MAPI32.dll", CharSet:=CharSet.Ansi)>
    Private Shared Function MAPILogon(uiParam As IntPtr, profileName As String, password As String, flags As Integer, reserved As Integer, ByRef session As IntPtr) As Integer
    End Function

    <DllImport("MAPI32.dll")>
    Private Shared Function MAPILogoff(session As IntPtr, uiParam As IntPtr, flags As Integer, reserved As Integer) As Integer
    End Function

    <DllImport("MAPI32.dll", CharSet:=CharSet.Ansi)>
    Private Shared Function MAPISendMail(session As IntPtr, uiParam As IntPtr, <[In]()> message As MapiMessage, flags As Integer, reserved As Integer) As Integer
    End Function

    Private ReadOnly _recipients As New List(Of MapiRecipDesc)
    Private ReadOnly _files As New List(Of MapiFileDesc)
    Private _session As IntPtr
    Private _hresult As Integer

    Public ReadOnly Property Hresult As Integer
        Get
            Return _hresult
        End Get
    End Property

    Public ReadOnly Property Session As IntPtr
        Get
            Return _session
        End Get
    End Property

    Public Sub Logon()
        _hresult = MAPILogon(IntPtr.Zero, Nothing, Nothing, MAPI_LOGON_UI, 0, _session)
    End Sub

    Public Sub Logoff()
        _hresult = MAPILogoff(_session, IntPtr.Zero, 0, 0)
        If _hresult = Global.FenvoZa.Launcher64.HRESULT.Success Then _session = IntPtr.Zero
    End Sub

    Public Sub AddRecipientTo(address As String)
        AddRecipient(address, MAPI_TO)
    End Sub

    Public Sub AddRecipientCC(address As String)
        AddRecipient(address, MAPI_CC)
    End Sub

    Public Sub AddRecipientBCC(address As String)
        AddRecipient(address, MAPI_BCC)
    End Sub

    Private Sub AddRecipient(address As String, recipClass As Integer)
        _recipients.Add(New MapiRecipDesc With {.RecipClass = recipClass, .Name = address, .Address = "SMTP:" & address})
    End Sub

    Public Sub AddAttachment(filePathName As String)
        ' Position -1: the file is not placed inside the body text.
        _files.Add(New MapiFileDesc With {.Position = -1, .PathName = filePathName, .FileName = filePathName.Substring(filePathName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)})
    End Sub

    ''' <summary>
    ''' Opens the message in the mail client's compose window; the user sends or cancels it there.
    ''' </summary>
    Public Sub SendMailModal(session As IntPtr, subject As String, body As String)
        SendMail(session, subject, body, MAPI_DIALOG Or MAPI_LOGON_UI)
    End Sub

    Public Sub SendMailUnattended(session As IntPtr, subject As String, body As String)
        SendMail(session, subject, body, 0)
    End Sub

    Private Sub SendMail(session As IntPtr, subject As String, body As String, flags As Integer)
        Dim message As New MapiMessage With {.Subject = subject, .NoteText = body}
        Try
            message.RecipCount = _recipients.Count
            message.Recips = ToUnmanagedArray(_recipients)
            message.FileCount = _files.Count
            message.Files = ToUnmanagedArray(_files)
            _hresult = MAPISendMail(session, IntPtr.Zero, message, flags, 0)
        Finally
            FreeUnmanagedArray(Of MapiRecipDesc)(message.Recips, _recipients.Count)
            FreeUnmanagedArray(Of MapiFileDesc)(message.Files, _files.Count)
            _recipients.Clear()
            _files.Clear()
        End Try
    End Sub

    Private Shared Function ToUnmanagedArray(Of T As Structure)(items As List(Of T)) As IntPtr
        If items.Count = 0 Then Return IntPtr.Zero
        Dim size As Integer = Marshal.SizeOf(GetType(T))
        Dim block As IntPtr = Marshal.AllocHGlobal(size * items.Count)
        For i As Integer = 0 To items.Count - 1
            Marshal.StructureToPtr(items(i), IntPtr.Add(block, i * size), False)
        Next
        Return block
    End Function

    Private Shared Sub FreeUnmanagedArray(Of T As Structure)(block As IntPtr, count As Integer)
        If block = IntPtr.Zero Then Return
        Dim size As Integer = Marshal.SizeOf(GetType(T))
        For i As Integer = 0 To count - 1
            Marshal.DestroyStructure(IntPtr.Add(block, i * size), GetType(T))
        Next
        Marshal.FreeHGlobal(block)
    End Sub

End Class

End Namespace
