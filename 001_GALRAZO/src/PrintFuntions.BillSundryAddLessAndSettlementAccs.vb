' Turns rows of TRAN1, TRAN2, MASTER1 and SETTLEMENT into short display strings for a printed
' voucher. Each function takes a voucher code and a serial number and returns a String. Every
' function runs one or two SELECTs through the shared DatabaseHandles.Recordset2 on Connection2,
' closing it first if open, and reads only field 0 of the row Open lands on. Because they share
' that recordset, calls must not overlap, and any caller holding rows in Recordset2 loses them on
' each call. Every function starts from an empty string, so a missing row leaves the result as "".
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Classifies the bill sundry stored at serial number 2 of the voucher's TRAN2 rows with
    ''' TRANTYPE=2. It returns "*" when that row's v26 is 0, and otherwise "ADD" or "LESS" taken
    ''' from MASTER1.v1 of the row's mastercode1. Every other case gives "". The functions for
    ''' serial numbers 3 to 10 below repeat this body with only the literal serial number changed.
    ''' </summary>
    Function Bill_Sundry2_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Assigning to the function name sets the return value. Starting from "" means no TRAN2
        ' row, no MASTER1 row, a DBNull v1, or a v1 other than 0 or 1 all return an empty string.
        Bill_Sundry2_Type_Add_Less = ""
        ' TMPVCHCODE is a Long, so the concatenated text is a plain integer literal. The trailing
        ' & "" adds nothing to the string.
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=2 AND VCHCODE=" & TMPVCHCODE & ""
        ' State 1 is adStateOpen. ADO refuses to Open a recordset that is already open, so
        ' whatever an earlier call left in Recordset2 is closed before reuse.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Only the row Open positions on is inspected. With no ORDER BY, if several TRAN2 rows
        ' share this voucher, type and serial number, the query does not fix which of them is
        ' read.
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' When no row matches, both lookups are skipped and the result stays "".
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A zero v26 short-circuits to "*" without touching MASTER1. For example, v26 = 0
            ' gives "*", while v26 = 12.5 falls through to the MASTER1 lookup.
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry2_Type_Add_Less = "*"
            Else
                ' Repeats the same TRAN2 filter as a subquery to reach this sundry's mastercode1,
                ' then reads v1 of that MASTER1 row. The v26 value is no longer needed, so the
                ' recordset can be reused.
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=2 AND VCHCODE=" & TMPVCHCODE & ")"
                ' Same close-before-reopen step as above; this time the first query's recordset is
                ' what gets closed.
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' If the sundry's mastercode1 has no MASTER1 row, the result stays "" even though
                ' v26 was non-zero.
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    ' A DBNull v1 leaves the result "" instead of being compared with 0 or 1.
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        ' Worked example: v26 = 5 and v1 = 0 gives "ADD"; v1 = 1 gives "LESS"; v1
                        ' = 2 matches neither branch and leaves "".
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry2_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry2_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same two-step classification as Bill_Sundry2_Type_Add_Less, with the serial number fixed at
    ''' 3. It returns "*" for a zero v26, "ADD" or "LESS" from MASTER1.v1, or "".
    ''' </summary>
    Function Bill_Sundry3_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry3_Type_Add_Less = ""
        ' The literal 3 appears here and again in the subquery. Changing one without the other
        ' would judge one row's v26 against another row's master.
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=3 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry3_Type_Add_Less = "*"
            Else
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=3 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry3_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry3_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same classification as the serial-2 version, for the sundry at serial number 4 of the
    ''' voucher's TRANTYPE=2 rows.
    ''' </summary>
    Function Bill_Sundry4_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry4_Type_Add_Less = ""
        ' Both this query and the subquery below carry SRNO=4. They must stay in step so that v26
        ' and mastercode1 come from the same sundry row.
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=4 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry4_Type_Add_Less = "*"
            Else
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=4 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry4_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry4_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same classification as the serial-2 version, for the sundry at serial number 5. It returns
    ''' "*", "ADD", "LESS" or "".
    ''' </summary>
    Function Bill_Sundry5_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry5_Type_Add_Less = ""
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=5 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Zero v26 returns "*" at once. No second query runs, so Recordset2 is left holding
            ' the TRAN2 result.
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry5_Type_Add_Less = "*"
            Else
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=5 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry5_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry5_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same classification as the serial-2 version, for the sundry at serial number 6 of the
    ''' voucher.
    ''' </summary>
    Function Bill_Sundry6_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry6_Type_Add_Less = ""
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=6 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry6_Type_Add_Less = "*"
            Else
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=6 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        ' A v1 of 0 maps to "ADD" and 1 to "LESS". Any other stored value leaves
                        ' the result "".
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry6_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry6_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same classification as the serial-2 version, for the sundry at serial number 7 of the
    ''' voucher.
    ''' </summary>
    Function Bill_Sundry7_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry7_Type_Add_Less = ""
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=7 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry7_Type_Add_Less = "*"
            Else
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=7 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry7_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry7_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same classification as the serial-2 version, for the sundry at serial number 8 of the
    ''' voucher.
    ''' </summary>
    Function Bill_Sundry8_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry8_Type_Add_Less = ""
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=8 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry8_Type_Add_Less = "*"
            Else
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=8 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry8_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry8_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same classification as the serial-2 version, for the sundry at serial number 9 of the
    ''' voucher.
    ''' </summary>
    Function Bill_Sundry9_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry9_Type_Add_Less = ""
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=9 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry9_Type_Add_Less = "*"
            Else
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=9 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry9_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry9_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same classification as the serial-2 version, for the sundry at serial number 10, the highest
    ''' serial number these fixed functions cover.
    ''' </summary>
    Function Bill_Sundry10_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry10_Type_Add_Less = ""
        Dim mSQLQuery As String = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=10 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry10_Type_Add_Less = "*"
            Else
                mSQLQuery = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=10 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry10_Type_Add_Less = "ADD"
                        Else
                            If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                                Bill_Sundry10_Type_Add_Less = "LESS"
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns " @ " when MASTER1.v8 of the sundry master at the given serial number is non-zero.
    ''' It returns "" when v8 is zero or DBNull, or when no row matches. Unlike the fixed-serial
    ''' functions above, this one builds TMPSRNO into the query, so one function serves every serial
    ''' number.
    ''' </summary>
    Function At_The_Rate(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        At_The_Rate = ""
        Dim mSQLQuery As String
        ' Both arguments are Longs, so the text stays integer literals. The IN subquery takes
        ' mastercode1 from every TRAN2 row matching the voucher and serial number.
        mSQLQuery = "select v8 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' No matching master leaves the result "", the same as a zero v8.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Example: v8 = 0 gives ""; v8 = 3 gives " @ ". The surrounding spaces are part of
                ' the returned text.
                If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                    At_The_Rate = ""
                Else
                    At_The_Rate = " @ "
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads v4 from the voucher's TRAN1 row and returns the String Rup_1 produces from it with 2
    ''' as the second argument. No row or a DBNull v4 gives "".
    ''' </summary>
    Function Cash_Tendered(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cash_Tendered = ""
        ' The filter is on voucher code alone. If more than one TRAN1 row shares it, only the row
        ' Open lands on is used.
        Dim mSQLQuery As String = "select v4 from tran1 where vchcode= " & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The stored value goes to Rup_1 as it is, sign included, unlike the handling in
                ' Cash_to_be_Return.
                Cash_Tendered = Rup_1(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads v5 from the voucher's TRAN1 row and returns its magnitude through Rup_1 with 2 as the
    ''' second argument. No row or a DBNull v5 gives "".
    ''' </summary>
    Function Cash_to_be_Return(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cash_to_be_Return = ""
        Dim mSQLQuery As String = "select v5 from tran1 where vchcode= " & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Sign removal: -150.5 is multiplied by -1 to give 150.5 before Rup_1. 150.5 and 0
                ' go through the else branch unchanged, so this field never reaches Rup_1
                ' negative.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    Cash_to_be_Return = Rup_1(DatabaseHandles.Recordset2.Fields(0).Value * (-1), 2)
                Else
                    Cash_to_be_Return = Rup_1(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the MASTER1 NAME of the account in SETTLEMENT.CASHACC for the voucher. It returns ""
    ''' when there is no settlement row, no matching master, or a DBNull name. The next five
    ''' functions keep this shape and differ only in the SETTLEMENT column they read.
    ''' </summary>
    Function Settelment_Acc1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Settelment_Acc1 = ""
        ' IN covers every SETTLEMENT row of the voucher. Only the first MASTER1 row returned is
        ' read, and with no ORDER BY the query does not fix which one that is.
        Dim mSQLQuery As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CASHACC   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Fields(0).Value is an Object, and assigning it to the String result converts it
                ' implicitly.
                Settelment_Acc1 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Settelment_Acc1, but the account code comes from SETTLEMENT.CARD1ACC.
    ''' </summary>
    Function Settelment_Acc2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Settelment_Acc2 = ""
        Dim mSQLQuery As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CARD1ACC   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Settelment_Acc2 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Settelment_Acc1, but the account code comes from SETTLEMENT.CARD2ACC.
    ''' </summary>
    Function Settelment_Acc3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Settelment_Acc3 = ""
        Dim mSQLQuery As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CARD2ACC    FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Settelment_Acc3 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Settelment_Acc1, but the account code comes from SETTLEMENT.CARD3ACC.
    ''' </summary>
    Function Settelment_Acc4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Settelment_Acc4 = ""
        Dim mSQLQuery As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CARD3ACC    FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Settelment_Acc4 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Settelment_Acc1, but the account code comes from SETTLEMENT.CHEQUEACC.
    ''' </summary>
    Function Settelment_Acc5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Settelment_Acc5 = ""
        Dim mSQLQuery As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT CHEQUEACC   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Settelment_Acc5 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Settelment_Acc1, but the account code comes from SETTLEMENT.PARTYACC.
    ''' </summary>
    Function Settelment_Party_Acc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Settelment_Party_Acc = ""
        Dim mSQLQuery As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT PARTYACC  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Settelment_Party_Acc = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Runs the same query text as Settelment_Party_Acc, so both return the same name for a given
    ''' voucher. Editing one query does not change the other.
    ''' </summary>
    Function Settelment_Details_Party(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Settelment_Details_Party = ""
        Dim mSQLQuery As String = "SELECT NAME FROM MASTER1 WHERE  CODE IN (SELECT PARTYACC  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(mSQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Settelment_Details_Party = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
End Class
