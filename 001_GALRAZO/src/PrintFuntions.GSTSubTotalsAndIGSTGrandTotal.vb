' Builds printable voucher totals and tax amounts for one voucher code at a time. Each function
' runs SQL over TRAN1, TRAN2, master1, gstsummary or GSTSummaryOtherVch and returns a string that
' stays empty when no value is found. Every function shares DatabaseHandles.Recordset2 on
' Connection2 and closes it if open before each query, so a caller still reading that recordset
' loses its rows after any call here. Amounts go out through NumberToWords.FormatAmount with
' argument 2. The two word functions first read currency names from master1, then pass them with
' the amount to NumberToWords.ToCurrencyWords. The GST summary functions try gstsummary first and
' fall back to GSTSummaryOtherVch when that query yields no row or a NULL sum.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Sums V11 over the TRANTYPE=1 rows of TRAN2 for one voucher. When group printing is on, only
    ''' rows matching the current BasisGrp and BasisValue filter count. The result is returned as a
    ''' positive formatted amount.
    ''' </summary>
    Function Amount_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        ' Without group printing, every TRANTYPE=1 row of the voucher is summed and no basis
        ' filter is applied.
        If GrpPrinting = False Then
            ' For voucher types 5, 31, 6 and 7, rows with srno of 1000 or more are left out of the
            ' sum. Other types sum all rows.
            If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and srno<1000  GROUP BY VCHCODE "
            Else
                SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  GROUP BY VCHCODE "
            End If
        Else
            ' BasisGrp picks the filter column. 0 matches mastercode1 exactly, 1 matches
            ' mastercode1 codes whose master1 parentgrp equals the basis, 2 matches mastercode2,
            ' and 3 matches the text column T21.
            If BasisGrp = 0 Then
                If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                    ' Val turns BasisValue into a number before it is inserted, so "12" gives 12
                    ' and a non-numeric value gives 0.
                    SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1=" & Val(BasisValue) & "  and  srno<1000 GROUP BY VCHCODE "
                Else
                    SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1=" & Val(BasisValue) & " GROUP BY VCHCODE "
                End If
            ElseIf BasisGrp = 1 Then
                If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                    ' The subquery widens the match from one master1 code to every master1 code
                    ' whose parentgrp is the basis value.
                    SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " )  and  srno<1000 GROUP BY VCHCODE "
                Else
                    SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " ) GROUP BY VCHCODE "
                End If
            ElseIf BasisGrp = 2 Then
                If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                    SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode2 = " & Val(BasisValue) & "  and  srno<1000 GROUP BY VCHCODE "
                Else
                    SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode2 = " & Val(BasisValue) & " GROUP BY VCHCODE "
                End If
            ElseIf BasisGrp = 3 Then
                If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                    ' BasisValue is compared as text here, and each single quote is doubled so
                    ' that A'B is sent as 'A''B'.
                    SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and T21 = '" & Replace(BasisValue, "'", "''") & "'  and  srno<1000 GROUP BY VCHCODE "
                Else
                    SQLSTRING = "SELECT SUM(V11) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and T21 = '" & Replace(BasisValue, "'", "''") & "' GROUP BY VCHCODE "
                End If
            End If
        End If
        ' Recordset2 is shared by every function in this class, so an open recordset from an
        ' earlier call must be closed before it can be reopened.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' In ADO, the arguments 2 and 3 request a dynamic cursor and optimistic locking.
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        ' Because of GROUP BY VCHCODE, a voucher with no matching rows returns no row at all, and
        ' the function returns an empty string.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' A negative sum is negated before formatting, so a total of -1500.5 is formatted
                ' from 1500.5.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    ReturnVal = NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Returns the sum of V15, V16 and V17 over the voucher's TRANTYPE=1 rows of TRAN2 as a
    ''' formatted amount, keeping its sign.
    ''' </summary>
    Function GST_Amount_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        ' There is no GROUP BY, so one row always comes back. If any of the three sums is NULL,
        ' the added expression is NULL. For example, 90 + 90 + NULL gives NULL, and the function
        ' returns an empty string.
        SQLSTRING = "SELECT SUM(V15)+sum(v16)+sum(v17) FROM TRAN2 WHERE TRANTYPE=1  AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Spells out the voucher's V15+V16+V17 total in words. It uses currency names taken from the
    ''' master1 record that TRAN1.v23 points to.
    ''' </summary>
    Function GST_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        Dim ccstring2 As String
        ' The two subqueries read printname and T1 of the master1 row whose code is the voucher's
        ' v23. They become the second and third arguments to ToCurrencyWords.
        SQLSTRING = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        SQLSTRING = SQLSTRING & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        SQLSTRING = SQLSTRING & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        Dim ccstring1 As String
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' The names are copied out of Recordset2 now because the next query reopens the same
            ' recordset. A NULL or missing TRAN1 row leaves the variables unassigned.
            If IsDBNull(DatabaseHandles.Recordset2.Fields("ccstring").Value) = False Then ccstring = DatabaseHandles.Recordset2.Fields("ccstring").Value
            If IsDBNull(DatabaseHandles.Recordset2.Fields("ccsubstring").Value) = False Then ccstring1 = DatabaseHandles.Recordset2.Fields("ccsubstring").Value
        End If
        ' The amount uses the same expression as GST_Amount_Sub_Total, so a NULL in any one of the
        ' three sums also gives an empty result here.
        SQLSTRING = "SELECT SUM(V15)+sum(v16)+sum(v17) FROM TRAN2 WHERE TRANTYPE=1  AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring2 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' The raw sum, not a formatted string, is passed along with the two names read
                ' from master1.
                ReturnVal = NumberToWords.ToCurrencyWords((DatabaseHandles.Recordset2.Fields(0).Value), ccstring, ccstring1)
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Formats V11 of the single TRAN2 line picked by voucher code and TMPSRNO, keeping its sign.
    ''' </summary>
    Function GST_Before_Tax(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        ' This is the only query in the class that filters by srno. If several rows match, the
        ' first row of the recordset is used.
        SQLSTRING = "SELECT v11 FROM TRAN2 WHERE TRANTYPE=1 and srno=" & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Returns the voucher's total igstamt from gstsummary, or from GSTSummaryOtherVch when
    ''' gstsummary has no usable total. The sign is kept.
    ''' </summary>
    Function IGST_Amount_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        ' HAVING with no GROUP BY turns a NULL sum into zero rows. A voucher with no gstsummary
        ' rows, or only NULL igstamt values, therefore reaches the Else branch.
        SQLSTRING = "SELECT sum(igstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & "  having  Sum(igstamt)  is not null  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' Both branches format the same value, so a total of -250 is returned as the
                ' formatted -250.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    ReturnVal = NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields(0).Value), 2)
                End If
            End If
        Else
            ' This fallback query has no HAVING, so it always returns one row. A voucher missing
            ' from GSTSummaryOtherVch gives NULL there and an empty result.
            SQLSTRING = "SELECT sum(igstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        ReturnVal = NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields(0).Value), 2)
                    End If
                End If
            End If
        End If

        Return ReturnVal
    End Function
    ''' <summary>
    ''' Works like IGST_Amount_Sub_Total, with the same gstsummary-then-GSTSummaryOtherVch lookup,
    ''' but it returns the size of the total without its sign.
    ''' </summary>
    Function IGST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        SQLSTRING = "SELECT sum(igstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & "  having  Sum(igstamt)  is not null "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' A negative IGST total is negated before formatting, so -250 is formatted from
                ' 250.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    ReturnVal = NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        Else
            ' In the fallback, a negative total is also formatted without its sign.
            SQLSTRING = "SELECT sum(igstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        ReturnVal = NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                    End If
                End If
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Returns the summed ACessAmt for the voucher, keeping its sign, and falls back to
    ''' GSTSummaryOtherVch when gstsummary gives no total.
    ''' </summary>
    Function Addl_Cess_GST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        ' Without GROUP BY or HAVING, the sum over no rows comes back as one NULL row, and the
        ' IsDBNull check sends that voucher on to GSTSummaryOtherVch.
        SQLSTRING = "SELECT sum(ACessAmt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' The negative branch formats the same value as the line above, so a negative cess
                ' is shown with its sign.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                End If
            End If
        Else
            ' If this table also has no rows for the voucher, the sum is NULL and an empty string
            ' is returned.
            SQLSTRING = "SELECT sum(ACessAmt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    End If
                End If
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Returns the summed SurchargeAmt for the voucher, keeping its sign. It uses the same
    ''' two-table lookup as Addl_Cess_GST_Grand_Total.
    ''' </summary>
    Function Cess_GST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        ' With no GROUP BY or HAVING, one row always comes back. The AndAlso test below sends a
        ' NULL sum to GSTSummaryOtherVch.
        SQLSTRING = "SELECT sum(SurchargeAmt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                End If
            End If
        Else
            ' The fallback sums SurchargeAmt the same way, and a voucher absent from both tables
            ' yields an empty string.
            SQLSTRING = "SELECT sum(SurchargeAmt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    End If
                End If
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' IGST is read from gstsummary first, and this query has no HAVING, so a voucher with no rows
    ''' yields a NULL row and is read from GSTSummaryOtherVch instead.
    ''' </summary>
    Function IGST_Value_Invoice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        SQLSTRING = "SELECT sum(igstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' The negative branch formats the same value, so a negative IGST is shown with its
                ' sign, unlike in IGST_Grand_Total.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                End If
            End If
        Else
            ' If GSTSummaryOtherVch also has no rows for the voucher, its sum is NULL and the
            ' function returns an empty string.
            SQLSTRING = "SELECT sum(igstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    End If
                End If
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Spells out the voucher's IGST total in words. It reads the currency names as GST_In_Words
    ''' does, then takes the amount from gstsummary or GSTSummaryOtherVch.
    ''' </summary>
    Function IGST_in_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        Dim ccstring2 As String
        ' This reads the same master1 printname and T1 values through TRAN1.v23 as in
        ' GST_In_Words. They must be read before Recordset2 is reopened for the amount.
        SQLSTRING = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        SQLSTRING = SQLSTRING & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        SQLSTRING = SQLSTRING & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        Dim ccstring1 As String
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.Recordset2.Fields("ccstring").Value) = False Then ccstring = DatabaseHandles.Recordset2.Fields("ccstring").Value
            If IsDBNull(DatabaseHandles.Recordset2.Fields("ccsubstring").Value) = False Then ccstring1 = DatabaseHandles.Recordset2.Fields("ccsubstring").Value
        End If
        ' Without HAVING, an ungrouped SUM returns one row even for a voucher with no gstsummary
        ' rows. A NULL in that row sends the lookup on to GSTSummaryOtherVch.
        SQLSTRING = "SELECT sum(igstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring2 = ""
        ' The amount goes to ToCurrencyWords with its sign. If no currency names were found, the
        ' name arguments stay unassigned.
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.ToCurrencyWords((DatabaseHandles.Recordset2.Fields(0).Value), ccstring, ccstring1)
            End If
        Else
            SQLSTRING = "SELECT sum(igstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ' GSTSummaryOtherVch supplies the amount when gstsummary gives no total, and
                    ' the same currency names are used.
                    ReturnVal = NumberToWords.ToCurrencyWords((DatabaseHandles.Recordset2.Fields(0).Value), ccstring, ccstring1)
                End If
            End If
        End If
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Returns the voucher's total cgstamt without its sign, using gstsummary first and
    ''' GSTSummaryOtherVch as the fallback.
    ''' </summary>
    Function CGST_Amount_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim ReturnVal As String = ""
        Dim ccstring As String
        Dim SQLSTRING As String
        ' HAVING drops the single NULL row that an empty or all-NULL sum would give. That row
        ' count of zero is what selects the fallback branch.
        SQLSTRING = "SELECT sum(cgstamt) FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & "  having  Sum(cgstamt)  is not null  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
        ccstring = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    ' A negative CGST total is negated, so -75.5 is formatted from 75.5.
                    ReturnVal = NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        Else
            ' The fallback has no HAVING, so a voucher absent here returns one NULL row and the
            ' function returns an empty string.
            SQLSTRING = "SELECT sum(cgstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTRING, DatabaseHandles.Connection2, 2, 3)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    ReturnVal = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        ReturnVal = NumberToWords.FormatAmount((DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                    End If
                End If
            End If
        End If
        Return ReturnVal
    End Function
End Class
