' Builds the printer markup for the fifth, sixth and seventh tax-rate rows of one hsncode on a
' voucher, and for the voucher's total row. Each method reads from gstsummary first and turns to
' GSTSummaryOtherVch only when that read yields no usable row. Every query goes through the shared
' DatabaseHandles.Recordset2 on Connection2. Each method closes that recordset if it is open,
' reopens it and leaves it open on return. TMPSRNO picks the layout: 1 prints the cgstamt and
' sgstamt sums, 2 prints the igstamt sum, and any other value returns "".
Imports ADODB
Partial Public Class PrintFuntions

    Public Function Tax_Summary_With_HSN_Line5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal TMPHSN As String) As String

        Dim SQLSTR As String
        Dim FLDVALUE As String
        Dim RSTRING As String

        ' RSTRING starts empty, so any path that builds no row returns "". That covers no row in
        ' either table, a null hsncode, and a TMPSRNO other than 1 or 2.
        RSTRING = ""

        ' The inner query keeps this code's five lowest rates in ascending order, and the outer
        ' query takes the highest of those, so the row returned is the fifth rate. With rates 0,
        ' 5, 12, 18 and 28 it returns 28. With only 0, 5 and 12 the count check leaves no row.
        ' Quotes in the code are doubled so it stays one SQL literal. The
        ' voucher code is a Long, so it adds only digits.
        SQLSTR = "select top 1 * from (SELECT top 5 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=5 order by taxrate desc"
        ' ADO raises an error when Open is called on a recordset that is already open. Recordset2
        ' is shared and the previous method leaves it open, so this close must come first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        FLDVALUE = ""

        ' The outer query is top 1, so it gives at most one row. A count of 0 means gstsummary
        ' holds fewer than five rates for this code, or none. Either case goes to the Else branch,
        ' even when gstsummary does hold rows for the code.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Field order follows the inner select: 0 hsncode, 1 taxrate, 2 sum(taxamt), 3
                ' sum(igstamt), 4 sum(cgstamt), 5 sum(sgstamt), 6 the three tax sums added. This
                ' layout skips field 3 and is 15+9+4×10 = 64 characters wide. Example: taxamt
                ' 1000, cgstamt 90, sgstamt 90 and igstamt 0 give 180 in the last column.
                If TMPSRNO = 1 Then
                    RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    ' This layout uses field 3 in place of fields 4 and 5, so it is 15+9+3×10 = 54
                    ' characters wide. Example: taxamt 1000 and igstamt 180 with no cgstamt or
                    ' sgstamt give 180 in the last column. If any of the three sums is null, field
                    ' 6 is null too, because adding null in SQL gives null.
                    RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                End If
            End If
        Else

            ' Same pick against the table for other voucher types, so the same fifth-rate rule and
            ' the same empty result on short lists apply.
            SQLSTR = "select top 1 * from (SELECT top 5 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=5 order by taxrate desc"
            ' Recordset2 is still open from the gstsummary query, so this close is what lets the
            ' second Open succeed.
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            FLDVALUE = ""

            ' Nothing else is tried after this table. No row here leaves RSTRING empty.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If TMPSRNO = 1 Then
                        ' The row layouts repeat in both branches of all three line methods, and
                        ' the total row is sized to match them. Changing a column or width means
                        ' changing every copy and the total row too.
                        RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If

        Return RSTRING

    End Function

    ''' <summary>
    ''' Same as the fifth-rate line, but the inner query keeps six rates, so it returns the sixth
    ''' rate. When the code has fewer rates it returns "".
    ''' </summary>
    Public Function Tax_Summary_With_HSN_Line6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal TMPHSN As String) As String

        Dim SQLSTR As String
        Dim FLDVALUE As String
        Dim RSTRING As String

        RSTRING = ""

        ' With rates 0, 5, 12, 18, 28 and 40 this returns 40. With five rates it returns no row.
        SQLSTR = "select top 1 * from (SELECT top 6 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=6 order by taxrate desc"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The count check is needed. Without it, five rates would let the top 6 inner query return
        ' all five, and the outer query would hand back the fifth rate as a sixth row.
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        FLDVALUE = ""

        ' With exactly five rates in gstsummary this gives no row, so control moves to
        ' GSTSummaryOtherVch for this voucher even though gstsummary has data for the code.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If TMPSRNO = 1 Then
                    RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                End If
            End If
        Else

            ' This query differs from the one above only in the table name. The inner select and
            ' the count subquery must name the same table, or the check would count a different
            ' set of rates from the ones being picked.
            SQLSTR = "select top 1 * from (SELECT top 6 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=6 order by taxrate desc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            FLDVALUE = ""

            ' No row here, or a null hsncode, leaves "" for the sixth line.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If TMPSRNO = 1 Then
                        RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If

        Return RSTRING

    End Function

    ''' <summary>
    ''' Same as the fifth-rate line, but the inner query keeps seven rates, so it returns the
    ''' seventh rate. When the code has fewer rates it returns "".
    ''' </summary>
    Public Function Tax_Summary_With_HSN_Line7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal TMPHSN As String) As String

        Dim SQLSTR As String
        Dim FLDVALUE As String
        Dim RSTRING As String

        RSTRING = ""

        ' With seven or more rates the seventh lowest comes back. With fewer, no row does.
        SQLSTR = "select top 1 * from (SELECT top 7 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=7 order by taxrate desc"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The same close-then-open order on the shared recordset applies, since Line5 or Line6 may
        ' have left it open.
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        FLDVALUE = ""

        ' With six rates in gstsummary this is 0, and the GSTSummaryOtherVch query runs in its
        ' place.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If TMPSRNO = 1 Then
                    RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                End If
            End If
        Else

            ' Like the two methods above, this sends the same hsncode and the same voucher to both
            ' the inner select and the count subquery. Only the N, here 7, and the table change.
            SQLSTR = "select top 1 * from (SELECT top 7 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=7 order by taxrate desc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            FLDVALUE = ""

            ' No seventh rate in either table leaves "".
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If TMPSRNO = 1 Then
                        RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        RSTRING = "{TEXT," & CStr(DatabaseHandles.Recordset2.Fields(0).Value) & ",15,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & "%,9,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(6).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If

        Return RSTRING

    End Function

    ''' <summary>
    ''' Sums every row of the voucher with no hsncode or taxrate filter, so the totals cover all
    ''' rates of all codes, not just the rows the line methods pick.
    ''' </summary>
    Public Function Tax_Summary_Total_With_HSN(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim SQLSTR As String
        Dim FLDVALUE As String
        Dim RSTRING As String

        RSTRING = ""
        ' With no hsncode or taxrate column selected, the fields are 0 sum(taxamt), 1
        ' sum(igstamt), 2 sum(cgstamt), 3 sum(sgstamt) and 4 the three added. That is two places
        ' lower than the same sums in the line methods.
        SQLSTR = "SELECT sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        FLDVALUE = ""
        ' An aggregate with no GROUP BY returns one row even when nothing matches, with every sum
        ' null. The null check on the first sum sends such a voucher to GSTSummaryOtherVch.
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If TMPSRNO = 1 Then
                    ' The label fills the 15-wide code column and an empty 9-wide column stands
                    ' under the rate. Four 10-wide amounts follow, so the row is 64 characters
                    ' wide like the TMPSRNO 1 rows, and the HLINE2 token after it carries 65.
                    ' Example: rates with taxamt 1000, cgstamt 90, sgstamt 90 and taxamt 500,
                    ' cgstamt 30, sgstamt 30 print 1500, 120, 120 and 240.
                    RSTRING = "{BOLD_ON}{TEXT,Total,15,L}{TEXT,,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{BOLD_OFF}{HLINE2,10,65}"
                ElseIf TMPSRNO = 2 Then
                    ' Three 10-wide amounts make this row 54 characters wide like the TMPSRNO 2
                    ' rows, and its HLINE2 token carries 55. With igstamt 180 and 90 on taxamt
                    ' 1000 and 500, it prints 1500, 270 and 270.
                    RSTRING = "{BOLD_ON}{TEXT,Total,15,L}{TEXT,,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{BOLD_OFF}{HLINE2,10,55}"
                End If
            End If
        Else

            ' Reached when gstsummary has no rows for the voucher, since the sums are then null.
            ' The same sums and the same field order are read from GSTSummaryOtherVch.
            SQLSTR = "SELECT sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(SQLSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            FLDVALUE = ""
            ' An aggregate with no GROUP BY always returns one row, so this count check always
            ' passes. The null check decides, and a voucher with no rows in either table returns
            ' "".
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If TMPSRNO = 1 Then
                        RSTRING = "{BOLD_ON}{TEXT,Total,15,L}{TEXT,,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{BOLD_OFF}{HLINE2,10,65}"
                    ElseIf TMPSRNO = 2 Then
                        RSTRING = "{BOLD_ON}{TEXT,Total,15,L}{TEXT,,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{BOLD_OFF}{HLINE2,10,55}"
                    End If
                End If
            End If
        End If

        Return RSTRING

    End Function
End Class
