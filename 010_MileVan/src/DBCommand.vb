Option Strict On
Option Explicit On
Option Compare Binary

Imports System

' DBMSG syntax:
'     DBMSG <database operation>
'
' Example:
'     DBMSG CREATE;C:\TEMP\FTP\IDOTEST.MDB

Friend MustInherit Class DBCommand
    Inherits Command

#Region "Private Member Variables"
    ''' <summary>
    ''' Execute sets this to the first Database found in the client task's disposables. Subclasses
    ''' read it inside DBExecute.
    ''' </summary>
    Protected mDatabase As Database
#End Region

#Region "Protected Implementation"
    Protected Sub New(ByVal strCommandType As String)
        MyBase.New(strCommandType)
    End Sub
#End Region

#Region "Public Interface"
    Public Overrides Sub Execute()
        ' The first Database in the list wins, so a database opened by an earlier command is the
        ' one that later commands act on.
        For Each objDisposable As Disposable In Me.mClientTask.mDisposablesList
            If TypeOf objDisposable Is Database Then
                mDatabase = DirectCast(objDisposable, Database)
                Exit For
            End If
        Next objDisposable
        ' A missing database and a closed one raise the same exception, so DBExecute never runs
        ' without an open connection.
        If mDatabase Is Nothing Then
            Throw New DatabaseNotOpenException("DBMsg.Execute")
        End If
        If Not mDatabase.IsOpen Then
            Throw New DatabaseNotOpenException("DBMsg.Execute")
        End If
        Me.DBExecute()
    End Sub
#End Region

#Region "Protected Implementation"
    ''' <summary>
    ''' Does nothing by default. Each concrete command overrides it with its single database
    ''' operation.
    ''' </summary>
    Protected Overridable Sub DBExecute()
    End Sub
#End Region

End Class
