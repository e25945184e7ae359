' Turns rows of the TRAN2 table into printable strings: single-line quantities, prices and
' amounts, plus totals over a voucher's lines. Every querying method builds SQL from the voucher
' code, and usually the serial number. It closes the shared DatabaseHandles.Recordset2 if it is
' open, reopens it on DatabaseHandles.Connection2 and reads its first field. The sub-total methods
' get their SQL from BuildSumQuery, whose filters come from GrpPrinting, BasisGrp and BasisValue,
' so those must be set before the sub-totals are called. Because one recordset is reused, each
' call discards the rows of the previous call. In the per-line and sub-total methods, a missing
' row leaves the empty string assigned at the start.
Imports ADODB
Partial Public Class PrintFuntions


#Region "QUANTITY"

    ''' <summary>
    ''' Reads v72 for one line of the voucher, taking rows of TRANTYPE 1 or 5, and prints it in
    ''' sub-unit format. The sign is dropped, so -4 prints as KPSubQtyFormat(4). A zero is blanked
    ''' after formatting, so a free quantity of 0 prints nothing, while the sub-total methods print
    ''' a formatted zero.
    ''' </summary>
    Public Function Quantity_Free_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR, rsTemp As String
        Quantity_Free_Sub_Unit = ""
        rsTemp = "SELECT v72 FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' State 1 is the ADO open state. Closing first is needed because ADO will not open a
        ' recordset that is already open, and every method here shares this one object.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Cursor type 2 and lock type 3 are the ADO dynamic cursor and optimistic locking.
        DatabaseHandles.Recordset2.Open(rsTemp, DatabaseHandles.Connection2, 2, 3)
        ' If several rows match, only the first one is read.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Quantity_Free_Sub_Unit = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Quantity_Free_Sub_Unit = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
                If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then Quantity_Free_Sub_Unit = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns SQL that sums the column or expression in mfield over the voucher's TRANTYPE 1 rows;
    ''' mfield is pasted into the text as is. Without group printing, the whole voucher is summed.
    ''' With it, BasisGrp picks the filter: 0 matches mastercode1, 1 matches mastercode1 against the
    ''' master1 codes whose parentgrp is the value, 2 matches mastercode2, and 3 matches T21 as
    ''' text. For voucher types 5, 31, 6 and 7, each variant also keeps only rows with srno below
    ''' 1000.
    ''' </summary>
    Private Function BuildSumQuery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal mfield As String) As String
        Dim str, rsTemp As String
        If GrpPrinting = False Then
            ' VB's Or evaluates both sides, so each of these tests calls Vchcode2Vchtype four
            ' times.
            If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                ' GROUP BY VCHCODE makes the query return no row, rather than one NULL row, when
                ' nothing matches. Callers then see RecordCount 0 and return an empty string.
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and srno<1000 GROUP BY VCHCODE "
            Else
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " GROUP BY VCHCODE "
            End If
        ElseIf BasisGrp = 0 Then
            If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                ' Val reads the leading number of BasisValue, so "12" filters on 12, and text with
                ' no leading digits filters on 0.
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1=" & Val(BasisValue) & "  and  srno<1000 GROUP BY VCHCODE "
            Else
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1=" & Val(BasisValue) & " GROUP BY VCHCODE "
            End If
        ElseIf BasisGrp = 1 Then
            If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                ' The subquery widens the match to every mastercode1 listed in master1 under the
                ' parent group given by BasisValue.
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " )  and  srno<1000 GROUP BY VCHCODE "
            Else
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " ) GROUP BY VCHCODE "
            End If
        ElseIf BasisGrp = 2 Then
            If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode2 = " & Val(BasisValue) & "  and  srno<1000 GROUP BY VCHCODE "
            Else
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode2 = " & Val(BasisValue) & " GROUP BY VCHCODE "
            End If
        ElseIf BasisGrp = 3 Then
            If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                ' Single quotes in BasisValue are doubled so the value stays inside the SQL string
                ' literal; for example, A'B becomes A''B.
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and T21 = '" & Replace(BasisValue, "'", "''") & "'  and  srno<1000 GROUP BY VCHCODE "
            Else
                rsTemp = "SELECT SUM(" & mfield & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and T21 = '" & Replace(BasisValue, "'", "''") & "' GROUP BY VCHCODE "
            End If
        End If
        BuildSumQuery = rsTemp
    End Function

    ''' <summary>
    ''' Sums v1 over the lines chosen by BuildSumQuery and prints the absolute value in main-unit
    ''' format. The sign is dropped from the total, not from each line: lines of 5 and -12 sum to
    ''' -7, which prints as KPMainQtyFormat(7).
    ''' </summary>
    Public Function Quantity_Billed_Sub_Total_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR, rsTemp As String
        Quantity_Billed_Sub_Total_Main_Unit = ""
        rsTemp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "v1")
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(rsTemp, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Quantity_Billed_Sub_Total_Main_Unit = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Quantity_Billed_Sub_Total_Main_Unit = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Follows the same path as the main-unit sub-total, but sums v5 and formats it with
    ''' KPAltQtyFormat.
    ''' </summary>
    Public Function Quantity_Billed_Sub_Total_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR, rsTemp As String
        Quantity_Billed_Sub_Total_Alt_Unit = ""
        rsTemp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "v5")
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(rsTemp, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Quantity_Billed_Sub_Total_Alt_Unit = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Quantity_Billed_Sub_Total_Alt_Unit = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Follows the same path, but sums v8 and formats it with KPSubQtyFormat.
    ''' </summary>
    Public Function Quantity_Billed_Sub_Total_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR, rsTemp As String
        Quantity_Billed_Sub_Total_Sub_Unit = ""
        rsTemp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "v8")
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(rsTemp, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Quantity_Billed_Sub_Total_Sub_Unit = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Quantity_Billed_Sub_Total_Sub_Unit = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Sums v66 under the same filters. A total of zero prints as KPMainQtyFormat(0) rather than
    ''' being blanked.
    ''' </summary>
    Public Function Quantity_Free_Sub_Total_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR, rsTemp As String
        Quantity_Free_Sub_Total_Main_Unit = ""
        rsTemp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "v66")
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(rsTemp, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Quantity_Free_Sub_Total_Main_Unit = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Quantity_Free_Sub_Total_Main_Unit = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Sums v69 under the same filters and formats it with KPAltQtyFormat, dropping the sign of the
    ''' total.
    ''' </summary>
    Public Function Quantity_Free_Sub_Total_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR, rsTemp As String
        Quantity_Free_Sub_Total_Alt_Unit = ""
        rsTemp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "v69")
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(rsTemp, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Quantity_Free_Sub_Total_Alt_Unit = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Quantity_Free_Sub_Total_Alt_Unit = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Sums v72, the column Quantity_Free_Sub_Unit reads per line. Here rows of TRANTYPE 5 are not
    ''' counted, and the sign is dropped from the sum rather than from each line.
    ''' </summary>
    Public Function Quantity_Free_Sub_Total_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim STR, rsTemp As String
        Quantity_Free_Sub_Total_Sub_Unit = ""
        rsTemp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "v72")
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(rsTemp, DatabaseHandles.Connection2, 2, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Quantity_Free_Sub_Total_Sub_Unit = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Quantity_Free_Sub_Total_Sub_Unit = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
            End If
        End If
    End Function

#End Region

    Public Function Amount_Grand_Total_Base_Currency(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Amount_Grand_Total_Base_Currency = "PENDING ****************"
    End Function

    ''' <summary>
    ''' Reads V11 and vchtype for one line, taking rows of TRANTYPE 1 or 1001. For vchtype 9 or 2,
    ''' the value is formatted as stored, sign included. For any other type, a NULL leaves the
    ''' result empty and a negative is made positive, so -250.5 goes to FormatAmount2 as 250.5.
    ''' </summary>
    Public Function Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, RSTEMP As String
        Amount = ""
        RSTEMP = "SELECT V11,vchtype  FROM TRAN2 WHERE TRANTYPE in (1 , 1001) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Fields(1) is vchtype, the second column of the SELECT.
            If DatabaseHandles.Recordset2.Fields(1).Value = 9 Or DatabaseHandles.Recordset2.Fields(1).Value = 2 Then
                Amount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            Else
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        Amount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                    Else
                        Amount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' The database computes V2 * v145; if either column is NULL, the product is NULL and the
    ''' result stays empty. For example, V2 = 12.5 and v145 = 4 give 50, and a product of -50 would
    ''' also print as 50.
    ''' </summary>
    Public Function Amount_Before_Discount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, RSTEMP As String
        Amount_Before_Discount = ""
        RSTEMP = "SELECT V2 * v145 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Amount_Before_Discount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Amount_Before_Discount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds V2 * v145 over every TRANTYPE 1 row of the voucher in VB rather than in SQL, skipping
    ''' rows whose product is NULL. With no rows, the result is a formatted 0, not an empty string.
    ''' The sign is dropped only from the total: rows of 50 and -80 give -30, which prints as 30.
    ''' </summary>
    Public Function Grand_Total_Amount_Before_Discount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim strtemp, RSTEMP As String
        Grand_Total_Amount_Before_Discount = ""
        RSTEMP = "SELECT V2 * v145 FROM TRAN2 WHERE TRANTYPE=1   AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        strtemp = ""
        Dim TMPTOTAL As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False
                ' A NULL product is skipped rather than added, so one line with a NULL column does
                ' not blank the whole total.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPTOTAL = TMPTOTAL + DatabaseHandles.Recordset2.Fields(0).Value
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Formatting runs even when the loop read nothing, which is why an empty voucher prints a
        ' formatted zero.
        Grand_Total_Amount_Before_Discount = NumberToWords.FormatAmount2(TMPTOTAL, 2)
        If TMPTOTAL < 0 Then Grand_Total_Amount_Before_Discount = NumberToWords.FormatAmount2(TMPTOTAL * -1, 2)
    End Function

    ''' <summary>
    ''' Runs the same product and sum as Grand_Total_Amount_Before_Discount, so both give the same
    ''' total for a voucher as long as the two queries stay alike. CDbl converts each product before
    ''' it is added.
    ''' </summary>
    Public Function List_Price_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, RSTEMP As String
        List_Price_Grand_Total = ""
        RSTEMP = "SELECT (V2 * v145)  FROM TRAN2 WHERE TRANTYPE=1   AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        STR = ""
        Dim TMPTOTAL As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False
                ' Rows are added in the order the recordset returns them; with a dynamic cursor,
                ' the loop ends when MoveNext passes the last row and EOF turns true.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPTOTAL = TMPTOTAL + CDbl(DatabaseHandles.Recordset2.Fields(0).Value)
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        List_Price_Grand_Total = NumberToWords.FormatAmount2(TMPTOTAL, 2)
        If TMPTOTAL < 0 Then List_Price_Grand_Total = NumberToWords.FormatAmount2(TMPTOTAL * -1, 2)
    End Function

    ''' <summary>
    ''' Prints one line's V3 made positive plus V43, with the arithmetic done by the database.
    ''' </summary>
    Public Function Amount_Before_Markup(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, RSTEMP As String
        Amount_Before_Markup = ""
        ' The amount V3 above zero (a sale's as a purchase's) plus V43, so V3 = 80 or -80 and
        ' V43 = 100 give 180.
        RSTEMP = "SELECT IIF(V3 < 0, V3 * -1, V3)  + V43 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' No sign handling is applied here, since the query makes only V3 positive. V3 = 80
            ' with V43 = -100 therefore prints as -20, and a NULL in either column leaves the
            ' result empty.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Amount_Before_Markup = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
        End If
    End Function


    Public Function Item_Cost_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Item_Cost_Amount = ""
    End Function
    Public Function Item_Cost_Price_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Item_Cost_Price_Main_Unit = ""
    End Function
    Public Function Item_Cost_Price_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Item_Cost_Price_Alt_Unit = ""
    End Function
    Public Function Item_Cost_Price_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Item_Cost_Price_Sub_Unit = ""
    End Function


    ''' <summary>
    ''' Prints V2 of one line with KPPriceFormat; V2 is the same column that is multiplied by v145
    ''' in the before-discount amounts. A negative price keeps its sign, unlike the quantity and
    ''' amount methods.
    ''' </summary>
    Public Function List_Price_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, RSTEMP As String
        List_Price_Main_Unit = ""
        RSTEMP = "SELECT V2 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A NULL price leaves the empty string, so the printed field is blank rather than
            ' zero.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then List_Price_Main_Unit = KPPriceFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function


    ''' <summary>
    ''' Prints V73 of one line with KPPriceFormat, keeping its sign; a NULL or missing row gives an
    ''' empty string.
    ''' </summary>
    Public Function List_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, RSTEMP As String
        List_Price = ""
        RSTEMP = "SELECT V73 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then List_Price = KPPriceFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function

    ''' <summary>
    ''' Prints v6 of one line with KPPriceFormat, keeping its sign.
    ''' </summary>
    Public Function List_Price_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, RSTEMP As String
        List_Price_Alt_Unit = ""
        RSTEMP = "SELECT v6 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then List_Price_Alt_Unit = KPPriceFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function

    ''' <summary>
    ''' Prints v9 of one line with KPPriceFormat, keeping its sign; like the other price methods, it
    ''' reads only rows of TRANTYPE 1.
    ''' </summary>
    Public Function List_Price_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim STR, RSTEMP As String
        List_Price_Sub_Unit = ""
        RSTEMP = "SELECT v9 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(RSTEMP, DatabaseHandles.Connection2, 2, 3)
        STR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then List_Price_Sub_Unit = KPPriceFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function

    Public Function MRP_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        MRP_Amount = "Pending********"
    End Function

End Class
