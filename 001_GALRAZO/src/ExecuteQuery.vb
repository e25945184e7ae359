' Sends SQL text to a set of shared connections and either runs it or returns the rows. Most
' methods choose a connection from the DB argument or use one fixed connection, and many first
' pass the statement to WriteTestingLog when IsActive is True. Several ADO methods hand failures
' to ErrorsToFile, which records them in ErrorsFY through QueryExecutor, while others return
' Nothing silently. The _ole methods use GenericConnection and print failures to the console.
Imports System.Data.SqlClient
Imports ADODB
Partial Public Class ExecuteQuery
    Private Iteration As Integer
    ''' <summary>
    ''' Runs a statement that returns no rows: DB 0 sends it to BackupConnection and any other value
    ''' to CacheConnection. A failure puts Err.Number in ErrNo and sends the statement to
    ''' ErrorsToFile, and nothing is raised to the caller.
    ''' </summary>
    Public Sub RunSqlQuery(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1, Optional ByRef ErrNo As Integer = 0)
        On Error GoTo RunSqlquery_Err

        ' Every case-sensitive occurrence of True and False becomes -1 and 0, so "UPDATE T SET
        ' Paid=True" runs as "UPDATE T SET Paid=-1". Because SQLQuery is ByRef, the caller's
        ' variable keeps the changed text.
        SQLQuery = Replace(SQLQuery, "True", "-1")
        SQLQuery = Replace(SQLQuery, "False", "0")
        If IsActive = True Then WriteTestingLog(SQLQuery)
        If DB = 0 Then
            BackupConnection.Execute(SQLQuery)
        Else
            CacheConnection.Execute(SQLQuery)
        End If

RunSqlquery_exit:
        Exit Sub
RunSqlquery_Err:
        ErrNo = Err.Number
        ErrorsToFile(SQLQuery, Err.Description)
        GoTo RunSqlquery_exit
    End Sub

    ''' <summary>
    ''' The ADO form of RunSqlQueryExecute_ole: DB 0 runs the statement on BackupConnection, any
    ''' other value on CacheConnection, and the rows a SELECT gives come back. A failure sets ErrNo
    ''' and ErrDesc, is written to ErrorsFY and returns Nothing.
    ''' </summary>
    Public Function RunSqlQueryExecute(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1, Optional ByRef ErrNo As Integer = 0, Optional ByRef ErrDesc As String = "", Optional ByRef MasterEnable As Boolean = False, Optional ByRef TriggerEnable As Boolean = False) As ADODB.Recordset
        On Error GoTo RunSqlquery_Err
        If IsActive = True Then WriteTestingLog(SQLQuery)
        If DB = 0 Then
            ' Unlike RunSqlQuery, this does no True/False replacement, so boolean literals reach
            ' the connection exactly as written.
            Return BackupConnection.Execute(SQLQuery)
        End If
        Return CacheConnection.Execute(SQLQuery)
RunSqlquery_Err:
        ErrNo = Err.Number
        ErrDesc = Err.Description
        ErrorsToFile(SQLQuery, Err.Description)
    End Function

    ''' <summary>
    ''' Follows the same flow as RunSqlQuery, but both branches use AuditConnection, so DB has no
    ''' effect on where the statement runs.
    ''' </summary>
    Public Sub RunSqlQueryNepaliExecute(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1, Optional ByRef ErrNo As Integer = 0)
        On Error GoTo RunSqlquery_Err
        SQLQuery = Replace(SQLQuery, "True", "-1")
        SQLQuery = Replace(SQLQuery, "False", "0")
        If IsActive = True Then WriteTestingLog(SQLQuery)
        If DB = 0 Then
            AuditConnection.Execute(SQLQuery)
        Else
            AuditConnection.Execute(SQLQuery)
        End If
RunSqlquery_exit:
        Exit Sub
