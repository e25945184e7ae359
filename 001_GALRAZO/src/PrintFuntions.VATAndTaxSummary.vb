' Builds printable tax-summary blocks for one voucher as strings of brace tags such as
' {TEXT,value,width,align}, {BOLD_ON} and {HLINE2,...}, which other code renders. Each method sums
' taxable amount and IGST, CGST and SGST per tax rate from gstsummary. It re-queries
' GSTSummaryOtherVch when that returns no rows, writes one line per rate, then adds a bold totals
' line. Both methods close and reopen the shared DatabaseHandles.CacheRecordset, so any other code
' still reading that recordset loses its rows when either runs.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns a four-column block of rate, taxable amount, VAT and total tax, printing every
    ''' amount as a magnitude regardless of sign.
    ''' </summary>
    Public Function VAT_Summary(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TSTR As String = ""
        Dim STRSQLNAME As String
        Dim TMPVAT As Double = 0
        Dim SGSTAMT As Double = 0
        Dim STRTAXRATE As String = ""
        Dim IGSTAMT As Double = 0
        Dim TMPTOTAL, CGSTAMT As Double
        TMPTOTAL = 0
        CGSTAMT = 0
        ' Column 5 is the combined tax per rate. For example, rate 5 rows with taxamt 1000, cgst
        ' 25 and sgst 25 give the row (5, 1000, 0, 25, 25, 50).
        STRSQLNAME = "SELECT taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate"
        TSTR = ""
        ' The column widths 10+12+12+12 add up to 46, the same as the HLINE2 length, so a column
        ' change needs both numbers updated.
        TSTR = "{BOLD_OFF}{TEXT,Tax Rate,10,L}{TEXT,Taxable Amt.,12,R}{TEXT,VAT,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,46} " & vbCrLf
        ' State 1 is ADO's adStateOpen. Opening a recordset that is already open raises an error,
        ' so it is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(STRSQLNAME, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        STRTAXRATE = ""
        ' A count not greater than zero sends control to the GSTSummaryOtherVch query instead of
        ' looping.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            DatabaseHandles.CacheRecordset.MoveFirst()
            Do While DatabaseHandles.CacheRecordset.EOF = False
                TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) & "%,10,L}"
                ' Negative sums are multiplied by -1 so that only the magnitude reaches
                ' FormatAmount. A row summing to -1000 prints as 1000.
                If DatabaseHandles.CacheRecordset.Fields(1).Value < 0 Then
                    TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(1).Value * -1, 2) & ",12,R}"
                Else
                    TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(1).Value, 2) & ",12,R}"
                End If
                ' The combined tax in column 5 fills both the VAT and the Total Tax columns, so
                ' the two columns always show the same figure.
                If DatabaseHandles.CacheRecordset.Fields(5).Value < 0 Then
                    TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value * -1, 2) & ",12,R}"
                    TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value * -1, 2) & ",12,R}" & vbCrLf
                Else
                    TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value, 2) & ",12,R}"
                    TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value, 2) & ",12,R}" & vbCrLf
                End If
                ' The running totals add the raw signed values, so mixed signs net out before the
                ' total's magnitude is taken. Rows of 1000 and -300 print as 1000 and 300, but the
                ' total prints as 700.
                IGSTAMT = IGSTAMT + DatabaseHandles.CacheRecordset.Fields(2).Value
                CGSTAMT = CGSTAMT + DatabaseHandles.CacheRecordset.Fields(3).Value
                SGSTAMT = SGSTAMT + DatabaseHandles.CacheRecordset.Fields(4).Value
                TMPVAT = TMPVAT + DatabaseHandles.CacheRecordset.Fields(5).Value
                TMPTOTAL = TMPTOTAL + DatabaseHandles.CacheRecordset.Fields(1).Value
                ' Without MoveNext the EOF test never turns true and the loop does not end.
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        Else
            ' This is the same aggregate query run against the second table. If it also returns
            ' nothing, the block holds only the header and a totals line of zeros.
            STRSQLNAME = "SELECT taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate"
            ' The header is rebuilt here so this branch produces the same column layout as the
            ' first one.
            TSTR = ""
            TSTR = "{BOLD_OFF}{TEXT,Tax Rate,10,L}{TEXT,Taxable Amt.,12,R}{TEXT,VAT,12,R}{TEXT,Total Tax,12,R}{HLINE2,10,46} " & vbCrLf
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(STRSQLNAME, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STRTAXRATE = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                DatabaseHandles.CacheRecordset.MoveFirst()
                Do While DatabaseHandles.CacheRecordset.EOF = False
                    TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) & "%,10,L}"
                    If DatabaseHandles.CacheRecordset.Fields(1).Value < 0 Then
                        TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(1).Value * -1, 2) & ",12,R}"
                    Else
                        TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(1).Value, 2) & ",12,R}"
                    End If
                    If DatabaseHandles.CacheRecordset.Fields(5).Value < 0 Then
                        TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value * -1, 2) & ",12,R}"
                        TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value * -1, 2) & ",12,R}" & vbCrLf
                    Else
                        TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value, 2) & ",12,R}"
                        TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value, 2) & ",12,R}" & vbCrLf
                    End If
                    IGSTAMT = IGSTAMT + DatabaseHandles.CacheRecordset.Fields(2).Value
                    CGSTAMT = CGSTAMT + DatabaseHandles.CacheRecordset.Fields(3).Value
                    SGSTAMT = SGSTAMT + DatabaseHandles.CacheRecordset.Fields(4).Value
                    TMPVAT = TMPVAT + DatabaseHandles.CacheRecordset.Fields(5).Value
                    TMPTOTAL = TMPTOTAL + DatabaseHandles.CacheRecordset.Fields(1).Value
                    DatabaseHandles.CacheRecordset.MoveNext()
                Loop
            End If
        End If
        ' The bold totals line reuses the 10/12/12/12 widths so its figures line up under the
        ' per-rate columns.
        TSTR = TSTR & "{BOLD_ON}{TEXT,Total,10,L}"
        If TMPTOTAL < 0 Then
            TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(TMPTOTAL * -1, 2) & ",12,R}"
        Else
            TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(TMPTOTAL, 2) & ",12,R}"
        End If
        ' The VAT total is printed twice, matching the duplicated column 5 in each row.
        If TMPVAT < 0 Then
            TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(TMPVAT * -1, 2) & ",12,R}"
            TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(TMPVAT * -1, 2) & ",12,R}"
        Else
            TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(TMPVAT, 2) & ",12,R}"
            TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(TMPVAT, 2) & ",12,R}"
        End If
        ' The closing rule has the same 46-character length as the header rule and turns bold off
        ' for any text that follows.
        TSTR = TSTR & "{BOLD_OFF}{HLINE2,10,46}" & vbCrLf
        VAT_Summary = TSTR
    End Function
    ''' <summary>
    ''' Returns a five-column block of rate, taxable amount, CGST, SGST and total tax. Unlike
    ''' VAT_Summary, it prints amounts with their sign.
    ''' </summary>
    Public Function Tax_Summary(ByVal TMPVCHCODE As Int64, ByVal TMPSRNO As Int64) As String
        Dim TSTR As String = ""
        Dim STRSQLNAME As String
        Dim TMPVAT As Double = 0
        Dim SGSTAMT As Double = 0
        Dim STRTAXRATE As String = ""
        Dim IGSTAMT As Double = 0
        Dim TMPTOTAL, CGSTAMT As Double
        TMPTOTAL = 0
        CGSTAMT = 0
        STRSQLNAME = "SELECT taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where vchcode=" & TMPVCHCODE & "  group by taxrate"
        TSTR = ""
        ' The widths 9+10+10+10+10 add up to 49, the HLINE2 length for this layout.
        TSTR = "{BOLD_OFF}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,10,R}{TEXT,CGST,10,R}{TEXT,SGST,10,R}{TEXT,Total Tax,10,R}{HLINE2,10,49} " & vbCrLf
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(STRSQLNAME, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        STRTAXRATE = ""
        ' This uses the same row-count test as VAT_Summary. An empty result moves on to
        ' GSTSummaryOtherVch.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            DatabaseHandles.CacheRecordset.MoveFirst()
            Do While DatabaseHandles.CacheRecordset.EOF = False
                ' IGST in column 2 is not printed, but the Total Tax value in column 5 includes
                ' it. A row with igst 90 and no CGST or SGST shows 0 and 0 but a total tax of 90.
                TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) & "%,9,L}" & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(1).Value, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value, 2) & ",10,R}" & vbCrLf
                ' Column totals are kept in step with the printed columns, so the CGST and SGST
                ' totals at the end equal the sums of those columns.
                IGSTAMT = IGSTAMT + DatabaseHandles.CacheRecordset.Fields(2).Value
                CGSTAMT = CGSTAMT + DatabaseHandles.CacheRecordset.Fields(3).Value
                SGSTAMT = SGSTAMT + DatabaseHandles.CacheRecordset.Fields(4).Value
                TMPVAT = TMPVAT + DatabaseHandles.CacheRecordset.Fields(5).Value
                TMPTOTAL = TMPTOTAL + DatabaseHandles.CacheRecordset.Fields(1).Value
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        Else
            ' This fallback repeats the grouped query against GSTSummaryOtherVch, with the header
            ' reset just below it.
            STRSQLNAME = "SELECT taxrate,sum(taxamt),sum(igstamt),sum(cgstamt),sum(sgstamt),sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummaryOtherVch where vchcode=" & TMPVCHCODE & "  group by taxrate"
            TSTR = ""
            TSTR = "{BOLD_OFF}{TEXT,Tax Rate,9,L}{TEXT,Taxable Amt.,10,R}{TEXT,CGST,10,R}{TEXT,SGST,10,R}{TEXT,Total Tax,10,R}{HLINE2,10,49} " & vbCrLf
            If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
            DatabaseHandles.CacheRecordset.Open(STRSQLNAME, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            STRTAXRATE = ""
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                DatabaseHandles.CacheRecordset.MoveFirst()
                Do While DatabaseHandles.CacheRecordset.EOF = False
                    ' This builds the same five-tag line as the first branch, so both tables give
                    ' identical row formatting.
                    TSTR = TSTR & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2) & "%,9,L}" & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(1).Value, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(3).Value, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(4).Value, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(5).Value, 2) & ",10,R}" & vbCrLf
                    IGSTAMT = IGSTAMT + DatabaseHandles.CacheRecordset.Fields(2).Value
                    CGSTAMT = CGSTAMT + DatabaseHandles.CacheRecordset.Fields(3).Value
                    SGSTAMT = SGSTAMT + DatabaseHandles.CacheRecordset.Fields(4).Value
                    TMPVAT = TMPVAT + DatabaseHandles.CacheRecordset.Fields(5).Value
                    TMPTOTAL = TMPTOTAL + DatabaseHandles.CacheRecordset.Fields(1).Value
                    DatabaseHandles.CacheRecordset.MoveNext()
                Loop
            End If
        End If
        ' The totals line passes the signed sums straight to FormatAmount. A voucher with only
        ' negative rows therefore shows negative totals here, whereas VAT_Summary shows positive
        ' ones.
        TSTR = TSTR & "{BOLD_ON}" & "{TEXT,Total,9,L}" & "{TEXT," & NumberToWords.FormatAmount(TMPTOTAL, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(CGSTAMT, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(SGSTAMT, 2) & ",10,R}" & "{TEXT," & NumberToWords.FormatAmount(TMPVAT, 2) & ",10,R}{BOLD_OFF}{HLINE2,10,49}" & vbCrLf
        Tax_Summary = TSTR
    End Function
End Class
