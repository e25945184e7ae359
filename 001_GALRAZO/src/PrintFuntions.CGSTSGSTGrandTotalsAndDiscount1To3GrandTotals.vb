' Formats voucher-level GST, cess, discount and line-item totals as strings for printing. Each
' function takes a voucher code and a line serial number, and returns an empty string when no
' usable value is found. Every function runs its SQL through the single shared
' DatabaseHandles.CacheRecordset on CacheConnection, closing it first if it is open. Calls must
' therefore run one at a time, and a caller still reading that recordset loses its rows. GST and
' cess totals read gstsummary and fall back to GSTSummaryOtherVch; line subtotals sum TRAN2 rows
' up to the given serial number; discount totals sum DiscountMarkup.
Imports ADODB

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the voucher's total cgstamt as a positive amount with two decimals from
    ''' NumberToWords.FormatAmount. It returns an empty string when neither gstsummary nor
    ''' GSTSummaryOtherVch gives a non-null total.
    ''' </summary>
    Public Function CGST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        CGST_Grand_Total = ""
        Dim SQLSTRING As String
        ' The HAVING clause turns a voucher with no gstsummary rows, or only null cgstamt values,
        ' into zero rows instead of one null row. RecordCount then drops to 0 and the Else branch
        ' below tries GSTSummaryOtherVch.
        SQLSTRING = "SELECT sum(cgstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & "  having  Sum(cgstamt)  is not null  "
        ' Closing first is required because the recordset is shared across all these functions,
        ' and ADO raises an error when Open is called on a recordset that is already open.
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim massage As String
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                CGST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                ' A negative sum is printed as its absolute value. For example, a total of -150.5
                ' is multiplied by -1 and 150.5 is formatted with two decimals, replacing the
                ' first formatted value.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                    CGST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * (-1), 2)
                End If
            End If
        Else

            ' This fallback query has no HAVING clause, so a voucher missing here too returns one
            ' null row. The IsDBNull check then leaves the result as an empty string.
            SQLSTRING = "SELECT sum(cgstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    CGST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        CGST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * (-1), 2)
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the voucher's cgstamt total in words through NumberToWords.ToCurrencyWords. The two
    ''' extra strings for that call come from the master1 row linked to the voucher's TRAN1 record.
    ''' </summary>
    Public Function CGST_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        CGST_In_Words = ""
        Dim CCStr, SUCCStr, SQLSTRING As String
        ' Looks up printname and T1 of the master1 row whose code equals TRAN1.v23 for this
        ' voucher. They become the second and third arguments of ToCurrencyWords.
        SQLSTRING = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        SQLSTRING = SQLSTRING & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        SQLSTRING = SQLSTRING & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' Only the first TRAN1 row is read. With no TRAN1 row or null columns, CCStr and SUCCStr
        ' stay Nothing and are passed on unchanged.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            CCStr = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccstring").Value), Nothing, CStr(DatabaseHandles.CacheRecordset.Fields("ccstring").Value))
            SUCCStr = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value), Nothing, CStr(DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value))
        End If
        ' Without a HAVING clause this aggregate returns one row even when nothing matches. The
        ' null test therefore sits in the outer condition, so a null sum also falls through to the
        ' GSTSummaryOtherVch query.
        SQLSTRING = "SELECT sum(cgstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim massage As String
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The raw sum is passed with its sign unchanged; unlike CGST_Grand_Total,
                ' negatives are not flipped before conversion.
                CGST_In_Words = NumberToWords.ToCurrencyWords(DatabaseHandles.CacheRecordset.Fields(0).Value, CCStr, SUCCStr)
            End If
        Else
            SQLSTRING = "SELECT sum(cgstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' Reached only when gstsummary gave no non-null total; a null here leaves the
                    ' empty string set at the start.
                    CGST_In_Words = NumberToWords.ToCurrencyWords(DatabaseHandles.CacheRecordset.Fields(0).Value, CCStr, SUCCStr)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Works like CGST_Grand_Total on sgstamt. It reads gstsummary first and falls back to
    ''' GSTSummaryOtherVch when the HAVING clause leaves no row. Negative totals are printed as
    ''' their absolute value.
    ''' </summary>
    Public Function SGST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        SGST_Grand_Total = ""
        Dim SQLSTRING As String
        SQLSTRING = "SELECT SUM(sgstamt)  FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & "  having  Sum(sgstamt)  is not null  "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim massage As String
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                SGST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                ' For example, -75 becomes 75 before formatting, so the printed total carries no
                ' minus sign.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                    SGST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * (-1), 2)
                End If
            End If
        Else

            ' The fallback has no HAVING clause; a null sum here is caught by the IsDBNull test
            ' and yields an empty string.
            SQLSTRING = "SELECT SUM(sgstamt)  FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    SGST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        SGST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * (-1), 2)
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Works like CGST_In_Words on sgstamt. It first reads the two master1 strings for the voucher,
    ''' then converts the gstsummary total, or the GSTSummaryOtherVch total when that is null.
    ''' </summary>
    Public Function SGST_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        SGST_In_Words = ""
        Dim CCStr, SUCCStr, SQLSTRING As String
        SQLSTRING = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        SQLSTRING = SQLSTRING & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        SQLSTRING = SQLSTRING & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' If TRAN1 has no row for the voucher, both strings stay Nothing for the ToCurrencyWords
        ' call.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            CCStr = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccstring").Value), Nothing, CStr(DatabaseHandles.CacheRecordset.Fields("ccstring").Value))
            SUCCStr = If(IsDBNull(DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value), Nothing, CStr(DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value))
        End If
        SQLSTRING = "SELECT SUM(sgstamt)  FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim massage As String
        massage = ""
        ' The outer null test is what routes an empty gstsummary result to the fallback, because
        ' this query returns one null row rather than none.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                SGST_In_Words = NumberToWords.ToCurrencyWords(DatabaseHandles.CacheRecordset.Fields(0).Value, CCStr, SUCCStr)
            End If
        Else
            SQLSTRING = "SELECT SUM(sgstamt)  FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    SGST_In_Words = NumberToWords.ToCurrencyWords(DatabaseHandles.CacheRecordset.Fields(0).Value, CCStr, SUCCStr)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the voucher's sgstamt total with the same gstsummary-then-GSTSummaryOtherVch lookup
    ''' as SGST_Grand_Total. A negative sum is handed to FormatAmount as is instead of being
    ''' flipped, so -40 and 40 give different strings here.
    ''' </summary>
    Public Function SGST_UTGST_Amount_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        SGST_UTGST_Amount_Sub_Total = ""
        Dim SQLSTRING As String
        ' The HAVING clause gives zero rows when the sum is null, which sends control to the Else
        ' branch.
        SQLSTRING = "SELECT sum(sgstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & "  having  Sum(sgstamt)  is not null  "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim massage As String
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                SGST_UTGST_Amount_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        Else
            SQLSTRING = "SELECT sum(sgstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    SGST_UTGST_Amount_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Totals SurchargeAmt for the voucher from gstsummary, or from GSTSummaryOtherVch when that
    ''' yields a null sum. Both branches of the sign test format the same value, so a negative total
    ''' reaches FormatAmount with its sign.
    ''' </summary>
    Public Function Cess_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cess_Sub_Total = ""
        Dim SQLSTRING As String
        SQLSTRING = "SELECT sum(SurchargeAmt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim massage As String
        massage = ""
        ' No HAVING clause here, so the null check in this condition decides the fallback: no
        ' gstsummary rows gives one null row and moves to the Else branch.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Cess_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                    Cess_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                End If
            End If
        Else

            ' A voucher absent from both tables ends with the empty string set at the start of the
            ' function.
            SQLSTRING = "SELECT sum(SurchargeAmt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Cess_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        Cess_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Cess_Sub_Total applied to ACessAmt: gstsummary first, GSTSummaryOtherVch when
    ''' the gstsummary sum is null, sign kept as stored.
    ''' </summary>
    Public Function Add_Cess_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Add_Cess_Sub_Total = ""
        Dim SQLSTRING As String
        SQLSTRING = "SELECT sum(ACessAmt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim massage As String
        massage = ""
        ' The fallback is chosen by the null test rather than by RecordCount, because an aggregate
        ' without GROUP BY or HAVING always returns a row.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Add_Cess_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                    Add_Cess_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                End If
            End If
        Else
            ' A null sum in the fallback table leaves the result as an empty string.
            SQLSTRING = "SELECT sum(ACessAmt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    Add_Cess_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                    If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                        Add_Cess_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns a running subtotal of V3 over TRAN2 rows with TRANTYPE 1, from the first line up to
    ''' and including the line numbered TMPSRNO. It is printed as a positive amount, and there is no
    ''' fallback table.
    ''' </summary>
    Public Function Amount_Before_GST_Tax_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Amount_Before_GST_Tax_Sub_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        ' For example, lines with SRNO 1, 2 and 3 holding V3 of 100, 200 and 50, with TMPSRNO = 2,
        ' sum to 300. Lines after TMPSRNO are excluded.
        SQLSTRING = "SELECT SUM(V3)  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Amount_Before_GST_Tax_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
                ' A negative running total such as -300 is multiplied by -1 and printed as 300.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                    Amount_Before_GST_Tax_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value * (-1), 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the running sum of V21 over the same TRAN2 rows, TRANTYPE 1 and SRNO up to TMPSRNO.
    ''' It is formatted by KPPriceFormat instead of FormatAmount, with the sign left as stored.
    ''' </summary>
    Public Function List_Price_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        List_Price_Sub_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        SQLSTRING = "SELECT SUM(V21)  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                List_Price_Sub_Total = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the running list-price total with GST for lines up to TMPSRNO, formatted by
    ''' KPPriceFormat.
    ''' </summary>
    Public Function List_Price_Sub_Total_With_GST(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        List_Price_Sub_Total_With_GST = ""
        Dim SQLSTRING As String
        Dim massage As String
        ' Per line, V21 is multiplied by the absolute value of v145, and the sums of V15, V16 and
        ' V17 are added. For example, one line with V21 = 10, v145 = -3, V15 = 2, V16 = 2, V17 = 0
        ' gives 30 + 4 = 34. In SQL, if any of the four sums is null the whole expression is null,
        ' and the function returns an empty string.
        SQLSTRING = "SELECT  SUM(V21 * (iif (v145 <0 , v145*-1,v145))) + SUM(V15)+sum(v16)+sum(v17)    FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                List_Price_Sub_Total_With_GST = KPPriceFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the running sum of v22 for TRANTYPE 1 lines up to TMPSRNO, with two decimals and its
    ''' sign kept.
    ''' </summary>
    Public Function Discount_Amt_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Discount_Amt_Sub_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        SQLSTRING = "SELECT SUM(v22)  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Discount_Amt_Sub_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Walks every DiscountMarkup row of the voucher and adds its DiscountAmount1 to a running
    ''' total. The amount is negated when the matching TRAN2 line's quantity expression is negative.
    ''' With no DiscountMarkup rows the result stays an empty string.
    ''' </summary>
    Public Function Discount1_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Discount1_Grand_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        ' For each discount row, the qty column is the sum of V145 * -1 over the TRAN2 line with
        ' the same voucher and a serial number equal to itemsrno.
        SQLSTRING = "select DiscountAmount1 as disc , " & _
                " (select sum(V145 * -1) from tran2  where trantype = 1 and  vchcode = d.vchcode  and  srno = d.itemsrno ) as qty  " & _
                " from DiscountMarkup as d where   VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The total is seeded with "0" so that the first CDbl conversion below has a number to
            ' parse.
            Discount1_Grand_Total = "0"
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                    ' Rows whose disc is null are skipped. For example, rows (disc 10, qty 2) and
                    ' (disc 5, qty -1) give 0 + 10 = 10, then 10 + (-5) = 5, formatted with two
                    ' decimals.
                    If DatabaseHandles.CacheRecordset.Fields(1).Value < 0 Then
                        ' The running total is kept as a formatted string and read back with CDbl
                        ' on each pass, so FormatAmount's output must convert back to a number.
                        Discount1_Grand_Total = NumberToWords.FormatAmount(CDbl(Discount1_Grand_Total) + CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value) * (-1), 2)
                    Else
                        Discount1_Grand_Total = NumberToWords.FormatAmount(CDbl(Discount1_Grand_Total) + CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
                    End If
                End If
                ' Advancing is required for the loop to reach EOF; without MoveNext it would
                ' repeat the first row forever.
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
    End Function
    ''' <summary>
    ''' Returns the plain sum of DiscountAmount1 for the voucher. It does not change sign by line
    ''' quantity, so it can differ from Discount1_Grand_Total when some qty values are negative.
    ''' </summary>
    Public Function Discount1_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Discount1_Amt_Grand_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        ' GROUP BY vchcode yields no row at all when the voucher has no DiscountMarkup rows, so
        ' RecordCount is 0 and the result stays empty. If all amounts are null, the single row is
        ' null and is caught below.
        SQLSTRING = "select sum(DiscountAmount1) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Discount1_Amt_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the sum of DiscountAmount2 for the voucher with two decimals, with no sign change by
    ''' line quantity.
    ''' </summary>
    Public Function Discount2_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Discount2_Grand_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        SQLSTRING = "select sum(DiscountAmount2) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Discount2_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Runs the same query as Discount2_Grand_Total, so for a given voucher both functions return
    ''' the same string.
    ''' </summary>
    Public Function Discount2_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Discount2_Amt_Grand_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        SQLSTRING = "select sum(DiscountAmount2) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Discount2_Amt_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the sum of DiscountAmount3 for the voucher with two decimals; an empty string when
    ''' no DiscountMarkup row exists or all amounts are null.
    ''' </summary>
    Public Function Discount3_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Discount3_Grand_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        SQLSTRING = "select sum(DiscountAmount3) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "
        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Discount3_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Runs the same query as Discount3_Grand_Total, so both return the same string for a voucher.
    ''' </summary>
    Public Function Discount3_Amt_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Discount3_Amt_Grand_Total = ""
        Dim SQLSTRING As String
        Dim massage As String
        SQLSTRING = "select sum(DiscountAmount3) as disc  from DiscountMarkup where   VCHCODE=" & TMPVCHCODE & " group by vchcode "

        If DatabaseHandles.CacheRecordset.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLSTRING, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        massage = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Discount3_Amt_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2)
            End If
        End If
    End Function

End Class
