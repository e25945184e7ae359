' Builds a quarterly sales table for every account under one account group, one ListView row per
' account, with optional quantity columns and running footer totals. It first reads the group's
' accounts. For each account it runs a month-grouped sum over Tran2 joined to Tran1 for the twelve
' months starting at the books' start date. It then folds those months into four quarters and a
' year total and writes one row. Column totals build up in the caller's Throw_Total_Footer array,
' whose indices match the column indices. Progress and cancellation run through the progress bar,
' Application.DoEvents and AppGlobals.reportAbort; a call made while ReportReload is already set
' and the refresh box is ticked only raises the abort flag.
Imports ADODB
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: (0) the account group name, (1) a "Y"/"N" machine filter
    ''' flag, (2) the machine name, (3) "Y" to list accounts with no sales, and (4) "Y" to add
    ''' quantity columns. Throw_Total_Footer is written at indices 1 to 10 when quantities are shown
    ''' and 1 to 5 otherwise, so it must be at least that long. ReportReload is flipped to True by
    ''' this call, which changes how the next call behaves.
    ''' </summary>
    Public Sub LoadonclickPartywiseGrpQtrSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' This value only decides whether the month column gets an alias in the SQL below. Result
        ' rows are read by position through Fields(0), so both spellings feed the same matching
        ' code.
        Dim Acc_Business As String = DatabaseHandles.ActiveModel
        Dim ReportRowIndex As Long
        ' The row loop calls Application.DoEvents, so UI events can run while a load is in
        ' progress. If this method is entered again that way, with the refresh box ticked and
        ' ReportReload already True, this branch only sets the abort flag. The running loop then
        ' sees reportAbort and stops at its next account.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any slow work starts, so a re-entrant call made during the loop takes the
            ' abort branch above.
            ReportReload = True
            LableHading.Text = "Party wise Sale Analysis"
            ' Items and columns are both cleared, because the column set differs between the
            ' quantity and amount-only layouts.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Reprint_Headings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim qtr(12) As Object
            Dim Qtrt(12) As Object
            ' mdt is the first day of the books year. It is the lower bound of the sales query and
            ' the start of the month list.
            Dim mdt As DateTime = AppGlobals.Comp_BooksFrom
            ' Qtrt(0..11) holds the month numbers of the twelve consecutive months from the books
            ' start, in order. For books from 1 April, Qtrt is 4,5,6,7,8,9,10,11,12,1,2,3. Quarter
            ' 1 is then Qtrt(0..2), April to June, and quarter 4 is Qtrt(9..11), January to March.
            ' The twelve entries are always distinct, so each month number maps to exactly one
            ' quarter.
            For i1 As Integer = 0 To 11
                Qtrt(i1) = Month(DateAdd(DateInterval.Month, i1, mdt))
            Next
            ' Column 0 is the account name. With quantities on, the columns are Q1 qty/amt (1,2),
            ' Q2 (3,4), Q3 (5,6), Q4 (7,8), then Total Qty (9) and Total Amt (10). With quantities
            ' off, the columns are Q1 to Q4 amounts (1 to 4) and Total Amt (5). MasterData and
            ' Throw_Total_Footer use the same indices.
            MastList.Columns.Add("Account Group Name", 180, HorizontalAlignment.Left)
            ' Each quarter adds a quantity and an amount column when ReportFilters(4) is "Y", and
            ' only an amount column otherwise. The four blocks below repeat this for quarters 1 to
            ' 4.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Qtr1 Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Qtr1 Amt.", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Qtr2 Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Qtr2 Amt.", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Qtr3 Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Qtr3 Amt.", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Qtr4 Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Qtr4 Amt.", 120, HorizontalAlignment.Right)
            End If

            ' The total quantity column exists only in the quantity layout. The total amount
            ' column is always last.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call ProcessExceptionReport("onclickPartywiseGrpQtrSaleAnalysis", MastList)
            ' Holds one row's cell texts. A ListViewItem built from the whole array gets a subitem
            ' for every element, but only the elements that have a column are displayed.
            Dim MasterData(100) As String
            Dim Link_Warehouse_Code_Query As String
            ' The headings are reset again here, so the header texts assigned just below are
            ' written after the reset.
            Reprint_Headings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Account Group Name : " & ReportFilters(0)
            ' The third header line is fixed, because this report always splits the year into
            ' quarters.
            Lbl_Header3.Text = "Quaterly"
            ' The machine name appears in the header only when the flag is exactly "Y". The query
            ' below adds the machine filter for any value other than "N".
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
            End If
            Dim MastItem As ListViewItem
            ' netqtnty and netamt hold the year totals for the current account. The numbered pairs
            ' hold quarters 1 to 4. All of them are zeroed at the start of every account.
            Dim netqtnty, netamt As Double
            Dim netqtnty1, Nettmonthamt1 As Double
            Dim netqtnty2, Nettmonthamt2 As Double
            Dim netqtnty3, Nettmonthamt3 As Double
            Dim netqtnty4, Nettmonthamt4 As Double
            Dim LimitRows As Long = 999999999999999999
            ' Fetches the accounts (mastertype 2) whose parent is the chosen group, ordered by
            ' name, so rows appear alphabetically. The group name is turned into its code through
            ' MasterName2Code before it is put in the SQL.
            Link_Warehouse_Code_Query = "select code,name from master1 where parentgrp = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 1, 0) & " and mastertype=2 order by name "
            Dim TmpRecordset As ADODB.Recordset
            TmpRecordset = New ADODB.Recordset
            TmpRecordset = QueryExecutor.RunSqlQueryReturn(Link_Warehouse_Code_Query, 1)
            ' The counter starts at 1 so that the first account already shows progress and the
            ' last one reaches 100.
            ReportRowIndex = 1
            Do While TmpRecordset.EOF = False
                Application.DoEvents()
                ' Checked once per account, after DoEvents has let any pending click run. On
                ' abort, the rows added so far stay in the list and the recordset is still closed
                ' after the loop.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Percentage of accounts reached so far. For the 3rd of 40 accounts this is
                ' 3/40*100 = 7.5, which CInt rounds to 8.
                PrgressBar.Value = CInt((ReportRowIndex / TmpRecordset.RecordCount) * 100)
                ReportRowIndex = ReportRowIndex + 1
                ' Each account's row starts from blank cells, so no text from the previous account
                ' can leak into a column this account leaves empty.
                MasterData(0) = ""
                MasterData(1) = ""
                MasterData(2) = ""
                MasterData(3) = ""
                MasterData(4) = ""
                MasterData(5) = ""
                MasterData(6) = ""
                MasterData(7) = ""
                MasterData(8) = ""
                MasterData(9) = ""
                MasterData(10) = ""
                MasterData(11) = ""
                MasterData(12) = ""
                MasterData(13) = ""
                MasterData(14) = ""
                ' The quarter and year accumulators are reset per account. Without this, each row
                ' would include the sales of every earlier account.
                netqtnty = 0
                netamt = 0
                netqtnty1 = 0
                Nettmonthamt1 = 0
                netqtnty2 = 0
                Nettmonthamt2 = 0
                netqtnty3 = 0
                Nettmonthamt3 = 0
                netqtnty4 = 0
                Nettmonthamt4 = 0
                Dim TmCmd As String
                ' With the flag "N", sales are limited only by the account. Any other value also
                ' limits them to the machine named in ReportFilters(2).
                If ReportFilters(1) = "N" Then
                    TmCmd = "SELECT  "
                    ' The two forms differ only in the " as m" alias. Column 0 stays the month
                    ' number either way.
                    If Acc_Business = "Acc_Model" Then
                        TmCmd = TmCmd & "  month(tran2.Dated)"
                    Else
                        TmCmd = TmCmd & " month(tran2.Dated) as m"
                    End If
                    ' The summed v145 comes back as netqty and the summed v3 as netamt. The
                    ' month-matching code reads the sums by these names, so the aliases must stay
                    ' as written.
                    TmCmd = TmCmd & ",sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt "
                    ' Each Tran2 line is tied to its voucher header in Tran1 through vchcode. The
                    ' filters on v1, vchtype and the date range use both tables.
                    TmCmd = TmCmd & " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
                    ' The query keeps to the twelve months Qtrt lists, so each month number it
                    ' groups by stands for one month of the books year, not that month of every
                    ' year.
                    TmCmd = TmCmd & " where tran2.trantype=1 and tran1.v1 in (" & TmpRecordset.Fields("code").Value & ") and " _
                        & "tran1.vchtype in (9,3) and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)  "

                Else
                    ' Same query as the "N" branch, with one extra condition on tran1.v2.
                    TmCmd = "SELECT  "
                    If Acc_Business = "Acc_Model" Then
                        TmCmd = TmCmd & "  month(tran2.Dated)"
                    Else
                        TmCmd = TmCmd & " month(tran2.Dated) as m"
                    End If
                    TmCmd = TmCmd & ",sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt "
                    TmCmd = TmCmd & " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
                    ' The machine name is converted to its code through MasterName2Code with type
                    ' 11 and placed in the IN list next to the current account's code.
                    TmCmd = TmCmd & " where tran2.trantype=1 and tran1.v1 in (" & TmpRecordset.Fields("code").Value & ") and tran1.v2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ") and " _
                        & "tran1.vchtype in (9,3) and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)  "
                End If
                Dim tmprs_ As Recordset
                tmprs_ = New Recordset
                ' The two ? parameters are the books start and the date twelve months later,
                ' giving a half-open range. For books from 1 April, rows dated from 1 April up to,
                ' but not including, 1 April of the next year are summed.
                tmprs_ = AccountingVoucherUDT.RunParamQuery(TmCmd, New Object() {mdt, DateAdd(DateInterval.Month, 12, mdt)})
                ' Grouping by month gives at most one row per month. Each row's month number
                ' (Fields(0)) is matched against Qtrt, adding its sums to one quarter and to the
                ' year totals. Months with no sales return no row and add nothing.
                Do While tmprs_.EOF = False
                    ' Qtrt(0) to Qtrt(2) feed quarter 1. This first block adds to the year totals
                    ' before the quarter totals, but the sums are the same in either order.
                    If tmprs_.Fields(0).Value = Qtrt(0) Then
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                        netqtnty1 = netqtnty1 + tmprs_.Fields("netqty").Value
                        Nettmonthamt1 = Nettmonthamt1 + tmprs_.Fields("netamt").Value

                    End If
                    If tmprs_.Fields(0).Value = Qtrt(1) Then
                        netqtnty1 = netqtnty1 + tmprs_.Fields("netqty").Value
                        Nettmonthamt1 = Nettmonthamt1 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    If tmprs_.Fields(0).Value = Qtrt(2) Then
                        netqtnty1 = netqtnty1 + tmprs_.Fields("netqty").Value
                        Nettmonthamt1 = Nettmonthamt1 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    ' Qtrt(3) to Qtrt(5), the fourth to sixth months of the books year, feed
                    ' quarter 2.
                    If tmprs_.Fields(0).Value = Qtrt(3) Then
                        netqtnty2 = netqtnty2 + tmprs_.Fields("netqty").Value
                        Nettmonthamt2 = Nettmonthamt2 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    If tmprs_.Fields(0).Value = Qtrt(4) Then
                        netqtnty2 = netqtnty2 + tmprs_.Fields("netqty").Value
                        Nettmonthamt2 = Nettmonthamt2 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    If tmprs_.Fields(0).Value = Qtrt(5) Then
                        netqtnty2 = netqtnty2 + tmprs_.Fields("netqty").Value
                        Nettmonthamt2 = Nettmonthamt2 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    ' Qtrt(6) to Qtrt(8) feed quarter 3.
                    If tmprs_.Fields(0).Value = Qtrt(6) Then
                        netqtnty3 = netqtnty3 + tmprs_.Fields("netqty").Value
                        Nettmonthamt3 = Nettmonthamt3 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    If tmprs_.Fields(0).Value = Qtrt(7) Then
                        netqtnty3 = netqtnty3 + tmprs_.Fields("netqty").Value
                        Nettmonthamt3 = Nettmonthamt3 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    If tmprs_.Fields(0).Value = Qtrt(8) Then
                        netqtnty3 = netqtnty3 + tmprs_.Fields("netqty").Value
                        Nettmonthamt3 = Nettmonthamt3 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    ' Qtrt(9) to Qtrt(11), the last three months of the books year, feed quarter
                    ' 4.
                    If tmprs_.Fields(0).Value = Qtrt(9) Then
                        netqtnty4 = netqtnty4 + tmprs_.Fields("netqty").Value
                        Nettmonthamt4 = Nettmonthamt4 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    If tmprs_.Fields(0).Value = Qtrt(10) Then
                        netqtnty4 = netqtnty4 + tmprs_.Fields("netqty").Value
                        Nettmonthamt4 = Nettmonthamt4 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    If tmprs_.Fields(0).Value = Qtrt(11) Then
                        netqtnty4 = netqtnty4 + tmprs_.Fields("netqty").Value
                        Nettmonthamt4 = Nettmonthamt4 + tmprs_.Fields("netamt").Value
                        netqtnty = netqtnty + tmprs_.Fields("netqty").Value
                        netamt = netamt + tmprs_.Fields("netamt").Value
                    End If
                    ' Every block is tested for every row, but the twelve Qtrt values are
                    ' distinct, so at most one block adds per row.
                    tmprs_.MoveNext()
                Loop
                ' The per-account month recordset is closed before the next account opens a new
                ' one.
                tmprs_.Close()
                ' With ReportFilters(3) set to "Y", every account in the group gets a row, even
                ' one with no sales; its cells are left blank. Otherwise the branch further down
                ' adds a row only when the year totals are not zero.
                If ReportFilters(3) = "Y" Then
                    MasterData(0) = TmpRecordset.Fields("name").Value

                    ' Quantity layout, quarter 1: quantity in cell 1 and amount in cell 2.
                    If ReportFilters(4) = "Y" Then
                        ' If either the quantity or the amount is below zero, both are multiplied
                        ' by -1 for display and for the footer. For example, a quarter with
                        ' quantity -10 and amount -2500 shows 10.00 and 2500.00. With quantity 5
                        ' and amount -500, it shows -5.00 and 500.00.
                        If netqtnty1 < 0 Or Nettmonthamt1 < 0 Then
                            MasterData(1) = ValueWithPrecision(netqtnty1 * -1, 2)
                            ' A blank footer cell is first set to 0, so the addition below starts
                            ' from a number. The string is then converted back to a Double when it
                            ' is added to.
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            ' The footer holds a running total across all rows already added. Each
                            ' add goes back through ValueWithPrecision with 2, so the total is
                            ' re-formatted after every account.
                            Throw_Total_Footer(1) = ValueWithPrecision(Throw_Total_Footer(1) + (netqtnty1 * -1), 2)
                            MasterData(2) = ValueWithPrecision(Nettmonthamt1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = ValueWithPrecision(Throw_Total_Footer(2) + (Nettmonthamt1 * -1), 2)
                        ElseIf netqtnty1 > 0 Or Nettmonthamt1 > 0 Then
                            MasterData(1) = ValueWithPrecision(netqtnty1, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = ValueWithPrecision(Throw_Total_Footer(1) + (netqtnty1), 2)
                            MasterData(2) = ValueWithPrecision(Nettmonthamt1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = ValueWithPrecision(Throw_Total_Footer(2) + (Nettmonthamt1), 2)
                        Else
                            MasterData(1) = ""
                            MasterData(2) = ""
                        End If
                    Else
                        ' Amount-only layout: the quarter 1 amount goes to cell 1, with the same
                        ' sign flip when it is below zero.
                        If Nettmonthamt1 < 0 Then
                            MasterData(1) = ValueWithPrecision(Nettmonthamt1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = ValueWithPrecision(Throw_Total_Footer(1) + (Nettmonthamt1 * -1), 2)
                        ElseIf Nettmonthamt1 > 0 Then
                            MasterData(1) = ValueWithPrecision(Nettmonthamt1, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = ValueWithPrecision(Throw_Total_Footer(1) + (Nettmonthamt1), 2)
                        Else
                            MasterData(1) = ""
                        End If
                    End If

                    ' Quantity layout, quarter 2: cells 3 and 4, using the same sign rule as
                    ' quarter 1.
                    If ReportFilters(4) = "Y" Then
                        If netqtnty2 < 0 Or Nettmonthamt2 < 0 Then
                            MasterData(3) = ValueWithPrecision(netqtnty2 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = ValueWithPrecision(Throw_Total_Footer(3) + (netqtnty2 * -1), 2)
                            MasterData(4) = ValueWithPrecision(Nettmonthamt2 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = ValueWithPrecision(Throw_Total_Footer(4) + (Nettmonthamt2 * -1), 2)
                        ElseIf netqtnty2 > 0 Or Nettmonthamt2 > 0 Then
                            MasterData(3) = ValueWithPrecision(netqtnty2, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = ValueWithPrecision(Throw_Total_Footer(3) + (netqtnty2), 2)
                            MasterData(4) = ValueWithPrecision(Nettmonthamt2, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = ValueWithPrecision(Throw_Total_Footer(4) + (Nettmonthamt2), 2)
                        Else
                            MasterData(3) = ""
                            MasterData(4) = ""
                        End If
                    Else
                        ' Amount-only layout: quarter 2 moves to cell 2, because there are no
                        ' quantity columns in between.
                        If Nettmonthamt2 < 0 Then
                            MasterData(2) = ValueWithPrecision(Nettmonthamt2 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = ValueWithPrecision(Throw_Total_Footer(2) + (Nettmonthamt2 * -1), 2)
                        ElseIf Nettmonthamt2 > 0 Then
                            MasterData(2) = ValueWithPrecision(Nettmonthamt2, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = ValueWithPrecision(Throw_Total_Footer(2) + (Nettmonthamt2), 2)
                        Else
                            MasterData(2) = ""
                        End If
                    End If

                    ' Quantity layout, quarter 3: cells 5 and 6.
                    If ReportFilters(4) = "Y" Then
                        If netqtnty3 < 0 Or Nettmonthamt3 < 0 Then
                            MasterData(5) = ValueWithPrecision(netqtnty3 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = ValueWithPrecision(Throw_Total_Footer(5) + (netqtnty3 * -1), 2)
                            MasterData(6) = ValueWithPrecision(Nettmonthamt3 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = ValueWithPrecision(Throw_Total_Footer(6) + (Nettmonthamt3 * -1), 2)
                        ElseIf netqtnty3 > 0 Or Nettmonthamt3 > 0 Then
                            MasterData(5) = ValueWithPrecision(netqtnty3, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = ValueWithPrecision(Throw_Total_Footer(5) + (netqtnty3), 2)
                            MasterData(6) = ValueWithPrecision(Nettmonthamt3, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = ValueWithPrecision(Throw_Total_Footer(6) + (Nettmonthamt3), 2)
                        Else
                            MasterData(5) = ""
                            MasterData(6) = ""
                        End If
                    Else
                        ' Amount-only layout, quarter 3: cell 3.
                        If Nettmonthamt3 < 0 Then
                            MasterData(3) = ValueWithPrecision(Nettmonthamt3 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = ValueWithPrecision(Throw_Total_Footer(3) + (Nettmonthamt3 * -1), 2)
                        ElseIf Nettmonthamt3 > 0 Then
                            MasterData(3) = ValueWithPrecision(Nettmonthamt3, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = ValueWithPrecision(Throw_Total_Footer(3) + (Nettmonthamt3), 2)
                        Else
                            MasterData(3) = ""
                        End If
                    End If

                    ' Quantity layout, quarter 4: cells 7 and 8.
                    If ReportFilters(4) = "Y" Then
                        If netqtnty4 < 0 Or Nettmonthamt4 < 0 Then
                            MasterData(7) = ValueWithPrecision(netqtnty4 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = ValueWithPrecision(Throw_Total_Footer(7) + (netqtnty4 * -1), 2)
                            MasterData(8) = ValueWithPrecision(Nettmonthamt4 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = ValueWithPrecision(Throw_Total_Footer(8) + (Nettmonthamt4 * -1), 2)
                        ElseIf netqtnty4 > 0 Or Nettmonthamt4 > 0 Then
                            MasterData(7) = ValueWithPrecision(netqtnty4, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = ValueWithPrecision(Throw_Total_Footer(7) + (netqtnty4), 2)
                            MasterData(8) = ValueWithPrecision(Nettmonthamt4, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = ValueWithPrecision(Throw_Total_Footer(8) + (Nettmonthamt4), 2)
                        Else
                            MasterData(7) = ""
                            MasterData(8) = ""
                        End If
                    Else
                        ' Amount-only layout, quarter 4: cell 4.
                        If Nettmonthamt4 < 0 Then
                            MasterData(4) = ValueWithPrecision(Nettmonthamt4 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = ValueWithPrecision(Throw_Total_Footer(4) + (Nettmonthamt4 * -1), 2)
                        ElseIf Nettmonthamt4 > 0 Then
                            MasterData(4) = ValueWithPrecision(Nettmonthamt4, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = ValueWithPrecision(Throw_Total_Footer(4) + (Nettmonthamt4), 2)
                        Else
                            MasterData(4) = ""
                        End If
                    End If

                    ' The year totals use the same sign rule, based on the summed year quantity
                    ' and amount. A year with quantity -30 and amount -7500 shows 30.00 and
                    ' 7500.00 in cells 9 and 10.
                    If ReportFilters(4) = "Y" Then


                        If netqtnty < 0 Or netamt < 0 Then
                            MasterData(9) = ValueWithPrecision(netqtnty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                Throw_Total_Footer(9) = 0
                            End If
                            Throw_Total_Footer(9) = ValueWithPrecision(Throw_Total_Footer(9) + (netqtnty * -1), 2)
                            MasterData(10) = ValueWithPrecision(netamt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                Throw_Total_Footer(10) = 0
                            End If
                            Throw_Total_Footer(10) = ValueWithPrecision(Throw_Total_Footer(10) + (netamt * -1), 2)
                        ElseIf netqtnty > 0 Or netamt > 0 Then
                            MasterData(9) = ValueWithPrecision(netqtnty, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                Throw_Total_Footer(9) = 0
                            End If
                            Throw_Total_Footer(9) = ValueWithPrecision(Throw_Total_Footer(9) + (netqtnty), 2)
                            MasterData(10) = ValueWithPrecision(netamt, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                Throw_Total_Footer(10) = 0
                            End If
                            Throw_Total_Footer(10) = ValueWithPrecision(Throw_Total_Footer(10) + (netamt), 2)
                        Else
                            MasterData(9) = ""
                            MasterData(10) = ""
                        End If
                    Else
                        ' Amount-only layout: the year amount goes to cell 5, the last column.
                        If netamt < 0 Then
                            MasterData(5) = ValueWithPrecision(netamt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = ValueWithPrecision(Throw_Total_Footer(5) + (netamt * -1), 2)
                        ElseIf netamt > 0 Then
                            MasterData(5) = ValueWithPrecision(netamt, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = ValueWithPrecision(Throw_Total_Footer(5) + (netamt), 2)
                        Else
                            MasterData(5) = ""

                        End If
                    End If
                    ' The row takes all the strings in MasterData. Cells the current layout does
                    ' not use stay blank from the reset above.
                    MastItem = New ListViewItem(MasterData)
                    ' The Tag is a semicolon-separated string: the text
                    ' "onclickPartyiseTransMonthSaleAnalysis", then the account name,
                    ' ReportFilters(1), ReportFilters(2) and ReportFilters(4), ending with a
                    ' trailing semicolon.
                    MastItem.Tag = "onclickPartyiseTransMonthSaleAnalysis" & ";" & TmpRecordset.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";"
                    MastList.Items.Add(MastItem)
                Else
                    ' Accounts are listed only when the year quantity or the year amount is not
                    ' zero. A year whose quarters cancel out, such as Q1 amount 100 and Q2 amount
                    ' -100 with zero quantities, gives zero for both and the account is left out.
                    If netqtnty <> 0 Or netamt <> 0 Then
                        MasterData(0) = TmpRecordset.Fields("name").Value

                        ' The quarter, year and footer handling below uses the same cell indices
                        ' and sign rule as the show-all branch. It runs only for the accounts that
                        ' passed the test above.
                        If ReportFilters(4) = "Y" Then
                            If netqtnty1 < 0 Or Nettmonthamt1 < 0 Then
                                MasterData(1) = ValueWithPrecision(netqtnty1 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = ValueWithPrecision(Throw_Total_Footer(1) + (netqtnty1 * -1), 2)
                                MasterData(2) = ValueWithPrecision(Nettmonthamt1 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = ValueWithPrecision(Throw_Total_Footer(2) + (Nettmonthamt1 * -1), 2)
                            ElseIf netqtnty1 > 0 Or Nettmonthamt1 > 0 Then
                                MasterData(1) = ValueWithPrecision(netqtnty1, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = ValueWithPrecision(Throw_Total_Footer(1) + (netqtnty1), 2)
                                MasterData(2) = ValueWithPrecision(Nettmonthamt1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = ValueWithPrecision(Throw_Total_Footer(2) + (Nettmonthamt1), 2)
                            Else
                                MasterData(1) = ""
                                MasterData(2) = ""
                            End If
                        Else
                            If Nettmonthamt1 < 0 Then
                                MasterData(1) = ValueWithPrecision(Nettmonthamt1 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = ValueWithPrecision(Throw_Total_Footer(1) + (Nettmonthamt1 * -1), 2)
                            ElseIf Nettmonthamt1 > 0 Then
                                MasterData(1) = ValueWithPrecision(Nettmonthamt1, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = ValueWithPrecision(Throw_Total_Footer(1) + (Nettmonthamt1), 2)
                            Else
                                MasterData(1) = ""
                            End If
                        End If

                        ' Quarter 2: cells 3 and 4 with quantities, or cell 2 without.
                        If ReportFilters(4) = "Y" Then
                            If netqtnty2 < 0 Or Nettmonthamt2 < 0 Then
                                MasterData(3) = ValueWithPrecision(netqtnty2 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = ValueWithPrecision(Throw_Total_Footer(3) + (netqtnty2 * -1), 2)
                                MasterData(4) = ValueWithPrecision(Nettmonthamt2 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = ValueWithPrecision(Throw_Total_Footer(4) + (Nettmonthamt2 * -1), 2)
                            ElseIf netqtnty2 > 0 Or Nettmonthamt2 > 0 Then
                                MasterData(3) = ValueWithPrecision(netqtnty2, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = ValueWithPrecision(Throw_Total_Footer(3) + (netqtnty2), 2)
                                MasterData(4) = ValueWithPrecision(Nettmonthamt2, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = ValueWithPrecision(Throw_Total_Footer(4) + (Nettmonthamt2), 2)
                            Else
                                MasterData(3) = ""
                                MasterData(4) = ""
                            End If
                        Else
                            If Nettmonthamt2 < 0 Then
                                MasterData(2) = ValueWithPrecision(Nettmonthamt2 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = ValueWithPrecision(Throw_Total_Footer(2) + (Nettmonthamt2 * -1), 2)
                            ElseIf Nettmonthamt2 > 0 Then
                                MasterData(2) = ValueWithPrecision(Nettmonthamt2, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = ValueWithPrecision(Throw_Total_Footer(2) + (Nettmonthamt2), 2)
                            Else
                                MasterData(2) = ""
                            End If
                        End If

                        ' Quarter 3: cells 5 and 6 with quantities, or cell 3 without.
                        If ReportFilters(4) = "Y" Then
                            If netqtnty3 < 0 Or Nettmonthamt3 < 0 Then
                                MasterData(5) = ValueWithPrecision(netqtnty3 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = ValueWithPrecision(Throw_Total_Footer(5) + (netqtnty3 * -1), 2)
                                MasterData(6) = ValueWithPrecision(Nettmonthamt3 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = ValueWithPrecision(Throw_Total_Footer(6) + (Nettmonthamt3 * -1), 2)
                            ElseIf netqtnty3 > 0 Or Nettmonthamt3 > 0 Then
                                MasterData(5) = ValueWithPrecision(netqtnty3, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = ValueWithPrecision(Throw_Total_Footer(5) + (netqtnty3), 2)
                                MasterData(6) = ValueWithPrecision(Nettmonthamt3, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = ValueWithPrecision(Throw_Total_Footer(6) + (Nettmonthamt3), 2)
                            Else
                                MasterData(5) = ""
                                MasterData(6) = ""
                            End If
                        Else
                            If Nettmonthamt3 < 0 Then
                                MasterData(3) = ValueWithPrecision(Nettmonthamt3 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = ValueWithPrecision(Throw_Total_Footer(3) + (Nettmonthamt3 * -1), 2)
                            ElseIf Nettmonthamt3 > 0 Then
                                MasterData(3) = ValueWithPrecision(Nettmonthamt3, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = ValueWithPrecision(Throw_Total_Footer(3) + (Nettmonthamt3), 2)
                            Else
                                MasterData(3) = ""
                            End If
                        End If

                        ' Quarter 4: cells 7 and 8 with quantities, or cell 4 without.
                        If ReportFilters(4) = "Y" Then
                            If netqtnty4 < 0 Or Nettmonthamt4 < 0 Then
                                MasterData(7) = ValueWithPrecision(netqtnty4 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = ValueWithPrecision(Throw_Total_Footer(7) + (netqtnty4 * -1), 2)
                                MasterData(8) = ValueWithPrecision(Nettmonthamt4 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = ValueWithPrecision(Throw_Total_Footer(8) + (Nettmonthamt4 * -1), 2)
                            ElseIf netqtnty4 > 0 Or Nettmonthamt4 > 0 Then
                                MasterData(7) = ValueWithPrecision(netqtnty4, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = ValueWithPrecision(Throw_Total_Footer(7) + (netqtnty4), 2)
                                MasterData(8) = ValueWithPrecision(Nettmonthamt4, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = ValueWithPrecision(Throw_Total_Footer(8) + (Nettmonthamt4), 2)
                            Else
                                MasterData(7) = ""
                                MasterData(8) = ""
                            End If
                        Else
                            If Nettmonthamt4 < 0 Then
                                MasterData(4) = ValueWithPrecision(Nettmonthamt4 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = ValueWithPrecision(Throw_Total_Footer(4) + (Nettmonthamt4 * -1), 2)
                            ElseIf Nettmonthamt4 > 0 Then
                                MasterData(4) = ValueWithPrecision(Nettmonthamt4, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = ValueWithPrecision(Throw_Total_Footer(4) + (Nettmonthamt4), 2)
                            Else
                                MasterData(4) = ""
                            End If
                        End If

                        ' Year totals: cells 9 and 10 with quantities, or cell 5 without.
                        If ReportFilters(4) = "Y" Then
                            If netqtnty < 0 Or netamt < 0 Then
                                MasterData(9) = ValueWithPrecision(netqtnty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                    Throw_Total_Footer(9) = 0
                                End If
                                Throw_Total_Footer(9) = ValueWithPrecision(Throw_Total_Footer(9) + (netqtnty * -1), 2)
                                MasterData(10) = ValueWithPrecision(netamt * -1, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                    Throw_Total_Footer(10) = 0
                                End If
                                Throw_Total_Footer(10) = ValueWithPrecision(Throw_Total_Footer(10) + (netamt * -1), 2)
                            ElseIf netqtnty > 0 Or netamt > 0 Then
                                MasterData(9) = ValueWithPrecision(netqtnty, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                    Throw_Total_Footer(9) = 0
                                End If
                                Throw_Total_Footer(9) = ValueWithPrecision(Throw_Total_Footer(9) + (netqtnty), 2)
                                MasterData(10) = ValueWithPrecision(netamt, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                    Throw_Total_Footer(10) = 0
                                End If
                                Throw_Total_Footer(10) = ValueWithPrecision(Throw_Total_Footer(10) + (netamt), 2)
                            Else
                                MasterData(9) = ""
                                MasterData(10) = ""
                            End If
                        Else
                            If netamt < 0 Then
                                MasterData(5) = ValueWithPrecision(netamt * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = ValueWithPrecision(Throw_Total_Footer(5) + (netamt * -1), 2)
                            ElseIf netamt > 0 Then
                                MasterData(5) = ValueWithPrecision(netamt, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = ValueWithPrecision(Throw_Total_Footer(5) + (netamt), 2)
                            Else
                                MasterData(5) = ""

                            End If
                        End If
                        MastItem = New ListViewItem(MasterData)
                        ' The Tag has the same layout as in the show-all branch, so both kinds of
                        ' row carry the same fields.
                        MastItem.Tag = "onclickPartyiseTransMonthSaleAnalysis" & ";" & TmpRecordset.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";"
                        MastList.Items.Add(MastItem)
                    End If
                End If
                ' Moves to the next account. The footer totals keep building up across accounts,
                ' because Throw_Total_Footer lives outside this loop.
                TmpRecordset.MoveNext()
            Loop
            ' Closed after a normal finish and after an abort alike.
            TmpRecordset.Close()
        End If
        ' Both the abort branch and a finished or aborted load end here. The two flags are left
        ' True and the progress bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
