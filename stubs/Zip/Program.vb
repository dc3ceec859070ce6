' Stand-in for the Info-ZIP command-line program zip.exe (outside code), which 001 TalmeLio's
' Utils.ZipFile runs from the program folder as: zip -qj "<archive>" "<file>" ...
' It does the real zipping over System.IO.Compression: "zip [-options] archive file ...", where
' the options are single letters after "-" (q: quiet, j: store the file names without their
' folders; other letters are taken and ignored). An archive name without an extension gains
' ".zip". An archive that exists is updated: an entry of the same name is replaced, the others
' stay. Exit codes as zip gives them: 0 done, 12 nothing to do, 16 bad arguments, 18 a file could
' not be read, 15 the archive could not be written.
Imports System.IO
Imports System.IO.Compression

Namespace Zip

    Public Module Program

        Public Function Main(ByVal args As String()) As Integer
            Dim quiet As Boolean = False
            Dim junkPaths As Boolean = False
            Dim archive As String = Nothing
            Dim files As New List(Of String)
            For Each arg As String In args
                If archive Is Nothing AndAlso files.Count = 0 AndAlso arg.Length > 1 AndAlso arg.StartsWith("-") Then
                    For Each flag As Char In arg.Substring(1)
                        If flag = "q"c Then quiet = True
                        If flag = "j"c Then junkPaths = True
                    Next
                ElseIf archive Is Nothing Then
                    archive = arg
                Else
                    files.Add(arg)
                End If
            Next
            If archive Is Nothing Then
                Console.Error.WriteLine("zip error: Invalid command arguments (no zip file name)")
                Return 16
            End If
            If Path.GetExtension(archive) = "" Then archive &= ".zip"
            If files.Count = 0 Then
                Console.Error.WriteLine("zip error: Nothing to do! (" & archive & ")")
                Return 12
            End If
            For Each name As String In files
                If Not File.Exists(name) Then
                    Console.Error.WriteLine("zip error: Could not open file to read: " & name)
                    Return 18
                End If
            Next

            Try
                Dim update As Boolean = File.Exists(archive)
                Using zipped As ZipArchive = ZipFile.Open(archive, If(update, ZipArchiveMode.Update, ZipArchiveMode.Create))
                    For Each name As String In files
                        Dim entryName As String = If(junkPaths, Path.GetFileName(name), EntryPath(name))
                        Dim old As ZipArchiveEntry = If(update, zipped.GetEntry(entryName), Nothing)
                        If old IsNot Nothing Then old.Delete()
                        zipped.CreateEntryFromFile(name, entryName, CompressionLevel.Optimal)
                        If Not quiet Then Console.WriteLine("  adding: " & entryName & " (deflated)")
                    Next
                End Using
            Catch ex As IOException
                Console.Error.WriteLine("zip error: Could not create output file (" & archive & "): " & ex.Message)
                Return 15
            Catch ex As UnauthorizedAccessException
                Console.Error.WriteLine("zip error: Could not create output file (" & archive & "): " & ex.Message)
                Return 15
            End Try
            Return 0
        End Function

        ''' <summary>The name as zip stores it with its folders: relative, forward slashes, no drive or root.</summary>
        Private Function EntryPath(ByVal name As String) As String
            Dim stored As String = name.Replace("\"c, "/"c)
            If stored.Length > 1 AndAlso stored(1) = ":"c Then stored = stored.Substring(2)
            Return stored.TrimStart("/"c)
        End Function

    End Module

End Namespace
