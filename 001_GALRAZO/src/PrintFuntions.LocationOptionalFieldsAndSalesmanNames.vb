' Looks up values to print for one voucher, given its voucher code. Each function reads the
' voucher's TRAN1 data and follows one of its code columns (V2, v7, v14 or v19) into MASTER1. It
' returns a column of the matched master row, or an empty string when no row is found or the value
' is null. Every function reuses the shared DatabaseHandles.Recordset2 over Connection2 and closes
' it first if it is open, so each call discards whatever an earlier caller had loaded there. The
' three "_All" functions read the columns behind v7, v14 and v19 in one query and join the
' non-null values with " , ".
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Follows TRAN1.V2 for the voucher into MASTER1 and returns the t55 column of that master row.
    ''' The optional-field number N maps to column t(N + 50), so field 5 reads t55 and field 20
    ''' reads t70; the functions below repeat this body with only the column changed.
    ''' </summary>
    Public Function Location_Optional_Field5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        ' Setting the result to empty first means the function returns "" whenever no row matches
        ' or the value read is null.
        Location_Optional_Field5 = "" : s = ""
        ' Because the code is matched with IN, several TRAN1 rows for one voucher that carry
        ' different V2 codes can return several MASTER1 rows. Only the first of them is read
        ' below.
        Sql = "SELECT t55 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        ' State 1 is adStateOpen. ADO raises an error when Open is called on a recordset that is
        ' already open, so the shared recordset is closed first; any rows another routine still
        ' held in it are lost at this point.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The cursor and lock types chosen here decide what RecordCount reports on the next test.
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        ' If the provider reports -1 because it cannot determine the count for this cursor, this
        ' test fails and the empty default is returned even when a row exists.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Right after Open the cursor sits on the first record, so Fields(0) is the t55 value
            ' of the first match. Assigning it to the String result converts the value implicitly.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field5 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same V2 lookup for field 6, which reads t56 (6 + 50).
    ''' </summary>
    Public Function Location_Optional_Field6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field6 = "" : s = ""
        Sql = "SELECT t56 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null t56 leaves the empty default in place rather than raising a conversion error.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field6 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 7 reads t57.
    ''' </summary>
    Public Function Location_Optional_Field7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field7 = "" : s = ""
        Sql = "SELECT t57 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field7 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 8 reads t58, through the same V2 subquery.
    ''' </summary>
    Public Function Location_Optional_Field8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field8 = "" : s = ""
        Sql = "SELECT t58 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field8 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 9 reads t59.
    ''' </summary>
    Public Function Location_Optional_Field9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field9 = "" : s = ""
        Sql = "SELECT t59 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field9 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 10 reads t60.
    ''' </summary>
    Public Function Location_Optional_Field10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field10 = "" : s = ""
        Sql = "SELECT t60 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field10 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' The +50 offset still holds past ten: field 11 reads t61, not t11, so any new field number
    ''' must keep that offset.
    ''' </summary>
    Public Function Location_Optional_Field11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field11 = "" : s = ""
        Sql = "SELECT t61 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 12 reads t62.
    ''' </summary>
    Public Function Location_Optional_Field12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field12 = "" : s = ""
        Sql = "SELECT t62 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field12 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 13 reads t63.
    ''' </summary>
    Public Function Location_Optional_Field13(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field13 = "" : s = ""
        Sql = "SELECT t63 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field13 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 14 reads t64.
    ''' </summary>
    Public Function Location_Optional_Field14(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field14 = "" : s = ""
        Sql = "SELECT t64 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field14 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 15 reads t65.
    ''' </summary>
    Public Function Location_Optional_Field15(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field15 = "" : s = ""
        Sql = "SELECT t65 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field15 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 16 reads t66.
    ''' </summary>
    Public Function Location_Optional_Field16(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field16 = "" : s = ""
        Sql = "SELECT t66 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field16 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 17 reads t67.
    ''' </summary>
    Public Function Location_Optional_Field17(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field17 = "" : s = ""
        Sql = "SELECT t67 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field17 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 18 reads t68.
    ''' </summary>
    Public Function Location_Optional_Field18(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field18 = "" : s = ""
        Sql = "SELECT t68 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field18 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 19 reads t69.
    ''' </summary>
    Public Function Location_Optional_Field19(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field19 = "" : s = ""
        Sql = "SELECT t69 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field19 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Field 20 reads t70, the highest column this set of functions reaches.
    ''' </summary>
    Public Function Location_Optional_Field20(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Location_Optional_Field20 = "" : s = ""
        Sql = "SELECT t70 FROM MASTER1 WHERE CODE IN (SELECT V2 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Location_Optional_Field20 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns the Name of the MASTER1 row whose code is stored in TRAN1.v7 for the voucher.
    ''' Salesman2_Name and Salesman3_Name use v14 and v19, the same three columns that the combined
    ''' functions further down read.
    ''' </summary>
    Public Function Salesman1_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman1_Name = "" : s = ""
        ' If v7 is null or matches no master code, the query returns no row and the function
        ' returns "".
        Sql = "SELECT Name FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Salesman1_Name = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Salesman1_Name, but through v14.
    ''' </summary>
    Public Function Salesman2_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman2_Name = "" : s = ""
        Sql = "SELECT Name FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Salesman2_Name = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same lookup again, through v19.
    ''' </summary>
    Public Function Salesman3_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman3_Name = "" : s = ""
        Sql = "SELECT Name FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Salesman3_Name = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Builds one comma-separated list of the names linked through v7, v14 and v19, in that order,
    ''' leaving out the null ones.
    ''' </summary>
    Public Function Salesman_Name_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman_Name_All = "" : s = ""
        ' Each scalar subquery yields NULL when its code column is null or matches no MASTER1 row,
        ' so every returned row has three columns. One row comes back for each TRAN1 row of the
        ' voucher, and only the first of those rows is used.
        Sql = "select (select name from master1 where code=tran1.v7),(select name from master1 where code=tran1.v14),(select name from master1 where code=tran1.v19) from tran1 where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The first name seeds the list; when it is null, s stays empty and the next non-null
            ' name takes its place.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then s = DatabaseHandles.Recordset2.Fields(0).Value
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                ' A seed that is blank or only whitespace is replaced rather than joined, so the
                ' list never starts with a separator. For example, names A, null, C give "A , C",
                ' and null, B, C give "B , C".
                If Len(Trim(s)) = 0 Then
                    s = DatabaseHandles.Recordset2.Fields(1).Value
                Else
                    ' & binds more loosely than +, so this evaluates as (s + " , ") & name. Both
                    ' operands of + are strings here, so + concatenates.
                    s = s + " , " & DatabaseHandles.Recordset2.Fields(1).Value
                End If
            End If
            ' The third name follows the same rule: it becomes the whole list if nothing has been
            ' collected yet, otherwise it is appended after " , ".
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) Then
                If Len(Trim(s)) = 0 Then
                    s = DatabaseHandles.Recordset2.Fields(2).Value
                Else
                    s = s + " , " & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If

        End If
        ' s stays "" when no TRAN1 row matched or all three names are null, and that becomes the
        ' result.
        Salesman_Name_All = s
    End Function
    ''' <summary>
    ''' Joins the Alias values of the three linked master rows with the same null-skipping and
    ''' separator rules as Salesman_Name_All.
    ''' </summary>
    Public Function Salesman_Alias_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman_Alias_All = "" : s = ""
        Sql = "select (select Alias from master1 where code=tran1.v7),(select Alias from master1 where code=tran1.v14),(select Alias from master1 where code=tran1.v19) from tran1 where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null first alias leaves s empty, so the v14 alias, if present, starts the list.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then s = DatabaseHandles.Recordset2.Fields(0).Value
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                ' Trim makes an alias made only of spaces count as empty, so the next alias
                ' overwrites it instead of following it.
                If Len(Trim(s)) = 0 Then
                    s = DatabaseHandles.Recordset2.Fields(1).Value
                Else
                    s = s + " , " & DatabaseHandles.Recordset2.Fields(1).Value
                End If
            End If
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) Then
                If Len(Trim(s)) = 0 Then
                    s = DatabaseHandles.Recordset2.Fields(2).Value
                Else
                    ' With aliases P, Q and R on v7, v14 and v19, the result is "P , Q , R".
                    s = s + " , " & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If

        End If
        ' The returned string is empty when the voucher has no TRAN1 row.
        Salesman_Alias_All = s
    End Function
    ''' <summary>
    ''' Same joining over the printname column. For example, printnames X and Y on v7 and v19, with
    ''' v14 null, give "X , Y".
    ''' </summary>
    Public Function Salesman_Print_Name_All(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman_Print_Name_All = "" : s = ""
        Sql = "select (select printname from master1 where code=tran1.v7),(select printname from master1 where code=tran1.v14),(select printname from master1 where code=tran1.v19) from tran1 where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The printname linked by v7 seeds the list; its null case is handled as in the two
            ' functions above.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then s = DatabaseHandles.Recordset2.Fields(0).Value
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                If Len(Trim(s)) = 0 Then
                    s = DatabaseHandles.Recordset2.Fields(1).Value
                Else
                    s = s + " , " & DatabaseHandles.Recordset2.Fields(1).Value
                End If
            End If
            ' The v19 printname is added last, so the list order always follows v7, v14, v19
            ' regardless of which values are null.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) Then
                If Len(Trim(s)) = 0 Then
                    s = DatabaseHandles.Recordset2.Fields(2).Value
                Else
                    s = s + " , " & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If

        End If
        ' The result holds between zero and three printnames.
        Salesman_Print_Name_All = s
    End Function
    ''' <summary>
    ''' Returns the Alias of the master row linked by v7. Together with Salesman2_Alias and
    ''' Salesman3_Alias, it gives one at a time the three aliases that Salesman_Alias_All joins.
    ''' </summary>
    Public Function Salesman1_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman1_Alias = "" : s = ""
        Sql = "SELECT Alias FROM MASTER1 WHERE CODE IN (SELECT v7 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null alias, or no matching row, leaves the empty default in place.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Salesman1_Alias = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Alias linked through v14.
    ''' </summary>
    Public Function Salesman2_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman2_Alias = "" : s = ""
        Sql = "SELECT Alias FROM MASTER1 WHERE CODE IN (SELECT v14 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Salesman2_Alias = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Alias linked through v19.
    ''' </summary>
    Public Function Salesman3_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim s, Sql As String
        Salesman3_Alias = "" : s = ""
        Sql = "SELECT Alias FROM MASTER1 WHERE CODE IN (SELECT v19 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        s = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Salesman3_Alias = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function


End Class
