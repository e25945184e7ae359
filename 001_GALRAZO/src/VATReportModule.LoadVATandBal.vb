' Builds a one-account VAT confirmation report in a ListView: purchase, purchase-return, sales and
' sale-return totals split into non-taxable, taxable and VAT columns, plus optional opening and
' closing account balances. The single method first resolves the account name in ReportFilters(0)
' to a code through MasterData.MasterName2Code. It then runs two ADODB balance queries and four
' GSTSummary queries through QueryExecutor.RunSqlQueryReturn, summing each result set into local
' doubles. Those doubles are formatted into fixed rows with separator lines and net lines. The
' shared AppGlobals.reportAbort flag lets the row loops stop early, and ReportReload is passed by
' reference so a later call can detect that a report was already loaded.
Imports ADODB
Partial Public Class VATReportModule

    ''' <summary>
    ''' ReportFilters is read by position: index 0 is the account name, 1 and 2 are the from and to
    ''' dates (passed to CDate), and 3 is a "Y" flag that adds the balance rows. Lable11 is only
    ''' handed to FormatBalance, and SelectedMaster is not read here.
    ''' </summary>
    Public Sub LoadVATandBal(ByRef LableHading As Label, ByRef Lable11 As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpLen As Long
        ' When the refresh box is ticked and a report has already been loaded, the method only
        ' raises the abort and entry flags, hides the progress bar and lets pending UI messages
        ' run, so no queries are issued.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so the next call with RefreshReport checked takes the early exit
        ' above.
        ReportReload = True
        Dim sql, sqlCls, sql4 As String, AOpen, AClose As Double
        LableHading.Text = "Confirmation Of VAT And Balance"
        ' Items and columns are both cleared because the same ListView is reused for other reports
        ' with different column layouts.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The untitled first column holds row labels such as "Purchase" and "Net Sales", and the
        ' four right-aligned columns hold formatted amounts.
        MastList.Columns.Add("", 220, HorizontalAlignment.Left)
        MastList.Columns.Add("Non-Taxable Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("VAT Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Amount", 150, HorizontalAlignment.Right)
        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
        ' The period header uses ConvertInCalendarDate only when the company date type equals com
        ' and DateSettingRomanout is False. Otherwise the dates are printed as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = com And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header3.Text = "From : " & ConvertInCalendarDate(ReportFilters(1)) & " To : " & ConvertInCalendarDate(ReportFilters(2))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ' The opening balance adds master1.v12 for the account's code to every tran2.v8 posted
        ' against it as mastercode1, using union all so equal amounts are not collapsed.
        sql = "select sum(v12) as opn from (select v12 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " union all select v8 from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
        ' The strict "<" keeps entries dated on the from-date itself out of the opening balance.
        sql = sql & " and dated < " & ConvDateToString(CDate(ReportFilters(1)), 0) & ") as v"
        Dim dtrBal As New ADODB.Recordset
        dtrBal = QueryExecutor.RunSqlQueryReturn(sql, 1)
        AOpen = 0
        ' The aggregate has no group by, so at most one row comes back. A NULL sum, when nothing
        ' matches, leaves AOpen at 0.
        Do Until dtrBal.EOF
            If IsDBNull(dtrBal.Fields("opn").Value) = False Then
                AOpen = dtrBal.Fields("opn").Value
            End If
            dtrBal.MoveNext()
        Loop

        ' Same union as the opening query, but "<=" on the to-date, so the closing balance
        ' includes the last day of the period.
        sqlCls = "select sum(v12) as cls from (select v12 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " union all select v8 from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
        sqlCls = sqlCls & " and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & ") as v"
        dtrBal = QueryExecutor.RunSqlQueryReturn(sqlCls, 1)
        AClose = 0
        Do Until dtrBal.EOF
            If IsDBNull(dtrBal.Fields("cls").Value) = False Then
                AClose = dtrBal.Fields("cls").Value
            End If
            dtrBal.MoveNext()
        Loop

        ' ItemName is reused for every row. Only indexes 0 to 4 map to the five columns, and each
        ' field must be reassigned before the next ListViewItem is built.
        Dim ItemName(10) As String
        Dim dblToatal As Double = 0.0
        Dim dblTaxableAmount As Double = 0.0
        Dim dblNonTaxableAmount As Double = 0.0
        Dim dblVATAmount As Double = 0.0
        Dim lstitem As ListViewItem
        ' For vchtype 2 rows, whose totals fill the Purchase line, correlated subqueries on the
        ' same partycode and date range sum taxAmt separately for non-zero and zero taxRate,
        ' giving the taxable and non-taxable columns.
        sql4 = sql4 & " select (select sum(v.taxAmt) from GSTSummary as v where v.vchtype=2 and v.taxRate<>0 and v.partycode = GSTSummary.partycode  " & _
                    " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & " ) as taxable,"
        sql4 = sql4 & " (select sum(v.taxAmt) from GSTSummary as v where v.vchtype=2 and v.taxRate=0  " & _
                    " and v.partycode = GSTSummary.partycode  " & _
                    " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & " ) as nonTaxable, "
        ' The VAT column is the outer query's sum of SGSTAmt, and the party name is looked up from
        ' master1 by partycode.
        sql4 = sql4 & " sum(SGSTAmt) as vat,(select name from master1 as m where m.code=GSTSummary.partycode) as partyname,partycode  " & _
                " from GSTSummary where vchtype=2  "
        sql4 = sql4 & " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & ""
        ' The filter holds one code from MasterName2Code, and grouping by partycode means at most
        ' one row is returned.
        sql4 = sql4 & " and partycode in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
        sql4 = sql4 & " group by partycode "
        Dim dtr3 As New Recordset
        Dim PartyName As String
        dtr3 = QueryExecutor.RunSqlQueryReturn(sql4, 1)
        tmpLen = 1
        ' Each column total is accumulated across rows, and a NULL in any field is skipped so the
        ' other columns still add up.
        While Not dtr3.EOF
            ' A reportAbort raised while the loop runs ends the method here, leaving the list with
            ' headers but no data rows.
            If AppGlobals.reportAbort Then Exit Sub
            ' The progress bar shows rows read as a share of RecordCount, so reading row 1 of 1
            ' sets it to 1 / 1 * 100 = 100.
            PrgressBar.Value = ((tmpLen / dtr3.RecordCount) * 100)
            tmpLen += 1


            PartyName = dtr3.Fields("partyname").Value
            If IsDBNull(dtr3.Fields("taxable").Value) = False Then
                dblTaxableAmount += dtr3.Fields("taxable").Value
            End If
            If IsDBNull(dtr3.Fields("nonTaxable").Value) = False Then
                dblNonTaxableAmount += dtr3.Fields("nonTaxable").Value
            End If
            If IsDBNull(dtr3.Fields("vat").Value) = False Then
                dblVATAmount += dtr3.Fields("vat").Value
            End If
            ' Recomputed on every row from the running column sums, so after the loop it holds the
            ' sum of all three columns.
            dblToatal = dblNonTaxableAmount + dblTaxableAmount + dblVATAmount
            dtr3.MoveNext()
        End While

        Dim dPurRetTotal As Double = 0.0
        Dim dPurRetTaxableAmount As Double = 0.0
        Dim dPurRetNonTaxableAmount As Double = 0.0
        Dim dPurRetVATAmount As Double = 0.0
        Dim psql As String
        ' Same query shape as the purchase one, using vchtype 10 for the Purchase Return line.
        psql = psql & " select (select sum(v.taxAmt) from GSTSummary as v where v.vchtype=10 and v.taxRate<>0 and v.partycode = GSTSummary.partycode  " & _
                    " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & " ) as taxable,"
        psql = psql & " (select sum(v.taxAmt) from GSTSummary as v where v.vchtype=10 and v.taxRate=0 and v.partycode = GSTSummary.partycode  " & _
                    " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & " ) as nonTaxable, "
        psql = psql & " sum(SGSTAmt) as vat,(select name from master1 as m where m.code=GSTSummary.partycode) as partyName,partycode   " & _
                " from GSTSummary where vchtype=10  "
        psql = psql & " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & ""
        psql = psql & " and partycode in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
        psql = psql & " group by partycode  "
        dtr3 = QueryExecutor.RunSqlQueryReturn(psql, 1)
        tmpLen = 1
        While Not dtr3.EOF
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = ((tmpLen / dtr3.RecordCount) * 100)
            tmpLen += 1
            If IsDBNull(dtr3.Fields("taxable").Value) = False Then
                dPurRetTaxableAmount += dtr3.Fields("taxable").Value
            End If
            If IsDBNull(dtr3.Fields("nonTaxable").Value) = False Then
                dPurRetNonTaxableAmount += dtr3.Fields("nonTaxable").Value
            End If
            If IsDBNull(dtr3.Fields("vat").Value) = False Then
                dPurRetVATAmount += dtr3.Fields("vat").Value
            End If
            ' The return total is stored with its sign flipped, so return sums of -100, -20 and -5
            ' give (-125) * -1 = 125.
            dPurRetTotal = (dPurRetNonTaxableAmount + dPurRetTaxableAmount + dPurRetVATAmount) * -1
            dtr3.MoveNext()
        End While
        ' Each amount goes through FormatAmount with 2 decimals before becoming a ListViewItem
        ' cell.
        ItemName(0) = "Purchase"
        ItemName(1) = FormatAmount(dblNonTaxableAmount, 2)
        ItemName(2) = FormatAmount(dblTaxableAmount, 2)
        ItemName(3) = FormatAmount(dblVATAmount, 2)
        ItemName(4) = FormatAmount(dblToatal, 2)
        lstitem = New ListViewItem(ItemName)
        ' The Tag packs the register name, the account name, "ALL", "--All Series--", both filter
        ' dates, "Name" and a run of Y/N flags into one semicolon-separated string on the row.
        lstitem.Tag = "PurchaseRegister;ONE;;" & ReportFilters(0) & ";" & "ALL;" & ";" & "--All Series--" & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";N;" & "N;" & "Y;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;"
        MastList.Items.Add(lstitem)
        ItemName(0) = "Purchase Return"
        ' Return column sums are negated for display, so sums of -20, -100 and -5 show as 20, 100
        ' and 5, matching the already-negated total of 125.
        ItemName(1) = FormatAmount(dPurRetNonTaxableAmount * -1, 2)
        ItemName(2) = FormatAmount(dPurRetTaxableAmount * -1, 2)
        ItemName(3) = FormatAmount(dPurRetVATAmount * -1, 2)
        ItemName(4) = FormatAmount(dPurRetTotal, 2)
        lstitem = New ListViewItem(ItemName)
        lstitem.Tag = "PurchaseReturnRegister;ONE;;" & ReportFilters(0) & ";" & "ALL;" & ";" & "--All Series--" & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";N;" & "N;" & "Y;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;"
        MastList.Items.Add(lstitem)
        ' Dash rows frame the net line. They carry no Tag.
        ItemName(0) = ""
        ItemName(1) = "---------------"
        ItemName(2) = "---------------"
        ItemName(3) = "---------------"
        ItemName(4) = "---------------"
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        ItemName(0) = "Net Purchase"
        ' Net columns add the raw return sums to the purchase sums. With purchase 200 / 1000 / 50
        ' and returns -20 / -100 / -5, this gives 180 / 900 / 45, and the total 1250 - 125 = 1125.
        ItemName(1) = FormatAmount(dblNonTaxableAmount + dPurRetNonTaxableAmount, 2)
        ItemName(2) = FormatAmount(dblTaxableAmount + dPurRetTaxableAmount, 2)
        ItemName(3) = FormatAmount(dblVATAmount + dPurRetVATAmount, 2)
        ItemName(4) = FormatAmount(dblToatal - dPurRetTotal, 2)
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        ItemName(0) = ""
        ItemName(1) = "---------------"
        ItemName(2) = "---------------"
        ItemName(3) = "---------------"
        ItemName(4) = "---------------"
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)

        Dim dSalTotal As Double = 0.0
        Dim dSalTaxableAmount As Double = 0.0
        Dim dSalNonTaxableAmount As Double = 0.0
        Dim dSalVATAmount As Double = 0.0
        Dim ssql As String
        ' Sales use vchtype 9 in the same query pattern, feeding the Sales line.
        ssql = ssql & " select (select sum(v.taxAmt) from GSTSummary as v where v.vchtype=9 and v.taxRate<>0 and v.partycode = GSTSummary.partycode  " & _
                    " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & " ) as taxable,"
        ssql = ssql & " (select sum(v.taxAmt) from GSTSummary as v where v.vchtype=9 and v.taxRate=0  " & _
                    " and v.partycode = GSTSummary.partycode  " & _
                    " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & " ) as nonTaxable, "
        ssql = ssql & " sum(SGSTAmt) as vat,(select name from master1 as m where m.code=GSTSummary.partycode) as partyName,partycode from GSTSummary where vchtype=9  "
        ssql = ssql & " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & ""
        ssql = ssql & " and partycode in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
        ssql = ssql & " group by partycode "
        dtr3 = QueryExecutor.RunSqlQueryReturn(ssql, 1)
        tmpLen = 1
        ' Only the column sums are gathered here. The sales total is computed after the loop, when
        ' the row is built.
        While Not dtr3.EOF
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = ((tmpLen / dtr3.RecordCount) * 100)
            tmpLen += 1
            If IsDBNull(dtr3.Fields("taxable").Value) = False Then
                dSalTaxableAmount += dtr3.Fields("taxable").Value
            End If
            If IsDBNull(dtr3.Fields("nonTaxable").Value) = False Then
                dSalNonTaxableAmount += dtr3.Fields("nonTaxable").Value
            End If
            If IsDBNull(dtr3.Fields("vat").Value) = False Then
                dSalVATAmount += dtr3.Fields("vat").Value
            End If
            dtr3.MoveNext()
        End While


        Dim dSalRetTotal As Double = 0.0
        Dim dSalRetTaxableAmount As Double = 0.0
        Dim dSalRetNonTaxableAmount As Double = 0.0
        Dim dSalRetVATAmount As Double = 0.0
        Dim sRetSql As String
        ' Sale returns use vchtype 3, filling the Sale Return line.
        sRetSql = sRetSql & " select (select sum(v.taxAmt) from GSTSummary as v where v.vchtype=3 and v.taxRate<>0 and v.partycode = GSTSummary.partycode  " & _
                    " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & ") as taxable,"
        sRetSql = sRetSql & " (select sum(v.taxAmt) from GSTSummary as v where v.vchtype=3 and v.taxRate=0  " & _
                    " and v.partycode = GSTSummary.partycode  " & _
                    " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & ") as nonTaxable, "
        sRetSql = sRetSql & " sum(SGSTAmt) as vat,(select name from master1 as m where m.code=GSTSummary.partycode) as partyName,partycode   from GSTSummary where vchtype=3 "
        sRetSql = sRetSql & " and dated >= " & ConvDateToString(CDate(ReportFilters(1)), 0) & "  and dated <= " & ConvDateToString(CDate(ReportFilters(2)), 0) & ""
        sRetSql = sRetSql & " and partycode in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
        sRetSql = sRetSql & " group by partycode "
        dtr3 = QueryExecutor.RunSqlQueryReturn(sRetSql, 1)
        tmpLen = 1
        While Not dtr3.EOF
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = ((tmpLen / dtr3.RecordCount) * 100)
            tmpLen += 1
            If IsDBNull(dtr3.Fields("taxable").Value) = False Then
                dSalRetTaxableAmount += dtr3.Fields("taxable").Value
            End If
            If IsDBNull(dtr3.Fields("nonTaxable").Value) = False Then
                dSalRetNonTaxableAmount += dtr3.Fields("nonTaxable").Value
            End If
            If IsDBNull(dtr3.Fields("vat").Value) = False Then
                dSalRetVATAmount += dtr3.Fields("vat").Value
            End If
            dtr3.MoveNext()
        End While

        ' An all-blank row separates the purchase block from the sales block.
        ItemName(0) = ""
        ItemName(1) = ""
        ItemName(2) = ""
        ItemName(3) = ""
        ItemName(4) = ""
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        ' Sales sums are sign-flipped for display. Sums of -200, -1000 and -50 show as 200, 1000
        ' and 50, with total (-1250) * -1 = 1250.
        dSalTotal = (dSalNonTaxableAmount + dSalTaxableAmount + dSalVATAmount) * -1
        ItemName(0) = "Sales"
        ItemName(1) = FormatAmount(dSalNonTaxableAmount * -1, 2)
        ItemName(2) = FormatAmount(dSalTaxableAmount * -1, 2)
        ItemName(3) = FormatAmount(dSalVATAmount * -1, 2)
        ItemName(4) = FormatAmount(dSalTotal, 2)
        lstitem = New ListViewItem(ItemName)
        lstitem.Tag = "SalesRegister;ONE;;" & ReportFilters(0) & ";" & "ALL;" & ";" & "--All Series--" & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";N;" & "N;" & "Y;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;"
        MastList.Items.Add(lstitem)

        ' Sale-return sums are shown with their stored sign, unlike sales and purchase returns.
        dSalRetTotal = dSalRetNonTaxableAmount + dSalRetTaxableAmount + dSalRetVATAmount
        ItemName(0) = "Sale Return"
        ItemName(1) = FormatAmount(dSalRetNonTaxableAmount, 2)
        ItemName(2) = FormatAmount(dSalRetTaxableAmount, 2)
        ItemName(3) = FormatAmount(dSalRetVATAmount, 2)
        ItemName(4) = FormatAmount(dSalRetTotal, 2)
        lstitem = New ListViewItem(ItemName)
        lstitem.Tag = "SalesReturnRegister;ONE;;" & ReportFilters(0) & ";" & "ALL;" & ";" & "--All Series--" & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";N;" & "N;" & "Y;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;"
        MastList.Items.Add(lstitem)

        ItemName(0) = ""
        ItemName(1) = "---------------"
        ItemName(2) = "---------------"
        ItemName(3) = "---------------"
        ItemName(4) = "---------------"
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        ItemName(0) = "Net Sales"
        ' Each net sales column negates the combined sums. Sales of -200 / -1000 / -50 and returns
        ' of 20 / 100 / 5 give 180 / 900 / 45, and the total 1250 - 125 = 1125.
        ItemName(1) = FormatAmount((dSalRetNonTaxableAmount + dSalNonTaxableAmount) * -1, 2)
        ItemName(2) = FormatAmount((dSalRetTaxableAmount + dSalTaxableAmount) * -1, 2)
        ItemName(3) = FormatAmount((dSalRetVATAmount + dSalVATAmount) * -1, 2)
        ItemName(4) = FormatAmount(dSalTotal - dSalRetTotal, 2)
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        ItemName(0) = ""
        ItemName(1) = "---------------"
        ItemName(2) = "---------------"
        ItemName(3) = "---------------"
        ItemName(4) = "---------------"
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        ItemName(0) = ""
        ItemName(1) = ""
        ItemName(2) = ""
        ItemName(3) = ""
        ItemName(4) = ""
        ' The same blank array is reused, so three empty rows are added as spacing before the
        ' balance lines.
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        lstitem = New ListViewItem(ItemName)
        MastList.Items.Add(lstitem)
        ' The balance rows are added only when the fourth filter is exactly "Y". AOpen and AClose
        ' are computed either way.
        If ReportFilters(3) = "Y" Then
            ItemName(0) = "Account Balance (Opening) : "
            ' The balance text comes from FormatBalance, which is also given the Lable11 label.
            ' The rows are coloured blue to set them apart from the VAT figures.
            ItemName(1) = FormatBalance(AOpen, Lable11)
            ItemName(2) = ""
            ItemName(3) = ""
            ItemName(4) = ""
            lstitem = New ListViewItem(ItemName)
            lstitem.ForeColor = Color.Blue
            MastList.Items.Add(lstitem)
            ItemName(0) = "Account Balance (Closing) : "
            ItemName(1) = FormatBalance(AClose, Lable11)
            ItemName(2) = ""
            ItemName(3) = ""
            ItemName(4) = ""
            lstitem = New ListViewItem(ItemName)
            lstitem.ForeColor = Color.Blue
            MastList.Items.Add(lstitem)
        End If
        ' Details view with grid lines and full-row selection is set after filling, so the
        ' finished table is shown with its columns.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The filled list is passed to flxbnkstmt under the key "VATandBal" as the last step
        ' before the flags are reset.
        flxbnkstmt("VATandBal", MastList)
        ' Leaves reportAbort set, matching the early-exit path, and hides the progress bar once
        ' the report has been drawn.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
