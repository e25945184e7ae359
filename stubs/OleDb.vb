' Stand-in for the Jet OLE DB provider behind System.Data.OleDb (Microsoft.Jet.OLEDB.4.0), which
' Mono does not implement. GALRAZO reaches it as OleDb.OleDbConnection / OleDb.OleDbCommand
' (a project-level alias points OleDb here). Like the ADODB stand-in it opens the SQLite file
' that the connection string's Data Source names and runs the Jet SQL through JetSql.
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

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Me.CommandText = commandText
            _conn = connection
        End Sub

        Public Property CommandText As String Implements IDbCommand.CommandText
        Public Property CommandTimeout As Integer = 30 Implements IDbCommand.CommandTimeout
        Public Property CommandType As CommandType = CommandType.Text Implements IDbCommand.CommandType
        Public Property UpdatedRowSource As UpdateRowSource Implements IDbCommand.UpdatedRowSource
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

        Public Sub Cancel() Implements IDbCommand.Cancel
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _cmd.Dispose()
        End Sub
    End Class

End Namespace
