' Lets a user pick one of their saved connection profiles, loads its settings file into a shared
' Connection object, and opens a ConnectOptions window to add or edit profiles or deletes a
' profile's file. On load the buttons are laid out by whether the parent reports a signed-in user,
' and the combo is filled from the user's profile files. Each selection change reads the chosen
' file into mConnection, which is the same object handed to ConnectOptions and exposed through the
' Connection property. MyParent and UserID must be set before the form loads, because Connect_Load
' and the profile listing read them.
Imports System.IO
Imports Draderex.Utils
Imports System.Net
Imports DevExpress.XtraEditors

''' <summary>
'''  Summary of Connect.
''' </summary>
Public Class Connect
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Used by ReadAmsConnectionFile to validate the parsed IP address; other handlers declare
    ''' their own local cUtils.
    ''' </summary>
    Private utils As New cUtils
    ''' <summary>
    ''' Supplies the base directory under which the Users folder holding the profile files is built.
    ''' </summary>
    Private appPath As New AMSApplicationDirectory
    ''' <summary>
    ''' Kept after the options window is shown modelessly so Connect_Activated can bring it back to
    ''' the front.
    ''' </summary>
    Private fConnOpts As ConnectOptions
    ''' <summary>
    ''' Shared settings object: ReadAmsConnectionFile fills this instance in place (creating one
    ''' only if it is Nothing), and the add and edit handlers pass it to ConnectOptions.
    ''' </summary>
    Private mConnection As New Connection
    ''' <summary>
    ''' Must be assigned before the form loads, since Connect_Load reads its UserSignedIn flag
    ''' without a null check.
    ''' </summary>
    Private mMyParent As mdiMain
    ''' <summary>
    ''' Passed to LoadDraderexCFfiles to choose which profiles fill the combo.
    ''' </summary>
    Private mUserID As String

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region "Methods Views and Properties"

    Public Property Connection() As Connection
        Get
            Return mConnection
        End Get
        Set(ByVal Value As Connection)
            mConnection = Value
        End Set
    End Property
    Public Property MyParent() As mdiMain
        Get
            Return mMyParent
        End Get
        Set(ByVal Value As mdiMain)
            mMyParent = Value
        End Set
    End Property
    Public Property UserID() As String
        Get
            Return mUserID
        End Get
        Set(ByVal Value As String)
            mUserID = Value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub
    ''' <summary>
    ''' Opens the options window modelessly in adding mode, owned by this form; its Save As button
    ''' is given an OK result.
    ''' </summary>
    Private Sub cmdAddNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddNew.Click

        Try

            If traceApp Then GarreFenDlg.LogMessage("In Connect:cmdAddNew_click")

            fConnOpts = New ConnectOptions
            Dim utils As New cUtils

            With fConnOpts
                .Connection = mConnection
                .MyParent = Me
                .AddingConnection = True
                .cmdSaveAs.DialogResult = Windows.Forms.DialogResult.OK
                .Show(Me)
            End With

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred adding a new connection", exp)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave Connect:cmdAddNew_click")
        End Try

    End Sub
    ''' <summary>
    ''' Swaps in the given connection and refreshes the list; the reselection in LoadComboWithFiles
    ''' then reads the selected profile's file into this new instance.
    ''' </summary>
    Public Sub UpdateConnections(ByVal pConn As Connection)

        Try

            mConnection = pConn
            LoadComboWithFiles()
            ' The button caption follows the same signed-in rule as Connect_Load.
            If Not MyParent.UserSignedIn Then
                Me.cmdOK.Text = "&Connect"
                Me.cmdOK.Focus()
            Else
                Me.cmdOK.Text = "&OK"
            End If

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in AmsMain.Connect.UpdateConnections", exp)
        End Try

    End Sub
    ''' <summary>
    ''' Closes with an OK result only when a profile is selected; with nothing selected the form
    ''' stays open.
    ''' </summary>
    Private Sub cmdConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            If traceApp Then GarreFenDlg.LogMessage("In Connect:cmdConnect_Click")

            If Not cboConnections.SelectedItem Is Nothing Then

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()

            End If
        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred when closing Connect", exp)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave Connect:cmdConnect_Click")
        End Try

    End Sub
    ''' <summary>
    ''' With no user signed in, two buttons are placed symmetrically; with one signed in, OK stands
    ''' alone, centred, and Escape is routed to it.
    ''' </summary>
    Private Sub Connect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            If traceApp Then GarreFenDlg.LogMessage("In Connect:Connect_Load")
            Me.CenterToParent()

            If Not mMyParent.UserSignedIn Then
                ' Example: GroupBox2 300 wide gives secWidth 150 and 150 / 1.55 rounds to 97; with
                ' 75-wide buttons (half 37) OK goes to 97 - 37 = 60 and Cancel to 300 - 97 - 37 =
                ' 166, centred about 53 from the middle on each side.
                Dim secWidth As Integer = GroupBox2.Width \ 2
                cmdOK.Text = "&Connect"
                cmdOK.Left = Convert.ToInt32(secWidth / 1.55) - cmdOK.Width \ 2
                cmdCancel.Left = GroupBox2.Width - Convert.ToInt32(secWidth / 1.55) - cmdCancel.Width \ 2
                cmdCancel.Visible = True
                Me.CancelButton = cmdCancel
            Else
                cmdOK.Text = "&OK"
                cmdCancel.Visible = False
                ' Example: a 300-wide group and a 75-wide button give 150 - 37 = 113.
                cmdOK.Left = GroupBox2.Width \ 2 - cmdOK.Width \ 2
                Me.CancelButton = Me.cmdOK
            End If

            LoadComboWithFiles()

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred loading Connect", exp)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave Connect:Connect_Load")
        End Try

    End Sub


    ''' <summary>
    ''' Binds the user's profiles to the combo, disables delete, edit and OK when there are none,
    ''' and selects the last-used profile, falling back to the first.
    ''' </summary>
    Private Sub LoadComboWithFiles()

        Try
            If traceApp Then GarreFenDlg.LogMessage("In Connect:LoadComboWithFiles")

            Dim utils As New cUtils
            Dim Connections As New Connections
            Dim index As Integer
            Connections.LoadDraderexCFfiles(Me.mUserID)
            ' Binding and the later SelectedIndex assignments can raise SelectedIndexChanged, so a
            ' profile's file may be read more than once during a reload.
            Me.cboConnections.DataSource = Connections
            Me.cboConnections.DisplayMember = "ConnectionName"
            cmdDelete.Enabled = cboConnections.Items.Count > 0
            cmdEdit.Enabled = cboConnections.Items.Count > 0
            cmdOK.Enabled = cboConnections.Items.Count > 0

            ' A missing last-used name becomes "Default", so a profile of that name is picked when
            ' no last connection is known.
            If modMain.MdiMainFrm.oConnLast.ConnectionName Is Nothing Then
                modMain.MdiMainFrm.oConnLast.ConnectionName = "Default"
            End If

            ' Names are compared exactly and the first match wins if several profiles share a
            ' name.
            For index = 0 To cboConnections.Items.Count - 1
                If CType(cboConnections.Items.Item(index), Connection).ConnectionName = modMain.MdiMainFrm.oConnLast.ConnectionName Then
                    cboConnections.SelectedIndex = index
                    Exit For
                End If
            Next

            If cboConnections.Items.Count > 0 Then
                ' Falls back to the first profile when no name matched, so a non-empty list always
                ' has a selection.
                If cboConnections.SelectedIndex = -1 Then
                    cboConnections.SelectedIndex = 0
                End If
            End If


        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred loading connection files", exp)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave Connect:LoadComboWithFiles")
        End Try


    End Sub
    ''' <summary>
    ''' Reads the newly selected profile's file into mConnection and enables OK; an item without a
    ''' name is skipped.
    ''' </summary>
    Private Sub cboCompany_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboConnections.SelectedIndexChanged

        Try
            If traceApp Then GarreFenDlg.LogMessage("In Connect:cboCompany_SelectedIndexChanged")

            Dim theConnection As Connection = DirectCast(cboConnections.SelectedItem, Connection)
            If Not theConnection Is Nothing AndAlso Not theConnection.ConnectionName Is Nothing Then

                ' A profile's settings live in the application directory under Users, named after
                ' the connection with the .DraderexCNF extension the connection options write.
                ReadAmsConnectionFile(appPath.Directory + "\Users\" + theConnection.ConnectionName + "." + DRADEREX_FILE_EXT)
                cmdOK.Enabled = True

            End If

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred selecting a connection", exp)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave Connect:cboCompany_SelectedIndexChanged")
        End Try


    End Sub
    ''' <summary>
    ''' Each record in the file is a length-prefixed string read by BinaryReader.ReadString, in the
    ''' form Key=Value. Unknown keys are ignored, and a record that fails to parse is rethrown and
    ''' reported by the outer handlers, leaving fields from earlier records already set on
    ''' mConnection.
    ''' </summary>
    Public Sub ReadAmsConnectionFile(ByVal fileToRead As String)

        Dim fs As Stream = Nothing
        Dim br As BinaryReader = Nothing
        Try
            If traceApp Then GarreFenDlg.LogMessage("In Connect:ReadAmsConnectionFile")

            ' First, try to read from the app directory
            Try
                fs = File.Open(fileToRead, FileMode.Open, FileAccess.Read, FileShare.Read)
            Catch ex1 As Exception
                ' If the .DraderexCNF file cannot be opened for any reason, the same name with the
                ' .AmsCF extension is tried instead. The cut is at the last dot in the path,
                ' which starts the file's extension.
                Dim index As Integer = fileToRead.LastIndexOf(".")
                Dim newFileName As String = fileToRead.Substring(0, index)
                newFileName += ".AmsCF"
                fs = File.Open(newFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            End Try
            br = New BinaryReader(fs)
            Dim crypt As New Encryption
            If mConnection Is Nothing Then
                mConnection = New Connection
            End If
            ' Password prompting is on unless the file holds an NPP record.
            mConnection.PromptForPassword = True
            Dim line As String = ""
            Dim spl() As String

            ' PeekChar returns -1 at the end of the stream, which ends the record loop.
            While br.PeekChar <> -1

                line = br.ReadString
                ' Only the text between the first and second '=' is used as the value, so
                ' "Port=8080" gives spl(1) = "8080".
                spl = line.Split("="c)

                Select Case spl(0)

                    Case "IP" ' 00 length byte.

                        Try
                            mConnection.IPAddress = IPAddress.Parse(spl(1))
                        Catch ex3 As Exception
                            Throw New Exception("An exception occurred parsing the I.P. Address - " + spl(1), ex3)
                        End Try

                    Case "Port" '01 Length byte.

                        Try
                            ' An empty value, as in "Port=", falls back to port 50001; non-numeric
                            ' text makes CInt throw, reported as an invalid port.
                            If spl(1).Length > 0 Then
                                mConnection.Port = CInt(spl(1))
                            Else
                                mConnection.Port = 50001
                            End If
                        Catch ex4 As Exception
                            Throw New Exception("Port is invalid - " + spl(1), ex4)
                        End Try

                    Case "Company" '02 Length byte.

                        Try
                            mConnection.Company = spl(1)
                        Catch ex5 As Exception
                            Throw New Exception("Company is invalid - " + spl(1), ex5)
                        End Try

                    Case "CoPw" ' Length 03 byte.

                        Try
                            ' The company password read from the file is passed through
                            ' EncryptString before it is stored on the connection.
                            mConnection.CompanyPassword = crypt.EncryptString(spl(1), "ENCRYPTION_KEY_PLACEHOLDER")
                        Catch ex6 As Exception
                            Throw New Exception("Company Password is invalid - " + spl(1), ex6)
                        End Try

                    Case "UserID" '04 Length byte.

                        Try
                            mConnection.UserID = spl(1)
                        Catch ex3 As Exception
                            Throw New Exception("User ID is invalid - " + spl(1), ex3)
                        End Try

                    Case "PW" '05 Length byte.

                        Try
                            mConnection.Password = crypt.EncryptString(spl(1), "ENCRYPTION_KEY_PLACEHOLDER")
                        Catch ex4 As Exception
                            Throw New Exception("Password is invalid - " + spl(1), ex4)
                        End Try

                    Case "NPP" '06 Length byte.

                        ' The NPP key's presence alone turns prompting off; its value is not read.
                        mConnection.PromptForPassword = False

                End Select

                line = ""

            End While

            ' A file with no IP record, or one that fails IsValidIP, is rejected and IPAddress is
            ' cleared; Exit Sub still runs the Finally block, which closes the streams.
            If mConnection.IPAddress Is Nothing OrElse Not utils.IsValidIP(mConnection.IPAddress.ToString) Then
                XtraMessageBox.Show(Me, "This is an invalid connection settings file. Please delete this file and create a new one, or use a different one.", _
                                    "Invalid Connection Settings File!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                mConnection.IPAddress = Nothing
                Exit Sub
            End If

            ' The name, file name and type are not stored in the file, so they are copied from the
            ' selected combo item.
            If cboConnections.Items.Count > 0 Then
                mConnection.ConnectionName = DirectCast(cboConnections.SelectedItem, Connection).ConnectionName
                mConnection.ConnectionFileName = DirectCast(cboConnections.SelectedItem, Connection).ConnectionFileName
                mConnection.ConnectionType = DirectCast(cboConnections.SelectedItem, Connection).ConnectionType
            End If
            ' The Finally block closes both again; closing an already closed reader or stream has
            ' no effect.
            br.Close()
            fs.Close()

        Catch ex As System.IO.IOException
            ' Listed before the general handler so that I/O failures such as a locked file get the
            ' more specific message.
            GarreFenDlg.ShowError("An error occurred reading a connection file. Make sure the file is not open by another program and if not then use a different file or create a new one.", ex)
        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred reading a connection file. Please use a different file or create a new one.", exp)
        Finally
            If br IsNot Nothing Then br.Close()
            If fs IsNot Nothing Then fs.Close()
            If traceApp Then GarreFenDlg.LogMessage("Leave Connect:ReadAmsConnectionFile")
        End Try

    End Sub

    ''' <summary>
    ''' After confirmation (Cancel is the default button) this deletes the selected profile's file,
    ''' resets the last-used name if it pointed at that profile, and reloads the list. The delete
    ''' button is enabled only when LoadComboWithFiles found profiles.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        Try
            If traceApp Then GarreFenDlg.LogMessage("In Connect:cmdDelete_Click")
            If XtraMessageBox.Show(Me, "Are you sure you want to delete the connection " + Me.cboConnections.Text + "?", "Delete Connection?", _
                                   MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.OK Then

                ' Get the currently selected connection and find its associated file.
                Dim CNF As System.IO.FileInfo
                ' As when reading, the .DraderexCNF file is preferred and the .AmsCF file is the
                ' fallback.
                If cboConnections.Items.Count > 0 Then
                    CNF = New System.IO.FileInfo(appPath.Directory + "\Users\" + DirectCast(Me.cboConnections.SelectedItem, Connection).ConnectionName + "." + DRADEREX_FILE_EXT)
                End If
                If CNF.Exists Then
                    DeleteFile(CNF)
                Else
                    CNF = New System.IO.FileInfo(appPath.Directory + "\Users\" + DirectCast(Me.cboConnections.SelectedItem, Connection).ConnectionName + ".AmsCF")
                    If CNF.Exists Then
                        DeleteFile(CNF)
                    End If
                End If

                ' If this was the last connection in MruConnections then remove it.
                If modMain.MdiMainFrm.oConnLast.ConnectionName = DirectCast(cboConnections.SelectedItem, Connection).ConnectionName Then
                    modMain.MdiMainFrm.oConnLast.ConnectionName = "Default"
                End If

                ' The reload moves the selection to a profile named "Default" if one exists,
                ' otherwise to the first profile.
                LoadComboWithFiles()
            End If

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred deleting a connection file", exp)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave Connect:cmdDelete_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Tries the delete up to three times, half a second apart: failures one and two raise Count to
    ''' 1 and 2 and sleep, and failure three throws. A permission error throws at once. Errors are
    ''' shown here, and the function then returns the Boolean default, False.
    ''' </summary>
    Private Function DeleteFile(ByVal FI As FileInfo) As Boolean

        Try
            ' I have hit the "The File is Locked by another process" error, for some 
            ' reason the file will remain locked longer than is necessary, usually it
            ' resolves in itself after several seconds, however, I ran into an occasion
            ' where it was over 30 seconds.

            Dim Count As Integer = 0
            Dim Removed As Boolean = False

            Do Until Removed Or Count > 2

                ' Since .Net may be holding on to the lock from another app
                '      the delete may fail. if this happens I don't want to take further
                '      action, just try again after 1/2 second and give the lock a
                '      chance to release.

                ' I put the remove in its own "Try/Catch" so that the "count" is
                '     incremented on each failure, hopefully avoiding an endless
                '     loop.
                Try
                    FI.Delete()
                    Removed = True
                    Return True

                Catch ex1 As IOException
                    If Count = 2 Then Throw New Exception("The file '" & FI.Name & "' was busy and could not be deleted after three attempts!", ex1)
                    Count += 1
                    System.Threading.Thread.Sleep(500)
                Catch ex2 As System.Security.SecurityException
                    Throw New Exception("User doesn't have permission to delete the file '" & FI.Name & "'.", ex2)
                End Try
            Loop
        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in DeleteFile.", exp)
        End Try


    End Function
    ''' <summary>
    ''' Opens the options window in edit mode on mConnection, which holds the settings last read for
    ''' the selected profile, and centres it over this form after it is shown.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEdit.Click

        Try
            If traceApp Then GarreFenDlg.LogMessage("In Connect:cmdEdit_click")
            Dim utils As New cUtils
            If cboConnections.Items.Count > 0 Then

                fConnOpts = New ConnectOptions
                With fConnOpts
                    .AddingConnection = False
                    .Connection = mConnection
                    .MyParent = Me
                    .Show(Me)
                    utils.CenterFormOnControl(fConnOpts, Me)
                End With
            End If
        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred editing a connection", exp)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave Connect:cmdEdit_click")
        End Try

    End Sub
    Private Sub cmdDisconnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

        Catch exp As Exception
            GarreFenDlg.ShowError("An error occurred in AmsMain.Connect.cmdDisconnect_Click", exp)
        End Try

    End Sub
    ''' <summary>
    ''' Closing leaves mConnection holding the selected profile's settings, readable through the
    ''' Connection property.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' When this form is activated, the open options window is activated too, so it stays in front
    ''' of its owner.
    ''' </summary>
    Private Sub Connect_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Not fConnOpts Is Nothing Then
            fConnOpts.Activate()
        End If
    End Sub

#End Region

End Class
