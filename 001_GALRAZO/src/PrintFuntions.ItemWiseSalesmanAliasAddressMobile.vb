' Looks up salesman details for one item line of a voucher, identified by a serial number and a
' voucher code in TRAN2. That row holds up to three salesman codes in V84, V85 and V86, treated
' here as salesman 1, 2 and 3. Each function follows one or all of those codes into MASTER1 and
' returns a single text column as a string, or an empty string when the row, the master record or
' the value is missing. Every function shares DatabaseHandles.Recordset2 on Connection2: it closes
' the recordset if it is open, reopens it with its own query, and leaves it open. Any caller
' relying on Recordset2 therefore loses its rows after calling one of these, and the calls must
' not be interleaved with other code using that recordset.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Builds one display string holding the aliases of all three salesman slots on the item line,
    ''' in slot order, skipping any that are NULL.
    ''' </summary>
    Public Function Salesman_Alias_All_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Assigning the function name first makes the result an empty string on every path that
        ' never reaches the final assignment, such as when the query returns no row.
        Salesman_Alias_All_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        ' Each scalar subquery yields NULL when its TRAN2 code has no matching MASTER1 code, so
        ' one result row always has exactly three columns, one per slot. The numeric arguments are
        ' concatenated straight into the SQL text.
        SAPM_FIND = "select (select Alias from master1 where code=TRAN2.V84),(select Alias from master1 where code=TRAN2.V85),(select Alias from master1 where code=TRAN2.V86) from TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        ' A State of 1 means the recordset is open, as ADO's adStateOpen. An open recordset has to
        ' be closed before Open is called on it again, so this step cannot be dropped while the
        ' object is shared.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Opens the query on the shared connection. The dynamic cursor and optimistic lock only
        ' affect how ADO fetches rows, because these functions never write through the recordset.
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        ' Fields are read only when the provider reports a positive record count. When the serial
        ' number and voucher code match no TRAN2 row, the empty string is returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the current, first row is read. If several TRAN2 rows share this serial number
            ' and voucher code, the rest are ignored.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                SAPM_MSG = DatabaseHandles.Recordset2.Fields(0).Value
            End If
            ' The second alias replaces the text when the text so far is empty or only spaces, and
            ' is appended after " , " otherwise. For example, with aliases A1, NULL and C3 the
            ' result is "A1 , C3". With a first alias of "  ", the second alias B2 and a NULL
            ' third, the blank first alias is overwritten and the result is "B2".
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                If Len(Trim(SAPM_MSG)) = 0 Then
                    SAPM_MSG = DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf Len(Trim(SAPM_MSG)) > 0 Then
                    SAPM_MSG = SAPM_MSG & " , " & DatabaseHandles.Recordset2.Fields(1).Value
                End If
            End If
            ' Follows the same rule for the third slot. An alias that is itself blank but not NULL
            ' is still appended, so aliases A1, "" and C3 give "A1 ,  , C3".
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                If Len(Trim(SAPM_MSG)) = 0 Then
                    SAPM_MSG = DatabaseHandles.Recordset2.Fields(2).Value
                ElseIf Len(Trim(SAPM_MSG)) > 0 Then
                    SAPM_MSG = SAPM_MSG & " , " & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If

        ' Returns the joined aliases.
        Salesman_Alias_All_ItemWise = SAPM_MSG
    End Function

    ''' <summary>
    ''' Does the same as Salesman_Alias_All_ItemWise but reads the printname column, so the
    ''' string-joining rules and the edge cases are identical.
    ''' </summary>
    Public Function Salesman_Print_Name_All_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman_Print_Name_All_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        ' Uses the same three scalar subqueries as the alias version, with printname in place of
        ' Alias. Slot order V84, V85, V86 fixes the order of names in the output.
        SAPM_FIND = "select (select printname from master1 where code=TRAN2.V84),(select printname from master1 where code=TRAN2.V85),(select printname from master1 where code=TRAN2.V86) from TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        ' Returns an empty string when no TRAN2 row matches.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                SAPM_MSG = DatabaseHandles.Recordset2.Fields(0).Value
            End If
            ' Slot 2 is appended with " , " only when the text built so far is non-blank after
            ' trimming, and otherwise replaces it.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                If Len(Trim(SAPM_MSG)) = 0 Then
                    SAPM_MSG = DatabaseHandles.Recordset2.Fields(1).Value
                ElseIf Len(Trim(SAPM_MSG)) > 0 Then
                    SAPM_MSG = SAPM_MSG & " , " & DatabaseHandles.Recordset2.Fields(1).Value
                End If
            End If
            ' Slot 3 follows the same rule. With print names NULL, NULL and "Ravi Traders" the
            ' result is just "Ravi Traders", with no leading separator.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                If Len(Trim(SAPM_MSG)) = 0 Then
                    SAPM_MSG = DatabaseHandles.Recordset2.Fields(2).Value
                ElseIf Len(Trim(SAPM_MSG)) > 0 Then
                    SAPM_MSG = SAPM_MSG & " , " & DatabaseHandles.Recordset2.Fields(2).Value
                End If
            End If
        End If

        ' Returns the joined print names.
        Salesman_Print_Name_All_ItemWise = SAPM_MSG
    End Function


    ''' <summary>
    ''' Returns the alias of salesman slot 1 (V84) for the item line, or an empty string.
    ''' </summary>
    Public Function Salesman1_Alias_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman1_Alias_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        ' The IN subquery returns no row when the TRAN2 line is missing or V84 is NULL. It can
        ' return more than one MASTER1 row if several TRAN2 rows match, in which case only the
        ' first row is used below.
        SAPM_FIND = "SELECT Alias FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        ' The function-name assignment is the return value. SAPM_MSG plays no part in the result
        ' here.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A NULL alias leaves the default empty string. A non-NULL value is converted to
            ' String by assignment.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman1_Alias_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the alias of salesman slot 2 (V85), following the same query pattern and
    ''' empty-string rules as slot 1.
    ''' </summary>
    Public Function Salesman2_Alias_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman2_Alias_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        ' This query differs from slot 1's only in the TRAN2 column it follows.
        SAPM_FIND = "SELECT Alias FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman2_Alias_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the alias of salesman slot 3 (V86), or an empty string when the line, the code or
    ''' the alias is missing.
    ''' </summary>
    Public Function Salesman3_Alias_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman3_Alias_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        ' Uses V86 to choose the third slot. As with the other slots, calling this reopens the
        ' shared Recordset2.
        SAPM_FIND = "SELECT Alias FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman3_Alias_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the printname of salesman slot 1 (V84) rather than the alias, with the same
    ''' empty-string behaviour.
    ''' </summary>
    Public Function Salesman1_Print_Name_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman1_Print_Name_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        ' This query selects printname from the same MASTER1 record that Salesman1_Alias_ItemWise
        ' reads.
        SAPM_FIND = "SELECT printname FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman1_Print_Name_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the printname of salesman slot 2 (V85), following the single-value pattern above.
    ''' </summary>
    Public Function Salesman2_Print_Name_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman2_Print_Name_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT printname FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman2_Print_Name_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the printname of salesman slot 3 (V86). Because the individual functions each run a
    ''' query, a caller that wants all three names joined can call Salesman_Print_Name_All_ItemWise
    ''' once instead.
    ''' </summary>
    Public Function Salesman3_Print_Name_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman3_Print_Name_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT printname FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman3_Print_Name_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns MASTER1 column t1 for salesman slot 1 (V84), which the function name treats as the
    ''' first address line.
    ''' </summary>
    Public Function Salesman1_Add_Line1_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman1_Add_Line1_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman1_Add_Line1_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t2 for salesman slot 1. Each call is a separate round trip that reopens
    ''' Recordset2, so printing four lines costs four queries.
    ''' </summary>
    Public Function Salesman1_Add_Line2_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman1_Add_Line2_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman1_Add_Line2_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t3 for salesman slot 1, or an empty string when it is NULL or the line has no
    ''' slot-1 salesman.
    ''' </summary>
    Public Function Salesman1_Add_Line3_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman1_Add_Line3_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman1_Add_Line3_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t4 for salesman slot 1, the last of the address columns read here.
    ''' </summary>
    Public Function Salesman1_Add_Line4_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman1_Add_Line4_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman1_Add_Line4_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns column t1 for salesman slot 2 (V85). The address functions for slot 2 mirror those
    ''' for slot 1, with V85 in place of V84.
    ''' </summary>
    Public Function Salesman2_Add_Line1_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman2_Add_Line1_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman2_Add_Line1_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t2 for salesman slot 2.
    ''' </summary>
    Public Function Salesman2_Add_Line2_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman2_Add_Line2_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman2_Add_Line2_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t3 for salesman slot 2, with the same NULL-to-empty behaviour as the other
    ''' lookups.
    ''' </summary>
    Public Function Salesman2_Add_Line3_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman2_Add_Line3_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman2_Add_Line3_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t4 for salesman slot 2.
    ''' </summary>
    Public Function Salesman2_Add_Line4_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman2_Add_Line4_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT V85 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman2_Add_Line4_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns column t1 for salesman slot 3 (V86), starting the slot-3 address set.
    ''' </summary>
    Public Function Salesman3_Add_Line1_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman3_Add_Line1_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman3_Add_Line1_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t2 for salesman slot 3.
    ''' </summary>
    Public Function Salesman3_Add_Line2_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman3_Add_Line2_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman3_Add_Line2_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t3 for salesman slot 3.
    ''' </summary>
    Public Function Salesman3_Add_Line3_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman3_Add_Line3_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman3_Add_Line3_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column t4 for salesman slot 3, the final address lookup.
    ''' </summary>
    Public Function Salesman3_Add_Line4_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman3_Add_Line4_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        SAPM_FIND = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT V86 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman3_Add_Line4_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns MASTER1 column t6 for salesman slot 1 (V84), which the name treats as the mobile
    ''' number. Among the functions shown, only slot 1 has a mobile lookup.
    ''' </summary>
    Public Function Salesman1_MobileNo_ItemWise(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman1_MobileNo_ItemWise = ""

        Dim SAPM_FIND As String
        Dim SAPM_MSG As String
        ' Reads t6 rather than t5, so this value comes from a different column than the four
        ' address lines.
        SAPM_FIND = "SELECT t6 FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SAPM_FIND, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        SAPM_MSG = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The value is returned as stored, with no trimming or formatting. A NULL t6 leaves
            ' the empty-string default.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Salesman1_MobileNo_ItemWise = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

End Class
