' Builds the text of a tax summary split by HSN code and tax rate, one line for each rate position
' of a given voucher and HSN. Line1 through Line4 return the line for the first, second, third or
' fourth lowest distinct rate. Each reads gstsummary first and turns to GSTSummaryOtherVch when
' that query gives no rows. All four share the class's Recordset2 and Connection2: each call
' closes Recordset2 if it is open and reopens it on its own query, so no caller can keep a
' position in Recordset2 across these calls. The result is a run of {TEXT,...} tokens, or an empty
' string when no matching row is found or TMPSRNO is neither 1 nor 2.
Imports System.Management
Imports System.Drawing.Printing
Imports ADODB
Imports System.Data.SqlClient
Imports System.Math
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the line for the lowest tax rate of TMPHSN in voucher TMPVCHCODE. TMPSRNO picks the
    ''' column layout: 1 gives six cells with the CGST and SGST sums, and 2 gives five cells with
    ''' the IGST sum instead. Any other value gives an empty string even when data is found.
    ''' </summary>
    Function Tax_Summary_With_HSN_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal TMPHSN As String) As String
        Dim TmpText As String
        Dim SQLSTR As String
        Dim TMPSTR As String
        TMPSTR = ""
        ' Grouping by taxrate and hsncode adds up all rows that share one rate. Ascending order
        ' with top 1 keeps the lowest rate and sets no minimum rate count, so an HSN with a single
        ' rate still prints here; with rates 5, 12 and 18 the row is 5. Doubling single quotes
        ' keeps an HSN that contains a quote inside the SQL literal. By index the columns are 0
        ' hsncode, 1 taxrate, 2 taxable sum, 3 IGST, 4 CGST, 5 SGST and 6 the sum of the three tax
        ' sums.
        SQLSTR = "SELECT top 1 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc"
        ' State 1 means the recordset is open, and ADO raises an error when an open recordset is
        ' opened again, so the previous query is closed first.
        If Recordset2.State = 1 Then Recordset2.Close()
        ' Connection2 must already be open before any of these functions is called, since the
        ' query runs on it directly.
        Recordset2.Open(SQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TmpText = ""
        ' Only a positive RecordCount counts as found; any other value sends control to the
        ' GSTSummaryOtherVch query below.
        If Recordset2.RecordCount > 0 Then
            ' A returned row whose hsncode is null leaves the result empty and does not try the
            ' other table.
            If Not (IsDBNull(Recordset2.Fields(0).Value)) Then
                If TMPSRNO = 1 Then
                    ' For example, an HSN at rate 18 with taxable 1000, CGST 90 and SGST 90 gives
                    ' cells for the HSN, the rate with a % sign appended, 1000, 90, 90 and 180.
                    ' The HSN goes through CStr and every number goes through FormatAmount with 2.
                    TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(5).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    ' This layout leaves out fields 4 and 5 and puts field 3, the IGST sum, before
                    ' the total in field 6.
                    TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                End If
            End If
        Else
            ' The same lowest-rate query, run on GSTSummaryOtherVch. It is reached only when
            ' gstsummary gave no rows for this voucher and HSN.
            SQLSTR = "SELECT top 1 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc"
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TmpText = ""
            If Recordset2.RecordCount > 0 Then
                If Not (IsDBNull(Recordset2.Fields(0).Value)) Then
                    If TMPSRNO = 1 Then
                        TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(5).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        ' TMPSTR starts empty, so every path that builds no tokens returns an empty string.
        Tax_Summary_With_HSN_Line1 = TMPSTR
    End Function

    ''' <summary>
    ''' Returns the line for the second lowest distinct rate, with the same TMPSRNO layouts, field
    ''' indexes and table fallback as Line1.
    ''' </summary>
    Function Tax_Summary_With_HSN_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal TMPHSN As String) As String
        Dim TmpText As String
        Dim SQLSTR As String
        Dim TMPSTR As String
        TMPSTR = ""
        ' The inner query takes the two lowest rates for this HSN in ascending order. The outer
        ' query reverses them and keeps one, so the row returned has the second lowest rate. With
        ' rates 5, 12 and 18 this gives 12. If the HSN has only one rate, no row comes back and
        ' Line2 stays empty.
        SQLSTR = "select top 1 * from (SELECT top 2 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=2 order by taxrate desc"
        ' This call replaces whatever query Recordset2 held, including one left open by Line1.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TmpText = ""
        ' The rate-count condition makes the query return no row when gstsummary has fewer than
        ' two rates for this HSN. That case also falls through to GSTSummaryOtherVch, not only the
        ' case where gstsummary has no rows at all. If gstsummary holds only rate 5 and
        ' GSTSummaryOtherVch holds 5 and 12, Line2 prints the 12 row taken from
        ' GSTSummaryOtherVch.
        If Recordset2.RecordCount > 0 Then
            If Not (IsDBNull(Recordset2.Fields(0).Value)) Then
                If TMPSRNO = 1 Then
                    ' The tokens and field indexes match Line1, so every rate position is laid out
                    ' with the same cells.
                    TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(5).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                End If
            End If
        Else
            ' The fallback repeats the second-lowest selection on GSTSummaryOtherVch, with the
            ' same empty result when fewer rates exist.
            SQLSTR = "select top 1 * from (SELECT top 2 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=2 order by taxrate desc"
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TmpText = ""
            If Recordset2.RecordCount > 0 Then
                If Not (IsDBNull(Recordset2.Fields(0).Value)) Then
                    If TMPSRNO = 1 Then
                        TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(5).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        ' The result is empty when neither table has at least two distinct rates for this HSN, or
        ' when TMPSRNO is not 1 or 2.
        Tax_Summary_With_HSN_Line2 = TMPSTR
    End Function

    ''' <summary>
    ''' Returns the line for the third lowest distinct rate. It follows Line2's pattern but needs at
    ''' least three rates.
    ''' </summary>
    Function Tax_Summary_With_HSN_Line3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal TMPHSN As String) As String
        Dim TmpText As String
        Dim SQLSTR As String
        Dim TMPSTR As String
        TMPSTR = ""
        ' This uses the same pattern with top 3. With rates 5, 12 and 18 the row is 18. With only
        ' 5 and 12 there is no row.
        SQLSTR = "select top 1 * from (SELECT top 3 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=3 order by taxrate desc"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TmpText = ""
        ' As in Line2, a gstsummary holding only one or two rates for the HSN returns no row here,
        ' so control also goes to the GSTSummaryOtherVch query.
        If Recordset2.RecordCount > 0 Then
            If Not (IsDBNull(Recordset2.Fields(0).Value)) Then
                If TMPSRNO = 1 Then
                    TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(5).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                End If
            End If
        Else
            ' The fallback needs at least three distinct rates in GSTSummaryOtherVch as well.
            ' Otherwise the result stays empty.
            SQLSTR = "select top 1 * from (SELECT top 3 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=3 order by taxrate desc"
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TmpText = ""
            If Recordset2.RecordCount > 0 Then
                If Not (IsDBNull(Recordset2.Fields(0).Value)) Then
                    If TMPSRNO = 1 Then
                        TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(5).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                    End If
                End If
            End If
        End If
        ' The result is empty when both tables have fewer than three distinct rates for this HSN.
        Tax_Summary_With_HSN_Line3 = TMPSTR
    End Function

    ''' <summary>
    ''' Returns the line for the fourth lowest distinct rate. Rates beyond the fourth get no line
    ''' from Line1 through Line4.
    ''' </summary>
    Function Tax_Summary_With_HSN_Line4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, ByVal TMPHSN As String) As String
        Dim TmpText As String
        Dim SQLSTR As String
        Dim TMPSTR As String
        TMPSTR = ""
        ' Taking the top 4 and then reversing gives the fourth lowest rate. With three rates 5, 12
        ' and 18 it returns no row. Each position prints a line only when the HSN has at least
        ' that many distinct rates.
        SQLSTR = "select top 1 * from (SELECT top 4 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from gstsummary where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=4 order by taxrate desc"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TmpText = ""
        ' A gstsummary with one to three rates for the HSN yields no row here, so control moves to
        ' GSTSummaryOtherVch.
        If Recordset2.RecordCount > 0 Then
            If Not (IsDBNull(Recordset2.Fields(0).Value)) Then
                If TMPSRNO = 1 Then
                    TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(5).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                ElseIf TMPSRNO = 2 Then
                    TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                End If
            End If
        Else
            ' The fallback on GSTSummaryOtherVch likewise needs four distinct rates there.
            SQLSTR = "select top 1 * from (SELECT top 4 hsncode,taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "'  group by taxrate,hsncode order by taxrate asc) as v where (select count(*) from (select taxrate from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & " and hsncode='" & Replace(TMPHSN, "'", "''") & "' group by taxrate) as c)>=4 order by taxrate desc"
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(SQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TmpText = ""
            If Recordset2.RecordCount > 0 Then
                If Not (IsDBNull(Recordset2.Fields(0).Value)) Then
                    If TMPSRNO = 1 Then
                        TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(5).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                    ElseIf TMPSRNO = 2 Then
                        TMPSTR = "{TEXT," & CStr(Recordset2.Fields(0).Value) & ",15,L}" & "{TEXT," & FormatAmount(Recordset2.Fields(1).Value, 2) & "%,9,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(2).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & FormatAmount(Recordset2.Fields(6).Value, 2) & ",10,R}"
                    End If
                End If

            End If
        End If
        ' The result is empty unless one of the two tables supplied a fourth rate and TMPSRNO is 1
        ' or 2.
        Tax_Summary_With_HSN_Line4 = TMPSTR
    End Function

End Class
