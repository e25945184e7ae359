' Builds an interest report in a ListView from account balances over a date range, using a yearly
' percentage rate on a 365-day basis with optional grace days. With scope "ONE", one account is
' split into periods that begin at each distinct entry date and end at the next entry date, or at
' To + 1. Each period produces one row, priced on the running balance at its start. For GROUP,
' ALL, SELECTED and CATEGORY, the same period calculation runs for each account, and each account
' gets one row with its summed interest. ReportFilters is read by position: scope (0), group (1),
' account or category name (2), From (3), To (4), rate in percent (5), side All/Credit/Debit (6),
' grace days (7), rounding mode (9) and the "Y" zero-row flag (10). Column totals build up as text
' in Throw_Total_Footer, the signed net goes to a footer label, and ReportReload with the shared
' ReportOptions flags decides whether a call rebuilds the list or returns at once.
Partial Public Class AccRepModule

    ''' <summary>
    ''' Fills MastList and the heading and footer labels from the filter list. ReportReload is
    ''' ByRef: the method sets it to True once it starts building, so a later call made while
    ''' RefreshReport is checked returns without rebuilding. Throw_Total_Footer is ByRef and holds
    ''' the running column totals as text, one slot per column index. Label11 is only passed through
    ''' to StockValuationReport.FFub when balances and the group net are formatted.
    ''' </summary>
    Public Sub loadInterestSummary_OLD(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        '''''For Interest Summary
        Dim ColumnList(-1) As String, lvi As ListViewItem, rsMast As ADODB.Recordset, SumInterest As Double = 0
        Dim rsBal As ADODB.Recordset, rsDateChk As ADODB.Recordset, rsDateDet As ADODB.Recordset
        Dim daysql As String, sqlstr As String, partyBal, TranDate, Days, NewInt, thisDate As Object, codList As String
        If RefreshReport.Checked = True And ReportReload = True Then StockValuationReport.ReportOptions.tmpentercnt = True : StockValuationReport.ReportOptions.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents() : GoTo 1

        ' This is set before any work, so a second call made while the refresh box stays ticked
        ' takes the early exit on the line above, even if this run ends through an abort.
        ReportReload = True
        LableHading.Text = "Interest Summary"

        ' Both the rows and the columns are removed because the column set depends on the scope
        ' and on the side filter, and each branch below adds its own columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' This runs before any total is added, so the Throw_Total_Footer slots filled below do not
        ' carry amounts from an earlier report.
        StockValuationReport.FlushHeadingsandFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Any scope value other than ONE, GROUP, ALL, SELECTED or CATEGORY matches neither branch,
        ' so the list is left empty with cleared headings and only the end-of-run flag reset
        ' happens.
        If ReportFilters(0) = "ONE" Then
            ' In "All" mode, index 3 is the debit column and index 4 is the credit column. In
            ' "Credit" and "Debit" modes only four columns exist, and index 3 holds the single
            ' interest column. The ColumnList slots and Throw_Total_Footer slots written below
            ' follow this layout.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Credit" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Debit" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ReDim ColumnList(9)
            ' This is called after the columns are added, so it has the columns of this report to
            ' work on.
            StockValuationReport.ListSizesOnList("InterestSummary", MastList)
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ' The From/To heading uses DatetoString when the company date type matches
            ' DateFormatTag, and a fixed dd-MM-yyyy pattern otherwise. The same choice is repeated
            ' for every date cell below.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then Lbl_Header3.Text = "From : " + DatetoString(ReportFilters(3)) + " To : " + DatetoString(ReportFilters(4)) Else Lbl_Header3.Text = "From : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            Lbl_Header4.Text = "Interest Rate : " & ReportFilters(5) & " %"
            ' The grace label is set only for a nonzero grace. With zero grace, Lbl_Header5 keeps
            ' whatever the flush call above left in it.
            If ReportFilters(7) <> 0 Then Lbl_Header5.Text = "Grace Days : " & ReportFilters(7)
            ' This is the signed net of all rows shown. Credit interest adds and debit interest
            ' subtracts, and the result decides whether the footer shows "(Credit)" or "(Debit)".
            SumInterest = 0
            ' Half-open range: entries dated on or after From and strictly before To. Entries on
            ' the To date itself get no row of their own; the last period runs to To + 1, as found
            ' below.
            sqlstr = "select dated from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "  " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and  dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
            ' Grouping by dated returns each entry date once, however many entries share it, so
            ' each date starts exactly one period.
            sqlstr = sqlstr + " group by dated order by dated "
            sqlstr = sqlstr + ""
            rsMast = New ADODB.Recordset
            ' Each row of this recordset is the start date of one interest period. The loop below
            ' runs two more queries per date: one finds the period end and one finds the balance.
            rsMast = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
            ' With no entries in the range, one row covers the whole period using the balance at
            ' the From date.
            If rsMast.RecordCount > 0 Then
                While Not rsMast.EOF
                    ' This finds the end of the period that starts at the current entry date. The
                    ' lookup stops before the To date, so an entry on or after To does not end the
                    ' period; the last period then runs to To + 1.
                    daysql = "select top 1 dated from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and dated > " & AppGlobals.MasterData.getLongDate(rsMast.Fields("dated").Value) & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False)
                    daysql = daysql + " group by dated order by dated "
                    rsDateDet = New ADODB.Recordset
                    rsDateDet = AppGlobals.QueryExecutor.RunSqlQueryReturn(daysql, 1)
                    ' Example: entry dates on days 5 and 12 of a month with To on day 30. For day
                    ' 5 the query returns day 12. For day 12 it finds nothing, so TranDate becomes
                    ' day 31 and the last period also counts the To date.
                    If rsDateDet.RecordCount > 0 Then
                        TranDate = rsDateDet.Fields("dated").Value
                    Else
                        TranDate = CDate(ReportFilters(4)).AddDays(1)
                    End If
                    sqlstr = " select sum(bal) as partybal from (select v12 as bal from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "   "
                    ' The balance is the account's v12 value plus the sum of v3 over every entry
                    ' up to and including the period's start date, so entries dated before From
                    ' also count. Example: v12 of 5000 and entries summing to -2000 give a balance
                    ' of 3000. The outer sum has no grouping, so the query yields a single row.
                    sqlstr = sqlstr & " union all select sum(v3) as bal from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and  dated <= " & AppGlobals.MasterData.getLongDate(rsMast.Fields("dated").Value) & " )  as v "
                    rsBal = New ADODB.Recordset
                    rsBal = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                    ''' For using the correct OPB ...
                    ProgressCounter = 1
                    While Not rsBal.EOF
                        ' An abort leaves through Exit Sub, so the flag reset and progress-bar
                        ' hiding at the end of the method do not run on this path.
                        If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub
                        PrgressBar.Value = (ProgressCounter / rsBal.RecordCount) * 100
                        ProgressCounter = ProgressCounter + 1
                        ' The cells are reset for each row. Blank slots stay empty in the
                        ' ListViewItem, so in "All" mode only the debit or the credit cell of a
                        ' row is filled.
                        ReDim ColumnList(4)
                        ColumnList(0) = ""
                        ColumnList(1) = ""
                        ColumnList(2) = ""
                        ColumnList(3) = ""
                        ColumnList(4) = ""
                        thisDate = rsMast.Fields("dated").Value
                        ' DateDiff with "d" counts calendar days from the period start to the next
                        ' period start, so the start day is counted and the end day is not.
                        ' Example: days 5 to 12 give 7.
                        Days = DateDiff("d", thisDate, TranDate)
                        ' The grace days are taken off every period, not once per report. A period
                        ' shorter than the grace gives negative Days. Example: 3 days with 5 grace
                        ' days gives -2, which flips the sign of NewInt and so moves the amount to
                        ' the other side.
                        Days = Days - ReportFilters(7)
                        NewInt = 0
                        ' Simple interest: balance x days x rate / 100 / 365. Example: a balance
                        ' of 10000 for 25 days at 12 gives 10000 x 25 x 0.12 / 365 = 82.19. A
                        ' positive balance gives positive interest, which goes to the credit side;
                        ' a negative balance gives debit interest.
                        NewInt = rsBal.Fields("partybal").Value * Days * (ReportFilters(5) / 100 / 365)
                        If ReportFilters(6) = "All" Then
                            ' With flag "Y", every period in "All" mode gets a row. A zero amount
                            ' is not greater than zero, so it falls into the debit branch and
                            ' shows as a zero in the debit column.
                            If ReportFilters(10) = "Y" Then
                                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(rsMast.Fields("dated").Value) Else ColumnList(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                                ColumnList(2) = Days
                                ' Positive interest goes to ColumnList(4), the credit column, and
                                ' its total goes to Throw_Total_Footer(4). The Else branch sends
                                ' negative or zero interest to index 3.
                                If NewInt > 0 Then
                                    If ReportFilters(9) = "Not Reqd" Then
                                        ' The cell uses the inventory price-decimal setting, while
                                        ' the footer total a line below is always formatted to 2
                                        ' places. The cell and the total can therefore show
                                        ' different precision for the same amount.
                                        ColumnList(4) = NumberToWords.FormatAmount(NewInt, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        ' A blank footer slot is treated as 0 before being added
                                        ' to. The slot is stored as formatted text and read back
                                        ' with CDbl, so the running total depends on FormatAmount
                                        ' producing text CDbl can parse.
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + NewInt, 2)
                                        SumInterest = SumInterest + NewInt
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ' "Automatic" uses Math.Round with no midpoint argument,
                                        ' which in .NET rounds halves to the nearest even number.
                                        ' Example: 82.5 becomes 82, and 83.5 becomes 84.
                                        ColumnList(4) = NumberToWords.FormatAmount(Math.Round(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Round(NewInt)), 2)
                                        SumInterest = SumInterest + Math.Round(NewInt)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ' For positive interest, "Always Upper" rounds up with
                                        ' Ceiling and "Always Lower" rounds down with Floor.
                                        ' Example: 82.19 gives 83 and 82 respectively.
                                        ColumnList(4) = NumberToWords.FormatAmount(Math.Ceiling(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Ceiling(NewInt)), 2)
                                        SumInterest = SumInterest + Math.Ceiling(NewInt)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ColumnList(4) = NumberToWords.FormatAmount(Math.Floor(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Floor(NewInt)), 2)
                                        SumInterest = SumInterest + Math.Floor(NewInt)
                                    End If
                                Else
                                    If ReportFilters(9) = "Not Reqd" Then
                                        ' Debit interest is negative, so it is multiplied by -1 to
                                        ' show and total as a positive amount. SumInterest still
                                        ' adds the signed value, so debits and credits offset each
                                        ' other in the net. Example: 50 credit and -30 debit give
                                        ' a net of 20 Credit.
                                        ColumnList(3) = NumberToWords.FormatAmount(NewInt * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (NewInt * -1), 2)
                                        SumInterest = SumInterest + NewInt
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Round(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Round(NewInt) * -1)), 2)
                                        SumInterest = SumInterest + Math.Round(NewInt)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ' For negative amounts the two functions swap roles, so
                                        ' each mode still rounds the displayed size as named.
                                        ' Example: NewInt of -98.63 gives Ceiling -98, shown as
                                        ' 98, under "Always Lower", and Floor -99, shown as 99,
                                        ' under "Always Upper".
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Ceiling(NewInt) * -1)), 2)
                                        SumInterest = SumInterest + Math.Ceiling(NewInt)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Floor(NewInt) * -1)), 2)
                                        SumInterest = SumInterest + Math.Floor(NewInt)
                                    End If
                                End If
                                ' Only rows that pass the side filter reach this point.
                                ' SumInterest and the footer total receive exactly the amounts
                                ' written into the row.
                                lvi = New ListViewItem(ColumnList)
                                ' The Tag is a semicolon-separated string that begins with
                                ' "Rep5026" and the account name. It repeats this row's start date
                                ' as both its From and its To, followed by a fixed run of option
                                ' values that the code receiving the Tag must read by position.
                                lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                lvi.Tag = lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                MastList.Items.Add(lvi)
                            Else
                                ' Without the "Y" flag, periods whose unrounded interest is
                                ' exactly zero get no row. This happens when the balance is zero
                                ' or when Days equals the grace. All other amounts follow the same
                                ' column rules as the branch above.
                                If NewInt <> 0 Then
                                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(rsMast.Fields("dated").Value) Else ColumnList(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                    ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                                    ColumnList(2) = Days
                                    If NewInt > 0 Then
                                        If ReportFilters(9) = "Not Reqd" Then
                                            ColumnList(4) = NumberToWords.FormatAmount(NewInt, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + NewInt, 2)
                                            SumInterest = SumInterest + NewInt
                                        ElseIf ReportFilters(9) = "Automatic" Then
                                            ColumnList(4) = NumberToWords.FormatAmount(Math.Round(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Round(NewInt)), 2)
                                            SumInterest = SumInterest + Math.Round(NewInt)
                                        ElseIf ReportFilters(9) = "Always Upper" Then
                                            ColumnList(4) = NumberToWords.FormatAmount(Math.Ceiling(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Ceiling(NewInt)), 2)
                                            SumInterest = SumInterest + Math.Ceiling(NewInt)
                                        ElseIf ReportFilters(9) = "Always Lower" Then
                                            ColumnList(4) = NumberToWords.FormatAmount(Math.Floor(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Floor(NewInt)), 2)
                                            SumInterest = SumInterest + Math.Floor(NewInt)
                                        End If
                                    Else
                                        If ReportFilters(9) = "Not Reqd" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(NewInt * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (NewInt * -1), 2)
                                            SumInterest = SumInterest + NewInt
                                        ElseIf ReportFilters(9) = "Automatic" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Round(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Round(NewInt) * -1)), 2)
                                            SumInterest = SumInterest + Math.Round(NewInt)
                                        ElseIf ReportFilters(9) = "Always Lower" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Ceiling(NewInt) * -1)), 2)
                                            SumInterest = SumInterest + Math.Ceiling(NewInt)
                                        ElseIf ReportFilters(9) = "Always Upper" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Floor(NewInt) * -1)), 2)
                                            SumInterest = SumInterest + Math.Floor(NewInt)
                                        End If
                                    End If
                                    lvi = New ListViewItem(ColumnList)
                                    lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                    lvi.Tag = lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                    MastList.Items.Add(lvi)
                                End If
                            End If
                        ElseIf ReportFilters(6) = "Credit" Then
                            If ReportFilters(10) = "Y" Then
                                ' Even with the "Y" flag, zero and negative periods are left out
                                ' in this mode, so the flag has no visible effect here.
                                If NewInt > 0 Then
                                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(rsMast.Fields("dated").Value) Else ColumnList(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                    ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                                    ColumnList(2) = Days
                                    If ReportFilters(9) = "Not Reqd" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(NewInt, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + NewInt, 2)
                                        SumInterest = SumInterest + NewInt
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Round(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Round(NewInt)), 2)
                                        SumInterest = SumInterest + Math.Round(NewInt)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Ceiling(NewInt)), 2)
                                        SumInterest = SumInterest + Math.Ceiling(NewInt)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Floor(NewInt)), 2)
                                        SumInterest = SumInterest + Math.Floor(NewInt)
                                    End If
                                    lvi = New ListViewItem(ColumnList)
                                    lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                    lvi.Tag = lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                    MastList.Items.Add(lvi)
                                End If
                            Else
                                ' The zero test is already covered by the greater-than-zero test
                                ' inside it, so this branch selects the same rows as the "Y"
                                ' branch above.
                                If NewInt <> 0 Then
                                    If NewInt > 0 Then
                                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(rsMast.Fields("dated").Value) Else ColumnList(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                        ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                                        ColumnList(2) = Days
                                        If ReportFilters(9) = "Not Reqd" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(NewInt, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + NewInt, 2)
                                            SumInterest = SumInterest + NewInt
                                        ElseIf ReportFilters(9) = "Automatic" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Round(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Round(NewInt)), 2)
                                            SumInterest = SumInterest + Math.Round(NewInt)
                                        ElseIf ReportFilters(9) = "Always Upper" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Ceiling(NewInt)), 2)
                                            SumInterest = SumInterest + Math.Ceiling(NewInt)
                                        ElseIf ReportFilters(9) = "Always Lower" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(NewInt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Floor(NewInt)), 2)
                                            SumInterest = SumInterest + Math.Floor(NewInt)
                                        End If
                                        lvi = New ListViewItem(ColumnList)
                                        lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                        lvi.Tag = lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                        MastList.Items.Add(lvi)
                                    End If
                                End If
                            End If
                        ElseIf ReportFilters(6) = "Debit" Then
                            If ReportFilters(10) = "Y" Then
                                ' A zero or positive amount never makes a row here, with or
                                ' without the "Y" flag.
                                If NewInt < 0 Then
                                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(rsMast.Fields("dated").Value) Else ColumnList(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                    ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                                    ColumnList(2) = Days
                                    If ReportFilters(9) = "Not Reqd" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(NewInt * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (NewInt * -1), 2)
                                        SumInterest = SumInterest + NewInt
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Round(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Round(NewInt) * -1)), 2)
                                        SumInterest = SumInterest + Math.Round(NewInt)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ' As in the "All" debit branch, Ceiling and Floor are
                                        ' swapped for negative amounts so that the shown size
                                        ' rounds as the mode name says. Example: -40.7 shows as 40
                                        ' under "Always Lower".
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Ceiling(NewInt) * -1)), 2)
                                        SumInterest = SumInterest + Math.Ceiling(NewInt)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Floor(NewInt) * -1)), 2)
                                        SumInterest = SumInterest + Math.Floor(NewInt)
                                    End If
                                    lvi = New ListViewItem(ColumnList)
                                    lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                    lvi.Tag = lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                    MastList.Items.Add(lvi)
                                End If
                            Else
                                If NewInt <> 0 Then
                                    If NewInt < 0 Then
                                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(rsMast.Fields("dated").Value) Else ColumnList(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                        ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                                        ColumnList(2) = Days
                                        If ReportFilters(9) = "Not Reqd" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(NewInt * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (NewInt * -1), 2)
                                            SumInterest = SumInterest + NewInt
                                        ElseIf ReportFilters(9) = "Automatic" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Round(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Round(NewInt) * -1)), 2)
                                            SumInterest = SumInterest + Math.Round(NewInt)
                                        ElseIf ReportFilters(9) = "Always Lower" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Ceiling(NewInt) * -1)), 2)
                                            SumInterest = SumInterest + Math.Ceiling(NewInt)
                                        ElseIf ReportFilters(9) = "Always Upper" Then
                                            ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(NewInt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Floor(NewInt) * -1)), 2)
                                            SumInterest = SumInterest + Math.Floor(NewInt)
                                        End If
                                        lvi = New ListViewItem(ColumnList)
                                        lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(rsMast.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                        lvi.Tag = lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                        MastList.Items.Add(lvi)
                                    End If
                                End If
                            End If
                        End If

                        ' The balance recordset has one row, so this ends the inner loop. The
                        ' outer loop then moves on to the next period start date.
                        rsBal.MoveNext()
                    End While
                    rsMast.MoveNext()

                End While

                ' A negative net means debit interest outweighed credit interest. Its size is
                ' shown with "(Debit)"; a zero net shows as Credit.
                If SumInterest < 0 Then Lbl_Footer3.Text = "Nett. Interest : " + NumberToWords.FormatAmount((SumInterest * (-1)), 2) + " (Debit)" Else Lbl_Footer3.Text = "Nett. Interest : " + NumberToWords.FormatAmount(SumInterest, 2) + " (Credit)"
            Else
                ' The opening balance v12 is added to all entries dated before From, as in the
                ' per-date path above.
                sqlstr = " select sum(bal) as partybal from (select v12 as bal from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "   "
                ' Here the balance stops strictly before From, giving the balance the account
                ' carries into the range. The per-date path above uses entries up to and including
                ' each start date.
                sqlstr = sqlstr & " union all select sum(v3) as bal from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and  dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " )  as v "
                rsBal = New ADODB.Recordset
                rsBal = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                ' The single aggregated row makes this loop run once, so the no-entry path adds at
                ' most one row.
                ProgressCounter = 1
                While Not rsBal.EOF
                    If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub
                    PrgressBar.Value = (ProgressCounter / rsBal.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1
                    ReDim ColumnList(4)
                    ColumnList(0) = ""
                    ColumnList(1) = ""
                    ColumnList(2) = ""
                    ColumnList(3) = ""
                    ColumnList(4) = ""

                    ' The whole range is counted inclusively. Example: From on day 1 and To on day
                    ' 30 give 30 days; with 5 grace days the count becomes 25.
                    Days = (DateDiff("d", ReportFilters(3), ReportFilters(4)) + 1)
                    Days = Days - ReportFilters(7)
                    ' Despite its name, partyBal holds the interest for the whole range here, not
                    ' a balance. The balance shown in column 1 is read directly from the
                    ' recordset.
                    partyBal = (rsBal.Fields("partybal").Value * Days * (ReportFilters(5) / 100 / 365))

                    ' All three side modes show the From date as the row's date, because the
                    ' single period starts there.
                    If ReportFilters(6) = "All" Then
                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(ReportFilters(3)) Else ColumnList(0) = Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
                        ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                        ColumnList(2) = Days
                        If partyBal > 0 Then
                            If ReportFilters(9) = "Not Reqd" Then
                                ColumnList(4) = NumberToWords.FormatAmount(partyBal, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + partyBal, 2)
                                SumInterest = SumInterest + partyBal
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ColumnList(4) = NumberToWords.FormatAmount(Math.Round(partyBal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Round(partyBal)), 2)
                                SumInterest = SumInterest + Math.Round(partyBal)
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ColumnList(4) = NumberToWords.FormatAmount(Math.Ceiling(partyBal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Ceiling(partyBal)), 2)
                                SumInterest = SumInterest + Math.Ceiling(partyBal)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ColumnList(4) = NumberToWords.FormatAmount(Math.Floor(partyBal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(4)) + Math.Floor(partyBal)), 2)
                                SumInterest = SumInterest + Math.Floor(partyBal)
                            End If
                        Else
                            ' Zero interest in "All" mode lands in this debit branch and adds a
                            ' zero row. Unlike the per-date path, this path never checks the "Y"
                            ' flag.
                            If ReportFilters(9) = "Not Reqd" Then
                                ColumnList(3) = NumberToWords.FormatAmount(partyBal * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (partyBal * (-1)), 2)
                                SumInterest = SumInterest + partyBal
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ' Here the sign is flipped before rounding. Round is symmetric
                                ' about zero, so Round(-x) equals -Round(x) and the result matches
                                ' the per-date path.
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Round(partyBal * (-1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + Math.Round(partyBal * (-1)), 2)
                                SumInterest = SumInterest + Math.Round(partyBal)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(partyBal) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + Math.Ceiling(partyBal) * (-1), 2)
                                SumInterest = SumInterest + Math.Ceiling(partyBal)
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(partyBal) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + Math.Floor(partyBal) * (-1), 2)
                                SumInterest = SumInterest + Math.Floor(partyBal)
                            End If
                        End If
                        ' Rows from the no-entry path get no Tag, unlike the per-date rows, so any
                        ' code that reads Tag on a selected row receives Nothing for them.
                        lvi = New ListViewItem(ColumnList)
                        MastList.Items.Add(lvi)
                    ElseIf ReportFilters(6) = "Credit" Then
                        If partyBal > 0 Then
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(ReportFilters(3)) Else ColumnList(0) = Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
                            ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                            ColumnList(2) = Days
                            If ReportFilters(9) = "Not Reqd" Then
                                ColumnList(3) = NumberToWords.FormatAmount(partyBal, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + partyBal, 2)
                                SumInterest = SumInterest + partyBal
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Round(partyBal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Round(partyBal)), 2)
                                SumInterest = SumInterest + Math.Round(partyBal)
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(partyBal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Ceiling(partyBal)), 2)
                                SumInterest = SumInterest + Math.Ceiling(partyBal)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(partyBal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + Math.Floor(partyBal)), 2)
                                SumInterest = SumInterest + Math.Floor(partyBal)
                            End If
                            lvi = New ListViewItem(ColumnList)
                            MastList.Items.Add(lvi)
                        End If
                    ElseIf ReportFilters(6) = "Debit" Then
                        ' Only a negative result makes a row in Debit mode, and its size is shown
                        ' after the sign flip.
                        If partyBal < 0 Then
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then ColumnList(0) = DatetoString(ReportFilters(3)) Else ColumnList(0) = Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
                            ColumnList(1) = StockValuationReport.FFub(rsBal.Fields("partybal").Value, Label11)
                            ColumnList(2) = Days
                            If ReportFilters(9) = "Not Reqd" Then
                                ColumnList(3) = NumberToWords.FormatAmount(partyBal * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (partyBal * (-1)), 2)
                                SumInterest = SumInterest + partyBal
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Round(partyBal) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Round(partyBal) * (-1))), 2)
                                SumInterest = SumInterest + Math.Round(partyBal)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Ceiling(partyBal) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Ceiling(partyBal) * (-1))), 2)
                                SumInterest = SumInterest + Math.Ceiling(partyBal)
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ColumnList(3) = NumberToWords.FormatAmount(Math.Floor(partyBal) * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(3)) + (Math.Floor(partyBal) * (-1))), 2)
                                SumInterest = SumInterest + Math.Floor(partyBal)
                            End If
                            lvi = New ListViewItem(ColumnList)
                            MastList.Items.Add(lvi)
                        End If
                    End If

                    rsBal.MoveNext()
                End While
                ' This uses the same sign rule and two-decimal format as the per-date path, so a
                ' single-account report ends on Lbl_Footer3 in both cases.
                If SumInterest < 0 Then Lbl_Footer3.Text = "Nett. Interest : " + NumberToWords.FormatAmount((SumInterest * (-1)), 2) + " (Debit)" Else Lbl_Footer3.Text = "Nett. Interest : " + NumberToWords.FormatAmount(SumInterest, 2) + " (Credit)"
            End If

            '''For Group , Selected, All Accounts...
        ElseIf ReportFilters(0) = "GROUP" Or ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
            ' codList is used only in the GROUP query. It stays empty for the other scopes.
            codList = ""
            If ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
                ' The string returned here is placed directly before " -1)" in the query below, so
                ' it must be a list of codes that each end with a comma. An empty list leaves "in
                ' ( -1)", which still parses.
                codList = StockValuationReport.ClientHierarchyForGroup(ReportFilters(1), False)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name : All Accounts "
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name : Selected Accounts "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' For CATEGORY, index 2 holds the category name rather than an account name.
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If

            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then Lbl_Header3.Text = "From : " + DatetoString(ReportFilters(3)) + " To : " + DatetoString(ReportFilters(4)) Else Lbl_Header3.Text = "From : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            Lbl_Header4.Text = "Interest Rate : " & ReportFilters(5) & " %"
            If ReportFilters(7) <> 0 Then Lbl_Header5.Text = "Grace Days : " & ReportFilters(7)
            ' In the per-account layout, index 1 is the debit column and index 2 is the credit
            ' column in "All" mode. In "Credit" and "Debit" modes, index 1 is the only interest
            ' column.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Account Name", 350, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Credit" Then
                MastList.Columns.Add("Account Name", 350, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Debit" Then
                MastList.Columns.Add("Account Name", 350, HorizontalAlignment.Right)
                MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ReDim ColumnList(9)
            StockValuationReport.ListSizesOnList("InterestSummary", MastList)
            sqlstr = ""
            If ReportFilters(0) = "GROUP" Then
                ' mastertype=2 limits every scope to the same kind of master row, and sorting by
                ' name fixes the row order of the report.
                sqlstr = "Select code,name from master1 where mastertype=2 and parentgrp in (" + codList + " -1) order by name"
            ElseIf ReportFilters(0) = "ALL" Then
                sqlstr = "Select code,name from master1 where mastertype=2 order by name"
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' TempSelectedAccount is pasted into the IN list as it is, so it must already be a
                ' comma-separated list of codes. An empty value leaves "in ()".
                sqlstr = "Select code,name from master1 where mastertype=2 and code in (" + StockValuationReport.ReportOptions.TempSelectedAccount + ") order by name"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' The category name is turned into its code, and the accounts are chosen through
                ' the mastercategory link table.
                sqlstr = "Select code,name from master1 where mastertype=2 and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") order by name"
            End If
            rsMast = New ADODB.Recordset
            rsMast = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
            SumInterest = 0
            ' Here the progress bar advances once per account, out of the account count, unlike
            ' the single-account path where it advances per date.
            ProgressCounter = 1
            While Not rsMast.EOF
                ' As in the single-account path, an abort leaves at once and skips the cleanup at
                ' the end of the method.
                If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub
                PrgressBar.Value = (ProgressCounter / rsMast.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                ReDim ColumnList(4)
                ColumnList(0) = ""
                ColumnList(1) = ""
                ColumnList(2) = ""
                ColumnList(3) = ""
                ColumnList(4) = ""
                ' A local Dim with an initializer inside a loop runs again on each pass, so every
                ' account's sum starts at zero.
                Dim NewIntSum As Double = 0
                ' This is the same half-open date range as the single-account query, now keyed by
                ' the current account's code.
                daysql = "select dated from tran2 where mastercode1=" & rsMast.Fields("code").Value & "  " & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and  dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
                daysql = daysql + " group by dated order by dated "
                rsDateChk = New ADODB.Recordset
                rsDateChk = AppGlobals.QueryExecutor.RunSqlQueryReturn(daysql, 1)
                If rsDateChk.RecordCount > 0 Then
                    While Not rsDateChk.EOF
                        '''''GOES INTO TRAN2'S BALANCES....THIS IS THE CHECK OF WHETHER TRAN2 HAS ENTRIES OR NOT....
                        Dim rsDetails As ADODB.Recordset
                        ' This finds the period end in the same way as the single-account path:
                        ' the next entry date before To, or To + 1 when there is none.
                        daysql = "select top 1 dated from tran2 where mastercode1=" & rsMast.Fields("code").Value & " and dated > " & AppGlobals.MasterData.getLongDate(rsDateChk.Fields("dated").Value) & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " group by dated order by dated "
                        rsDetails = New ADODB.Recordset
                        rsDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn(daysql, 1)
                        If rsDetails.RecordCount > 0 Then
                            TranDate = rsDetails.Fields("dated").Value
                        Else
                            TranDate = CDate(ReportFilters(4)).AddDays(1)
                        End If
                        sqlstr = " select sum(bal) as partybal from (select v12 as bal from master1 where code=" & rsMast.Fields("code").Value & "   "
                        ' The balance at each period start is the account's v12 value plus all its
                        ' v3 entries up to and including that date.
                        sqlstr = sqlstr + " union all select sum(v3) as bal from tran2 where mastercode1=" & rsMast.Fields("code").Value & " and  dated <= " & AppGlobals.MasterData.getLongDate(rsDateChk.Fields("dated").Value) & " ) as v  "
                        rsBal = New ADODB.Recordset
                        rsBal = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                        While Not rsBal.EOF
                            ''''FOR EACH BALANCE CHANGE...
                            Days = 0
                            thisDate = rsDateChk.Fields("dated").Value
                            ' thisDate and TranDate hold date values here, so DateDiff reads
                            ' them without parsing text.
                            Days = DateDiff("d", thisDate, TranDate)
                            ' Grace days are subtracted from every period here as well, so an
                            ' account with many short periods can end up with negative day counts.
                            Days = Days - ReportFilters(7)
                            NewInt = 0
                            NewInt = rsBal.Fields("partybal").Value * Days * (ReportFilters(5) / 100 / 365)
                            ' Rounding is applied to each period before summing. Example: two
                            ' periods of 10.4 under "Automatic" give 10 + 10 = 20, not Round(20.8)
                            ' = 21. "Not Reqd" keeps full precision.
                            If ReportFilters(9) = "Not Reqd" Then
                                NewIntSum = NewIntSum + NewInt
                            ElseIf ReportFilters(9) = "Automatic" Then
                                NewIntSum = NewIntSum + Math.Round(NewInt)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ' Under "Always Lower", the IIf picks Floor for positive and
                                ' Ceiling for negative amounts, so each period moves toward zero.
                                ' Under "Always Upper" each period moves away from zero.
                                NewIntSum = NewIntSum + IIf(NewInt > 0, Math.Floor(NewInt), Math.Ceiling(NewInt))
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                NewIntSum = NewIntSum + IIf(NewInt > 0, Math.Ceiling(NewInt), Math.Floor(NewInt))
                            End If
                            ' The single balance row is consumed here. The next rsDateChk row then
                            ' starts the next period.
                            rsBal.MoveNext()
                        End While
                        rsDateChk.MoveNext()
                    End While
                Else
                    ''''CASE WITH NO TRAN...
                    sqlstr = " select sum(bal) as partybal from (select v12 as bal from master1 where code=" & rsMast.Fields("code").Value & "   "
                    ' For accounts with no entries in the range, the balance is taken strictly
                    ' before From, the same as the single-account no-entry path.
                    sqlstr = sqlstr + " union all select sum(v3) as bal from tran2 where mastercode1=" & rsMast.Fields("code").Value & " and  dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " ) as v  "
                    rsBal = New ADODB.Recordset
                    rsBal = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                    While Not rsBal.EOF

                        ' With no entries in the range, the account earns interest on its balance
                        ' at From for the whole inclusive period, as in the single-account
                        ' path.
                        Days = (DateDiff("d", ReportFilters(3), ReportFilters(4)) + 1)
                        Days = Days - ReportFilters(7)
                        ' As in the single-account path, partyBal holds the interest amount for
                        ' the whole inclusive range.
                        partyBal = (rsBal.Fields("partybal").Value * Days * (ReportFilters(5) / 100 / 365))
                        If ReportFilters(9) = "Not Reqd" Then
                            NewIntSum = NewIntSum + partyBal
                        ElseIf ReportFilters(9) = "Automatic" Then
                            NewIntSum = NewIntSum + Math.Round(partyBal)
                        ElseIf ReportFilters(9) = "Always Lower" Then
                            ' This uses the same toward-zero and away-from-zero rules as the
                            ' per-period rounding above, applied to the single whole-range amount.
                            NewIntSum = NewIntSum + IIf(partyBal > 0, Math.Floor(partyBal), Math.Ceiling(partyBal))
                        ElseIf ReportFilters(9) = "Always Upper" Then
                            NewIntSum = NewIntSum + IIf(partyBal > 0, Math.Ceiling(partyBal), Math.Floor(partyBal))
                        End If
                        rsBal.MoveNext()
                    End While
                End If

                ' At this point NewIntSum holds the account's total interest, with per-period
                ' rounding already applied for every mode except "Not Reqd". The branches below
                ' only decide the column, the footer slot and whether a row is shown.
                If ReportFilters(6) = "All" Then
                    ' With "Y", every account gets a row. A zero sum falls into the Else branch
                    ' and shows as a zero debit.
                    If ReportFilters(10) = "Y" Then
                        ColumnList(0) = rsMast.Fields("name").Value
                        If NewIntSum > 0 Then
                            If ReportFilters(9) = "Not Reqd" Then
                                ' Per-account amounts always use 2 decimals, unlike the
                                ' single-account cells, which follow the inventory price-decimal
                                ' setting.
                                ColumnList(2) = NumberToWords.FormatAmount(NewIntSum, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(NewIntSum), 2)
                                SumInterest = SumInterest + NewIntSum
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ColumnList(2) = NumberToWords.FormatAmount(Math.Round(NewIntSum), 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(2)) + CDbl(Math.Round(NewIntSum))), 2)
                                SumInterest = SumInterest + Math.Round(NewIntSum)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ' For the three rounding modes, NewIntSum is already a sum of
                                ' whole numbers, so Ceiling, Floor and Round here leave it
                                ' unchanged. Only "Not Reqd" keeps fractions.
                                ColumnList(2) = NumberToWords.FormatAmount(Math.Ceiling(NewIntSum), 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(2)) + CDbl(Math.Ceiling(NewIntSum))), 2)
                                SumInterest = SumInterest + Math.Ceiling(NewIntSum)
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ColumnList(2) = NumberToWords.FormatAmount(Math.Floor(NewIntSum), 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(2)) + CDbl(Math.Floor(NewIntSum))), 2)
                                SumInterest = SumInterest + Math.Floor(NewIntSum)
                            End If
                        Else
                            If ReportFilters(9) = "Not Reqd" Then
                                ' The negative sum is flipped to show as a positive debit, and
                                ' SumInterest keeps the signed value.
                                ColumnList(1) = NumberToWords.FormatAmount(NewIntSum * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + (NewIntSum * (-1)), 2)
                                SumInterest = SumInterest + NewIntSum
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Round(NewIntSum * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + Math.Round(NewIntSum * (-1)), 2)
                                SumInterest = SumInterest + Math.Round(NewIntSum)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Ceiling(NewIntSum * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + Math.Ceiling(NewIntSum * (-1)), 2)
                                SumInterest = SumInterest + Math.Ceiling(NewIntSum)
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Floor(NewIntSum * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + Math.Floor(NewIntSum * (-1)), 2)
                                SumInterest = SumInterest + Math.Floor(NewIntSum)
                            End If
                        End If
                        lvi = New ListViewItem(ColumnList)
                        ' The per-account Tag holds the report name, "ONE" and the account name,
                        ' followed by every filter from index 3 onward, each ending with ";".
                        ' Filter index 1 is not carried over.
                        lvi.Tag = "InterestSummary" & ";" & "ONE" & ";" & rsMast.Fields("name").Value & ";"
                        ' ReportFilters.Count - 1 is the last index, so the Tag contains every
                        ' remaining filter however many the caller passed.
                        For stpis As Integer = 3 To ReportFilters.Count - 1
                            lvi.Tag = lvi.Tag & ReportFilters(stpis) & ";"
                        Next
                        MastList.Items.Add(lvi)
                    Else
                        ' Without "Y", only accounts with a nonzero total get a row. An account
                        ' whose periods cancel out is left off.
                        If NewIntSum <> 0 Then
                            ColumnList(0) = rsMast.Fields("name").Value
                            If NewIntSum > 0 Then
                                If ReportFilters(9) = "Not Reqd" Then
                                    ColumnList(2) = NumberToWords.FormatAmount(NewIntSum, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + NewIntSum, 2)
                                    SumInterest = SumInterest + NewIntSum
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ColumnList(2) = NumberToWords.FormatAmount(Math.Round(NewIntSum), 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(2)) + Math.Round(NewIntSum)), 2)
                                    SumInterest = SumInterest + Math.Round(NewIntSum)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ColumnList(2) = NumberToWords.FormatAmount(Math.Ceiling(NewIntSum), 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(2)) + Math.Ceiling(NewIntSum)), 2)
                                    SumInterest = SumInterest + Math.Ceiling(NewIntSum)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ColumnList(2) = NumberToWords.FormatAmount(Math.Floor(NewIntSum), 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(2)) + Math.Floor(NewIntSum)), 2)
                                    SumInterest = SumInterest + Math.Floor(NewIntSum)
                                End If
                            Else
                                If ReportFilters(9) = "Not Reqd" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(NewIntSum * (-1), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + (NewIntSum * (-1)), 2)
                                    SumInterest = SumInterest + NewIntSum
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Round(NewIntSum * (-1)), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + Math.Round(NewIntSum * (-1)), 2)
                                    SumInterest = SumInterest + Math.Round(NewIntSum)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Ceiling(NewIntSum * (-1)), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + Math.Ceiling(NewIntSum * (-1)), 2)
                                    SumInterest = SumInterest + Math.Ceiling(NewIntSum)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Floor(NewIntSum * (-1)), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + Math.Floor(NewIntSum * (-1)), 2)
                                    SumInterest = SumInterest + Math.Floor(NewIntSum)
                                End If
                            End If
                            lvi = New ListViewItem(ColumnList)
                            lvi.Tag = "InterestSummary" & ";" & "ONE" & ";" & rsMast.Fields("name").Value & ";"
                            For stpis As Integer = 3 To ReportFilters.Count - 1
                                lvi.Tag = lvi.Tag & ReportFilters(stpis) & ";"
                            Next
                            MastList.Items.Add(lvi)
                        End If
                    End If
                ElseIf ReportFilters(6) = "Credit" Then
                    ' In "Credit" mode an account is listed only when its summed interest is
                    ' positive. Accounts with a negative total add nothing to the footer or the
                    ' net.
                    If ReportFilters(10) = "Y" Then
                        If NewIntSum > 0 Then
                            ColumnList(0) = rsMast.Fields("name").Value
                            If ReportFilters(9) = "Not Reqd" Then
                                ColumnList(1) = NumberToWords.FormatAmount(NewIntSum, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + NewIntSum, 2)
                                SumInterest = SumInterest + NewIntSum
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Round(NewIntSum), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + Math.Round(NewIntSum)), 2)
                                SumInterest = SumInterest + Math.Round(NewIntSum)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Ceiling(NewIntSum), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + Math.Ceiling(NewIntSum)), 2)
                                SumInterest = SumInterest + Math.Ceiling(NewIntSum)
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Floor(NewIntSum), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + Math.Floor(NewIntSum)), 2)
                                SumInterest = SumInterest + Math.Floor(NewIntSum)
                            End If
                            lvi = New ListViewItem(ColumnList)
                            lvi.Tag = "InterestSummary" & ";" & "ONE" & ";" & rsMast.Fields("name").Value & ";"
                            For stpis As Integer = 3 To ReportFilters.Count - 1
                                lvi.Tag = lvi.Tag & ReportFilters(stpis) & ";"
                            Next
                            MastList.Items.Add(lvi)
                        End If
                    Else
                        ' The zero test adds nothing beyond the greater-than-zero test inside it,
                        ' so this selects the same accounts as the "Y" branch above.
                        If NewIntSum <> 0 Then
                            If NewIntSum > 0 Then
                                ColumnList(0) = rsMast.Fields("name").Value
                                If ReportFilters(9) = "Not Reqd" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(NewIntSum, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + NewIntSum, 2)
                                    SumInterest = SumInterest + NewIntSum
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Round(NewIntSum), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + Math.Round(NewIntSum)), 2)
                                    SumInterest = SumInterest + Math.Round(NewIntSum)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Ceiling(NewIntSum), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + Math.Ceiling(NewIntSum)), 2)
                                    SumInterest = SumInterest + Math.Ceiling(NewIntSum)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Floor(NewIntSum), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + Math.Floor(NewIntSum)), 2)
                                    SumInterest = SumInterest + Math.Floor(NewIntSum)
                                End If
                                lvi = New ListViewItem(ColumnList)
                                lvi.Tag = "InterestSummary" & ";" & "ONE" & ";" & rsMast.Fields("name").Value & ";"
                                For stpis As Integer = 3 To ReportFilters.Count - 1
                                    lvi.Tag = lvi.Tag & ReportFilters(stpis) & ";"
                                Next
                                MastList.Items.Add(lvi)
                            End If
                        End If
                    End If
                ElseIf ReportFilters(6) = "Debit" Then
                    ' In "Debit" mode an account is listed only when its summed interest is
                    ' negative, and the amount is shown as a positive debit.
                    If ReportFilters(10) = "Y" Then
                        If NewIntSum < 0 Then
                            ColumnList(0) = rsMast.Fields("name").Value
                            If ReportFilters(9) = "Not Reqd" Then
                                ColumnList(1) = NumberToWords.FormatAmount(NewIntSum * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + (NewIntSum * (-1)), 2)
                                SumInterest = SumInterest + NewIntSum
                            ElseIf ReportFilters(9) = "Automatic" Then
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Round(NewIntSum) * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + (Math.Round(NewIntSum) * (-1))), 2)
                                SumInterest = SumInterest + Math.Round(NewIntSum)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                ' For negative sums the rounding functions are swapped as in the
                                ' single-account debit branches. Because the sum is already whole
                                ' for these modes, the result equals the sum.
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Ceiling(NewIntSum) * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + (Math.Ceiling(NewIntSum) * (-1))), 2)
                                SumInterest = SumInterest + Math.Ceiling(NewIntSum)
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                ColumnList(1) = NumberToWords.FormatAmount(Math.Floor(NewIntSum) * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + (Math.Floor(NewIntSum) * (-1))), 2)
                                SumInterest = SumInterest + Math.Floor(NewIntSum)
                            End If
                            lvi = New ListViewItem(ColumnList)
                            lvi.Tag = "InterestSummary" & ";" & "ONE" & ";" & rsMast.Fields("name").Value & ";"
                            For stpis As Integer = 3 To ReportFilters.Count - 1
                                lvi.Tag = lvi.Tag & ReportFilters(stpis) & ";"
                            Next
                            MastList.Items.Add(lvi)
                        End If
                    Else
                        If NewIntSum <> 0 Then
                            If NewIntSum < 0 Then
                                ColumnList(0) = rsMast.Fields("name").Value
                                If ReportFilters(9) = "Not Reqd" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(NewIntSum * (-1), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + (NewIntSum * (-1)), 2)
                                    SumInterest = SumInterest + NewIntSum
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Round(NewIntSum) * (-1), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + (Math.Round(NewIntSum) * (-1))), 2)
                                    SumInterest = SumInterest + Math.Round(NewIntSum)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Ceiling(NewIntSum) * (-1), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + (Math.Ceiling(NewIntSum) * (-1))), 2)
                                    SumInterest = SumInterest + Math.Ceiling(NewIntSum)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ColumnList(1) = NumberToWords.FormatAmount(Math.Floor(NewIntSum) * (-1), 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(1)) + (Math.Floor(NewIntSum) * (-1))), 2)
                                    SumInterest = SumInterest + Math.Floor(NewIntSum)
                                End If
                                lvi = New ListViewItem(ColumnList)
                                lvi.Tag = "InterestSummary" & ";" & "ONE" & ";" & rsMast.Fields("name").Value & ";"
                                For stpis As Integer = 3 To ReportFilters.Count - 1
                                    lvi.Tag = lvi.Tag & ReportFilters(stpis) & ";"
                                Next
                                MastList.Items.Add(lvi)
                            End If
                        End If
                    End If
                End If
                ' The account row advances only after its row decision is made, so each account is
                ' evaluated once.
                rsMast.MoveNext()
            End While
            ' The net for the multi-account scopes goes to Lbl_Footer4 through FFub, while the
            ' single-account scope uses Lbl_Footer3 with an explicit Debit/Credit suffix.
            Lbl_Footer4.Text = "Nett. Interest : " + StockValuationReport.FFub(SumInterest, Label11)
        End If
        ' Both flags are left True after a full run. Any later run therefore exits at its first
        ' abort check unless reportAbort has been set back to False before the call.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form process pending messages, so the hidden progress bar and the
        ' filled list are redrawn before control returns.
        System.Windows.Forms.Application.DoEvents()
1:
    End Sub

End Class
