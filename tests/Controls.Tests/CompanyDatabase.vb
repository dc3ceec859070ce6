Imports Database.Tests
Imports Draderex.Utils
Imports Xunit

''' <summary>
''' The session's databases as LOADMENU opens them through the tunnel of the sample server
''' (stubs/DraderexServer on PostgreSQL): the company database (cUtils.AcntDB) and the programs
''' database (cUtils.PgmsDB), for user ADMIN, with the grid layout cache started.
''' </summary>
<CollectionDefinition(CompanyDatabase.Name)>
Public Class CompanyDatabaseCollection
    Implements ICollectionFixture(Of SampleServer)
End Class

Friend Module CompanyDatabase
    Friend Const Name As String = "Company database"

    Friend Sub OpenSession(ByVal server As SampleServer)
        ScreenForm.UseMainForm()
        cUtils.Connection = New Connection With {.UserID = "admin"}
        If cUtils.AcntDB Is Nothing Then cUtils.AcntDB = server.OpenCompanyDb(SampleServer.DbPassword)
        If cUtils.PgmsDB Is Nothing Then
            cUtils.PgmsDB = New DataPervasive(Nothing, "V1Pgms", SampleServer.DbUser, SampleServer.DbPassword, SampleServer.DbPort, server.Tunnel)
        End If
        modGridSettingsManager.Init()
    End Sub
End Module
