' Builds the text printed for voucher totals. Tax sums come from gstsummary, with a fallback to
' GSTSummaryOtherVch. List price, MRP and quantity sums come from TRAN2, the currency text from
' COMPANYINFO, and the party fields from the first line of a payment or receipt voucher. Every
' method builds its SQL by concatenation and runs it on the shared DatabaseHandles.Recordset2,
' closing it first when State is 1. So calls must run one at a time, and callers keep the returned
' string rather than the recordset, which the next call reopens. Most totals cover lines with SRNO
' up to the given serial; the grand totals and party lookups ignore it.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Sums cgstamt over the voucher's gstsummary lines with SRNO up to TMPSRNO. With rows 1 to 5
    ''' each holding 9 and TMPSRNO = 3, it prints FormatAmount(27, 2). The value is assigned
    ''' straight to the function name, so it stays "" unless a non-NULL sum is found.
    ''' </summary>
    Public Function CGST_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        CGST_Total = ""
        Dim QRY As String
        Dim TEMPSTR As String
        QRY = "SELECT sum(cgstamt) FROM gstsummary WHERE SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' ADO will not open a recordset that is already open, and every method in this class
        ' shares Recordset2, so each query closes it first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPSTR = ""
        ' An aggregate with no matching rows still returns one row, holding NULL. The NULL test is
        ' what sends a voucher with no gstsummary CGST to the other table.
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                CGST_Total = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        Else
            ' GSTSummaryOtherVch is read only when the gstsummary query gives no total.
            QRY = "SELECT sum(cgstamt) FROM GSTSummaryOtherVch WHERE SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
            DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' A negative sum keeps its sign here, unlike MRP_Total and GST_Grand_Total,
                    ' which print the magnitude.
                    CGST_Total = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Does the same two-table lookup as CGST_Total, but for sgstamt. The text is collected in
    ''' TEMPSTR and returned, so the "" assigned to the function name never reaches the caller.
    ''' </summary>
    Public Function SGST_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""
        QRY = "SELECT sum(sgstamt) FROM gstsummary WHERE SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SGST_Total = ""
        ' Both a missing row and a NULL sum fall to the Else, so an empty gstsummary result tries
        ' GSTSummaryOtherVch instead.
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TEMPSTR = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        Else
            ' The fallback uses the same SRNO and VCHCODE filter. If it also gives NULL, TEMPSTR
            ' stays "".
            QRY = "SELECT sum(sgstamt) FROM GSTSummaryOtherVch WHERE SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
            DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    TEMPSTR = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                End If
            End If
        End If
        Return TEMPSTR
    End Function

    ''' <summary>
    ''' Sums V21 over TRANTYPE=1 lines up to TMPSRNO and formats it with KPPriceFormat, not
    ''' FormatAmount. There is no fallback table, and a negative sum is passed on with its sign.
    ''' </summary>
    Public Function List_Price_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""
        QRY = "SELECT sum(V21) FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        List_Price_Total = ""
        ' A voucher with no matching lines gives one NULL row, which leaves the result "".
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                TEMPSTR = KPPriceFormat(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return TEMPSTR
    End Function

    ''' <summary>
    ''' Multiplies v56 by v145 line by line in code and adds the products, rather than summing in
    ''' SQL. Lines (2, 50) and (3, 10) give 2*50 + 3*10 = 130, printed as FormatAmount(130, 2).
    ''' </summary>
    Public Function MRP_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Quantity As Double
        Dim Rate As Double
        Dim TEMPSTR As String
        Dim MRP As Double
        TEMPSTR = ""
        MRP = 0

        Dim QRY As String

        QRY = "SELECT v56,v145 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MRP_Total = ""
        ' Here rows are real TRAN2 lines, not an aggregate, so RecordCount can be 0. The loop is
        ' then skipped and MRP stays 0.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            Do Until DatabaseHandles.Recordset2.EOF
                ' Both factors are reset on each row, so a NULL on this row counts as 0 instead of
                ' reusing the previous row's value. A line with either column NULL adds nothing.
                Quantity = 0
                Rate = 0
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Quantity = DatabaseHandles.Recordset2.Fields(0).Value

                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                    Rate = DatabaseHandles.Recordset2.Fields(1).Value

                End If
                MRP = MRP + (Quantity * Rate)
                ' Without MoveNext the loop would never reach EOF.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Formatting runs even when no rows were read, so an empty voucher yields FormatAmount(0,
        ' 2) rather than "".
        TEMPSTR = NumberToWords.FormatAmount(MRP, 2)
        ' Prints the magnitude, so a total of -130 gives the same text as 130.
        If MRP < 0 Then
            TEMPSTR = NumberToWords.FormatAmount(MRP * -1, 2)
        End If
        Return TEMPSTR

    End Function
    ''' <summary>
    ''' Same product-and-add as MRP_Total, but the query has no SRNO filter. It covers every
    ''' TRANTYPE=1 line of the voucher whatever TMPSRNO is.
    ''' </summary>
    Public Function MRP_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim Quantity As Double
        Dim Rate As Double
        Dim TEMPSTR As String
        Dim MRP As Double
        TEMPSTR = ""
        MRP = 0
        Dim QRY As String
        QRY = "SELECT v56,v145 FROM TRAN2 WHERE TRANTYPE=1   AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        MRP_Grand_Total = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            Do Until DatabaseHandles.Recordset2.EOF
                Quantity = 0
                Rate = 0
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Quantity = DatabaseHandles.Recordset2.Fields(0).Value

                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                    Rate = DatabaseHandles.Recordset2.Fields(1).Value

                End If
                MRP = MRP + (Quantity * Rate)
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        TEMPSTR = NumberToWords.FormatAmount(MRP, 2)
        If MRP < 0 Then
            TEMPSTR = NumberToWords.FormatAmount(MRP * -1, 2)
        End If
        Return TEMPSTR
    End Function

    ''' <summary>
    ''' Adds the igstamt, cgstamt and sgstamt sums for lines up to TMPSRNO. Any one NULL sum makes
    ''' the total NULL, which routes control to GSTSummaryOtherVch.
    ''' </summary>
    Public Function GST_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        GST_Total = ""
        Dim QRY As String
        Dim TEMPSTR As String
        QRY = "SELECT sum(igstamt)+sum(cgstamt)+sum(sgstamt) FROM gstsummary WHERE SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPSTR = ""
        ' The result keeps its sign here. GST_Grand_Total prints the magnitude instead.
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                GST_Total = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
            End If
        Else
            ' The fallback adds the three sums the same way, so a NULL in any one of them again
            ' leaves "".
            QRY = "SELECT sum(igstamt)+sum(cgstamt)+sum(sgstamt) FROM GSTSummaryOtherVch WHERE SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
            DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    GST_Total = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Adds all three tax sums over the whole voucher, with no SRNO limit. Negative totals are
    ''' printed as magnitudes: -18 prints as FormatAmount(18, 2).
    ''' </summary>
    Public Function GST_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        GST_Grand_Total = ""
        Dim QRY As String
        Dim TEMPSTR As String
        ' The HAVING clause makes the query return no row, rather than one NULL row, when the
        ' voucher has no gstsummary lines. That is what lets the GSTSummaryOtherVch branch run
        ' here, as GST_Total's null test does there. A NULL sum in any one of the three columns
        ' makes the whole sum NULL, so 9 CGST + 9 SGST with every IGST NULL prints "".
        QRY = "SELECT sum(igstamt)+sum(cgstamt)+sum(sgstamt) FROM gstsummary WHERE  VCHCODE= " & TMPVCHCODE & " having  (sum(igstamt)+sum(cgstamt)+sum(sgstamt)) is  not null "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TEMPSTR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                GST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' The sign test reads the field a second time and negates it before formatting, so
                ' positive and negative totals of the same size print alike.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    GST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                End If
            End If
        Else
            ' This fallback query has no HAVING, so it returns one row even when empty. A NULL
            ' result there is caught by the IsDBNull test and leaves "".
            QRY = "SELECT sum(igstamt)+sum(cgstamt)+sum(sgstamt) FROM GSTSummaryOtherVch WHERE VCHCODE= " & TMPVCHCODE & " "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
            DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    GST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        GST_Grand_Total = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the fixed text "PENDING *********" for every voucher and never touches Recordset2.
    ''' </summary>
    Public Function Surcharge_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Surcharge_Total = "PENDING *********"
    End Function
    ''' <summary>
    ''' Reads Currstring from COMPANYINFO through CompanyConnection rather than Connection2. The
    ''' voucher code and serial do not filter it, so every voucher gets the first row's value, or ""
    ''' if it is NULL.
    ''' </summary>
    Public Function Tran_Cur_String(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Dim TEMPSTR As String
        Dim QRY As String
        Tran_Cur_String = ""
        QRY = "SELECT Currstring FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        ' The extra trailing 0 is passed as the Options argument of Open, unlike the voucher
        ' queries on Connection2.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, 0)
        TEMPSTR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Tran_Cur_String = DatabaseHandles.Recordset2.Fields(0).Value

            End If
        End If
    End Function

    ''' <summary>
    ''' Reads CurrSymbol the same way Tran_Cur_String reads Currstring: from the first COMPANYINFO
    ''' row through CompanyConnection, with "" when NULL.
    ''' </summary>
    Public Function Tran_Cur_Symbol(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Dim TEMPSTR As String
        Dim QRY As String
        Tran_Cur_Symbol = ""
        QRY = "SELECT CurrSymbol FROM COMPANYINFO"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, 0)
        TEMPSTR = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Tran_Cur_Symbol = DatabaseHandles.Recordset2.Fields(0).Value

            End If
        End If
    End Function
    ''' <summary>
    ''' Returns a query giving two sums, of Mainfld and AltFld, over TRANTYPE=1 lines up to TMPSRNO.
    ''' When GrpPrinting is True, BasisGrp narrows the lines further. For a BasisGrp outside 0 to 3,
    ''' no branch assigns, and the function returns Nothing.
    ''' </summary>
    Private Function BuildSumQuery2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal Mainfld As String, ByVal AltFld As String) As String

        If GrpPrinting = False Then
            BuildSumQuery2 = "SELECT sum(" & Mainfld & "),sum(" & AltFld & ")  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        Else
            If BasisGrp = 0 Then
                ' BasisGrp 0 keeps lines whose mastercode1 equals Val(BasisValue). BasisValue "12"
                ' gives mastercode1=12, and non-numeric text gives 0.
                BuildSumQuery2 = "SELECT sum(" & Mainfld & "),sum(" & AltFld & ")  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & "  and mastercode1=" & Val(BasisValue) & " AND VCHCODE= " & TMPVCHCODE & " "
            ElseIf BasisGrp = 1 Then
                ' BasisGrp 1 keeps lines whose mastercode1 is any master1 code whose parentgrp is
                ' Val(BasisValue), so one parent group covers all its children.
                BuildSumQuery2 = "SELECT sum(" & Mainfld & "),sum(" & AltFld & ")  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " ) AND VCHCODE= " & TMPVCHCODE & " "
            ElseIf BasisGrp = 2 Then
                ' BasisGrp 2 matches mastercode2 instead of mastercode1.
                BuildSumQuery2 = "SELECT sum(" & Mainfld & "),sum(" & AltFld & ")  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " and mastercode2 = " & Val(BasisValue) & " AND VCHCODE= " & TMPVCHCODE & " "
            ElseIf BasisGrp = 3 Then
                ' BasisGrp 3 compares T21 as text. Single quotes are doubled so the literal stays
                ' closed: A'B becomes 'A''B'.
                BuildSumQuery2 = "SELECT sum(" & Mainfld & "),sum(" & AltFld & ")  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " and T21 = '" & Replace(BasisValue, "'", "''") & "' AND VCHCODE= " & TMPVCHCODE & " "

            End If

        End If

    End Function
    ''' <summary>
    ''' Sums V1 and v66 through BuildSumQuery2, so the group-printing filters apply. Each sum passes
    ''' through KPMainQtyFormat and is stored as a Double, then made non-negative. The result is one
    ''' figure, or two joined by " + ".
    ''' </summary>
    Public Function Quantity_Main_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""

        QRY = BuildSumQuery2(TMPVCHCODE, TMPSRNO, "V1", "v66")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Quantity_Main_Total = ""
        ' An aggregate query returns a row even for no lines, so this branch runs with both fields
        ' NULL, both values 0, and the text is KPMainQtyFormat(0).
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Dim FLD2 As Double = 0
            Dim FLD1 As Double = 0
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                FLD2 = KPMainQtyFormat((DatabaseHandles.Recordset2.Fields(0).Value))
            End If
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                FLD1 = KPMainQtyFormat((DatabaseHandles.Recordset2.Fields(1).Value))
            End If
            ' Quantities are printed as magnitudes: sums of -5 and 2 become 5 and 2.
            If FLD2 < 0 Then FLD2 = FLD2 * -1
            If FLD1 < 0 Then FLD1 = FLD1 * -1
            ' The second figure is left out only when it is 0. Sums 5 and 0 print as just the
            ' formatted 5, while 5 and 2 print as "5 + 2" in KPMainQtyFormat form.
            If FLD1 = 0 Then
                TEMPSTR = KPMainQtyFormat(FLD2)
            Else
                TEMPSTR = KPMainQtyFormat(FLD2) & " + " & KPMainQtyFormat(FLD1)
            End If
        End If
        Quantity_Main_Total = TEMPSTR
    End Function

    ''' <summary>
    ''' Same steps as Quantity_Main_Total, using V5 and v69 with KPAltQtyFormat. It shares the sign
    ''' flip and the rule that a zero second figure drops the " + " part.
    ''' </summary>
    Public Function Quantity_Alt_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""
        QRY = BuildSumQuery2(TMPVCHCODE, TMPSRNO, "V5", "v69")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Quantity_Alt_Total = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Dim FLD2 As Double = 0
            Dim FLD1 As Double = 0
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                FLD2 = KPAltQtyFormat((DatabaseHandles.Recordset2.Fields(0).Value))
            End If
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                FLD1 = KPAltQtyFormat((DatabaseHandles.Recordset2.Fields(1).Value))
            End If
            If FLD2 < 0 Then FLD2 = FLD2 * -1
            If FLD1 < 0 Then FLD1 = FLD1 * -1
            If FLD1 = 0 Then
                TEMPSTR = KPAltQtyFormat(FLD2)
            Else
                TEMPSTR = KPAltQtyFormat(FLD2) & " + " & KPAltQtyFormat(FLD1)
            End If
        End If
        Quantity_Alt_Total = TEMPSTR
    End Function

    ''' <summary>
    ''' Same steps as Quantity_Main_Total, using V8 and v72 with KPSubQtyFormat.
    ''' </summary>
    Public Function Quantity_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""
        QRY = BuildSumQuery2(TMPVCHCODE, TMPSRNO, "V8", "v72")

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Quantity_Sub_Total = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Dim FLD2 As Double = 0
            Dim FLD1 As Double = 0
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                FLD2 = KPSubQtyFormat((DatabaseHandles.Recordset2.Fields(0).Value))
            End If
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                FLD1 = KPSubQtyFormat((DatabaseHandles.Recordset2.Fields(1).Value))
            End If
            If FLD2 < 0 Then FLD2 = FLD2 * -1
            If FLD1 < 0 Then FLD1 = FLD1 * -1
            If FLD1 = 0 Then
                TEMPSTR = KPSubQtyFormat(FLD2)
            Else
                TEMPSTR = KPSubQtyFormat(FLD2) & " + " & KPSubQtyFormat(FLD1)
            End If
        End If
        Quantity_Sub_Total = TEMPSTR

    End Function


