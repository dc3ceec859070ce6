' Launches a document in an external program and tracks it as an MDI child window's job, telling
' the main window by posted messages when work ends. ShellFile resolves a program from the file's
' extension and association, starts it, blocks until it exits, then posts WM_ShellProcDone with
' the instance's ID. Setting UIChildForm hooks its Closing event once, and Closing raises ProcDone
' and then either cancels the close or detaches and marks the object for removal. MdiHandle must
' be set before ShellFile for the message to reach a window.
Imports System.IO
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Draderex.Utils
Imports DevExpress.XtraEditors

Public Class FileProc
    Public Const WM_USER As Int32 = &H400&

    ''' <summary>
    ''' Custom message numbers above WM_USER: &amp;H400 + 10 gives 1034 for a finished shell job,
    ''' and 1035 for WM_FileProcDone.
    ''' </summary>
    Public Shared WM_ShellProcDone As Int32 = WM_USER + 10
    Public Shared WM_FileProcDone As Int32 = WM_ShellProcDone + 1

    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Int32, _
                        ByVal wMsg As Int32, _
                        ByVal wParam As Int32, _
                        ByVal lParam As Int32) As Int32

    Public Declare Auto Function FindExecutable Lib "shell32.dll" (ByVal lpFile As String, _
                        ByVal lpDirectory As String, _
                        ByVal lpResult As String) As Int32

    Public Enum FileProcFunction
        Delete
        Move
        Export
        Leave
        DontClose
        SaveAs
    End Enum

    Public Event ProcDone(ByVal fp As FileProc)
    Private mCloseHandlerAdded As Boolean
    Private mRemoveFromCollection As Boolean
    Private mFileName As String
    Private mShortName As String
    Private mSequenceNo As String
    Private mUIChildForm As TelvaRen.TelvaRenMDIChildForm
    Private mTimeStarted As DateTime
    Private mShellProc As Boolean
    Private mWndState As FormWindowState
    Private mMdiHandle As Int32
    Private mID As Int32
    Private mShellFileError As Boolean
    Private mFileProcFunc As FileProcFunction
    Private mNotAddedToGrid As Boolean

    Public Sub New()
        ' The ID is the hash of a new GUID, so it is only likely to be unique. It travels as
        ' wParam in the posted message so the receiver can find this instance.
        mTimeStarted = cUtils.GetDateTime
        mID = System.Guid.NewGuid.GetHashCode
    End Sub
    ''' <summary>
    ''' Set by Closing once the child form really closes, so the owner knows it may drop this entry.
    ''' </summary>
    Public Property RemoveFromCollection() As Boolean
        Get
            Return mRemoveFromCollection
        End Get
        Set(ByVal value As Boolean)
            mRemoveFromCollection = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property

    Public Property ShortName() As String
        Get
            Return mShortName
        End Get
        Set(ByVal value As String)
            mShortName = value
        End Set
    End Property

    Public Property SequenceNo() As String
        Get
            Return mSequenceNo
        End Get
        Set(ByVal value As String)
            mSequenceNo = value
        End Set
    End Property

    ''' <summary>
    ''' The handler is added only once per instance, guarded by mCloseHandlerAdded, so assigning
    ''' another form later does not hook that form's Closing.
    ''' </summary>
    Public Property UIChildForm() As TelvaRen.TelvaRenMDIChildForm
        Get
            Return mUIChildForm
        End Get
        Set(ByVal Value As TelvaRen.TelvaRenMDIChildForm)
            mUIChildForm = Value
            Try
                If Not mCloseHandlerAdded Then
                    If Not mUIChildForm Is Nothing Then
                        AddHandler mUIChildForm.Closing, AddressOf Me.Closing
                        mCloseHandlerAdded = True
                    End If
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred setting UIChildForm", ex)
            End Try
        End Set
    End Property

    Public ReadOnly Property TimeStarted() As DateTime
        Get
            Return mTimeStarted
        End Get
    End Property

    Public Property ShellProc() As Boolean
        Get
            Return mShellProc
        End Get
        Set(ByVal Value As Boolean)
            mShellProc = Value
        End Set
    End Property

    Public Property WndState() As FormWindowState

        Get
            Return mWndState
        End Get
        Set(ByVal Value As FormWindowState)
            mWndState = Value
        End Set
    End Property

    Public Property MdiHandle() As Int32
        Get
            Return mMdiHandle
        End Get
        Set(ByVal Value As Int32)
            mMdiHandle = Value
        End Set
    End Property

    Public ReadOnly Property ID() As Int32
        Get
            Return mID
        End Get
    End Property

    Public Property ShellFileError() As Boolean
        Get
            Return mShellFileError
        End Get
        Set(ByVal Value As Boolean)
            mShellFileError = Value
        End Set
    End Property

    Public Property FileProcFunc() As FileProcFunction
        Get
            Return mFileProcFunc
        End Get
        Set(ByVal Value As FileProcFunction)
            mFileProcFunc = Value
        End Set
    End Property

    Public Property NotAddedToGrid() As Boolean
        Get
            Return mNotAddedToGrid
        End Get
        Set(ByVal Value As Boolean)
            mNotAddedToGrid = Value
        End Set
    End Property

    ''' <summary>
    ''' ProcDone is raised on every close attempt, before the decision, so listeners run even when
    ''' DontClose then cancels. Only a close that goes ahead detaches the handler and sets
    ''' RemoveFromCollection.
    ''' </summary>
    Private Sub Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim formText As String = "unknown"
        Try
            If UIChildForm Is Nothing Then
                GarreFenDlg.LogMessage("FileProcs.Closing: UIChildForm is nothing!")
            Else
                If Not UIChildForm.Text Is Nothing Then formText = UIChildForm.Text
            End If
            RaiseEvent ProcDone(Me)
            If Me.mFileProcFunc = FileProcFunction.DontClose Then
                e.Cancel = True
            Else
                If Me.mCloseHandlerAdded Then
                    If Not Me.mUIChildForm Is Nothing Then
                        RemoveHandler Me.mUIChildForm.Closing, AddressOf Me.Closing
                    End If
                End If
                Me.mUIChildForm = Nothing
                Me.RemoveFromCollection = True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FileProcs.mUIChildForm.Closing.", ex)
        End Try
    End Sub

    Public Sub ShellFile()
        Dim execPath As String
        Dim defExecPath As String
        Dim shellSuccess As Integer
        Dim f As FileInfo
        Dim ad As AMSApplicationDirectory
        Dim p As Process = Nothing
        Try
            ad = New AMSApplicationDirectory
            defExecPath = ""
            ' A 256-space buffer for FindExecutable to fill with a null-terminated path.
            execPath = Space(256)
            p = New Process
            f = New FileInfo(mFileName)
            If Not f.Exists Then Throw New Exception("File '" & mFileName & "' does not exist!")
            FindExecutable(f.FullName, "", execPath)
            ' Keeps text up to the first null. If none was written, IndexOf gives -1, Substring
            ' throws, and the Catch flags an error without posting a message.
            execPath = execPath.Substring(0, execPath.IndexOf(vbNullChar))
            execPath = execPath.Replace("\\", "\")

            ' The extension is compared in upper case, so ".txt" and ".TXT" match alike. The named
            ' types fall back to a known program only when no association was found.
            Select Case f.Extension.ToUpper
                Case ".TXT"
                    If execPath = "" Then
                        defExecPath = ShellInfo.GetNotepadPathName
                        If Not defExecPath Is Nothing Then execPath = defExecPath.Replace("""", "")
                    End If

                    If execPath <> "" Then p.StartInfo.Arguments = """" & f.FullName & """"
                Case ".XLS", ".XLSX", ".CSV", ".TAB"
                    If execPath = "" Then
                        defExecPath = ShellInfo.GetExcelPathName
                        If Not defExecPath Is Nothing Then execPath = defExecPath.Replace("""", "")
                    End If

                    If execPath <> "" Then p.StartInfo.Arguments = """" & f.FullName & """"
                Case ".YAC"
                    ' .YAC files always open with cube.exe from the application directory,
                    ' ignoring any association.
                    execPath = Path.Combine(ad.Directory, "cube.exe")
                    p.StartInfo.Arguments = """" & f.FullName & """"
                Case ".MSG"
                    If execPath = "" Then
                        defExecPath = ShellInfo.GetOutlookPathName
                        If Not defExecPath Is Nothing Then execPath = defExecPath.Replace("""", "")
                    End If

                    If execPath <> "" Then p.StartInfo.Arguments = """" & f.FullName & """"
                Case ".PDF"
                    If execPath = "" Then
                        defExecPath = ShellInfo.GetPDFPathName(f.FullName)
                        If Not defExecPath Is Nothing Then execPath = defExecPath.Replace("""", "")
                    End If

                    If execPath <> "" Then
                        Dim distillerParam As String
                        distillerParam = " /n "
                        ' The " /n " switch goes before the file name only when the resolved
                        ' program is identified as Acrobat or Acrobat Reader.
                        If Not ShellInfo.IsAcrobatOrAcroRd(execPath) Then
                            distillerParam = ""
                        End If
                        p.StartInfo.Arguments = distillerParam & """" & f.FullName & """"
                    End If

                ' Other extensions depend on the association alone. If none exists, execPath stays
                ' empty and nothing is launched.
                Case Else
                    p.StartInfo.Arguments = """" & f.FullName & """"
            End Select

            ' The program is started directly, not through the shell, with the quoted file path as
            ' its argument. The call blocks the calling thread until that program exits.
            If execPath <> "" AndAlso File.Exists(execPath) = True Then
                p.StartInfo.FileName = execPath
                p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                p.StartInfo.UseShellExecute = False
                ' Start returns a Boolean, which VB stores as -1 for True and 0 for False, so -1
                ' below means the process started.
                shellSuccess = p.Start()
                p.WaitForExit()
                While Not p.HasExited
                    System.Threading.Thread.Sleep(100)
                End While

            Else
                shellSuccess = 0
            End If
            ' Any result other than -1, including the 0 set when no program was found, marks a
            ' failed launch.
            If Not shellSuccess = -1 Then
                mShellFileError = True
            End If
            ' Posted only when no exception occurred; the receiver reads mID from wParam and can
            ' check ShellFileError.
            PostMessage(Me.mMdiHandle, WM_ShellProcDone, Me.mID, 0)
        Catch ex As Exception
            mShellFileError = True
        Finally
            If Not p Is Nothing Then p.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Only acts when the child form is a ReportViewerForm: it initialises the form, titles it with
    ''' ShortName and opens FileName in it.
    ''' </summary>
    Public Sub zzLoadReport()
        Dim u As New cUtils
        Try
            If traceApp Then GarreFenDlg.LogMessage("In mdiMain:LoadReport")
            If Not Me.mUIChildForm Is Nothing Then
                Try
                    If TypeOf mUIChildForm Is PelteRel.ReportViewerForm Then
                        Dim trf As PelteRel.ReportViewerForm = DirectCast(Me.mUIChildForm, PelteRel.ReportViewerForm)
                        trf.Initialize()
                        trf.Text = Me.ShortName
                        trf.OpenFile(Me.FileName)
                    End If
                Catch ex As Exception
                    ' A failed load closes the child form, which runs Closing and so raises
                    ' ProcDone.
                    Me.mUIChildForm.Close()
                    Exit Sub
                End Try
            End If

        Catch ex As Exception
            XtraMessageBox.Show("An error occurred loading the report." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Shell to file error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave mdiMain:LoadReport")
        End Try
    End Sub

End Class
