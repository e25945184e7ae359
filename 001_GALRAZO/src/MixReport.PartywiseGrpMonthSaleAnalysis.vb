' Builds a twelve-month sales grid in a ListView, with one row per account group, starting from
' the company's books-from date. Each call either cancels a running build or rebuilds the whole
' grid. A cancel happens when the refresh box is ticked and a reload is already flagged. A rebuild
' recreates the columns, then runs one grouped SQL query per group that sums quantity and amount
' by calendar month, and spreads the rows into month cells. ReportFilters decides the layout
' (quantity plus amount, or amount only), an optional party condition, and whether groups with no
' sales are listed. Every written cell is also added into the caller's Throw_Total_Footer at the
' same index, so footers accumulate across rows, and both paths end by setting the shared abort
' and enter flags True.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SQLite

Partial Public Class MixReport

	''' <summary>
	''' Every argument is ByRef, but only ReportReload and Throw_Total_Footer are written back as
	''' values the caller relies on. ReportFilters is read by position. Index 0 is compared with "Y"
	''' for the header line and with "N" for the query. Index 1 is the name given to MasterName2Code
	''' and shown in the header. Index 2 set to "Y" lists every group. Index 3 set to "Y" adds
	''' quantity columns beside the amounts. In quantity mode Throw_Total_Footer needs at least 27
	''' entries (indexes 0–26); in amount-only mode it needs 14.
	''' </summary>
	Public Sub PartywiseGrpMonthSaleAnalysis(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' This executor runs only the group list query. The per-group month query goes through
        ' AccountingVoucherUDT.RunParamQuery so that the two dates can be bound as parameters.
        Dim global_manager As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        ' ActiveModel is compared below with the literal "Acc_Model" only to decide whether the
        ' month column gets the alias m. Result rows are read by ordinal Fields(0), so either form
        ' of the query is read the same way.
        Dim Acc_Model As String = DatabaseHandles.ActiveModel
		' Cancel path. It is taken only when the refresh box is ticked and an earlier build
		' already set ReportReload True. It runs no query and touches no list content. It only
		' raises reportAbort, which the group loop below reads before each group.
		If RefreshReport.Checked And ReportReload = True Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			' DoEvents processes pending window messages, so hiding the progress bar takes effect
			' before the method returns.
			System.Windows.Forms.Application.DoEvents()
		Else
			' ReportReload is set True before any work. While the build is marked as loaded, a
			' later call with the refresh box ticked takes the cancel path instead of starting a
			' second build.
			ReportReload = True
			LableHading.Text = "Party wise Sale Analysis"
			' Both items and columns are cleared because the column set differs between the
			' quantity layout (27 columns) and the amount-only layout (14 columns). Leftover
			' columns from the other layout would misalign every cell.
			MastList.Items.Clear()
			MastList.Columns.Clear()
			MastList.Refresh()
			' Dim10 is handed the header labels, footer labels and footer array before this method
			' writes any of them. It is called again further down, just before the filter header
			' text is set.
			Dim10(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
			'Header...................
			Dim strHeader(12) As Object
			' Headmonthn holds the calendar month number (1–12) of each report column. Query rows
			' are matched against these numbers, not against column positions, because the first
			' column can be any month.
			Dim Headmonthn(12) As Object
			Dim str As String
			Dim RsHead As ADODB.Recordset
			Dim i As Integer
			Dim FromDate As Date
			' Comp_BooksFrom anchors both the column headings and the query's date range. Changing
			' it shifts every month column and the twelve-month window together.
			FromDate = AppGlobals.Comp_BooksFrom
			' Worked example: books from 1 April gives strHeader Apr, May, …, Dec, Jan, Feb, Mar
			' and Headmonthn 4, 5, …, 12, 1, 2, 3. Both arrays have 13 slots, but only indexes
			' 0–11 are filled and used.
			For i = 0 To 11
				' MonthName with False returns the full month name in the current culture. Mid
				' keeps its first three characters for the heading, so the heading text follows
				' the machine's language settings.
				strHeader(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, FromDate)), False), 1, 3)
				Headmonthn(i) = Month(DateAdd(DateInterval.Month, i, FromDate))
			Next i
			' The columns must line up with the Listval indexes written later. Quantity mode gives
			' name, then 12 qty/amount pairs, then Total Qty and Total Amt: 27 columns, indexes
			' 0–26. Amount-only mode gives name, 12 amounts and Total Amt: 14 columns, indexes
			' 0–13.
			MastList.Columns.Add("Account Group Name", 180, HorizontalAlignment.Left)
			' In quantity mode only the quantity column carries the month name. The amount column
			' after it is headed just "Amt.", so a pair reads as "Apr Qty." followed by "Amt.".
			' The same two-way choice repeats for each of the twelve months, in column order.
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(0) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(0) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			' Second report month, heading taken from strHeader(1). In quantity mode its two
			' columns sit at positions 3 and 4; in amount-only mode its single column sits at
			' position 2.
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(1) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(1) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(2) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(2) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			' Fourth report month (strHeader(3)). The blocks must stay in month order, because
			' Listval is filled by position and a reordered block would put values under the wrong
			' heading.
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(3) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(3) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(4) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(4) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(5) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(5) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(6) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(6) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			' Eighth report month (strHeader(7)). With books from April this heading is Nov.
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(7) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(7) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(8) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(8) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(9) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(9) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(10) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(10) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			' Twelfth and last report month (strHeader(11)), the month just before the books-from
			' month of the next year.
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add(strHeader(11) & " Qty.", 70, HorizontalAlignment.Right)
				MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
			Else
				MastList.Columns.Add(strHeader(11) & " Amt.", 70, HorizontalAlignment.Right)
			End If
			' Total Qty exists only in quantity mode. That is why Total Amt lands at index 26 in
			' that layout and at index 13 in the amount-only layout.
			If ReportFilters(3) = "Y" Then
				MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
			End If
			MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
			' Column headings and subitems appear only in Details view. Full-row selection makes a
			' click on any cell select the whole group row, whose Tag carries the drill-down data.
			MastList.View = View.Details
			MastList.GridLines = True
			MastList.FullRowSelect = True
			' printcolheader is called only after every column has been added, so it sees the
			' final layout for the current mode under this report's name.
			printcolheader("PartywiseGrpMonthSaleAnalysis", MastList)
			'Report
			Dim Listval(100) As String
			Dim lvt As System.Windows.Forms.ListViewItem
			' Twelve quantity/amount pairs, one per report column by position, not by calendar
			' month. result_qty1 and result_amt1 belong to the first column's month, whatever that
			' month is.
			Dim result_qty1, result_qty2, result_qty3, result_qty4, result_qty5, result_qty6 As Double
			Dim result_qty7, result_qty8, result_qty9, result_qty10, result_qty11, result_qty12 As Double
			Dim result_amt1, result_amt2, result_amt3, result_amt4, result_amt5, result_amt6 As Double
			Dim result_amt7, result_amt8, result_amt9, result_amt10, result_amt11, result_amt12 As Double
			' tot_qty and tot_amt add up only the query rows that matched a column month, and they
			' feed the Total columns. In filtered mode they also decide whether a group is listed
			' at all.
			Dim tot_qty, tot_amt As Double
			Dim count As Long
			Dim mqrs As ADODB.Recordset
			' recordstring is rebuilt from scratch for every group, because the group's account
			' codes are written into its text.
			Dim recordstring As String = ""
			' Second call, made after the columns exist and just before Lbl_Header2 and
			' Lbl_Header3 get their text.
			Dim10(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
			' The header line appears only for "Y". The query further down adds the party
			' condition for any value other than "N", so another value filters the data without
			' showing the header line.
			If ReportFilters(0) = "Y" Then
				Lbl_Header2.Text = "MC Name : " & ReportFilters(1)
			End If
			Lbl_Header3.Text = "Monthly"
			' These resets happen once before the loop and again for each group inside it. The
			' per-group resets are what keep one group's sums from leaking into the next row.
			tot_qty = 0
			tot_amt = 0
			result_qty1 = 0
			result_qty2 = 0
			result_qty3 = 0
			result_qty4 = 0
			result_qty5 = 0
			result_qty6 = 0
			result_qty7 = 0
			result_qty8 = 0
			result_qty9 = 0
			result_qty10 = 0
			result_qty11 = 0
			result_qty12 = 0
			result_amt1 = 0
			result_amt2 = 0
			result_amt3 = 0
			result_amt4 = 0
			result_amt5 = 0
			result_amt6 = 0
			result_amt7 = 0
			result_amt8 = 0
			result_amt9 = 0
			result_amt10 = 0
			result_amt11 = 0
			result_amt12 = 0
			count = 999999999999999999
			' Every master1 row with mastertype 1 becomes a candidate row, in name order. The
			' alias nme is the column that Listval(0) and the row Tag read later; code is passed
			' to GroupAccountCodes.
			str = "select code , name as nme from master1 where mastertype=1 order by name "
			RsHead = New ADODB.Recordset
			' The freshly created Recordset is replaced by the one the executor returns, so only
			' the returned recordset is iterated.
			RsHead = global_manager.RunSqlQueryReturn(str, 1)
			' ProgressCounter is not a local variable. It restarts at 1 on every build and counts
			' groups as they are visited, including groups that are later skipped in filtered
			' mode.
			ProgressCounter = 1
			Do While Not RsHead.EOF
				' The flag is checked before each group. A cancel therefore stops the build
				' between groups, never partway through a row, and rows already added stay in the
				' list.
				If AppGlobals.reportAbort = True Then Exit Do
				' Worked example with 4 groups: the bar shows 25, 50, 75 and 100. Under Option
				' Strict Off the Double result is converted to the Integer Value, so 3 groups give
				' 33, 67 and 100.
				PrgressBar.Value = (ProgressCounter / RsHead.RecordCount) * 100
				ProgressCounter = ProgressCounter + 1
				' Only slots 0–26 are cleared here. In amount-only mode slots 14–26 are cleared
				' and never written, so they stay empty beyond the 14 visible columns.
				Listval(0) = ""
				Listval(1) = ""
				Listval(2) = ""
				Listval(3) = ""
				Listval(4) = ""
				Listval(5) = ""
				Listval(6) = ""
				Listval(7) = ""
				Listval(8) = ""
				Listval(9) = ""
				Listval(10) = ""
				Listval(11) = ""
				Listval(12) = ""
				Listval(13) = ""
				Listval(14) = ""
				Listval(15) = ""
				Listval(16) = ""
				Listval(17) = ""
				Listval(18) = ""
				Listval(19) = ""
				Listval(20) = ""
				Listval(21) = ""
				Listval(22) = ""
				Listval(23) = ""
				Listval(24) = ""
				Listval(25) = ""
				Listval(26) = ""
				' Per-group reset. Without it, a month that has no query row for this group would
				' keep the previous group's value and show it in this row.
				tot_qty = 0
				tot_amt = 0
				result_qty1 = 0
				result_qty2 = 0
				result_qty3 = 0
				result_qty4 = 0
				result_qty5 = 0
				result_qty6 = 0
				result_qty7 = 0
				result_qty8 = 0
				result_qty9 = 0
				result_qty10 = 0
				result_qty11 = 0
				result_qty12 = 0
				result_amt1 = 0
				result_amt2 = 0
				result_amt3 = 0
				result_amt4 = 0
				result_amt5 = 0
				result_amt6 = 0
				result_amt7 = 0
				result_amt8 = 0
				result_amt9 = 0
				result_amt10 = 0
				result_amt11 = 0
				result_amt12 = 0
				' The text returned by GroupAccountCodes for this group's code, with "-1"
				' appended, goes verbatim inside the IN (...) list of the query. The combined text
				' therefore has to form a valid SQL value list.
				Dim monthcodeincome As String = GroupAccountCodes(RsHead.Fields("code").Value) & "-1"


				' Only the exact value "N" leaves out the party condition; any other value takes
				' the Else branch and adds it.
				If ReportFilters(0) = "N" Then
					recordstring = "SELECT  "
					' The two forms differ only in the alias m on the month column. Reading by
					' Fields(0) below makes the alias irrelevant to this method.
					If Acc_Model = "Acc_Model" Then
						recordstring &= "  month(tran2.Dated)"
					Else
						recordstring &= " month(tran2.Dated) as m"
					End If
					' netqty and netamt are the sums of the group's voucher lines for one calendar
					' month. Their sign is kept as stored and is only dealt with when the cells
					' are written.
					recordstring &= ",sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt "
					' Tran2 lines are joined to their Tran1 row by vchcode. Because the WHERE
					' clause tests tran1.v1 and tran1.vchtype, Tran2 lines without a matching
					' Tran1 row drop out despite the LEFT JOIN.
					recordstring &= " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
					' Grouping is by calendar month number, within the twelve months from FromDate.
					' Each result row feeds whichever column has the same month number, so it holds
					' that month of the books year only.
					recordstring &= " where tran2.trantype=1 and tran1.v1 in (" & monthcodeincome & ") and tran1.vchtype in (9,3) and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)  "

				Else
					' Same query as the branch above, plus one condition on tran1.v2. That
					' condition takes its values from MasterName2Code for the name in
					' ReportFilters(1).
					recordstring = "SELECT  "
					If Acc_Model = "Acc_Model" Then
						recordstring &= "  month(tran2.Dated)"
					Else
						recordstring &= " month(tran2.Dated) as m"
					End If
					recordstring &= ",sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt "
					recordstring &= " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
					' The code list from MasterName2Code is concatenated into the SQL text, while
					' the two dates are bound through the ? placeholders. An empty list would
					' leave "in ()" in the statement.
					recordstring &= " where tran2.trantype=1 and tran1.v1 in (" & monthcodeincome & ") and tran1.v2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ") and tran1.vchtype in (9,3) and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)  "
				End If
				mqrs = New ADODB.Recordset
				' Parameters bind in order: FromDate fills the first ? and FromDate plus 12 months
				' fills the second, giving a half-open year. Worked example: from 1 April, a row
				' dated 31 March of the next year counts, but a row dated 1 April of the next year
				' does not.
				mqrs = AccountingVoucherUDT.RunParamQuery(recordstring, New Object() {FromDate, DateAdd(DateInterval.Month, 12, FromDate)})
				' Twelve consecutive months cover each month number exactly once. Each grouped row
				' therefore matches exactly one of the twelve tests below, and which pair it fills
				' depends on Headmonthn, not on the row's order.
				Do While Not mqrs.EOF
					' First column month. Worked example, books from April: a row with month 4,
					' netqty 10 and netamt -2500 sets result_qty1 to 10 and result_amt1 to -2500,
					' and adds both into the totals.
					If mqrs.Fields(0).Value = Headmonthn(0) Then
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
						result_qty1 = CDbl(mqrs.Fields("netqty").Value)
						result_amt1 = CDbl(mqrs.Fields("netamt").Value)
					End If
					' Second column month. The same assign-and-add is done for all twelve months;
					' only the receiving pair changes.
					If mqrs.Fields(0).Value = Headmonthn(1) Then
						result_qty2 = CDbl(mqrs.Fields("netqty").Value)
						result_amt2 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					If mqrs.Fields(0).Value = Headmonthn(2) Then
						result_qty3 = CDbl(mqrs.Fields("netqty").Value)
						result_amt3 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					If mqrs.Fields(0).Value = Headmonthn(3) Then
						result_qty4 = CDbl(mqrs.Fields("netqty").Value)
						result_amt4 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					If mqrs.Fields(0).Value = Headmonthn(4) Then
						result_qty5 = CDbl(mqrs.Fields("netqty").Value)
						result_amt5 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					If mqrs.Fields(0).Value = Headmonthn(5) Then
						result_qty6 = CDbl(mqrs.Fields("netqty").Value)
						result_amt6 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					' Seventh column month. With books from April this is month 10.
					If mqrs.Fields(0).Value = Headmonthn(6) Then
						result_qty7 = CDbl(mqrs.Fields("netqty").Value)
						result_amt7 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					If mqrs.Fields(0).Value = Headmonthn(7) Then
						result_qty8 = CDbl(mqrs.Fields("netqty").Value)
						result_amt8 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					If mqrs.Fields(0).Value = Headmonthn(8) Then
						result_qty9 = CDbl(mqrs.Fields("netqty").Value)
						result_amt9 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					If mqrs.Fields(0).Value = Headmonthn(9) Then
						result_qty10 = CDbl(mqrs.Fields("netqty").Value)
						result_amt10 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					If mqrs.Fields(0).Value = Headmonthn(10) Then
						result_qty11 = CDbl(mqrs.Fields("netqty").Value)
						result_amt11 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					' Twelfth column month. With books from April this is month 3, the last month
					' before the window closes.
					If mqrs.Fields(0).Value = Headmonthn(11) Then
						result_qty12 = CDbl(mqrs.Fields("netqty").Value)
						result_amt12 = CDbl(mqrs.Fields("netamt").Value)
						tot_qty = tot_qty + mqrs.Fields("netqty").Value
						tot_amt = tot_amt + mqrs.Fields("netamt").Value
					End If
					' Advancing the cursor is what lets the inner loop reach EOF. A group with no
					' sales returns no rows, so all of its pairs stay zero.
					mqrs.MoveNext()
				Loop
				' Show-all mode. Every group gets a row, even when all its months are zero, in
				' which case every value cell is blank. The Else branch writes exactly the same
				' cells but only for groups whose totals are not both zero.
				If ReportFilters(2) = "Y" Then
					Listval(0) = RsHead.Fields("nme").Value

					' Quantity mode, first month: the cells and footers are at indexes 1 (qty) and
					' 2 (amount). If either value is negative, both are sign-flipped: qty -4 with
					' amount -800 shows 4 and 800, and qty 5 with amount -100 shows -5 and 100. If
					' neither is negative but one is positive, both are shown as they are. If both
					' are zero, both cells stay blank and the footers are untouched.
					If ReportFilters(3) = "Y" Then
						If result_qty1 < 0 Or result_amt1 < 0 Then
							Listval(1) = C2(result_qty1 * (-1), 2)
							' A blank footer entry is set to 0 first so that the CDbl below has a
							' number to convert. A non-blank entry is added onto, which is how the
							' footers accumulate from one group row to the next.
							If Len(Trim(Throw_Total_Footer(1))) = 0 Then
								Throw_Total_Footer(1) = 0
							End If
							' The footer receives the same sign-flipped value that is shown in the
							' cell, so each footer tracks the sum of what its column displays.
							' Each sum is passed through C2 with 2 before being stored.
							Throw_Total_Footer(1) = C2(CDbl(Throw_Total_Footer(1)) + (result_qty1 * (-1)), 2)
							Listval(2) = C2(result_amt1 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(2))) = 0 Then
								Throw_Total_Footer(2) = 0
							End If
							Throw_Total_Footer(2) = C2(CDbl(Throw_Total_Footer(2)) + (result_amt1 * (-1)), 2)
						ElseIf result_qty1 > 0 Or result_amt1 > 0 Then
							Listval(1) = C2(result_qty1, 2)
							If Len(Trim(Throw_Total_Footer(1))) = 0 Then
								Throw_Total_Footer(1) = 0
							End If
							Throw_Total_Footer(1) = C2(CDbl(Throw_Total_Footer(1)) + result_qty1, 2)
							Listval(2) = C2(result_amt1, 2)
							If Len(Trim(Throw_Total_Footer(2))) = 0 Then
								Throw_Total_Footer(2) = 0
							End If
							Throw_Total_Footer(2) = C2(CDbl(Throw_Total_Footer(2)) + result_amt1, 2)
						Else
							Listval(1) = ""
							Listval(2) = ""
						End If
					Else
						' Amount-only mode, first month: the cell and footer share index 1. A
						' negative amount is shown and totalled negated, so -1500 is written as
						' 1500 (through C2). A zero amount leaves the cell blank and adds nothing.
						If result_amt1 < 0 Then
							Listval(1) = C2(result_amt1 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(1))) = 0 Then
								Throw_Total_Footer(1) = 0
							End If
							Throw_Total_Footer(1) = C2(CDbl(Throw_Total_Footer(1)) + (result_amt1 * (-1)), 2)
						ElseIf result_amt1 > 0 Then
							Listval(1) = C2(result_amt1, 2)
							If Len(Trim(Throw_Total_Footer(1))) = 0 Then
								Throw_Total_Footer(1) = 0
							End If
							Throw_Total_Footer(1) = C2(CDbl(Throw_Total_Footer(1)) + result_amt1, 2)
						Else
							Listval(1) = ""
						End If
					End If

					' Second month. General rule for month n: in quantity mode the qty sits at
					' 2n-1 and the amount at 2n; in amount-only mode the amount sits at n. For n =
					' 2 that gives 3 and 4, or 2.
					If ReportFilters(3) = "Y" Then
						If result_qty2 < 0 Or result_amt2 < 0 Then
							Listval(3) = C2(result_qty2 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(3))) = 0 Then
								Throw_Total_Footer(3) = 0
							End If
							Throw_Total_Footer(3) = C2(CDbl(Throw_Total_Footer(3)) + (result_qty2 * (-1)), 2)
							Listval(4) = C2(result_amt2 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(4))) = 0 Then
								Throw_Total_Footer(4) = 0
							End If
							Throw_Total_Footer(4) = C2(CDbl(Throw_Total_Footer(4)) + (result_amt2 * (-1)), 2)
						ElseIf result_qty2 > 0 Or result_amt2 > 0 Then
							Listval(3) = C2(result_qty2, 2)
							If Len(Trim(Throw_Total_Footer(3))) = 0 Then
								Throw_Total_Footer(3) = 0
							End If
							Throw_Total_Footer(3) = C2(CDbl(Throw_Total_Footer(3)) + result_qty2, 2)
							Listval(4) = C2(result_amt2, 2)
							If Len(Trim(Throw_Total_Footer(4))) = 0 Then
								Throw_Total_Footer(4) = 0
							End If
							Throw_Total_Footer(4) = C2(CDbl(Throw_Total_Footer(4)) + result_amt2, 2)
						Else
							Listval(3) = ""
							Listval(4) = ""
						End If
					Else
						' Amount-only mode writes index 2 here, the same index the quantity layout
						' uses for the first month's amount. The two layouts never mix within one
						' build, so the shared footer slots do not collide.
						If result_amt2 < 0 Then
							Listval(2) = C2(result_amt2 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(2))) = 0 Then
								Throw_Total_Footer(2) = 0
							End If
							Throw_Total_Footer(2) = C2(CDbl(Throw_Total_Footer(2)) + (result_amt2 * (-1)), 2)
						ElseIf result_amt2 > 0 Then
							Listval(2) = C2(result_amt2, 2)
							If Len(Trim(Throw_Total_Footer(2))) = 0 Then
								Throw_Total_Footer(2) = 0
							End If
							Throw_Total_Footer(2) = C2(CDbl(Throw_Total_Footer(2)) + result_amt2, 2)
						Else
							Listval(2) = ""
						End If
					End If

					' Third month: indexes 5 and 6 in quantity mode, index 3 in amount-only mode.
					' The sign rule and the footer update are the same as for the first month.
					If ReportFilters(3) = "Y" Then
						If result_qty3 < 0 Or result_amt3 < 0 Then
							Listval(5) = C2(result_qty3 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(5))) = 0 Then
								Throw_Total_Footer(5) = 0
							End If
							Throw_Total_Footer(5) = C2(CDbl(Throw_Total_Footer(5)) + (result_qty3 * (-1)), 2)
							Listval(6) = C2(result_amt3 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(6))) = 0 Then
								Throw_Total_Footer(6) = 0
							End If
							Throw_Total_Footer(6) = C2(CDbl(Throw_Total_Footer(6)) + (result_amt3 * (-1)), 2)
						ElseIf result_qty3 > 0 Or result_amt3 > 0 Then
							Listval(5) = C2(result_qty3, 2)
							If Len(Trim(Throw_Total_Footer(5))) = 0 Then
								Throw_Total_Footer(5) = 0
							End If
							Throw_Total_Footer(5) = C2(CDbl(Throw_Total_Footer(5)) + result_qty3, 2)
							Listval(6) = C2(result_amt3, 2)
							If Len(Trim(Throw_Total_Footer(6))) = 0 Then
								Throw_Total_Footer(6) = 0
							End If
							Throw_Total_Footer(6) = C2(CDbl(Throw_Total_Footer(6)) + result_amt3, 2)
						Else
							Listval(5) = ""
							Listval(6) = ""
						End If
					Else
						If result_amt3 < 0 Then
							Listval(3) = C2(result_amt3 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(3))) = 0 Then
								Throw_Total_Footer(3) = 0
							End If
							Throw_Total_Footer(3) = C2(CDbl(Throw_Total_Footer(3)) + (result_amt3 * (-1)), 2)
						ElseIf result_amt3 > 0 Then
							Listval(3) = C2(result_amt3, 2)
							If Len(Trim(Throw_Total_Footer(3))) = 0 Then
								Throw_Total_Footer(3) = 0
							End If
							Throw_Total_Footer(3) = C2(CDbl(Throw_Total_Footer(3)) + result_amt3, 2)
						Else
							Listval(3) = ""
						End If
					End If

					' Fourth month: indexes 7 and 8, or 4. A positive quantity with a zero amount
					' still shows both cells, the amount as its C2 form of zero.
					If ReportFilters(3) = "Y" Then
						If result_qty4 < 0 Or result_amt4 < 0 Then
							Listval(7) = C2(result_qty4 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(7))) = 0 Then
								Throw_Total_Footer(7) = 0
							End If
							Throw_Total_Footer(7) = C2(CDbl(Throw_Total_Footer(7)) + (result_qty4 * (-1)), 2)
							Listval(8) = C2(result_amt4 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(8))) = 0 Then
								Throw_Total_Footer(8) = 0
							End If
							Throw_Total_Footer(8) = C2(CDbl(Throw_Total_Footer(8)) + (result_amt4 * (-1)), 2)
						ElseIf result_qty4 > 0 Or result_amt4 > 0 Then
							Listval(7) = C2(result_qty4, 2)
							If Len(Trim(Throw_Total_Footer(7))) = 0 Then
								Throw_Total_Footer(7) = 0
							End If
							Throw_Total_Footer(7) = C2(CDbl(Throw_Total_Footer(7)) + result_qty4, 2)
							Listval(8) = C2(result_amt4, 2)
							If Len(Trim(Throw_Total_Footer(8))) = 0 Then
								Throw_Total_Footer(8) = 0
							End If
							Throw_Total_Footer(8) = C2(CDbl(Throw_Total_Footer(8)) + result_amt4, 2)
						Else
							Listval(7) = ""
							Listval(8) = ""
						End If
					Else
						If result_amt4 < 0 Then
							Listval(4) = C2(result_amt4 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(4))) = 0 Then
								Throw_Total_Footer(4) = 0
							End If
							Throw_Total_Footer(4) = C2(CDbl(Throw_Total_Footer(4)) + (result_amt4 * (-1)), 2)
						ElseIf result_amt4 > 0 Then
							Listval(4) = C2(result_amt4, 2)
							If Len(Trim(Throw_Total_Footer(4))) = 0 Then
								Throw_Total_Footer(4) = 0
							End If
							Throw_Total_Footer(4) = C2(CDbl(Throw_Total_Footer(4)) + result_amt4, 2)
						Else
							Listval(4) = ""
						End If
					End If

					' Fifth month: indexes 9 and 10, or 5. With books from April these cells hold
					' August.
					If ReportFilters(3) = "Y" Then
						If result_qty5 < 0 Or result_amt5 < 0 Then
							Listval(9) = C2(result_qty5 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(9))) = 0 Then
								Throw_Total_Footer(9) = 0
							End If
							Throw_Total_Footer(9) = C2(CDbl(Throw_Total_Footer(9)) + (result_qty5 * (-1)), 2)
							Listval(10) = C2(result_amt5 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(10))) = 0 Then
								Throw_Total_Footer(10) = 0
							End If
							Throw_Total_Footer(10) = C2(CDbl(Throw_Total_Footer(10)) + (result_amt5 * (-1)), 2)
						ElseIf result_qty5 > 0 Or result_amt5 > 0 Then
							Listval(9) = C2(result_qty5, 2)
							If Len(Trim(Throw_Total_Footer(9))) = 0 Then
								Throw_Total_Footer(9) = 0
							End If
							Throw_Total_Footer(9) = C2(CDbl(Throw_Total_Footer(9)) + result_qty5, 2)
							Listval(10) = C2(result_amt5, 2)
							If Len(Trim(Throw_Total_Footer(10))) = 0 Then
								Throw_Total_Footer(10) = 0
							End If
							Throw_Total_Footer(10) = C2(CDbl(Throw_Total_Footer(10)) + result_amt5, 2)
						Else
							Listval(9) = ""
							Listval(10) = ""
						End If
					Else
						If result_amt5 < 0 Then
							Listval(5) = C2(result_amt5 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(5))) = 0 Then
								Throw_Total_Footer(5) = 0
							End If
							Throw_Total_Footer(5) = C2(CDbl(Throw_Total_Footer(5)) + (result_amt5 * (-1)), 2)
						ElseIf result_amt5 > 0 Then
							Listval(5) = C2(result_amt5, 2)
							If Len(Trim(Throw_Total_Footer(5))) = 0 Then
								Throw_Total_Footer(5) = 0
							End If
							Throw_Total_Footer(5) = C2(CDbl(Throw_Total_Footer(5)) + result_amt5, 2)
						Else
							Listval(5) = ""
						End If
					End If

					' Sixth month: indexes 11 and 12, or 6. Index 12 is also the twelfth month's
					' slot in amount-only mode; only one layout is active at a time.
					If ReportFilters(3) = "Y" Then
						If result_qty6 < 0 Or result_amt6 < 0 Then
							Listval(11) = C2(result_qty6 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(11))) = 0 Then
								Throw_Total_Footer(11) = 0
							End If
							Throw_Total_Footer(11) = C2(CDbl(Throw_Total_Footer(11)) + (result_qty6 * (-1)), 2)
							Listval(12) = C2(result_amt6 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(12))) = 0 Then
								Throw_Total_Footer(12) = 0
							End If
							Throw_Total_Footer(12) = C2(CDbl(Throw_Total_Footer(12)) + (result_amt6 * (-1)), 2)
						ElseIf result_qty6 > 0 Or result_amt6 > 0 Then
							Listval(11) = C2(result_qty6, 2)
							If Len(Trim(Throw_Total_Footer(11))) = 0 Then
								Throw_Total_Footer(11) = 0
							End If
							Throw_Total_Footer(11) = C2(CDbl(Throw_Total_Footer(11)) + result_qty6, 2)
							Listval(12) = C2(result_amt6, 2)
							If Len(Trim(Throw_Total_Footer(12))) = 0 Then
								Throw_Total_Footer(12) = 0
							End If
							Throw_Total_Footer(12) = C2(CDbl(Throw_Total_Footer(12)) + result_amt6, 2)
						Else
							Listval(11) = ""
							Listval(12) = ""
						End If
					Else
						If result_amt6 < 0 Then
							Listval(6) = C2(result_amt6 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(6))) = 0 Then
								Throw_Total_Footer(6) = 0
							End If
							Throw_Total_Footer(6) = C2(CDbl(Throw_Total_Footer(6)) + (result_amt6 * (-1)), 2)
						ElseIf result_amt6 > 0 Then
							Listval(6) = C2(result_amt6, 2)
							If Len(Trim(Throw_Total_Footer(6))) = 0 Then
								Throw_Total_Footer(6) = 0
							End If
							Throw_Total_Footer(6) = C2(CDbl(Throw_Total_Footer(6)) + result_amt6, 2)
						Else
							Listval(6) = ""
						End If
					End If

					' Seventh month: indexes 13 and 14, or 7. Index 13 doubles as the Total Amt
					' slot in amount-only mode, so the two layouts must never be mixed within one
					' build.
					If ReportFilters(3) = "Y" Then
						If result_qty7 < 0 Or result_amt7 < 0 Then
							Listval(13) = C2(result_qty7 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(13))) = 0 Then
								Throw_Total_Footer(13) = 0
							End If
							Throw_Total_Footer(13) = C2(CDbl(Throw_Total_Footer(13)) + (result_qty7 * (-1)), 2)
							Listval(14) = C2(result_amt7 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(14))) = 0 Then
								Throw_Total_Footer(14) = 0
							End If
							Throw_Total_Footer(14) = C2(CDbl(Throw_Total_Footer(14)) + (result_amt7 * (-1)), 2)
						ElseIf result_qty7 > 0 Or result_amt7 > 0 Then
							Listval(13) = C2(result_qty7, 2)
							If Len(Trim(Throw_Total_Footer(13))) = 0 Then
								Throw_Total_Footer(13) = 0
							End If
							Throw_Total_Footer(13) = C2(CDbl(Throw_Total_Footer(13)) + result_qty7, 2)
							Listval(14) = C2(result_amt7, 2)
							If Len(Trim(Throw_Total_Footer(14))) = 0 Then
								Throw_Total_Footer(14) = 0
							End If
							Throw_Total_Footer(14) = C2(CDbl(Throw_Total_Footer(14)) + result_amt7, 2)
						Else
							Listval(13) = ""
							Listval(14) = ""
						End If
					Else
						If result_amt7 < 0 Then
							Listval(7) = C2(result_amt7 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(7))) = 0 Then
								Throw_Total_Footer(7) = 0
							End If
							Throw_Total_Footer(7) = C2(CDbl(Throw_Total_Footer(7)) + (result_amt7 * (-1)), 2)
						ElseIf result_amt7 > 0 Then
							Listval(7) = C2(result_amt7, 2)
							If Len(Trim(Throw_Total_Footer(7))) = 0 Then
								Throw_Total_Footer(7) = 0
							End If
							Throw_Total_Footer(7) = C2(CDbl(Throw_Total_Footer(7)) + result_amt7, 2)
						Else
							Listval(7) = ""
						End If
					End If

					' Eighth month: indexes 15 and 16, or 8. From here on the quantity-mode
					' indexes lie beyond the amount-only column count.
					If ReportFilters(3) = "Y" Then
						If result_qty8 < 0 Or result_amt8 < 0 Then
							Listval(15) = C2(result_qty8 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(15))) = 0 Then
								Throw_Total_Footer(15) = 0
							End If
							Throw_Total_Footer(15) = C2(CDbl(Throw_Total_Footer(15)) + (result_qty8 * (-1)), 2)
							Listval(16) = C2(result_amt8 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(16))) = 0 Then
								Throw_Total_Footer(16) = 0
							End If
							Throw_Total_Footer(16) = C2(CDbl(Throw_Total_Footer(16)) + (result_amt8 * (-1)), 2)
						ElseIf result_qty8 > 0 Or result_amt8 > 0 Then
							Listval(15) = C2(result_qty8, 2)
							If Len(Trim(Throw_Total_Footer(15))) = 0 Then
								Throw_Total_Footer(15) = 0
							End If
							Throw_Total_Footer(15) = C2(CDbl(Throw_Total_Footer(15)) + result_qty8, 2)
							Listval(16) = C2(result_amt8, 2)
							If Len(Trim(Throw_Total_Footer(16))) = 0 Then
								Throw_Total_Footer(16) = 0
							End If
							Throw_Total_Footer(16) = C2(CDbl(Throw_Total_Footer(16)) + result_amt8, 2)
						Else
							Listval(15) = ""
							Listval(16) = ""
						End If
					Else
						If result_amt8 < 0 Then
							Listval(8) = C2(result_amt8 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(8))) = 0 Then
								Throw_Total_Footer(8) = 0
							End If
							Throw_Total_Footer(8) = C2(CDbl(Throw_Total_Footer(8)) + (result_amt8 * (-1)), 2)
						ElseIf result_amt8 > 0 Then
							Listval(8) = C2(result_amt8, 2)
							If Len(Trim(Throw_Total_Footer(8))) = 0 Then
								Throw_Total_Footer(8) = 0
							End If
							Throw_Total_Footer(8) = C2(CDbl(Throw_Total_Footer(8)) + result_amt8, 2)
						Else
							Listval(8) = ""
						End If
					End If

					' Ninth month: indexes 17 and 18, or 9. The footer entries are blank-checked
					' individually, because only the slots that were written before hold a number.
					If ReportFilters(3) = "Y" Then
						If result_qty9 < 0 Or result_amt9 < 0 Then
							Listval(17) = C2(result_qty9 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(17))) = 0 Then
								Throw_Total_Footer(17) = 0
							End If
							Throw_Total_Footer(17) = C2(CDbl(Throw_Total_Footer(17)) + (result_qty9 * (-1)), 2)
							Listval(18) = C2(result_amt9 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(18))) = 0 Then
								Throw_Total_Footer(18) = 0
							End If
							Throw_Total_Footer(18) = C2(CDbl(Throw_Total_Footer(18)) + (result_amt9 * (-1)), 2)
						ElseIf result_qty9 > 0 Or result_amt9 > 0 Then
							Listval(17) = C2(result_qty9, 2)
							If Len(Trim(Throw_Total_Footer(17))) = 0 Then
								Throw_Total_Footer(17) = 0
							End If
							Throw_Total_Footer(17) = C2(CDbl(Throw_Total_Footer(17)) + result_qty9, 2)
							Listval(18) = C2(result_amt9, 2)
							If Len(Trim(Throw_Total_Footer(18))) = 0 Then
								Throw_Total_Footer(18) = 0
							End If
							Throw_Total_Footer(18) = C2(CDbl(Throw_Total_Footer(18)) + result_amt9, 2)
						Else
							Listval(17) = ""
							Listval(18) = ""
						End If
					Else
						If result_amt9 < 0 Then
							Listval(9) = C2(result_amt9 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(9))) = 0 Then
								Throw_Total_Footer(9) = 0
							End If
							Throw_Total_Footer(9) = C2(CDbl(Throw_Total_Footer(9)) + (result_amt9 * (-1)), 2)
						ElseIf result_amt9 > 0 Then
							Listval(9) = C2(result_amt9, 2)
							If Len(Trim(Throw_Total_Footer(9))) = 0 Then
								Throw_Total_Footer(9) = 0
							End If
							Throw_Total_Footer(9) = C2(CDbl(Throw_Total_Footer(9)) + result_amt9, 2)
						Else
							Listval(9) = ""
						End If
					End If

					' Tenth month: indexes 19 and 20, or 10. With books from April this is January
					' of the following calendar year.
					If ReportFilters(3) = "Y" Then
						If result_qty10 < 0 Or result_amt10 < 0 Then
							Listval(19) = C2(result_qty10 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(19))) = 0 Then
								Throw_Total_Footer(19) = 0
							End If
							Throw_Total_Footer(19) = C2(CDbl(Throw_Total_Footer(19)) + (result_qty10 * (-1)), 2)
							Listval(20) = C2(result_amt10 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(20))) = 0 Then
								Throw_Total_Footer(20) = 0
							End If
							Throw_Total_Footer(20) = C2(CDbl(Throw_Total_Footer(20)) + (result_amt10 * (-1)), 2)
						ElseIf result_qty10 > 0 Or result_amt10 > 0 Then
							Listval(19) = C2(result_qty10, 2)
							If Len(Trim(Throw_Total_Footer(19))) = 0 Then
								Throw_Total_Footer(19) = 0
							End If
							Throw_Total_Footer(19) = C2(CDbl(Throw_Total_Footer(19)) + result_qty10, 2)
							Listval(20) = C2(result_amt10, 2)
							If Len(Trim(Throw_Total_Footer(20))) = 0 Then
								Throw_Total_Footer(20) = 0
							End If
							Throw_Total_Footer(20) = C2(CDbl(Throw_Total_Footer(20)) + result_amt10, 2)
						Else
							Listval(19) = ""
							Listval(20) = ""
						End If
					Else
						If result_amt10 < 0 Then
							Listval(10) = C2(result_amt10 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(10))) = 0 Then
								Throw_Total_Footer(10) = 0
							End If
							Throw_Total_Footer(10) = C2(CDbl(Throw_Total_Footer(10)) + (result_amt10 * (-1)), 2)
						ElseIf result_amt10 > 0 Then
							Listval(10) = C2(result_amt10, 2)
							If Len(Trim(Throw_Total_Footer(10))) = 0 Then
								Throw_Total_Footer(10) = 0
							End If
							Throw_Total_Footer(10) = C2(CDbl(Throw_Total_Footer(10)) + result_amt10, 2)
						Else
							Listval(10) = ""
						End If
					End If

					' Eleventh month: indexes 21 and 22, or 11.
					If ReportFilters(3) = "Y" Then
						If result_qty11 < 0 Or result_amt11 < 0 Then
							Listval(21) = C2(result_qty11 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(21))) = 0 Then
								Throw_Total_Footer(21) = 0
							End If
							Throw_Total_Footer(21) = C2(CDbl(Throw_Total_Footer(21)) + (result_qty11 * (-1)), 2)
							Listval(22) = C2(result_amt11 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(22))) = 0 Then
								Throw_Total_Footer(22) = 0
							End If
							Throw_Total_Footer(22) = C2(CDbl(Throw_Total_Footer(22)) + (result_amt11 * (-1)), 2)
						ElseIf result_qty11 > 0 Or result_amt11 > 0 Then
							Listval(21) = C2(result_qty11, 2)
							If Len(Trim(Throw_Total_Footer(21))) = 0 Then
								Throw_Total_Footer(21) = 0
							End If
							Throw_Total_Footer(21) = C2(CDbl(Throw_Total_Footer(21)) + result_qty11, 2)
							Listval(22) = C2(result_amt11, 2)
							If Len(Trim(Throw_Total_Footer(22))) = 0 Then
								Throw_Total_Footer(22) = 0
							End If
							Throw_Total_Footer(22) = C2(CDbl(Throw_Total_Footer(22)) + result_amt11, 2)
						Else
							Listval(21) = ""
							Listval(22) = ""
						End If
					Else
						If result_amt11 < 0 Then
							Listval(11) = C2(result_amt11 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(11))) = 0 Then
								Throw_Total_Footer(11) = 0
							End If
							Throw_Total_Footer(11) = C2(CDbl(Throw_Total_Footer(11)) + (result_amt11 * (-1)), 2)
						ElseIf result_amt11 > 0 Then
							Listval(11) = C2(result_amt11, 2)
							If Len(Trim(Throw_Total_Footer(11))) = 0 Then
								Throw_Total_Footer(11) = 0
							End If
							Throw_Total_Footer(11) = C2(CDbl(Throw_Total_Footer(11)) + result_amt11, 2)
						Else
							Listval(11) = ""
						End If
					End If

					' Twelfth month: indexes 23 and 24, or 12, the last month cells before the
					' totals.
					If ReportFilters(3) = "Y" Then
						If result_qty12 < 0 Or result_amt12 < 0 Then
							Listval(23) = C2(result_qty12 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(23))) = 0 Then
								Throw_Total_Footer(23) = 0
							End If
							Throw_Total_Footer(23) = C2(CDbl(Throw_Total_Footer(23)) + (result_qty12 * (-1)), 2)
							Listval(24) = C2(result_amt12 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(24))) = 0 Then
								Throw_Total_Footer(24) = 0
							End If
							Throw_Total_Footer(24) = C2(CDbl(Throw_Total_Footer(24)) + (result_amt12 * (-1)), 2)
						ElseIf result_qty12 > 0 Or result_amt12 > 0 Then
							Listval(23) = C2(result_qty12, 2)
							If Len(Trim(Throw_Total_Footer(23))) = 0 Then
								Throw_Total_Footer(23) = 0
							End If
							Throw_Total_Footer(23) = C2(CDbl(Throw_Total_Footer(23)) + result_qty12, 2)
							Listval(24) = C2(result_amt12, 2)
							If Len(Trim(Throw_Total_Footer(24))) = 0 Then
								Throw_Total_Footer(24) = 0
							End If
							Throw_Total_Footer(24) = C2(CDbl(Throw_Total_Footer(24)) + result_amt12, 2)
						Else
							Listval(23) = ""
							Listval(24) = ""
						End If
					Else
						If result_amt12 < 0 Then
							Listval(12) = C2(result_amt12 * (-1), 2)
							If Len(Trim(Throw_Total_Footer(12))) = 0 Then
								Throw_Total_Footer(12) = 0
							End If
							Throw_Total_Footer(12) = C2(CDbl(Throw_Total_Footer(12)) + (result_amt12 * (-1)), 2)
						ElseIf result_amt12 > 0 Then
							Listval(12) = C2(result_amt12, 2)
							If Len(Trim(Throw_Total_Footer(12))) = 0 Then
								Throw_Total_Footer(12) = 0
							End If
							Throw_Total_Footer(12) = C2(CDbl(Throw_Total_Footer(12)) + result_amt12, 2)
						Else
							Listval(12) = ""
						End If
					End If

					' Totals: indexes 25 and 26 in quantity mode, 13 in amount-only mode. The sign
					' of the total is tested on its own, from the raw month sums. When months have
					' mixed signs, the Total cell can therefore differ from the sum of the month
					' cells in the same row: amounts -300 and 100 show as 300 and 100, while the
					' total -200 shows as 200.
					If ReportFilters(3) = "Y" Then
						If tot_qty < 0 Or tot_amt < 0 Then
							Listval(25) = C2(tot_qty * (-1), 2)
							If Len(Trim(Throw_Total_Footer(25))) = 0 Then
								Throw_Total_Footer(25) = 0
							End If
							Throw_Total_Footer(25) = C2(CDbl(Throw_Total_Footer(25)) + (tot_qty * (-1)), 2)
							Listval(26) = C2(tot_amt * (-1), 2)
							If Len(Trim(Throw_Total_Footer(26))) = 0 Then
								Throw_Total_Footer(26) = 0
							End If
							Throw_Total_Footer(26) = C2(CDbl(Throw_Total_Footer(26)) + (tot_amt * (-1)), 2)
						ElseIf tot_qty > 0 Or tot_amt > 0 Then
							Listval(25) = C2(tot_qty, 2)
							If Len(Trim(Throw_Total_Footer(25))) = 0 Then
								Throw_Total_Footer(25) = 0
							End If
							Throw_Total_Footer(25) = C2(CDbl(Throw_Total_Footer(25)) + tot_qty, 2)
							Listval(26) = C2(tot_amt, 2)
							If Len(Trim(Throw_Total_Footer(26))) = 0 Then
								Throw_Total_Footer(26) = 0
							End If
							Throw_Total_Footer(26) = C2(CDbl(Throw_Total_Footer(26)) + tot_amt, 2)
						Else
							Listval(25) = ""
							Listval(26) = ""
						End If
					Else
						' Amount-only total at index 13, which is the last visible column in that
						' layout. A zero total leaves it blank even if some month cells are filled
						' with opposite-signed values.
						If tot_amt < 0 Then
							Listval(13) = C2(tot_amt * (-1), 2)
							If Len(Trim(Throw_Total_Footer(13))) = 0 Then
								Throw_Total_Footer(13) = 0
							End If
							Throw_Total_Footer(13) = C2(CDbl(Throw_Total_Footer(13)) + (tot_amt * (-1)), 2)
						ElseIf tot_amt > 0 Then
							Listval(13) = C2(tot_amt, 2)
							If Len(Trim(Throw_Total_Footer(13))) = 0 Then
								Throw_Total_Footer(13) = 0
							End If
							Throw_Total_Footer(13) = C2(CDbl(Throw_Total_Footer(13)) + tot_amt, 2)
						Else
							Listval(13) = ""
						End If
					End If

					' A ListViewItem built from a string array uses the first entry as the item
					' text and the rest as subitems. The whole 101-slot Listval is passed, and the
					' list shows only as many as there are columns.
					lvt = New System.Windows.Forms.ListViewItem(Listval)
					' The Tag text is the handler name, then the group name, then every
					' ReportFilters value, each followed by ";". Worked example: a group named
					' GroupA with filters Y, X, N, Y gives
					' onclickPartywiseGrpMonthSaleAnalysis;GroupA;Y;X;N;Y;.
					lvt.Tag = "onclickPartywiseGrpMonthSaleAnalysis;" & RsHead.Fields("nme").Value & ";"	'Double Click Procedure Name
					' Filters are appended in index order, so splitting the Tag on ";" puts filter
					' k at position k + 2, after the handler name and the group name.
					For cnt As Integer = 0 To ReportFilters.Count - 1
						lvt.Tag &= ReportFilters(cnt) & ";"
					Next cnt
					' Rows are added in the group-name order of the outer query, one per visited
					' group in this branch.
					MastList.Items.Add(lvt)
				Else
					' Filtered mode: the group is listed only when its total quantity or total
					' amount is non-zero. A group whose months cancel out to zero in both totals
					' is left out, even though individual months had entries.
					If Not (tot_qty = 0) Or Not (tot_amt = 0) Then
						Listval(0) = RsHead.Fields("nme").Value

						' From here down to the Add, the cell and footer logic repeats the
						' show-all branch with the same index mapping. A change to the layout or
						' to the sign rule has to be made in both branches, or the two modes will
						' disagree.
						If ReportFilters(3) = "Y" Then
							If result_qty1 < 0 Or result_amt1 < 0 Then
								Listval(1) = C2(result_qty1 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(1))) = 0 Then
									Throw_Total_Footer(1) = 0
								End If
								Throw_Total_Footer(1) = C2(CDbl(Throw_Total_Footer(1)) + (result_qty1 * (-1)), 2)
								Listval(2) = C2(result_amt1 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(2))) = 0 Then
									Throw_Total_Footer(2) = 0
								End If
								Throw_Total_Footer(2) = C2(CDbl(Throw_Total_Footer(2)) + (result_amt1 * (-1)), 2)
							ElseIf result_qty1 > 0 Or result_amt1 > 0 Then
								Listval(1) = C2(result_qty1, 2)
								If Len(Trim(Throw_Total_Footer(1))) = 0 Then
									Throw_Total_Footer(1) = 0
								End If
								Throw_Total_Footer(1) = C2(CDbl(Throw_Total_Footer(1)) + result_qty1, 2)
								Listval(2) = C2(result_amt1, 2)
								If Len(Trim(Throw_Total_Footer(2))) = 0 Then
									Throw_Total_Footer(2) = 0
								End If
								Throw_Total_Footer(2) = C2(CDbl(Throw_Total_Footer(2)) + result_amt1, 2)
							Else
								Listval(1) = ""
								Listval(2) = ""
							End If
						Else
							' Amount-only first month, as in the show-all branch: index 1, with a
							' negative amount shown and totalled negated.
							If result_amt1 < 0 Then
								Listval(1) = C2(result_amt1 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(1))) = 0 Then
									Throw_Total_Footer(1) = 0
								End If
								Throw_Total_Footer(1) = C2(CDbl(Throw_Total_Footer(1)) + (result_amt1 * (-1)), 2)
							ElseIf result_amt1 > 0 Then
								Listval(1) = C2(result_amt1, 2)
								If Len(Trim(Throw_Total_Footer(1))) = 0 Then
									Throw_Total_Footer(1) = 0
								End If
								Throw_Total_Footer(1) = C2(CDbl(Throw_Total_Footer(1)) + result_amt1, 2)
							Else
								Listval(1) = ""
							End If
						End If

						' Second month again: indexes 3 and 4 in quantity mode, or 2 in
						' amount-only mode.
						If ReportFilters(3) = "Y" Then
							If result_qty2 < 0 Or result_amt2 < 0 Then
								Listval(3) = C2(result_qty2 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(3))) = 0 Then
									Throw_Total_Footer(3) = 0
								End If
								Throw_Total_Footer(3) = C2(CDbl(Throw_Total_Footer(3)) + (result_qty2 * (-1)), 2)
								Listval(4) = C2(result_amt2 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(4))) = 0 Then
									Throw_Total_Footer(4) = 0
								End If
								Throw_Total_Footer(4) = C2(CDbl(Throw_Total_Footer(4)) + (result_amt2 * (-1)), 2)
							ElseIf result_qty2 > 0 Or result_amt2 > 0 Then
								Listval(3) = C2(result_qty2, 2)
								If Len(Trim(Throw_Total_Footer(3))) = 0 Then
									Throw_Total_Footer(3) = 0
								End If
								Throw_Total_Footer(3) = C2(CDbl(Throw_Total_Footer(3)) + result_qty2, 2)
								Listval(4) = C2(result_amt2, 2)
								If Len(Trim(Throw_Total_Footer(4))) = 0 Then
									Throw_Total_Footer(4) = 0
								End If
								Throw_Total_Footer(4) = C2(CDbl(Throw_Total_Footer(4)) + result_amt2, 2)
							Else
								Listval(3) = ""
								Listval(4) = ""
							End If
						Else
							If result_amt2 < 0 Then
								Listval(2) = C2(result_amt2 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(2))) = 0 Then
									Throw_Total_Footer(2) = 0
								End If
								Throw_Total_Footer(2) = C2(CDbl(Throw_Total_Footer(2)) + (result_amt2 * (-1)), 2)
							ElseIf result_amt2 > 0 Then
								Listval(2) = C2(result_amt2, 2)
								If Len(Trim(Throw_Total_Footer(2))) = 0 Then
									Throw_Total_Footer(2) = 0
								End If
								Throw_Total_Footer(2) = C2(CDbl(Throw_Total_Footer(2)) + result_amt2, 2)
							Else
								Listval(2) = ""
							End If
						End If

						' Third month: indexes 5 and 6, or 3. Groups that reach this point have a
						' non-zero total, but individual months can still be zero and blank.
						If ReportFilters(3) = "Y" Then
							If result_qty3 < 0 Or result_amt3 < 0 Then
								Listval(5) = C2(result_qty3 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(5))) = 0 Then
									Throw_Total_Footer(5) = 0
								End If
								Throw_Total_Footer(5) = C2(CDbl(Throw_Total_Footer(5)) + (result_qty3 * (-1)), 2)
								Listval(6) = C2(result_amt3 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(6))) = 0 Then
									Throw_Total_Footer(6) = 0
								End If
								Throw_Total_Footer(6) = C2(CDbl(Throw_Total_Footer(6)) + (result_amt3 * (-1)), 2)
							ElseIf result_qty3 > 0 Or result_amt3 > 0 Then
								Listval(5) = C2(result_qty3, 2)
								If Len(Trim(Throw_Total_Footer(5))) = 0 Then
									Throw_Total_Footer(5) = 0
								End If
								Throw_Total_Footer(5) = C2(CDbl(Throw_Total_Footer(5)) + result_qty3, 2)
								Listval(6) = C2(result_amt3, 2)
								If Len(Trim(Throw_Total_Footer(6))) = 0 Then
									Throw_Total_Footer(6) = 0
								End If
								Throw_Total_Footer(6) = C2(CDbl(Throw_Total_Footer(6)) + result_amt3, 2)
							Else
								Listval(5) = ""
								Listval(6) = ""
							End If
						Else
							If result_amt3 < 0 Then
								Listval(3) = C2(result_amt3 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(3))) = 0 Then
									Throw_Total_Footer(3) = 0
								End If
								Throw_Total_Footer(3) = C2(CDbl(Throw_Total_Footer(3)) + (result_amt3 * (-1)), 2)
							ElseIf result_amt3 > 0 Then
								Listval(3) = C2(result_amt3, 2)
								If Len(Trim(Throw_Total_Footer(3))) = 0 Then
									Throw_Total_Footer(3) = 0
								End If
								Throw_Total_Footer(3) = C2(CDbl(Throw_Total_Footer(3)) + result_amt3, 2)
							Else
								Listval(3) = ""
							End If
						End If

						' Fourth month: indexes 7 and 8, or 4.
						If ReportFilters(3) = "Y" Then
							If result_qty4 < 0 Or result_amt4 < 0 Then
								Listval(7) = C2(result_qty4 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(7))) = 0 Then
									Throw_Total_Footer(7) = 0
								End If
								Throw_Total_Footer(7) = C2(CDbl(Throw_Total_Footer(7)) + (result_qty4 * (-1)), 2)
								Listval(8) = C2(result_amt4 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(8))) = 0 Then
									Throw_Total_Footer(8) = 0
								End If
								Throw_Total_Footer(8) = C2(CDbl(Throw_Total_Footer(8)) + (result_amt4 * (-1)), 2)
							ElseIf result_qty4 > 0 Or result_amt4 > 0 Then
								Listval(7) = C2(result_qty4, 2)
								If Len(Trim(Throw_Total_Footer(7))) = 0 Then
									Throw_Total_Footer(7) = 0
								End If
								Throw_Total_Footer(7) = C2(CDbl(Throw_Total_Footer(7)) + result_qty4, 2)
								Listval(8) = C2(result_amt4, 2)
								If Len(Trim(Throw_Total_Footer(8))) = 0 Then
									Throw_Total_Footer(8) = 0
								End If
								Throw_Total_Footer(8) = C2(CDbl(Throw_Total_Footer(8)) + result_amt4, 2)
							Else
								Listval(7) = ""
								Listval(8) = ""
							End If
						Else
							If result_amt4 < 0 Then
								Listval(4) = C2(result_amt4 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(4))) = 0 Then
									Throw_Total_Footer(4) = 0
								End If
								Throw_Total_Footer(4) = C2(CDbl(Throw_Total_Footer(4)) + (result_amt4 * (-1)), 2)
							ElseIf result_amt4 > 0 Then
								Listval(4) = C2(result_amt4, 2)
								If Len(Trim(Throw_Total_Footer(4))) = 0 Then
									Throw_Total_Footer(4) = 0
								End If
								Throw_Total_Footer(4) = C2(CDbl(Throw_Total_Footer(4)) + result_amt4, 2)
							Else
								Listval(4) = ""
							End If
						End If

						' Fifth month: indexes 9 and 10, or 5.
						If ReportFilters(3) = "Y" Then
							If result_qty5 < 0 Or result_amt5 < 0 Then
								Listval(9) = C2(result_qty5 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(9))) = 0 Then
									Throw_Total_Footer(9) = 0
								End If
								Throw_Total_Footer(9) = C2(CDbl(Throw_Total_Footer(9)) + (result_qty5 * (-1)), 2)
								Listval(10) = C2(result_amt5 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(10))) = 0 Then
									Throw_Total_Footer(10) = 0
								End If
								Throw_Total_Footer(10) = C2(CDbl(Throw_Total_Footer(10)) + (result_amt5 * (-1)), 2)
							ElseIf result_qty5 > 0 Or result_amt5 > 0 Then
								Listval(9) = C2(result_qty5, 2)
								If Len(Trim(Throw_Total_Footer(9))) = 0 Then
									Throw_Total_Footer(9) = 0
								End If
								Throw_Total_Footer(9) = C2(CDbl(Throw_Total_Footer(9)) + result_qty5, 2)
								Listval(10) = C2(result_amt5, 2)
								If Len(Trim(Throw_Total_Footer(10))) = 0 Then
									Throw_Total_Footer(10) = 0
								End If
								Throw_Total_Footer(10) = C2(CDbl(Throw_Total_Footer(10)) + result_amt5, 2)
							Else
								Listval(9) = ""
								Listval(10) = ""
							End If
						Else
							If result_amt5 < 0 Then
								Listval(5) = C2(result_amt5 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(5))) = 0 Then
									Throw_Total_Footer(5) = 0
								End If
								Throw_Total_Footer(5) = C2(CDbl(Throw_Total_Footer(5)) + (result_amt5 * (-1)), 2)
							ElseIf result_amt5 > 0 Then
								Listval(5) = C2(result_amt5, 2)
								If Len(Trim(Throw_Total_Footer(5))) = 0 Then
									Throw_Total_Footer(5) = 0
								End If
								Throw_Total_Footer(5) = C2(CDbl(Throw_Total_Footer(5)) + result_amt5, 2)
							Else
								Listval(5) = ""
							End If
						End If

						' Sixth month: indexes 11 and 12, or 6.
						If ReportFilters(3) = "Y" Then
							If result_qty6 < 0 Or result_amt6 < 0 Then
								Listval(11) = C2(result_qty6 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(11))) = 0 Then
									Throw_Total_Footer(11) = 0
								End If
								Throw_Total_Footer(11) = C2(CDbl(Throw_Total_Footer(11)) + (result_qty6 * (-1)), 2)
								Listval(12) = C2(result_amt6 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(12))) = 0 Then
									Throw_Total_Footer(12) = 0
								End If
								Throw_Total_Footer(12) = C2(CDbl(Throw_Total_Footer(12)) + (result_amt6 * (-1)), 2)
							ElseIf result_qty6 > 0 Or result_amt6 > 0 Then
								Listval(11) = C2(result_qty6, 2)
								If Len(Trim(Throw_Total_Footer(11))) = 0 Then
									Throw_Total_Footer(11) = 0
								End If
								Throw_Total_Footer(11) = C2(CDbl(Throw_Total_Footer(11)) + result_qty6, 2)
								Listval(12) = C2(result_amt6, 2)
								If Len(Trim(Throw_Total_Footer(12))) = 0 Then
									Throw_Total_Footer(12) = 0
								End If
								Throw_Total_Footer(12) = C2(CDbl(Throw_Total_Footer(12)) + result_amt6, 2)
							Else
								Listval(11) = ""
								Listval(12) = ""
							End If
						Else
							If result_amt6 < 0 Then
								Listval(6) = C2(result_amt6 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(6))) = 0 Then
									Throw_Total_Footer(6) = 0
								End If
								Throw_Total_Footer(6) = C2(CDbl(Throw_Total_Footer(6)) + (result_amt6 * (-1)), 2)
							ElseIf result_amt6 > 0 Then
								Listval(6) = C2(result_amt6, 2)
								If Len(Trim(Throw_Total_Footer(6))) = 0 Then
									Throw_Total_Footer(6) = 0
								End If
								Throw_Total_Footer(6) = C2(CDbl(Throw_Total_Footer(6)) + result_amt6, 2)
							Else
								Listval(6) = ""
							End If
						End If

						' Seventh month: indexes 13 and 14, or 7. As in the show-all branch, index
						' 13 is the amount-only total slot as well.
						If ReportFilters(3) = "Y" Then
							If result_qty7 < 0 Or result_amt7 < 0 Then
								Listval(13) = C2(result_qty7 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(13))) = 0 Then
									Throw_Total_Footer(13) = 0
								End If
								Throw_Total_Footer(13) = C2(CDbl(Throw_Total_Footer(13)) + (result_qty7 * (-1)), 2)
								Listval(14) = C2(result_amt7 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(14))) = 0 Then
									Throw_Total_Footer(14) = 0
								End If
								Throw_Total_Footer(14) = C2(CDbl(Throw_Total_Footer(14)) + (result_amt7 * (-1)), 2)
							ElseIf result_qty7 > 0 Or result_amt7 > 0 Then
								Listval(13) = C2(result_qty7, 2)
								If Len(Trim(Throw_Total_Footer(13))) = 0 Then
									Throw_Total_Footer(13) = 0
								End If
								Throw_Total_Footer(13) = C2(CDbl(Throw_Total_Footer(13)) + result_qty7, 2)
								Listval(14) = C2(result_amt7, 2)
								If Len(Trim(Throw_Total_Footer(14))) = 0 Then
									Throw_Total_Footer(14) = 0
								End If
								Throw_Total_Footer(14) = C2(CDbl(Throw_Total_Footer(14)) + result_amt7, 2)
							Else
								Listval(13) = ""
								Listval(14) = ""
							End If
						Else
							If result_amt7 < 0 Then
								Listval(7) = C2(result_amt7 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(7))) = 0 Then
									Throw_Total_Footer(7) = 0
								End If
								Throw_Total_Footer(7) = C2(CDbl(Throw_Total_Footer(7)) + (result_amt7 * (-1)), 2)
							ElseIf result_amt7 > 0 Then
								Listval(7) = C2(result_amt7, 2)
								If Len(Trim(Throw_Total_Footer(7))) = 0 Then
									Throw_Total_Footer(7) = 0
								End If
								Throw_Total_Footer(7) = C2(CDbl(Throw_Total_Footer(7)) + result_amt7, 2)
							Else
								Listval(7) = ""
							End If
						End If

						' Eighth month: indexes 15 and 16, or 8.
						If ReportFilters(3) = "Y" Then
							If result_qty8 < 0 Or result_amt8 < 0 Then
								Listval(15) = C2(result_qty8 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(15))) = 0 Then
									Throw_Total_Footer(15) = 0
								End If
								Throw_Total_Footer(15) = C2(CDbl(Throw_Total_Footer(15)) + (result_qty8 * (-1)), 2)
								Listval(16) = C2(result_amt8 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(16))) = 0 Then
									Throw_Total_Footer(16) = 0
								End If
								Throw_Total_Footer(16) = C2(CDbl(Throw_Total_Footer(16)) + (result_amt8 * (-1)), 2)
							ElseIf result_qty8 > 0 Or result_amt8 > 0 Then
								Listval(15) = C2(result_qty8, 2)
								If Len(Trim(Throw_Total_Footer(15))) = 0 Then
									Throw_Total_Footer(15) = 0
								End If
								Throw_Total_Footer(15) = C2(CDbl(Throw_Total_Footer(15)) + result_qty8, 2)
								Listval(16) = C2(result_amt8, 2)
								If Len(Trim(Throw_Total_Footer(16))) = 0 Then
									Throw_Total_Footer(16) = 0
								End If
								Throw_Total_Footer(16) = C2(CDbl(Throw_Total_Footer(16)) + result_amt8, 2)
							Else
								Listval(15) = ""
								Listval(16) = ""
							End If
						Else
							If result_amt8 < 0 Then
								Listval(8) = C2(result_amt8 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(8))) = 0 Then
									Throw_Total_Footer(8) = 0
								End If
								Throw_Total_Footer(8) = C2(CDbl(Throw_Total_Footer(8)) + (result_amt8 * (-1)), 2)
							ElseIf result_amt8 > 0 Then
								Listval(8) = C2(result_amt8, 2)
								If Len(Trim(Throw_Total_Footer(8))) = 0 Then
									Throw_Total_Footer(8) = 0
								End If
								Throw_Total_Footer(8) = C2(CDbl(Throw_Total_Footer(8)) + result_amt8, 2)
							Else
								Listval(8) = ""
							End If
						End If

						' Ninth month: indexes 17 and 18, or 9.
						If ReportFilters(3) = "Y" Then
							If result_qty9 < 0 Or result_amt9 < 0 Then
								Listval(17) = C2(result_qty9 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(17))) = 0 Then
									Throw_Total_Footer(17) = 0
								End If
								Throw_Total_Footer(17) = C2(CDbl(Throw_Total_Footer(17)) + (result_qty9 * (-1)), 2)
								Listval(18) = C2(result_amt9 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(18))) = 0 Then
									Throw_Total_Footer(18) = 0
								End If
								Throw_Total_Footer(18) = C2(CDbl(Throw_Total_Footer(18)) + (result_amt9 * (-1)), 2)
							ElseIf result_qty9 > 0 Or result_amt9 > 0 Then
								Listval(17) = C2(result_qty9, 2)
								If Len(Trim(Throw_Total_Footer(17))) = 0 Then
									Throw_Total_Footer(17) = 0
								End If
								Throw_Total_Footer(17) = C2(CDbl(Throw_Total_Footer(17)) + result_qty9, 2)
								Listval(18) = C2(result_amt9, 2)
								If Len(Trim(Throw_Total_Footer(18))) = 0 Then
									Throw_Total_Footer(18) = 0
								End If
								Throw_Total_Footer(18) = C2(CDbl(Throw_Total_Footer(18)) + result_amt9, 2)
							Else
								Listval(17) = ""
								Listval(18) = ""
							End If
						Else
							If result_amt9 < 0 Then
								Listval(9) = C2(result_amt9 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(9))) = 0 Then
									Throw_Total_Footer(9) = 0
								End If
								Throw_Total_Footer(9) = C2(CDbl(Throw_Total_Footer(9)) + (result_amt9 * (-1)), 2)
							ElseIf result_amt9 > 0 Then
								Listval(9) = C2(result_amt9, 2)
								If Len(Trim(Throw_Total_Footer(9))) = 0 Then
									Throw_Total_Footer(9) = 0
								End If
								Throw_Total_Footer(9) = C2(CDbl(Throw_Total_Footer(9)) + result_amt9, 2)
							Else
								Listval(9) = ""
							End If
						End If

						' Tenth month: indexes 19 and 20, or 10.
						If ReportFilters(3) = "Y" Then
							If result_qty10 < 0 Or result_amt10 < 0 Then
								Listval(19) = C2(result_qty10 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(19))) = 0 Then
									Throw_Total_Footer(19) = 0
								End If
								Throw_Total_Footer(19) = C2(CDbl(Throw_Total_Footer(19)) + (result_qty10 * (-1)), 2)
								Listval(20) = C2(result_amt10 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(20))) = 0 Then
									Throw_Total_Footer(20) = 0
								End If
								Throw_Total_Footer(20) = C2(CDbl(Throw_Total_Footer(20)) + (result_amt10 * (-1)), 2)
							ElseIf result_qty10 > 0 Or result_amt10 > 0 Then
								Listval(19) = C2(result_qty10, 2)
								If Len(Trim(Throw_Total_Footer(19))) = 0 Then
									Throw_Total_Footer(19) = 0
								End If
								Throw_Total_Footer(19) = C2(CDbl(Throw_Total_Footer(19)) + result_qty10, 2)
								Listval(20) = C2(result_amt10, 2)
								If Len(Trim(Throw_Total_Footer(20))) = 0 Then
									Throw_Total_Footer(20) = 0
								End If
								Throw_Total_Footer(20) = C2(CDbl(Throw_Total_Footer(20)) + result_amt10, 2)
							Else
								Listval(19) = ""
								Listval(20) = ""
							End If
						Else
							If result_amt10 < 0 Then
								Listval(10) = C2(result_amt10 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(10))) = 0 Then
									Throw_Total_Footer(10) = 0
								End If
								Throw_Total_Footer(10) = C2(CDbl(Throw_Total_Footer(10)) + (result_amt10 * (-1)), 2)
							ElseIf result_amt10 > 0 Then
								Listval(10) = C2(result_amt10, 2)
								If Len(Trim(Throw_Total_Footer(10))) = 0 Then
									Throw_Total_Footer(10) = 0
								End If
								Throw_Total_Footer(10) = C2(CDbl(Throw_Total_Footer(10)) + result_amt10, 2)
							Else
								Listval(10) = ""
							End If
						End If

						' Eleventh month: indexes 21 and 22, or 11.
						If ReportFilters(3) = "Y" Then
							If result_qty11 < 0 Or result_amt11 < 0 Then
								Listval(21) = C2(result_qty11 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(21))) = 0 Then
									Throw_Total_Footer(21) = 0
								End If
								Throw_Total_Footer(21) = C2(CDbl(Throw_Total_Footer(21)) + (result_qty11 * (-1)), 2)
								Listval(22) = C2(result_amt11 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(22))) = 0 Then
									Throw_Total_Footer(22) = 0
								End If
								Throw_Total_Footer(22) = C2(CDbl(Throw_Total_Footer(22)) + (result_amt11 * (-1)), 2)
							ElseIf result_qty11 > 0 Or result_amt11 > 0 Then
								Listval(21) = C2(result_qty11, 2)
								If Len(Trim(Throw_Total_Footer(21))) = 0 Then
									Throw_Total_Footer(21) = 0
								End If
								Throw_Total_Footer(21) = C2(CDbl(Throw_Total_Footer(21)) + result_qty11, 2)
								Listval(22) = C2(result_amt11, 2)
								If Len(Trim(Throw_Total_Footer(22))) = 0 Then
									Throw_Total_Footer(22) = 0
								End If
								Throw_Total_Footer(22) = C2(CDbl(Throw_Total_Footer(22)) + result_amt11, 2)
							Else
								Listval(21) = ""
								Listval(22) = ""
							End If
						Else
							If result_amt11 < 0 Then
								Listval(11) = C2(result_amt11 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(11))) = 0 Then
									Throw_Total_Footer(11) = 0
								End If
								Throw_Total_Footer(11) = C2(CDbl(Throw_Total_Footer(11)) + (result_amt11 * (-1)), 2)
							ElseIf result_amt11 > 0 Then
								Listval(11) = C2(result_amt11, 2)
								If Len(Trim(Throw_Total_Footer(11))) = 0 Then
									Throw_Total_Footer(11) = 0
								End If
								Throw_Total_Footer(11) = C2(CDbl(Throw_Total_Footer(11)) + result_amt11, 2)
							Else
								Listval(11) = ""
							End If
						End If

						' Twelfth month: indexes 23 and 24, or 12.
						If ReportFilters(3) = "Y" Then
							If result_qty12 < 0 Or result_amt12 < 0 Then
								Listval(23) = C2(result_qty12 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(23))) = 0 Then
									Throw_Total_Footer(23) = 0
								End If
								Throw_Total_Footer(23) = C2(CDbl(Throw_Total_Footer(23)) + (result_qty12 * (-1)), 2)
								Listval(24) = C2(result_amt12 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(24))) = 0 Then
									Throw_Total_Footer(24) = 0
								End If
								Throw_Total_Footer(24) = C2(CDbl(Throw_Total_Footer(24)) + (result_amt12 * (-1)), 2)
							ElseIf result_qty12 > 0 Or result_amt12 > 0 Then
								Listval(23) = C2(result_qty12, 2)
								If Len(Trim(Throw_Total_Footer(23))) = 0 Then
									Throw_Total_Footer(23) = 0
								End If
								Throw_Total_Footer(23) = C2(CDbl(Throw_Total_Footer(23)) + result_qty12, 2)
								Listval(24) = C2(result_amt12, 2)
								If Len(Trim(Throw_Total_Footer(24))) = 0 Then
									Throw_Total_Footer(24) = 0
								End If
								Throw_Total_Footer(24) = C2(CDbl(Throw_Total_Footer(24)) + result_amt12, 2)
							Else
								Listval(23) = ""
								Listval(24) = ""
							End If
						Else
							If result_amt12 < 0 Then
								Listval(12) = C2(result_amt12 * (-1), 2)
								If Len(Trim(Throw_Total_Footer(12))) = 0 Then
									Throw_Total_Footer(12) = 0
								End If
								Throw_Total_Footer(12) = C2(CDbl(Throw_Total_Footer(12)) + (result_amt12 * (-1)), 2)
							ElseIf result_amt12 > 0 Then
								Listval(12) = C2(result_amt12, 2)
								If Len(Trim(Throw_Total_Footer(12))) = 0 Then
									Throw_Total_Footer(12) = 0
								End If
								Throw_Total_Footer(12) = C2(CDbl(Throw_Total_Footer(12)) + result_amt12, 2)
							Else
								Listval(12) = ""
							End If
						End If

						' Totals in filtered mode. This branch is reached only when at least one
						' total is non-zero, so the blank Else case here happens only in quantity
						' mode with one total zero and the other negative-free and non-positive,
						' which cannot occur. In practice at least one total cell is always
						' written.
						If ReportFilters(3) = "Y" Then
							If tot_qty < 0 Or tot_amt < 0 Then
								Listval(25) = C2(tot_qty * (-1), 2)
								If Len(Trim(Throw_Total_Footer(25))) = 0 Then
									Throw_Total_Footer(25) = 0
								End If
								Throw_Total_Footer(25) = C2(CDbl(Throw_Total_Footer(25)) + (tot_qty * (-1)), 2)
								Listval(26) = C2(tot_amt * (-1), 2)
								If Len(Trim(Throw_Total_Footer(26))) = 0 Then
									Throw_Total_Footer(26) = 0
								End If
								Throw_Total_Footer(26) = C2(CDbl(Throw_Total_Footer(26)) + (tot_amt * (-1)), 2)
							ElseIf tot_qty > 0 Or tot_amt > 0 Then
								Listval(25) = C2(tot_qty, 2)
								If Len(Trim(Throw_Total_Footer(25))) = 0 Then
									Throw_Total_Footer(25) = 0
								End If
								Throw_Total_Footer(25) = C2(CDbl(Throw_Total_Footer(25)) + tot_qty, 2)
								Listval(26) = C2(tot_amt, 2)
								If Len(Trim(Throw_Total_Footer(26))) = 0 Then
									Throw_Total_Footer(26) = 0
								End If
								Throw_Total_Footer(26) = C2(CDbl(Throw_Total_Footer(26)) + tot_amt, 2)
							Else
								Listval(25) = ""
								Listval(26) = ""
							End If
						Else
							' Amount-only total at index 13. In filtered mode it can still be
							' blank when the amount total is zero but the quantity total is not.
							If tot_amt < 0 Then
								Listval(13) = C2(tot_amt * (-1), 2)
								If Len(Trim(Throw_Total_Footer(13))) = 0 Then
									Throw_Total_Footer(13) = 0
								End If
								Throw_Total_Footer(13) = C2(CDbl(Throw_Total_Footer(13)) + (tot_amt * (-1)), 2)
							ElseIf tot_amt > 0 Then
								Listval(13) = C2(tot_amt, 2)
								If Len(Trim(Throw_Total_Footer(13))) = 0 Then
									Throw_Total_Footer(13) = 0
								End If
								Throw_Total_Footer(13) = C2(CDbl(Throw_Total_Footer(13)) + tot_amt, 2)
							Else
								Listval(13) = ""
							End If
						End If

						' The item is built from the same Listval array as in the show-all branch,
						' so every slot the layout does not use stays blank.
						lvt = New System.Windows.Forms.ListViewItem(Listval)
						' The Tag has the same format as in the show-all branch: handler name,
						' group name, then each filter value, each followed by ";".
						lvt.Tag = "onclickPartywiseGrpMonthSaleAnalysis;" & RsHead.Fields("nme").Value & ";"	'Double Click Procedure Name
						For cnt As Integer = 0 To ReportFilters.Count - 1
							lvt.Tag &= ReportFilters(cnt) & ";"
						Next cnt
						MastList.Items.Add(lvt)
					End If
				End If
				' Moves to the next group. A cancel exits the loop before this point, leaving any
				' remaining groups unlisted.
				RsHead.MoveNext()
			Loop
		End If
		' Runs on both paths: after a completed or cancelled build, and after the cancel path
		' itself. Both flags are left True whichever path ran.
		AppGlobals.tmpentercnt = True
		AppGlobals.reportAbort = True
		' Hiding the bar here covers both the build path and the cancel path, which also hid it
		' earlier.
		PrgressBar.Visible = False
		System.Windows.Forms.Application.DoEvents()
	End Sub
End Class
