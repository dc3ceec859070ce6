' Displays an image file in an MDI child form by handing its path to the DraderexImage1 control.
' The constructor merges the control's context menu into the form's own, OpenFile stores the path
' and activates the form, and Escape closes it.
Imports Draderex.DraderexGarveNo
Imports Draderex.Constants
Imports Draderex.Cache
Imports Draderex.Utils

Public Class ImgViewer
    Inherits TelvaRen.TelvaRenMDIChildForm

    Public Event ProcDone()

    ''' <summary>
    ''' One file-dialog filter entry: the description comes before the pipe, and the
    ''' semicolon-separated patterns come after it.
    ''' </summary>
    Public Shared FileFilter As String = "Image Files (*.ico;*.bmp;*.jpg;*.gif;*.pcx)|*.ico;*.bmp;*.jpg;*.gif;*.pcx"
    Private mFileName As String

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property


    Private Sub InitializeContextMenu()
        Try
            ' Merge moves the control's menu items into the form's strip, and assigning that strip
            ' back gives the control the combined menu.
            ToolStripManager.Merge(DraderexImage1.ContextMenuStrip, ContextMenuStrip)
            DraderexImage1.ContextMenuStrip = Me.ContextMenuStrip
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in InitializeContextMenu.", ex)
        End Try
    End Sub

    Public Overrides Sub OpenFile(ByVal strFileName As String)
        Try
            ' A Nothing argument reuses the stored path; if no path is stored, the method returns
            ' without showing the form.
            If strFileName IsNot Nothing Then
                Me.mFileName = strFileName
            End If

            If Me.mFileName Is Nothing Then
                Exit Sub
            End If

            'Change the current active child form to this form.
            Me.ShowForm(Nothing)
            Me.DraderexImage1.amsTextBuffer = Me.mFileName
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ImgViewer:OpenFile.", ex)
        End Try
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, which creates DraderexImage1 and its menu.
        InitializeContextMenu()

    End Sub

    Private Sub ImgViewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

End Class
