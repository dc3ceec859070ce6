Option Strict On
Option Explicit On
Option Compare Binary

Imports System
Imports IO = System.IO
Imports System.Data.OleDb

''' <summary>
''' Wraps one Jet OLE DB connection, with at most one pending transaction and one active reader at a
''' time. GetNextRecord turns query results into tab-delimited lines, and the first line holds the
''' column names.
''' </summary>
Friend Class Database
    Inherits Disposable

#Region "Private Member Variables"
    ''' <summary>
    ''' Declared WithEvents so that StateChange keeps mblnIsOpen in step with the connection's
    ''' actual state.
    ''' </summary>
    Private WithEvents mOleDBConnection As OleDbConnection
    Private mOleDBTransaction As OleDbTransaction
    Private mDataReader As OleDbDataReader
    ''' <summary>
    ''' Counts the data rows returned from the current reader. Zero means the header line, or the
    ''' first row, has not been returned yet.
    ''' </summary>
    Private mintReaderRecordCount As Integer
    ''' <summary>
    ''' True once the first row has been read to produce the header but has not yet been returned as
    ''' data.
    ''' </summary>
    Private mblnAtNextRecord As Boolean
    Private mblnIsOpen As Boolean
#End Region

#Region "Public Interface"
    ''' <summary>
    ''' Close runs only on explicit disposal, and its errors are ignored so that base disposal in
    ''' the Finally block always happens.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        If Not HasBeenDisposed Then
            Try
                If blnDisposing Then
                    Try
                        Close()
                    Catch objException As Exception
                        ' do nothing
                    End Try
                End If
            Finally
                MyBase.Dispose(blnDisposing)
            End Try
        End If
    End Sub

    Public Sub Open(ByVal strDBPathName As String)
        Dim objFileInfo As IO.FileInfo
        Try
            ' Only an open connection is refused, so a closed one can be replaced. The
            ' DatabaseException thrown here is caught below and wrapped again.
            If Not mOleDBConnection Is Nothing Then
                If IsOpen Then
                    Throw New DatabaseException("Database is already open.", "Database.Open()")
                End If
            End If
            objFileInfo = New IO.FileInfo(strDBPathName)
            If Not objFileInfo.Exists Then
                Throw New DatabaseException("Specified database pathname does not exist.", "OpenDBMsg.Execute()")
            End If
            mOleDBConnection = New OleDbConnection
            ' The pathname is appended directly to the Jet provider connection string.
            mOleDBConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBPathName
            mOleDBConnection.Open()
        Catch objException As Exception
            Throw New DatabaseException("Database.Open()", objException)
        End Try
    End Sub

    Public Sub Close()
        ' Any reader is released and the row state is reset even when no connection was ever
        ' opened.
        CloseDataReader()
        If mOleDBConnection Is Nothing Then Exit Sub
        Try
            mOleDBConnection.Close()
        Catch objException As Exception
            Throw New DatabaseException("Database.Close()", objException)
        End Try
    End Sub

    Public Sub ExecSQL(ByVal strSQLText As String)
        Dim objOleDBCommand As New OleDbCommand
        ' Any earlier reader is released first, because each new query replaces the single reader.
        ' The command also joins the pending transaction, if there is one, and times out after 10
        ' seconds.
        CloseDataReader()
        Try
            With objOleDBCommand
                .Connection = mOleDBConnection
                .Transaction = mOleDBTransaction
                .CommandText = strSQLText
                .CommandTimeout = 10
                mDataReader = objOleDBCommand.ExecuteReader()
            End With
        Catch objException As Exception
            Throw New DatabaseException("Database.ExecSQL()", objException)
        End Try
    End Sub

    ''' <summary>
    ''' Sequence for a 2-row query: the 1st call returns the column names, the 2nd returns row 1,
    ''' the 3rd returns row 2, and the 4th returns an empty string and releases the reader. With
    ''' zero rows, every call returns an empty string and the reader stays open.
    ''' </summary>
    Public Function GetNextRecord() As String
        ' This also applies after the last row, because the reader is released then. A further
        ' call after the empty string throws.
        If mDataReader Is Nothing Then
            Throw New DatabaseException("No records available.", "Database.GetNextRecord()")
        End If
        If mDataReader.IsClosed Then
            Return String.Empty
        Else
            If mintReaderRecordCount = 0 Then
                If Not mblnAtNextRecord Then
                    If mDataReader.Read() Then
                        mblnAtNextRecord = True
                        Return ColumnNamesToTabDelimitedString()
                    Else
                        Return String.Empty
                    End If
                Else
                    GetNextRecord = RecordDataToTabDelimitedString()
                    mintReaderRecordCount += 1
                End If
            Else
                If mDataReader.Read() Then
                    GetNextRecord = RecordDataToTabDelimitedString()
                    mintReaderRecordCount += 1
                Else
                    CloseDataReader()
                    Return String.Empty
                End If
            End If
        End If
    End Function

    Public Sub BeginTransaction()
        ' Only one transaction per connection. Commit or rollback clears the field so that another
        ' transaction can begin.
        If Not mOleDBTransaction Is Nothing Then
            Throw New DatabaseException("Transaction already started on connection.", "Database.BeginTransaction()")
        End If
        Try
            mOleDBTransaction = mOleDBConnection.BeginTransaction()
        Catch objDatabaseException As DatabaseException
            Throw objDatabaseException
        Catch objException As Exception
            Throw New DatabaseException("Database.BeginTransaction()", objException)
        End Try
    End Sub

    Public Sub CommitTransaction()
        Try
            ' The open reader is closed before committing, and the row state is reset.
            CloseDataReader()
            If mOleDBTransaction Is Nothing Then
                Throw New DatabaseException("Commit Transaction failed: transaction not started on connection.", "Database.BeginTransaction()")
            End If
            mOleDBTransaction.Commit()
            ' Cleared so that ExecSQL stops attaching the finished transaction and
            ' BeginTransaction may start a new one.
            mOleDBTransaction = Nothing
        Catch objDatabaseException As DatabaseException
            Throw objDatabaseException
        Catch objException As Exception
            Throw New DatabaseException("Database.CommitTransaction()", objException)
        End Try
    End Sub

    Public Sub RollbackTransaction()
        Try
            CloseDataReader()
            If mOleDBTransaction Is Nothing Then
                Throw New DatabaseException("Rollback Transaction failed: transaction not started on connection.", "Database.BeginTransaction()")
            End If
            ' Mirrors CommitTransaction: the reader is closed first and the field is cleared after
            ' success.
            mOleDBTransaction.Rollback()
            mOleDBTransaction = Nothing
        Catch objDatabaseException As DatabaseException
            Throw objDatabaseException
        Catch objException As Exception
            Throw New DatabaseException("Database.RollbackTransaction()", objException)
        End Try
    End Sub
#End Region

#Region "Private Implementation"
    Private Sub CloseDataReader()
        ' The counters are reset before anything can fail, so the state is fresh even when there
        ' is no reader or Close throws.
        mintReaderRecordCount = 0
        mblnAtNextRecord = False
        If mDataReader Is Nothing Then
            Exit Sub
        End If
        If Not mDataReader.IsClosed Then
            Try
                mDataReader.Close()
            Catch objException As Exception
                Throw New DatabaseException("Database.CloseDataReader()", objException)
            End Try
        End If
        mDataReader = Nothing
    End Sub

    ''' <summary>
    ''' Any error returns Nothing instead of throwing. Names are joined with tabs and there is no
    ''' trailing tab, so columns A, B, C give "A&lt;tab&gt;B&lt;tab&gt;C".
    ''' </summary>
    Private Function ColumnNamesToTabDelimitedString() As String
        Dim intIndex As Integer
        Dim strData As String
        On Error GoTo ErrorHandler
        With mDataReader
            For intIndex = 0 To .FieldCount - 1
                strData = strData & .GetName(intIndex)
                If intIndex < .FieldCount - 1 Then
                    strData = strData & vbTab
                End If
            Next intIndex
        End With
        Return strData
ErrorHandler:
        Return Nothing
    End Function

    ''' <summary>
    ''' Null fields add nothing but their separator, and other values are trimmed. For example,
    ''' values " x ", Null, 5 give "x&lt;tab&gt;&lt;tab&gt;5".
    ''' </summary>
    Private Function RecordDataToTabDelimitedString() As String
        Dim intIndex As Integer
        Dim strData As String
        Try
            With mDataReader
                For intIndex = 0 To .FieldCount - 1
                    If .IsDBNull(intIndex) Then
                        If intIndex < .FieldCount - 1 Then
                            strData = strData & vbTab
                        End If
                    Else
                        strData = strData & Trim(CStr(.GetValue(intIndex)))
                        If intIndex < .FieldCount - 1 Then
                            strData = strData & vbTab
                        End If
                    End If
                Next intIndex
            End With
            Return strData
        Catch objException As Exception
            Throw New DatabaseException("Database.CloseDataReader()", objException)
        End Try
    End Function
#End Region

#Region "Event Handlers"
    Private Sub mOleDBConnection_StateChange(ByVal sender As System.Object, ByVal e As System.Data.StateChangeEventArgs) Handles mOleDBConnection.StateChange
        ' Every state other than Open counts as closed.
        If e.CurrentState = ConnectionState.Open Then
            mblnIsOpen = True
        Else
            mblnIsOpen = False
        End If
    End Sub
#End Region

#Region "Public Properties"
    Public ReadOnly Property IsOpen() As Boolean
        Get
            IsOpen = mblnIsOpen
        End Get
    End Property
#End Region

End Class
