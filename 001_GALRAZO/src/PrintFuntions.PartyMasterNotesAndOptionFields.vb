' Reads single text columns from the master1 row whose code equals the given master code, with one
' public function per column, and returns an empty string when no row is counted or the column is
' null. Every function runs the same sequence: build a SELECT for one column, close the shared
' DatabaseHandles.Recordset2 if it is open, reopen it on DatabaseHandles.Connection2, then read
' Fields(0) of the first record. All of them reuse that one recordset, so each call discards
' whatever query Recordset2 held before and leaves it open on its own result; a caller walking
' Recordset2 must not call these in the middle of that walk. The option-field functions, reading
' T51 to T70, also pass the stored value through MasterOptFldCode2Name before returning it.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns column T41 for the given master code. The notes functions map NotesN to column
    ''' T(39+N), so Notes2 reads T41 and Notes10 reads T49; a new or renamed notes function has to
    ''' keep that offset.
    ''' </summary>
    Public Function Party_Notes2_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        ' In VB the function name is also the return variable, so assigning it here gives the
        ' function a defined String value before any database work starts.
        Party_Notes2_Master = ""
        Party_Notes2_Master = "" '***1.2.12

        ' TMPMASTCODE is a Long, so concatenation puts a plain numeric literal into the query: a
        ' code of 1234 yields "select T41 from master1 where code= 1234", and a code of -5 yields
        ' "code= -5".
        strsql = "select T41 from master1 where code= " & TMPMASTCODE & ""
        ' A State of 1 is adStateOpen. ADO raises an error when Open is called on a recordset that
        ' is already open, so the query last left in the shared Recordset2, by this function or
        ' any other caller, is closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Opens a dynamic cursor with optimistic locking over the shared connection; the final -1
        ' leaves the command type unspecified, so the provider works out that strsql is SQL text.
        ' The recordset stays open after the function returns, until the next caller closes it.
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        ' Reset after the query so that the result stays empty when either check below fails.
        Party_Notes2_Master = ""
        ' The value is read only when RecordCount is positive. A freshly opened recordset sits on
        ' its first record, so when several rows share the code, only the first row's column is
        ' returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Assigning DBNull to a String through implicit conversion throws, so a null column is
            ' skipped and the empty default is returned instead.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Fields(0) is the only selected column. Its value is converted implicitly to
                ' String, so a numeric column would come back as its text form, for example 42
                ' becomes "42".
                Party_Notes2_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        ' Nothing here catches errors, so a failing query or a missing column reaches the caller
        ' as an exception instead of an empty string.
        Return Party_Notes2_Master
    End Function

    ''' <summary>
    ''' Reads column T42, following the NotesN to T(39+N) rule with 3 + 39 = 42, and otherwise runs
    ''' the same steps as Party_Notes2_Master.
    ''' </summary>
    Public Function Party_Notes3_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Notes3_Master = ""
        Party_Notes3_Master = "" '***1.2.12

        strsql = "select T42 from master1 where code= " & TMPMASTCODE & ""
        ' Closing here also ends the result that an earlier lookup in this class left open, so
        ' callers should take each returned string before the next lookup and not rely on
        ' Recordset2 between calls.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Notes3_Master = ""
        ' With no matching code, RecordCount is not positive and the function returns the empty
        ' string it was reset to just above.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Notes3_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Notes3_Master
    End Function

    ''' <summary>
    ''' Reads column T43 (4 + 39) of the master1 row for the given code and returns it as text, or
    ''' empty when nothing is read.
    ''' </summary>
    Public Function Party_Notes4_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Notes4_Master = ""
        Party_Notes4_Master = "" '***1.2.12

        strsql = "select T43 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The same dynamic, optimistically locked cursor is requested here even though the
        ' function only reads one value and never writes.
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Notes4_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Notes4_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Notes4_Master
    End Function

    ''' <summary>
    ''' Reads column T44 (5 + 39) for the given master code and returns its text, with null or an
    ''' uncounted row giving an empty string.
    ''' </summary>
    Public Function Party_Notes5_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Notes5_Master = ""
        Party_Notes5_Master = "" '***1.2.12

        strsql = "select T44 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Connection2 must already be open when this runs; the function opens only the recordset
        ' and never the connection.
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Notes5_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Notes5_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Notes5_Master
    End Function

    ''' <summary>
    ''' Reads column T45 (6 + 39) using the shared Recordset2 and returns the raw column text
    ''' without any code-to-name step.
    ''' </summary>
    Public Function Party_Notes6_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Notes6_Master = ""
        Party_Notes6_Master = "" '***1.2.12

        strsql = "select T45 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Notes6_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The null check comes before the assignment, so a row whose T45 is null returns the
            ' same empty string as a missing row, and callers cannot tell the two apart.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Notes6_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Notes6_Master
    End Function

    ''' <summary>
    ''' Reads column T46 (7 + 39) for the given master code, with the same close, open and read
    ''' sequence as the other notes functions.
    ''' </summary>
    Public Function Party_Notes7_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Notes7_Master = ""
        Party_Notes7_Master = "" '***1.2.12

        strsql = "select T46 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Notes7_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Notes7_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Notes7_Master
    End Function

    ''' <summary>
    ''' Reads column T47 (8 + 39); like the others, it changes the shared Recordset2 as a side
    ''' effect of returning a string.
    ''' </summary>
    Public Function Party_Notes8_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Notes8_Master = ""
        Party_Notes8_Master = "" '***1.2.12

        strsql = "select T47 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Notes8_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Notes8_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Notes8_Master
    End Function

    ''' <summary>
    ''' Reads column T48 (9 + 39) of master1 for the given code and returns its text, or the empty
    ''' string when nothing is read.
    ''' </summary>
    Public Function Party_Notes9_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Notes9_Master = ""
        Party_Notes9_Master = "" '***1.2.12

        strsql = "select T48 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Notes9_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Notes9_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Notes9_Master
    End Function

    ''' <summary>
    ''' Reads column T49 (10 + 39), the last column of the notes block; T50 is read by
    ''' Party_HSN_Code_Master, and T51 onward by the option-field functions.
    ''' </summary>
    Public Function Party_Notes10_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Notes10_Master = ""
        Party_Notes10_Master = "" '***1.2.12

        strsql = "select T49 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Notes10_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' The column text is returned unchanged; unlike the option-field functions,
                ' nothing here maps a stored code to another value.
                Party_Notes10_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Notes10_Master
    End Function

    ''' <summary>
    ''' Reads column T5, outside the T41 to T70 range used by the notes and option blocks;
    ''' Party_Contact_Person_Master and Party_CSTNo_Master read the neighbouring T6 and T7.
    ''' </summary>
    Public Function Party_Add4_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Add4_Master = ""
        Party_Add4_Master = "" '***1.2.12

        strsql = "select T5 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Each lookup opens its own recordset for a single column, so reading several columns of
        ' one party means one round trip per function called.
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Add4_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Add4_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Add4_Master
    End Function

    ''' <summary>
    ''' Reads column T50 and returns it raw. It sits between the notes columns (T41 to T49) and the
    ''' option-field columns (T51 to T70), but unlike the latter it does not go through
    ''' MasterOptFldCode2Name.
    ''' </summary>
    Public Function Party_HSN_Code_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_HSN_Code_Master = ""
        Party_HSN_Code_Master = "" '***1.2.12

        strsql = "select T50 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_HSN_Code_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_HSN_Code_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_HSN_Code_Master
    End Function

    ''' <summary>
    ''' Reads column T51. The option-field functions map FieldN to column T(50+N), so Field1 reads
    ''' T51 and Field20 reads T70; each one passes the stored value through MasterOptFldCode2Name.
    ''' </summary>
    Public Function Party_Option_Field1_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field1_Master = ""
        Party_Option_Field1_Master = "" '***1.2.12

        strsql = "select T51 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field1_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' MasterOptFldCode2Name is called only after the null check, so it never receives
                ' DBNull and is not called at all for a missing row. Its return value, converted
                ' to String, becomes the result.
                Party_Option_Field1_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field1_Master
    End Function

    ''' <summary>
    ''' Reads column T52 (50 + 2) and returns the value that MasterOptFldCode2Name gives for it, or
    ''' an empty string.
    ''' </summary>
    Public Function Party_Option_Field2_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field2_Master = ""
        Party_Option_Field2_Master = "" '***1.2.12

        strsql = "select T52 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field2_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Any exception thrown inside MasterOptFldCode2Name passes through to the caller,
                ' because nothing in this function catches it.
                Party_Option_Field2_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field2_Master
    End Function

    ''' <summary>
    ''' Reads column T53 (50 + 3) for the given master code; the value goes through
    ''' MasterOptFldCode2Name when it is not null.
    ''' </summary>
    Public Function Party_Option_Field3_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field3_Master = ""
        Party_Option_Field3_Master = "" '***1.2.12

        strsql = "select T53 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field3_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field3_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field3_Master
    End Function

    ''' <summary>
    ''' Reads column T54 (50 + 4) and returns the mapped value from MasterOptFldCode2Name, or empty
    ''' when no row is counted or the column is null.
    ''' </summary>
    Public Function Party_Option_Field4_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field4_Master = ""
        Party_Option_Field4_Master = "" '***1.2.12

        strsql = "select T54 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field4_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' If MasterOptFldCode2Name itself uses Recordset2, it works on the recordset
                ' opened just above, after its Fields(0) value has already been read and passed in
                ' as the argument.
                Party_Option_Field4_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field4_Master
    End Function

    ''' <summary>
    ''' Reads column T55 (50 + 5), with the same query, null guard and mapping as the other
    ''' option-field functions.
    ''' </summary>
    Public Function Party_Option_Field5_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field5_Master = ""
        Party_Option_Field5_Master = "" '***1.2.12

        strsql = "select T55 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field5_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field5_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field5_Master
    End Function

    ''' <summary>
    ''' Reads column T56 (50 + 6) of master1 and returns the value that MasterOptFldCode2Name gives
    ''' for it.
    ''' </summary>
    Public Function Party_Option_Field6_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field6_Master = ""
        Party_Option_Field6_Master = "" '***1.2.12

        strsql = "select T56 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field6_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field6_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field6_Master
    End Function

    ''' <summary>
    ''' Reads column T57: Field7 maps to 50 + 7 = 57. An empty result means no counted row, a null
    ''' column, or an empty string returned by the mapping.
    ''' </summary>
    Public Function Party_Option_Field7_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field7_Master = ""
        Party_Option_Field7_Master = "" '***1.2.12

        strsql = "select T57 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field7_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field7_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field7_Master
    End Function

    ''' <summary>
    ''' Reads column T58 (50 + 8); the query text, for a code of 1234, is "select T58 from master1
    ''' where code= 1234".
    ''' </summary>
    Public Function Party_Option_Field8_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field8_Master = ""
        Party_Option_Field8_Master = "" '***1.2.12

        strsql = "select T58 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field8_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field8_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field8_Master
    End Function

    ''' <summary>
    ''' Reads column T59 (50 + 9) and returns the mapped value, with null and missing rows giving
    ''' the empty default.
    ''' </summary>
    Public Function Party_Option_Field9_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field9_Master = ""
        Party_Option_Field9_Master = "" '***1.2.12

        strsql = "select T59 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field9_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field9_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field9_Master
    End Function

    ''' <summary>
    ''' Reads column T60 (50 + 10) for the given master code and passes a non-null value through
    ''' MasterOptFldCode2Name.
    ''' </summary>
    Public Function Party_Option_Field10_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field10_Master = ""
        Party_Option_Field10_Master = "" '***1.2.12

        strsql = "select T60 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field10_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field10_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field10_Master
    End Function

    ''' <summary>
    ''' Reads column T61 (50 + 11); as in every option-field function, the stored value is never
    ''' returned without the mapping.
    ''' </summary>
    Public Function Party_Option_Field11_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field11_Master = ""
        Party_Option_Field11_Master = "" '***1.2.12

        strsql = "select T61 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field11_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field11_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field11_Master
    End Function

    ''' <summary>
    ''' Reads column T62 (50 + 12) and returns the mapped text, or empty when nothing is read.
    ''' </summary>
    Public Function Party_Option_Field12_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field12_Master = ""
        Party_Option_Field12_Master = "" '***1.2.12

        strsql = "select T62 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field12_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field12_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field12_Master
    End Function

    ''' <summary>
    ''' Reads column T63 (50 + 13) of the master1 row for the given code, using the shared recordset
    ''' and connection.
    ''' </summary>
    Public Function Party_Option_Field13_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field13_Master = ""
        Party_Option_Field13_Master = "" '***1.2.12

        strsql = "select T63 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field13_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field13_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field13_Master
    End Function

    ''' <summary>
    ''' Reads column T64 (50 + 14), closing any recordset a previous lookup left open before running
    ''' its own query.
    ''' </summary>
    Public Function Party_Option_Field14_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field14_Master = ""
        Party_Option_Field14_Master = "" '***1.2.12

        strsql = "select T64 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field14_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field14_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field14_Master
    End Function

    ''' <summary>
    ''' Reads column T65 (50 + 15) and returns the value MasterOptFldCode2Name gives for it, or the
    ''' empty default.
    ''' </summary>
    Public Function Party_Option_Field15_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field15_Master = ""
        Party_Option_Field15_Master = "" '***1.2.12

        strsql = "select T65 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field15_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field15_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field15_Master
    End Function

    ''' <summary>
    ''' Reads column T66 (50 + 16) for the given master code with the same close, open, count and
    ''' null-check sequence.
    ''' </summary>
    Public Function Party_Option_Field16_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field16_Master = ""
        Party_Option_Field16_Master = "" '***1.2.12

        strsql = "select T66 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field16_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field16_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field16_Master
    End Function

    ''' <summary>
    ''' Reads column T67 (50 + 17); a non-null value goes through MasterOptFldCode2Name before it is
    ''' returned.
    ''' </summary>
    Public Function Party_Option_Field17_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field17_Master = ""
        Party_Option_Field17_Master = "" '***1.2.12

        strsql = "select T67 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field17_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field17_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field17_Master
    End Function

    ''' <summary>
    ''' Reads column T68 (50 + 18) and returns the mapped value, with an uncounted row or a null
    ''' column giving an empty string.
    ''' </summary>
    Public Function Party_Option_Field18_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field18_Master = ""
        Party_Option_Field18_Master = "" '***1.2.12

        strsql = "select T68 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field18_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field18_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field18_Master
    End Function

    ''' <summary>
    ''' Reads column T69 (50 + 19) of master1 for the given code, mapped through
    ''' MasterOptFldCode2Name.
    ''' </summary>
    Public Function Party_Option_Field19_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field19_Master = ""
        Party_Option_Field19_Master = "" '***1.2.12

        strsql = "select T69 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field19_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field19_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field19_Master
    End Function

    ''' <summary>
    ''' Reads column T70: Field20 maps to 50 + 20 = 70, the last column of the option-field block.
    ''' </summary>
    Public Function Party_Option_Field20_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Option_Field20_Master = ""
        Party_Option_Field20_Master = "" '***1.2.12

        strsql = "select T70 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Option_Field20_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_Option_Field20_Master = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return Party_Option_Field20_Master
    End Function

    ''' <summary>
    ''' Reads column T6 and returns it raw, without MasterOptFldCode2Name, alongside T5
    ''' (Party_Add4_Master) and T7 (Party_CSTNo_Master).
    ''' </summary>
    Public Function Party_Contact_Person_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_Contact_Person_Master = ""
        Party_Contact_Person_Master = "" '***1.2.12

        strsql = "select T6 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_Contact_Person_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' The implicit String conversion here returns whatever text the column holds, so
                ' any trimming or formatting is left to the caller.
                Party_Contact_Person_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_Contact_Person_Master
    End Function

    ''' <summary>
    ''' Reads column T7 for the given master code and returns its raw text, or an empty string when
    ''' no row is counted or the value is null. Like every function here, it leaves Recordset2 open
    ''' on its own query.
    ''' </summary>
    Public Function Party_CSTNo_Master(ByVal TMPMASTCODE As Long) As String
        Dim strsql As String
        Party_CSTNo_Master = ""
        Party_CSTNo_Master = "" '***1.2.12

        strsql = "select T7 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(strsql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Party_CSTNo_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Party_CSTNo_Master = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return Party_CSTNo_Master
    End Function

End Class
