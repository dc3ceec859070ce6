Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' The system's mail set-up, read once when made: the default mail client registered under
''' Software\Clients\Mail (the user's choice in HKEY_CURRENT_USER first, else the machine's), its
''' Simple MAPI library (DLLPath) and Extended MAPI library (DLLPathEx, present for Outlook-style
''' clients), and whether that client is 32-bit or 64-bit, read from its library's file header.
''' ClientMessage holds the reason mail cannot be sent through it, or is empty.
''' </summary>
Public Class SystemMAPIInfo

  Private Const MailClientsKey As String = "Software\Clients\Mail"

  Public ReadOnly Property DefaultMailClient As String
  Public ReadOnly Property ClientMessage As String = String.Empty
  Public ReadOnly Property MailClientBitness As Bitness = Bitness.Bit64
  Public ReadOnly Property ExtendedMapiPath As String = String.Empty

  Public Sub New()
    Dim clientKeyName As String = Nothing
    Dim clientKey As RegistryKey = Nothing
    For Each hive As RegistryKey In New RegistryKey() {Registry.CurrentUser, Registry.LocalMachine}
      Using mailKey As RegistryKey = hive.OpenSubKey(MailClientsKey)
        If mailKey IsNot Nothing Then
          clientKeyName = TryCast(mailKey.GetValue(""), String)
          If Not String.IsNullOrEmpty(clientKeyName) Then
            clientKey = mailKey.OpenSubKey(clientKeyName)
            Exit For
          End If
        End If
      End Using
    Next

    If clientKey Is Nothing Then
      _DefaultMailClient = "Your mail client"
      _ClientMessage = "No default mail client is set up on this computer. Please set up a mail program as the default mail client to send mail."
      Return
    End If

    Using clientKey
      Dim displayName As String = TryCast(clientKey.GetValue(""), String)
      _DefaultMailClient = If(String.IsNullOrEmpty(displayName), clientKeyName, displayName)
      Dim simpleMapiPath As String = ExpandedValue(clientKey, "DLLPath")
      _ExtendedMapiPath = ExpandedValue(clientKey, "DLLPathEx")
      Dim libraryPath As String = If(_ExtendedMapiPath <> String.Empty, _ExtendedMapiPath, simpleMapiPath)
      If libraryPath = String.Empty OrElse Not File.Exists(libraryPath) Then
        _ClientMessage = _DefaultMailClient & " is the default mail client, but its mail library (MAPI) is not installed. Please repair or reinstall " & _DefaultMailClient & " to send mail."
        Return
      End If
      _MailClientBitness = BitnessOfLibrary(libraryPath)
    End Using
  End Sub

  Private Shared Function ExpandedValue(ByVal key As RegistryKey, ByVal name As String) As String
    Dim value As String = TryCast(key.GetValue(name), String)
    If String.IsNullOrEmpty(value) Then Return String.Empty
    Return Environment.ExpandEnvironmentVariables(value)
  End Function

  ''' <summary>
  ''' 32-bit for a library whose header names a 32-bit machine (PE: i386; ELF: class 1), else 64-bit.
  ''' </summary>
  Private Shared Function BitnessOfLibrary(ByVal libraryPath As String) As Bitness
    Try
      Using reader As New BinaryReader(File.OpenRead(libraryPath))
        Dim magic As Byte() = reader.ReadBytes(5)
        If magic.Length = 5 AndAlso magic(0) = &H7F AndAlso magic(1) = AscW("E"c) AndAlso magic(2) = AscW("L"c) AndAlso magic(3) = AscW("F"c) Then
          Return If(magic(4) = 1, Bitness.Bit32, Bitness.Bit64)
        End If
        If magic.Length >= 2 AndAlso magic(0) = AscW("M"c) AndAlso magic(1) = AscW("Z"c) Then
          reader.BaseStream.Position = &H3C
          reader.BaseStream.Position = reader.ReadInt32() + 4
          Return If(reader.ReadUInt16() = &H14C, Bitness.Bit32, Bitness.Bit64)
        End If
      End Using
    Catch ex As IOException
    End Try
    Return Bitness.Bit64
  End Function

End Class
