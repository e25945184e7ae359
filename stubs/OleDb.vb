' Stand-in for the Jet OLE DB provider behind System.Data.OleDb (Microsoft.Jet.OLEDB.4.0), which
' Mono does not implement. GALRAZO reaches it as OleDb.OleDbConnection / OleDb.OleDbCommand
' (a project-level alias points OleDb here), or through Imports OleDbJet. Like the ADODB stand-in
' it opens the SQLite file that the connection string's Data Source names and runs the Jet SQL
' through JetSql. OleDbDataAdapter (Fill, Update of added rows) and OleDbCommandBuilder (an
' INSERT for the adapter's one-table SELECT) move rows between files as a DataTable.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace OleDbJet

    Public Class OleDbConnection
        Implements IDbConnection

        Private _cn As SqliteConnection
        Public Property ConnectionString As String = "" Implements IDbConnection.ConnectionString

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Friend ReadOnly Property Native As SqliteConnection
            Get
                If _cn Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
                Return _cn
            End Get
        End Property

        Public ReadOnly Property ConnectionTimeout As Integer Implements IDbConnection.ConnectionTimeout
            Get
                Return 15
            End Get
        End Property

        Public ReadOnly Property Database As String Implements IDbConnection.Database
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState Implements IDbConnection.State
            Get
                Return If(_cn Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open() Implements IDbConnection.Open
            If _cn IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim file As String = ADODB.JetSql.DataSource(ConnectionString)
            ' A missing file throws FileNotFoundException here, where the Jet provider throws an
            ' OleDbException.
            If Not System.IO.File.Exists(file) Then Throw New System.IO.FileNotFoundException("Could not find file '" & file & "'.", file)
            _cn = ADODB.JetSql.OpenFile(file)
        End Sub

        Public Sub Close() Implements IDbConnection.Close
            If _cn Is Nothing Then Return
            _cn.Close()
            _cn.Dispose()
            _cn = Nothing
        End Sub

        Public Function CreateCommand() As IDbCommand Implements IDbConnection.CreateCommand
            Return New OleDbCommand("", Me)
        End Function

        Public Function BeginTransaction() As IDbTransaction Implements IDbConnection.BeginTransaction
            Return Native.BeginTransaction()
        End Function

        Public Function BeginTransaction(ByVal il As IsolationLevel) As IDbTransaction Implements IDbConnection.BeginTransaction
            Return Native.BeginTransaction(il)
        End Function

        Public Sub ChangeDatabase(ByVal databaseName As String) Implements IDbConnection.ChangeDatabase
            Throw New NotSupportedException()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDbCommand

        Private ReadOnly _cmd As New SqliteCommand
        Private _conn As OleDbConnection

        Public Sub New(ByVal commandText As String, Optional ByVal connection As OleDbConnection = Nothing)
            Me.CommandText = commandText
            _conn = connection
        End Sub

        Public Property CommandText As String Implements IDbCommand.CommandText
        Public Property CommandTimeout As Integer = 30 Implements IDbCommand.CommandTimeout
        Public Property CommandType As CommandType = CommandType.Text Implements IDbCommand.CommandType
        Public Property UpdatedRowSource As UpdateRowSource Implements IDbCommand.UpdatedRowSource
        ''' <summary>
        ''' Transaction is stored but never given to the SQLite command, and nothing is checked;
        ''' OleDbCommand throws when its connection has a pending transaction that the command does
        ''' not name.
        ''' </summary>
        Public Property Transaction As IDbTransaction Implements IDbCommand.Transaction

        Public Property Connection As IDbConnection Implements IDbCommand.Connection
            Get
                Return _conn
            End Get
            Set(ByVal value As IDbConnection)
                _conn = DirectCast(value, OleDbConnection)
            End Set
        End Property

        Public ReadOnly Property Parameters As IDataParameterCollection Implements IDbCommand.Parameters
            Get
                Return _cmd.Parameters
            End Get
        End Property

        Private Function Prepared() As SqliteCommand
            _cmd.Connection = _conn.Native
            _cmd.CommandText = ADODB.JetSql.Translate(CommandText)
            Return _cmd
        End Function

        Public Function ExecuteReader() As IDataReader Implements IDbCommand.ExecuteReader
            Return Prepared().ExecuteReader()
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As IDataReader Implements IDbCommand.ExecuteReader
            Return Prepared().ExecuteReader(behavior)
        End Function

        Public Function ExecuteNonQuery() As Integer Implements IDbCommand.ExecuteNonQuery
            Return Prepared().ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object Implements IDbCommand.ExecuteScalar
            Return Prepared().ExecuteScalar()
        End Function

        Public Function CreateParameter() As IDbDataParameter Implements IDbCommand.CreateParameter
            Return _cmd.CreateParameter()
        End Function

        Public Sub Prepare() Implements IDbCommand.Prepare
        End Sub

        ''' <summary>
        ''' Cancel does nothing here, unlike OleDbCommand, which tries to stop a running command.
        ''' </summary>
        Public Sub Cancel() Implements IDbCommand.Cancel
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _cmd.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Fill reads its SELECT into a DataTable (rows left Added when AcceptChangesDuringFill is off);
    ''' Update sends InsertCommand once for each Added row. Each opens its command's connection when
    ''' it is closed, and closes it again.
    ''' </summary>
    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand
        Public Property InsertCommand As OleDbCommand
        Public Property AcceptChangesDuringFill As Boolean = True

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Function Fill(ByVal table As DataTable) As Integer
            Dim before As Integer = table.Rows.Count
            Dim cn As IDbConnection = SelectCommand.Connection, opened As Boolean = cn.State = ConnectionState.Closed
            If opened Then cn.Open()
            Try
                Using rd As IDataReader = SelectCommand.ExecuteReader()
                    table.Load(rd, If(AcceptChangesDuringFill, LoadOption.OverwriteChanges, LoadOption.Upsert))
                End Using
            Finally
                If opened Then cn.Close()
            End Try
            Return table.Rows.Count - before
        End Function

        Public Function Update(ByVal table As DataTable) As Integer
            Dim n As Integer
            Dim cn As IDbConnection = InsertCommand.Connection, opened As Boolean = cn.State = ConnectionState.Closed
            If opened Then cn.Open()
            Try
                For Each row As DataRow In table.Rows
                    If row.RowState = DataRowState.Unchanged Then Continue For
                    ' This adapter has no UpdateCommand or DeleteCommand, so a modified or deleted
                    ' row always throws, even where the real adapter would run those commands.
                    If row.RowState <> DataRowState.Added Then Throw New InvalidOperationException("Update requires a valid UpdateCommand or DeleteCommand when passed DataRow collection with modified or deleted rows.")
                    For Each p As IDataParameter In InsertCommand.Parameters
                        p.Value = row(p.SourceColumn)
                    Next
                    n += InsertCommand.ExecuteNonQuery()
                    row.AcceptChanges()
                Next
            Finally
                If opened Then cn.Close()
            End Try
            Return n
        End Function
    End Class

    ''' <summary>
    ''' GetInsertCommand: INSERT INTO the one table the adapter's SELECT reads, with the columns it
    ''' returns, each bound to the DataTable column of its name.
    ''' </summary>
    Public Class OleDbCommandBuilder
        Private ReadOnly _adapter As OleDbDataAdapter

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            _adapter = adapter
        End Sub

        Public Function GetInsertCommand() As OleDbCommand
            Dim sel As OleDbCommand = _adapter.SelectCommand
            ' Only SELECT ... FROM one table with an optional WHERE matches, so an ORDER BY or a
            ' join throws; the real builder reads the base table from the provider's schema
            ' instead.
            Dim m As Match = Regex.Match(sel.CommandText, "^\s*SELECT\s.*?\sFROM\s+\[?(\w+)\]?\s*(WHERE\s.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New InvalidOperationException("Dynamic SQL generation is not supported against multiple base tables.")
            Dim cols As New List(Of String)
            Dim cn As IDbConnection = sel.Connection, opened As Boolean = cn.State = ConnectionState.Closed
            If opened Then cn.Open()
            Try
                Using rd As IDataReader = sel.ExecuteReader(CommandBehavior.SchemaOnly)
                    For i As Integer = 0 To rd.FieldCount - 1
                        ' Every returned column goes into the INSERT, an autoincrement one
                        ' included, whereas the real builder leaves out autoincrement and
                        ' read-only columns.
                        cols.Add(rd.GetName(i))
                    Next
                End Using
            Finally
                If opened Then cn.Close()
            End Try
            Dim cmd As New OleDbCommand("INSERT INTO [" & m.Groups(1).Value & "] ([" & String.Join("], [", cols) & "]) VALUES (" & String.Join(", ", cols.Select(Function(c, i) "@p" & i)) & ")", DirectCast(cn, OleDbConnection))
            For i As Integer = 0 To cols.Count - 1
                Dim p As IDbDataParameter = cmd.CreateParameter()
                p.ParameterName = "@p" & i
                p.SourceColumn = cols(i)
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function
    End Class

End Namespace
