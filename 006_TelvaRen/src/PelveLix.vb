Imports System.IO
Imports SoltaVel

''' <summary>
''' The PDF field of a server screen: a buffer control whose text buffer is the path of a PDF file,
''' shown in a PDF page view. Setting the buffer loads the file; a screen write reloads it when the
''' file's write time has changed (ReLoadPDfIfTimestampChanged). While it is the active control the
''' form's context menu stays closed, so the viewer's own mouse use is not disturbed.
''' </summary>
Public Class PelveLix
    Inherits UserControl
    Implements iDraderexBufferControl

    Private WithEvents mViewer As DevExpress.XtraPdfViewer.PdfViewer
    Private mFileName As String
    Private mFileDate As DateTime
    Private mReadonly As Boolean
    Private mControlState As iDraderexBufferControl.buffCtlState = iDraderexBufferControl.buffCtlState.N

    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    Public Sub New()
        MyBase.New()
        mViewer = New DevExpress.XtraPdfViewer.PdfViewer
        mViewer.Dock = DockStyle.Fill
        mViewer.ZoomMode = DevExpress.XtraPdfViewer.PdfZoomMode.FitToWidth
        Me.Controls.Add(mViewer)
        Me.Size = New Size(300, 200)
        draderexInBuffer = True
    End Sub

    ''' <summary>The page view, for callers that page, zoom or print the document.</summary>
    Public ReadOnly Property Viewer() As DevExpress.XtraPdfViewer.PdfViewer
        Get
            Return mViewer
        End Get
    End Property

    ''' <summary>Reloads the PDF when the file's write time differs from the one loaded.</summary>
    Public Sub ReLoadPDfIfTimestampChanged()
        Try
            If String.IsNullOrWhiteSpace(mFileName) Then Exit Sub
            ' The file name is kept, so a later call reloads once the file is back.
            If Not File.Exists(mFileName) Then
                mViewer.CloseDocument()
                Exit Sub
            End If
            If Not File.GetLastWriteTime(mFileName) = mFileDate Then
                LoadPdfFromFile(mFileName)
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in PelveLix:ReLoadPDfIfTimestampChanged. ", ex)
        End Try
    End Sub

    Private Sub LoadPdfFromFile(ByVal FileName As String)
        Try
            mFileName = Nothing
            mViewer.CloseDocument()
            ' An empty name just clears the view.
            If String.IsNullOrWhiteSpace(FileName) Then Exit Sub
            ' The path is kept even when the file is not there yet, so a later screen write
            ' loads it once the server has delivered it.
            mFileName = FileName
            If Not File.Exists(FileName) Then Exit Sub
            mFileDate = File.GetLastWriteTime(FileName)
            mViewer.LoadDocument(FileName)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in PelveLix:LoadPdfFromFile. FileName: " & FileName, ex)
        End Try
    End Sub

    Private Sub mViewer_DoubleClick(sender As Object, e As EventArgs) Handles mViewer.DoubleClick
        RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.DblClick)
    End Sub

    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            If String.IsNullOrWhiteSpace(mFileName) Then Return ""
            Return mFileName
        End Get
        Set(ByVal value As String)
            LoadPdfFromFile(value)
        End Set
    End Property

    Public Property amsReadonly() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal value As Boolean)
            mReadonly = value
        End Set
    End Property

    Public Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        Return True
    End Function

    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mControlState
        End Get
        Set(ByVal value As iDraderexBufferControl.buffCtlState)
            mControlState = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
    Public Property draderexName() As String Implements iDraderexControl.draderexName
    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
    <System.ComponentModel.Browsable(False)>
    Public Property draderexOriginalDimensions() As Rectangle Implements iDraderexControl.draderexOriginalDimensions
    <System.ComponentModel.Browsable(False)>
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
    <System.ComponentModel.Browsable(False)>
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
    <System.ComponentModel.Browsable(False)>
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
    <System.ComponentModel.Browsable(False)>
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
    <System.ComponentModel.Browsable(False)>
    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
    Public Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
    Public Property draderexFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
    <System.ComponentModel.Browsable(False)>
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
    <System.ComponentModel.Browsable(False)>
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState

End Class
