' Builds a product-basis interest ledger for one account in a ListView. It adds an opening row
' when the balance brought forward is non-zero, then one row per transaction date from the From
' filter to the To filter, each showing the balance, the days it stood and the interest on it.
' Filters arrive by position in ReportFilters. The sign of each row's interest and the All, Credit
' or Debit choice decide which column it lands in, and running totals are kept as strings in
' Throw_Total_Footer. Every balance comes from SQL over master1, tran1 and tran2 run through
' AppGlobals.QueryExecutor, counting only vouchers whose tran1 row has Approvalstatus 0 or a
' non-zero v40. StockValuationReport supplies the footer reset, column layout, date and amount
' formatting and the final footer write, and its ReportOptions flags are raised on both ways out.
Partial Public Class AccRepModule

    ''' <summary>
    ''' There are two paths, chosen by the refresh checkbox and the ByRef ReportReload flag. When
    ''' both are set, the method only raises the finish flags and hides the progress bar, so nothing
    ''' is redrawn. Otherwise it sets ReportReload for the caller and rebuilds everything.
    ''' ReportFilters is read by index: 0 account name, 1 From date, 2 To date, 3 rate, 4 rate
    ''' period, 5 a divisor in the rate formulas, 6 All/Credit/Debit, 7 grace days, 9 rounding mode,
    ''' 11 a Y flag for the last row's day count.
    ''' </summary>
    Public Sub loadInterestLedger(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A call that arrives with the box ticked after a load has already set ReportReload lands
        ' here, so the rows already in the list are left exactly as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These two ReportOptions flags are set True whether the report is rebuilt or skipped,
            ' so code reading them sees the same finished state either way.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint with the bar hidden before control goes back to the
            ' caller.
            Application.DoEvents()
        Else
            ' Set before the build starts, so the caller's flag is already True and the next call
            ' with the refresh box ticked takes the early path above.
            ReportReload = True
            LableHading.Text = "Interest Ledger (Product Basis)"
            ' Items and columns are both cleared so a rebuild never keeps rows or headers from an
            ' earlier run with a different All, Credit or Debit choice.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' First of two footer resets; the second comes after the columns are built.
            Call StockValuationReport.ResetFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column set depends on filter 6. All has Interest Debit at position 3 and Interest
            ' Credit at position 4, while Credit or Debit has a single interest column at position
            ' 3, which is why the row code writes Calc_Var(3) in those modes. Any other value adds
            ' no columns at all.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Balance", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)

            ElseIf ReportFilters.Item(6) = "Credit" Then
                MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Balance", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)


            ElseIf ReportFilters.Item(6) = "Debit" Then
                MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Balance", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest debit", 200, HorizontalAlignment.Right)

            End If
            ' Details view is needed for the columns to show; grid lines and full-row selection
            ' only affect appearance and selection.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Footer labels and totals are reset again once the columns exist, so the totals start
            ' blank for this run; those blank totals are what the later empty-string checks turn
            ' into 0.
            Call StockValuationReport.ResetFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Row buffer handed to each ListViewItem. Only indices 0 to 4 are ever filled: date,
            ' balance, days and the two interest cells.
            Dim Calc_Var(9) As String
            ' Called once the default columns exist, passing the key InterestLedger together with
            ' the list.
            Call StockValuationReport.GetReportLayoutManageColumn("InterestLedger", MastList)
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)
            ' Dates go through ConvertTo_Roman when the company's date type equals eDateType;
            ' otherwise both filter dates are read with CDate and shown as dd-MM-yyyy.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.eDateType Then
                Lbl_Header3.Text = "From : " + StockValuationReport.ConvertTo_Roman(ReportFilters.Item(1)) + " " + "To : " + StockValuationReport.ConvertTo_Roman(ReportFilters.Item(2))
            Else
                Lbl_Header3.Text = "From : " + Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") + " " + "To : " + Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Interest Rate : " & ReportFilters.Item(3) & " %"
            ' The grace days line is shown only for a non-zero filter 7; the same value is
            ' subtracted from every day count below, shown or not.
            If ReportFilters.Item(7) <> 0 Then
                Lbl_Header5.Text = "Grace Days : " & ReportFilters.Item(7)
            End If
            Dim RunSql As String
            Dim OpBal As Double = 0
            Dim IntValueDouble As Double = 0
            Dim NetValue As Double = 0
            Dim month As Integer = 0
            Dim RecCount As Integer
            ' BalRs holds the balance brought forward, MRs the per-date rows, OpBRs the balance
            ' before each date and DtRs the next transaction date.
            Dim MRs, OpBRs, BalRs, DtRs As ADODB.Recordset
            Dim chequedate As String
            Dim InterestAmount As Double = 0
            ' DayVal holds whole days but is a Double, so it goes straight into the interest
            ' product and into the Days cell as text.
            Dim DayVal As Double = 0
            Dim ToDac As String
            Dim LastdateRs As ADODB.Recordset
            Dim LastdateStr As String = Nothing
            Dim lastDATVAL As String
            Dim Countfortotrecord As Integer = 0
            Dim year As Integer = 0
            Dim runsql_mastercode As String
            ' Opening balance at the From date is the account's master1.v12 plus the sum of
            ' tran2.v3 dated strictly before From, counting only approved vouchers. The outer SUM
            ' has no GROUP BY, so it returns one row and the loop below runs once; SUM also skips
            ' the NULL the inner part gives when no earlier transaction exists.
            runsql_mastercode = " select sum(bal) as opnBal from ("
            ' The account code is looked up from the name in filter 0; the same lookup is repeated
            ' in each later query that needs the code.
            runsql_mastercode = runsql_mastercode + " select v12 as bal from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            runsql_mastercode = runsql_mastercode & " union all select sum(v3) as bal from tran2 as t2 "
            runsql_mastercode = runsql_mastercode + " where t2.mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            runsql_mastercode = runsql_mastercode & "   and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False)
            runsql_mastercode = runsql_mastercode & " and t2.vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0) )) as v "
            BalRs = New ADODB.Recordset
            ' The new recordset made on the line above is replaced by the one the executor
            ' returns, and that is the one read and closed below.
            BalRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(runsql_mastercode, 1)
            If BalRs.RecordCount > 0 Then
                While Not BalRs.EOF
                    'set open
                    Calc_Var(0) = ""
                    ' Cells 0 to 4 are cleared for each row because the same buffer feeds every
                    ' item and each branch fills only the cells it needs; without this a value
                    ' from one row could show up on the next.
                    Calc_Var(1) = ""
                    Calc_Var(2) = ""
                    Calc_Var(3) = ""
                    Calc_Var(4) = ""

                    ' OpBal restarts at 0 so that a NULL sum leaves a zero balance, and therefore
                    ' no opening row.
                    OpBal = 0
                    Dim LastdateSql As String
                    ' This is the first transaction date from the From date to the To date; the
                    ' opening row's day count ends there.
                    LastdateSql = "select top 1 dated from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0) ) group by dated order by dated"
                    LastdateRs = New ADODB.Recordset
                    LastdateRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(LastdateSql, 1)
                    If LastdateRs.RecordCount > 0 Then
                        LastdateStr = Format(LastdateRs.Fields("dated").Value, "dd-MM-yyyy")
                    Else
                        ' With no transaction up to To, the count runs to the day after To, so the To
                        ' day itself is included.
                        LastdateStr = Format(CDate(ReportFilters.Item(2)).AddDays(1), "dd-MM-yyyy")
                    End If
                    LastdateRs.Close()
                    DayVal = 0
                    ' The opening row's day count starts at the books-from date in ReportOptions,
                    ' not at the From filter. This same dd-MM-yyyy text is the date shown on the
                    ' row and the date placed in its Tag.
                    lastDATVAL = Format((StockValuationReport.ReportOptions.Comp_BooksFrom_Roman), "dd-MM-yyyy")
                    ' DateDiff reads the dd-MM-yyyy text back with that exact pattern, so this
                    ' count does not depend on the date setting. Example: books from the 1st and
                    ' next transaction on the 11th of the same month give 10 days.
                    DayVal = DateDiff("d", Date.ParseExact(lastDATVAL, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture), Date.ParseExact(LastdateStr, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                    ' Grace days come straight off the count, with a floor at zero. A gap shorter
                    ' than the grace days gives a count of zero, so no interest for those
                    ' days.
                    DayVal = DayVal - ((ReportFilters.Item(7)))
                    If DayVal < 0 Then DayVal = 0

                    ' NULL arises when master1 has no row for the code and there are no earlier
                    ' transactions; OpBal then stays 0.
                    If Not IsDBNull(BalRs.Fields("opnBal").Value) Then
                        OpBal = BalRs.Fields("opnBal").Value
                    End If
                    InterestAmount = 0
                    ' Any value other than Annually treats filter 3 as a monthly rate and
                    ' multiplies it by 12 before the same division. Example: balance 10000, 30
                    ' days, filter 5 at 365. Annually with rate 12 gives 10000 × 30 × 0.12 / 365 ≈
                    ' 98.63, and a monthly rate of 1 gives the same 98.63.
                    If ReportFilters.Item(4) = "Annually" Then
                        InterestAmount = ((OpBal) * DayVal) * (ReportFilters.Item(3) / 100 / ReportFilters.Item(5))
                    Else
                        InterestAmount = ((OpBal) * DayVal) * (ReportFilters.Item(3) * 12 / 100 / ReportFilters.Item(5))
                    End If

                    ' The opening row is added only for a non-zero balance; a zero balance adds no
                    ' row at all, whatever the day count.
                    If OpBal <> 0 Then
                        ' Sign picks the column. Positive interest goes into Calc_Var(4), under
                        ' Interest Credit. Negative interest is negated into Calc_Var(3), under
                        ' Interest Debit.
                        If ReportFilters.Item(6) = "All" Then
                            'set date
                            Calc_Var(0) = StockValuationReport.ConvertTo_Roman(Date.ParseExact(lastDATVAL, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                            'set opening 
                            Calc_Var(1) = StockValuationReport.ConvertToAmountString(OpBal, Label11)
                            'set Days
                            Calc_Var(2) = DayVal
                            If InterestAmount > 0 Then
                                ' Rounding modes as coded: "Not Reqd" keeps the raw amount.
                                ' "Automatic" uses Math.Round with banker's rounding, so 12.5
                                ' becomes 12 and 13.5 becomes 14. "Always Lower" uses Math.Floor
                                ' (12.3 to 12), and "Always Upper" uses Math.Ceiling (12.3 to 13).
                                ' Any other mode leaves the cell blank and the total unchanged,
                                ' but the row is still added.
                                If ReportFilters.Item(9) = "Not Reqd" Then
                                    Calc_Var(4) = NumberToWords.FormatAmount(InterestAmount, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    ' Footer totals are strings. A blank total is set to 0 first
                                    ' because the + below adds the string to a Double as a number,
                                    ' and an empty string cannot be converted. The total is
                                    ' reformatted to 2 decimals each time, while the cell uses
                                    ' ItemPriceDecimal.
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                        Throw_Total_Footer(4) = 0
                                    End If
                                    ' In All mode index 4 holds the Interest Credit total and
                                    ' index 3 the Interest Debit total; in Credit or Debit mode
                                    ' index 3 holds the single interest total.
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + InterestAmount, 2)
                                    NetValue = NetValue + InterestAmount
                                ElseIf ReportFilters.Item(9) = "Automatic" Then
                                    Calc_Var(4) = NumberToWords.FormatAmount(System.Math.Round(InterestAmount), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                        Throw_Total_Footer(4) = 0
                                    End If
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount((Throw_Total_Footer(4) + System.Math.Round(InterestAmount)), 2)
                                    NetValue = NetValue + System.Math.Round(InterestAmount)
                                ElseIf ReportFilters.Item(9) = "Always Upper" Then
                                    Calc_Var(4) = NumberToWords.FormatAmount(System.Math.Ceiling(InterestAmount), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                        Throw_Total_Footer(4) = 0
                                    End If
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount((Throw_Total_Footer(4) + System.Math.Ceiling(InterestAmount)), 2)
                                    NetValue = NetValue + (System.Math.Ceiling(InterestAmount))
                                ElseIf ReportFilters.Item(9) = "Always Lower" Then
                                    Calc_Var(4) = NumberToWords.FormatAmount(System.Math.Floor(InterestAmount), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                        Throw_Total_Footer(4) = 0
                                    End If
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount((Throw_Total_Footer(4) + System.Math.Floor(InterestAmount)), 2)
                                    NetValue = NetValue + (System.Math.Floor(InterestAmount))
                                End If
                            ElseIf InterestAmount < 0 Then
                                ' For negative interest the rounding calls are swapped so the
                                ' shown size follows the mode name. Always Lower uses Ceiling, so
                                ' −12.3 becomes −12 and shows 12. Always Upper uses Floor, so
                                ' −12.3 becomes −13 and shows 13. Automatic rounds −12.5 to −12
                                ' under banker's rounding and shows 12.
                                If ReportFilters.Item(9) = "Not Reqd" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(InterestAmount * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (InterestAmount * -1), 2)
                                    ' NetValue takes the signed amount, so debit interest lowers
                                    ' it while the shown cell and the footer total hold the
                                    ' positive size.
                                    NetValue = NetValue + (InterestAmount)
                                ElseIf ReportFilters.Item(9) = "Automatic" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Round(InterestAmount) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Round(InterestAmount) * -1), 2)
                                    NetValue = NetValue + System.Math.Round(InterestAmount)
                                ElseIf ReportFilters.Item(9) = "Always Lower" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Ceiling(InterestAmount) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Ceiling(InterestAmount) * -1), 2)
                                    NetValue = NetValue + (System.Math.Ceiling(InterestAmount))
                                ElseIf ReportFilters.Item(9) = "Always Upper" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Floor(InterestAmount) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Floor(InterestAmount) * -1), 2)
                                    NetValue = NetValue + (System.Math.Floor(InterestAmount))
                                End If
                            Else
                                ' Zero interest leaves both cells blank, but both footer totals
                                ' are still turned into a formatted number by adding 0, so they
                                ' never stay blank after a row.
                                Calc_Var(3) = ""
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + 0, 2)
                                Calc_Var(4) = ""
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + 0, 2)
                            End If
                            ' The item is built from the shared buffer and added straight away,
                            ' before the buffer is cleared for the next row.
                            Dim lvwItms As New ListViewItem(Calc_Var)
                            ' Tag is a semicolon-joined string: a fixed Rep5026 marker, the
                            ' account name, then the row date twice as start and end, followed by
                            ' fixed literal options. For the opening row that date is the
                            ' books-from text in dd-MM-yyyy.
                            lvwItms.Tag = "Rep5026" & ";" & ReportFilters.Item(0) & ";" & lastDATVAL & ";" & lastDATVAL & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                            MastList.Items.Add(lvwItms)
                        ElseIf ReportFilters.Item(6) = "Credit" Then
                            Calc_Var(0) = StockValuationReport.ConvertTo_Roman(Date.ParseExact(lastDATVAL, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                            'set opening 
                            Calc_Var(1) = StockValuationReport.ConvertToAmountString(OpBal, Label11)
                            'set Days
                            Calc_Var(2) = DayVal
                            If InterestAmount > 0 Then
                                If ReportFilters.Item(9) = "Not Reqd" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(InterestAmount, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + InterestAmount, 2)
                                    NetValue = NetValue + InterestAmount
                                ElseIf ReportFilters.Item(9) = "Automatic" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Round(InterestAmount), 2)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + System.Math.Round(InterestAmount), 2)
                                    NetValue = NetValue + System.Math.Round(InterestAmount)
                                ElseIf ReportFilters.Item(9) = "Always Upper" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Ceiling(InterestAmount), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount((Throw_Total_Footer(3) + System.Math.Ceiling(InterestAmount)), 2)
                                    NetValue = NetValue + (System.Math.Ceiling(InterestAmount))
                                ElseIf ReportFilters.Item(9) = "Always Lower" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Floor(InterestAmount), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount((Throw_Total_Footer(3) + System.Math.Floor(InterestAmount)), 2)
                                    NetValue = NetValue + (System.Math.Floor(InterestAmount))
                                End If
                            ElseIf InterestAmount = 0 Then
                                Calc_Var(3) = ""
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + 0, 2)
                            End If
                            Dim lvwItms As New ListViewItem(Calc_Var)
                            lvwItms.Tag = "Rep5026" & ";" & ReportFilters.Item(0) & ";" & lastDATVAL & ";" & lastDATVAL & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                            MastList.Items.Add(lvwItms)

                        ElseIf ReportFilters.Item(6) = "Debit" Then
                            Calc_Var(0) = StockValuationReport.ConvertTo_Roman(Date.ParseExact(lastDATVAL, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                            'set opening 
                            Calc_Var(1) = StockValuationReport.ConvertToAmountString(OpBal, Label11)
                            'set Days
                            Calc_Var(2) = DayVal
                            If InterestAmount < 0 Then
                                If ReportFilters.Item(9) = "Not Reqd" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(InterestAmount * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (InterestAmount * -1), 2)
                                    NetValue = NetValue + (InterestAmount)
                                ElseIf ReportFilters.Item(9) = "Automatic" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Round(InterestAmount) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Round(InterestAmount) * -1), 2)
                                    NetValue = NetValue + System.Math.Round(InterestAmount)
                                ElseIf ReportFilters.Item(9) = "Always Lower" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Ceiling(InterestAmount) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Ceiling(InterestAmount) * -1), 2)
                                    NetValue = NetValue + (System.Math.Ceiling(InterestAmount))
                                ElseIf ReportFilters.Item(9) = "Always Upper" Then
                                    Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Floor(InterestAmount) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Floor(InterestAmount) * -1), 2)
                                    NetValue = NetValue + (System.Math.Floor(InterestAmount))
                                End If


                            ElseIf InterestAmount = 0 Then
                                Calc_Var(3) = ""
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + 0, 2)
                            End If
                            Dim lvwItms As New ListViewItem(Calc_Var)
                            lvwItms.Tag = "Rep5026" & ";" & ReportFilters.Item(0) & ";" & lastDATVAL & ";" & lastDATVAL & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                            MastList.Items.Add(lvwItms)
                        End If 'end main if
                    End If 'opening balance end if

                    '_________________________________________________________________________
                    BalRs.MoveNext()
                End While
            End If
            ' BalRs is closed once its single row is done; the per-date pass below opens its own
            ' recordsets.
            BalRs.Close()


            'Now we will goto next 

            Countfortotrecord = 0
            NetValue = 0
            ' Day rows have one record per distinct transaction date from From to To inclusive,
            ' with that day's v8 summed, oldest first. runsql is the same variable as RunSql,
            ' since Visual Basic names are not case-sensitive.
            runsql = " select dated,mastercode1,sum(v8) as bal"
            runsql = runsql & " from tran2 where  mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " "
            runsql = runsql & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " and  dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " "
            runsql = runsql & " and vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) "
            runsql = runsql & " group by dated,mastercode1 order by dated "

            MRs = New ADODB.Recordset
            MRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(runsql, 1)
            RecCount = 0
            ' RecCount is kept to recognise the last row when the day count is worked out below.
            RecCount = MRs.RecordCount
            If MRs.RecordCount > 0 Then
                While Not MRs.EOF


                    'set open
                    Calc_Var(0) = ""
                    ' Cleared per row for the same reason as in the opening row: each branch fills
                    ' only some cells of the shared buffer.
                    Calc_Var(1) = ""
                    Calc_Var(2) = ""
                    Calc_Var(3) = ""
                    Calc_Var(4) = ""
                    ' The month and year of the row's date feed Hdys in the non-annual formula
                    ' below.
                    month = DateAndTime.Month(MRs.Fields("dated").Value)
                    year = DateAndTime.Year(MRs.Fields("dated").Value)
                    ' Balance before this date is built like the opening query, but it is cut at
                    ' the row's own date and uses the code from the row instead of the name
                    ' lookup.
                    runsql_mastercode = " select sum(bal) as opnBal from ("
                    runsql_mastercode = runsql_mastercode & " select v12 as bal from master1 where code=" & MRs.Fields("mastercode1").Value & ""
                    runsql_mastercode = runsql_mastercode & " union all select sum(v3) as bal from tran2 as t2 "
                    runsql_mastercode = runsql_mastercode & " where t2.mastercode1 = " & MRs.Fields("mastercode1").Value & " and "
                    runsql_mastercode = runsql_mastercode & " t2.dated < " & SqlFormatter.FormatDateLiteral(MRs.Fields("dated").Value, 0, False) & ""
                    runsql_mastercode = runsql_mastercode & " and t2.vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) "
                    runsql_mastercode = runsql_mastercode & " ) as v "
                    ' This recordset is opened here but read only after the next-date lookup, and
                    ' it is closed after its loop.
                    OpBRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(runsql_mastercode, 1)
                    Dim Opbalance As Double = 0
                    IntValueDouble = 0

                    ' Next transaction date after this one, up to To, is where this row's balance
                    ' stops earning. This query passes the row date through getLongDate, while the
                    ' other date conditions use SqlFormatter.
                    runsql = "select top 1 dated from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and dated > " & AppGlobals.MasterData.getLongDate(MRs.Fields("dated").Value) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0))  group by dated order by dated "
                    DtRs = New ADODB.Recordset
                    DtRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(runsql, 1)


                    If DtRs.RecordCount > 0 Then
                        chequedate = Format(CDate(DtRs.Fields("dated").Value), "dd-MM-yyyy")
                    Else
                        ' With no later transaction, counting runs to To plus one day, the same
                        ' rule used for the opening row.
                        chequedate = Format(CDate(ReportFilters.Item(2)).AddDays(1), "dd-MM-yyyy")
                    End If
                    DtRs.Close()

                    DayVal = 0
                    ' The row date is turned to dd-MM-yyyy text so both ends of DateDiff are
                    ' parsed with the same exact pattern.
                    ToDac = Format(CDate(MRs.Fields("dated").Value), "dd-MM-yyyy")
                    ' Countfortotrecord counts rows only when filter 11 is not Y. With Y it stays
                    ' 0 and never equals RecCount, which is at least 1 inside this loop, so the
                    ' extra day below is never removed.
                    If ReportFilters.Item(11) <> "Y" Then
                        Countfortotrecord = Countfortotrecord + 1
                    End If
                    ' The counter rises by one per row, so it equals RecCount only on the last
                    ' row. There one more day is taken off, so the last balance is counted through
                    ' To rather than to the day after. Example: last date the 25th, To the 31st of
                    ' a 31-day month, grace 0. DateDiff to the 1st gives 7 days, then 6 unless
                    ' filter 11 is Y. Earlier rows count plainly: the 10th to a next date of the
                    ' 15th gives 5, less grace.
                    If Countfortotrecord <> RecCount Then
                        DayVal = DateDiff("d", Date.ParseExact(ToDac, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture), Date.ParseExact(chequedate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                        DayVal = DayVal - ((ReportFilters.Item(7)))
                    Else
                        DayVal = DateDiff("d", Date.ParseExact(ToDac, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture), Date.ParseExact(chequedate, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                        DayVal = (DayVal - ((ReportFilters.Item(7))) - (1))
                    End If
                    ' The floor at zero covers grace days longer than the gap, and also the extra
                    ' day taken off the last row.
                    If DayVal < 0 Then DayVal = 0

                    ' The sum query yields one row; a NULL sum leaves IntValueDouble at the 0 set
                    ' above.
                    While Not OpBRs.EOF

                        If Not IsDBNull(OpBRs.Fields("opnBal").Value) Then
                            IntValueDouble = OpBRs.Fields("opnBal").Value
                        End If
                        OpBRs.MoveNext()
                    End While
                    OpBRs.Close()

                    ' Row balance is the balance before the date plus that date's summed v8.
                    Opbalance = IntValueDouble + (MRs.Fields("bal").Value)
                    Dim ItrstAmt As Double = 0

                    ' Annually uses the same formula as the opening row. Otherwise filter 3 is
                    ' taken as a percentage of the balance, divided by what Hdys returns for the
                    ' row's month and year, and multiplied by the days; filter 5 plays no part
                    ' there. Example, Annually: balance 5000, rate 12, filter 5 at 365, 10 days
                    ' gives 5000 × 10 × 0.12 / 365 ≈ 16.44. That shows as 16 for Automatic and
                    ' Always Lower and as 17 for Always Upper.
                    If ReportFilters.Item(4) = "Annually" Then
                        ItrstAmt = (Opbalance * (DayVal)) * (ReportFilters.Item(3) / 100 / ReportFilters.Item(5))
                    Else
                        ItrstAmt = Opbalance * ReportFilters.Item(3) / 100
                        ItrstAmt = ItrstAmt / StockValuationReport.Hdys(month, year) * (DayVal)
                    End If

                    '____________________________________________________
                    If ReportFilters.Item(6) = "All" Then
                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.eDateType Then
                            Calc_Var(0) = StockValuationReport.ConvertTo_Roman(MRs.Fields("dated").Value)
                        Else
                            Calc_Var(0) = Format(MRs.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        Calc_Var(1) = StockValuationReport.ConvertToAmountString(Opbalance, Label11)
                        Calc_Var(2) = DayVal
                        ' Positive interest goes to the Interest Credit cell and total at index 4;
                        ' negative interest goes to index 3 with the rounding swapped as in the
                        ' opening row.
                        If ItrstAmt > 0 Then

                            If ReportFilters.Item(9) = "Not Reqd" Then
                                Calc_Var(4) = NumberToWords.FormatAmount(ItrstAmt, AppGlobals.InventorySettings.ItemPriceDecimal)
                                ' Blank totals are set to 0 before the string-plus-number
                                ' addition, as in the opening row.
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + ItrstAmt, 2)
                                NetValue = NetValue + ItrstAmt
                            ElseIf ReportFilters.Item(9) = "Automatic" Then
                                Calc_Var(4) = NumberToWords.FormatAmount(System.Math.Round(ItrstAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount((Throw_Total_Footer(4) + System.Math.Round(ItrstAmt)), 2)
                                NetValue = NetValue + System.Math.Round(ItrstAmt)
                            ElseIf ReportFilters.Item(9) = "Always Upper" Then
                                Calc_Var(4) = NumberToWords.FormatAmount(System.Math.Ceiling(ItrstAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount((Throw_Total_Footer(4) + System.Math.Ceiling(ItrstAmt)), 2)
                                NetValue = NetValue + (System.Math.Ceiling(ItrstAmt))
                            ElseIf ReportFilters.Item(9) = "Always Lower" Then
                                Calc_Var(4) = NumberToWords.FormatAmount(System.Math.Floor(ItrstAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount((Throw_Total_Footer(4) + System.Math.Floor(ItrstAmt)), 2)
                                NetValue = NetValue + (System.Math.Floor(ItrstAmt))
                            End If

                        ElseIf ItrstAmt < 0 Then
                            If ReportFilters.Item(9) = "Not Reqd" Then
                                Calc_Var(3) = NumberToWords.FormatAmount((ItrstAmt) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + ((ItrstAmt) * (-1)), 2)
                                NetValue = NetValue + (ItrstAmt)
                            ElseIf ReportFilters.Item(9) = "Automatic" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Round(ItrstAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Round(ItrstAmt) * -1), 2)
                                NetValue = NetValue + System.Math.Round(ItrstAmt)
                            ElseIf ReportFilters.Item(9) = "Always Lower" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Ceiling(ItrstAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Ceiling(ItrstAmt) * -1), 2)
                                NetValue = NetValue + (System.Math.Ceiling(ItrstAmt))
                            ElseIf ReportFilters.Item(9) = "Always Upper" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Floor(ItrstAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Floor(ItrstAmt) * -1), 2)
                                NetValue = NetValue + (System.Math.Floor(ItrstAmt))
                            End If
                        Else
                            Calc_Var(3) = ""
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + 0, 2)
                            Calc_Var(4) = ""
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + 0, 2)
                        End If
                        Dim lvwItms As New ListViewItem(Calc_Var)
                        ' Here the Tag carries the recordset's date value as it converts to text,
                        ' not the dd-MM-yyyy form used on the opening row.
                        lvwItms.Tag = "Rep5026" & ";" & ReportFilters.Item(0) & ";" & MRs.Fields("dated").Value & ";" & MRs.Fields("dated").Value & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                        MastList.Items.Add(lvwItms)
                    ElseIf ReportFilters.Item(6) = "Credit" Then
                        Calc_Var(0) = StockValuationReport.ConvertTo_Roman(MRs.Fields("dated").Value)
                        Calc_Var(1) = StockValuationReport.ConvertToAmountString(Opbalance, Label11)
                        Calc_Var(2) = DayVal
                        If ItrstAmt > 0 Then
                            If ReportFilters.Item(9) = "Not Reqd" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(ItrstAmt, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + ItrstAmt, 2)
                                NetValue = NetValue + ItrstAmt
                            ElseIf ReportFilters.Item(9) = "Automatic" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Round(ItrstAmt), 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + System.Math.Round(ItrstAmt), 2)
                                NetValue = NetValue + System.Math.Round(ItrstAmt)
                            ElseIf ReportFilters.Item(9) = "Always Upper" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Ceiling(ItrstAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount((Throw_Total_Footer(3) + System.Math.Ceiling(ItrstAmt)), 2)
                                NetValue = NetValue + (System.Math.Ceiling(ItrstAmt))
                            ElseIf ReportFilters.Item(9) = "Always Lower" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Floor(ItrstAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount((Throw_Total_Footer(3) + System.Math.Floor(ItrstAmt)), 2)
                                NetValue = NetValue + (System.Math.Floor(ItrstAmt))
                            End If


                        ElseIf ItrstAmt = 0 Then
                            Calc_Var(3) = ""
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + 0, 2)
                        End If
                        Dim lvwItms As New ListViewItem(Calc_Var)
                        lvwItms.Tag = "Rep5026" & ";" & ReportFilters.Item(0) & ";" & MRs.Fields("dated").Value & ";" & MRs.Fields("dated").Value & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                        MastList.Items.Add(lvwItms)
                    ElseIf ReportFilters.Item(6) = "Debit" Then

                        Calc_Var(0) = StockValuationReport.ConvertTo_Roman(MRs.Fields("dated").Value)
                        Calc_Var(1) = StockValuationReport.ConvertToAmountString(Opbalance, Label11)
                        Calc_Var(2) = DayVal


                        If ItrstAmt < 0 Then

                            If ReportFilters.Item(9) = "Not Reqd" Then
                                Calc_Var(3) = NumberToWords.FormatAmount((ItrstAmt) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + ((ItrstAmt) * (-1)), 2)
                                NetValue = NetValue + (ItrstAmt)
                            ElseIf ReportFilters.Item(9) = "Automatic" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Round(ItrstAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Round(ItrstAmt) * -1), 2)
                                NetValue = NetValue + System.Math.Round(ItrstAmt)
                            ElseIf ReportFilters.Item(9) = "Always Lower" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Ceiling(ItrstAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Ceiling(ItrstAmt) * -1), 2)
                                NetValue = NetValue + (System.Math.Ceiling(ItrstAmt))
                            ElseIf ReportFilters.Item(9) = "Always Upper" Then
                                Calc_Var(3) = NumberToWords.FormatAmount(System.Math.Floor(ItrstAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (System.Math.Floor(ItrstAmt) * -1), 2)
                                NetValue = NetValue + (System.Math.Floor(ItrstAmt))
                            End If

                        ElseIf ItrstAmt = 0 Then
                            Calc_Var(3) = ""
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + 0, 2)
                        End If
                        Dim lvwItms As New ListViewItem(Calc_Var)
                        lvwItms.Tag = "Rep5026" & ";" & ReportFilters.Item(0) & ";" & MRs.Fields("dated").Value & ";" & MRs.Fields("dated").Value & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                        MastList.Items.Add(lvwItms)
                    End If
                    '_____________________________________________________________________________________________
                    MRs.MoveNext()
                End While
            End If
            ' MRs is closed only after every date row has been added.
            MRs.Close()

            ' Writes the accumulated totals into the footer and takes back the array it returns,
            ' which replaces the caller's array through the ByRef parameter.
            Throw_Total_Footer = StockValuationReport.SetMasterFooter(MastList, Throw_Total_Footer)

            ' These are the same finish flags as the early path, so both ways out leave
            ' tmpentercnt and reportAbort set and the progress bar hidden.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint with the new rows and the hidden bar before control
            ' returns.
            Application.DoEvents()
        End If

    End Sub

End Class
