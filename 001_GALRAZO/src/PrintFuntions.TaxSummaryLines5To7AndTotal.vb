' Builds printable GST rate-summary rows for a voucher as strings of {TEXT,...} layout tokens, one
' row per call. Each LineN method fetches the summed row for the Nth lowest distinct tax rate, and
' Tax_Summary_Total sums across every rate. All of them read gstsummary first and query
' GSTSummaryOtherVch only when the first query gives no usable row. TMPSRNO picks the layout: 1
' gives rate, taxamt, cgstamt, sgstamt and tax total; 2 gives rate, taxamt, igstamt and tax total;
' any other value returns an empty string. Every method reuses the shared
' DatabaseHandles.Recordset2 on Connection2 and leaves it open, so a caller still reading that
' recordset must finish first.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the fifth lowest rate's row, or "" in three cases: neither table has five distinct
    ''' rates for the voucher, field 0 is null, or TMPSRNO is neither 1 nor 2. The query's field
    ''' order is 0 taxrate, 1 taxamt sum, 2 igstamt sum, 3 cgstamt sum, 4 sgstamt sum, and 5 the sum
    ''' of those three tax sums.
    ''' </summary>
    Public Function Tax_Summary_Line5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim strmain As String = ""
        Dim str As String
        Dim sSql As String
        ' The inner query keeps the five lowest distinct rates, and the outer one takes the
        ' highest of those. Rates 0, 5, 12, 18 and 28 give 28. With only 5, 12 and 18, no row comes
        ' back, so fewer than five rates yield no line.
        sSql = "select top 1 * from (SELECT top 5 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=5 order by taxrate desc"
        ' State 1 is adStateOpen; ADO raises an error when Open is called on a recordset that is
        ' already open, so the recordset left open by an earlier call is closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Connection2 must already be open; the new result replaces whatever Recordset2 held
        ' before.
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        str = ""
        ' If gstsummary has fewer than five distinct rates, the count filter rejects every row and
        ' control reaches the Else branch. A voucher with gstsummary rows at only three rates is
        ' therefore looked up again in GSTSummaryOtherVch.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If TMPSRNO = 1 Then
                    ' Five tokens: the rate with a percent sign and L, then fields 1, 3, 4 and 5
                    ' with R, skipping field 2. Example: rate 28 with sums 1000, 0, 140, 140
                    ' prints 28%, 1000, 140, 140 and 280 (0+140+140), each value passed through
                    ' FormatAmount with 2.
                    strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    ' Four tokens: rate, field 1, field 2 and field 5, skipping the cgstamt and
                    ' sgstamt sums. Field 5 still adds all three tax sums, so igstamt 180 with
                    ' zero cgst and sgst shows 180 in the last column.
                    strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                End If
            End If
        Else
            ' Same query against GSTSummaryOtherVch, so the same rule of five distinct rates
            ' applies to the fallback table.
            sSql = "select top 1 * from (SELECT top 5 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=5 order by taxrate desc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            str = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If TMPSRNO = 1 Then
                        ' Identical to the gstsummary branch above. A change to a column here must
                        ' be copied there, into the TMPSRNO 2 layout and into the other LineN
                        ' methods.
                        strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        ' strmain starts as "" and changes only in the matched branches, so callers get "" rather
        ' than Nothing for a missing row.
        Return (strmain)
    End Function
    ''' <summary>
    ''' Returns the sixth lowest distinct rate's row, with the same fields, layouts and fallback as
    ''' Tax_Summary_Line5. Only the TOP value and the count threshold change, from 5 to 6.
    ''' </summary>
    Public Function Tax_Summary_Line6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim strmain As String = ""
        Dim str As String
        Dim sSql As String
        ' Rates 0, 5, 12, 18, 28 and 40 give 40. With fewer than six rates, no row
        ' is returned.
        sSql = "select top 1 * from (SELECT top 6 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=6 order by taxrate desc"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        str = ""
        ' With exactly five rates in gstsummary, the count check fails (5 < 6) and no row comes
        ' back. The method then tries GSTSummaryOtherVch instead of returning "" at once.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If TMPSRNO = 1 Then
                    strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                End If
            End If
        Else
            ' If GSTSummaryOtherVch holds six or more rates for the voucher, its sixth lowest is
            ' printed even when gstsummary had rows of its own.
            sSql = "select top 1 * from (SELECT top 6 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=6 order by taxrate desc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            str = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If TMPSRNO = 1 Then
                        strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        Return (strmain)
    End Function
    ''' <summary>
    ''' Returns the seventh lowest distinct rate's row. TOP 7 and the &gt;=7 threshold are the only
    ''' differences from Tax_Summary_Line5 and Tax_Summary_Line6.
    ''' </summary>
    Public Function Tax_Summary_Line7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim strmain As String = ""
        Dim str As String
        Dim sSql As String
        ' The inner query keeps seven rates ascending and the outer query takes the last of them.
        ' With fewer than seven rates, no row is returned.
        sSql = "select top 1 * from (SELECT top 7 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=7 order by taxrate desc"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        str = ""
        ' Example: rates 0, 0.25, 3, 5, 12, 18, 28 and 40 leave 0 through 28 in the inner TOP 7.
        ' The outer query picks 28, the seventh lowest, and this method never picks 40.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If TMPSRNO = 1 Then
                    strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    ' Same four-column layout as the other LineN methods; field 5 includes cgstamt
                    ' and sgstamt even though they are not printed.
                    strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                End If
            End If
        Else
            ' Fallback over GSTSummaryOtherVch, reached both when gstsummary has no rows for the
            ' voucher and when it has fewer than seven rates.
            sSql = "select top 1 * from (SELECT top 7 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=7 order by taxrate desc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            str = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If TMPSRNO = 1 Then
                        strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        strmain = "{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(5).Value), 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        Return (strmain)
    End Function
    ''' <summary>
    ''' Returns the bold Total row over all of the voucher's rates. It uses the same TMPSRNO layouts
    ''' as the LineN methods, but the label Total takes the rate column and there is no taxrate
    ''' field. Every index is therefore one lower: 0 taxamt, 1 igstamt, 2 cgstamt, 3 sgstamt, 4
    ''' their tax sum.
    ''' </summary>
    Public Function Tax_Summary_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim strmain As String = ""
        Dim str As String
        Dim sSql As String
        ' Without GROUP BY the aggregate gives exactly one row, which is all nulls when gstsummary
        ' has nothing for the voucher.
        sSql = "SELECT sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        str = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
            ' An aggregate with no matching rows still returns one row of nulls; such a voucher is
            ' totalled from GSTSummaryOtherVch below.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                If TMPSRNO = 1 Then
                    ' Prints fields 0, 2, 3 and 4 between BOLD_ON and BOLD_OFF. The five columns
                    ' take 9+4×10=49 characters, and the HLINE2 token after them carries 50, where
                    ' the four-column layout (39 characters) carries 40.
                    strmain = "{BOLD_ON}{TEXT,Total,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{BOLD_OFF}{HLINE2,10,50}"
                ElseIf TMPSRNO = 2 Then
                    ' Example: taxamt 1000 and igstamt 180 give Total, 1000, 180 and 180, since
                    ' field 4 adds 180+0+0.
                    strmain = "{BOLD_ON}{TEXT,Total,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{BOLD_OFF}{HLINE2,10,40}"
                End If
            End If
        Else
            ' Same sums over GSTSummaryOtherVch. A voucher absent from both tables leaves field 0
            ' null here too, and the method returns "".
            sSql = "SELECT sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  "
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            str = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    If TMPSRNO = 1 Then
                        strmain = "{BOLD_ON}{TEXT,Total,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{BOLD_OFF}{HLINE2,10,50}"
                    ElseIf TMPSRNO = 2 Then
                        ' Mirrors the gstsummary TMPSRNO 2 row, so both copies must change
                        ' together.
                        strmain = "{BOLD_ON}{TEXT,Total,9,L}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(1).Value), 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(4).Value), 2) & ",10,R}{BOLD_OFF}{HLINE2,10,40}"
                    End If
                End If
            End If
        End If
        Return (strmain)
    End Function
End Class
