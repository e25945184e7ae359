' Builds the row set for a party-wise match of GST purchase records in the books against those in
' GST2ASummary, and writes every row into ReportLoadData. The filter list is read first to form
' the date conditions and an optional single-party GSTIN condition. The table is then emptied and
' the book rows (V1 = 1) are read from GSTSummary and inserted one by one. After that, the
' GST2ASummary rows (V1 = 2) are read and inserted the same way. Both passes share the progress
' bar, the class-level ProgressCounter and the abort flag, and one INSERT is run per row.
Imports ADODB
Partial Public Class GSTRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the party-filter flag, 1 the party name, 2 and 3 the
    ''' values passed to the date filter builders, 6 the date basis, and 9 a fallback date basis
    ''' used when 6 is neither V nor P.
    ''' </summary>
    Sub loadReconcileGSTR2APartyWiseDetail(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef ReportFilters As ArrayList)
        Dim rsRep As New ADODB.Recordset
        Dim rs3 As New ADODB.Recordset
        ' Holds the voucher date of the current row and is not reset per row, so a row with a null
        ' date reuses the previous row's date.
        Dim TodayDated As Date

        Dim cond As String
        Dim cond2bdate As String
        Dim cond2bGSTIN As String

        Dim GSTIN, pname As String
        Dim vtype, taxtype, vchno As String
        Dim rtype As Double


        Dim Taxable1, taxrate1 As Double
        Dim Amount1 As Double
        Dim IGST1, CGST1, SGST1, CESS1 As Double

        Dim sql1 As String


        ' cond is always built with ReportFilter1, whatever date basis is chosen below, and is
        ' used for the credit-note branch of the book query and for the GST2ASummary query.
        cond = StockValuationReport.ReportFilter1(ReportFilters(2), ReportFilters(3))
        If ReportFilters(6) = "V" Then
            cond2bdate = StockValuationReport.ReportFilter1(ReportFilters(2), ReportFilters(3))
        ElseIf ReportFilters(6) = "P" Then
            cond2bdate = StockValuationReport.ReportFilter2(ReportFilters(2), ReportFilters(3))
        Else
            ' Any value other than V or P in slot 6 defers to slot 9. If reading or comparing slot
            ' 9 throws, for instance when the list has fewer than ten items, ReportFilter1 is
            ' used.
            Try
                If ReportFilters(9) = "V" Then
                    cond2bdate = StockValuationReport.ReportFilter1(ReportFilters(2), ReportFilters(3))
                Else
                    cond2bdate = StockValuationReport.ReportFilter2(ReportFilters(2), ReportFilters(3))
                End If
            Catch
                cond2bdate = StockValuationReport.ReportFilter1(ReportFilters(2), ReportFilters(3))
            End Try
        End If


        ' Empty means no party restriction, so all parties appear in both passes.
        cond2bGSTIN = ""
        If ReportFilters(0) = "Y" Then
            ' The party name in slot 1 is turned into a master code, and that master's t10 value,
            ' which the queries below also expose as GSTIN, becomes the filter value.
            sql1 = "select top 1 t10 from master1 where code=" & CStr(AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(1)), 2, 0)) & ""
            rsRep = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
            If rsRep.RecordCount > 0 Then
                If Not IsDBNull(rsRep.Fields("t10").Value) Then
                    ' Single quotes are doubled before embedding. The condition follows the
                    ' derived table v, so it filters on v's GSTIN column. A party with no record
                    ' or a null t10 leaves the report unfiltered.
                    cond2bGSTIN = " where GSTIN = '" & Replace(CStr(rsRep.Fields("t10").Value), "'", "''") & "'"
                End If
            End If
        End If

        ' Book-side query: four UNION ALL branches over GSTSummary, each grouped per voucher and
        ' tax rate, so a voucher with lines at 5% and 12% gives two rows. Every branch sets Rtype
        ' 1, and vtype R marks invoices while C marks notes.
        sql1 = " select * from ("
        sql1 = sql1 & " select  1 as Rtype,PartyCode,orgvchno,orgvchDate,vchcode,'R' as vtype"
        ' BillAmt is the voucher total from tran1, repeated on every tax-rate row of that voucher
        ' rather than split across them.
        sql1 = sql1 & " ,(select amount from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        sql1 = sql1 & " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN "
        sql1 = sql1 & " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        sql1 = sql1 & " ,taxrate,sum(TaxAmt) as taxaamt,sum(IGSTAmt) as iamt,sum(CGSTAmt) as camt"
        sql1 = sql1 & " ,sum(SGSTAmt) as samt,sum(SurchargeAmt) as cessamt "
        sql1 = sql1 & " from GSTSummary where VchType in (2) and " & cond2bdate & " "
        sql1 = sql1 & " group by PartyCode,orgvchno,orgvchDate,vchcode,taxrate"
        sql1 = sql1 & " union all "

        sql1 = sql1 & " select  1 as Rtype,PartyCode,orgvchno,orgvchDate,vchcode,'C' as vtype"
        sql1 = sql1 & " ,(select amount from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        sql1 = sql1 & " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN "
        sql1 = sql1 & " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        sql1 = sql1 & " ,taxrate,sum(TaxAmt) as taxaamt,sum(IGSTAmt) as iamt,sum(CGSTAmt) as camt"
        sql1 = sql1 & " ,sum(SGSTAmt) as samt,sum(SurchargeAmt) as cessamt "
        ' Vouchers of type 10 are tagged C but keep their stored signs, unlike the type 17 branch
        ' below.
        sql1 = sql1 & " from GSTSummary where VchType in (10) and " & cond2bdate & " "
        sql1 = sql1 & " group by PartyCode,orgvchno,orgvchDate,vchcode,taxrate"

        sql1 = sql1 & " union all "
        sql1 = sql1 & " select 1 as Rtype,PartyCode,orgvchno,orgvchDate,vchcode,'R' as vtype "
        sql1 = sql1 & " ,(select amount from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        sql1 = sql1 & " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN "
        sql1 = sql1 & " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        sql1 = sql1 & " ,taxrate,sum(TaxAmt) as taxaamt,sum(IGSTAmt) as iamt,sum(CGSTAmt) as camt,sum(SGSTAmt) as samt,sum(SurchargeAmt) as cessamt "
        ' Expense vouchers of types 16 and 19 join as invoices only when t1 holds one of the two
        ' spellings of the registered B2B expense label.
        sql1 = sql1 & " from GSTSummary where vchcode in (select vchcode from tran1 where vchtype in (16,19) and (t1='Registered Expense (B2B)' or t1='Registered Expense(B2B)'))  and " & cond2bdate & " "
        sql1 = sql1 & " group by PartyCode,orgvchno,orgvchDate,vchcode,taxrate"

        sql1 = sql1 & " union all"
        ' This branch selects vchno and Dated, but under UNION ALL they arrive in the orgvchno and
        ' orgvchDate columns named by the first branch. It filters on cond, not cond2bdate, and
        ' negates the bill and every tax amount in SQL, so a received credit note of 1000 taxable
        ' is read as -1000.
        sql1 = sql1 & " select 1 as Rtype,PartyCode,vchno,Dated,vchcode,'C' as vtype  "
        sql1 = sql1 & " ,(select amount*-1 from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        sql1 = sql1 & " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN  "
        sql1 = sql1 & " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        sql1 = sql1 & " ,taxrate,sum(TaxAmt*-1) as taxaamt,sum(IGSTAmt*-1) as iamt ,sum(CGSTAmt*-1) as camt,sum(SGSTAmt*-1) as samt,sum(SurchargeAmt*-1) as cessamt "
        sql1 = sql1 & " from GSTSummary where vchcode in (select vchcode from tran1 where vchtype=17 and t1='Cr. Note Received against Purchase')  and " & cond & " "
        sql1 = sql1 & " group by PartyCode,vchno,Dated,vchcode,taxrate"
        sql1 = sql1 & " ) as v " & cond2bGSTIN & ""
        rsRep = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
        ' ProgressCounter is shared by both passes and reset to 1 before each, so the bar runs up
        ' to 100 twice; with 4 rows it shows 25, 50, 75 and 100.
        ProgressCounter = 1


        vchno = "" : vtype = "" : taxtype = "" : GSTIN = "" : pname = ""

        rtype = 0
        Amount1 = 0 : Taxable1 = 0 : taxrate1 = 0 : IGST1 = 0 : SGST1 = 0 : CGST1 = 0 : CESS1 = 0

        ' The table is cleared only here, before the first pass, so the second pass appends to the
        ' book rows.
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("delete from ReportLoadData", 1)
        Do While Not rsRep.EOF
            If Not StockValuationReport.ReportState.reportAbort Then
                PrgressBar.Value = (ProgressCounter / rsRep.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                ' Locals are reset on every row so a null field becomes an empty string or zero
                ' instead of the previous row's value.
                pname = "" : vchno = "" : taxtype = "" : GSTIN = "" : vtype = ""
                rtype = 0 : Amount1 = 0 : Taxable1 = 0 : taxrate1 = 0 : IGST1 = 0 : SGST1 = 0 : CGST1 = 0 : CESS1 = 0
                If Not IsDBNull(rsRep.Fields("pname").Value) Then pname = CStr(rsRep.Fields("pname").Value)
                If Not IsDBNull(rsRep.Fields("orgvchno").Value) Then vchno = Trim(rsRep.Fields("orgvchno").Value)
                If Not IsDBNull(rsRep.Fields("orgvchDate").Value) Then TodayDated = rsRep.Fields("orgvchDate").Value
                If Not IsDBNull(rsRep.Fields("vtype").Value) Then
                    ' Any non-null vtype defaults to B2B and only C turns it into CDRN; a null
                    ' vtype leaves taxtype empty.
                    taxtype = "B2B"
                    If rsRep.Fields("vtype").Value = "R" Then
                        taxtype = "B2B"
                    End If
                    If rsRep.Fields("vtype").Value = "C" Then
                        taxtype = "CDRN"
                    End If
                End If
                If Not IsDBNull(rsRep.Fields("GSTIN").Value) Then GSTIN = CStr(rsRep.Fields("GSTIN").Value)
                If Not IsDBNull(rsRep.Fields("Rtype").Value) Then rtype = CDbl(rsRep.Fields("Rtype").Value)

                If Not IsDBNull(rsRep.Fields("BillAmt").Value) Then Amount1 = CDbl(rsRep.Fields("BillAmt").Value)
                If Not IsDBNull(rsRep.Fields("taxrate").Value) Then taxrate1 = CDbl(rsRep.Fields("taxrate").Value)
                If Not IsDBNull(rsRep.Fields("taxaamt").Value) Then Taxable1 = CDbl(rsRep.Fields("taxaamt").Value)
                If Not IsDBNull(rsRep.Fields("iamt").Value) Then IGST1 = CDbl(rsRep.Fields("iamt").Value)
                If Not IsDBNull(rsRep.Fields("camt").Value) Then CGST1 = CDbl(rsRep.Fields("camt").Value)
                If Not IsDBNull(rsRep.Fields("samt").Value) Then SGST1 = CDbl(rsRep.Fields("samt").Value)
                If Not IsDBNull(rsRep.Fields("cessamt").Value) Then CESS1 = CDbl(rsRep.Fields("cessamt").Value)

                ' Column names and values are kept as pairs so the two lists built below come out
                ' in the same order.
                Dim colData As New List(Of SqlFormatter.StringPair)
                ' The date is written between # signs in dd-MMM-yyyy form, as a date literal
                ' rather than a quoted string; text columns go through QuoteSqlString and numbers
                ' through CStr.
                colData.Add(New SqlFormatter.StringPair("Dated1", "#" & Format(TodayDated, "dd-MMM-yyyy") & "#"))
                colData.Add(New SqlFormatter.StringPair("V1", CStr(rtype)))
                colData.Add(New SqlFormatter.StringPair("V2", CStr(Amount1)))
                colData.Add(New SqlFormatter.StringPair("V3", CStr(taxrate1)))
                colData.Add(New SqlFormatter.StringPair("V4", CStr(Taxable1)))
                colData.Add(New SqlFormatter.StringPair("V5", CStr(IGST1)))
                colData.Add(New SqlFormatter.StringPair("V6", CStr(CGST1)))
                colData.Add(New SqlFormatter.StringPair("V7", CStr(SGST1)))
                colData.Add(New SqlFormatter.StringPair("V8", CStr(CESS1)))
                colData.Add(New SqlFormatter.StringPair("V9", CStr(rsRep.Fields("vchcode").Value)))
                colData.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(pname)))
                colData.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(vchno)))
                colData.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(taxtype)))
                colData.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(GSTIN)))
                sql1 = ""
                sql1 = " INSERT INTO ReportLoadData ("
                ' Builds the column list, then the value list, with a comma before every item
                ' after the first.
                For rcd As Integer = 0 To colData.Count - 1
                    If rcd > 0 Then sql1 = sql1 & ","
                    sql1 = sql1 & colData(rcd).Key
                Next
                sql1 = sql1 & ") values ( "
                For rcd As Integer = 0 To colData.Count - 1
                    If rcd > 0 Then sql1 = sql1 & ","
                    sql1 = sql1 & colData(rcd).Value
                Next
                ' One INSERT is run per source row.
                sql1 = sql1 & " )" : AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(sql1, 1)

                rsRep.MoveNext()
            Else
                ' On abort the method returns at once, keeping the rows inserted so far and
                ' skipping the GST2ASummary pass entirely.
                Exit Sub
            End If
        Loop
        ' GST2ASummary pass: RecType 2 lines are grouped by invoice number, date, GSTIN and tax
        ' rate, with Rtype 2 and with PartyCode and vchcode fixed at 0.
        sql1 = "select * from (select 2 as Rtype,0 as PartyCode,vchno as orgvchno,Dated as orgvchDate,0 as vchcode"
        ' The name comes from one type-2 master whose t10 equals the GSTIN. If none matches, pname
        ' is null and the row is stored with an empty name.
        sql1 = sql1 & " ,(select top 1 name from master1 where t10=GST2ASummary.GSTIN and mastertype=2) as pname"
        ' vtype is taken from the RecType 1 row with the same invoice number, date and GSTIN, so
        ' the CDRN sign flip in the loop below depends on that row.
        sql1 = sql1 & " ,(select type from GST2ASummary as gs where gs.RecType =1 and gs.vchno=GST2ASummary.vchno and gs.Dated=GST2ASummary.Dated and gs.GSTIN=GST2ASummary.GSTIN )  as vtype"
        ' BillAmt sums totalamt over every row of the invoice regardless of RecType, and the same
        ' total repeats on each tax-rate row.
        sql1 = sql1 & " ,(select sum(totalamt) from GST2ASummary as gs where gs.vchno=GST2ASummary.vchno and gs.Dated=GST2ASummary.Dated and gs.GSTIN=GST2ASummary.GSTIN )  as BillAmt"
        sql1 = sql1 & " ,GSTIN "
        sql1 = sql1 & " ,taxrate,sum(TaxableAmt) as taxaamt,sum(IGST) as iamt,sum(CGST) as camt,sum(SGST) as samt ,sum(cess) as cessamt"
        ' Dates here use cond, the same ReportFilter1 condition that the book credit-note branch
        ' uses, not cond2bdate.
        sql1 = sql1 & " from GST2ASummary  where RecType =2  and " & cond & " group by  vchno,Dated,GSTIN,taxrate"
        sql1 = sql1 & " ) as v " & cond2bGSTIN & ""
        rsRep = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
        ProgressCounter = 1

        Do While Not rsRep.EOF
            If Not StockValuationReport.ReportState.reportAbort Then
                PrgressBar.Value = (ProgressCounter / rsRep.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                pname = "" : vchno = "" : taxtype = "" : GSTIN = "" : vtype = ""
                rtype = 0 : Amount1 = 0 : Taxable1 = 0 : taxrate1 = 0 : IGST1 = 0 : SGST1 = 0 : CGST1 = 0 : CESS1 = 0
                If Not IsDBNull(rsRep.Fields("pname").Value) Then pname = CStr(rsRep.Fields("pname").Value)
                If Not IsDBNull(rsRep.Fields("orgvchno").Value) Then vchno = Trim(rsRep.Fields("orgvchno").Value)
                If Not IsDBNull(rsRep.Fields("orgvchDate").Value) Then TodayDated = rsRep.Fields("orgvchDate").Value
                If Not IsDBNull(rsRep.Fields("vtype").Value) Then
                    taxtype = "B2B"
                    If rsRep.Fields("vtype").Value = "R" Then
                        taxtype = "B2B"
                    End If
                    If rsRep.Fields("vtype").Value = "C" Then
                        taxtype = "CDRN"
                    End If
                End If
                If Not IsDBNull(rsRep.Fields("GSTIN").Value) Then GSTIN = CStr(rsRep.Fields("GSTIN").Value)
                If Not IsDBNull(rsRep.Fields("Rtype").Value) Then rtype = CDbl(rsRep.Fields("Rtype").Value)




                ' For CDRN every amount is negated while taxrate keeps its sign, giving these notes
                ' the reversed sign used for book credit notes. A note of 1000 taxable is stored as
                ' -1000.
                If taxtype = "CDRN" Then
                    If Not IsDBNull(rsRep.Fields("BillAmt").Value) Then Amount1 = CDbl(rsRep.Fields("BillAmt").Value * -1)
                    If Not IsDBNull(rsRep.Fields("taxrate").Value) Then taxrate1 = CDbl(rsRep.Fields("taxrate").Value)
                    If Not IsDBNull(rsRep.Fields("taxaamt").Value) Then Taxable1 = CDbl(rsRep.Fields("taxaamt").Value * -1)
                    If Not IsDBNull(rsRep.Fields("iamt").Value) Then IGST1 = CDbl(rsRep.Fields("iamt").Value * -1)
                    If Not IsDBNull(rsRep.Fields("camt").Value) Then CGST1 = CDbl(rsRep.Fields("camt").Value * -1)
                    If Not IsDBNull(rsRep.Fields("samt").Value) Then SGST1 = CDbl(rsRep.Fields("samt").Value * -1)
                    If Not IsDBNull(rsRep.Fields("cessamt").Value) Then CESS1 = CDbl(rsRep.Fields("cessamt").Value * -1)
                Else
                    If Not IsDBNull(rsRep.Fields("BillAmt").Value) Then Amount1 = CDbl(rsRep.Fields("BillAmt").Value)
                    If Not IsDBNull(rsRep.Fields("taxrate").Value) Then taxrate1 = CDbl(rsRep.Fields("taxrate").Value)
                    If Not IsDBNull(rsRep.Fields("taxaamt").Value) Then Taxable1 = CDbl(rsRep.Fields("taxaamt").Value)
                    If Not IsDBNull(rsRep.Fields("iamt").Value) Then IGST1 = CDbl(rsRep.Fields("iamt").Value)
                    If Not IsDBNull(rsRep.Fields("camt").Value) Then CGST1 = CDbl(rsRep.Fields("camt").Value)
                    If Not IsDBNull(rsRep.Fields("samt").Value) Then SGST1 = CDbl(rsRep.Fields("samt").Value)
                    If Not IsDBNull(rsRep.Fields("cessamt").Value) Then CESS1 = CDbl(rsRep.Fields("cessamt").Value)
                End If

                Dim colData As New List(Of SqlFormatter.StringPair)
                colData.Add(New SqlFormatter.StringPair("Dated1", "#" & Format(TodayDated, "dd-MMM-yyyy") & "#"))
                colData.Add(New SqlFormatter.StringPair("V1", CStr(rtype)))
                colData.Add(New SqlFormatter.StringPair("V2", CStr(Amount1)))
                colData.Add(New SqlFormatter.StringPair("V3", CStr(taxrate1)))
                colData.Add(New SqlFormatter.StringPair("V4", CStr(Taxable1)))
                colData.Add(New SqlFormatter.StringPair("V5", CStr(IGST1)))
                colData.Add(New SqlFormatter.StringPair("V6", CStr(CGST1)))
                colData.Add(New SqlFormatter.StringPair("V7", CStr(SGST1)))
                colData.Add(New SqlFormatter.StringPair("V8", CStr(CESS1)))
                colData.Add(New SqlFormatter.StringPair("V9", CStr(rsRep.Fields("vchcode").Value)))
                colData.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(pname)))
                colData.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(vchno)))
                colData.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(taxtype)))
                colData.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(GSTIN)))
                sql1 = ""
                sql1 = " INSERT INTO ReportLoadData ("
                For rcd As Integer = 0 To colData.Count - 1
                    If rcd > 0 Then sql1 = sql1 & ","
                    sql1 = sql1 & colData(rcd).Key
                Next
                sql1 = sql1 & ") values ( "
                For rcd As Integer = 0 To colData.Count - 1
                    If rcd > 0 Then sql1 = sql1 & ","
                    sql1 = sql1 & colData(rcd).Value
                Next
                ' These rows go into the same ReportLoadData columns as the book rows and are told
                ' apart by V1.
                sql1 = sql1 & " )" : AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(sql1, 1)
                rsRep.MoveNext()
            Else
                ' An abort here keeps every book row plus the GST2ASummary rows inserted so far.
                Exit Sub
            End If
        Loop
    End Sub
End Class
