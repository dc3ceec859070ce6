' Runs a fixed batch script through a hidden Cmd.exe and waits briefly for it, showing any
' exception in a message box.
Imports System.Diagnostics
Imports System.Security
Imports System.IO

Module Module1
    Dim oProcess As New System.Diagnostics.Process()

    Sub Main()
        Try
            Dim CmdPath As String
            Dim SystemRoot As String = Environment.GetEnvironmentVariable("SystemRoot")
            If (String.IsNullOrWhiteSpace(SystemRoot)) Then
                SystemRoot = "C:\Windows"
            End If
            ' The SysWow64 Cmd.exe is tried before System32; if neither exists, Main returns.
            CmdPath = SystemRoot & "\SysWow64\Cmd.EXE"
            If Not File.Exists(CmdPath) Then
                CmdPath = SystemRoot & "\System32\Cmd.EXE"
                If Not File.Exists(CmdPath) Then
                    Console.WriteLine("Cant locate Cmd.exe")
                    Return
                End If
            End If
            oProcess.StartInfo.FileName = CmdPath
            ' /c closes cmd after the script ends; the quotes keep the spaced path whole.
            oProcess.StartInfo.Arguments = "/c """ & "C:\Draderex\Draderex Client\FixZalsaVioInstallation.cmd" & """"
            ' CreateNoWindow only takes effect when UseShellExecute is False.
            oProcess.StartInfo.UseShellExecute = False
            oProcess.StartInfo.CreateNoWindow = True
            oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
            oProcess.Start()
            ' Waits at most five seconds; a script that runs longer is left running.
            oProcess.WaitForExit(5000)
        Catch ex As Exception
            MsgBox("FixZalsaVioInstallation.exe was called to run FixZalsaVioInstallation.cmd however this has failed: " & ex.ToString)
        End Try
    End Sub
End Module
