' Wraps a Windows Forms file dialog so callers can choose file-type filters by short extension
' codes instead of writing filter strings. The abstract base gets its dialog from a subclass in
' its constructor and passes Title and FileName straight through. On each ShowDialog it rebuilds
' the Filter from the Extensions codes, using a shared table of known descriptions. The two
' subclasses differ only in supplying an open or a save dialog.
Imports System.Windows.Forms
Imports System.Collections

Public MustInherit Class HostedFileDlg

#Region " Class member declarations "

    ''' <summary>
    ''' Lookup key for codes that carry their own filter text; it maps to an empty string, so such
    ''' codes take the custom path in SetFilters.
    ''' </summary>
    Private Const WILDCARD_FILE_TYPE As String = "***"

    ''' <summary>
    ''' Extension codes set by the caller; SetFilters sorts this same array in place, so the
    ''' caller's array order changes after ShowDialog.
    ''' </summary>
    Private marrExtensions As String()

    ''' <summary>
    ''' Dialog supplied by the subclass; every property here reads and writes it directly.
    ''' </summary>
    Protected mFD As FileDialog

    Private Shared mhtKnownExtensions As Hashtable

#End Region

    ''' <summary>
    ''' Keys are upper-case because SetFilters looks up each code upper-cased; a code starting
    ''' with "***" is looked up by those three characters alone.
    ''' </summary>
    Shared Sub New()
        mhtKnownExtensions = New Hashtable()
        mhtKnownExtensions.Add( _
            "TXT", "Text Files (*.txt)|*.txt")
        mhtKnownExtensions.Add( _
            "ARF", "DRADEREX Report Files (*.arf)|*.arf")
        mhtKnownExtensions.Add( _
            "RTF", "Rich Text Format (*.rtf)|*.rtf")
        mhtKnownExtensions.Add( _
            "DOC", "Microsoft Word Documents (*.doc)|*.doc")
        mhtKnownExtensions.Add( _
            "XLS", "Microsoft Excel Files (*.xls)|*.xls")
        mhtKnownExtensions.Add( _
            "CSV", "Comma Delimited Files (*.csv)|*.csv")
        mhtKnownExtensions.Add( _
            "CUB", "DRADEREX Cube Files (*.yac)|*.yac")
        mhtKnownExtensions.Add( _
            "MSG", "Message Format (*.msg)|*.msg")

        mhtKnownExtensions.Add( _
            "JPG", "JPEG files (*.jpg)|*.jpg")
        mhtKnownExtensions.Add( _
            "BMP", "BMP files (*.bmp)|*.bmp")
        mhtKnownExtensions.Add( _
            "TIF", "TIFF files (*.tif)|*.tif")

        mhtKnownExtensions.Add( _
            WILDCARD_FILE_TYPE, String.Empty)
        mhtKnownExtensions.Add( _
            "ALL", "All Files (*.*)|*.*")
    End Sub

    ''' <summary>
    ''' Called from the base constructor, so an override runs before the derived class's own
    ''' constructor body and must not rely on its fields.
    ''' </summary>
    Protected MustOverride Function AllocateFileDialog() As FileDialog

    Public Sub New()
        mFD = AllocateFileDialog()
    End Sub

    Public Function ShowDialog() As DialogResult
        ' Filters are rebuilt from the current Extensions on every call, so Extensions must be set
        ' before showing the dialog.
        SetFilters()

        Return mFD.ShowDialog()
    End Function

    Public Property Title() As String
        Get
            Return mFD.Title
        End Get
        Set(ByVal title As String)
            mFD.Title = title
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return mFD.FileName
        End Get
        Set(ByVal value As String)
            mFD.FileName = value
        End Set
    End Property

    Public Property Extensions() As String()
        Get
            Return marrExtensions
        End Get
        Set(ByVal arrExtensions As String())
            marrExtensions = arrExtensions
        End Set
    End Property

    Private Sub SetFilters()
        Dim bIncludesAll As Boolean
        Try
            ' An empty list yields a single all-files filter; a list that was never set is
            ' Nothing, throws here, and reaches the same filter through the Catch.
            If (marrExtensions.Length > 0) Then
                Dim index As Integer

                ' Filters appear in sorted order, not the order given, and the first one is the
                ' dialog's default selection.
                Array.Sort(marrExtensions)

                Dim sbFilters As New System.Text.StringBuilder

                For index = 0 To marrExtensions.Length - 1
                    ' A code starting with "***" is looked up by those three characters,
                    ' any other code whole; "jpeg" or "docx" is unknown and becomes a
                    ' custom entry.
                    Dim strType As String = _
                        marrExtensions(index).Substring(0, Math.Min(3, marrExtensions(index).Length)).ToUpper()
                    If Not strType.Equals(WILDCARD_FILE_TYPE) Then strType = marrExtensions(index).ToUpper()

                    Dim strFilter As String = _
                        CStr(mhtKnownExtensions(strType))

                    ' Nothing means the code is not in the table; an empty string means it matched
                    ' the wildcard key.
                    If (strFilter Is Nothing OrElse strFilter.Equals(String.Empty)) Then
                        '   not a known filter
                        If (sbFilters.Length > 0) Then
                            ' Separators go only between entries, so the finished string has no
                            ' leading or trailing '|'.
                            sbFilters.Append("|")
                        End If

                        '   treat as a custom extension
                        If (strType.Equals(WILDCARD_FILE_TYPE)) Then
                            ' The whole code, prefix included, is used unchanged, so it must
                            ' already be a valid description|pattern pair.
                            strFilter = marrExtensions(index)
                        Else
                            Dim strExtension As String = marrExtensions(index).ToLower()

                            ' For example, "pdf" gives "PDF (*.pdf)|*.pdf".
                            strFilter = strExtension.ToUpper() & " (*." & strExtension & ")|*." & strExtension
                        End If

                        sbFilters.Append(strFilter)
                    Else
                        If (sbFilters.Length > 0) Then
                            sbFilters.Append("|")
                        End If

                        sbFilters.Append(strFilter)

                        If (strType.Equals("ALL")) Then
                            bIncludesAll = True
                        End If
                    End If
                Next

                mFD.Filter = sbFilters.ToString()
            Else
                mFD.Filter = "All Files (*.*)|*.*"
            End If
        Catch e As Exception
            '   this should never happen, but..
            Try
                ' Any exception while building the list, including a Nothing array, falls back to
                ' the all-files filter.
                mFD.Filter = "All Files (*.*)|*.*"
            Catch
                ' If even that assignment fails, the filter is cleared.
                mFD.Filter = String.Empty
            End Try
        End Try
    End Sub
End Class
''' <summary>
''' Open-dialog variant; all other behaviour comes from the base class.
''' </summary>
Public Class HostedOpenFileDlg
    Inherits HostedFileDlg

    Protected Overloads Overrides Function AllocateFileDialog() As FileDialog
        Return New OpenFileDialog()
    End Function
End Class
''' <summary>
''' Save-dialog variant; all other behaviour comes from the base class.
''' </summary>
Public Class HostedSaveFileDlg
    Inherits HostedFileDlg

    Protected Overloads Overrides Function AllocateFileDialog() As FileDialog
        Return New SaveFileDialog()
    End Function
End Class
