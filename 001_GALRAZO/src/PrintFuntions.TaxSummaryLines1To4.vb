' Builds print lines for a voucher's tax summary, one line per tax rate, as markup tokens of the
' form {TEXT,value,width,alignment}. Each of the four functions picks the Nth lowest distinct
' taxrate for the voucher code from gstsummary. Only when that query returns no row does it run
' the same query against GSTSummaryOtherVch. TMPSRNO chooses the layout: 1 gives rate, taxable,
' sum(cgstamt), sum(sgstamt) and total tax columns; 2 gives rate, taxable, sum(igstamt) and total
' tax; any other value gives an empty string. All four share DatabaseHandles.Recordset2 on
' Connection2, close it if it is open before each query, and leave it open on return, so a caller
' cannot rely on its earlier contents after a call.
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D


Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns the line for the lowest rate. The query groups the voucher's rows by taxrate and
    ''' sums each amount column, so the field indexes used below are 0 taxrate, 1 sum(taxamt), 2
    ''' sum(igstamt), 3 sum(cgstamt), 4 sum(sgstamt) and 5 their combined tax. For rates 5 and 18,
    ''' the line shows 5. No count guard is needed here, because any returned row means at least one
    ''' rate exists.
    ''' </summary>
    Function Tax_Summary_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim rsTOT As String
        Dim STR As String = ""
        ' Field 5 adds the three tax sums. For example, a group with igstamt 0, cgstamt 90 and
        ' sgstamt 90 yields 180, so the last column holds the full tax whichever layout is chosen.
        Dim T As String = "SELECT top 1 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc"
        ' State 1 is the ADO open state. The shared recordset must be closed before Open is called
        ' again, because ADO will not open a recordset that is already open.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Cursor type 2 and lock type 3 are the ADO dynamic cursor and optimistic lock values. The
        ' voucher code is a Long and is written into the SQL text as a number.
        DatabaseHandles.Recordset2.Open(T, DatabaseHandles.Connection2, 2, 3)
        rsTOT = ""
        ' Zero rows means gstsummary holds nothing for this voucher, so control moves to the
        ' fallback table below.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null taxrate in the chosen row leaves the line empty. The fallback table is not
            ' tried in that case, because a row did come back.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Layout 1 reads fields 3 and 4 and skips field 2. The rate column is 9 wide, left
                ' aligned and followed by a percent sign; each amount column is 10 wide and right
                ' aligned.
                If TMPSRNO = 1 Then
                    STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    ' Layout 2 reads field 2 in place of fields 3 and 4, so it has one column
                    ' fewer than layout 1.
                    STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                End If
            End If
        Else
            ' Runs the same query against GSTSummaryOtherVch. That table's columns must line up
            ' with gstsummary's for the field indexes below to hold.
            T = "SELECT top 1 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(T, DatabaseHandles.Connection2, 2, 3)
            ' If this table also has no rows, STR keeps its initial empty string.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    If TMPSRNO = 1 Then
                        STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        ' An empty result means no line for this rate: either the voucher has no such rate in
        ' either table, or TMPSRNO is not 1 or 2.
        Return STR
    End Function


    ''' <summary>
    ''' Returns the line for the second lowest rate, using the same field indexes, layouts and
    ''' fallback as Tax_Summary_Line1.
    ''' </summary>
    Function Tax_Summary_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim rsTOT As String
        Dim STR As String = ""
        ' The inner query keeps the two lowest rates in ascending order, and the outer top 1 in
        ' descending order takes the higher of the two. For rates 5, 12 and 18, the inner rows are
        ' 5 and 12, so the line shows 12. When the voucher has only one rate, the count subquery
        ' makes the query return no row. Without that guard, the outer query would pick the single
        ' rate again and repeat the first line.
        Dim T As String = "select top 1 * from (SELECT top 2 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=2 order by taxrate desc"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(T, DatabaseHandles.Connection2, 2, 3)
        rsTOT = ""
        ' An empty result here also occurs when gstsummary holds fewer than two rates for the
        ' voucher. In that case GSTSummaryOtherVch is queried even though gstsummary had rows.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                If TMPSRNO = 1 Then
                    STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                End If
            End If
        Else
            ' The count subquery also reads GSTSummaryOtherVch, so the chosen rate and the
            ' two-rate guard both come from the same table.
            T = "select top 1 * from (SELECT top 2 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=2 order by taxrate desc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(T, DatabaseHandles.Connection2, 2, 3)
            rsTOT = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    If TMPSRNO = 1 Then
                        STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        ' Returns empty when neither table yields a second rate.
        Return STR
    End Function
    ''' <summary>
    ''' Returns the line for the third lowest rate. Field indexes, layouts and fallback follow
    ''' Tax_Summary_Line1.
    ''' </summary>
    Function Tax_Summary_Line3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim rsTOT As String
        Dim STR As String = ""
        ' Same nesting with top 3. For rates 5, 12, 18 and 28, the line shows 18. With only 5 and
        ' 12 present, no row comes back and the line stays empty.
        Dim T As String = "select top 1 * from (SELECT top 3 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=3 order by taxrate desc"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(T, DatabaseHandles.Connection2, 2, 3)
        rsTOT = ""
        ' As in Tax_Summary_Line2, fewer than three rates in gstsummary also sends control to the
        ' fallback branch.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                If TMPSRNO = 1 Then
                    STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                End If
            End If
        Else
            ' This fallback query has its own guard, which needs at least three distinct rates in
            ' GSTSummaryOtherVch.
            T = "select top 1 * from (SELECT top 3 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=3 order by taxrate desc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(T, DatabaseHandles.Connection2, 2, 3)
            rsTOT = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    If TMPSRNO = 1 Then
                        STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        Return STR
    End Function

    ''' <summary>
    ''' Returns the line for the fourth lowest rate. No function here reaches a fifth rate, so in
    ''' the example below the 40 rate is never printed.
    ''' </summary>
    Function Tax_Summary_Line4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim rsTOT As String
        Dim STR As String = ""
        ' With top 4 and rates 5, 12, 18, 28 and 40, the inner rows are 5 to 28, and the line
        ' shows 28. With fewer than four rates, no row comes back.
        Dim T As String = "select top 1 * from (SELECT top 4 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=4 order by taxrate desc"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(T, DatabaseHandles.Connection2, 2, 3)
        rsTOT = ""
        ' Fewer than four rates in gstsummary for the voucher gives zero rows, so control also
        ' falls through to GSTSummaryOtherVch.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' For layout 1, the total in field 5 should equal field 3 plus field 4 whenever
                ' sum(igstamt) is zero for the rate.
                If TMPSRNO = 1 Then
                    STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                End If
            End If
        Else
            ' This fallback guard counts distinct rates in GSTSummaryOtherVch and needs at least
            ' four.
            T = "select top 1 * from (SELECT top 4 taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate order by taxrate asc ) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " group by taxrate) as c)>=4 order by taxrate desc"
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(T, DatabaseHandles.Connection2, 2, 3)
            rsTOT = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    If TMPSRNO = 1 Then
                        STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(3).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(4).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        STR = "{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2) & "%,9,L}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(1).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(2).Value, 2) & ",10,R}{TEXT," & NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(5).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        ' Recordset2 is still open here. The next call to any of these functions closes it before
        ' reusing it.
        Return STR
    End Function

End Class