RunSqlquery_Err:
        ErrNo = Err.Number
        ErrorsToFile(SQLQuery, Err.Description)
        GoTo RunSqlquery_exit
    End Sub
    ''' <summary>
    ''' Uses ADO.NET instead of ADO: DB 0 opens a new connection from TextValue10, DB 1 opens one
    ''' from TextValue11, and any other value runs nothing. Because of Resume Next, a failing line
    ''' is skipped and the next one still runs, so errors are never reported, and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function Save_RunSqlQueryExecute(ByVal SqlQuery As String, Optional ByVal DB As Integer = 1)
        On Error Resume Next

        SqlQuery = Replace(SqlQuery, "True", "-1")
        SqlQuery = Replace(SqlQuery, "False", "0")
        If IsActive = True Then WriteTestingLog(SqlQuery)
        If DB = 0 Then
            SqlMainConnection = New SqlClient.SqlConnection(TextValue10)
            If SqlMainConnection.State = ConnectionState.Open Then SqlMainConnection.Close()
            SqlMainConnection.Open()
            SqlMainCommand = New SqlCommand(SqlQuery, SqlMainConnection)
            SqlMainCommand.ExecuteNonQuery()
            SqlMainConnection.Close()
        End If
        If DB = 1 Then
            SqlSecondaryConnection = New SqlClient.SqlConnection(TextValue11)
            If SqlSecondaryConnection.State = ConnectionState.Open Then SqlSecondaryConnection.Close()
            SqlSecondaryConnection.Open()
            SqlMainCommand = New SqlCommand(SqlQuery, SqlSecondaryConnection)
            SqlMainCommand.ExecuteNonQuery()
            SqlSecondaryConnection.Close()
        End If
    End Function

    ''' <summary>
    ''' Opens a recordset on BackupConnection for DB 0 and on CacheConnection otherwise. On failure
    ''' the query goes to ErrorsToFile and the function returns Nothing.
    ''' </summary>
    Public Function RunSqlQueryReturn(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ExitSub
        Dim rs As ADODB.Recordset
        Dim tempRecordset As ADODB.Recordset
        Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rs = New ADODB.Recordset
        ' A client-side cursor loads the rows locally, so RecordCount holds the real count;
        ' ErrorsToFile relies on that count to decide when to empty ErrorsFY.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rs.State = 1 Then
            rs.Close()
            rs = Nothing
        End If

        If IsActive = True Then WriteTestingLog(SQLQuery)
        If DB = 0 Then
            rs.Open(SQLQuery, BackupConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        Else
            rs.Open(SQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        End If
        tempRecordset = rs

        Return tempRecordset
ExitSub:
        ErrorsToFile(SQLQuery, Err.Description)

    End Function


    ''' <summary>
    ''' Works like RunSqlQueryReturn but uses a server-side dynamic cursor, so RecordCount can
    ''' report -1 instead of the row count.
    ''' </summary>
    Public Function RunSqlQueryReturnSer(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ExitSub
        Dim rs As ADODB.Recordset
        Dim tempRecordset As ADODB.Recordset
        Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseServer
        If IsActive = True Then WriteTestingLog(SQLQuery)
        If DB = 0 Then
            rs.Open(SQLQuery, BackupConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        Else
            rs.Open(SQLQuery, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        End If
        tempRecordset = rs

        Return tempRecordset
ExitSub:
        ErrorsToFile(SQLQuery, Err.Description)

    End Function

    ''' <summary>
    ''' Both branches open on AuditConnection, so DB does not choose the connection; errors go to
    ''' ErrorsToFile and the result is Nothing.
    ''' </summary>
    Public Function RunNepaliSqlQueryReturn(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ExitSub
        Dim rs As ADODB.Recordset
        Dim tempRecordset As ADODB.Recordset
        Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If IsActive = True Then WriteTestingLog(SQLQuery)
        If DB = 0 Then
            rs.Open(SQLQuery, AuditConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        Else
            rs.Open(SQLQuery, AuditConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        End If
        tempRecordset = rs

        Return tempRecordset
ExitSub:
        ErrorsToFile(SQLQuery, Err.Description)

    End Function


    ''' <summary>
    ''' Both branches use ReportConnection; a failure returns Nothing and writes no record to
    ''' ErrorsFY.
    ''' </summary>
    Public Function RunTmpSqlQueryReturn(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ExitSub

        Dim rs As ADODB.Recordset
        Dim tempRecordset As ADODB.Recordset
        Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If IsActive = True Then WriteTestingLog(SQLQuery)
        If DB = 0 Then
            rs.Open(SQLQuery, ReportConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        Else
            rs.Open(SQLQuery, ReportConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        End If
        tempRecordset = rs

        Return tempRecordset
ExitSub:

    End Function

    Public Function RunTmpLicenseSqlQueryReturn(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ExitSub

        Dim rs As ADODB.Recordset
        Dim tempRecordset As ADODB.Recordset
        Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If IsActive = True Then WriteTestingLog(SQLQuery)
        If DB = 0 Then
            rs.Open(SQLQuery, LogConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        Else
            rs.Open(SQLQuery, LogConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        End If
        tempRecordset = rs

        Return tempRecordset
ExitSub:
        ' DB is ByRef, so this assignment reaches the caller's variable. It is the only sign of
        ' failure besides the Nothing result.
        DB = 0

    End Function
    ''' <summary>
    ''' Appends the failed statement to ErrorsFY on CacheConnection, creating the table the first
    ''' time. Any other exception raised in the Try block ends the method silently through the Catch.
    ''' </summary>
    Private Function ErrorsToFile(ByRef SqlQuery As String, ByVal ErrDescrp As String)
        Dim Counter As Long
        Dim rs As ADODB.Recordset
        Try
            Try
                ' The CREATE runs on every call. Once ErrorsFY exists, it fails and the inner
                ' Catch swallows that error, so the insert below still runs.
                CacheConnection.Execute("CREATE TABLE ErrorsFY ([Dated] DateTime, [SqlQuery] Text ,[ErrorDescrption] Text) ")
            Catch ex As Exception
            End Try
            Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rs = New ADODB.Recordset
            ' If this SELECT fails, rs is Nothing, reading RecordCount throws, and the outer Catch
            ' ends the method without writing anything.
            rs = QueryExecutor.RunSqlQueryReturn("SELECT * FROM ErrorsFY ")
            Counter = 0
            Counter = rs.RecordCount
            ' The table is kept small by clearing it: at 101 rows the Delete removes all of them
            ' and this error becomes the only row, while at 100 rows or fewer nothing is deleted.
            If Counter > 100 Then
                QueryExecutor.RunSqlQueryExecute("Delete from ErrorsFY", 1, 0, "", False, False)
            End If
            ' Single quotes are stripped so the texts cannot close the quoted literals in the
            ' Insert, so WHERE Name='A' is stored as WHERE Name=A. Slashes are removed from the
            ' query too.
            ErrDescrp = Replace(ErrDescrp, "'", "")
            SqlQuery = Replace(SqlQuery, "'", "")
            SqlQuery = Replace(SqlQuery, "/", "")
            ' SqlQuery is ByRef, so the caller's variable is left holding this Insert statement
            ' instead of the failed query.
            SqlQuery = "Insert into  ErrorsFY (Dated,SqlQuery,ErrorDescrption)   VALUES (" & FormatDateLiteral(Now, 0, False) & ",'" & SqlQuery & "', '" & ErrDescrp & "')  "
            CacheConnection.Execute(SqlQuery)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement on ReportConnection whatever DB holds and returns the recordset that
    ''' Execute creates. An empty string, or any failure, returns Nothing and logs nothing.
    ''' </summary>
    Public Function RunTmpSqlQueryExecute(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ExitSub
        If SQLQuery = "" Then GoTo ExitSub

        Dim rs As ADODB.Recordset
        Dim tempRecordset As ADODB.Recordset

        Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs = Nothing
        If IsActive = True Then WriteTestingLog(SQLQuery)
        rs = ReportConnection.Execute(SQLQuery)
        tempRecordset = rs
        Return tempRecordset
ExitSub:

    End Function

    ''' <summary>
    ''' Works like RunTmpSqlQueryExecute but on LogConnection and without the empty-string check;
    ''' failures return Nothing silently.
    ''' </summary>
    Public Function RunTmpLicenseSqlQueryExecute(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ExitSub

        Dim rs As ADODB.Recordset
        Dim tempRecordset As ADODB.Recordset
        If IsActive = True Then WriteTestingLog(SQLQuery)
        Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs = LogConnection.Execute(SQLQuery)
        tempRecordset = rs
        Return tempRecordset
ExitSub:
    End Function

    'Function to save Data for License Key Update
    Public Function Save_SqlLicenceFile(ByVal SqlQuery As String, ByVal ConString As String)
        ' Because of Resume Next, a failed Open or ExecuteNonQuery is skipped and the function
        ' still returns an empty string, so the result never shows whether the update happened.
        On Error Resume Next
        SqlTempConnection = New SqlClient.SqlConnection(ConString)
        If SqlTempConnection.State = ConnectionState.Open Then SqlTempConnection.Close()
        SqlTempConnection.Open()
        SqlTempCommand = New SqlCommand(SqlQuery, SqlTempConnection)
        SqlTempCommand.ExecuteNonQuery()
        SqlTempConnection.Close()
        Save_SqlLicenceFile = ""
    End Function

    ''' <summary>
    ''' The error handler is empty, so any failure on TempConnection is dropped without logging or
    ''' an error number.
    ''' </summary>
    Public Sub RunSysMasterSqlQuery(ByRef SQLQuery As String)
        On Error GoTo RunSqlquery_Err


        TempConnection.Execute(SQLQuery)


RunSqlquery_exit:
        Exit Sub
RunSqlquery_Err:

    End Sub

    ''' <summary>
    ''' Returns the recordset from TempConnection.Execute, or Nothing when the statement fails, with
    ''' nothing logged.
    ''' </summary>
    Public Function RunSysMasterSqlQueryReturn(ByRef SQLQuery As String) As ADODB.Recordset
        On Error GoTo RunSqlquery_Err
        Dim rs As ADODB.Recordset
        Dim clsidRecordset As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rs = New ADODB.Recordset
        rs = TempConnection.Execute(SQLQuery)
        Return rs
RunSqlquery_Err:

    End Function

    ''' <summary>
    ''' Loads the rows into a new DataTable through GenericConnection for every DB value. The
    ''' connection is used as it stands, so it must already be open. If ExecuteReader fails, the
    ''' message goes to the console and an empty table comes back, which a caller can't tell apart
    ''' from a query with no rows.
    ''' </summary>
    Public Function RunSqlQueryReturn_ole(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As DataTable
        Dim table As New DataTable()
        Dim connectionObj As IDbConnection
        If DB = 0 Then
            connectionObj = GenericConnection
        Else
            connectionObj = GenericConnection
        End If

        Try
            If IsActive = True Then WriteTestingLog(SQLQuery)
            Using command As IDbCommand = connectionObj.CreateCommand()
                command.CommandText = SQLQuery
                Using reader As IDataReader = command.ExecuteReader()
                    table.Load(reader)
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally

        End Try

        Return table
    End Function

    ''' <summary>
    ''' Returns the count from ExecuteNonQuery on GenericConnection for every DB value. On failure
    ''' it prints to the console and returns 0, the same result as a statement that touched no rows.
    ''' </summary>
    Function RunSqlQueryExecuteDeleteModify_ole(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1, Optional ByRef ErrNo As Integer = 0, Optional ByRef ErrDesc As String = "", Optional ByRef MasterEnable As Boolean = False, Optional ByRef TriggerEnable As Boolean = False) As Integer
        Dim rowsAffected As Integer = 0
        Dim connectionObj As IDbConnection
        If DB = 0 Then
            connectionObj = GenericConnection
        Else
            connectionObj = GenericConnection
        End If
        Try
            If IsActive = True Then WriteTestingLog(SQLQuery)
            Using command As IDbCommand = connectionObj.CreateCommand()
                command.CommandText = SQLQuery
                rowsAffected = command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally

        End Try

        Return rowsAffected
    End Function

    ''' <summary>
    ''' Has the same body as RunSqlQueryExecuteDeleteModify_ole: it returns the ExecuteNonQuery
    ''' count, or 0 after a failure printed to the console.
    ''' </summary>
    Function RunSqlQueryExecute_ole(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1, Optional ByRef ErrNo As Integer = 0, Optional ByRef ErrDesc As String = "", Optional ByRef MasterEnable As Boolean = False, Optional ByRef TriggerEnable As Boolean = False) As Integer
        Dim rowsAffected As Integer = 0
        Dim connectionObj As IDbConnection
        If DB = 0 Then
            connectionObj = GenericConnection
        Else
            connectionObj = GenericConnection
        End If
        Try
            If IsActive = True Then WriteTestingLog(SQLQuery)
            Using command As IDbCommand = connectionObj.CreateCommand()
                command.CommandText = SQLQuery
                rowsAffected = command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally

        End Try

        Return rowsAffected
    End Function

End Class
