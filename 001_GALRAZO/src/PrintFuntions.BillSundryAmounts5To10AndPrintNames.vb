' Builds printable text for a voucher's bill sundry rows by querying TRAN2 rows with TRANTYPE 2
' and, through their MASTERCODE1, entries in MASTER1. Every function follows the same path: it
' builds a SQL string from the voucher code and a sundry serial number, closes the shared
' DatabaseHandles.Recordset2 if it is open, reopens it on DatabaseHandles.Connection2, and reads
' the first field of the current row. Because they all reuse that one recordset, calls must run
' one at a time, and each call discards whatever the previous call left in it. Each function
' returns an empty string when no row comes back or the field is NULL.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the v3 value of the voucher's sundry row with serial 5, passed through
    ''' NumberToWords.FormatAmount with 2 as its second argument. The sign is dropped, so a stored
    ''' -250 and a stored 250 both go in as 250. TMPSRNO is never read, because the serial is fixed
    ''' in the query text.
    ''' </summary>
    Public Function Bill_Sundry5_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        ' Starting empty means a missing row or a NULL v3 returns "" and never reaches
        ' FormatAmount.
        Bill_Sundry5_Amount = ""
        Dim SQLQUERY As String
        ' The Long voucher code is concatenated into the SQL as digits. The literal SRNO=5 is the
        ' only thing that ties this function to the fifth sundry.
        SQLQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=5 " & _
                    " AND VCHCODE=" & TMPVCHCODE & ""
        ' State 1 means the recordset is open, and ADO refuses to Open a recordset that is already
        ' open, so it is closed first. This also drops any rows another caller was still reading
        ' from Recordset2.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Opening leaves the recordset on its first row, and that row is the one Fields(0) reads
        ' below.
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        ' Only the first returned row is used. If several TRAN2 rows match this voucher and
        ' serial, the others are ignored.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Values above zero are formatted as they are. Zero and negative values take the
                ' Else branch, where multiplying by -1 turns -75.5 into 75.5 and leaves 0 as 0.
                If DatabaseHandles.Recordset2.Fields(0).Value > 0 Then
                    Bill_Sundry5_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                Else
                    Bill_Sundry5_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If

            End If
        End If

    End Function


    ''' <summary>
    ''' Same steps as Bill_Sundry5_Amount but with SRNO fixed at 6. TMPSRNO is ignored, and a stored
    ''' -12 is formatted as 12.
    ''' </summary>
    Public Function Bill_Sundry6_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry6_Amount = ""
        Dim SQLQUERY As String
        ' To point this function at a different sundry, change only the literal serial here.
        SQLQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=6 " & _
                    " AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' A positive v3 passes straight through. Anything else is negated first, so the
                ' formatter only ever receives zero or a positive number.
                If DatabaseHandles.Recordset2.Fields(0).Value > 0 Then
                    Bill_Sundry6_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                Else
                    Bill_Sundry6_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the formatted absolute v3 of the sundry row with serial 7. It returns "" when that
    ''' row is absent or NULL, and TMPSRNO plays no part.
    ''' </summary>
    Public Function Bill_Sundry7_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry7_Amount = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=7 " & _
                    " AND VCHCODE=" & TMPVCHCODE & ""
        ' This close reuses the shared recordset, so a value read from Recordset2 before this call
        ' has to be copied out beforehand.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                If DatabaseHandles.Recordset2.Fields(0).Value > 0 Then
                    Bill_Sundry7_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                Else
                    Bill_Sundry7_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the formatted absolute v3 of the voucher's eighth sundry row, with the serial fixed
    ''' in the SQL. For example, a stored -40 and a stored 40 give the same text.
    ''' </summary>
    Public Function Bill_Sundry8_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry8_Amount = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=8 " & _
                    " AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        ' A voucher with no row at serial 8 leaves the result as "" from the first assignment.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                If DatabaseHandles.Recordset2.Fields(0).Value > 0 Then
                    Bill_Sundry8_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                Else
                    Bill_Sundry8_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the formatted absolute v3 of the sundry row with serial 9. The TMPSRNO argument is
    ''' accepted and then ignored.
    ''' </summary>
    Public Function Bill_Sundry9_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry9_Amount = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=9 " & _
                    " AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                If DatabaseHandles.Recordset2.Fields(0).Value > 0 Then
                    Bill_Sundry9_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                Else
                    Bill_Sundry9_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the formatted absolute v3 of the sundry row with serial 10. The serial is fixed in
    ''' the SQL text, so the second argument has no effect.
    ''' </summary>
    Public Function Bill_Sundry10_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry10_Amount = ""
        Dim SQLQUERY As String
        ' The literal 10 is spliced into the SQL text just as the smaller serials are in the
        ' functions above, so no numeric comparison takes place in this code.
        SQLQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=10 " & _
                    " AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' A negative v3 such as -3.5 reaches FormatAmount as 3.5 through the Else branch.
                If DatabaseHandles.Recordset2.Fields(0).Value > 0 Then
                    Bill_Sundry10_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                Else
                    Bill_Sundry10_Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Finds a name in two hops. The TRAN2 row for this voucher and TMPSRNO gives MASTERCODE1, that
    ''' MASTER1 entry's v5 holds another master code, and the MASTER1 entry with that code supplies
    ''' name. Unlike the numbered functions, this one does use TMPSRNO.
    ''' </summary>
    Public Function BS_Sale_Party_Account_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        BS_Sale_Party_Account_Name = ""
        Dim SQLQUERY As String
        ' Both hops use IN rather than =, so a subquery that returns several codes still runs.
        ' Only the first name returned is kept.
        SQLQUERY = "select name from master1 where code in (SELECT v5 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & "  AND VCHCODE=" & TMPVCHCODE & ")) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        ' An empty result at either hop, such as a NULL or unmatched v5, leaves the result as "".
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The field value is converted implicitly to String when it is assigned to the
                ' function result.
                BS_Sale_Party_Account_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Same two-hop lookup as BS_Sale_Party_Account_Name, but it follows the v7 column of the
    ''' sundry's master instead of v5. It also uses TMPSRNO to choose the TRAN2 row.
    ''' </summary>
    Public Function BS_Purchase_Party_Account_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        BS_Purchase_Party_Account_Name = ""
        Dim SQLQUERY As String
        ' The inner subquery picks the sundry row, the middle one reads v7 from its master, and
        ' the outer one turns that code into a name.
        SQLQUERY = "select name from master1 where code in (SELECT v7 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & "  AND VCHCODE=" & TMPVCHCODE & ")) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                BS_Purchase_Party_Account_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns "" when the sundry's master has no v4 value or that value matches no MASTER1 code,
    ''' because the outer query then yields no row.
    ''' </summary>
    Public Function BS_Sales_Account_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        BS_Sales_Account_Name = ""
        Dim SQLQUERY As String
        ' Same two-hop lookup as BS_Sale_Party_Account_Name, following v4 of the sundry's master.
        ' Changing the column here changes only this function.
        SQLQUERY = "select name from master1 where code in (SELECT v4 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & "  AND VCHCODE=" & TMPVCHCODE & ")) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                BS_Sales_Account_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Same two-hop lookup, this time through the v6 column of the sundry's master. It returns the
    ''' name of the MASTER1 entry whose code equals that v6 value.
    ''' </summary>
    Public Function BS_Purchase_Account_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        BS_Purchase_Account_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "select name from master1 where code in (SELECT v6 FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & "  AND VCHCODE=" & TMPVCHCODE & ")) "
        ' Like every function here, this call shares Recordset2, so its result must be taken
        ' before the next lookup runs.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                BS_Purchase_Account_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' One-hop lookup that returns the PRINTNAME of the MASTER1 entry referenced by MASTERCODE1 of
    ''' the voucher's sundry row at TMPSRNO. It reads no vN column.
    ''' </summary>
    Public Function BS_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        BS_Print_Name = ""
        Dim SQLQUERY As String
        ' The IN subquery allows several matching TRAN2 rows, but only the first PRINTNAME
        ' returned is used.
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & "  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                BS_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Identical to BS_Print_Name except that the serial is fixed at 1 and TMPSRNO is ignored. So
    ''' BS_Print_Name(v, 1) returns the same text as Bill_Sundry1_Print_Name(v, anything).
    ''' </summary>
    Public Function Bill_Sundry1_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry1_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=1  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        ' With no sundry row at serial 1, or a NULL PRINTNAME, the function returns "".
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry1_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME of the master used by the voucher's sundry row with serial 2, or ""
    ''' when there is none. The second argument is unused.
    ''' </summary>
    Public Function Bill_Sundry2_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry2_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=2  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry2_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME for the sundry row with serial 3. It uses the same single-hop query as
    ''' BS_Print_Name with the serial written into the text.
    ''' </summary>
    Public Function Bill_Sundry3_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry3_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=3  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry3_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME for the sundry row with serial 4, or "" when the row, its master or
    ''' the print name is missing.
    ''' </summary>
    Public Function Bill_Sundry4_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry4_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=4  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry4_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME for the sundry row with serial 5. The query text carries a single
    ''' space before AND, while the others carry two, and that spacing makes no difference to the
    ''' SQL.
    ''' </summary>
    Public Function Bill_Sundry5_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry5_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=5 AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry5_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME for the sundry row with serial 6. TMPSRNO is accepted only to match
    ''' the signature of the other functions.
    ''' </summary>
    Public Function Bill_Sundry6_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry6_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=6  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry6_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME for the sundry row with serial 7. It reopens the shared recordset,
    ''' just as every other function here does.
    ''' </summary>
    Public Function Bill_Sundry7_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry7_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=7  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry7_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME for the sundry row with serial 8, or "" when nothing matches.
    ''' </summary>
    Public Function Bill_Sundry8_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry8_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=8  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry8_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME for the sundry row with serial 9, with the serial fixed in the SQL.
    ''' </summary>
    Public Function Bill_Sundry9_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry9_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=9  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry9_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the PRINTNAME for the sundry row with serial 10. As with the other numbered print
    ''' names, a NULL result gives "".
    ''' </summary>
    Public Function Bill_Sundry10_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Bill_Sundry10_Print_Name = ""
        Dim SQLQUERY As String
        SQLQUERY = "SELECT PRINTNAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2" & _
        " WHERE TRANTYPE=2 AND SRNO=10  AND VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Bill_Sundry10_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Maps the integer code in V13 of the sundry row at TMPSRNO to a short label: 1 gives PMU, 2
    ''' gives PAU, 3 gives % and 5 gives PSU. A code of 0, 4 or any other value gives a single
    ''' space, while no row or a NULL V13 gives "", so a caller can tell a missing row from an
    ''' unmapped code.
    ''' </summary>
    Public Function BS_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_Basis = ""

        Dim SQLQUERY As String
        ' Unlike the amount functions, this query takes its serial from TMPSRNO, so it works for
        ' any sundry row.
        SQLQUERY = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The tests run in order on the late-bound field value. For example, a V13 of 3
                ' fails the first three comparisons, then matches and returns "%".
                If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                    BS_Basis = " "
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                    BS_Basis = "PMU"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 2 Then
                    BS_Basis = "PAU"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 3 Then
                    BS_Basis = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 5 Then
                    BS_Basis = "PSU"
                Else
                    BS_Basis = " "
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Same mapping as BS_Basis but with the serial fixed at 1 and TMPSRNO ignored. One difference
    ''' is that code 0 returns "" here instead of a single space.
    ''' </summary>
    Public Function Bill_Sundry1_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry1_Basis = ""

        Dim SQLQUERY As String
        SQLQUERY = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQUERY, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim mItem As String = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' This branch returns an empty string, while BS_Basis returns " " for the same
                ' code. A layout that moves between the two functions may therefore show different
                ' spacing.
                If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                    Bill_Sundry1_Basis = ""
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                    Bill_Sundry1_Basis = "PMU"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 2 Then
                    Bill_Sundry1_Basis = "PAU"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 3 Then
                    Bill_Sundry1_Basis = "%"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 5 Then
                    Bill_Sundry1_Basis = "PSU"
                Else
                    ' Any code other than 0, 1, 2, 3 or 5 still returns a single space, which
                    ' matches BS_Basis.
                    Bill_Sundry1_Basis = " "
                End If
            End If
        End If

    End Function


End Class