#Region "PAYMENT & RECEIPT VOUCHER FUNCTION"
    ''' <summary>
    ''' Takes the party as the master1 record named by mastercode1 on the voucher's TRAN2 line with
    ''' srno=1, and returns its name. TMPSRNO plays no part, so every printed row gets the same
    ''' name.
    ''' </summary>
    Public Function Party_Name_Payment_Voucher(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""
        ' If the voucher has no srno=1 line, the subquery gives NULL, no master1 code matches, and
        ' "" is returned.
        QRY = "select name from master1 where code=(select mastercode1 from tran2 where srno=1 and vchcode= " & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Party_Name_Payment_Voucher = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then

                TEMPSTR = (DatabaseHandles.Recordset2.Fields(0).Value)

            End If
        End If

        Return TEMPSTR
    End Function
    ''' <summary>
    ''' Reads column t35 of the same first-line party record used by Party_Name_Payment_Voucher. It
    ''' gives "" when the column is NULL or no record matches.
    ''' </summary>
    Public Function Party_As_Per_Cheque_Printing_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""
        QRY = "select t35 from master1 where code=(select mastercode1 from tran2 where srno=1 and vchcode= " & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Party_As_Per_Cheque_Printing_Name = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then

                TEMPSTR = (DatabaseHandles.Recordset2.Fields(0).Value)

            End If
        End If

        Return TEMPSTR
    End Function
    ''' <summary>
    ''' Returns printname from the same first-line party record, with the same "" result when it is
    ''' NULL or missing.
    ''' </summary>
    Public Function Party_PrintName_Payment_Voucher(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""
        QRY = "select printname from master1 where code=(select mastercode1 from tran2 where srno=1 and vchcode= " & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Party_PrintName_Payment_Voucher = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then

                TEMPSTR = (DatabaseHandles.Recordset2.Fields(0).Value)

            End If
        End If

        Return TEMPSTR
    End Function
    ''' <summary>
    ''' Returns alias from the first-line party record. An empty alias and a missing record both
    ''' give "".
    ''' </summary>
    Public Function Party_Alias_Payment_Voucher(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim QRY As String
        Dim TEMPSTR As String
        TEMPSTR = ""
        QRY = "select alias from master1 where code=(select mastercode1 from tran2 where srno=1 and vchcode= " & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close() 'Closing the recordset if it is open.
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Party_Alias_Payment_Voucher = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then

                TEMPSTR = (DatabaseHandles.Recordset2.Fields(0).Value)

            End If
        End If

        Return TEMPSTR
    End Function
#End Region


End Class
