' The client's own Pervasive statements, as 028 StartMenuEx, DeliveryGrid, mdiMain.31 and 022 SelectWizardControl
' build them, run through 007 DataPervasive and the Pervasive stand-in on PostgreSQL: each Pervasive-only form
' must keep its meaning there.
<Collection(SampleServer.CollectionName)>
Public Class PervasiveSqlTests

    Private ReadOnly m_Server As SampleServer

    Public Sub New(ByVal server As SampleServer)
        m_Server = server
    End Sub

    ''' <summary>A query's rows, read through the stand-in on the connection DataPervasive opened.</summary>
    Private Shared Function Rows(ByVal db As DataPervasive, ByVal sql As String) As DataTable
        Dim table As New DataTable
        Call New Pervasive.Data.SqlClient.PsqlDataAdapter(sql, db.Conn).Fill(table)
        Return table
    End Function

    <Fact>
    Public Sub TheClientsPervasiveStatementsKeepTheirMeaning()
        Using db = m_Server.OpenCompanyDb(SampleServer.DbPassword)
            ' Start menu history: the catalogue probe, a run 40 days ago and one now, the same run again.
            Assert.Equal(1, Rows(db, "Select * from x$Field Where Xe$File in (Select Xf$Id from X$File Where Xf$Name='MuClientHistory') and Xe$Name='DateTimeRun'").Rows.Count)
            db.ExecuteNonQueryReturnException("Delete From MuClientHistory Where UserName='SQLTEST'")
            Dim insert = "Insert Into MuClientHistory VALUES('SQLTEST','{0}','Test','{1}')"
            Dim runAt = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            db.ExecuteNonQueryReturnException(String.Format(insert, "AR.OLD", Format(Date.Now.AddDays(-40), "yyyy-MM-dd HH:mm:ss")))
            db.ExecuteNonQueryReturnException(String.Format(insert, "AR.NEW", runAt))
            Dim again = Assert.ThrowsAny(Of Exception)(Function() db.ExecuteNonQueryReturnException(String.Format(insert, "AR.NEW", runAt)))
            Assert.Contains("The record has a key field containing a duplicate value", again.InnerException.Message)
            Dim recent = Rows(db, "Select MenuOption, Description, convert(DateTimeRun, SQL_CHAR) as DateTimeRun From MuClientHistory Where UserName= 'SQLTEST' and DateTimeRun > Now() -30 Order by DateTimeRun Desc")
            Assert.Equal({"AR.NEW"}, recent.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("MenuOption"))).ToArray())
            Assert.Equal(runAt, recent.Rows(0)("DateTimeRun"))
            Dim last = Rows(db, "SELECT  TOP 1 MenuOption, Description, convert(DateTimeRun, SQL_CHAR) as DateTimeRun FROM MuClientHistory Where UserName = 'SQLTEST' Order by DateTimeRun Desc")
            Assert.Equal({"MenuOption", "Description", "DateTimeRun"}, last.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToArray())
            Assert.Equal({"AR.NEW"}, last.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("MenuOption"))).ToArray())
            db.ExecuteNonQueryReturnException("Delete From MuClientHistory Where UserName='SQLTEST'")

            ' Select wizard: a numeric table's arguments as numbers.
            Assert.Equal(2, Rows(db, "Select Convert(TblArg, SQL_INTEGER) as TblArg, Substring(TblData,1,20) as TblData from CentralTables Where TblArg <> '01' And TblId= 'TR'").Rows(0)("TblArg"))
        End Using

        ' Files tab: an Inbox row moved to Deleted (an alias in SET) and back; the retention rules' count,
        ' asked with ExecuteNonQuery, is above 0 while old rows wait.
        Using pgms As New DataPervasive(Nothing, "V1Pgms", SampleServer.DbUser, SampleServer.DbPassword, SampleServer.DbPort, m_Server.Tunnel)
            Const BackToInbox = "Update DeliverDtl dt Set dt.ClientLoc='INBOX' Where dt.FileName= 'AGING.TXT' AND SeqNo='0001'"
            pgms.ExecuteNonQueryReturnException(BackToInbox)
            Try
                Assert.Equal(1, pgms.ExecuteNonQueryReturnException("Update DeliverDtl dt Set dt.ClientLoc='DELETED' Where dt.ClientLoc = 'INBOX' And dt.FileName= 'AGING.TXT' AND SeqNo='0001' AND Via='ADMIN' and Acnt='DEMO'"))
                Assert.True(pgms.ExecuteNonQueryReturnException("SELECT Count(FileName) as RecCount FROM DeliverDtl where ClientLoc = 'DELETED' AND via = 'ADMIN' and SentDate < '2026-02-01'") > 0)
            Finally
                pgms.ExecuteNonQueryReturnException(BackToInbox)
            End Try
        End Using
    End Sub

End Class
