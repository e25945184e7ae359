' Builds a party-wise GSTR-2B reconciliation report by filling the ReportLoadData table with two
' sets of rows for one date range. The first query takes purchases, B2B registered expenses and
' purchase credit notes from the books (GSTSummary) and writes them with Rtype 1. The second query
' takes invoice rows from the imported GSTR-2B data (GST2BSummary) and writes them with Rtype 2.
' Both sets use the same column layout, so the report can match them on GSTIN, voucher number and
' date. ReportLoadData is emptied first, so each run replaces the previous load.
Imports ADODB

Partial Public Class GSTRepModule



    Public Sub loadReconcileGSTR2BPartyWiseDetail(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef ReportFilters As ArrayList)
        Dim BillAmt As Double
        Dim dated As Date
        Dim vch_type As String

        Dim supplytype As String
        Dim Rtype As Double
        Dim ledname As String
        Dim GSTINNo As String
        Dim rs, rs1 As New ADODB.Recordset
        Dim taxaamt, IGST, CGST, SGST, cess As Double
        Dim AlCol As List(Of SqlFormatter.StringPair)
        Dim sSql, vch_str1, vch_where As String
        Dim al1 As List(Of SqlFormatter.StringPair)


        ' Default date filter on the voucher date; the Select Case below sets it again for every
        ' branch.
        vch_str1 = StockValuationReport.GetVoucherDateFilter(ReportFilters(2), ReportFilters(3))
        ' Filter 6 chooses which pair of book columns is matched against the portal: "V" uses the
        ' voucher number and date, "P" uses the original (supplier) number and date. Any other
        ' value falls back to filter 9, and if reading filter 9 throws (for example, the list has
        ' fewer than ten entries), the voucher columns are used.
        Select Case ReportFilters(6)
            Case "V"
                vch_str1 = StockValuationReport.GetVoucherDateFilter(ReportFilters(2), ReportFilters(3))
                supplytype = ",vchno  ,Dated  "
            Case "P"
                vch_str1 = StockValuationReport.GetOrgVoucherDateFilter(ReportFilters(2), ReportFilters(3))
                supplytype = ",orgvchno,orgvchDate"
            Case Else
                Try
                    If ReportFilters(9) = "V" Then
                        vch_str1 = StockValuationReport.GetVoucherDateFilter(ReportFilters(2), ReportFilters(3))
                        supplytype = ",vchno  ,Dated  "
                    Else
                        vch_str1 = StockValuationReport.GetOrgVoucherDateFilter(ReportFilters(2), ReportFilters(3))
                        supplytype = ",orgvchno,orgvchDate"
                    End If
                Catch ex As Exception
                    vch_str1 = StockValuationReport.GetVoucherDateFilter(ReportFilters(2), ReportFilters(3))
                    supplytype = ",vchno  ,Dated  "
                End Try
        End Select


        ' Portal rows are chosen by their [MONTH] column, not by the invoice date.
        vch_where = "  [MONTH] BETWEEN " & ToSqlDate(ReportFilters(2)) & " AND " & ToSqlDate(ReportFilters(3))

        ' The OR keeps a book voucher outside the date range when its number appears in the portal
        ' data for those months, so both sides of a match reach the report.
        vch_str1 = "( " & vch_str1 & " OR  TRIM(VCHNO) IN (SELECT DISTINCT TRIM(VCHNO) FROM GST2BSUMMARY  WHERE " & vch_where & " )) "
        Dim party_where As String = ""

        ' Filter 0 "Y" limits the report to the one party named in filter 1, matched by that
        ' ledger's t10 (GSTIN) value. If the ledger has no row or a null t10, party_where stays
        ' empty and every party is reported.
        If ReportFilters(0) = "Y" Then
            sSql = "select top 1 t10 from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ""

            rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(sSql, 1)
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("t10").Value) Then
                    party_where = " where GSTIN = '" & Replace(CStr(rs.Fields("t10").Value), "'", "''") & "'"
                End If
            End If
        End If
        ' The three book branches are wrapped in an outer select so the party filter can test
        ' GSTIN, which exists only as a computed column inside the branches.
        sSql = " select * from ("
        ' supplytype is spliced into the select and group-by lists, so columns 2 and 3 hold either
        ' vchno/Dated or orgvchno/orgvchDate. The loop reads them by position for that reason.
        sSql += " select  1 as Rtype,PartyCode" & supplytype & ",vchcode,'R' as vtype"
        ' BillAmt and the party name and GSTIN come from correlated subqueries, so they stay out
        ' of the group by. The tax columns are summed per voucher.
        sSql += " ,(select amount from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        sSql += " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN "
        sSql += " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        sSql += " ,sum(TaxAmt) as taxaamt,sum(IGSTAmt) as iamt,sum(CGSTAmt) as camt"
        sSql += " ,sum(SGSTAmt) as samt,sum(SurchargeAmt) as cessamt "
        sSql += " from GSTSummary where VchType in (2,10) and " & vch_str1 & ""
        sSql += " group by PartyCode" & supplytype & ",vchcode "
        sSql += " union all "
        sSql += " select 1 as Rtype,PartyCode" & supplytype & ",vchcode,'R' as vtype "
        sSql += " ,(select amount from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        sSql += " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN "
        sSql += " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        sSql += " ,sum(TaxAmt) as taxaamt,sum(IGSTAmt) as iamt,sum(CGSTAmt) as camt,sum(SGSTAmt) as samt,sum(SurchargeAmt) as cessamt "
        ' Registered B2B expenses are taken from tran1 vouchers of type 16 with that exact t1
        ' text, in addition to vouchers of types 2 and 10 above.
        sSql += " from GSTSummary where vchcode in (select vchcode from tran1 where vchtype=16 and t1='Registered Expense (B2B)') and " & vch_str1 & " "
        sSql += " group by PartyCode" & supplytype & ",vchcode "
        sSql += " union all"
        ' The credit-note branch always selects vchno and Dated, whatever supplytype holds. Its
        ' vtype 'C' later becomes CDRN.
        sSql += " select 1 as Rtype,PartyCode,vchno,Dated,vchcode,'C' as vtype  "
        ' Credit-note amounts are negated, so a note of 500 is stored as -500 and reduces the
        ' party's totals when rows are summed.
        sSql += " ,(select amount*-1 from tran1 where vchcode=GSTSummary.vchcode) as BillAmt"
        sSql += " ,(select t10 from master1 where code=GSTSummary.PartyCode) as GSTIN  "
        sSql += " ,(select name from master1 where code=GSTSummary.PartyCode) as pname "
        sSql += " ,sum(TaxAmt*-1) as taxaamt,sum(IGSTAmt*-1) as iamt ,sum(CGSTAmt*-1) as camt,sum(SGSTAmt*-1) as samt,sum(SurchargeAmt*-1) as cessamt "
        sSql += " from GSTSummary where vchcode in (select vchcode from tran1 where vchtype=17 and t1='Cr. Note Received against Purchase')  and " & vch_str1 & " "
        sSql += " group by PartyCode,vchno,Dated,vchcode "
        sSql += " ) as v " & party_where & ""

        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(sSql, 1)
        ProgressCounter = 1
        vch_type = ""
        supplytype = ""
        GSTINNo = ""
        ledname = ""
        Rtype = 0
        BillAmt = 0
        taxaamt = 0
        IGST = 0
        SGST = 0
        CGST = 0
        cess = 0
        ' The table is cleared once, before both loops; both loops then only insert. If the user
        ' aborts partway, the rows written so far remain.
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("delete from ReportLoadData", 1)
        While Not rs.EOF
            If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub
            ' Percentage of rows processed: the 3rd of 12 rows gives 3/12*100 = 25.
            PrgressBar.Value = ((ProgressCounter) / rs.RecordCount) * 100
            ProgressCounter += 1


            ' Every field is reset for each row so a null column does not carry the previous row's
            ' value into this insert.
            vch_type = ""
            supplytype = ""
            GSTINNo = ""
            ledname = ""
            Rtype = 0
            BillAmt = 0
            taxaamt = 0
            IGST = 0
            SGST = 0
            CGST = 0
            cess = 0

            If Not IsDBNull(rs.Fields("pname").Value) Then ledname = rs.Fields("pname").Value
            If Not IsDBNull(rs.Fields(2).Value) Then vch_type = Trim(rs.Fields(2).Value)
            If Not IsDBNull(rs.Fields(3).Value) Then dated = rs.Fields(3).Value
            ' A null vtype leaves supplytype empty. Any non-null value gives B2B unless it is
            ' exactly "C", which gives CDRN.
            If Not IsDBNull(rs.Fields("vtype").Value) Then
                supplytype = "B2B"
                If rs.Fields("vtype").Value = "R" Then supplytype = "B2B"
                If rs.Fields("vtype").Value = "C" Then supplytype = "CDRN"
            End If

            If Not IsDBNull(rs.Fields("GSTIN").Value) Then GSTINNo = rs.Fields("GSTIN").Value
            If Not IsDBNull(rs.Fields("Rtype").Value) Then Rtype = rs.Fields("Rtype").Value
            If Not IsDBNull(rs.Fields("BillAmt").Value) Then BillAmt = rs.Fields("BillAmt").Value
            If Not IsDBNull(rs.Fields("taxaamt").Value) Then taxaamt = rs.Fields("taxaamt").Value
            If Not IsDBNull(rs.Fields("iamt").Value) Then IGST = rs.Fields("iamt").Value
            If Not IsDBNull(rs.Fields("camt").Value) Then CGST = rs.Fields("camt").Value
            If Not IsDBNull(rs.Fields("samt").Value) Then SGST = rs.Fields("samt").Value
            If Not IsDBNull(rs.Fields("cessamt").Value) Then cess = rs.Fields("cessamt").Value

            ' Column order in this list fixes both the insert's column list and its value list. V3
            ' is always 0 and Dated1 is written as a #dd-MMM-yyyy# literal.
            AlCol = New List(Of SqlFormatter.StringPair)
            AlCol.Add(New SqlFormatter.StringPair("Dated1", "#" & Format(dated, "dd-MMM-yyyy") & "#"))
            AlCol.Add(New SqlFormatter.StringPair("V1", Rtype))
            AlCol.Add(New SqlFormatter.StringPair("V2", BillAmt))
            AlCol.Add(New SqlFormatter.StringPair("V3", 0))
            AlCol.Add(New SqlFormatter.StringPair("V4", taxaamt))
            AlCol.Add(New SqlFormatter.StringPair("V5", IGST))
            AlCol.Add(New SqlFormatter.StringPair("V6", CGST))
            AlCol.Add(New SqlFormatter.StringPair("V7", SGST))
            AlCol.Add(New SqlFormatter.StringPair("V8", cess))
            AlCol.Add(New SqlFormatter.StringPair("V9", rs.Fields("vchcode").Value))
            ' Text values are passed through QuoteSqlString; numbers are concatenated unquoted.
            AlCol.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(ledname)))
            AlCol.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(vch_type)))
            AlCol.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(supplytype)))
            AlCol.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(GSTINNo)))
            sSql = ""
            sSql = " INSERT INTO ReportLoadData ("
            ' Keys are joined with commas, giving "Dated1,V1,...,T4".
            For i = 0 To AlCol.Count - 1
                If i > 0 Then sSql = sSql & ","
                sSql = sSql & AlCol.Item(i).Key
            Next
            sSql = sSql & ") values ( "
            ' Values are joined in the same order as the keys, so each value lines up with its
            ' column.
            For i = 0 To AlCol.Count - 1
                If i > 0 Then sSql = sSql & ","
                sSql = sSql & AlCol.Item(i).Value
            Next
            sSql = sSql & " )"
            AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(sSql, 1)

            rs.MoveNext()

        End While
        ' Portal rows are aliased to orgvchno and orgvchDate and given PartyCode and vchcode 0,
        ' because GSTR-2B rows have no book voucher.
        sSql = " select * from ( select 2 as Rtype,0 as PartyCode,vchno as orgvchno,Dated as orgvchDate,0 as vchcode"
        ' The ledger name is found by matching the portal GSTIN to a type-2 master's t10. If
        ' several match, only one is taken, and if none match, pname is null and T1 is empty.
        sSql += ",(select top 1 name from master1 where t10=GST2BSummary.GSTIN  and mastertype=2) as pname"
        ' vtype comes from the RecType 1 row for the same invoice number, date and GSTIN. The
        ' amounts below come from the RecType 2 rows.
        sSql += " ,(select top 1 [type] from GST2BSummary as gs where  gs.vchno=GST2BSummary.vchno and gs.RecType =1  and gs.Dated=GST2BSummary.Dated and gs.GSTIN=GST2BSummary.GSTIN )  as vtype"
        ' BillAmt sums totalamt across every GST2BSummary row for the invoice, of any RecType.
        sSql += " ,(select sum(totalamt) from GST2BSummary as gs where gs.vchno=GST2BSummary.vchno and gs.Dated=GST2BSummary.Dated and gs.GSTIN=GST2BSummary.GSTIN )  as BillAmt"
        sSql += " ,GSTIN "
        sSql += " ,sum(TaxableAmt) as taxaamt,sum(IGST) as iamt,sum(CGST) as camt,sum(SGST) as samt ,sum(cess) as cessamt"
        ' The same party_where is reused. Here GSTIN is a real column, so the outer wrapper only
        ' keeps both queries alike.
        sSql += " from GST2BSummary  where RecType =2  and " & vch_where & " group by  vchno,Dated,GSTIN "
        sSql += " ) as v " & party_where & ""
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sSql, 1)
        ProgressCounter = 1
        ' Unlike the first loop, this loop is skipped when the portal query returns no rows.
        If rs1.RecordCount > 0 Then
            While Not rs1.EOF
                If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub
                ' The progress bar restarts at zero for the portal rows because ProgressCounter
                ' was reset above.
                PrgressBar.Value = ((ProgressCounter) / rs1.RecordCount) * 100
                ProgressCounter += 1

                vch_type = ""
                supplytype = ""
                GSTINNo = ""
                ledname = ""
                Rtype = 0
                BillAmt = 0
                taxaamt = 0
                IGST = 0
                SGST = 0
                CGST = 0
                cess = 0

                If Not IsDBNull(rs1.Fields("pname").Value) Then ledname = rs1.Fields("pname").Value
                ' For portal rows, T2 holds the supplier's invoice number.
                If Not IsDBNull(rs1.Fields("orgvchno").Value) Then vch_type = Trim(rs1.Fields("orgvchno").Value)
                ' dated is not reset per row, so a null invoice date keeps the previous row's
                ' date.
                If Not IsDBNull(rs1.Fields("orgvchDate").Value) Then dated = rs1.Fields("orgvchDate").Value
                If Not IsDBNull(rs1.Fields("vtype").Value) Then
                    supplytype = "B2B"
                    If rs1.Fields("vtype").Value = "R" Then supplytype = "B2B"
                    If rs1.Fields("vtype").Value = "C" Then supplytype = "CDRN"
                End If

                If Not IsDBNull(rs1.Fields("GSTIN").Value) Then GSTINNo = rs1.Fields("GSTIN").Value
                If Not IsDBNull(rs1.Fields("Rtype").Value) Then Rtype = rs1.Fields("Rtype").Value
                If Not IsDBNull(rs1.Fields("BillAmt").Value) Then BillAmt = rs1.Fields("BillAmt").Value
                If Not IsDBNull(rs1.Fields("taxaamt").Value) Then taxaamt = rs1.Fields("taxaamt").Value
                If Not IsDBNull(rs1.Fields("iamt").Value) Then IGST = rs1.Fields("iamt").Value
                If Not IsDBNull(rs1.Fields("camt").Value) Then CGST = rs1.Fields("camt").Value
                If Not IsDBNull(rs1.Fields("samt").Value) Then SGST = rs1.Fields("samt").Value
                If Not IsDBNull(rs1.Fields("cessamt").Value) Then cess = rs1.Fields("cessamt").Value

                al1 = New List(Of SqlFormatter.StringPair)
                al1.Add(New SqlFormatter.StringPair("Dated1", "#" & Format(dated, "dd-MMM-yyyy") & "#"))
                ' Rtype is always 2 here, which separates portal rows from the book rows (Rtype 1)
                ' in ReportLoadData.
                al1.Add(New SqlFormatter.StringPair("V1", Rtype))
                al1.Add(New SqlFormatter.StringPair("V2", BillAmt))
                al1.Add(New SqlFormatter.StringPair("V3", 0))
                al1.Add(New SqlFormatter.StringPair("V4", taxaamt))
                al1.Add(New SqlFormatter.StringPair("V5", IGST))
                al1.Add(New SqlFormatter.StringPair("V6", CGST))
                al1.Add(New SqlFormatter.StringPair("V7", SGST))
                al1.Add(New SqlFormatter.StringPair("V8", cess))
                ' vchcode is 0 for every portal row because the query selects it as a constant.
                al1.Add(New SqlFormatter.StringPair("V9", rs1.Fields("vchcode").Value))
                al1.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(ledname)))
                al1.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(vch_type)))
                al1.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(supplytype)))
                al1.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(GSTINNo)))
                sSql = ""
                sSql = " INSERT INTO ReportLoadData ("
                For i = 0 To al1.Count - 1
                    If i > 0 Then sSql = sSql & ","
                    sSql = sSql & al1.Item(i).Key
                Next
                sSql = sSql & ") values ( "
                For i = 0 To al1.Count - 1
                    If i > 0 Then sSql = sSql & ","
                    sSql = sSql & al1.Item(i).Value
                Next
                sSql = sSql & " )"
                AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(sSql, 1)

                rs1.MoveNext()

            End While
        End If

    End Sub

End Class
