' Builds the printable text for a voucher's commission, quantity-total and amount-total fields;
' each function takes a voucher code and serial number and returns a string. Every query runs
' through the one shared DatabaseHandles.CacheRecordset, which each function closes if still open
' and reopens on its own SQL. A call therefore discards whatever the previous call left there, and
' field values must be read before the next query runs. Quantity grand totals pick the TRAN2 line
' range from the voucher type and TMPSRNO, sub totals take their SQL from BuildSumQuery, and
' amount fields read TRAN1 and format through NumberToWords.
Imports System.Math
Imports System.Drawing.Printing
Imports System.Data.SqlClient


Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the voucher header's v22 value formatted by NumberToWords.FormatAmount with 2 as the
    ''' second argument, or an empty string when no TRAN1 row matches or v22 is null. Unlike the
    ''' amount totals below, it does not filter on Cancelled.
    ''' </summary>
    Function Salesman3_Commission_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPQRY As String = ""
        Dim Temp As String = "SELECT v22 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ""
        ' The shared recordset may still be open from any earlier call in this class, so it is
        ' closed before Open is called with new SQL.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPCOMM As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPQRY = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Salesman3_Commission_Amount = TMPQRY

    End Function
    Function Salesman_Commission_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman_Commission_Amount = "PENDING******"
    End Function
    Function Salesman_Commission_Perc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Salesman_Commission_Perc = "PENDING******"
    End Function
    Function Commission_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Commission_Amount = "PENDING******"
    End Function
    Function Commission_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Commission_Basis = "PENDING******"
    End Function
    Function Commission_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Commission_Percentage = "PENDING******"
    End Function

    ''' <summary>
    ''' Sums two TRAN2 quantity columns for the voucher's lines, V1 and V66. The result is printed
    ''' either as one formatted number or as "first + second" when the V66 total is non-zero.
    ''' </summary>
    Function Quantity_Grand_Total_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPQRY As String = ""
        Dim Temp As String

        ' For voucher types 5, 31, 6 and 7 the range is always srno<1000, whatever TMPSRNO is; for
        ' other types the caller's TMPSRNO picks the lower or upper line range. Vchcode2Vchtype is
        ' called again for each comparison.
        If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
            Temp = "SELECT SUM(V1),sum(v66) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno<1000 GROUP BY VCHCODE "
        ElseIf TMPSRNO < 1000 Then
            Temp = "SELECT SUM(V1),sum(v66) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno<1000 GROUP BY VCHCODE "
        Else
            ' The two ranges are srno<1000 and srno>1000, so a line whose srno is exactly 1000 is
            ' counted in neither.
            Temp = "SELECT SUM(V1),sum(v66) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno>1000 GROUP BY VCHCODE "
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        ' The WHERE clause fixes a single VCHCODE, so GROUP BY yields at most one row; no matching
        ' lines means no row and the function returns an empty string.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Dim QTY, alky As Double
            QTY = 0
            alky = 0
            ' A null SUM leaves its value at zero, so a voucher with only V66 amounts prints as "0
            ' + n" through the else branch below.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                QTY = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                alky = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(1).Value))
            End If
            ' Stored quantities may be negative for some voucher directions; the sign is flipped
            ' so the printout always shows a magnitude, e.g. -12 becomes 12.
            If QTY < 0 Then
                QTY = QTY * -1
            End If
            If alky < 0 Then
                alky = alky * -1
            End If


            ' Worked example: V1 sum -12 and V66 sum 3 give "12 + 3" in the main-unit format,
            ' while a V66 sum of 0 gives just "12".
            If alky = 0 Then
                TMPQRY = KPMainQtyFormat(QTY)
            Else
                TMPQRY = KPMainQtyFormat(QTY) & " + " & KPMainQtyFormat(alky)
            End If

        End If
        Quantity_Grand_Total_Main_Unit = TMPQRY

    End Function
    ''' <summary>
    ''' Same line selection as Quantity_Grand_Total_Main_Unit, but only V1 is summed, and there is
    ''' no "+" part.
    ''' </summary>
    Function Quantity_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPQRY As String = ""
        Dim Temp As String
        If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
            Temp = "SELECT SUM(V1) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno<1000 GROUP BY VCHCODE "
        ElseIf TMPSRNO < 1000 Then
            Temp = "SELECT SUM(V1) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno<1000 GROUP BY VCHCODE "
        Else
            Temp = "SELECT SUM(V1) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno>1000 GROUP BY VCHCODE "
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Negative totals are multiplied by -1 before formatting, so -8.5 prints as 8.5.
                If DatabaseHandles.CacheRecordset.Fields(0).Value < 0 Then
                    TMPQRY = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value * -1))
                Else
                    TMPQRY = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
                End If
            End If
        End If
        Quantity_Grand_Total = TMPQRY
    End Function

    ''' <summary>
    ''' Returns SUM SQL over the two given TRAN2 columns for one voucher. Without group printing it
    ''' restricts voucher types 5, 31, 6 and 7 to srno&lt;1000 and uses every line otherwise;
    ''' TMPSRNO does not change the SQL here. With group printing, BasisGrp selects which column
    ''' BasisValue is matched against.
    ''' </summary>
    Private Function BuildSumQuery(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal FieldName1 As String, ByVal FieldName2 As String) As String
        Dim Temp As String
        If GrpPrinting = False Then
            If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ")  FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and srno<1000 GROUP BY VCHCODE "
            Else
                Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " GROUP BY VCHCODE "
            End If
        Else
            ' BasisGrp 0 matches lines whose mastercode1 equals the numeric value of BasisValue;
            ' Val reads only the leading number, so "42abc" becomes 42.
            If BasisGrp = 0 Then
                If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                    Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1=" & Val(BasisValue) & "  and  srno<1000 GROUP BY VCHCODE "
                Else
                    Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1=" & Val(BasisValue) & " GROUP BY VCHCODE "
                End If

            ElseIf BasisGrp = 1 Then
                ' BasisGrp 1 widens the match to every mastercode1 whose master1 record has
                ' parentgrp equal to Val(BasisValue), i.e. all members one level under that group.
                If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                    Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " )  and  srno<1000 GROUP BY VCHCODE "
                Else
                    Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " ) GROUP BY VCHCODE "

                End If

            ElseIf BasisGrp = 2 Then

                ' BasisGrp 2 matches on mastercode2 instead of mastercode1, again using
                ' Val(BasisValue).
                If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                    Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode2 = " & Val(BasisValue) & "  and  srno<1000 GROUP BY VCHCODE "
                Else
                    Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and mastercode2 = " & Val(BasisValue) & " GROUP BY VCHCODE "

                End If
            ElseIf BasisGrp = 3 Then

                If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
                    ' BasisGrp 3 compares the text column T21 with BasisValue, doubling each
                    ' single quote so a value such as A'B becomes 'A''B' inside the SQL literal.
                    Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and T21 = '" & Replace(BasisValue, "'", "''") & "'  and  srno<1000 GROUP BY VCHCODE "
                Else
                    Temp = "SELECT SUM(" & FieldName1 & "),SUM(" & FieldName2 & ") FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & " and T21 = '" & Replace(BasisValue, "'", "''") & "' GROUP BY VCHCODE "
                End If
            End If
        End If



        ' When group printing is on and BasisGrp is not 0 to 3, no branch assigns Temp, so the
        ' function returns Nothing.
        BuildSumQuery = Temp
    End Function

    ''' <summary>
    ''' Sub total in the main unit: V1 and V66 are added together into one number rather than shown
    ''' as "a + b" as in the grand total.
    ''' </summary>
    Function Quantity_Sub_Total_Main_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPQRY As String = ""
        Dim Temp As String
        Temp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "V1", "V66")
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        Dim stkqty As Double = 0
        ' With no row, stkqty stays 0 and is still formatted, so a sub total always prints a
        ' number rather than an empty string.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                stkqty += DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                stkqty += DatabaseHandles.CacheRecordset.Fields(1).Value
            End If
            ' Example: V1 sum 10 and V66 sum -25 give -15, printed as 15.
            If stkqty < 0 Then
                stkqty = stkqty * -1
            End If
        End If
        TMPQRY = KPMainQtyFormat(stkqty)
        Quantity_Sub_Total_Main_Unit = TMPQRY
    End Function
    ''' <summary>
    ''' Same steps as Quantity_Sub_Total_Main_Unit over columns V5 and v69, formatted with the
    ''' alternate-unit formatter.
    ''' </summary>
    Function Quantity_Sub_Total_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Dim TMPQRY As String = ""
        Dim Temp As String
        Temp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "V5", "v69")
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        Dim stkqty As Double = 0
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                stkqty += DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                stkqty += DatabaseHandles.CacheRecordset.Fields(1).Value
            End If
            If stkqty < 0 Then
                stkqty = stkqty * -1
            End If
        End If
        TMPQRY = KPAltQtyFormat(stkqty)
        Quantity_Sub_Total_Alt_Unit = TMPQRY

    End Function
    ''' <summary>
    ''' Same steps over columns V8 and v72, formatted with the sub-unit formatter.
    ''' </summary>
    Function Quantity_Sub_Total_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPQRY As String = ""
        Dim Temp As String
        Temp = BuildSumQuery(TMPVCHCODE, TMPSRNO, "V8", "v72")
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        Dim stkqty As Double = 0
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                stkqty += DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                stkqty += DatabaseHandles.CacheRecordset.Fields(1).Value
            End If
            If stkqty < 0 Then
                stkqty = stkqty * -1
            End If
        End If
        TMPQRY = KPSubQtyFormat(stkqty)
        Quantity_Sub_Total_Sub_Unit = TMPQRY

    End Function
    ''' <summary>
    ''' Grand total in the alternate unit: the same line selection as the main-unit grand total,
    ''' applied to V5 and v69.
    ''' </summary>
    Function Quantity_Grand_Total_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPQRY As String = ""
        Dim Temp As String
        Dim alky As Double

        If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
            Temp = "SELECT SUM(V5),sum(v69) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno<1000 GROUP BY VCHCODE "
        ElseIf TMPSRNO < 1000 Then
            Temp = "SELECT SUM(V5),sum(v69) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno<1000 GROUP BY VCHCODE "
        Else
            Temp = "SELECT SUM(V5),sum(v69) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno>1000 GROUP BY VCHCODE "
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Dim QTY As Double
            QTY = 0
            alky = 0
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                QTY = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                alky = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(1).Value))
            End If
            If QTY < 0 Then
                QTY = QTY * -1
            End If
            If alky < 0 Then
                alky = alky * -1
            End If


            ' A zero v69 total prints only the V5 total; otherwise both appear as "V5 + v69", each
            ' formatted by KPAltQtyFormat.
            If alky = 0 Then
                TMPQRY = KPAltQtyFormat(QTY)
            Else
                TMPQRY = KPAltQtyFormat(QTY) & " + " & KPAltQtyFormat(alky)
            End If

        End If
        Quantity_Grand_Total_Alt_Unit = TMPQRY
    End Function
    ''' <summary>
    ''' Grand total in the sub unit, built from V8 and v72 with the same line selection and sign
    ''' handling as the other grand totals.
    ''' </summary>
    Function Quantity_Grand_Total_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPQRY As String = ""
        Dim Temp As String
        Dim alky As Double

        If Vchcode2Vchtype(TMPVCHCODE) = 5 Or Vchcode2Vchtype(TMPVCHCODE) = 31 Or Vchcode2Vchtype(TMPVCHCODE) = 6 Or Vchcode2Vchtype(TMPVCHCODE) = 7 Then
            Temp = "SELECT SUM(V8),sum(v72) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno<1000 GROUP BY VCHCODE "
        ElseIf TMPSRNO < 1000 Then
            Temp = "SELECT SUM(V8),sum(v72) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno<1000 GROUP BY VCHCODE "
        Else
            Temp = "SELECT SUM(V8),sum(v72) FROM TRAN2 WHERE TRANTYPE=1 AND  VCHCODE=" & TMPVCHCODE & "  and srno>1000 GROUP BY VCHCODE "
        End If
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Dim QTY As Double
            QTY = 0
            alky = 0
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                QTY = KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                alky = KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(1).Value))
            End If
            If QTY < 0 Then
                QTY = QTY * -1
            End If
            If alky < 0 Then
                alky = alky * -1
            End If


            ' Example: V8 sum -4 and v72 sum -1 give "4 + 1" in the sub-unit format.
            If alky = 0 Then
                TMPQRY = KPSubQtyFormat(QTY)
            Else
                TMPQRY = KPSubQtyFormat(QTY) & " + " & KPSubQtyFormat(alky)
            End If

        End If
        Quantity_Grand_Total_Sub_Unit = TMPQRY

    End Function

    ''' <summary>
    ''' Returns the voucher header amount formatted to 2 places by NumberToWords.FormatAmount. A
    ''' cancelled voucher matches no row, so it prints an empty string.
    ''' </summary>
    Public Function Amount_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPQRY As String = ""
        Dim Temp As String = "SELECT amount FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                TMPQRY = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Amount_Grand_Total = TMPQRY
    End Function

    Public Function Amount_Grand_Total_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPQRY As String = ""
        Dim ccstring, ccsubstring As String
        ' The two scalar subqueries look up the master1 record whose code is the voucher's v23,
        ' giving its printname and T1. These are passed to ToCurrencyWords below as the currency
        ' texts.
        Dim Temp As String = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        Temp = Temp & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        Temp = Temp & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ccstring = DatabaseHandles.CacheRecordset.Fields("ccstring").Value
            ccsubstring = DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value
        End If


        ' The recordset is reopened here, so ccstring and ccsubstring must already have been
        ' copied out of the first query.
        Temp = "SELECT amount FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' CDec is used so the amount reaches ToCurrencyWords as a Decimal; an uncancelled
                ' voucher with a null amount returns an empty string.
                TMPQRY = NumberToWords.ToCurrencyWords(CDec(DatabaseHandles.CacheRecordset.Fields(0).Value), ccstring, ccsubstring)
            End If
        End If
        Amount_Grand_Total_In_Words = TMPQRY
    End Function

    ''' <summary>
    ''' Same lookup as Amount_Grand_Total_In_Words, but only the first TempChar characters of the
    ''' words are kept, 300 by default. TempChar is passed ByRef but is not changed here.
    ''' </summary>
    Public Function Amount_Grand_Total_In_Words_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByRef TempChar As Long = 300) As String
        Dim TMPQRY As String = ""
        Dim ccstring, ccsubstring As String
        Dim Temp As String = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
        Temp = Temp & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
        Temp = Temp & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ccstring = DatabaseHandles.CacheRecordset.Fields("ccstring").Value
            ccsubstring = DatabaseHandles.CacheRecordset.Fields("ccsubstring").Value
        End If


        Temp = "SELECT amount FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Temp, DatabaseHandles.CacheConnection, 2, 3)
        Dim TMPQTY As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Mid is 1-based, so with TempChar = 10 the words "One Hundred Only" are cut to
                ' "One Hundre"; a shorter text is returned whole.
                TMPQRY = Mid(NumberToWords.ToCurrencyWords(CDec(DatabaseHandles.CacheRecordset.Fields(0).Value), ccstring, ccsubstring), 1, TempChar)
            End If
        End If
        Amount_Grand_Total_In_Words_Line1 = TMPQRY
    End Function
End Class
