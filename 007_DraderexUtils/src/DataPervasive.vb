Imports System.Data.Common
Imports System.Windows.Forms
Imports Pervasive.Data.SqlClient
Imports SolvoVia.SolvoVia

''' <summary>
''' Wraps one Pervasive PsqlConnection that reaches the server through a local socket channel from
''' the TunnelManager. The connection is opened in the constructor. Each Execute or GetDataTable
''' call first runs TestDataBaseConnection, which reopens or probes the link before the command
''' runs.
''' </summary>
Public Class DataPervasive
    Implements IDisposable

    Private mMdiMainForm As Form
    Private mDbName As String
    Private mDbUserName As String
    Private mDbPassword As String
    Private mDbPort As Integer
    Public Property DebugMode As Boolean

    ''' <summary>
    ''' Supplies a fresh local socket channel each time OpenDb runs, and its tunnel state decides
    ''' whether CloseDb closes the connection gracefully.
    ''' </summary>
    Private WithEvents TunnelMgr As TunnelManager
    ''' <summary>
    ''' Declared WithEvents, so assigning a new channel in OpenDb moves the two channel event
    ''' handlers to it, and setting it to Nothing unhooks them.
    ''' </summary>
    Private WithEvents PervasiveChannel As SocketChannelManager

    Public Const LicenseErrorMessage As String = "All Database Licenses on your DRADEREX Server are already in use. You cannot sign on at this time." & ChrW(13) & ChrW(10) & _
                                                "Please do one of the following:" & ChrW(13) & ChrW(10) & _
                                                "  1) Have your Administrator contact DRADEREX to purchase more Database Licenses or" & ChrW(13) & ChrW(10) & _
                                                "  2) Have a co-worker sign out of DRADEREX to make a license available."

    ''' <summary>
    ''' Both license texts are upper case, because CkForLicenseError compares them against the
    ''' upper-cased error message.
    ''' </summary>
    Private Const mPervasiveLicenseErrMsg1 As String = "A KEY HAS REACHED A MAXIMUM LIMIT FOR USER COUNT"
    Private Const mPervasiveLicenseErrMsg2 As String = "THE MAXIMUM NUMBER OF USER COUNT LICENSES HAS BEEN REACHED"

    ''' <summary>
    ''' Time since the last successful round trip to the database. TestDataBaseConnection sends a
    ''' probe query only when this exceeds 30 seconds.
    ''' </summary>
    Private IdleTimeStopWatch As Stopwatch = New Stopwatch
    ''' <summary>
    ''' Set by CkForLicenseError to the latest error text and added to the "can not be accessed"
    ''' exceptions.
    ''' </summary>
    Private strLastErrorMsg As String = ""
    ''' <summary>
    ''' Reflects only the most recent error seen by CkForLicenseError. OpenDb clears it before each
    ''' new connection attempt.
    ''' </summary>
    Private mMaxUserLicensesExceeded As Boolean

    ''' <summary>
    ''' Connects at once. CreateSockChannel runs outside OpenDb's Try, so an exception from it
    ''' propagates out of the constructor.
    ''' </summary>
    Public Sub New(ByVal MdiMainForm As Form, ByVal DataBaseName As String, ByVal DataBaseUserName As String, ByVal DataBasePassword As String,
                   ByVal DataBasePort As Integer, ByVal TunnelManager As TunnelManager)
        mMdiMainForm = MdiMainForm
        mDbName = DataBaseName
        mDbUserName = DataBaseUserName
        mDbPassword = DataBasePassword
        mDbPort = DataBasePort
        Me.TunnelMgr = TunnelManager
        OpenDb()
    End Sub

    Public ReadOnly Property MaxUserLicensesExceeded As Boolean
        Get
            Return mMaxUserLicensesExceeded
        End Get
    End Property

    Private WithEvents mDbConn As PsqlConnection
    Private mDisposed As Boolean
    Public ReadOnly Property Conn As PsqlConnection
        Get
            Return mDbConn
        End Get
    End Property
    ''' <summary>
    ''' Returns -1 on any failure. The error is shown through GarreFenDlg, and nothing is thrown to
    ''' the caller.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal commandText As String) As Integer
        Dim rowsAffected As Integer = -1
        Try
            If DebugMode Then GarreFenDlg.LogMessage("pSql ExecuteNonQuery: " & commandText)
            ' May close and reopen mDbConn, so the state check below sees the connection as it is
            ' after the retries.
            TestDataBaseConnection()
            If mDbConn Is Nothing OrElse mDbConn.State <> ConnectionState.Open Then
                Throw New Exception("In DataPervasive:ExecuteNonQuery; The database can not be accessed. Last error is " & strLastErrorMsg)
            End If
            Dim myCmd As PsqlCommand = New PsqlCommand
            myCmd.CommandTimeout = 30
            myCmd.Connection = mDbConn
            myCmd.CommandText = commandText
            myCmd.CommandType = CommandType.Text
            rowsAffected = myCmd.ExecuteNonQuery
            ' Restarting the stopwatch lets calls made within 30 seconds skip the "Select 1"
            ' probe.
            IdleTimeStopWatch.Restart()
        Catch ex As Exception
            CkForLicenseError(ex.Message)
            GarreFenDlg.ShowError("An error occurred in ExecuteNonQuery on database " & mDbName & "." & vbCrLf & commandText, ex)
        End Try
        Return rowsAffected
    End Function

    ''' <summary>
    ''' Exceutes and returns exception instead of displaying a error message if the command fails
    ''' </summary>
    ''' <param name="commandText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExecuteNonQueryReturnException(ByVal commandText As String) As Integer
        Dim rowsAffected As Integer = -1
        Try
            If DebugMode Then GarreFenDlg.LogMessage("pSql ExecuteNonQueryReturnException: " & commandText)
            TestDataBaseConnection()
            If mDbConn Is Nothing OrElse mDbConn.State <> ConnectionState.Open Then
                Throw New Exception("In DataPervasive:ExecuteNonQueryReturnException; The database can not be accessed. Last error is " & strLastErrorMsg)
            End If
            Dim myCmd As PsqlCommand = New PsqlCommand
            myCmd.CommandTimeout = 30
            myCmd.Connection = mDbConn
            myCmd.CommandText = commandText
            myCmd.CommandType = CommandType.Text
            rowsAffected = myCmd.ExecuteNonQuery
            IdleTimeStopWatch.Restart()
        Catch ex As Exception
            CkForLicenseError(ex.Message)
            ' The license flag and last error are already updated, and the original exception is
            ' kept as the inner exception. The Return below is reached only on success.
            Throw New Exception("An error occurred in ExecuteNonQuery on database " & mDbName & "." & vbCrLf & commandText, ex)
        End Try
        Return rowsAffected
    End Function
    ''' <summary>
    ''' Returns the first value of the result, or Nothing after a failure, which is shown to the
    ''' user rather than thrown.
    ''' </summary>
    Public Function ExecuteScaler(ByVal commandText As String) As Object
        Try
            If DebugMode Then GarreFenDlg.LogMessage("pSql ExecuteScaler: " & commandText)
            TestDataBaseConnection()
            If mDbConn Is Nothing OrElse mDbConn.State <> ConnectionState.Open Then
                Throw New Exception("In DataPervasive:ExecuteScaler; The database can not be accessed. Last error is " & strLastErrorMsg)
            End If
            Dim myCmd As PsqlCommand = New PsqlCommand
            myCmd.CommandTimeout = 30
            myCmd.Connection = mDbConn
            myCmd.CommandText = commandText
            myCmd.CommandType = CommandType.Text
            ExecuteScaler = myCmd.ExecuteScalar
            IdleTimeStopWatch.Restart()
        Catch ex As Exception
            CkForLicenseError(ex.Message)
            GarreFenDlg.ShowError("An error occurred in ExecuteScaler on database " & mDbName & "." & vbCrLf & commandText, ex)
            ExecuteScaler = Nothing
        End Try

    End Function
    ''' <summary>
    ''' With HideLicenseError set, the connection test is skipped and the query runs on mDbConn as
    ''' it stands. Nothing is then returned silently only when the failure is a license error.
    ''' </summary>
    Public Function GetDataTable(ByVal commandText As String, Optional ByVal HideLicenseError As Boolean = False) As DataTable
        Try
            If DebugMode Then GarreFenDlg.LogMessage("pSql GetDataTable: " & commandText)
            If Not HideLicenseError Then
                TestDataBaseConnection()
                If mDbConn Is Nothing OrElse mDbConn.State <> ConnectionState.Open Then
                    Throw New Exception("In DataPervasive:GetDataTable; The database can not be accessed. Last error is " & strLastErrorMsg)
                End If
            End If
            Dim dt_data As DataTable
            Dim da_data As New PsqlDataAdapter(commandText, mDbConn)
            dt_data = New DataTable
            da_data.Fill(dt_data)
            IdleTimeStopWatch.Restart()
            Return dt_data
        Catch ex As Exception
            CkForLicenseError(ex.Message)
            ' Both branches return Nothing, and only the user-visible error dialog differs.
            If mMaxUserLicensesExceeded AndAlso HideLicenseError Then
                GetDataTable = Nothing
            Else
                GarreFenDlg.ShowError("An error occurred in GetDataTable on database " & mDbName & "." & vbCrLf & commandText, ex)
                GetDataTable = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Makes up to 10 attempts and stops early once the connection is open or a license error is
    ''' seen. It waits one second after each failed attempt except the first.
    ''' </summary>
    Private Sub TestDataBaseConnection()
        Dim loopCntr As Integer
        Do
            Try
                ' Reopens when the tunnel channel is gone or not listening, even if the connection
                ' object still reports Open.
                If PervasiveChannel Is Nothing OrElse PervasiveChannel.ChannelConnectionState <> SocketChannelManager.ConnectionState.Listening OrElse _
                   mDbConn Is Nothing OrElse mDbConn.State <> ConnectionState.Open Then
                    GarreFenDlg.LogMessage("In DataPervasive:TestDataBaseConnection for database " & mDbName & ": the connection is not open.")
                    OpenDb()
                End If
                ' Example: after 45 seconds idle, "Select 1" runs with a 10-second timeout. A
                ' result of 1 restarts the stopwatch and the loop ends on this pass.
                If mDbConn IsNot Nothing AndAlso mDbConn.State = ConnectionState.Open AndAlso IdleTimeStopWatch.ElapsedMilliseconds > 30 * 1000 Then
                    Dim myCmd As PsqlCommand = New PsqlCommand
                    myCmd.CommandTimeout = 10
                    myCmd.Connection = mDbConn
                    myCmd.CommandText = "Select 1"
                    myCmd.CommandType = CommandType.Text
                    If myCmd.ExecuteScalar = 1 Then
                        IdleTimeStopWatch.Restart()
                    Else
                        ' Leaves mDbConn as Nothing, so the loop's exit test fails and the next
                        ' pass reopens the connection.
                        CloseDb()
                    End If
                End If
            Catch ex As Exception
                GarreFenDlg.LogMessage("An error occurred in DataPervasive:TestDataBaseConnection on database " & mDbName & ".  Error=" & ex.Message)
                CkForLicenseError(ex.Message)
                CloseDb()
                If loopCntr > 0 Then System.Threading.Thread.Sleep(1000)
            End Try
            loopCntr += 1
        Loop Until loopCntr >= 10 OrElse mMaxUserLicensesExceeded OrElse (mDbConn IsNot Nothing AndAlso mDbConn.State = ConnectionState.Open)
    End Sub

    ''' <summary>
    ''' CloseDb runs first, so the old connection is shut, and its channel drained, before a new
    ''' channel and connection replace them.
    ''' </summary>
    Private Sub OpenDb()
        CloseDb()
        PervasiveChannel = TunnelMgr.CreateSockChannel(mDbPort)
        GarreFenDlg.LogMessage(String.Format("In DataPervasive:OpenConn. Server database port {0}. Local port is {1}", mDbPort, PervasiveChannel.ListeningOnPort.ToString()))
        Try
            ' Cleared before the attempt so a flag left over from an earlier failure cannot stop
            ' the retry loop.
            mMaxUserLicensesExceeded = False
            ' Connects to the local listening port so that traffic passes through the tunnel.
            ' Pooling and driver retries are off, so each OpenDb makes exactly one real connection
            ' attempt.
            mDbConn = New PsqlConnection("ServerDSN=" & mDbName & ";UID=" & mDbUserName & ";PWD=" & mDbPassword & ";Host=127.0.0.1" & ";Port=" & PervasiveChannel.ListeningOnPort.ToString & ";ConnectionRetryCount=0;Pooling=False;ConnectionTimeout=20;InitialCommandTimeout=20;Encrypt=Never")
            mDbConn.Open()
            IdleTimeStopWatch.Restart()
        Catch ex As Exception
            CkForLicenseError(ex.Message)
            CloseDb()
            ' A failed open is reported only to the server. The caller sees it through mDbConn
            ' being Nothing and through MaxUserLicensesExceeded.
            GarreFenDlg.ErrorToServerOnly("Could not open database " & mDbName & ".  Error=" & ex.Message)
        End Try
    End Sub

#Region "IDisposable Support"

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not Me.mDisposed Then
                ' Set before cleanup so a second Dispose call does nothing.
                Me.mDisposed = True
                If Not mDbConn Is Nothing Then CloseDb()
                ' Cleared only after CloseDb, because CloseDb reads the channel state to decide
                ' whether to wait for it.
                PervasiveChannel = Nothing
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in DataPervasive.Dispose for database " & mDbName & ".", ex)
        End Try
    End Sub

#End Region
    Private Sub CloseDb()
        Try
            If Not mDbConn Is Nothing Then
                ' A graceful close and wait happen only while the tunnel is connected, the channel
                ' is listening and the connection is open. Otherwise the connection is just
                ' disposed.
                If Not TunnelMgr Is Nothing AndAlso TunnelMgr.TunnelConnectionState = TunnelManager.ConnectionState.Connected Then
                    If mDbConn.State = ConnectionState.Open AndAlso Not PervasiveChannel Is Nothing AndAlso PervasiveChannel.ChannelConnectionState = SocketChannelManager.ConnectionState.Listening Then
                        mDbConn.Close(PsqlCloseBehavior.CloseNormal)
                        ' force channel to go inactive by either waiting 5 seconds or when channel.ChannelConnectionState is not listening
                        Dim sw = New Stopwatch
                        sw.Start()
                        ' Polls every 50 ms for up to 5 seconds until the channel reports
                        ' TunnelNotActive, so the next OpenDb starts on an idle channel.
                        Do
                            Threading.Thread.Sleep(50)
                        Loop While sw.ElapsedMilliseconds <= 5 * 1000 AndAlso PervasiveChannel.ChannelConnectionState <> SocketChannelManager.ConnectionState.TunnelNotActive
                        sw.Stop()
                    End If
                End If
                mDbConn.Dispose()
                ' Setting this to Nothing is what TestDataBaseConnection and the Execute methods
                ' check to detect a closed connection.
                mDbConn = Nothing
            End If
        Catch ex As Exception
            GarreFenDlg.ErrorToServerOnly("Could not close database " & mDbName & ". Error=" & ex.Message)
        End Try
    End Sub
    Private Sub PervasiveChannel_OnErroroccurred(LastErrorMessage As String) Handles PervasiveChannel.OnErrorOccurred
        GarreFenDlg.LogMessage("Error in tunnel channel for database " & mDbName & ": " & LastErrorMessage)
    End Sub
    Private Sub PervasiveChannel_OnChannelStateChanged(ChannelConnectionState As SocketChannelManager.ConnectionState) Handles PervasiveChannel.OnChannelStateChanged
        GarreFenDlg.LogMessage(String.Format("Tunnel channel for database " & mDbName & " state has changed to {0}.", ChannelConnectionState.ToString()))
    End Sub
    Private Sub mPConn_InfoMessage(ByVal sender As Object, ByVal e As PsqlInfoMessageEventArgs) Handles mDbConn.InfoMessage
        GarreFenDlg.LogMessage("Database info message for database " & mDbName & ": " & e.Message)
    End Sub

    Private Sub mPConn_StateChange(sender As Object, e As StateChangeEventArgs) Handles mDbConn.StateChange
        GarreFenDlg.LogMessage("Database " & mDbName & " connection state changed to " & e.CurrentState)
    End Sub

    ''' <summary>
    ''' Every error passes through here, so a non-license error clears the license flag again.
    ''' </summary>
    Private Sub CkForLicenseError(ByVal ErrorMessage As String)
        strLastErrorMsg = ErrorMessage
        If ErrorMessage.ToUpper.Contains(mPervasiveLicenseErrMsg1) OrElse ErrorMessage.ToUpper.Contains(mPervasiveLicenseErrMsg2) Then
            mMaxUserLicensesExceeded = True
        Else
            mMaxUserLicensesExceeded = False
        End If
    End Sub

End Class
