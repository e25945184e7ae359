' Builds the figures printed for a voucher's bill sundries by querying TRAN2 and MASTER1 through
' the shared DatabaseHandles.Recordset2 on Connection2. The subtotal functions add the trantype 1
' rows' v11 total to the negated v2 total of trantype 2 rows numbered below a cutoff, subtract
' those rows' v1 total, and pass the result to NumberToWords.FormatAmount. The type functions
' return "*", "ADD", "LESS" or an empty string from the sundry row's v26 flag and its master's v1
' value. Every function closes and reopens the one shared recordset, so calls must run one at a
' time, and any row a caller had open on Recordset2 is lost.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the formatted V7 value of the trantype 2 row with serial 10 for the voucher, or an
    ''' empty string when no such row exists or V7 is NULL.
    ''' </summary>
    Public Function Bill_Sundry10_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' The empty string stays the result whenever neither condition below is met.
        Bill_Sundry10_Percentage = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        ' The serial is fixed at 10, so TMPSRNO has no effect here; the voucher code is
        ' concatenated straight into the SQL as a number.
        sSQL = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=10 AND VCHCODE=" & TMPVCHCODE & ""
        ' Recordset2 is shared by every function in this class, and ADO refuses to Open a
        ' recordset that is already open (State 1), so it is closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        ' If several rows match, only the first row's value is read.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' The field is converted with CDbl before formatting, so a non-numeric V7 would
                ' raise a conversion error rather than produce an empty string.
                Bill_Sundry10_Percentage = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the running subtotal for a voucher up to, but not including, the bill sundry with
    ''' serial TMPSRNO. It is computed as the item total plus the sign-flipped v2 of earlier
    ''' sundries minus their v1, and formatted by FormatAmount.
    ''' </summary>
    Public Function BS_SubTotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_SubTotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        ' Each scalar subquery is correlated to the outer row's vchcode; this first one totals v11
        ' over every trantype 1 row of the voucher, with no serial limit.
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' The comparison is strict, so the sundry at TMPSRNO itself is left out. Multiplying v2 by
        ' -1 inside the SUM lets the later addition act as a subtraction of the stored v2 values.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno< " & TMPSRNO & "),"
        ' The outer query groups TRAN2 by vchcode, so a voucher that has rows yields exactly one
        ' result row and the three subqueries are evaluated once for it. A voucher with no TRAN2
        ' rows yields no row at all.
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno< " & TMPSRNO & ")" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        ' Closing the shared recordset first discards whatever an earlier call left open on it.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        ' The zero defaults are the result used when the query returns no row, giving FormatAmount
        ' an input of 0.
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' SUM returns NULL when no rows match its filter, for example a voucher with no
            ' sundries below the cutoff, so each NULL is treated as 0 instead of being assigned.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' Example: items with v11 of 1000 and 500, sundry 1 with v2 -100 and v1 0, and sundry 2
        ' with v2 0 and v1 40. With TMPSRNO 3, Bamt1 is 1500, Bamt2 is 100 and Bamt3 is 40, so
        ' 1560 is passed to FormatAmount with 2.
        BS_SubTotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation as BS_SubTotal, but with the serial cutoff hard-coded to 1; TMPSRNO is
    ''' accepted and ignored.
    ''' </summary>
    Public Function Bill_Sundry1_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry1_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' With a cutoff of 1, only trantype 2 rows numbered below 1 take part. The result is
        ' therefore just the trantype 1 v11 total unless such rows exist.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<1),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<1)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0

        ' NULL sums fall back to zero exactly as in BS_SubTotal.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' With the earlier example data, this yields 1500, since neither sundry is numbered below
        ' 1.
        Bill_Sundry1_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation as BS_SubTotal with the cutoff fixed at 2, so only sundry rows numbered
    ''' below 2 count; TMPSRNO is ignored.
    ''' </summary>
    Public Function Bill_Sundry2_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry2_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' The fixed "srno<2" must match in both this subquery and the next, or the v2 and v1
        ' totals would cover different sundries.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<2),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<2)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' With the earlier example data, sundry 1 contributes +100 and sundry 2 is excluded, so
        ' 1600 is formatted.
        Bill_Sundry2_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation with the cutoff fixed at 3; TMPSRNO is ignored.
    ''' </summary>
    Public Function Bill_Sundry3_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry3_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' Rows numbered 0 through 2 fall under this strict cutoff, if serials start at 0.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<3),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<3)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' With the earlier example data, both sundries count, giving 1500 + 100 - 40 = 1560, the
        ' same as BS_SubTotal called with TMPSRNO 3.
        Bill_Sundry3_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation with the cutoff fixed at 4; TMPSRNO is ignored.
    ''' </summary>
    Public Function Bill_Sundry4_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry4_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' Only the literal in these two subqueries differs from the neighbouring functions; the
        ' rest of the body is identical.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<4),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<4)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' Any NULL sum has already been replaced by zero, so a voucher with only item rows formats
        ' its item total.
        Bill_Sundry4_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation with the cutoff fixed at 5; TMPSRNO is ignored.
    ''' </summary>
    Public Function Bill_Sundry5_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry5_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' Rows with serial 5 and above are excluded from both the v2 and v1 totals.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<5),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<5)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' The result string comes from FormatAmount, with 2 passed as its second argument, as in
        ' every subtotal function here.
        Bill_Sundry5_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation with the cutoff fixed at 6; TMPSRNO is ignored.
    ''' </summary>
    Public Function Bill_Sundry6_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry6_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' The strict "<6" leaves out the sixth sundry itself.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<6),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<6)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' A voucher with no TRAN2 rows returns the formatted zero, not an empty string.
        Bill_Sundry6_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation with the cutoff fixed at 7; TMPSRNO is ignored.
    ''' </summary>
    Public Function Bill_Sundry7_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry7_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' The literal 7 must be kept in step in both subqueries.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<7),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<7)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' The subtotal is formatted only after all three amounts are settled.
        Bill_Sundry7_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation with the cutoff fixed at 8; TMPSRNO is ignored.
    ''' </summary>
    Public Function Bill_Sundry8_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry8_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' Sundries numbered below 8 take part in both totals.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<8),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<8)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' Gives the same figure as BS_SubTotal called with TMPSRNO 8.
        Bill_Sundry8_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation with the cutoff fixed at 9; TMPSRNO is ignored.
    ''' </summary>
    Public Function Bill_Sundry9_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry9_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' The sign flip on v2 is applied per row before summing, as in the other subtotal queries.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<9),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<9)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' Gives the same figure as BS_SubTotal called with TMPSRNO 9.
        Bill_Sundry9_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Same calculation with the cutoff fixed at 10; TMPSRNO is ignored. It pairs with
    ''' Bill_Sundry10_Percentage, which reads the row at serial 10.
    ''' </summary>
    Public Function Bill_Sundry10_Subtotal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry10_Subtotal = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        Dim Bamt1 As Double
        Dim Bamt2 As Double
        Dim Bamt3 As Double
        sSQL = "select (select sum(t1.v11) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1),"
        ' The strict "<10" excludes the tenth sundry, so this is the amount before that sundry
        ' applies.
        sSQL = sSQL & "(select sum(t2.v2 * - 1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<10),"
        sSQL = sSQL & "(select sum(t2.v1) from tran2 as t2  where t2.vchcode=tran2.vchcode and t2.trantype=2 and t2.srno<10)" & _
            "  from tran2 where vchcode=" & TMPVCHCODE & " group by vchcode"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        strStatus = ""
        Bamt1 = 0
        Bamt2 = 0
        Bamt3 = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Bamt1 = DatabaseHandles.Recordset2.Fields(0).Value
            Else
                Bamt1 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) = False Then
                Bamt2 = DatabaseHandles.Recordset2.Fields(1).Value
            Else
                Bamt2 = 0
            End If
            If IsDBNull(DatabaseHandles.Recordset2.Fields(2).Value) = False Then
                Bamt3 = DatabaseHandles.Recordset2.Fields(2).Value
            Else
                Bamt3 = 0
            End If
        End If
        ' Gives the same figure as BS_SubTotal called with TMPSRNO 10.
        Bill_Sundry10_Subtotal = NumberToWords.FormatAmount(Bamt1 + Bamt2 - Bamt3, 2)
    End Function
    ''' <summary>
    ''' Classifies the trantype 2 row at serial TMPSRNO. It returns "*" when its v26 is zero;
    ''' otherwise it looks up the referenced MASTER1 row and returns "ADD" for v1 0, "LESS" for v1
    ''' 1, and an empty string for any other value, a NULL value or a missing row.
    ''' </summary>
    Public Function BS_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_Type_Add_Less = ""
        Dim sSQL As String = ""
        Dim sSQL1 As String = ""
        Dim strStatus As String
        ' First query: read only the v26 flag of the one sundry row identified by voucher and
        ' serial.
        sSQL = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        ' When no sundry row exists, the function returns the empty string without running the
        ' second query.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' AndAlso keeps a NULL v26 from being compared with 0. A NULL or non-zero v26 falls
            ' through to the master lookup.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False AndAlso DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                BS_Type_Add_Less = "*"
            Else
                ' The master row is found through the sundry's mastercode1. IN tolerates several
                ' matching codes, but only the first returned row is read below.
                sSQL1 = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ")"
                ' Reusing the shared recordset discards the v26 result, which is no longer needed
                ' once this branch is taken.
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(sSQL1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
                strStatus = ""
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        ' Only the values 0 and 1 are mapped; any other v1 leaves the result as
                        ' the empty string.
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            BS_Type_Add_Less = "ADD"
                        ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                            BS_Type_Add_Less = "LESS"
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same logic as BS_Type_Add_Less with the serial fixed at 1; TMPSRNO is accepted and ignored.
    ''' </summary>
    Public Function Bill_Sundry1_Type_Add_Less(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry1_Type_Add_Less = ""
        Dim sSQL As String = ""
        Dim strStatus As String
        ' The serial literal 1 appears here and again in the master lookup, and both must stay
        ' equal.
        sSQL = "SELECT v26 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A zero v26 gives "*" and skips the master lookup; a NULL or non-zero v26 goes on to
            ' it.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False AndAlso DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                Bill_Sundry1_Type_Add_Less = "*"
            Else
                ' The sSQL variable is overwritten for the second query, since the first query
                ' text is no longer needed.
                sSQL = "select v1 from master1 where code in (SELECT mastercode1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ")"
                If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
                strStatus = ""
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                        ' The same 0 to "ADD" and 1 to "LESS" mapping as in BS_Type_Add_Less;
                        ' other values give an empty string.
                        If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then
                            Bill_Sundry1_Type_Add_Less = "ADD"
                        ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                            Bill_Sundry1_Type_Add_Less = "LESS"
                        End If
                    End If
                End If
            End If
        End If
    End Function
End Class
