' Fills the ReportLoadData work table with two sets of GST purchase-side detail rows for the
' report. It first empties the table. A union query over GSTSummary then produces book-side rows,
' tagged Dtype 1, and a second query over GstIMSSummary produces IMS rows, tagged Dtype 2; both
' are appended as row-by-row INSERTs. Both passes use the same optional GSTIN filter, the same
' progress bar, the same abort flag and the ProgressCounter value. The V and T columns hold
' different data in each pass, so anything reading ReportLoadData must branch on V1.
Partial Public Class GSTRepModule

    ''' <summary>
    ''' ReportFilters is read by index. Index 0 set to "Y" restricts the report to the party named
    ''' at index 1. Indexes 2 and 3 give the date range. Indexes 6 and 9 choose between voucher-date
    ''' and posting-date filtering.
    ''' </summary>
    Sub load_GSTR_IMS_Detail(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef ReportFilters As ArrayList)

        Dim rs As New ADODB.Recordset
        Dim rspaddcols As New ADODB.Recordset
        Dim TmpStr As String
        Dim TmpStr2 As String
        Dim Billdate As Date
        Dim BillAmount As Double
        Dim sno As Double
        Dim PartyName As String
        Dim BillNo As String
        Dim GSTIN As String
        Dim TaxRate As Double
        Dim TaxAmount As Double
        Dim withouttaxamt As Double
        Dim Chargesamt As Double
        Dim SGSTAmount As Double
        Dim CessAmount As Double
        Dim action As String
        Dim ispending As String
        Dim invtype As String
        Dim srcform As String
        Dim srcstatus As String
        Dim pos As Double
        Dim partycatname As String

        ' This filter is always on voucher date, whatever date basis was chosen. It is used for
        ' the credit-note branch and for the whole IMS query.
        Dim VchDateFilter As String = StockValuationReport.GetVchDatefilter(ReportFilters(2), ReportFilters(3))

        ' Index 6 decides first: "V" means voucher date and "P" means posting date. Any other
        ' value falls through to index 9, where "V" means voucher date and anything else means
        ' posting date. For example, index 6 "" with index 9 "V" gives the voucher-date filter.
        If ReportFilters(6) = "V" Then
            TmpStr2 = StockValuationReport.GetVchDatefilter(ReportFilters(2), ReportFilters(3))
        ElseIf ReportFilters(6) = "P" Then
            TmpStr2 = StockValuationReport.GetPostingDatefilter(ReportFilters(2), ReportFilters(3))
        ElseIf ReportFilters(9) = "V" Then
            TmpStr2 = StockValuationReport.GetVchDatefilter(ReportFilters(2), ReportFilters(3))
        Else
            TmpStr2 = StockValuationReport.GetPostingDatefilter(ReportFilters(2), ReportFilters(3))
        End If

        Dim memcode As String = ""
        ' The party name is resolved with MasterName2Code(..., 2, 0), and its t10 value becomes a
        ' GSTIN condition. If no row is found or t10 is NULL, memcode stays empty and both queries
        ' run unfiltered.
        If ReportFilters(0) = "Y" Then
            TmpStr = "select top 1 t10 from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ""
            rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)

            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("t10").Value) Then
                    ' Single quotes are doubled before the GSTIN is put into the literal. memcode
                    ' is later appended after the "as v" alias of both queries.
                    memcode = " where GSTIN = '" & Replace(rs.Fields("t10").Value, "'", "''") & "'"
                End If
            End If
        End If

        ' Each branch is wrapped in a derived table so that the appended WHERE on GSTIN can filter
        ' a column that is itself computed by a subquery.
        TmpStr = " select * from ("
        TmpStr &= " select  1 as Dtype,PartyCode,orgvchno,orgvchDate,vchcode,ITCClaimedStatus,'R' as vtype,vchtype"
        ' BillAmt, GSTIN and pname are correlated subqueries that run per group. Rows are grouped
        ' by tax rate as well as voucher, so a voucher with two rates yields two rows that both
        ' carry the full BillAmt.
        TmpStr &= " ,(select amount from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        TmpStr &= " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN "
        TmpStr &= " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        TmpStr &= " ,taxrate,sum(TaxAmt) as taxaamt,sum(IGSTAmt) as iamt,sum(CGSTAmt) as camt"
        TmpStr &= " ,sum(SGSTAmt) as samt,sum(SurchargeAmt) as cessamt "
        ' The first branch covers voucher type 2 rows, with amounts kept as stored.
        TmpStr &= " from GSTSummary where VchType in (2) and " & TmpStr2 & " "
        TmpStr &= " group by PartyCode,orgvchno,orgvchDate,vchcode,taxrate,ITCClaimedStatus,vchtype"
        TmpStr &= " union all "
        ' The voucher type 10 branch negates every amount so these vouchers reduce totals. For
        ' example, TaxAmt 500 becomes taxaamt -500.
        TmpStr &= " select  1 as Dtype,PartyCode,orgvchno,orgvchDate,vchcode,ITCClaimedStatus,'R' as vtype ,vchtype"
        TmpStr &= " ,(select amount*-1 from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        TmpStr &= " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN "
        TmpStr &= " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        TmpStr &= " ,taxrate,sum(TaxAmt*-1) as taxaamt,sum(IGSTAmt*-1) as iamt,sum(CGSTAmt*-1) as camt"
        TmpStr &= " ,sum(SGSTAmt*-1) as samt,sum(SurchargeAmt*-1) as cessamt "
        TmpStr &= " from GSTSummary where VchType in (10) and " & TmpStr2 & " "
        TmpStr &= " group by PartyCode,orgvchno,orgvchDate,vchcode,taxrate,ITCClaimedStatus,vchtype"
        TmpStr &= " union all "
        TmpStr &= " select 1 as Dtype,PartyCode,orgvchno,orgvchDate,vchcode,ITCClaimedStatus,'R' as vtype,vchtype "
        TmpStr &= " ,(select amount from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        TmpStr &= " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN "
        TmpStr &= " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        TmpStr &= " ,taxrate,sum(TaxAmt) as taxaamt,sum(IGSTAmt) as iamt,sum(CGSTAmt) as camt,sum(SGSTAmt) as samt,sum(SurchargeAmt) as cessamt "
        ' Voucher types 16 and 19 are included only when tran1.t1 names the registered B2B expense
        ' category. Both spellings, with and without the space before the bracket, are accepted.
        TmpStr &= " from GSTSummary where vchcode in (select vchcode from tran1 where vchtype in (16,19) and (t1='Registered Expense (B2B)' or t1='Registered Expense(B2B)'))  and " & TmpStr2 & " "
        TmpStr &= " group by PartyCode,orgvchno,orgvchDate,vchcode,taxrate,ITCClaimedStatus,vchtype"
        TmpStr &= " union all"
        ' The credit-note branch selects vchno and Dated, not orgvchno and orgvchDate. A union
        ' takes its column names from the first branch, so these values are read below as orgvchno
        ' and orgvchDate. The 'C' tag marks these rows as credit notes.
        TmpStr &= " select 1 as Dtype,PartyCode,vchno,Dated,vchcode,ITCClaimedStatus,'C' as vtype ,vchtype "
        TmpStr &= " ,(select amount*-1 from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        TmpStr &= " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN  "
        TmpStr &= " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        TmpStr &= " ,taxrate,sum(TaxAmt*-1) as taxaamt,sum(IGSTAmt*-1) as iamt ,sum(CGSTAmt*-1) as camt,sum(SGSTAmt*-1) as samt,sum(SurchargeAmt*-1) as cessamt "
        ' Only voucher type 17 with this exact t1 text is included, and it is always filtered by
        ' voucher date.
        TmpStr &= " from GSTSummary where vchcode in (select vchcode from tran1 where vchtype=17 and t1='Cr. Note Received against Purchase')  and " & VchDateFilter & " "
        TmpStr &= " group by PartyCode,vchno,Dated,vchcode,taxrate,ITCClaimedStatus,vchtype"
        TmpStr &= " ) as v " & memcode & ""

        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)


        ' These variables are initialised before the loop. They are reset again on every row so
        ' that a NULL column writes 0 or an empty string rather than the previous row's value.
        ProgressCounter = 1
        PartyName = ""
        BillNo = ""
        invtype = ""
        GSTIN = ""
        partycatname = ""
        srcform = ""
        srcstatus = ""
        action = ""
        ispending = ""
        sno = 0
        BillAmount = 0
        TaxRate = 0
        TaxAmount = 0
        withouttaxamt = 0
        Chargesamt = 0
        SGSTAmount = 0
        CessAmount = 0
        pos = 0

        ' The table is cleared only here. The second pass appends to it, so after both loops it
        ' holds Dtype 1 and Dtype 2 rows together.
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("delete from ReportLoadData", 1)
        Do While Not rs.EOF
            ' An abort leaves the rows inserted so far in ReportLoadData.
            If StockValuationReport.ReportOptions.reportAbort Then
                Exit Sub
            End If
            ' The value is the percent of rows reached. For example, the 3rd row of 12 sets 25.
            ' The loop body never runs when the recordset is empty.
            PrgressBar.Value = CInt(ProgressCounter / rs.RecordCount * 100)
            ProgressCounter += 1
            ' Billdate is not reset here. A row with a NULL date therefore reuses the previous
            ' row's date.
            PartyName = ""
            BillNo = ""
            invtype = ""
            GSTIN = ""
            partycatname = ""
            sno = 0
            BillAmount = 0
            TaxRate = 0
            TaxAmount = 0
            withouttaxamt = 0
            Chargesamt = 0
            SGSTAmount = 0
            CessAmount = 0

            If Not IsDBNull(rs.Fields("pname").Value) Then
                PartyName = rs.Fields("pname").Value
            End If
            If Not IsDBNull(rs.Fields("orgvchno").Value) Then
                BillNo = Trim(rs.Fields("orgvchno").Value)
            End If
            If Not IsDBNull(rs.Fields("orgvchDate").Value) Then
                Billdate = rs.Fields("orgvchDate").Value
            End If

            ' Any non-NULL tag starts as B2B, and only "C" changes it to CDRN.
            If Not IsDBNull(rs.Fields("vtype").Value) Then
                invtype = "B2B"
                If rs.Fields("vtype").Value = "R" Then
                    invtype = "B2B"
                End If
                If rs.Fields("vtype").Value = "C" Then
                    invtype = "CDRN"
                End If

            End If

            If Not IsDBNull(rs.Fields("GSTIN").Value) Then
                GSTIN = rs.Fields("GSTIN").Value
            End If
            If Not IsDBNull(rs.Fields("Dtype").Value) Then
                sno = rs.Fields("Dtype").Value
            End If



            If Not IsDBNull(rs.Fields("BillAmt").Value) Then
                BillAmount = rs.Fields("BillAmt").Value
            End If
            If Not IsDBNull(rs.Fields("taxrate").Value) Then
                TaxRate = rs.Fields("taxrate").Value
            End If

            If Not IsDBNull(rs.Fields("taxaamt").Value) Then
                TaxAmount = rs.Fields("taxaamt").Value
            End If
            ' The IGST sum goes into withouttaxamt and the CGST sum into Chargesamt. Despite the
            ' variable names, V5 and V6 hold IGST and CGST.
            If Not IsDBNull(rs.Fields("iamt").Value) Then
                withouttaxamt = rs.Fields("iamt").Value
            End If
            If Not IsDBNull(rs.Fields("camt").Value) Then
                Chargesamt = rs.Fields("camt").Value
            End If


            If Not IsDBNull(rs.Fields("samt").Value) Then
                SGSTAmount = rs.Fields("samt").Value
            End If

            If Not IsDBNull(rs.Fields("cessamt").Value) Then
                CessAmount = rs.Fields("cessamt").Value
            End If

            Dim ar As New List(Of SqlFormatter.StringPair)
            ' The date is written between # marks in dd-MMM-yyyy form, for example #05-Mar-2024#.
            ar.Add(New SqlFormatter.StringPair("Dated1", "#" & Format(Billdate, "dd-MMM-yyyy") & "#"))
            ar.Add(New SqlFormatter.StringPair("V1", sno))
            ar.Add(New SqlFormatter.StringPair("V2", BillAmount))
            ar.Add(New SqlFormatter.StringPair("V3", TaxRate))
            ar.Add(New SqlFormatter.StringPair("V4", TaxAmount))
            ar.Add(New SqlFormatter.StringPair("V5", withouttaxamt))
            ar.Add(New SqlFormatter.StringPair("V6", Chargesamt))
            ar.Add(New SqlFormatter.StringPair("V7", SGSTAmount))
            ar.Add(New SqlFormatter.StringPair("V8", CessAmount))
            ' V9 to V11 take the raw field values without a NULL check. In this pass V10 is
            ' ITCClaimedStatus and V11 is the voucher type.
            ar.Add(New SqlFormatter.StringPair("V9", rs.Fields("vchcode").Value))
            ar.Add(New SqlFormatter.StringPair("V10", rs.Fields("ITCClaimedStatus").Value))
            ar.Add(New SqlFormatter.StringPair("V11", rs.Fields("vchtype").Value))

            ' Text values pass through QuoteSqlString because they are concatenated into the
            ' INSERT. Numeric values are concatenated as they stand.
            ar.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(PartyName)))
            ar.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(BillNo)))
            ar.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(invtype)))
            ar.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(GSTIN)))

            TmpStr = ""
            ' The column list and the values list are built from the same list in the same order,
            ' so each value lines up with its key.
            TmpStr = " INSERT INTO ReportLoadData ("
            For j = 0 To ar.Count - 1
                Dim objfd As SqlFormatter.StringPair = ar.Item(j)
                If (j > 0) Then
                    TmpStr = TmpStr & ","
                End If
                TmpStr = TmpStr & objfd.Key
            Next
            TmpStr = TmpStr & ") values ( "
            For j = 0 To ar.Count - 1
                Dim objfd As SqlFormatter.StringPair = ar.Item(j)
                If (j > 0) Then
                    TmpStr = TmpStr & ","
                End If
                TmpStr = TmpStr & objfd.Value
            Next
            TmpStr = TmpStr & " )"
            ' One INSERT is executed per source row.
            AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(TmpStr, 1)
            rs.MoveNext()
        Loop

        ' IMS rows are tagged Dtype 2, and PartyCode and vchcode are fixed at 0. The party name
        ' comes from the first type-2 master whose t10 equals the row's GSTIN.
        TmpStr = "  select * from (  select  2 as Dtype ,  0 as PartyCode,rectype, trantype ,vchno  ,Dated ,0 as vchcode,   invtype , srcform , srcstatus ,"
        TmpStr &= "  (select top 1 name from master1 where t10=GstIMSSummary.GSTIN  and mastertype=2) as pname"
        TmpStr &= "  ,sum(TaxableAmt) as taxaamt,sum(IGST) as iamt,sum(CGST) as camt,sum(SGST) as samt ,sum(cess) as cessamt"
        ' BillAmt is the sum of totalamt over GST2BSummary rows with the same vchno, date and
        ' GSTIN. It is NULL, and so written as 0, when none match.
        TmpStr &= " ,(select sum(totalamt)  from GST2BSummary as gs where gs.vchno=GstIMSSummary.vchno and gs.Dated=GstIMSSummary.Dated and gs.GSTIN=GstIMSSummary.GSTIN )  as BillAmt  "
        TmpStr &= " ,GSTIN  , compgstin ,  pos , action ,ispending "
        TmpStr &= " from  GstIMSSummary where    " & VchDateFilter & "  "
        ' The grouping includes action, ispending and the source fields. One invoice therefore
        ' yields several rows if those values differ across its records.
        TmpStr &= "  group by  vchno,Dated,GSTIN  , invtype , srcform , srcstatus,compgstin ,  pos , action ,ispending ,rectype, trantype "
        TmpStr &= " ) as v " & memcode & ""
        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
        ' The counter restarts so the progress bar runs from 0 to 100 again for this pass.
        ProgressCounter = 1
        ' The loop reads the same fields as the first pass, plus the IMS-specific ones. Every
        ' variable is reset first, including pos and the IMS text fields.
        Do While Not rs.EOF
            If StockValuationReport.ReportOptions.reportAbort Then
                Exit Sub
            End If
            PrgressBar.Value = CInt(ProgressCounter / rs.RecordCount * 100)
            ProgressCounter += 1

            PartyName = ""
            BillNo = ""
            invtype = ""
            GSTIN = ""
            partycatname = ""
            srcform = ""
            srcstatus = ""
            action = ""
            ispending = ""
            sno = 0
            BillAmount = 0
            TaxRate = 0
            TaxAmount = 0
            withouttaxamt = 0
            Chargesamt = 0
            SGSTAmount = 0
            CessAmount = 0
            pos = 0


            ' pos falls back to 0 when NULL.
            If Not IsDBNull(rs.Fields("pos").Value) Then
                pos = rs.Fields("pos").Value
            End If
            If Not IsDBNull(rs.Fields("srcform").Value) Then
                srcform = rs.Fields("srcform").Value
            End If
            If Not IsDBNull(rs.Fields("srcstatus").Value) Then
                srcstatus = rs.Fields("srcstatus").Value
            End If

            If Not IsDBNull(rs.Fields("action").Value) Then
                action = rs.Fields("action").Value
            End If
            If Not IsDBNull(rs.Fields("ispending").Value) Then
                ispending = rs.Fields("ispending").Value
            End If
            If Not IsDBNull(rs.Fields("pname").Value) Then
                PartyName = rs.Fields("pname").Value
            End If
            If Not IsDBNull(rs.Fields("vchno").Value) Then
                BillNo = Trim(rs.Fields("vchno").Value)
            End If
            If Not IsDBNull(rs.Fields("dated").Value) Then
                Billdate = rs.Fields("dated").Value
            End If
            ' The invtype code is mapped to a label exactly as vtype was in the first pass.
            If Not IsDBNull(rs.Fields("invtype").Value) Then
                invtype = "B2B"
                If rs.Fields("invtype").Value = "R" Then
                    invtype = "B2B"
                End If
                If rs.Fields("invtype").Value = "C" Then
                    invtype = "CDRN"
                End If

            End If

            If Not IsDBNull(rs.Fields("GSTIN").Value) Then
                GSTIN = rs.Fields("GSTIN").Value
            End If
            If Not IsDBNull(rs.Fields("Dtype").Value) Then
                sno = rs.Fields("Dtype").Value
            End If

            If Not IsDBNull(rs.Fields("BillAmt").Value) Then
                BillAmount = rs.Fields("BillAmt").Value
            End If
            If Not IsDBNull(rs.Fields("taxaamt").Value) Then
                TaxAmount = rs.Fields("taxaamt").Value
            End If
            If Not IsDBNull(rs.Fields("iamt").Value) Then
                withouttaxamt = rs.Fields("iamt").Value
            End If
            If Not IsDBNull(rs.Fields("camt").Value) Then
                Chargesamt = rs.Fields("camt").Value
            End If

            If Not IsDBNull(rs.Fields("samt").Value) Then
                SGSTAmount = rs.Fields("samt").Value
            End If

            If Not IsDBNull(rs.Fields("cessamt").Value) Then
                CessAmount = rs.Fields("cessamt").Value
            End If

            Dim ar As New List(Of SqlFormatter.StringPair)
            ar.Add(New SqlFormatter.StringPair("Dated1", "#" & Format(Billdate, "dd-MMM-yyyy") & "#"))
            ar.Add(New SqlFormatter.StringPair("V1", sno))
            ar.Add(New SqlFormatter.StringPair("V2", BillAmount))
            ' No tax-rate column is selected in this pass, so V3 is always 0 for Dtype 2 rows.
            ar.Add(New SqlFormatter.StringPair("V3", TaxRate))
            ar.Add(New SqlFormatter.StringPair("V4", TaxAmount))
            ar.Add(New SqlFormatter.StringPair("V5", withouttaxamt))
            ar.Add(New SqlFormatter.StringPair("V6", Chargesamt))
            ar.Add(New SqlFormatter.StringPair("V7", SGSTAmount))
            ar.Add(New SqlFormatter.StringPair("V8", CessAmount))
            ar.Add(New SqlFormatter.StringPair("V9", rs.Fields("vchcode").Value))
            ' In this pass V10 holds pos, V11 holds rectype and V12 holds trantype. The first pass
            ' used V10 and V11 for ITCClaimedStatus and voucher type, and left V12 unset.
            ar.Add(New SqlFormatter.StringPair("V10", pos))
            ar.Add(New SqlFormatter.StringPair("V11", rs.Fields("rectype").Value))
            ar.Add(New SqlFormatter.StringPair("V12", rs.Fields("trantype").Value))

            ar.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(PartyName)))
            ar.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(BillNo)))
            ar.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(invtype)))
            ar.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(GSTIN)))
            ' T5 to T8 are filled only for Dtype 2 rows and carry the IMS source form, source
            ' status, action and pending flag.
            ar.Add(New SqlFormatter.StringPair("T5", SqlFormatter.QuoteSqlString(srcform)))
            ar.Add(New SqlFormatter.StringPair("T6", SqlFormatter.QuoteSqlString(srcstatus)))
            ar.Add(New SqlFormatter.StringPair("T7", SqlFormatter.QuoteSqlString(action)))
            ar.Add(New SqlFormatter.StringPair("T8", SqlFormatter.QuoteSqlString(ispending)))

            TmpStr = ""
            TmpStr = " INSERT INTO ReportLoadData ("
            For j = 0 To ar.Count - 1
                Dim objfd As SqlFormatter.StringPair = ar.Item(j)
                If (j > 0) Then
                    TmpStr = TmpStr & ","
                End If
                TmpStr = TmpStr & objfd.Key
            Next
            TmpStr = TmpStr & ") values ( "
            For j = 0 To ar.Count - 1
                Dim objfd As SqlFormatter.StringPair = ar.Item(j)
                If (j > 0) Then
                    TmpStr = TmpStr & ","
                End If
                TmpStr = TmpStr & objfd.Value
            Next
            TmpStr = TmpStr & " )"
            ' The same per-row INSERT is built as in the first pass, now with the extra columns.
            AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(TmpStr, 1)
            rs.MoveNext()
        Loop

    End Sub

End Class
