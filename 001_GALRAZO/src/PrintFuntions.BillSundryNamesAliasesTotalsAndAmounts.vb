' Looks up, for one voucher code, the masters linked to its bill-sundry rows (TRAN2 rows with
' TRANTYPE 2) by serial number, along with the amounts on those rows and two voucher-wide totals,
' and returns each as text for printing. Every method builds its own SQL text, closes the shared
' CacheRecordset if it is open, reopens it over CacheConnection and reads one field of the row it
' lands on. Because all of them reuse that single recordset, each call discards the previous
' result, so a caller must copy a value out before the next call. The numbered variants fix the
' serial number in the SQL text, while BS_Alias and BS_Amount build it from TMPSRNO. Amounts are
' passed to NumberToWords.FormatAmount with two decimals after the sign is dropped, and a missing
' row or null value yields an empty string, or "0.00" for the discount total.
Partial Public Class PrintFuntions

 
    ''' <summary>
    ''' Returns the NAME of the master referenced by the bill-sundry row with SRNO 4 of voucher
    ''' TMPVCHCODE, or an empty string when no such row exists or the name is null. The serial
    ''' number is fixed at 4 in the SQL text and is not taken from TMPSRNO.
    ''' </summary>
    Public Function Bill_Sundry4_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Setting the result first means every path that skips the assignments below still returns
        ' "" rather than Nothing.
        Bill_Sundry4_Name = ""

        Dim TMPQUERY As String

        Dim TEMPALIAS As String

        ' The subquery picks MASTERCODE1 from the voucher's type 2 rows at this serial. TMPVCHCODE
        ' is a Long, so concatenation inserts its decimal digits; for example, 1205 produces
        ' "...AND VCHCODE=1205) ".
        TMPQUERY = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=4 AND VCHCODE=" & TMPVCHCODE & ") "
        ' State 1 is the ADO open state. Calling Open on an already open recordset raises an
        ' error, so whatever the previous call left in CacheRecordset is closed and lost here.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        ' The recordset is opened with a dynamic cursor and optimistic locking on the shared
        ' CacheConnection, and every lookup in this class uses the same options.
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        ' The field is read only when RecordCount reports a positive count. With zero rows, the ""
        ' set at the top is returned.
        If CacheRecordset.RecordCount > 0 Then
            ' IsDBNull guards the implicit conversion to String, which would throw on a DBNull
            ' NAME.
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                ' Reads the row the cursor sits on right after Open. If several master codes match
                ' the subquery, only that first row's name is returned.
                Bill_Sundry4_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry4_Name = ""
            End If
        End If

    End Function

    ''' <summary>
    ''' Same lookup as Bill_Sundry4_Name, but with serial number 5 fixed in the query, so it returns
    ''' the NAME of the master on the voucher's fifth bill-sundry row or "".
    ''' </summary>
    Public Function Bill_Sundry5_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry5_Name = ""

        Dim TMPQUERY As String

        Dim TEMPALIAS As String

        TMPQUERY = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=5 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry5_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry5_Name = ""
            End If
        End If

    End Function
    ''' <summary>
    ''' Same lookup with serial number 6 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry6_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry6_Name = ""

        Dim TMPQUERY As String

        Dim TEMPALIAS As String

        TMPQUERY = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=6 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry6_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry6_Name = ""
            End If
        End If

    End Function
    ''' <summary>
    ''' Same lookup with serial number 7 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry7_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry7_Name = ""

        Dim TMPQUERY As String

        Dim TEMPALIAS As String

        TMPQUERY = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=7 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry7_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry7_Name = ""
            End If
        End If

    End Function
    ''' <summary>
    ''' Same lookup with serial number 8 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry8_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry8_Name = ""

        Dim TMPQUERY As String

        Dim TEMPALIAS As String

        TMPQUERY = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=8 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry8_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry8_Name = ""
            End If
        End If

    End Function
    ''' <summary>
    ''' Same lookup with serial number 9 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry9_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry9_Name = ""

        Dim TMPQUERY As String

        Dim TEMPALIAS As String

        TMPQUERY = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=9 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry9_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry9_Name = ""
            End If
        End If

    End Function
    ''' <summary>
    ''' Same lookup with serial number 10 fixed in the query text. SRNO is compared as a number, so
    ''' 10 does not match serial 1 or any other prefix.
    ''' </summary>
    Public Function Bill_Sundry10_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry10_Name = ""

        Dim TMPQUERY As String

        Dim TEMPALIAS As String

        TMPQUERY = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=10 AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry10_Name = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry10_Name = ""
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the ALIAS column instead of NAME, and is the only alias lookup whose serial number
    ''' comes from TMPSRNO. For example, TMPSRNO 3 with TMPVCHCODE 1205 produces "...SRNO=3 AND
    ''' VCHCODE=1205) ", the same rows that Bill_Sundry3_Alias reads.
    ''' </summary>
    Public Function BS_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        ' Both numbers are concatenated straight into the SQL text, so the query matches whatever
        ' serial the caller passes, including ones no row uses, which leave the "" default.
        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            ' A null ALIAS, which a master without an alias would hold, falls to the Else branch
            ' and yields "".
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                BS_Alias = CacheRecordset.Fields(0).Value
            Else
                BS_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the ALIAS of the master on the voucher's bill-sundry row with serial 1, or "". The
    ''' extra space before AND in the SQL text has no effect on the query.
    ''' </summary>
    Public Function Bill_Sundry1_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry1_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=1  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry1_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry1_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Sums v3 over every TRAN2 row of the voucher, whatever its TRANTYPE, whose MASTERCODE1 refers
    ''' to a master with MASTERTYPE 9 and V2 18. It returns that sum with its sign dropped,
    ''' formatted to two decimals.
    ''' </summary>
    Public Function Discount_Bill_Sundry_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' SQL SUM over no matching rows yields a single row holding NULL, so the IsDBNull check
        ' fails and this "0.00" is what a voucher without such rows returns.
        Discount_Bill_Sundry_Total = "0.00"
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        ' The aggregate is aliased disval, so the field is read by name below rather than by
        ' position.
        TMPQUERY = "select sum(v3) as disval from tran2 where vchcode=" & TMPVCHCODE & " and " & _
                                  "  mastercode1 in (select code from master1 where mastertype=9 and v2=18) "


        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields("disval").Value) = False Then
                ' The sum is formatted once as stored and then overwritten when negative. For
                ' example, a sum of -150.5 ends as FormatAmount(150.5, 2), the same output a sum
                ' of 150.5 gives.
                Discount_Bill_Sundry_Total = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields("disval").Value), 2)
                If CacheRecordset.Fields("disval").Value < 0 Then
                    Discount_Bill_Sundry_Total = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields("disval").Value * -1), 2)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds the IGSTAmt, CGSTAmt and SGSTAmt column sums of the voucher's GSTSUMMARY rows and
    ''' returns the total with its sign dropped, formatted to two decimals, or "" when no total is
    ''' found.
    ''' </summary>
    Public Function Tax_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPQUERY As String
        Dim TEMPALIAS As String
        Tax_Total = ""
        ' In SQL, adding NULL gives NULL, so if any one of the three columns has no non-null value
        ' for the voucher, Taxtotal is NULL and the function returns "". For example, IGST values
        ' all 0, CGST 90 and SGST 90 give 180, but an all-null IGST column gives "".
        TMPQUERY = "select (sum(IGSTAmt) + sum(CGSTAmt) + sum(SGSTAmt)) as Taxtotal from gstsummary where vchcode=" & TMPVCHCODE & "   "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields("Taxtotal").Value) = False Then
                Tax_Total = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields("Taxtotal").Value), 2)
                ' Negative totals are flipped as in Discount_Bill_Sundry_Total, so the value
                ' handed to FormatAmount is never below zero.
                If CacheRecordset.Fields("Taxtotal").Value < 0 Then
                    Tax_Total = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields("Taxtotal").Value * -1), 2)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the ALIAS of the master on the voucher's bill-sundry row with serial 2, or "" when
    ''' there is no row or a null alias.
    ''' </summary>
    Public Function Bill_Sundry2_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry2_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=2  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry2_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry2_Alias = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Alias lookup with serial number 3 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry3_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry3_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=3  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry3_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry3_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Alias lookup with serial number 4 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry4_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry4_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=4  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry4_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry4_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Alias lookup with serial number 5 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry5_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry5_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=5  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry5_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry5_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Alias lookup with serial number 6 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry6_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry6_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=6  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry6_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry6_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Alias lookup with serial number 7 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry7_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry7_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=7  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry7_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry7_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Alias lookup with serial number 8 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry8_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry8_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=8  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry8_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry8_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Alias lookup with serial number 9 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry9_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry9_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=9  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry9_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry9_Alias = ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Alias lookup with serial number 10 fixed in the query text. Like the other lookups, it
    ''' returns the first matching row's alias when several match.
    ''' </summary>
    Public Function Bill_Sundry10_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry10_Alias = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=10  AND VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                Bill_Sundry10_Alias = CacheRecordset.Fields(0).Value
            Else
                Bill_Sundry10_Alias = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns v3 of the voucher's bill-sundry row (TRANTYPE 2) at serial TMPSRNO, with its sign
    ''' dropped and formatted to two decimals. It returns "" when there is no such row or v3 is
    ''' null.
    ''' </summary>
    Public Function BS_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_Amount = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        ' Unlike the name and alias lookups, this reads TRAN2 directly with no MASTER1 subquery.
        ' It therefore returns an amount even when MASTERCODE1 refers to no master.
        TMPQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & "  AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        ' When several TRAN2 rows share this serial and voucher, only the first row's v3 is used,
        ' not their sum.
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                ' Only strictly positive values pass unchanged. Zero and negatives go to the Else
                ' branch, where 0 times -1 stays 0 and -25 becomes 25, so both branches hand
                ' FormatAmount a non-negative number.
                If CacheRecordset.Fields(0).Value > 0 Then
                    BS_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                Else
                    BS_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Amount of the voucher's bill-sundry row with serial 1 fixed in the query, formatted with its
    ''' sign dropped, or "".
    ''' </summary>
    Public Function Bill_Sundry1_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry1_Amount = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=1  AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                If CacheRecordset.Fields(0).Value > 0 Then
                    Bill_Sundry1_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                Else
                    Bill_Sundry1_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Amount lookup with serial number 2 fixed in the query text, following the same sign handling
    ''' as BS_Amount.
    ''' </summary>
    Public Function Bill_Sundry2_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry2_Amount = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=2  AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                If CacheRecordset.Fields(0).Value > 0 Then
                    Bill_Sundry2_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                Else
                    Bill_Sundry2_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Amount lookup with serial number 3 fixed in the query text.
    ''' </summary>
    Public Function Bill_Sundry3_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry3_Amount = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=3  AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                If CacheRecordset.Fields(0).Value > 0 Then
                    Bill_Sundry3_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                Else
                    Bill_Sundry3_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Amount lookup with serial number 4 fixed in the query text. The numbered amount variants in
    ''' this class stop at serial 4; BS_Amount with TMPSRNO covers any serial.
    ''' </summary>
    Public Function Bill_Sundry4_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry4_Amount = ""
        Dim TMPQUERY As String
        Dim TEMPALIAS As String

        TMPQUERY = "SELECT v3 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=4  AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPALIAS = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset.Fields(0).Value) = False Then
                ' For example, a stored v3 of 1200 is formatted as is, while -1200 is turned into
                ' 1200 before formatting, so the printed amount does not show whether the sundry
                ' was added or deducted.
                If CacheRecordset.Fields(0).Value > 0 Then
                    Bill_Sundry4_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
                Else
                    Bill_Sundry4_Amount = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function

End Class
