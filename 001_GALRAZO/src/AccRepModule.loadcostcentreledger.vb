' Builds a cost centre ledger into a ListView: one row per voucher, account and date, with debit,
' credit and a running balance. The method reads its choices from the ReportFilters list: index 0
' picks the cost centres, index 1 picks the accounts, and indexes 4 and 5 give the date range. It
' first sums the opening amounts from costcenterdetails into a signed opening balance. It then
' walks the grouped trancostcenter rows in date order, carrying that balance forward row by row.
' Debit and credit totals build up in Throw_Total_Footer, and the closing balance is written to
' Lbl_Footer4.
Imports ADODB

Partial Public Class AccRepModule


    Public Sub loadcostcentreledger(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim cl As Double, value1 As Double, totalbal As Double, eachaccarry() As String
        Dim lvi As ListViewItem
        Dim m1 As String
        Dim rssublevel2, rstemp As Recordset
        Dim mastercodestring, sqlstring1 As String
        Dim totalamount As Double, OpeningBalance As Object

        ' When the refresh box is ticked and a report has already loaded, the report is not
        ' rebuilt; this branch only sets the option flags and hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload here means a later call with the refresh box ticked takes the
            ' branch above.
            ReportReload = True

            LableHading.Text = "Cost Centre Ledger"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The shared helper fills the header and footer labels first, and this method then
            ' overwrites Header2 to Header5 and Footer4 with ledger values.
            StockValuationReport.Feed_Column_In_ReportHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            '----------------------------------------------------
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Short Narration", 150, HorizontalAlignment.Left)
            StockValuationReport.FormatListView(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            StockValuationReport.SetListViewTagValue("costcentreledger", MastList)
            ' Index 1 holds the account mode. "ONE" uses the account name at index 3, and "GROUP"
            ' uses the group name at index 2.
            If ReportFilters(1) = "ONE" Then
                Lbl_Header2.Text = "AccountName : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header2.Text = "AccountGroup : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ALL" Then
                Lbl_Header2.Text = "Account:- All Accounts "
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header2.Text = "Account:- Selected"
            End If
            ' Dates use the company display format when the company date type matches the tag, and
            ' dd-MM-yyyy otherwise.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header3.Text = "From : " & StockValuationReport.CompDateToDisp(CDate(ReportFilters(4))) & " To : " & StockValuationReport.CompDateToDisp(CDate(ReportFilters(5)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Cost Centre Name : " & ReportFilters(0)
            ReDim eachaccarry(10)
            ' Index 0 either names a mode or is itself a cost centre name. "One Cost Centre" looks
            ' up index 7 as a type 4 master, and "Group of Cost Centres" matches parentgrp against
            ' index 6 looked up as type 3. Any other value is looked up directly as a type 4 name.
            If ReportFilters(0) = "ALL Cost Centres" Then
                mastercodestring = "select mastercode2 as code,(select name from master1 as mt where mt.code=m.mastercode2) as name,amount as opnbal,drcr" &
                 " from costcenterdetails as m where m.mastercode in(select Code from master1 as MN2 where MN2.mastertype = 4) "
            ElseIf ReportFilters(0) = "One Cost Centre" Then
                mastercodestring = "select mastercode2 as code,(select name from master1 as mt where mt.code=m.mastercode2) as name,amount as opnbal,drcr from costcenterdetails as m where m.mastercode in(" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(7)), 4, 0) & ") "
            ElseIf ReportFilters(0) = "Group of Cost Centres" Then
                mastercodestring = "select mastercode2 as code,(select name from master1 as mt where mt.code=m.mastercode2) as name,amount as opnbal,drcr from costcenterdetails as m where m.mastercode in (select code from master1 as m1 where m1.parentgrp=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(6)), 3, 0) & ") "
            Else
                mastercodestring = "select mastercode2 as code,(select name from master1 as mt where mt.code=m.mastercode2) as name,amount as opnbal,drcr from costcenterdetails as m where m.mastercode in(" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(0)), 4, 0) & ")"
            End If

            If ReportFilters(1) = "ONE" Then ' one account
                ' Single quotes are doubled so the account text can sit inside the SQL literal.
                ' The account is matched by name or by alias among type 2 masters.
                mastercodestring = mastercodestring & " and  m.mastercode2 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "')) "
            ElseIf ReportFilters(1) = "GROUP" Then ' group of accounts
                ' The literal -1 is appended after the returned code list inside the IN clause, so
                ' it is the last entry of the list.
                mastercodestring = mastercodestring & " and  m.mastercode2 in (select code from master1 where mastertype=2 and parentgrp in (" & StockValuationReport.GetCode4MastersName2CodeInNBtw(CStr(ReportFilters(2)), False) & " -1 ) ) "
            ElseIf ReportFilters(1) = "SELECTED" Then ' selcted accounts
                mastercodestring = mastercodestring & " and  m.mastercode2 in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ") "
            End If
            rstemp = New ADODB.Recordset
            OpeningBalance = 0
            rstemp = AppGlobals.QueryExecutor.RunSqlQueryReturn(mastercodestring, 1)
            Do While Not rstemp.EOF
                ' Rows with drcr = 1 count as negative and all other rows, including null drcr, as
                ' positive. For example, 500 with drcr 1 and 200 with drcr 0 give an opening
                ' balance of -300.
                If Not IsDBNull(rstemp.Fields("drcr").Value) AndAlso rstemp.Fields("drcr").Value = 1 Then
                    OpeningBalance = CDbl(OpeningBalance) + CDbl(rstemp.Fields("opnbal").Value * -1)
                Else
                    OpeningBalance = CDbl(OpeningBalance) + CDbl(rstemp.Fields("opnbal").Value)
                End If
                rstemp.MoveNext()
            Loop
            rstemp.Close()
            ' A negative balance is shown as Dr and a positive one as Cr, and the shown figure is
            ' always positive. The -300 above displays as 300.00 Dr, and zero gets no suffix.
            If OpeningBalance < 0 Then
                Lbl_Header5.Text = "Opening Bal. = " & NumberToWords.FormatAmount(OpeningBalance * -1, 2) & " Dr"
            ElseIf OpeningBalance > 0 Then
                Lbl_Header5.Text = "Opening Bal. = " & NumberToWords.FormatAmount(OpeningBalance, 2) & " Cr"
            ElseIf OpeningBalance = 0 Then
                Lbl_Header5.Text = "Opening Bal. = " & NumberToWords.FormatAmount(OpeningBalance, 2) & " "
            End If

            totalbal = 0
            cl = 0
            totalamount = 0
            value1 = 0

            ' The row query applies the same cost centre and account filters as the opening
            ' balance query. Here mastercode2 is the cost centre and mastercode1 is the account,
            ' and both ends of the date range are inclusive.
            sqlstring1 = "SELECT dated,mastercode1,(select name from master1 as m where m.code=trancostcenter.mastercode1) as accname,vchtype,vchcode,vchno as vchno1,seriescode,sum(value1) as amount,narration from trancostcenter"
            sqlstring1 = sqlstring1 & " where "
            sqlstring1 = sqlstring1 & " dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(5)), 0, False) & ""

            If ReportFilters(0) = "ALL Cost Centres" Then
                sqlstring1 = sqlstring1 & " and mastercode2 in(select Code from master1 as MN2 where MN2.mastertype = 4) "
            ElseIf ReportFilters(0) = "One Cost Centre" Then
                sqlstring1 = sqlstring1 & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(7)), 4, 0) & ") "
            ElseIf ReportFilters(0) = "Group of Cost Centres" Then
                sqlstring1 = sqlstring1 & " and mastercode2 in (select code from master1 as m1 where m1.parentgrp=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(6)), 3, 0) & ") "

            Else
                sqlstring1 = sqlstring1 & "   and  mastercode2 in(" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(0)), 4, 0) & ")"
            End If
            If ReportFilters(1) = "ONE" Then ' one account
                sqlstring1 = sqlstring1 & " and  mastercode1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "')) "
            ElseIf ReportFilters(1) = "GROUP" Then ' group of accounts
                sqlstring1 = sqlstring1 & " and  mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" & StockValuationReport.GetCode4MastersName2CodeInNBtw(CStr(ReportFilters(2)), False) & " -1 ) ) "
            ElseIf ReportFilters(1) = "SELECTED" Then ' selcted accounts
                sqlstring1 = sqlstring1 & " and  mastercode1 in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ") "

            End If

            ' Grouping sums value1 across cost centre rows that share date, account, voucher,
            ' series and narration, so each of these yields one ledger line. Ordering by date then
            ' voucher type sets the order the running balance is built in.
            sqlstring1 = sqlstring1 & " group by dated,mastercode1,vchtype,vchcode,vchno,seriescode,narration order by dated,vchtype"

            rssublevel2 = New ADODB.Recordset
            rssublevel2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring1, 1)

            m1 = ""
            ' ProgressCounter starts at 1 and rises once per row, so after the loop a value of 1
            ' means no rows were read.
            ProgressCounter = 1
            Do While Not rssublevel2.EOF
                ' When the abort flag is set, the loop stops with only the rows added so far. The
                ' footer totals, closing balance and final flag reset below are then skipped.
                If StockValuationReport.ReportOptions.reportAbort = True Then
                    rssublevel2.Close()
                    Exit Sub
                End If
                ' For example, on row 25 of 50 the bar shows 50.
                PrgressBar.Value = CInt(ProgressCounter / rssublevel2.RecordCount * 100)
                ProgressCounter = ProgressCounter + 1

                ' The same array is reused for every row, so its first eight slots are blanked
                ' before they are filled.
                eachaccarry(0) = ""
                eachaccarry(1) = ""
                eachaccarry(2) = ""
                eachaccarry(3) = ""
                eachaccarry(4) = ""
                eachaccarry(5) = ""
                eachaccarry(6) = ""
                eachaccarry(7) = ""


                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                    eachaccarry(0) = StockValuationReport.CompDateToDisp(CDate(rssublevel2.Fields("dated").Value))
                Else
                    eachaccarry(0) = Format(rssublevel2.Fields("dated").Value, "dd-MM-yyyy")
                End If
                eachaccarry(1) = AppGlobals.MasterData.Vchtype2ShortName(CLng(rssublevel2.Fields("VchType").Value))
                If IsDBNull(rssublevel2.Fields("vchno1").Value) Then
                    eachaccarry(2) = ""
                Else
                    eachaccarry(2) = Trim(rssublevel2.Fields("vchno1").Value)
                End If
                eachaccarry(3) = rssublevel2.Fields("accname").Value

                ' A negative amount goes in the Debit column and a positive one in Credit. The
                ' footer totals are kept as formatted strings, seeded with 0 when blank, and
                ' re-summed on each row.
                If rssublevel2.Fields("amount").Value < 0 Then
                    eachaccarry(4) = NumberToWords.FormatAmount(rssublevel2.Fields("amount").Value * (-1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(rssublevel2.Fields("amount").Value * (-1)), 2)
                Else
                    eachaccarry(4) = ""
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + 0, 2)
                End If
                If rssublevel2.Fields("amount").Value > 0 Then
                    eachaccarry(5) = NumberToWords.FormatAmount(rssublevel2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + CDbl(rssublevel2.Fields("amount").Value), 2)
                Else
                    eachaccarry(5) = ""
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + 0, 2)
                End If

                ' The first-row flag totalamount makes the first row start from the opening
                ' balance, and later rows add to cl. With an opening of -300, rows of 100 then -50
                ' give cl = -200 then -250, shown as 200.00 and 250.00.
                totalbal = CDbl(OpeningBalance)
                If totalamount = 0 Then
                    cl = totalbal + NumberToWords.FormatAmount(rssublevel2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    totalamount = 1
                Else
                    value1 = cl + NumberToWords.FormatAmount(rssublevel2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    cl = value1
                End If
                ' The Balance column shows only the size of cl; its Dr or Cr side appears only in
                ' the closing label.
                If cl < 0 Then
                    eachaccarry(6) = NumberToWords.FormatAmount(cl * (-1), 2)
                Else
                    eachaccarry(6) = NumberToWords.FormatAmount(cl, 2)
                End If

                eachaccarry(7) = If(IsDBNull(rssublevel2.Fields("narration").Value), "", CStr(rssublevel2.Fields("narration").Value))

                ' The helper gets the row values and voucher code before the ListViewItem is built
                ' from the same array.
                StockValuationReport.PrepareReportRow(MastList, eachaccarry, CLng(rssublevel2.Fields("vchcode").Value), 1, 1, 1, 0)
                lvi = New ListViewItem(eachaccarry)
                ' The tag packs voucher code, voucher type and series code, separated by
                ' semicolons, so a selected row can be traced to its voucher.
                lvi.Tag = rssublevel2.Fields("vchcode").Value & ";" & rssublevel2.Fields("VchType").Value & ";" & rssublevel2.Fields("seriescode").Value & " ;"
                MastList.Items.Add(lvi)
                rssublevel2.MoveNext()
            Loop
            rssublevel2.Close()
            Dim bal
            ' bal is the size of the final running balance, and the sign of cl picks the Dr or Cr
            ' suffix.
            If cl < 0 Then
                bal = cl * (-1)
            Else
                bal = cl
            End If
            ' With no rows read, cl was never set, so the closing balance falls back to the
            ' opening balance and its sign.
            If ProgressCounter = 1 Then
                If OpeningBalance < 0 Then
                    bal = OpeningBalance * (-1)
                Else
                    bal = OpeningBalance
                End If
                cl = CDbl(OpeningBalance)
            End If
            If cl < 0 Then
                Lbl_Footer4.Text = "Closing Bal. = " & NumberToWords.FormatAmount(bal, 2) & " Dr"
            Else
                Lbl_Footer4.Text = "Closing Bal. = " & NumberToWords.FormatAmount(bal, 2) & " Cr"
            End If
            ' The aligned footer array returned by the helper replaces the caller's array through
            ' ByRef.
            Throw_Total_Footer = StockValuationReport.setalign(MastList, Throw_Total_Footer)

            '--------------------------
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            '-----------------
        End If
    End Sub
End Class
