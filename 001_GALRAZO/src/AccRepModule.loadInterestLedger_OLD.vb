' Builds an interest ledger for one account in a ListView. It first adds an opening row for the
' balance brought forward, then one row per posting date between the From and To dates. Each row
' shows the balance, the days that balance stood and the interest on it. Balances come from ADODB
' recordsets returned by AppGlobals.QueryExecutor, and only vouchers whose tran1 row has
' Approvalstatus = 0 or v40 <> 0 are counted. A row's days run from its date to the next posting
' date, or to the day after To, less the grace days in ReportFilters(7). Positive interest goes to
' the credit column and negative interest to the debit column, rounded as ReportFilters(9) says
' and added into the string totals in Throw_Total_Footer, while ReportReload and the
' StockValuationReport.ReportOptions flags stop a checked refresh from rebuilding the list.
Imports ADODB

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 account name, 1 From date, 2 To date, 3 rate percent, 4
    ''' basis (compared with "Annually"), 5 divisor in the day-based formulas, 6 column choice
    ''' ("All", "Credit" or "Debit"), 7 grace days, 9 rounding mode, 11 a "Y" flag that changes
    ''' last-row day counting. Throw_Total_Footer and ReportReload are changed in place for the
    ''' caller.
    ''' </summary>
    Public Sub loadInterestLedger_OLD(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Cell texts for the row being built. Only indexes 0 to 4 are written, and they are
        ' blanked at the start of each row so values from an earlier row do not carry over.
        Dim Colindex As String()
        Dim bookmarkindex As Integer
        Dim ListItem As ListViewItem
        Dim I As Integer
        ' Month number of the current entry date. Together with RepYear it gives the days in that
        ' month for the non-annual basis.
        Dim repindex As Integer
        Dim AllEntriesRS As Recordset
        Dim opeNINgBalRS As Recordset
        Dim Sqlstatement As String
        ' Signed running sum of the interest after rounding. It is reset to 0 before the entry
        ' rows.
        Dim DcAmt As Double
        ' Opening balance just before the current entry date, read from the per-row opening query.
        Dim CrAmt As Double
        ' Balance used for the current row's interest. In the opening part it is the
        ' brought-forward balance; for entry rows it is the opening balance plus that day's
        ' movement.
        Dim TotalCramt As Double
        Dim RepYear As Integer
        Dim MonthRS As Recordset
        Dim MonthSql As String
        Dim Recvcpyfrom As String
        ' End of the current row's interest period: the next posting date, or the day after To
        ' when no later posting exists.
        Dim TmpValue As Object
        Dim TmpInterest As Double
        ' Interest days for the row after the grace days are taken off. It can be zero or negative
        ' when the grace days are more than the gap, and then a positive balance gives negative
        ' interest.
        Dim TmpDays As Double
        ' Start of the current entry row's period, kept as dd-MM-yyyy text so ParseExact can read
        ' it back.
        Dim TmpFromDate As String

        ' With refresh checked, a call made while ReportReload is still True from the last build
        ' returns here at once. It leaves the list as it is and only sets the same flags and hides
        ' the progress bar, as the normal end of the method does.
        If RefreshReport.Checked And ReportReload Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Set before the build so the guard above sees the report as already loaded on the next
        ' call.
        ReportReload = True
        LableHading.Text = "Interest Ledger (Product Basis)"
        ' Items and columns are both cleared because the set of columns depends on
        ' ReportFilters(6).
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Header and footer labels and the footer totals are reset before new values are written.
        StockValuationReport.ClearTitles(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' "All" adds both interest columns, with debit at index 3 and credit at index 4. "Credit"
        ' and "Debit" add a single interest column at index 3, so footer index 3 holds that
        ' column's total. Any other value adds no columns.
        If ReportFilters(6) = "All" Then
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Balance", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)

        ElseIf ReportFilters(6) = "Credit" Then
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Balance", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Debit" Then
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Balance", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest debit", 200, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        StockValuationReport.ClearTitles(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Gives indexes 0 to 9. The whole array is passed to each ListViewItem, though only the
        ' first five entries are filled.
        ReDim Colindex(9)
        StockValuationReport.tableformat("InterestLedger", MastList)
        ' The header shows the account name exactly as it appears in the filter.
        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
        ' When the company date type equals DateFormatTag, the dates go through ADDate; otherwise
        ' they are printed as dd-MM-yyyy.
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header3.Text = "From : " + ADDate(CDate(ReportFilters(1))) + " To : " + ADDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header3.Text = "From : " + Format(CDate(ReportFilters(1)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        Lbl_Header4.Text = "Interest Rate : " & ReportFilters(3) & " %"
        ' The grace-days header appears only when ReportFilters(7) is non-zero. The same value is
        ' subtracted from every row's days below.
        If ReportFilters(7) <> 0 Then
            Lbl_Header5.Text = "Grace Days : " & ReportFilters(7)
        End If

        ' Accumulators are reset before the opening row is computed.
        DcAmt = 0 : CrAmt = 0 : TotalCramt = 0 : repindex = 0 : RepYear = 0
        ' The opening balance is master1.v12 for the account plus the sum of tran2.v3 dated
        ' strictly before From, joined with union all and summed again. For example, v12 = 5000
        ' with earlier postings summing to -1500 gives 3500. When there are no earlier postings,
        ' the inner sum is null, and the outer SUM ignores it, leaving v12.
        Sqlstatement = " select sum(bal) as opnBal from ("
        ' The account code comes from MasterName2Code applied to the account name in
        ' ReportFilters(0). The same call is repeated in each query that needs the code.
        Sqlstatement = Sqlstatement + " select v12 as bal from master1 where code=" + CStr(AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)) + ""
        Sqlstatement = Sqlstatement + " union all select sum(v3) as bal from tran2 as t2 "
        Sqlstatement = Sqlstatement + " where t2.mastercode1 = " + CStr(AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)) + " and  t2.dated < " + SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) + " and t2.vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0) )) as v "

        opeNINgBalRS = New Recordset
        opeNINgBalRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sqlstatement, 1)
        ' The outer aggregate has no group by, so the query yields one row. The loop body
        ' therefore runs once, and it adds a row only when the balance is non-zero.
        If opeNINgBalRS.RecordCount > 0 Then
            Do While opeNINgBalRS.EOF = False

                Colindex(0) = ""
                Colindex(1) = "" : Colindex(2) = "" : Colindex(3) = "" : Colindex(4) = ""
                ' TotalCramt is reset on each pass, so a null opnBal leaves it at 0 and no opening
                ' row is added.
                TotalCramt = 0

                '-------------START. LOGIC TO CHECK IF AN ENTRY EXISTS BETWEEN SELECTED DATES. IF ENTRY FOUND CALCULATE INTEREST AMOUNT AND DAYS UPTO THE NEXT BOOKMARK DATE--------------'
                MonthSql = "select top 1 dated from tran2 where mastercode1=" + CStr(AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)) + " and dated >= " + SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) + " and dated <= " + SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) + " and vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0) ) group by dated order by dated"
                ' Finds the earliest date with postings inside From..To. Grouping by dated and
                ' ordering by it lets top 1 return the first distinct date, which closes the
                ' opening period.
                MonthRS = New Recordset
                MonthRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(MonthSql, 1)

                If MonthRS.RecordCount > 0 Then
                    TmpValue = MonthRS.Fields("dated").Value
                Else
                    ' With no entry up to the To date, the day after it is used, so the balance earns
                    ' interest through the To date. For example, with To = 31-03 the end is 01-04.
                    TmpValue = CDate(ReportFilters(2)).AddDays(1)
                End If
                TmpDays = 0

                ' The opening period starts at the books-from date, not at From. The date is
                ' formatted as dd-MM-yyyy so ParseExact with the invariant culture can read it
                ' back.
                Recvcpyfrom = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy")
                ' DateDiff "d" counts whole days from the books-from date to the period end. For
                ' example, books from 01-04 with the first entry on 16-04 gives 15 days, and 3
                ' grace days taken off next leave 12.
                TmpDays = DateDiff("d", Date.ParseExact(Recvcpyfrom, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture), CDate(TmpValue))

                '-------------END. LOGIC TO CHECK IF AN ENTRY EXISTS BETWEEN SELECTED DATES. IF ENTRY FOUND CALCULATE INTEREST AMOUNT AND DAYS UPTO THE NEXT BOOKMARK DATE--------------'

                '-------------START. REDUCE THE GRACE DAYS FROM TOTAL NO OF DAYS OF FIRST INTEREST LEDGER ENTRY TO MAXIMUM BOOKMARK DATE----------------
                TmpDays = TmpDays - ReportFilters(7)
                '-------------END. REDUCE THE GRACE DAYS FROM TOTAL NO OF DAYS OF FIRST INTEREST LEDGER ENTRY TO MAXIMUM BOOKMARK DATE----------------

                '-------------START. GET PREVIOUS OPENING BALANCE-------------------
                If IsDBNull(opeNINgBalRS.Fields("opnBal").Value) = False Then
                    ' Reached only when opnBal is not null. A null opening sum keeps TotalCramt at
                    ' 0.
                    TotalCramt = opeNINgBalRS.Fields("opnBal").Value
                End If
                '-------------END. GET PREVIOUS OPENING BALANCE-------------------

                TmpInterest = 0
                ' Annual basis: balance × days × rate / 100 / ReportFilters(5). With a balance of
                ' 10000, 30 days, rate 12 and a divisor of 365, this gives 10000 × 30 × 0.12 / 365
                ' = 98.63.
                If ReportFilters(4) = "Annually" Then
                    TmpInterest = (TotalCramt * TmpDays) * ((ReportFilters(3) / 100) / ReportFilters(5))

                Else
                    ' Any other basis multiplies the rate by 12 before the same day formula. Rate
                    ' 1 with a divisor of 365 on 10000 for 30 days gives 10000 × 30 × 0.12 / 365 =
                    ' 98.63, the same result as rate 12 on the annual basis.
                    TmpInterest = (TotalCramt * TmpDays) * ((ReportFilters(3) * 12 / 100) / ReportFilters(5))
                End If

                ' A zero opening balance produces no opening row, and the footer totals stay
                ' untouched.
                If TotalCramt <> 0 Then

                    If ReportFilters(6) = "All" Then
                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            ' The opening row's date column shows the books-from date, matching
                            ' the start of the counted days.
                            Colindex(0) = ADDate(Date.ParseExact(Recvcpyfrom, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))

                        Else
                            Colindex(0) = Recvcpyfrom

                        End If
                        ' The balance cell is formatted through StockValuationReport.ADAmt with
                        ' Label11.
                        Colindex(1) = StockValuationReport.ADAmt(TotalCramt, Label11)
                        ' The Double day count is stored as its string form.
                        Colindex(2) = TmpDays

                        ' Positive interest goes to the credit cell (index 4) and footer 4.
                        ' Negative interest goes to the debit cell (index 3) as a positive figure.
                        If TmpInterest > 0 Then
                            ' "Not Reqd" keeps the unrounded interest. The cell uses
                            ' ItemPriceDecimal places, while the footer total is always written
                            ' with 2.
                            If ReportFilters(9) = "Not Reqd" Then

                                Colindex(4) = NumberToWords.FormatAmount(TmpInterest, AppGlobals.InventorySettings.ItemPriceDecimal)
                                ' Footer totals are kept as strings. A blank one is first set to 0
                                ' so that CDbl can parse it before the row's interest is added.
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + (TmpInterest), 2)
                                ' DcAmt keeps the signed, rounded interest for each mode in the
                                ' same way.
                                DcAmt = DcAmt + (TmpInterest)
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ' Math.Round with no mode uses round-half-to-even, so 12.5 becomes
                                ' 12 and 13.5 becomes 14.
                                Colindex(4) = NumberToWords.FormatAmount(System.Math.Round(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + System.Math.Round(TmpInterest), 2)
                                DcAmt = DcAmt + System.Math.Round(TmpInterest)

                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ' "Always Upper" applies Math.Ceiling, which gives the next whole
                                ' number at or above the value. For example, 12.1 becomes 13.
                                Colindex(4) = NumberToWords.FormatAmount(System.Math.Ceiling(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + System.Math.Ceiling(TmpInterest), 2)
                                DcAmt = DcAmt + System.Math.Ceiling(TmpInterest)

                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ' "Always Lower" applies Math.Floor, which gives the next whole
                                ' number at or below the value. For example, 12.9 becomes 12.
                                Colindex(4) = NumberToWords.FormatAmount(System.Math.Floor(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + System.Math.Floor(TmpInterest), 2)
                                DcAmt = DcAmt + System.Math.Floor(TmpInterest)
                            End If

                        ElseIf TmpInterest < 0 Then
                            If ReportFilters(9) = "Not Reqd" Then
                                ' The value is negated so the debit cell and footer 3 show a
                                ' positive amount, while DcAmt keeps the negative sign.
                                Colindex(3) = NumberToWords.FormatAmount((TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + ((TmpInterest) * (-1)), 2)
                                DcAmt = DcAmt + (TmpInterest)
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ' Rounding is applied before negation. For example, -12.5 rounds
                                ' to -12 and is shown as 12.
                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Round(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Round(TmpInterest) * (-1)), 2)
                                DcAmt = DcAmt + System.Math.Round(TmpInterest)

                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ' For a negative value, "Always Lower" uses Ceiling, which moves
                                ' toward zero. So -12.9 becomes -12 and is shown as 12, the
                                ' smaller debit.
                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Ceiling(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Ceiling(TmpInterest) * (-1)), 2)
                                DcAmt = DcAmt + System.Math.Ceiling(TmpInterest)

                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ' "Always Upper" uses Floor on a negative value, moving away from
                                ' zero. So -12.1 becomes -13 and is shown as 13, the larger debit.
                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Floor(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Floor(TmpInterest) * (-1)), 2)
                                DcAmt = DcAmt + System.Math.Floor(TmpInterest)

                            End If

                        Else
                            ' Zero interest leaves both cells blank. Adding 0 still sets any blank
                            ' footer to 0 and rewrites both totals with 2 decimals.
                            Colindex(3) = ""
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + 0, 2)
                            Colindex(4) = ""
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + 0, 2)
                        End If

                        ' The row is built from the full Colindex array, including its unfilled
                        ' entries beyond index 4.
                        ListItem = New ListViewItem(Colindex)

                        ' The Tag is a semicolon-delimited string: "Rep5026", the account name,
                        ' the books-from date twice, then fixed fields. It is the same for every
                        ' opening row.
                        ListItem.Tag = "Rep5026" & ";" & ReportFilters(0) & ";" & Recvcpyfrom & ";" & Recvcpyfrom & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"

                        MastList.Items.Add(ListItem)

                    ElseIf ReportFilters(6) = "Credit" Then

                        ' In the Credit view, only positive interest fills the single interest
                        ' cell. Negative interest leaves it blank and footer 3 unchanged, but the
                        ' row is still added.
                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            Colindex(0) = ADDate(Date.ParseExact(Recvcpyfrom, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))

                        Else
                            Colindex(0) = Recvcpyfrom

                        End If
                        Colindex(1) = StockValuationReport.ADAmt(TotalCramt, Label11)
                        Colindex(2) = TmpDays

                        If TmpInterest > 0 Then
                            If ReportFilters(9) = "Not Reqd" Then

                                ' Credit interest goes to index 3 here because this view has only
                                ' one interest column.
                                Colindex(3) = NumberToWords.FormatAmount(TmpInterest, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (TmpInterest), 2)
                                DcAmt = DcAmt + (TmpInterest)
                            ElseIf ReportFilters(9) = "Automatic" Then

                                ' In this branch the cell is formatted with 2 decimals, the same
                                ' as the footer, not with ItemPriceDecimal.
                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Round(TmpInterest), 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + System.Math.Round(TmpInterest), 2)
                                DcAmt = DcAmt + System.Math.Round(TmpInterest)

                            ElseIf ReportFilters(9) = "Always Upper" Then

                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Ceiling(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + System.Math.Ceiling(TmpInterest), 2)
                                DcAmt = DcAmt + System.Math.Ceiling(TmpInterest)

                            ElseIf ReportFilters(9) = "Always Lower" Then

                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Floor(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + System.Math.Floor(TmpInterest), 2)
                                DcAmt = DcAmt + System.Math.Floor(TmpInterest)

                            End If

                        ElseIf TmpInterest = 0 Then

                            Colindex(3) = ""
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0

                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + 0, 2)

                        End If

                        ListItem = New ListViewItem(Colindex)

                        ListItem.Tag = "Rep5026" & ";" & ReportFilters(0) & ";" & Recvcpyfrom & ";" & Recvcpyfrom & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"

                        MastList.Items.Add(ListItem)

                    ElseIf ReportFilters(6) = "Debit" Then
                        ' In the Debit view, only negative interest fills the cell. Positive
                        ' interest leaves it blank but the row is still added.
                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            Colindex(0) = ADDate(Date.ParseExact(Recvcpyfrom, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))

                        Else
                            Colindex(0) = Recvcpyfrom

                        End If

                        Colindex(1) = StockValuationReport.ADAmt(TotalCramt, Label11)
                        Colindex(2) = TmpDays
                        If TmpInterest < 0 Then
                            If ReportFilters(9) = "Not Reqd" Then

                                ' The negative interest is negated so the debit cell shows a
                                ' positive amount.
                                Colindex(3) = NumberToWords.FormatAmount(TmpInterest * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (TmpInterest * (-1)), 2)
                                DcAmt = DcAmt + TmpInterest


                            ElseIf ReportFilters(9) = "Automatic" Then

                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Round(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Round(TmpInterest) * (-1)), 2)
                                DcAmt = DcAmt + System.Math.Round(TmpInterest)

                            ElseIf ReportFilters(9) = "Always Lower" Then

                                ' Ceiling on a negative value gives the smaller debit, for example
                                ' -7.6 to -7, shown as 7.
                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Ceiling(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Ceiling(TmpInterest) * (-1)), 2)
                                DcAmt = DcAmt + System.Math.Ceiling(TmpInterest)

                            ElseIf ReportFilters(9) = "Always Upper" Then

                                ' Floor on a negative value gives the larger debit, for example
                                ' -7.2 to -8, shown as 8.
                                Colindex(3) = NumberToWords.FormatAmount(System.Math.Floor(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Floor(TmpInterest) * (-1)), 2)
                                DcAmt = DcAmt + System.Math.Floor(TmpInterest)

                            End If


                        ElseIf TmpInterest = 0 Then

                            Colindex(3) = ""
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + 0, 2)

                        End If

                        ListItem = New ListViewItem(Colindex)

                        ListItem.Tag = "Rep5026" & ";" & ReportFilters(0) & ";" & Recvcpyfrom & ";" & Recvcpyfrom & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                        MastList.Items.Add(ListItem)

                    End If


                End If

                ' Advances past the single aggregate row, which ends the opening loop.
                opeNINgBalRS.MoveNext()
            Loop
        End If

        ' The entry-row pass starts its own row counter and signed interest sum.
        bookmarkindex = 0 : DcAmt = 0
        ' Each row of this query is one posting date in From..To, with the day's v8 values summed
        ' and ordered by date. A date's movement appears as one ledger row however many postings
        ' it has.
        Sqlstatement = " select dated,mastercode1,sum(v8) as bal"
        Sqlstatement = Sqlstatement + " from tran2 where  mastercode1=" + CStr(AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)) + " "
        Sqlstatement = Sqlstatement + " and dated >= " + SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) + " and  dated <= " + SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) + " "

        Sqlstatement = Sqlstatement + " and vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) "
        Sqlstatement = Sqlstatement + " group by dated,mastercode1 order by dated "
        AllEntriesRS = New Recordset
        AllEntriesRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sqlstatement, 1)
        I = 0
        ' The total row count is kept for the last-row test on bookmarkindex.
        I = AllEntriesRS.RecordCount
        ' With no postings in the range, only the opening row, if any, appears in the list.
        If AllEntriesRS.RecordCount > 0 Then

            Do While AllEntriesRS.EOF = False

                Colindex(0) = "" ' to clear colindex array
                Colindex(1) = ""
                Colindex(2) = ""
                Colindex(3) = ""
                Colindex(4) = ""
                ' The month and year of the entry date pick the days-in-month divisor for the
                ' non-annual basis.
                repindex = Month(CDate(AllEntriesRS.Fields("dated").Value))
                RepYear = Year(CDate(AllEntriesRS.Fields("dated").Value))

                '-------------START. GET PERIODIC OPENING BALANCE----------------

                Sqlstatement = " select sum(bal) as opnBal from ("
                ' The opening balance before this entry date is recomputed from master1.v12 and
                ' prior tran2.v3 for each row, using the account code from the recordset, rather
                ' than being carried forward from the previous row.
                Sqlstatement = Sqlstatement & " select v12 as bal from master1 where code=" & AllEntriesRS.Fields("mastercode1").Value & ""
                Sqlstatement = Sqlstatement & " union all select sum(v3) as bal from tran2 as t2 "
                Sqlstatement = Sqlstatement & " where t2.mastercode1 = " & AllEntriesRS.Fields("mastercode1").Value & " and  t2.dated < " & SqlFormatter.FormatDateLiteral(AllEntriesRS.Fields("dated").Value, 0, False) & ""

                Sqlstatement = Sqlstatement & " and t2.vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) "
                Sqlstatement = Sqlstatement & " ) as v "
                ' The earlier recordset is replaced by this query's result, which again is a
                ' single aggregate row.
                opeNINgBalRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sqlstatement, 1)


                '-------------END. GET PERIODIC OPENING BALANCE----------------

                '-------------Start logic  to calculate interest and noof days for entries between selected dates---------------

                CrAmt = 0 : TotalCramt = 0
                ' Finds the next posting date strictly after the current one, up to To. That date
                ' ends the current row's period.
                MonthSql = "select top 1 dated from tran2 where mastercode1=" + CStr(AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)) + " and dated > " + AppGlobals.MasterData.getLongDate(AllEntriesRS.Fields("dated").Value) + " and dated <= " + SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) + " and vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0))  group by dated order by dated "
                MonthRS = New Recordset
                MonthRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(MonthSql, 1)

                If MonthRS.RecordCount > 0 Then
                    ' The date is stored as dd-MM-yyyy text so the ParseExact calls below can read
                    ' it with the invariant culture.
                    TmpValue = Format(CDate(MonthRS.Fields("dated").Value), "dd-MM-yyyy")
                Else
                    ' With no later posting, the period ends on the day after To, so the last
                    ' balance earns interest through To.
                    TmpValue = Format(CDate(ReportFilters(2)).AddDays(1), "dd-MM-yyyy")
                End If
                TmpDays = 0

                ' The period start is the entry date itself, formatted the same way as the end
                ' date.
                TmpFromDate = Format(CDate(AllEntriesRS.Fields("dated").Value), "dd-MM-yyyy")

                If ReportFilters(11) <> "Y" Then
                    bookmarkindex = bookmarkindex + 1
                End If

                ' For rows other than the last: days to the next posting date less the grace days.
                ' For example, 10-03 to 25-03 is 15 days, and with 2 grace days this gives 13.
                If bookmarkindex <> I Then
                    TmpDays = DateDiff("d", Date.ParseExact(TmpFromDate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture), Date.ParseExact(TmpValue, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                    '-------------Start. Subtract grace days fromentry days. Eg. if an entry exists between 1 to 30 days then subrct grace days from noof days 30 to get actual interest period of entry. i... 30-grace days-----------------------
                    TmpDays = TmpDays - ReportFilters(7)
                    '-------------End. Subtract grace days fromentry days. Eg. if an entry exists between 1 to 30 days then subrct grace days from noof days 30 to get actual interest period of entry. i... 30-grace days-----------------------
                Else
                    ' The last counted row takes one more day off. For example, 25-03 to the end
                    ' 01-04 is 7 days; less 2 grace days and 1 gives 4.
                    TmpDays = DateDiff("d", Date.ParseExact(TmpFromDate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture), Date.ParseExact(TmpValue, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                    '-------------Start. Subtract grace days fromentry days. Eg. if an entry exists between 1 to 30 days then subrct grace days from noof days 30 to get actual interest period of entry. i... 30-grace days-----------------------
                    TmpDays = TmpDays - ReportFilters(7) - 1
                    '-------------End. Subtract grace days fromentry days. Eg. if an entry exists between 1 to 30 days then subrct grace days from noof days 30 to get actual interest period of entry. i... 30-grace days-----------------------
                End If
                '-------------End logic  to calculate interest and noof days for entries between selected dates---------------

                '-------------Start. Logic to add individual periodic opening balance when day BasiS is periodic-----------------

                Do While opeNINgBalRS.EOF = False

                    ' If the single opnBal is null, CrAmt stays at the 0 set earlier, so the row
                    ' balance is just the day's movement.
                    If IsDBNull(opeNINgBalRS.Fields("opnBal").Value) = False Then
                        CrAmt = opeNINgBalRS.Fields("opnBal").Value

                    End If
                    opeNINgBalRS.MoveNext()
                Loop

                ' Row balance = opening before this date + this date's summed v8. For example,
                ' 3500 + 1000 gives 4500. The prior balance sums v3, while the day's movement
                ' comes from v8.
                TotalCramt = CrAmt + AllEntriesRS.Fields("bal").Value
                '-------------End. Logic to add individual periodic opening balance when day BasiS is periodic-----------------

                '-------------Start. Logic to calculate interest amount for entries between selected dates and when creditbasis is annually for % calculation----------------------
                TmpInterest = 0
                If ReportFilters(4) = "Annually" Then
                    ' The annual formula is the same as for the opening row: balance × days × rate
                    ' / 100 / ReportFilters(5).
                    TmpInterest = (TotalCramt * TmpDays) * ((ReportFilters(3) / 100) / (ReportFilters(5)))

                Else
                    ' For the non-annual basis, the monthly interest on the balance is worked out
                    ' first. For example, 10000 at 2 gives 200.
                    TmpInterest = (TotalCramt * ReportFilters(3)) / 100
                    ' The monthly interest is spread over the days of the entry's month and
                    ' multiplied by the row's days. For example, 200 / 31 for March × 13 days =
                    ' 83.87.
                    TmpInterest = (TmpInterest / StockValuationReport.GETDAYSINMONTH(repindex, RepYear)) * TmpDays

                End If
                '-------------End. Logic to calculate interest amount for entries between selected dates and when creditbasis is annually for % calculation----------------------


                '-----------------Start. Logic to add records to report---------------------
                If ReportFilters(6) = "All" Then
                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                        ' The date column shows the entry date from the recordset, not the period
                        ' start text.
                        Colindex(0) = ADDate(CDate(AllEntriesRS.Fields("dated").Value))

                    Else
                        Colindex(0) = Format(AllEntriesRS.Fields("dated").Value, "dd-MM-yyyy")

                    End If
                    Colindex(1) = StockValuationReport.ADAmt(TotalCramt, Label11)
                    Colindex(2) = TmpDays

                    ' The column and footer rules are the same as for the opening row: positive
                    ' interest to credit index 4, negative to debit index 3 as a positive figure.
                    If TmpInterest > 0 Then
                        If ReportFilters(9) = "Not Reqd" Then
                            Colindex(4) = NumberToWords.FormatAmount(TmpInterest, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + (TmpInterest), 2)
                            DcAmt = DcAmt + (TmpInterest)
                        ElseIf ReportFilters(9) = "Automatic" Then
                            ' Round-half-to-even applies here too, so 98.5 becomes 98.
                            Colindex(4) = NumberToWords.FormatAmount(System.Math.Round(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + System.Math.Round(TmpInterest), 2)
                            DcAmt = DcAmt + System.Math.Round(TmpInterest)

                        ElseIf ReportFilters(9) = "Always Upper" Then
                            ' Math.Ceiling is applied for "Always Upper", and Math.Floor for
                            ' "Always Lower" below.
                            Colindex(4) = NumberToWords.FormatAmount(System.Math.Ceiling(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + System.Math.Ceiling(TmpInterest), 2)
                            DcAmt = DcAmt + System.Math.Ceiling(TmpInterest)

                        ElseIf ReportFilters(9) = "Always Lower" Then
                            Colindex(4) = NumberToWords.FormatAmount(System.Math.Floor(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + System.Math.Floor(TmpInterest), 2)
                            DcAmt = DcAmt + System.Math.Floor(TmpInterest)
                        End If
                    ElseIf TmpInterest < 0 Then
                        If ReportFilters(9) = "Not Reqd" Then
                            ' The value is negated for display and the footer, while DcAmt adds
                            ' the signed value.
                            Colindex(3) = NumberToWords.FormatAmount((TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + ((TmpInterest) * (-1)), 2)
                            DcAmt = DcAmt + (TmpInterest)
                        ElseIf ReportFilters(9) = "Automatic" Then
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Round(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Round(TmpInterest) * (-1)), 2)
                            DcAmt = DcAmt + System.Math.Round(TmpInterest)

                        ElseIf ReportFilters(9) = "Always Lower" Then
                            ' Ceiling moves the negative interest toward zero, so -83.87 becomes
                            ' -83 and is shown as 83.
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Ceiling(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Ceiling(TmpInterest) * (-1)), 2)
                            DcAmt = DcAmt + System.Math.Ceiling(TmpInterest)

                        ElseIf ReportFilters(9) = "Always Upper" Then
                            ' Floor moves the negative interest away from zero, so -83.87 becomes
                            ' -84 and is shown as 84.
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Floor(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Floor(TmpInterest) * (-1)), 2)
                            DcAmt = DcAmt + System.Math.Floor(TmpInterest)

                        End If

                    Else
                        ' With zero interest, for example when days less grace is 0, both cells
                        ' stay blank and the footers are only reformatted.
                        Colindex(3) = ""
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + 0, 2)
                        Colindex(4) = ""
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + 0, 2)
                    End If

                    ListItem = New ListViewItem(Colindex)
                    ' The Tag uses the recordset date value for both dates. When concatenated, it
                    ' is converted with the current culture's date format, not dd-MM-yyyy.
                    ListItem.Tag = "Rep5026" & ";" & ReportFilters(0) & ";" & AllEntriesRS.Fields("dated").Value & ";" & AllEntriesRS.Fields("dated").Value & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                    MastList.Items.Add(ListItem)

                ElseIf ReportFilters(6) = "Credit" Then

                    ' In the Credit view, entry rows follow the same rule as the opening row: only
                    ' positive interest fills the single cell.
                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                        Colindex(0) = ADDate(CDate(AllEntriesRS.Fields("dated").Value))

                    Else
                        Colindex(0) = Format(AllEntriesRS.Fields("dated").Value, "dd-MM-yyyy")

                    End If
                    Colindex(1) = StockValuationReport.ADAmt(TotalCramt, Label11)
                    Colindex(2) = TmpDays

                    If TmpInterest > 0 Then
                        If ReportFilters(9) = "Not Reqd" Then
                            Colindex(3) = NumberToWords.FormatAmount(TmpInterest, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (TmpInterest), 2)
                            DcAmt = DcAmt + (TmpInterest)
                        ElseIf ReportFilters(9) = "Automatic" Then
                            ' In this branch the cell is formatted with 2 decimals, not with
                            ' ItemPriceDecimal.
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Round(TmpInterest), 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + System.Math.Round(TmpInterest), 2)
                            DcAmt = DcAmt + System.Math.Round(TmpInterest)

                        ElseIf ReportFilters(9) = "Always Upper" Then
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Ceiling(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + System.Math.Ceiling(TmpInterest), 2)
                            DcAmt = DcAmt + System.Math.Ceiling(TmpInterest)

                        ElseIf ReportFilters(9) = "Always Lower" Then
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Floor(TmpInterest), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + System.Math.Floor(TmpInterest), 2)
                            DcAmt = DcAmt + System.Math.Floor(TmpInterest)
                        End If
                    ElseIf TmpInterest = 0 Then
                        Colindex(3) = ""
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + 0, 2)

                    End If

                    ListItem = New ListViewItem(Colindex)
                    ListItem.Tag = "Rep5026" & ";" & ReportFilters(0) & ";" & AllEntriesRS.Fields("dated").Value & ";" & AllEntriesRS.Fields("dated").Value & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                    MastList.Items.Add(ListItem)


                ElseIf ReportFilters(6) = "Debit" Then

                    ' In the Debit view, entry rows show only negative interest, negated, in the
                    ' single interest cell.
                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                        Colindex(0) = ADDate(CDate(AllEntriesRS.Fields("dated").Value))

                    Else
                        Colindex(0) = Format(AllEntriesRS.Fields("dated").Value, "dd-MM-yyyy")

                    End If
                    Colindex(1) = StockValuationReport.ADAmt(TotalCramt, Label11)
                    Colindex(2) = TmpDays
                    If TmpInterest < 0 Then
                        If ReportFilters(9) = "Not Reqd" Then
                            Colindex(3) = NumberToWords.FormatAmount(TmpInterest * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (TmpInterest * (-1)), 2)
                            DcAmt = DcAmt + TmpInterest

                        ElseIf ReportFilters(9) = "Automatic" Then
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Round(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Round(TmpInterest) * (-1)), 2)
                            DcAmt = DcAmt + System.Math.Round(TmpInterest)

                        ElseIf ReportFilters(9) = "Always Lower" Then
                            ' Ceiling on a negative value gives the smaller shown debit, for
                            ' example -4.4 to -4.
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Ceiling(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Ceiling(TmpInterest) * (-1)), 2)
                            DcAmt = DcAmt + System.Math.Ceiling(TmpInterest)

                        ElseIf ReportFilters(9) = "Always Upper" Then
                            ' Floor on a negative value gives the larger shown debit, for example
                            ' -4.4 to -5.
                            Colindex(3) = NumberToWords.FormatAmount(System.Math.Floor(TmpInterest) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (System.Math.Floor(TmpInterest) * (-1)), 2)
                            DcAmt = DcAmt + System.Math.Floor(TmpInterest)

                        End If

                    ElseIf TmpInterest = 0 Then
                        ' Zero interest leaves the cell blank. Positive interest in the Debit view
                        ' matches neither branch and also leaves it blank.
                        Colindex(3) = ""
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + 0, 2)
                    End If

                    ListItem = New ListViewItem(Colindex)
                    ListItem.Tag = "Rep5026" & ";" & ReportFilters(0) & ";" & AllEntriesRS.Fields("dated").Value & ";" & AllEntriesRS.Fields("dated").Value & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                    MastList.Items.Add(ListItem)
                End If

                '-----------------End. Logic to add records to report---------------------
                AllEntriesRS.MoveNext()

            Loop


        End If


        ' These are the same flag settings the early return makes. DoEvents processes pending
        ' window messages so the hidden progress bar and the filled list repaint before control
        ' returns.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
