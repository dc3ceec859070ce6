' Extends RichTextBox so that a double click inside it runs a private handler, and any exception
' is shown through an error dialog instead of escaping the mouse event. A TextViewer form
' reference can be stored and read through a property. User32 SendMessage and PostMessage are
' declared alongside the system-command constants.
Option Strict Off
Option Explicit On
Public Class ViewerRichTextBox
    Inherits System.Windows.Forms.RichTextBox
    Private Const ControlKey As Integer = &H20011
    Public Const WM_SYSCOMMAND As Integer = &H112
    Public Const SC_NEXTWINDOW As Integer = &HF040
    Public Const SC_PREVWINDOW As Integer = &HF050
    Private mfrmTextViewer As TextViewer
    Public Property TextViewerForm() As TextViewer
        Get
            Return mfrmTextViewer
        End Get
        Set(ByVal Value As TextViewer)
            mfrmTextViewer = Value
        End Set
    End Property
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' e.Clicks counts successive presses, so 2 marks the second press of a double click; the
        ' base handler has already run by then.
        If e.Clicks = 2 Then
            Try
                ProcessDoubleClick()
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ViewerRichTextBox:OnDoubleClick", ex)
            End Try
        End If
    End Sub
    Private Sub ProcessDoubleClick()
        Try
            ' Option Strict Off lets Parent convert implicitly to the MDI child form type; a
            ' parent of another type makes the conversion throw, which lands in the error dialog.
            Dim frmTV As TelvaRen.TelvaRenMDIChildForm = Me.Parent
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ViewerRichTextBox.ProcessDoubleClick", ex)
        End Try
    End Sub
    Private Declare Function SendMessage Lib "User32" (ByVal hWnd As IntPtr,
                                            ByVal msg As Integer,
                                            ByVal wParam As Integer,
                                            ByVal lParam As Integer) As Boolean
    Private Declare Function PostMessage Lib "User32" (ByVal hWnd As IntPtr,
                                            ByVal msg As Integer,
                                            ByVal wParam As Integer,
                                            ByVal lParam As Integer) As Boolean
End Class
