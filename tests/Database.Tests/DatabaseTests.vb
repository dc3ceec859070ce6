' The client's databases (007 DataPervasive over the Pervasive stand-in) reached through the tunnel:
' the server stand-in relays the database port to PostgreSQL, where it made the sample company
' database V1DEMO from SampleData/Company.sql.
<Collection(SampleServer.CollectionName)>
Public Class DatabaseTests

    Private ReadOnly m_Server As SampleServer

    Public Sub New(ByVal server As SampleServer)
        m_Server = server
    End Sub

    <Fact>
    Public Sub DataPervasiveRunsStatementsOnTheCompanyDatabaseThroughTheTunnel()
        Using db = m_Server.OpenCompanyDb(SampleServer.DbPassword)
            Assert.NotNull(db.Conn)
            Assert.Equal(1, db.ExecuteNonQuery("Insert Into MuClientHistory VALUES('DBTEST','AR.INVENT','Invoice Entry','2026-02-01 10:00:00')"))
            Assert.Equal(1L, Convert.ToInt64(db.ExecuteScaler("Select Count(*) From MuClientHistory Where UserName='DBTEST'")))
            Dim states = db.GetDataTable("Select top 2 rtrim(TblArg) as TblArg, TblData from CentralTables Where TblId='ST' Order by TblArg")
            Assert.Equal({"CA", "NY"}, states.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TblArg"))).ToArray())
            Assert.Equal("California", CStr(states.Rows(0)("TblData")))
            Assert.Equal(1, db.ExecuteNonQuery("Delete From MuClientHistory Where UserName='DBTEST'"))
        End Using
        Assert.True(m_Server.HasLine("relayed to 127.0.0.1:5432"))
    End Sub

    <Fact>
    Public Sub AGridLayoutIsSavedLoadedAndRemoved()
        Using db = m_Server.OpenCompanyDb(SampleServer.DbPassword)
            cUtils.AcntDB = db
            cUtils.Connection = New Connection With {.UserID = "gridtest"}
            modGridSettingsManager.Init()
            Dim layout As New modGridSettingsManager.GridSettings With {
                .MenuOption = "AR.CUSTMNT", .Screen = "MAIN", .GridNumber = 1, .FontSize = 9.5F,
                .FrozenColumns = 1, .AutoAdjustGrid = False, .AllowLongTextToBeTruncated = True}
            layout.ColInfo.AddColumn("CUSTCD", 0, 80)
            layout.ColInfo.AddColumn("CUSTOMER", 1, 240)
            modGridSettingsManager.SaveGridSettings(layout)
            modGridSettingsManager.FlushCacheToDb()

            modGridSettingsManager.Init()
            Dim loaded = modGridSettingsManager.LoadGridSettings("AR.CUSTMNT", "MAIN", "1")
            Assert.NotNull(loaded)
            Assert.Equal(9.5F, loaded.FontSize)
            Assert.Equal(1, loaded.FrozenColumns)
            Assert.False(loaded.AutoAdjustGrid)
            Assert.True(loaded.AllowLongTextToBeTruncated)
            Dim columns = loaded.ColInfo.Cast(Of modGridSettingsManager.GridSettings.ColumnInfo)().ToList()
            Assert.Equal({"CUSTCD", "CUSTOMER"}, columns.Select(Function(c) c.ColumnName).ToArray())
            Assert.Equal({80, 240}, columns.Select(Function(c) c.Width).ToArray())

            modGridSettingsManager.RemoveGridLayoutSettings("AR.CUSTMNT", "MAIN", "1")
            modGridSettingsManager.FlushCacheToDb()
            modGridSettingsManager.Init()
            Assert.Null(modGridSettingsManager.LoadGridSettings("AR.CUSTMNT", "MAIN", "1"))
            Assert.Equal(0L, Convert.ToInt64(db.ExecuteScaler("Select Count(*) From MuClientGridColumns Where ColumnName='CUSTCD'")))
        End Using
    End Sub

    <Fact>
    Public Sub AUsersSettingsAreSavedAndReadBack()
        Using db = m_Server.OpenCompanyDb(SampleServer.DbPassword)
            Dim user As New Connection With {.UserID = "settest"}
            Dim saving As New UserSettingsSavedInDatabaseOnServer(user, db)
            With UserSettingsSavedInDatabaseOnServer.UserSettings
                .MenuTabWidth = 321
                .RetentionDaysInbox = 12
                .TreeViewFontSize = 10.5F
                .ShowUnderLineLetters = False
                .HistoryItemsToShow = 25
            End With
            saving.SaveUserSettings()
            Assert.False(UserSettingsSavedInDatabaseOnServer.NeedToSave)

            ' A new instance starts from the defaults; reading brings the saved values back.
            Dim reading As New UserSettingsSavedInDatabaseOnServer(user, db)
            Assert.Equal(45, UserSettingsSavedInDatabaseOnServer.UserSettings.RetentionDaysInbox)
            reading.GetUserSettings()
            With UserSettingsSavedInDatabaseOnServer.UserSettings
                Assert.Equal(321, .MenuTabWidth)
                Assert.Equal(12, .RetentionDaysInbox)
                Assert.Equal(10.5F, .TreeViewFontSize)
                Assert.False(.ShowUnderLineLetters)
                Assert.Equal(25, .HistoryItemsToShow)
            End With
        End Using
    End Sub

    <Fact>
    Public Sub AWrongDatabasePasswordLeavesTheDatabaseClosedAndIsLogged()
        GarreFenDlg.StartErrorLogging()
        Using db = m_Server.OpenCompanyDb("not-the-password")
            Assert.Null(db.Conn)
            Assert.False(db.MaxUserLicensesExceeded)
        End Using
        Dim logged = SampleServer.WaitUntil(Function() ReadShared(GarreFenDlg.LogFileName).Contains("Could not open database V1DEMO.  Error="))
        Dim log = ReadShared(GarreFenDlg.LogFileName)
        Assert.True(logged, "Not logged: " & log)
        Assert.Contains("password authentication failed", log)
    End Sub

    Private Shared Function ReadShared(ByVal fileName As String) As String
        If Not File.Exists(fileName) Then Return ""
        Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), reader As New StreamReader(stream)
            Return reader.ReadToEnd()
        End Using
    End Function

End Class
