' Lets the user edit a connection's address, port, company, user ID and password, then writes them
' to a connection file in the application's Users folder. Load copies the Connection into the text
' boxes. The three save buttons all go through SaveDraderexConnectionFile, which validates the IP
' and copies the boxes back into the Connection through ValidateControls and AssignToConnection.
' It then picks or asks for a file name, writes five length-prefixed strings and can add a desktop
' shortcut through the late-bound WScript.Shell COM object. Option Strict Off is what lets those
' late-bound calls compile, and MyParent must be set before any button is used, since each handler
' calls it.
Option Strict Off
Imports DevExpress.XtraEditors
Imports Draderex.Utils
Imports System.IO
Imports System.IO.File
Imports System.net.NetworkInformation
Imports System.windows.forms
''' <summary>
''' This dialog edits a Connection and writes it to an .DraderexCNF file, either under a chosen name
''' or as the default. It can also put a shortcut to that file on the desktop.
''' </summary>
Public Class ConnectOptions
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Both this and oUtil are separate cUtils instances; the code below only ever calls oUtil.
    ''' </summary>
    Private utils As New cUtils
    ''' <summary>
    ''' Referred to below as AppPath, which VB treats as the same name; its Directory is the root
    ''' under which the Users folder holds every connection file.
    ''' </summary>
    Dim appPath As New DRADEREXApplicationDirectory
    ''' <summary>
    ''' Set by every text-change handler and never cleared here; cmdOK_Click reads it to decide
    ''' whether to offer a save before closing.
    ''' </summary>
    Dim isDirty As Boolean
    ''' <summary>
    ''' Set when the user cancels the name prompt or the overwrite question, so callers can tell a
    ''' user cancel from a real failure and skip the error box.
    ''' </summary>
    Dim cancelledSave As Boolean
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Registers every text box on the form with the touch keyboard, which is why each button
        ' handler hides the keyboard before doing anything else.
        pbKeyboard.AddAllTextBoxesInContainerToTouchMonitor(Me)

    End Sub

#End Region
    Private mConn As Connection
    Private mSavedConnectionOpts As Boolean
    Private mMyParent As Connect
    ''' <summary>
    ''' When True, the connection has no file yet, so the plain Save button stays disabled and only
    ''' Save As or Save As Default can write it.
    ''' </summary>
    Private mAddingConnection As Boolean
    Private oUtil As New cUtils
    Public Property Connection() As Connection
        Get
            Return mConn
        End Get
        Set(ByVal Value As Connection)
            mConn = Value
        End Set
    End Property
    Public Property SavedConnectionOpts() As Boolean
        Get
            Return mSavedConnectionOpts
        End Get
        Set(ByVal Value As Boolean)
            mSavedConnectionOpts = Value
        End Set
    End Property

    Public Property MyParent() As Connect
        Get
            Return mMyParent
        End Get
        Set(ByVal Value As Connect)
            mMyParent = Value
        End Set
    End Property

    Public Property AddingConnection() As Boolean
        Get
            Return mAddingConnection
        End Get
        Set(ByVal Value As Boolean)
            mAddingConnection = Value
        End Set
    End Property
    Private Sub ConnectOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If traceApp Then GarreFenDlg.LogMessage("In ConnectOptions:ConnectOptions_Load")


            ' Button states are set from the IP box before the connection is copied in, and its
            ' TextChanged handler recomputes them once txtIPAddress is filled a few lines below.
            cmdSave.Enabled = oUtil.IsValidIP(txtIPAddress.Text) And Not mAddingConnection
            cmdSaveAs.Enabled = oUtil.IsValidIP(txtIPAddress.Text)
            cmdSaveAsDefault.Enabled = oUtil.IsValidIP(txtIPAddress.Text)
            If Not mConn Is Nothing Then
                If Not mConn.Company Is Nothing Then
                    txtCompany.Text = mConn.Company
                End If
                If Not mConn.IPAddress Is Nothing Then
                    txtIPAddress.text = mconn.ipaddress.toString
                End If
                ' The password is shown and editable only when one is stored and the connection is
                ' not set to prompt for it; otherwise the box is hidden and cleared, so a later
                ' save writes an empty password.
                If Not mConn.Password Is Nothing AndAlso Not mConn.PromptForPassword Then
                    lblPW.Visible = True
                    txtPassword.Visible = True
                    txtPassword.Text = CType(mConn, Draderex.Utils.Login).Password
                Else
                    txtPassword.Visible = False
                    lblPW.Visible = False
                    txtPassword.Text = ""
                End If
                ' A port of zero or below counts as unset and shows 50001 instead.
                If mConn.port < 1 Then
                    txtPort.Text = "50001"
                Else
                    txtPort.Text = mConn.Port
                End If
                Dim LocalComputer As NetworkInformation = NetworkInformation.LocalComputer
                ' On any machine whose domain name differs from this one value, the port box is
                ' hidden and forced to 50001, so such users always save that port.
                If Not LocalComputer.DomainName = "AMSSOFTWARE" Then
                    txtPort.Visible = False
                    txtPort.Text = "50001"
                End If
                If Not mConn.UserID Is Nothing Then
                    txtUserID.Text = mConn.UserID
                End If
                If Not mConn.ConnectionName Is Nothing AndAlso mConn.ConnectionName.Length > 0 Then
                    ' Appends the connection name to the caption, for example "Connection
                    ' Properties [Plant]".
                    Me.Text = Me.Text & " [" & mConn.ConnectionName & "]"
                End If
            End If
            txtIPAddress.Focus()
            txtIPAddress.SelectionStart = 0
            Me.CenterToParent()
            ' KeyPreview lets the form see key events before the focused control does.
            Me.KeyPreview = True
            If traceApp Then GarreFenDlg.LogMessage("Leave ConnectOptions:ConnectOptions_Load")
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred loading connection options", ex)
        End Try
    End Sub

    Private Sub cmdSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveAs.Click
        Try
            If traceApp Then GarreFenDlg.LogMessage("In ConnectOptions:cmdSave_Click")
            pbKeyboard.HideKeyboard()

            ' False means an existing file is not silently replaced: the user is asked for a name
            ' and warned if that file already exists.
            If SaveDraderexConnectionFile(False) Then 'Save new connection as 
                MyParent.UpdateConnections(mConn)
                Me.Close()
                MyParent.BringToFront()
            Else
                If Not cancelledSave Then
                    XtraMessageBox.Show(Me, "Connection could not be saved.", "Error Saving Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred saving connection as", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave ConnectOptions:cmdSave_Click")
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        pbKeyboard.HideKeyboard()

        ' Save reuses the connection's current file name, so no name prompt appears and the file
        ' is overwritten in place.
        If SaveDraderexConnectionFile(True, mConn.ConnectionFileName) Then 'Save design file 
            MyParent.UpdateConnections(mConn)
            Me.Close()
            MyParent.BringToFront()
        Else
            If Not cancelledSave Then
                XtraMessageBox.Show(Me, "Connection could not be saved.", "Error Saving Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the user cancels (with cancelledSave set) or when an exception is caught,
    ''' because a Function that leaves its Catch block without a Return yields the default False. On
    ''' a successful write it closes this form itself and brings the main form forward, before the
    ''' caller does the same for MyParent.
    ''' </summary>
    Public Function SaveDraderexConnectionFile(ByVal allowOverwrite As Boolean, Optional ByVal fileName As String = "") As Boolean
        Dim desc As String
        Dim name As String
        Dim ext As String
        Dim dResult As DialogResult
        Try
            If traceApp Then GarreFenDlg.LogMessage("In ConnectOptions:SaveDraderexConnectionFile")
            Dim oEncryption As New Encryption
            ' Cleared first so the flag is True only after this call has actually written a file.
            mSavedConnectionOpts = False

            ' Besides checking the IP, this copies all the text boxes into mConn, so the prompt
            ' below suggests the current ConnectionName.
            If ValidateControls() Then
                Dim oEval As New Evaluate
                If fileName.Length = 0 Then
                    Do
                        ' InputBox returns an empty string when the user presses Cancel, which
                        ' lands in the Else branch below and stops the save.
                        fileName = InputBox("Enter a Name for this Connection File.", "Save As", mConn.ConnectionName)
                        If fileName.Length > 0 Then
                            ' A rejected name shows one of two messages and sets dResult to No, so
                            ' the loop asks again. For example, a 60-character name gets the
                            ' 50-character message, and a short name with bad characters gets the
                            ' other one.
                            If oEval.IsValidFileNameMinusExt(fileName) Then
                                mConn.ConnectionName = fileName
                                desc = fileName
                                ext = "DraderexCNF"
                                name = fileName & ".DraderexCNF"

                                Dim fi As New FileInfo(AppPath.Directory & "\Users\" & fileName & ".DraderexCNF")
                                ' Cancel stops the save here, and No asks for another name. Yes
                                ' goes on and writes the file.
                                dResult = Windows.Forms.DialogResult.OK
                                ' With allowOverwrite True, the existing file is replaced without
                                ' a question.
                                If fi.Exists And Not allowOverWrite Then
                                    dResult = XtraMessageBox.Show(Me, "The file '" & fileName & "' already exists. Do you want to replace this file?", "File Exists", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                                    If dResult = Windows.Forms.DialogResult.Cancel Then
                                        cancelledSave = True
                                        Exit Function
                                    End If
                                End If
                            Else
                                If fileName.Length > 50 Then
                                    XtraMessageBox.Show(Me, "The File Name '" & fileName & "' is limited to 50 characters.", "Try again", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Else
                                    XtraMessageBox.Show(Me, "There are invalid characters in the File Name '" & fileName & "'. Enter only valid File Name characters.", "Try again", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                                dResult = Windows.Forms.DialogResult.No
                            End If

                        Else
                            cancelledSave = True
                            Exit Function
                        End If
                    Loop Until dResult <> Windows.Forms.DialogResult.No
                    ' The entered name is turned into a full path only here. A file name passed in
                    ' by the caller is used exactly as given.
                    If fileName.Length > 0 Then
                        If fileName.Length > 0 Then
                            Text = "Connection Properties [" & fileName & "]"
                        End If
                        ' Only the part before the first dot is kept, so "Plant.old" is saved as
                        ' "Plant.DraderexCNF". A name starting with a dot keeps its dot, because
                        ' dotPosition must be above 0.
                        Dim dotPosition As Integer = fileName.IndexOf(".")
                        If dotPosition > 0 Then
                            fileName = AppPath.Directory & "\Users\" & fileName.Substring(0, dotPosition) & ".DraderexCNF"
                        Else
                            fileName = AppPath.Directory & "\Users\" & fileName & ".DraderexCNF"
                        End If
                    Else
                        cancelledSave = True
                        Return False
                    End If
                End If

                If fileName.Length > 0 Then ' Save the connection
                    Dim opbBinary As Stream
                    Dim pbwBinary As BinaryWriter
                    ' FileMode.Create truncates an existing file, so every earlier field is
                    ' replaced, not merged.
                    opbBinary = Open(fileName, FileMode.Create, FileAccess.Write)
                    pbwBinary = New BinaryWriter(opbBinary)
                    ' BinaryWriter.Write(String) writes each value with a length prefix, so any
                    ' reader must read these five strings in exactly this order: IP, Port,
                    ' Company, UserID, PW.
                    pbwBinary.Write("IP=" & txtIPAddress.Text)
                    pbwBinary.Write("Port=" & txtPort.Text)
                    pbwBinary.Write("Company=" & txtCompany.Text)
                    pbwBinary.Write("UserID=" & txtUserID.Text)
                    ' Only the password is encrypted, using a fixed key string; the other four
                    ' values are stored as plain text.
                    pbwBinary.Write("PW=" & oEncryption.EncryptString(txtPassword.Text, "ENCRYPTION_KEY_PLACEHOLDER"))
                    pbwBinary.Close()
                    opbBinary.Close()
                    If chkCreateIcon.Checked Then
                        Dim fi As New FileInfo(fileName)
                        ' The shortcut takes the file name up to its first dot, so
                        ' "Default.DraderexCNF" gives "Default.lnk" on the desktop.
                        Dim dot As Int16 = fi.Name.IndexOf(".")
                        desc = fi.Name.Substring(0, dot)
                        ' Late binding to WScript.Shell is needed here: SpecialFolders gives the
                        ' current user's desktop path, and CreateShortcut returns an object whose
                        ' properties are set and then stored with Save.
                        Dim oShell As Object = CreateObject("WScript.Shell")
                        Dim strDesktop As String = oShell.SpecialFolders("Desktop")
                        Dim link As Object = oShell.CreateShortcut(strDesktop & "\" & desc & ".lnk")
                        link.TargetPath = fileName
                        ' In the WScript shortcut model, a WindowStyle of 1 opens the target in a
                        ' normal window.
                        link.WindowStyle = 1
                        link.Hotkey = ""
                        link.IconLocation = AppPath.Directory & "\Draderex.exe"
                        link.Description = "DRADEREX CLIENT " & desc
                        link.WorkingDirectory = strDesktop
                        link.Save()
                    End If
                    mSavedConnectionOpts = True
                    ' Records the saved name on the main form's last-used connection so it knows
                    ' which connection was saved last.
                    Mdimainfrm.oConnLast.ConnectionName = mConn.ConnectionName
                    Me.Close()
                    Mdimainfrm.BringToFront()
                Else
                    Return False
                End If
            End If

            Me.Activate()

            Return True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred saving connection file", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave ConnectOptions:SaveDraderexConnectionFile")
        End Try
    End Function


    ''' <summary>
    ''' Copies the text boxes into mConn, creating a new Connection if there is none.
    ''' IPAddress.Parse throws on text it cannot parse, and that error is shown and swallowed here,
    ''' so ValidateControls still returns True.
    ''' </summary>
    Private Sub AssignToConnection()
        Try
            If traceApp Then GarreFenDlg.LogMessage("In ConnectOptions:AssignToConnection")

            If mConn Is Nothing Then
                mConn = New Connection()
            End If
            mConn.IPAddress = System.Net.IPAddress.Parse(txtIPAddress.Text)
            ' A non-numeric port, such as "abc", leaves the previous mConn.Port unchanged instead
            ' of failing.
            If IsNumeric(txtPort.Text) Then
                mConn.Port = CInt(txtPort.Text)
            End If
            mConn.Company = txtCompany.Text
            mConn.UserID = txtUserID.Text
            mConn.Password = txtPassword.Text
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AssignToConnection", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave ConnectOptions:AssignToConnection")
        End Try
    End Sub

    Private Function ValidateControls() As Boolean
        Try
            If traceApp Then GarreFenDlg.LogMessage("In ConnectOptions:ValidateControls")

            ' The IP is the only field that is validated. An empty company, user or password is
            ' accepted.
            If Not oUtil.IsValidIP(txtIPAddress.Text) Then
                XtraMessageBox.Show(Me, "The IPAddress is not valid. Please enter a valid IPAddress.", "Invalid IPAddress", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            AssignToConnection()

            Return True
        Catch ex As Exception
            GarreFenDlg.ShowError("an error occurred validating controls", ex)
        Finally
            If traceApp Then GarreFenDlg.LogMessage("Leave ConnectOptions:ValidateControls")
        End Try
    End Function

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If traceApp Then GarreFenDlg.LogMessage("In ConnectOptions:cmdCancel_Click")
        pbKeyboard.HideKeyboard()
        Me.Close()
        MyParent.BringToFront()
        If traceApp Then GarreFenDlg.LogMessage("Leave ConnectOptions:cmdCancel_Click")
    End Sub

    Private Sub txtCompany_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCompany.TextChanged
        isDirty = True
        ' These handlers enable Save without rechecking the IP, so the IP check at save time in
        ' ValidateControls is what stops an invalid address.
        If Not mAddingConnection Then cmdSave.Enabled = True
    End Sub

    Private Sub txtIPAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIPAddress.TextChanged
        Try
            isDirty = True
            ' The IP box drives all three save buttons, so clearing it or typing an invalid
            ' address disables each of them.
            cmdSave.Enabled = oUtil.IsValidIP(txtIPAddress.Text) And Not mAddingConnection
            cmdSaveAs.Enabled = oUtil.IsValidIP(txtIPAddress.Text)
            cmdSaveAsDefault.Enabled = oUtil.IsValidIP(txtIPAddress.Text)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConnectionOptions.", ex)
        End Try
    End Sub

    Private Sub chkSavePW_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSavePW.CheckedChanged
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If isDirty Then
            ' Only a Yes answer saves; No and a failed save both fall through to the close below,
            ' so the edits are dropped.
            If XtraMessageBox.Show(Me, "Changes were made. Do you want to save these changes?", "Save?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If SaveDraderexConnectionFile(False) Then 'Save new connection as 
                    MyParent.UpdateConnections(mConn)
                Else
                    If Not cancelledSave Then
                        XtraMessageBox.Show(Me, "Connection could not be saved", "Error Saving Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        cancelledSave = False
                    End If
                End If
            End If
        End If
        Me.Close()
        MyParent.BringToFront()
    End Sub

    Private Sub txtUserID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserID.TextChanged
        isDirty = True
        If Not mAddingConnection Then cmdSave.Enabled = True
    End Sub

    Private Sub txtPort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPort.TextChanged
        isDirty = True
        If Not mAddingConnection Then cmdSave.Enabled = True
    End Sub

    Private Sub cmdSaveAsDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveAsDefault.Click
        pbKeyboard.HideKeyboard()

        ' The default connection always goes to the fixed Default.DraderexCNF, and overwrites it
        ' without asking.
        If SaveDraderexConnectionFile(True, AppPath.Directory & "\Users\Default.DraderexCNF") Then 'Save design file 
            MyParent.UpdateConnections(mConn)
            Me.Close()
            MyParent.BringToFront()
        Else
            If Not cancelledSave Then
                XtraMessageBox.Show(Me, "Connection could not be saved.", "Error Saving Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by the company and user ID boxes: setting Handled stops the key from reaching the
    ''' box, and the beep tells the user it was refused.
    ''' </summary>
    Private Sub KeyPressThrowOutChars(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCompany.KeyPress, txtUserID.KeyPress
        If e.KeyChar.Equals(convert.ToChar(32)) Then
            'throw away the space character.  don't allow this as valid input for username or company name
            Beep()
            e.Handled = True
        End If
    End Sub
End Class
