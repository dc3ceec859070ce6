' Shows connection statistics in a two-column property sheet and a newest-first event list, beside
' help text loaded from ConnectionInfo.rtf in the application directory. The constructor builds
' both list views and loads the help text, keeping only what lies outside the marker lines.
' Callers fill values through SetPropertySheetItem, add rows through AddEventToList, and reset
' both lists with ClearLists. The copy button puts two versions on the clipboard in one data
' object: RTF, with both lists spliced in where the marker section was, and space-padded plain
' text. GetConnectionInfoAsString returns the same plain layout to other callers, and closing only
' hides the form unless AppIsClosing is set.
Imports System.Text
Imports Draderex.Utils
Imports Draderex.Utils.cUtils
Public Class ConnectionInformation
    ''' <summary>
    ''' One timed occurrence as shown in an event row: when it started, how long it took in seconds,
    ''' and its label.
    ''' </summary>
    Public Class TimmedEvent
        Public Property StartTime As DateTime
        Public Property Seconds As Single
        Public Property EventName As String
    End Class
    ''' <summary>
    ''' Shown in the Network column through ToString, so the member name itself is the displayed
    ''' text.
    ''' </summary>
    Public Enum NetworkQuality
        Good
        Fair
        Slow
        NetworkError
    End Enum
    ''' <summary>
    ''' Declaration order matters: InitPropertySheet adds one row per name in this order, so each
    ''' member's integer value is its row index in SetPropertySheetItem, e.g. AvgPingMs = 3 is the
    ''' fourth row, and inserting a member shifts every later row.
    ''' </summary>
    Public Enum PropertysheetItem
        TimeOfLastLogOn
        Disconnects
        NetworkSpeed
        AvgPingMs
        MaxPingMs
        BytesSent
        BytesReceived
        BytesTotal
        MenuOptStarts
        AvgMenuOptStartTime
    End Enum
    Private Shared appsPath As New Draderex.Utils.DRADEREXApplicationDirectory
    ''' <summary>
    ''' Multiplier for all column widths, copied from DpiScaleUpFactor in the constructor; it is 0
    ''' until then.
    ''' </summary>
    Private DpiScaleUp As Integer
    ''' <summary>
    ''' Rebuilds the property sheet's columns and rows with empty values, and removes event rows
    ''' while keeping the event columns.
    ''' </summary>
    Public Sub ClearLists()
        InitPropertySheet()
        Me.lvEventList.Items.Clear()
    End Sub
    ''' <summary>
    ''' Has no Try, so an index with no matching row raises to the caller; the rows exist once
    ''' InitPropertySheet has run.
    ''' </summary>
    Public Sub SetPropertySheetItem(ByVal PropertySheetItem As PropertysheetItem, ByVal NewValue As String)
        Dim iIndex As Integer = PropertySheetItem
        Me.lvPropertySheet.Items(iIndex).SubItems(1).Text = NewValue
    End Sub
    Public Sub AddEventToList(ByVal EventToAdd As TimmedEvent, ByVal NetworkSpeedRating As NetworkQuality)
        Try
            Dim NewEvent As New ListViewItem
            NewEvent.Text = EventToAdd.StartTime.ToString("HH:mm:ss")
            NewEvent.SubItems.Add(EventToAdd.EventName)
            ' Formats with three decimals and at least one integer digit, e.g. 0.25 becomes
            ' "0.250".
            NewEvent.SubItems.Add(EventToAdd.Seconds.ToString("#0.000"))
            NewEvent.SubItems.Add(NetworkSpeedRating.ToString)
            ' Inserting at index 0 keeps the newest event at the top.
            Me.lvEventList.Items.Insert(0, NewEvent)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConnectionInformation:AddEventToList.", ex)
        End Try
    End Sub
    Sub New()
        ' This call is required by the designer.
        Try
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            DpiScaleUp = DpiScaleUpFactor
            ' DpiScaleUp must be set before this call, because the property sheet widths are
            ' multiplied by it.
            InitPropertySheet()
            ' Clear removes columns as well as items, so the columns are added fresh below.
            Me.lvEventList.Clear()
            Me.lvEventList.View = View.Details
            Me.lvEventList.Columns.Add("Time")
            Me.lvEventList.Columns.Add("Event")
            Me.lvEventList.Columns.Add("Seconds")
            Me.lvEventList.Columns.Add("Network")
            Me.lvEventList.Columns(0).Width = 80 * DpiScaleUp
            Me.lvEventList.Columns(1).Width = 330 * DpiScaleUp
            Me.lvEventList.Columns(2).Width = 80 * DpiScaleUp
            Me.lvEventList.Columns(3).Width = 130 * DpiScaleUp
            strConnectionFileName = appsPath.Directory & "\" & "ConnectionInfo.rtf"
            If System.IO.File.Exists(strConnectionFileName) Then
                Dim strAllFileText As String
                strAllFileText = System.IO.File.ReadAllText(strConnectionFileName)
                Dim StringOutput As New StringBuilder
                ' In the Draderex folder, find the file "ConnectionInfo.rtf". It contains help text as to what to 
                ' do with this screen. It can be edited in the field and will get picked up here as long 
                ' as the text that identifies the sections is left intact! (the line with '*Marker Line. Do not remove*')
                Dim iMarkerTextPosition As Integer = strAllFileText.IndexOf(strMarkerText)
                ' The test is > 0, not >= 0, so a marker at the very start of the file is handled
                ' like no marker and the whole file is shown.
                If iMarkerTextPosition > 0 Then
                    ' display everything before the first marker line.
                    StringOutput.Append(strAllFileText.Substring(0, iMarkerTextPosition))
                    ' Now skip everything after the last marker line.
                    iMarkerTextPosition = strAllFileText.LastIndexOf(strMarkerText)
                    ' Moves past the last marker; with the 28-character marker starting at 500,
                    ' this gives 528, and the 4 added below gives 532.
                    iMarkerTextPosition = iMarkerTextPosition + strMarkerText.Length
                    ' Trim off blank lines- 4 chars allows for \par\r\n
                    iMarkerTextPosition = iMarkerTextPosition + 4
                    StringOutput.Append(strAllFileText.Substring(iMarkerTextPosition))
                Else
                    ' If there are no marker lines, then just display the whole dam file.
                    StringOutput.Append(strAllFileText)
                End If

                ' The kept text must still form valid RTF, with the header before the first marker
                ' and the closing part after the last.
                Me.HelpText.Rtf = StringOutput.ToString
            Else
                ' Without the file, plain text explains the problem and copying is disabled, since
                ' both clipboard steps depend on the file.
                Me.HelpText.Text = "Can not locate document " & strConnectionFileName & "."
                Me.cmdCopyToClipboard.Enabled = False
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConnectionInformation:New.", ex)
        End Try
    End Sub


    Private Sub InitPropertySheet()
        Try
            Me.lvPropertySheet.Clear()
            Me.lvPropertySheet.View = View.Details
            Me.lvPropertySheet.Columns.Add("Item")
            Me.lvPropertySheet.Columns.Add("Value")
            Me.lvPropertySheet.Columns(0).Width = 180 * DpiScaleUp
            ' The Value column takes whatever client width the 180-unit Item column leaves.
            Me.lvPropertySheet.Columns(1).Width = Me.lvPropertySheet.ClientRectangle.Width - Me.lvPropertySheet.Columns(0).Width
            Dim strPropSheetItem As String
            ' One row per enum name with an empty value cell, which is what SetPropertySheetItem
            ' later indexes.
            For Each strPropSheetItem In [Enum].GetNames(GetType(PropertysheetItem))
                Dim property_line As New ListViewItem
                property_line.Text = strPropSheetItem
                property_line.SubItems.Add("")
                Me.lvPropertySheet.Items.Add(property_line)
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConnectionInformation:InitPropertySheet.", ex)
        End Try
    End Sub


    Private Sub ConnectionInformation_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' While the application is still running, the form is hidden and the close is cancelled,
        ' so the instance and its collected lists survive.
        If Not AppIsClosing Then
            Me.Hide()
            ' don't actually close the form 
            e.Cancel = True
        End If
    End Sub

    Private Sub cmdCopyToClipboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopyToClipboard.Click
        Try
            ' Disabled for the copy and enabled again only after the copy path reaches its end.
            Me.cmdCopyToClipboard.Enabled = False
            If Not System.IO.File.Exists(strConnectionFileName) Then
                Return
            End If
            ' The order is required: the plain-text step reads back the RTF placed by the
            ' rich-text step and stores both together.
            System.Windows.Forms.Clipboard.Clear()
            Me.PutRichTextOnClipboard()
            Me.PutPlainTextOnClipboard()
            MsgBox("Information has been copied to clipboard.")
            Me.cmdCopyToClipboard.Enabled = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConnectionInformation:cmdCopyToClipboard_Click.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the RTF from the file: text before the first marker, both list dumps, then text after
    ''' the last marker.
    ''' </summary>
    Private Sub PutRichTextOnClipboard()
        ' Dynamically put all the connection info onto the clipboard as a help screen. 
        ' Make it resemble the actual screen including colors and fons.
        Try
            Dim StringOutput As New System.Text.StringBuilder
            Dim strAllFileText = System.IO.File.ReadAllText(strConnectionFileName)
            Dim iMarkerTextPosition As Integer = strAllFileText.IndexOf(strMarkerText)
            ' Without a marker nothing is placed here, so the clipboard ends up holding only plain
            ' text.
            If iMarkerTextPosition > 0 Then
                ' display everything before the first marker line.
                StringOutput.Append(strAllFileText.Substring(0, iMarkerTextPosition))
                Me.DumpListViewToStringBuilder(Me.lvPropertySheet, StringOutput, True)
                StringOutput.Append("\par" & vbCrLf)
                StringOutput.Append("\par" & vbCrLf)
                Me.DumpListViewToStringBuilder(Me.lvEventList, StringOutput, True)
                StringOutput.Append("\par" & vbCrLf)
                ' Now skip everything after the last marker line.
                iMarkerTextPosition = strAllFileText.LastIndexOf(strMarkerText)
                iMarkerTextPosition = iMarkerTextPosition + strMarkerText.Length
                ' Unlike the constructor, no extra 4 characters are skipped, so the text right
                ' after the last marker is kept.
                StringOutput.Append(strAllFileText.Substring(iMarkerTextPosition))
                System.Windows.Forms.Clipboard.SetText(StringOutput.ToString, Windows.Forms.TextDataFormat.Rtf)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConnectionInformation:PutRichTextOnClipboard.", ex)
        End Try
    End Sub

    Private Sub PutPlainTextOnClipboard()
        ' Just dump the raw text with tabs on to the clipboard.
        Try
            Dim StringOutput As New System.Text.StringBuilder

            Me.DumpListViewToStringBuilder(Me.lvPropertySheet, StringOutput, False)
            StringOutput.Append(vbCrLf)
            StringOutput.Append(vbCrLf)
            Me.DumpListViewToStringBuilder(Me.lvEventList, StringOutput, False)
            StringOutput.Append(vbCrLf)
            StringOutput.Append(vbCrLf)
            StringOutput.Append(Me.HelpText.Text)
            ' Keep any rich text already placed on the clipboard alongside the plain text.
            Dim ClipData As New System.Windows.Forms.DataObject
            ' SetDataObject replaces the whole clipboard, so any RTF already there is copied into
            ' the new data object first.
            If System.Windows.Forms.Clipboard.ContainsText(Windows.Forms.TextDataFormat.Rtf) Then
                ClipData.SetText(System.Windows.Forms.Clipboard.GetText(Windows.Forms.TextDataFormat.Rtf), Windows.Forms.TextDataFormat.Rtf)
            End If
            ClipData.SetText(StringOutput.ToString, Windows.Forms.TextDataFormat.Text)
            ' True keeps the data on the clipboard after the application exits.
            System.Windows.Forms.Clipboard.SetDataObject(ClipData, True)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConnectionInformation:PutPlainTextOnClipboard.", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Returns two blank lines, then the property sheet, then the event list in plain layout; if
    ''' the sheet has no rows, the result is an empty string.
    ''' </summary>
    Public Function GetConnectionInfoAsString() As String
        Dim StringOutput As New System.Text.StringBuilder
        Try
            If Me.lvPropertySheet.Items.Count > 0 Then
                StringOutput.Append(vbCrLf)
                StringOutput.Append(vbCrLf)
                Me.DumpListViewToStringBuilder(Me.lvPropertySheet, StringOutput, False)
                StringOutput.Append(vbCrLf)
                Me.DumpListViewToStringBuilder(Me.lvEventList, StringOutput, False)
            End If
        Catch ex As Exception
            ' Errors become part of the returned text instead of being thrown, and Finally returns
            ' whatever was built.
            StringOutput.Append("An error occurred in ConnectionInformation:DumpConnectionInfoToLogFile." & ex.ToString)
        Finally
            GetConnectionInfoAsString = StringOutput.ToString
        End Try
    End Function
    ''' <summary>
    ''' Each column is as wide as its longest header or cell, and every cell is padded to that width
    ''' plus 5 spaces before trailing spaces are trimmed. For example, "Item" (4) against
    ''' "AvgMenuOptStartTime" (19) gets a width of 19, so "Item" is followed by 20 spaces.
    ''' </summary>
    Private Sub DumpListViewToStringBuilder(ByVal lv As ListView, ByVal sb As StringBuilder, ByVal UseRichText As Boolean)
        ' Add the contents of a listview to a stringBuilder
        Try
            Dim Widths(0 To (lv.Columns.Count - 1)) As Integer
            ' First find the widest entry in each column.
            Dim iColumn As Integer
            For iColumn = 0 To lv.Columns.Count - 1
                Widths(iColumn) = lv.Columns(iColumn).Text.Length
            Next
            For Each row As ListViewItem In lv.Items
                iColumn = 0
                ' Assumes no row has more subitems than the list has columns, since Widths is
                ' sized from the columns.
                For Each col As ListViewItem.ListViewSubItem In row.SubItems
                    If col.Text.Length > Widths(iColumn) Then Widths(iColumn) = col.Text.Length
                    iColumn = iColumn + 1
                Next
            Next
            'Now write out a heading.
            Dim RowLineContents As String = ""
            For iColumn = 0 To lv.Columns.Count - 1
                RowLineContents = RowLineContents & lv.Columns(iColumn).Text & Space(Widths(iColumn) + 5 - lv.Columns(iColumn).Text.Length)
            Next
            If UseRichText Then
                ' In RTF mode each line ends with control words and \par, so each row becomes its
                ' own paragraph.
                sb.Append(RowLineContents.TrimEnd & "\fs24\lang1033\par" & vbCrLf)
            Else
                sb.Append(RowLineContents.TrimEnd & vbCrLf)
            End If

            For Each row As ListViewItem In lv.Items
                RowLineContents = ""
                iColumn = 0
                For Each col As ListViewItem.ListViewSubItem In row.SubItems
                    RowLineContents = RowLineContents & col.Text & Space(Widths(iColumn) + 5 - col.Text.Length)
                    iColumn = iColumn + 1
                Next
                If UseRichText Then
                    sb.Append(RowLineContents.TrimEnd & "\fs24\lang1033\par" & vbCrLf)
                Else
                    sb.Append(RowLineContents.TrimEnd & vbCrLf)
                End If
            Next
        Catch ex As Exception
            ' Failures are written into the output text, so callers still get partial content.
            sb.Append("An error occurred in ConnectionInformation:DumpListViewToStringBuilder." & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Must match the text in ConnectionInfo.rtf exactly, or the file is treated as having no
    ''' marker section.
    ''' </summary>
    Private strMarkerText As String = "*Marker Line. Do not remove*"
    Private strConnectionFileName As String

    Private Sub ConnectionInformation_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape hides the form instead of closing it, the same as a normal close.
        If e.KeyCode = Keys.Escape Then
            Me.Hide()
        End If
    End Sub


    Private Sub ConnectionInformation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Make sure our window can not ever be set to maximized.
        If Me.WindowState = FormWindowState.Maximized Then Me.WindowState = FormWindowState.Normal
    End Sub

End Class
