' Lets the user pick an export format with radio buttons. Clicking Export stores a C1FlexGrid file
' format and a matching save-dialog filter, then closes the form, and the caller reads both
' through the read-only properties afterwards.
Option Strict Off
Option Explicit On
Imports Draderex.Utils

Public Class ExportGrid
    Private mFileFormat As C1.Win.C1FlexGrid.FileFormatEnum
    Private mFileNameFilterText As String

    Public ReadOnly Property FileFormat() As C1.Win.C1FlexGrid.FileFormatEnum
        Get
            FileFormat = mFileFormat
        End Get
    End Property

    Public ReadOnly Property FileNameFilterText() As String
        Get
            FileNameFilterText = mFileNameFilterText
        End Get
    End Property

    Private Sub ExportGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Comma is preselected on load, so one case in cmdExport_Click normally matches.
        rbComma.Checked = True
    End Sub

    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        Try
            ' Select Case True takes the first checked button; both Excel choices use
            ' FileFormatEnum.Excel and differ only in the filter's extension.
            Select Case (True)
                Case rbComma.Checked
                    mFileFormat = C1.Win.C1FlexGrid.FileFormatEnum.TextComma
                    mFileNameFilterText = ("Comma Separated Values (*.CSV)|*.csv")
                Case rbTab.Checked
                    mFileFormat = C1.Win.C1FlexGrid.FileFormatEnum.TextTab
                    mFileNameFilterText = ("TAB Delimited (*.txt)|*.txt")
                Case rbExcelXls.Checked
                    mFileFormat = C1.Win.C1FlexGrid.FileFormatEnum.Excel
                    mFileNameFilterText = ("Excel Worksheet (*.xls)|*.xls")
                Case rbExcelXlsx.Checked
                    mFileFormat = C1.Win.C1FlexGrid.FileFormatEnum.Excel
                    mFileNameFilterText = ("Excel Worksheet (*.xlsx)|*.xlsx")
            End Select

            Me.Close()
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ExportGrid.cmdSave_Click", ex)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closing here sets neither field, so on a fresh form FileNameFilterText stays Nothing,
        ' which tells Cancel apart from Export.
        Me.Close()
    End Sub
End Class
