' Stand-in for the ADODB and ADOX COM libraries (Microsoft ActiveX Data Objects), which do not
' exist on Linux. Only the members the program calls are here. A Jet connection string's
' Data Source names an SQLite file, opened through Mono.Data.Sqlite; the Jet SQL the program
' sends is mapped to SQLite by JetSql before it runs (Execute attaches another file its SQL
' names in Jet's brackets). Recordsets are read whole into memory.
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
        ''' <summary>
        ''' Both timeouts are only stored and nothing here reads them, so no connection or statement
        ''' is cut short by them, whereas ADO stops a command that runs longer than CommandTimeout
        ''' seconds.
        ''' </summary>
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

        ''' <summary>
        ''' Options is ignored and CommandText is always run as SQL, where ADO uses Options to take
        ''' the text as a table name or a stored procedure as well.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim attached As List(Of String) = JetSql.AttachExternal(Native, CommandText)
            Try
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
            Finally
                JetSql.Detach(Native, attached)
            End Try
        End Function

        ' ADO's transaction on the connection: SQLite's own BEGIN, COMMIT and ROLLBACK.
        Public Sub BeginTrans()
            ' This is a Sub here, so the caller gets no nesting level back, unlike ADO's
            ' BeginTrans, which returns the new transaction's level.
            Execute("BEGIN")
        End Sub

        Public Sub CommitTrans()
            Execute("COMMIT")
        End Sub

        Public Sub RollbackTrans()
            Execute("ROLLBACK")
        End Sub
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
        ''' <summary>
        ''' CommandType is stored but never read, and Execute always runs CommandText as SQL, unlike
        ''' ADO, where adCmdTable or adCmdStoredProc changes how the text is taken.
        ''' </summary>
        Public Property CommandType As Integer = CommandTypeEnum.adCmdText
        Public ReadOnly Property Parameters As New Parameters

        ''' <summary>
        ''' Only Value reaches the query, bound by its position in Parameters. Name, Type, Direction
        ''' and Size are stored but play no part in binding, unlike ADO, which sends each value with
        ''' its declared type and size.
        ''' </summary>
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
        Implements IConvertible, IFormattable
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
                ' As ADO does, a value written into a field takes the field's type.
                Dim t As String = _rs.ColumnTypes(_index).ToUpperInvariant()
                If TypeOf v Is String AndAlso (t.Contains("DATE") OrElse t.Contains("TIME")) AndAlso IsDate(v) Then
                    v = CDate(v)
                ElseIf TypeOf v Is String AndAlso (t.Contains("FLOAT") OrElse t.Contains("DOUBLE") OrElse t.Contains("INT") OrElse t.Contains("LONG") OrElse t.Contains("NUM")) AndAlso IsNumeric(v) Then
                    v = CDbl(v)
                End If
                ' The new value changes only the row held in memory, and nothing here writes it to
                ' the database file, unlike ADO, where an updatable recordset sends the change to
                ' the data source on Update.
                _rs.CurrentRow()(_index) = v
            End Set
        End Property

        ' Operators on a field work on its value: rs!Amount * -1, rs!Code = 0, "x" & rs!Name.
        Public Shared Operator =(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value = b
        End Operator
        Public Shared Operator =(ByVal a As Object, ByVal b As Field) As Object
            Return a = b.Value
        End Operator
        Public Shared Operator =(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value = b.Value
        End Operator
        Public Shared Operator <>(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value <> b
        End Operator
        Public Shared Operator <>(ByVal a As Object, ByVal b As Field) As Object
            Return a <> b.Value
        End Operator
        Public Shared Operator <>(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value <> b.Value
        End Operator
        Public Shared Operator <(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value < b
        End Operator
        Public Shared Operator <(ByVal a As Object, ByVal b As Field) As Object
            Return a < b.Value
        End Operator
        Public Shared Operator <(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value < b.Value
        End Operator
        Public Shared Operator >(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value > b
        End Operator
        Public Shared Operator >(ByVal a As Object, ByVal b As Field) As Object
            Return a > b.Value
        End Operator
        Public Shared Operator >(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value > b.Value
        End Operator
        Public Shared Operator <=(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value <= b
        End Operator
        Public Shared Operator <=(ByVal a As Object, ByVal b As Field) As Object
            Return a <= b.Value
        End Operator
        Public Shared Operator <=(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value <= b.Value
        End Operator
        Public Shared Operator >=(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value >= b
        End Operator
        Public Shared Operator >=(ByVal a As Object, ByVal b As Field) As Object
            Return a >= b.Value
        End Operator
        Public Shared Operator >=(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value >= b.Value
        End Operator
        Public Shared Operator +(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value + b
        End Operator
        Public Shared Operator +(ByVal a As Object, ByVal b As Field) As Object
            Return a + b.Value
        End Operator
        Public Shared Operator +(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value + b.Value
        End Operator
        Public Shared Operator -(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value - b
        End Operator
        Public Shared Operator -(ByVal a As Object, ByVal b As Field) As Object
            Return a - b.Value
        End Operator
        Public Shared Operator -(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value - b.Value
        End Operator
        Public Shared Operator *(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value * b
        End Operator
        Public Shared Operator *(ByVal a As Object, ByVal b As Field) As Object
            Return a * b.Value
        End Operator
        Public Shared Operator *(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value * b.Value
        End Operator
        Public Shared Operator /(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value / b
        End Operator
        Public Shared Operator /(ByVal a As Object, ByVal b As Field) As Object
            Return a / b.Value
        End Operator
        Public Shared Operator /(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value / b.Value
        End Operator
        Public Shared Operator &(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value & b
        End Operator
        Public Shared Operator &(ByVal a As Object, ByVal b As Field) As Object
            Return a & b.Value
        End Operator
        Public Shared Operator &(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value & b.Value
        End Operator
        Public Shared Operator \(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value \ b
        End Operator
        Public Shared Operator \(ByVal a As Object, ByVal b As Field) As Object
            Return a \ b.Value
        End Operator
        Public Shared Operator \(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value \ b.Value
        End Operator
        Public Shared Operator Mod(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value Mod b
        End Operator
        Public Shared Operator Mod(ByVal a As Object, ByVal b As Field) As Object
            Return a Mod b.Value
        End Operator
        Public Shared Operator Mod(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value Mod b.Value
        End Operator
        Public Shared Operator ^(ByVal a As Field, ByVal b As Object) As Object
            Return a.Value ^ b
        End Operator
        Public Shared Operator ^(ByVal a As Object, ByVal b As Field) As Object
            Return a ^ b.Value
        End Operator
        Public Shared Operator ^(ByVal a As Field, ByVal b As Field) As Object
            Return a.Value ^ b.Value
        End Operator
        ' A field used where a value is wanted converts as its Value does (ADO's default member).
        Public Overloads Function ToString(ByVal format As String, ByVal p As IFormatProvider) As String Implements IFormattable.ToString
            Return Microsoft.VisualBasic.Strings.Format(Value, format)
        End Function
        Private Function V() As IConvertible
            Dim o As Object = Value
            If o Is Nothing OrElse TypeOf o Is DBNull Then Return DBNull.Value
            Return DirectCast(o, IConvertible)
        End Function
        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return V().GetTypeCode()
        End Function
        Public Function ToBoolean(ByVal p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return V().ToBoolean(p)
        End Function
        Public Function ToByte(ByVal p As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return V().ToByte(p)
        End Function
        Public Function ToChar(ByVal p As IFormatProvider) As Char Implements IConvertible.ToChar
            Return V().ToChar(p)
        End Function
        Public Function ToDateTime(ByVal p As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return V().ToDateTime(p)
        End Function
        Public Function ToDecimal(ByVal p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return V().ToDecimal(p)
        End Function
        Public Function ToDouble(ByVal p As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return V().ToDouble(p)
        End Function
        Public Function ToInt16(ByVal p As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return V().ToInt16(p)
        End Function
        Public Function ToInt32(ByVal p As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return V().ToInt32(p)
        End Function
        Public Function ToInt64(ByVal p As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return V().ToInt64(p)
        End Function
        Public Function ToSByte(ByVal p As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return V().ToSByte(p)
        End Function
        Public Function ToSingle(ByVal p As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return V().ToSingle(p)
        End Function
        Public Function ToUInt16(ByVal p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return V().ToUInt16(p)
        End Function
        Public Function ToUInt32(ByVal p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return V().ToUInt32(p)
        End Function
        Public Function ToUInt64(ByVal p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return V().ToUInt64(p)
        End Function
        Public Overloads Function ToString(ByVal p As IFormatProvider) As String Implements IConvertible.ToString
            Return V().ToString(p)
        End Function
        Public Function ToType(ByVal t As Type, ByVal p As IFormatProvider) As Object Implements IConvertible.ToType
            Return V().ToType(t, p)
        End Function
    End Class

    Public Class Fields
        Implements IEnumerable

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
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) New Field(_rs, i)).GetEnumerator()
        End Function
    End Class

    Public Class Recordset
        Friend ColumnNames As New List(Of String)
        Friend ColumnTypes As New List(Of String)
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

        ' rs("Name") and rs!Name give the field typed Object, as COM's late binding does, so that
        ' rs!Name.Value works and so does rs!Name * 2 (the field standing for its value).
        Default Public Property Item(ByVal Index As Object) As Object
            Get
                Return Fields(Index)
            End Get
            Set(ByVal value As Object)
                Fields(Index).Value = If(TypeOf value Is Field, DirectCast(value, Field).Value, value)
            End Set
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                CheckOpen()
                ' This is always the full row count, since Load reads every row at once, whereas
                ' ADO gives -1 for a forward-only cursor that cannot count its rows.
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
            ' Cursor and lock types are only recorded and change nothing. Every recordset here
            ' holds all its rows and allows MovePrevious, which ADO refuses on a forward-only
            ' cursor.
            Me.CursorType = CursorType
            Me.LockType = LockType
        End Sub

        Friend Sub Load(ByVal cn As SqliteConnection, ByVal sql As String, ByVal params As List(Of Parameter))
            ColumnNames = New List(Of String)
            ColumnTypes = New List(Of String)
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
                        ColumnTypes.Add(If(rd.GetDataTypeName(i), ""))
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
            ' Before the first row this does nothing, where ADO raises an error when BOF is
            ' already true.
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
