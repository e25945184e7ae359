' Reads single columns from one row of the master1 table, keyed by its numeric code, covering the
' row's Name, PrintName, parent group name and its T-numbered columns. Each function builds a
' one-column SELECT, runs it on the shared DatabaseHandles.CacheRecordset over
' DatabaseHandles.CacheConnection, and returns the first column of the first row as a String. It
' returns an empty string when no row matches or the value is DBNull. Because all of them share
' one recordset, a call closes whatever the previous lookup left open and leaves its own result
' open, so lookups must not be interleaved and callers must not hold CacheRecordset across a call.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the Name column of the master1 row whose code equals TMPMASTCODE. Every function in
    ''' this class follows the same steps: close the shared recordset if it is open, open a
    ''' one-column query, copy a non-null first value into MASTNAME, and return MASTNAME. Because
    ''' MASTNAME starts as an empty string, a missing row or null column yields "" rather than
    ''' Nothing.
    ''' </summary>
    Public Function Party_Name_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        ' TMPMASTCODE is a Long, so it is concatenated as plain digits. Code 105 gives "select
        ' Name from master1 where code= 105", and -3 gives "code= -3". The trailing & "" adds no
        ' characters to the text.
        Dim QRS As String = "select Name from master1 where code= " & TMPMASTCODE & ""
        ' State 1 is adStateOpen. Opening a recordset that is already open raises an ADO error, so
        ' the recordset left open by the previous lookup, from this class or elsewhere, is closed
        ' first. Without this line, the second lookup in a row would fail.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset is opened with a dynamic cursor and optimistic locking. It stays open
        ' after the function returns and holds this query's row until the next lookup closes it.
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Name_Master = ""
        ' A count of zero means no master1 row has this code, and MASTNAME stays empty. When
        ' several rows share the code, only the current record after Open is read, which is the
        ' first one.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' DBNull is checked first because a null field cannot be converted to String, so a
            ' null column yields "". The assignment converts the field value implicitly, which
            ' requires Option Strict Off, so a numeric column comes back as its text form.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        ' An empty result does not tell the caller which case occurred: a missing row, a null
        ' column and a stored empty string all return "".
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Returns the Name of the master1 row that the given row points to through its ParentGrp
    ''' column. The lookup is resolved in a single query, so the shared recordset is opened once
    ''' rather than twice.
    ''' </summary>
    Public Function Party_Parent_Group_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        ' Worked example: if row 42 has ParentGrp 7, the inner select yields 7 and the outer
        ' select returns the Name of row 7. If row 42 does not exist or its ParentGrp is null, the
        ' comparison of m.code with NULL matches no row.
        Dim QRS As String = "select m.name from master1 as m where m.code=(select ParentGrp from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Parent_Group_Master = ""
        ' Zero rows here covers two cases, a missing child row and a parent code with no row of
        ' its own. Both cases return "".
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads PrintName, a column separate from Name, so a row can carry a different label from the
    ''' one Party_Name_Master returns. An empty or null PrintName is returned as "", with no
    ''' fallback to Name.
    ''' </summary>
    Public Function Party_PrintName_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select PrintName from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_PrintName_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' From here on, the functions read T-numbered columns, and the link between a function and its
    ''' column exists only in its query string. The functions appear in text order of those column
    ''' names (T1, T10 to T19, T2, T21 and so on), not in numeric order.
    ''' </summary>
    Public Function Party_AadhaarNo_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        ' Reads column T1 of the row for TMPMASTCODE. As with the other functions, a missing row
        ' or a null value gives "".
        Dim QRS As String = "select T1 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_AadhaarNo_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T10. Sorted as text, T10 follows T1, so the T10 to T19 functions sit before
    ''' Party_Add1_Master, which reads T2.
    ''' </summary>
    Public Function Party_GSTIN_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T10 from master1 where code= " & TMPMASTCODE & ""
        ' Closing here also discards whatever the previous function left in CacheRecordset. A
        ' caller that walks rows of CacheRecordset and calls this function inside the loop loses
        ' its place.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_GSTIN_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The value is copied into a local String before returning, so the result stays valid
            ' after the next lookup closes the shared recordset.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T11. Fetching several fields of one party runs one query per field, and each query
    ''' replaces the previous contents of the shared recordset.
    ''' </summary>
    Public Function Party_IECode_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T11 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_IECode_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T12 using the same close, open and null-check sequence as the functions above.
    ''' </summary>
    Public Function Party_ITPan_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T12 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_ITPan_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T13 of the row whose code matches. No trimming or formatting is applied, so the text
    ''' comes back exactly as stored.
    ''' </summary>
    Public Function Party_Station_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T13 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Station_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T14. Party_Ship_TelNo_Master reads T28 instead, so these two telephone values are
    ''' stored and fetched separately and one never stands in for the other.
    ''' </summary>
    Public Function Party_TelNo_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T14 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_TelNo_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T15. An empty T15 is returned as "", the same result as a code with no row.
    ''' </summary>
    Public Function Party_TIN_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T15 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_TIN_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T16 for the given code, with the same empty-string result on a miss.
    ''' </summary>
    Public Function Party_Transport_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T16 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Transport_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T17. Like the other functions here, it reads only the first row's first field, even if
    ''' the code is duplicated.
    ''' </summary>
    Public Function Party_Ward_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T17 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ward_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T18. The next function reads T19 for the shipping counterpart, so each of the two
    ''' numbers costs its own query.
    ''' </summary>
    Public Function Party_MobileNo_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T18 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_MobileNo_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T19. It has no fallback to T18 when empty, so a blank shipping mobile number returns
    ''' "".
    ''' </summary>
    Public Function Party_Ship_MobileNo_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T19 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_MobileNo_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T2. Party_Add2_Master and Party_Add3_Master read T3 and T4, so the three address lines
    ''' of a row come from T2, T3 and T4 in that order.
    ''' </summary>
    Public Function Party_Add1_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T2 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Add1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T21. Party_Ship_Website_Master reads a separate column, T32.
    ''' </summary>
    Public Function Party_Website_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T21 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Website_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T24. The Ship_Add functions read T24, T25, T26 and T27 in order, giving four shipping
    ''' address lines against three for Add1 to Add3.
    ''' </summary>
    Public Function Party_Ship_Add1_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T24 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_Add1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T25, the second of the four shipping address columns.
    ''' </summary>
    Public Function Party_Ship_Add2_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T25 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_Add2_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T26, the third shipping address column.
    ''' </summary>
    Public Function Party_Ship_Add3_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T26 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_Add3_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T27, the fourth and last shipping address column read by this class.
    ''' </summary>
    Public Function Party_Ship_Add4_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T27 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_Add4_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T28. This value is independent of T14, which Party_TelNo_Master reads.
    ''' </summary>
    Public Function Party_Ship_TelNo_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T28 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_TelNo_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T29, returned as stored, or "" when null or when no row has the code.
    ''' </summary>
    Public Function Party_Ship_ContactPerson_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T29 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_ContactPerson_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T3. In text order it follows T29, which is why it sits here rather than next to
    ''' Party_Add1_Master.
    ''' </summary>
    Public Function Party_Add2_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T3 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Add2_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T30 for the given code.
    ''' </summary>
    Public Function Party_Ship_Email_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T30 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_Email_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T31. The value is returned unchanged, with no validation of its format.
    ''' </summary>
    Public Function Party_Ship_Skype_Id_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T31 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_Skype_Id_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T32, the shipping counterpart of the T21 value returned by Party_Website_Master.
    ''' </summary>
    Public Function Party_Ship_Website_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T32 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_Website_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T33. Party_DrugLicense2_Master reads T34, so the two values are fetched by separate
    ''' queries and either one can be empty on its own.
    ''' </summary>
    Public Function Party_DrugLicense1_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T33 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_DrugLicense1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T34, the second of the pair.
    ''' </summary>
    Public Function Party_DrugLicense2_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T34 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_DrugLicense2_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T35. When this column is empty the result is "", with no fallback to Name or
    ''' PrintName.
    ''' </summary>
    Public Function Party_Cheque_Name_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T35 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Cheque_Name_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T37. The bank functions read T37, T38 and T39 in three separate queries, so getting
    ''' all three for one party opens the shared recordset three times.
    ''' </summary>
    Public Function Party_Bank_Account_No_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T37 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Bank_Account_No_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T38 for the given code.
    ''' </summary>
    Public Function Party_Bank_Branch_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T38 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Bank_Branch_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T39. The value is returned as stored, with no format check.
    ''' </summary>
    Public Function Party_Bank_IFSCCode_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T39 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Bank_IFSCCode_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T4, the third of the address lines that start at T2.
    ''' </summary>
    Public Function Party_Add3_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T4 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Add3_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return MASTNAME
    End Function
    ''' <summary>
    ''' Reads T40, the highest-numbered column read in this class.
    ''' </summary>
    Public Function Party_Notes1_Master(ByVal TMPMASTCODE As Long) As String
        Dim MASTNAME As String = ""
        Dim QRS As String = "select T40 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(QRS, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Notes1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then MASTNAME = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        ' As with the other functions, the caller gets "" for a missing row or a null value, and
        ' CacheRecordset is left open on this query until the next lookup closes it.
        Return MASTNAME
    End Function

End Class
