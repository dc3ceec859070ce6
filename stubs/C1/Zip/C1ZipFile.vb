' Stand-in for the ComponentOne C1Zip component (C1.C1Zip.C1ZipFile): real zip archives read
' and written through System.IO.Compression. The archive is opened for each operation, so no
' file stays locked between calls.
Imports System.IO
Imports System.IO.Compression

Namespace C1.C1Zip

    ''' <summary>A zip archive on disk: Create makes a new one, New(path) opens an existing one.</summary>
    Public Class C1ZipFile
        Private mFileName As String
        Private ReadOnly mEntries As C1ZipEntryCollection

        Public Sub New()
            mEntries = New C1ZipEntryCollection(Me)
        End Sub

        ''' <summary>Opens an archive; a missing file is created empty, a file that is no zip archive throws.</summary>
        Public Sub New(ByVal fileName As String)
            Me.New()
            Dim full As String = Path.GetFullPath(fileName)
            If Not File.Exists(full) Then
                Create(full)
            Else
                Using za As ZipArchive = ZipFile.OpenRead(full)
                    Dim n As Integer = za.Entries.Count
                End Using
                mFileName = full
            End If
        End Sub

        ''' <summary>Makes a new empty archive, replacing any file of that name.</summary>
        Public Sub Create(ByVal fileName As String)
            Dim full As String = Path.GetFullPath(fileName)
            Using fs As New FileStream(full, FileMode.Create, FileAccess.Write)
                Using za As New ZipArchive(fs, ZipArchiveMode.Create)
                End Using
            End Using
            mFileName = full
        End Sub

        Public ReadOnly Property Entries() As C1ZipEntryCollection
            Get
                Return mEntries
            End Get
        End Property

        ''' <summary>Lets go of the archive (nothing is held open between calls).</summary>
        Public Sub Close()
            mFileName = Nothing
        End Sub

        Friend Function RequireFile() As String
            If mFileName Is Nothing Then Throw New InvalidOperationException("No zip file is open; call Create first or open one with New(path).")
            Return mFileName
        End Function
    End Class

    ''' <summary>The entries of an open archive, in archive order.</summary>
    Public Class C1ZipEntryCollection
        Private ReadOnly mZip As C1ZipFile

        Friend Sub New(ByVal zip As C1ZipFile)
            mZip = zip
        End Sub

        ''' <summary>The index-th entry; an index past the last entry throws.</summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As C1ZipEntry
            Get
                Using za As ZipArchive = ZipFile.OpenRead(mZip.RequireFile())
                    If index < 0 OrElse index >= za.Entries.Count Then
                        Throw New ArgumentOutOfRangeException("index", "The archive has " & za.Entries.Count & " entries.")
                    End If
                    Return New C1ZipEntry(mZip, za.Entries(index).FullName)
                End Using
            End Get
        End Property

        ''' <summary>Adds a file, compressed. pathLevels is how many of its folder names are kept in the
        ''' entry name (0 keeps the file name alone). An entry of the same name is replaced.</summary>
        Public Sub Add(ByVal fileName As String, ByVal pathLevels As Integer)
            Dim full As String = Path.GetFullPath(fileName)
            Dim parts As New List(Of String) From {Path.GetFileName(full)}
            Dim dir As String = Path.GetDirectoryName(full)
            For i As Integer = 1 To pathLevels
                If String.IsNullOrEmpty(dir) OrElse String.IsNullOrEmpty(Path.GetFileName(dir)) Then Exit For
                parts.Insert(0, Path.GetFileName(dir))
                dir = Path.GetDirectoryName(dir)
            Next
            Dim entryName As String = String.Join("/", parts)
            Using za As ZipArchive = ZipFile.Open(mZip.RequireFile(), ZipArchiveMode.Update)
                Dim old As ZipArchiveEntry = za.GetEntry(entryName)
                If old IsNot Nothing Then old.Delete()
                za.CreateEntryFromFile(full, entryName, CompressionLevel.Optimal)
            End Using
        End Sub
    End Class

    ''' <summary>One file in an archive.</summary>
    Public Class C1ZipEntry
        Private ReadOnly mZip As C1ZipFile
        Private ReadOnly mName As String

        Friend Sub New(ByVal zip As C1ZipFile, ByVal name As String)
            mZip = zip
            mName = name
        End Sub

        ''' <summary>The entry's name inside the archive (with "/" between folder names).</summary>
        Public ReadOnly Property FileName() As String
            Get
                Return mName
            End Get
        End Property

        ''' <summary>Writes the entry's contents to a file (replaced if it exists).</summary>
        Public Sub Extract(ByVal destFileName As String)
            Using za As ZipArchive = ZipFile.OpenRead(mZip.RequireFile())
                Dim e As ZipArchiveEntry = za.GetEntry(mName)
                If e Is Nothing Then Throw New FileNotFoundException("The archive has no entry '" & mName & "'.")
                Dim dir As String = Path.GetDirectoryName(Path.GetFullPath(destFileName))
                If Not String.IsNullOrEmpty(dir) Then Directory.CreateDirectory(dir)
                e.ExtractToFile(destFileName, True)
            End Using
        End Sub
    End Class

End Namespace
