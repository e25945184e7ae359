' Stand-in for the ADODB and ADOX COM libraries (Microsoft ActiveX Data Objects), which do not
' exist on Linux. Only the members the program calls are here. A Jet connection string's
' Data Source names an SQLite file, opened through Mono.Data.Sqlite; the Jet SQL the program
' sends is mapped to SQLite by JetSql before it runs. Recordsets are read whole into memory.
Imports System.Collections.Generic
Imports Mono.Data.Sqlite

Namespace ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CommandTypeEnum
        adCmdUnspecified = -1
        adCmdText = 1
        adCmdTable = 2
        adCmdStoredProc = 4
    End Enum

    Public Enum ExecuteOptionEnum
        adOptionUnspecified = -1
    End Enum

    Public Enum DataTypeEnum
        adInteger = 3
        adDouble = 5
        adDate = 7
        adVarChar = 200
        adVarWChar = 202
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection
        Private _cn As SqliteConnection
        Public Property ConnectionString As String = ""
        Public Property ConnectionTimeout As Integer = 15
        Public Property CommandTimeout As Integer = 30

        Public ReadOnly Property State As Integer
            Get
                If _cn IsNot Nothing AndAlso _cn.State = System.Data.ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        Friend ReadOnly Property Native As SqliteConnection
            Get
                If _cn Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                Return _cn
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            If State = ObjectStateEnum.adStateOpen Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            Dim file As String = JetSql.DataSource(Me.ConnectionString)
            If Not System.IO.File.Exists(file) Then Throw New System.IO.FileNotFoundException("Could not find file '" & file & "'.", file)
            _cn = JetSql.OpenFile(file)
        End Sub

        Public Sub Close()
            If _cn Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            _cn.Close()
            _cn.Dispose()
            _cn = Nothing
        End Sub

        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim sql As String = JetSql.Translate(CommandText)
            If JetSql.ReturnsRows(sql) Then
                Dim rs As New Recordset
                rs.Load(Native, sql, Nothing)
                Return rs
            End If
            Using cmd As New SqliteCommand(sql, Native)
                RecordsAffected = cmd.ExecuteNonQuery()
            End Using
            Return New Recordset
        End Function
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As Integer
        Public Property Direction As Integer
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Inherits List(Of Parameter)
        Public Sub Append(ByVal p As Parameter)
            Add(p)
        End Sub
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String
        Public Property CommandType As Integer = CommandTypeEnum.adCmdText
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As Integer = 0, Optional ByVal Direction As Integer = 1, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        Public Function Execute() As Recordset
            Dim rs As New Recordset
            rs.Open(Me)
            Return rs
        End Function
    End Class

    Public Class Field
        Private ReadOnly _rs As Recordset
        Private ReadOnly _index As Integer
        Friend Sub New(ByVal rs As Recordset, ByVal index As Integer)
            _rs = rs
            _index = index
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return _rs.ColumnNames(_index)
            End Get
        End Property
        Public Property Value As Object
            Get
                Return _rs.CurrentRow()(_index)
            End Get
            Set(ByVal v As Object)
                _rs.CurrentRow()(_index) = v
            End Set
        End Property
    End Class

    Public Class Fields
        Private ReadOnly _rs As Recordset
        Friend Sub New(ByVal rs As Recordset)
            _rs = rs
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _rs.ColumnNames.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                If TypeOf Index Is String Then
                    Dim i As Integer = _rs.ColumnNames.FindIndex(Function(c) String.Equals(c, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If i < 0 Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal: " & CStr(Index))
                    Return New Field(_rs, i)
                End If
                Dim n As Integer = CInt(Index)
                If n < 0 OrElse n >= Count Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal: " & n)
                Return New Field(_rs, n)
            End Get
        End Property
    End Class

    Public Class Recordset
        Friend ColumnNames As New List(Of String)
        Private _rows As New List(Of Object())
        Private _pos As Integer
        Private _open As Boolean
        Public Property CursorLocation As Integer = CursorLocationEnum.adUseServer
        Public Property CursorType As Integer
        Public Property LockType As Integer
        Public Property ActiveConnection As Object

        Public ReadOnly Property State As Integer
            Get
                Return If(_open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                CheckOpen()
                Return New Fields(Me)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                CheckOpen()
                Return _rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                CheckOpen()
                Return _pos >= _rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                CheckOpen()
                Return _pos < 0 OrElse _rows.Count = 0
            End Get
        End Property

        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As Integer = -1, Optional ByVal LockType As Integer = -1, Optional ByVal Options As Integer = -1)
            If _open Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            If TypeOf Source Is Command Then
                Dim cmd As Command = DirectCast(Source, Command)
                Load(cmd.ActiveConnection.Native, JetSql.Translate(cmd.CommandText), cmd.Parameters)
            Else
                If ActiveConnection Is Nothing Then ActiveConnection = Me.ActiveConnection
                Dim cn As Connection = TryCast(ActiveConnection, Connection)
                If cn Is Nothing Then Throw New InvalidOperationException("The connection cannot be used to perform this operation.")
                Load(cn.Native, JetSql.Translate(CStr(Source)), Nothing)
            End If
            Me.CursorType = CursorType
            Me.LockType = LockType
        End Sub

        Friend Sub Load(ByVal cn As SqliteConnection, ByVal sql As String, ByVal params As List(Of Parameter))
            ColumnNames = New List(Of String)
            _rows = New List(Of Object())
            Using cmd As New SqliteCommand(JetSql.BindPositional(sql, params), cn)
                If params IsNot Nothing Then
                    For i As Integer = 0 To params.Count - 1
                        cmd.Parameters.AddWithValue("@p" & i, params(i).Value)
                    Next
                End If
                Using rd As SqliteDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To rd.FieldCount - 1
                        ColumnNames.Add(rd.GetName(i))
                    Next
                    While rd.Read()
                        Dim row(rd.FieldCount - 1) As Object
                        For i As Integer = 0 To rd.FieldCount - 1
                            Try
                                row(i) = rd.GetValue(i)
                            Catch ex As FormatException
                                row(i) = rd.GetString(i)
                            End Try
                        Next
                        _rows.Add(row)
                    End While
                End Using
            End Using
            _pos = 0
            _open = True
        End Sub

        Friend Function CurrentRow() As Object()
            CheckOpen()
            If _pos < 0 OrElse _pos >= _rows.Count Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Return _rows(_pos)
        End Function

        Public Sub MoveNext()
            CheckOpen()
            If _pos >= _rows.Count Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            _pos += 1
        End Sub

        Public Sub MovePrevious()
            CheckOpen()
            If _pos > -1 Then _pos -= 1
        End Sub

        Public Sub MoveFirst()
            CheckOpen()
            _pos = 0
        End Sub

        Public Sub MoveLast()
            CheckOpen()
            _pos = Math.Max(_rows.Count - 1, 0)
        End Sub

        Public Sub Close()
            CheckOpen()
            _open = False
            _rows = New List(Of Object())
        End Sub

        Private Sub CheckOpen()
            If Not _open Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        End Sub
    End Class

End Namespace

Namespace ADOX
    ''' <summary>Stand-in for ADOX.Catalog: Create makes a new, empty database file.</summary>
    Public Class Catalog
        Public Property ActiveConnection As ADODB.Connection

        Public Sub Create(ByVal ConnectString As String)
            Dim file As String = ADODB.JetSql.DataSource(ConnectString)
            If System.IO.File.Exists(file) Then Throw New InvalidOperationException("Database already exists.")
            Dim dir As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(file))
            If Not System.IO.Directory.Exists(dir) Then Throw New System.IO.DirectoryNotFoundException("Could not find a part of the path '" & file & "'.")
            SqliteConnection.CreateFile(file)
            ActiveConnection = New ADODB.Connection With {.ConnectionString = ConnectString}
            ActiveConnection.Open()
        End Sub
    End Class
End Namespace
