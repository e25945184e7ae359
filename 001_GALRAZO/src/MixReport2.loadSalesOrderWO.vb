' Fills a ListView with voucher-item lines of voucher type 12 and record type 3 that fall in a
' chosen date range, one row per grouped item line, with quantities and amounts summed per item in
' main, alternate or sub units. One method does all the work. It lays out columns and header
' labels from the ReportFilters slots, builds one SQL statement along the same filter branches,
' and runs it through RsSrvrFilt. It then walks the recordset and writes cells with a moving
' column cursor. Totals build up in the caller's Throw_Total_Footer array, and shared AppGlobals
' flags plus the caller's ReportReload flag control reruns and aborts.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Management
Imports System.Data.SqlDbType
Imports System.Runtime.InteropServices
Partial Public Class MixReport2
	''' <summary>
	''' Every argument is ByRef, so label texts, list contents, the totals array and ReportReload
	''' are changed in place. ReportFilters is read only by position: 0 drives the item-code filter
	''' and the column layout, 1 and 2 its group or name, 3 the party filter, 4 and 5 its group or
	''' name, 6 to 8 MC scope, group and name, 9 to 11 bin scope, MC and bin name, 12 and 13 the
	''' date range, 14 the item column to show, 15 the unit mode, 16 Y for price and amount, and 17
	''' Due to filter on due date.
	''' </summary>
	Public Sub loadSalesOrderWO(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
		' A call made while the refresh box is ticked and an earlier run has already set
		' ReportReload skips the whole rebuild. Nothing is queried and the list keeps its current
		' rows, but execution still falls through to the common tail that formats the list and
		' adds the footer row.
		If RefreshReport.Checked And ReportReload = True Then
			' Sets the same flags the common tail sets, hides the progress bar and pumps pending
			' window messages so the hidden bar is redrawn before the tail runs.
			AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
		Else
			' Marks the report as loaded, so the next call with the refresh box ticked takes the
			' early branch above instead of running the query again.
			ReportReload = True
			' Caption for the report heading; it is the same for every filter combination.
			LableHading.Text = "Sale w/o Orders"
			' Columns are cleared as well as items because the column set depends on slots 0, 15
			' and 16 and is rebuilt below. Refresh repaints the emptied control before the slow
			' query starts.
			MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
			' The totals array is handed over together with the labels. The row loop treats any
			' blank total entry as zero, so a column's total starts fresh only if its entry is
			' blank or zero when the loop begins.
			clearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
			clearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
			' The column layout here must match the cell layout in the row loop exactly, because
			' cells are placed by position. These four item scopes get a Party Name column. Any
			' other value of slot 0, such as ONE, omits it, and the loop likewise skips pname.
			' Example: ALL with unit mode All and prices on gives 4 + 3 × 4 = 16 columns, indices
			' 0 to 15.
			If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
				MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
				MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
				MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
				MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
				' Unit mode All shows the main, alternate and sub groups side by side. Each group
				' is a quantity and a unit, plus a price and an amount when slot 16 is Y, so each
				' group is 2 or 4 columns wide.
				If ReportFilters(15) = "All" Then
					MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
					MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
					' Price and Amount columns appear only when slot 16 is exactly Y. The row loop
					' uses the same test to decide whether to write those two cells, which keeps
					' the widths equal.
					If ReportFilters(16) = "Y" Then
						MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
						MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
					End If
					MastList.Columns.Add("ALt. Qty.", 100, HorizontalAlignment.Right)
					MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
					If ReportFilters(16) = "Y" Then
						MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
						MastList.Columns.Add("Alt. Amount", 100, HorizontalAlignment.Right)
					End If
					MastList.Columns.Add("Sub. Qty.", 100, HorizontalAlignment.Right)
					MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Left)
					If ReportFilters(16) = "Y" Then
						MastList.Columns.Add("Sub. Price", 100, HorizontalAlignment.Right)
						MastList.Columns.Add("Sub. Amount", 100, HorizontalAlignment.Right)
					End If
				Else
					' Any unit mode other than All shows one generic quantity group. For Main,
					' Alternate or Sub the query returns the chosen unit's figures under the
					' aliases qty1 and unit.
					MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
					MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
					If ReportFilters(16) = "Y" Then
						MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
						MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
					End If
				End If
			Else
				' Same layout without the Party Name column, so the unit groups start at index 3
				' instead of 4. Example: ONE with unit mode Main and prices on gives 7 columns,
				' indices 0 to 6.
				MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
				MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
				MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
				If ReportFilters(15) = "All" Then
					MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
					MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
					If ReportFilters(16) = "Y" Then
						MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
						MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
					End If
					MastList.Columns.Add("ALt. Qty.", 100, HorizontalAlignment.Right)
					MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
					If ReportFilters(16) = "Y" Then
						MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
						MastList.Columns.Add("Alt. Amount", 100, HorizontalAlignment.Right)
					End If
					MastList.Columns.Add("Sub. Qty.", 100, HorizontalAlignment.Right)
					MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Left)
					If ReportFilters(16) = "Y" Then
						MastList.Columns.Add("Sub. Price", 100, HorizontalAlignment.Right)
						MastList.Columns.Add("Sub. Amount", 100, HorizontalAlignment.Right)
					End If
				Else
					MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
					MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
					If ReportFilters(16) = "Y" Then
						MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
						MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
					End If
				End If
			End If
			' The header texts restate the chosen filters: slot 0 selects the wording and slot 1
			' or 2 supplies the name. A SELECTED value in slot 0 matches none of these branches
			' and leaves Lbl_Header2 unchanged.
			If ReportFilters(0) = "ALL" Then
				Lbl_Header2.Text = "All Accounts , From : " & ReportFilters(12) & " To : " & ReportFilters(13)
			ElseIf ReportFilters(0) = "GROUP" Then
				Lbl_Header2.Text = "Group Name : " & ReportFilters(1) & " , From : " & ReportFilters(12) & " To : " & ReportFilters(13)
			ElseIf ReportFilters(0) = "ONE" Then
				Lbl_Header2.Text = "Account Name : " & ReportFilters(2) & " , From : " & ReportFilters(12) & " To : " & ReportFilters(13)
			ElseIf ReportFilters(0) = "CATEGORY" Then
				Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , From : " & ReportFilters(12) & " To : " & ReportFilters(13)
			End If
			' Slot 3 picks the name from slot 4 or 5, and every branch appends the unit mode from
			' slot 15. A value not listed leaves Lbl_Header4 untouched.
			If ReportFilters(3) = "ALL" Then
				Lbl_Header4.Text = "All Item" & " , Unit : " & ReportFilters(15)
			ElseIf ReportFilters(3) = "GROUP" Then
				Lbl_Header4.Text = "Group Name : " & ReportFilters(4) & " , Unit : " & ReportFilters(15)
			ElseIf ReportFilters(3) = "ONE" Then
				Lbl_Header4.Text = "Item Name : " & ReportFilters(5) & " , Unit : " & ReportFilters(15)
			ElseIf ReportFilters(3) = "CATEGORY" Then
				Lbl_Header4.Text = "Category Name : " & ReportFilters(5) & " , Unit : " & ReportFilters(15)
			End If
			' Any MC scope other than ALL or GROUP, SELECTED included, is labelled as a single MC
			' using the name in slot 8.
			If ReportFilters(6) = "ALL" Then
				Lbl_Header5.Text = "All MCs"
			ElseIf ReportFilters(6) = "GROUP" Then
				Lbl_Header5.Text = "MC Group Name : " & ReportFilters(7)
			Else
				Lbl_Header5.Text = "MC Name : " & ReportFilters(8)
			End If
			' Any bin scope other than ALL or Under MC is labelled as one bin from slot 11. The
			' label is set even when bins are disabled, although the query then applies no bin
			' condition.
			If ReportFilters(9) = "ALL" Then
				Lbl_Header3.Text = "All Bin"
			ElseIf ReportFilters(9) = "Under MC" Then
				Lbl_Header3.Text = "Under MC Name : " & ReportFilters(10)
			Else
				Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
			End If
			' tmpst holds one row's cells and becomes the ListViewItem's text array. Its 41 slots
			' exceed the widest layout of 16 columns. tmpElvCtr is the column cursor, advanced
			' once for each cell written.
			Dim tmpst(40) As String, tmpElvItem As ListViewItem : Dim tmpElvCtr As Integer
			' Voucher code of the previously written row. Starting at -1 makes the first row
			' always show its voucher details.
			Dim SlNo As Long = -1
			Dim FilterStr11 As String
			' The outer select reads from a derived table aliased v, so the ordering appended at
			' the very end works on the inner column aliases such as Iname.
			FilterStr11 = "select * from(select "
			' Base columns come from the current vchitemref row. series, pname and Iname are
			' single-value lookups by voucher code, party code and item code. Slot 14 is spliced
			' in as the master1 column used for the item text, so it must be a column name, not a
			' value. The trailing comma expects one of the quantity blocks below to follow.
			FilterStr11 = FilterStr11 & "dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchcode,vchno,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(14) & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
			' Quantity and amount columns are correlated subqueries over vchitemref aliased ip.
			' They are matched to the outer row only by item code and the MC or bin scope, not by
			' voucher or date, so every row of the same item within that scope carries the same
			' sums. Branches vary by MC scope (slot 6), the bin setting, bin scope (slot 9) and
			' unit mode (slot 15).
			If ReportFilters(6) = "ONE" Then
				' With bins enabled, the bin scope in slot 9 adds a further condition to every
				' subquery. With bins off, only the MC condition applies.
				If InventorySettings.EnableBin = True Then
					If ReportFilters(9) = "ALL" Then
						' Unit mode All returns three quantity and unit pairs (mqty1/munit,
						' aqty1/aunit, sqty1/sunit); the other modes return one qty1/unit pair.
						' The row loop reads exactly these aliases by name, so renaming one here
						' needs the same change there.
						If ReportFilters(15) = "All" Then
							' Single MC: the MC name in slot 8 is converted to its code with
							' master type 11 and compared directly. Quantity sums count only rows
							' with method=1.
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ")  and  ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as mqty1,"
							' The unit name is the master1 name whose code sits in the v1, v4 or
							' v8 field of the item's own master row (mastertype 6). These fields
							' are paired with Mainqty, AltQty and SubQty in turn.
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as sqty1,"
							' No trailing comma: the amount column appended after the unit-mode
							' branch starts with its own comma. Slot 15 therefore has to be one of
							' All, Main, Alternate or Sub so that exactly one block sits between
							' Iname and amt.
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							' Main mode aliases its single quantity as qty1, as Alternate and Sub
							' do. This lets the row loop use one code path for all three
							' single-unit modes.
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						' The amount sum uses the same voucher type, record type, item and MC
						' conditions as the quantities but has no method=1 test. amt can therefore
						' include rows that the quantity sums leave out.
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0  ) as amt "
					ElseIf ReportFilters(9) = "Under MC" Then
						If ReportFilters(15) = "All" Then
							' Under MC adds a second mccode equality with the MC named in slot 10.
							' Both equalities apply together, so a row counts only when its MC
							' code equals both the slot 8 code and the slot 10 code.
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0   and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & ") as amt "
					ElseIf ReportFilters(9) = "ONE" Then
						If ReportFilters(15) = "All" Then
							' A single bin adds an ip.bincode equality with the code of the bin
							' named in slot 11, looked up with master type 130. The same bin
							' condition is repeated in every quantity and amount subquery of this
							' branch.
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where  ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & ") as clqty,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & ") as amt "
					End If
				Else
					' Bins disabled: only the slot 8 MC condition restricts the sums, whatever
					' slot 9 holds.
					If ReportFilters(15) = "All" Then
						FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as mqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit ,"
						FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as aqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
						FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as sqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
					ElseIf ReportFilters(15) = "Main" Then
						FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					ElseIf ReportFilters(15) = "Alternate" Then
						FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					ElseIf ReportFilters(15) = "Sub" Then
						FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					End If
					FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(8), String), 11, 0) & " and ip.vchtype<>0  ) as amt "
				End If
			ElseIf ReportFilters(6) = "GROUP" Then
				If InventorySettings.EnableBin = True Then
					If ReportFilters(9) = "ALL" Then
						If ReportFilters(15) = "All" Then
							' MC group: MC codes come from master1 rows of type 11 whose parent
							' group is in the text built by getCode from slot 7. That text is
							' placed directly before a literal -1 inside the IN list, so it must
							' end with a separator to parse; for example '5,9,' gives 'in
							' (5,9,-1)'.
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit ,"
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0  ) as amt "
					ElseIf ReportFilters(9) = "Under MC" Then
						If ReportFilters(15) = "All" Then
							' Group scope combined with Under MC: a row's MC must belong to the
							' slot 7 group and also equal the MC named in slot 10.
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit ,"
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0   and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & ") as amt "
					ElseIf ReportFilters(9) = "ONE" Then
						If ReportFilters(15) = "All" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & ") as amt "
					End If
				Else
					If ReportFilters(15) = "All" Then
						FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as mqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
						FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as aqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
						FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as sqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
					ElseIf ReportFilters(15) = "Main" Then
						FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					ElseIf ReportFilters(15) = "Alternate" Then
						FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					ElseIf ReportFilters(15) = "Sub" Then
						FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					End If
					FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1)) and ip.vchtype<>0  ) as amt "
				End If
			ElseIf ReportFilters(6) = "SELECTED" Then
				If InventorySettings.EnableBin = True Then
					If ReportFilters(9) = "ALL" Then
						If ReportFilters(15) = "All" Then
							' Selected MCs: AppGlobals.TempSelectedMC is inserted verbatim into
							' the IN list, so it must already hold a comma-separated list of MC
							' codes when this method runs.
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0  ) as amt "
					ElseIf ReportFilters(9) = "Under MC" Then
						If ReportFilters(15) = "All" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit ,"
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0   and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & ") as amt "
					ElseIf ReportFilters(9) = "ONE" Then
						If ReportFilters(15) = "All" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & ") as amt "
					End If
				Else
					If ReportFilters(15) = "All" Then
						FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as mqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit ,"
						FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as aqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit ,"
						FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as sqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
					ElseIf ReportFilters(15) = "Main" Then
						FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					ElseIf ReportFilters(15) = "Alternate" Then
						FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					ElseIf ReportFilters(15) = "Sub" Then
						FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					End If
					FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0  ) as amt "
				End If
			Else
				' Any other MC scope, normally ALL, reaches this branch. With bins enabled, the
				' subqueries are tied to the outer row's own MC through
				' ip.mccode=vchitemref.mccode, so each row's sums cover only the MC of that row.
				If InventorySettings.EnableBin = True Then
					If ReportFilters(9) = "ALL" Then
						If ReportFilters(15) = "All" Then
							' Because the outer row supplies the MC, two rows of the same item
							' under different MCs can show different sums in this branch.
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit ,"
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit ,"
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0  ) as amt "
					ElseIf ReportFilters(9) = "Under MC" Then
						If ReportFilters(15) = "All" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0   and ip.mccode=" & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & ") as amt "
					ElseIf ReportFilters(9) = "ONE" Then
						If ReportFilters(15) = "All" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as mqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as aqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as sqty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
						ElseIf ReportFilters(15) = "Main" Then
							FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Alternate" Then
							FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						ElseIf ReportFilters(15) = "Sub" Then
							FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & "    and ip.method=1)as qty1,"
							FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
						End If
						FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & ") as amt "
					End If
				Else
					If ReportFilters(15) = "All" Then
						' Bins disabled and no MC scope: the sums cover every type 12, record type
						' 3, method 1 row of the item, with no MC restriction at all.
						FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as mqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
						FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as aqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
						FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as sqty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
					ElseIf ReportFilters(15) = "Main" Then
						FilterStr11 = FilterStr11 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					ElseIf ReportFilters(15) = "Alternate" Then
						FilterStr11 = FilterStr11 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					ElseIf ReportFilters(15) = "Sub" Then
						FilterStr11 = FilterStr11 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as qty1,"
						FilterStr11 = FilterStr11 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
					End If
					FilterStr11 = FilterStr11 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( " & 3 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  ) as amt "
				End If
			End If
			' Slot 17 equal to Due filters the main rows by due date; any other value filters by
			' voucher date. Both bounds are inclusive and come from slots 12 and 13, which must
			' convert to Date. The vchknowDateStr output is pasted in unquoted, so it must already
			' be a complete literal. The bounds apply only to the outer rows, not to the sums.
			If ReportFilters(17) = "Due" Then
				FilterStr11 = FilterStr11 & "  from vchitemref where rectype in( " & 3 & ") and vchtype in(12) and duedate>=" & vchknowDateStr(CType(ReportFilters(12), Date), 0, False) & " and duedate<=" & vchknowDateStr(CType(ReportFilters(13), Date), 0, False) & "" + ""
			Else
				FilterStr11 = FilterStr11 & "  from vchitemref where rectype in( " & 3 & ") and vchtype in(12) and dated>=" & vchknowDateStr(CType(ReportFilters(12), Date), 0, False) & " and dated<=" & vchknowDateStr(CType(ReportFilters(13), Date), 0, False) & "" + ""
			End If
			If ReportFilters(0) = "ALL" Then
				FilterStr11 = FilterStr11 & ""
			ElseIf ReportFilters(0) = "GROUP" Then
				' Item group: codes come from master1 rows whose parent group is in the text
				' returned by getGrpCode for slot 1, closed with -1 inside the IN list as in the
				' MC group case.
				FilterStr11 = FilterStr11 & " and " & " itemcode in (select code from master1 where parentgrp in (" & getGrpCode(ReportFilters(1)) & "-1))"
			ElseIf ReportFilters(0) = "ONE" Then
				' One item: the name in slot 2 becomes a code through master type 6, the same type
				' the unit lookups use for the item master row.
				FilterStr11 = FilterStr11 & " and itemcode = " & MasterData.MasterName2Code(CType(ReportFilters(2), String), 6, 0) & ""
			ElseIf ReportFilters(0) = "SELECTED" Then
				' TempSelectedItem is spliced in unchanged and must be a comma-separated list of
				' item codes.
				FilterStr11 = FilterStr11 & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
			ElseIf ReportFilters(0) = "CATEGORY" Then
				' Category scope: item codes are taken from mastercategory rows whose category
				' code matches the slot 2 name converted with master type 121.
				FilterStr11 = FilterStr11 & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(CType(ReportFilters(2), String), 121, 0) & "))"
			End If
			If ReportFilters(3) = "ALL" Then
				FilterStr11 = FilterStr11 & ""
			ElseIf ReportFilters(3) = "GROUP" Then
				' Slot 3 restricts party codes. ALL adds nothing, and any value not listed here,
				' CATEGORY included, adds no condition either. Group scope keeps parties of master
				' type 2 under the parent groups that getAcList returns for slot 4, closed with
				' -1.
				FilterStr11 = FilterStr11 & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & getAcList(ReportFilters(4), False) & "-1))"
			ElseIf ReportFilters(3) = "ONE" Then
				' One party matches by name or by alias. Single quotes in the slot 5 text are
				' doubled, so A'B appears as 'A''B' inside the SQL literal.
				FilterStr11 = FilterStr11 & " and partycode in (select code from master1 where " & " mastertype=2 " & " and (name='" & Replace(CType(ReportFilters(5), String), "'", "''") & "' or alias='" & Replace(CType(ReportFilters(5), String), "'", "''") & "') )"
			ElseIf ReportFilters(3) = "SELECTED" Then
				' TempSelectedAccount is inserted as-is and must be a comma-separated list of
				' party codes.
				FilterStr11 = FilterStr11 & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
			End If
			' The bin condition on the main rows applies only when bins are enabled. With bins
			' disabled, slots 9 to 11 do not affect which rows are listed.
			If InventorySettings.EnableBin = True Then
				If ReportFilters(9) = "ALL" Then
					FilterStr11 = FilterStr11 & ""
				ElseIf ReportFilters(9) = "Under MC" Then
					' Under MC limits the listed rows to the MC named in slot 10, matching the
					' extra equality placed in the subqueries.
					FilterStr11 = FilterStr11 & " and mccode = " & MasterData.MasterName2Code(CType(ReportFilters(10), String), 11, 0) & " "
				ElseIf ReportFilters(9) = "ONE" Then
					' One bin limits the listed rows to the bin named in slot 11, resolved with
					' master type 130 as in the subqueries.
					FilterStr11 = FilterStr11 & " and Bincode = " & MasterData.MasterName2Code(CType(ReportFilters(11), String), 130, 0) & " "
				End If
			End If
			' MC scope on the main rows. ALL adds nothing. GROUP and SELECTED reuse the same list
			' expressions as the subqueries.
			If ReportFilters(6) = "ALL" Then
				FilterStr11 = FilterStr11 & ""
			ElseIf ReportFilters(6) = "GROUP" Then
				FilterStr11 = FilterStr11 & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & getCode(ReportFilters(7)) & "-1))"
			ElseIf ReportFilters(6) = "ONE" Then
				' One MC matches slot 8 by name or alias with quotes doubled, while the subqueries
				' resolve the same name through MasterName2Code.
				FilterStr11 = FilterStr11 & " and mccode in (select code from master1 where " & " mastertype=11 " & " and (name='" & Replace(CType(ReportFilters(8), String), "'", "''") & "' or alias='" & Replace(CType(ReportFilters(8), String), "'", "''") & "') )"
			ElseIf ReportFilters(6) = "SELECTED" Then
				' TempSelectedMC is used here as well, so the listed rows and their sums draw on
				' the same MC list.
				FilterStr11 = FilterStr11 & " and mccode in (" & AppGlobals.TempSelectedMC & ")"
			End If
			' Grouping by every non-computed column collapses repeated item lines that share
			' voucher, reference, due date, bin, MC and party into one row. The computed columns
			' need no aggregate because they depend only on grouped columns. Rows are sorted by
			' item text, then reference code, then voucher date.
			FilterStr11 = FilterStr11 & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated"

			Dim FilterRs As Recordset : FilterRs = New Recordset
			' Mode 1 is passed unchanged to RunSqlQueryReturn. The returned Recordset is read
			' forward once, and its RecordCount also drives the progress bar.
			FilterRs = RsSrvrFilt.RunSqlQueryReturn(FilterStr11, 1)

			Dim repcnt As Integer
			' Number of the row about to be processed. Starting at 1 makes the last row push the
			' bar to 100.
			repcnt = 1
			Do While FilterRs.EOF = False
				' Checked before each row. Once the shared abort flag is True, the loop stops, the
				' rows already added stay in the list, and the normal tail still runs.
				If AppGlobals.reportAbort = True Then
					Exit Do
				End If
				' Percentage of rows processed. With 3 rows the bar reads 33, 67 and 100 after
				' rounding to the Integer Value. This relies on RecordCount returning the real,
				' positive row count.
				PrgressBar.Value = (repcnt / FilterRs.RecordCount) * 100
				repcnt = repcnt + 1
				' Slots 0 to 15 cover the widest layout of 16 columns. Slots above 15 are never
				' written by any branch.
				tmpst(0) = "" : tmpst(1) = "" : tmpst(2) = "" : tmpst(3) = "" : tmpst(4) = "" : tmpst(5) = "" : tmpst(6) = "" : tmpst(7) = "" : tmpst(8) = "" : tmpst(9) = "" : tmpst(10) = "" : tmpst(11) = "" : tmpst(12) = "" : tmpst(13) = "" : tmpst(14) = "" : tmpst(15) = ""
				' Cursor back to the first column. Every branch below advances it exactly once per
				' cell, so indices line up with the columns added earlier.
				tmpElvCtr = 0
				' Uses the same test as the column layout at the top, so the Party Name cell
				' exists exactly when its column does.
				If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
					' Voucher details are printed only when the voucher code differs from the
					' previous row's; consecutive rows of the same voucher get blanks. Because
					' rows are sorted by item text first, a voucher's lines are not always
					' adjacent, and its details reappear whenever it follows a different voucher.
					If SlNo <> FilterRs.Fields("vchcode").Value Then
						' When the company date setting equals gEnglishDateType, the date goes
						' through OnlyDateEnglish. Any other setting prints a two-digit day,
						' two-digit month and four-digit year separated by hyphens.
						If AppGlobals.Comp_CompanyDateType = gEnglishDateType Then
							tmpst(tmpElvCtr) = OnlyDateEnglish(FilterRs.Fields("dated").Value)
						Else
							tmpst(tmpElvCtr) = Strings.Format(FilterRs.Fields("dated").Value, "dd-MM-yyyy")
						End If
						tmpElvCtr = tmpElvCtr + 1
						' The voucher number is trimmed of padding spaces before display; the
						' party name that follows is not.
						tmpst(tmpElvCtr) = Trim(FilterRs.Fields("vchno").Value) : tmpElvCtr = tmpElvCtr + 1
						tmpst(tmpElvCtr) = FilterRs.Fields("pname").Value : tmpElvCtr = tmpElvCtr + 1
					Else
						' Three blanks keep Date, Vch. No. and Party Name aligned for a repeated
						' voucher, so the item cell still lands at index 3.
						tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
					End If
					' Updated after the comparison, so the next row is compared with this one.
					SlNo = FilterRs.Fields("vchcode").Value
					' The item cell shows whatever master1 field slot 14 named when the query was
					' built.
					tmpst(tmpElvCtr) = FilterRs.Fields("Iname").Value : tmpElvCtr = tmpElvCtr + 1
					' The unit mode decides which aliases exist in the recordset; reading mqty1
					' when the query returned qty1 would fail. This test must therefore match the
					' one used to build the SQL.
					If ReportFilters(15) = "All" Then
						' A NULL sum means the correlated subquery found no matching rows. The
						' group is then written as blanks instead of zero, and nothing is added to
						' the totals.
						If IsDBNull(FilterRs.Fields("mqty1").Value) = False Then
							tmpst(tmpElvCtr) = giveformat(FilterRs.Fields("mqty1").Value, 2)
							' Totals are kept as text in Throw_Total_Footer at the same index as
							' the cell, so each column has its own running total, and blank
							' entries count as zero. Example: a total of '10' at index 4 plus an
							' mqty1 of 2.5 becomes giveformat(12.5, 2).
							If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
							' The stored total is converted back to Double with CType before each
							' addition, so whatever giveformat stores must stay convertible.
							Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("mqty1").Value, Double), 2)
							tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = FilterRs.Fields("munit").Value : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								' Price is derived, not stored: it is amt divided by this group's
								' quantity. Example: amt 500 with mqty1 20 gives 25, and in unit
								' mode All the same 500 divided by an aqty1 of 2 gives 250 in the
								' alternate group.
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value / FilterRs.Fields("mqty1").Value, Double), 2) : tmpElvCtr = tmpElvCtr + 1
								' The same amt is written and totalled in the Amount column of
								' each group whose quantity is not NULL. In unit mode All, the
								' three amount totals can therefore add the same figures.
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value, Double), 2)
								If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
								Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("amt").Value, Double), 2)
								tmpElvCtr = tmpElvCtr + 1
							End If
						Else
							' Two or four blanks, matching the group's width, keep the next group
							' in its own columns when the main quantity is NULL.
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							End If
						End If
						' Alternate unit group, with the same structure as the main group. Its
						' cursor positions follow directly after the main group's width.
						If IsDBNull(FilterRs.Fields("aqty1").Value) = False Then
							tmpst(tmpElvCtr) = giveformat(FilterRs.Fields("aqty1").Value, 2)
							If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
							Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("aqty1").Value, Double), 2)
							tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = FilterRs.Fields("aunit").Value : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								' Alternate price divides the same amt by the alternate quantity,
								' so it differs from the main price whenever the two quantities
								' differ.
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value / FilterRs.Fields("aqty1").Value, Double), 2) : tmpElvCtr = tmpElvCtr + 1
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value, Double), 2)
								If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
								Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("amt").Value, Double), 2)
								tmpElvCtr = tmpElvCtr + 1
							End If
						Else
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							End If
						End If
						' Sub unit group, the last of the three. After it, the cursor equals the
						' number of columns in the layout.
						If IsDBNull(FilterRs.Fields("sqty1").Value) = False Then
							tmpst(tmpElvCtr) = giveformat(FilterRs.Fields("sqty1").Value, 2)
							If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
							Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("sqty1").Value, Double), 2)
							tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = FilterRs.Fields("sunit").Value : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value / FilterRs.Fields("sqty1").Value, Double), 2) : tmpElvCtr = tmpElvCtr + 1
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value, Double), 2)
								If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
								Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("amt").Value, Double), 2)
								tmpElvCtr = tmpElvCtr + 1
							End If
						Else
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							End If
						End If
					Else
						' Single-unit modes read qty1 and unit, which hold whichever of Mainqty,
						' AltQty or SubQty the query selected for slot 15.
						If IsDBNull(FilterRs.Fields("qty1").Value) = False Then
							tmpst(tmpElvCtr) = giveformat(FilterRs.Fields("qty1").Value, 2)
							If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
							Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("qty1").Value, Double), 2)
							tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = FilterRs.Fields("unit").Value : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								' Price in a single-unit mode is amt divided by qty1, e.g. amt 300
								' over qty1 12 gives 25.
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value / FilterRs.Fields("qty1").Value, Double), 2) : tmpElvCtr = tmpElvCtr + 1
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value, Double), 2)
								If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
								Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("amt").Value, Double), 2)
								tmpElvCtr = tmpElvCtr + 1
							End If
						Else
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							End If
						End If
					End If
				Else
					' Same cell logic without the party name. This matches the layout used for
					' slot 0 values outside the four listed scopes, and here the item cell lands
					' at index 2.
					If SlNo <> FilterRs.Fields("vchcode").Value Then
						If AppGlobals.Comp_CompanyDateType = gEnglishDateType Then
							tmpst(tmpElvCtr) = OnlyDateEnglish(FilterRs.Fields("dated").Value)
						Else
							tmpst(tmpElvCtr) = Strings.Format(FilterRs.Fields("dated").Value, "dd-MM-yyyy")
						End If
						tmpElvCtr = tmpElvCtr + 1
						tmpst(tmpElvCtr) = Trim(FilterRs.Fields("vchno").Value) : tmpElvCtr = tmpElvCtr + 1
					Else
						' Two blanks for Date and Vch. No. when the voucher repeats from the
						' previous row.
						tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
					End If
					SlNo = FilterRs.Fields("vchcode").Value
					tmpst(tmpElvCtr) = FilterRs.Fields("Iname").Value : tmpElvCtr = tmpElvCtr + 1
					' Same unit-mode test as the query build; in this layout the main group starts
					' at index 3.
					If ReportFilters(15) = "All" Then
						If IsDBNull(FilterRs.Fields("mqty1").Value) = False Then
							tmpst(tmpElvCtr) = giveformat(FilterRs.Fields("mqty1").Value, 2)
							If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
							Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("mqty1").Value, Double), 2)
							tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = FilterRs.Fields("munit").Value : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value / FilterRs.Fields("mqty1").Value, Double), 2) : tmpElvCtr = tmpElvCtr + 1
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value, Double), 2)
								If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
								Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("amt").Value, Double), 2)
								tmpElvCtr = tmpElvCtr + 1
							End If
						Else
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							End If
						End If
						If IsDBNull(FilterRs.Fields("aqty1").Value) = False Then
							tmpst(tmpElvCtr) = giveformat(FilterRs.Fields("aqty1").Value, 2)
							If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
							Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("aqty1").Value, Double), 2)
							tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = FilterRs.Fields("aunit").Value : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value / FilterRs.Fields("aqty1").Value, Double), 2) : tmpElvCtr = tmpElvCtr + 1
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value, Double), 2)
								If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
								Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("amt").Value, Double), 2)
								tmpElvCtr = tmpElvCtr + 1
							End If
						Else
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							End If
						End If
						If IsDBNull(FilterRs.Fields("sqty1").Value) = False Then
							tmpst(tmpElvCtr) = giveformat(FilterRs.Fields("sqty1").Value, 2)
							If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
							Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("sqty1").Value, Double), 2)
							tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = FilterRs.Fields("sunit").Value : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value / FilterRs.Fields("sqty1").Value, Double), 2) : tmpElvCtr = tmpElvCtr + 1
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value, Double), 2)
								If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
								Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("amt").Value, Double), 2)
								tmpElvCtr = tmpElvCtr + 1
							End If
						Else
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							End If
						End If
					Else
						If IsDBNull(FilterRs.Fields("qty1").Value) = False Then
							tmpst(tmpElvCtr) = giveformat(FilterRs.Fields("qty1").Value, 2)
							If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
							Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("qty1").Value, Double), 2)
							tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = FilterRs.Fields("unit").Value : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value / FilterRs.Fields("qty1").Value, Double), 2) : tmpElvCtr = tmpElvCtr + 1
								tmpst(tmpElvCtr) = giveformat(CType(FilterRs.Fields("amt").Value, Double), 2)
								If Len(Trim(Throw_Total_Footer(tmpElvCtr))) = 0 Then Throw_Total_Footer(tmpElvCtr) = 0
								Throw_Total_Footer(tmpElvCtr) = giveformat(CType(Throw_Total_Footer(tmpElvCtr), Double) + CType(FilterRs.Fields("amt").Value, Double), 2)
								tmpElvCtr = tmpElvCtr + 1
							End If
						Else
							' Blanks for a NULL quantity keep the row at the same number of cells
							' as the header.
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							If ReportFilters(16) = "Y" Then
								tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1 : tmpst(tmpElvCtr) = "" : tmpElvCtr = tmpElvCtr + 1
							End If
						End If

					End If
				End If
				' The array becomes the item text and its subitems in order, so tmpst(0) is the
				' Date cell.
				tmpElvItem = New ListViewItem(tmpst)
				' The Tag packs the voucher code, the series code and the fixed voucher type 12,
				' each followed by a semicolon. For example, voucher 1045 in series 3 gives
				' '1045;3;12;'.
				tmpElvItem.Tag = FilterRs.Fields("vchcode").Value & ";" & FilterRs.Fields("series").Value & ";" & "12" & ";"
				MastList.Items.Add(tmpElvItem)
				' Advancing at the end keeps the EOF test at the loop head correct. An early Exit
				' Do leaves the cursor on the unprocessed row.
				FilterRs.MoveNext()
			Loop
		End If
		' Runs on both paths, including the early refresh branch, so display settings are
		' reapplied to whatever rows the list holds.
		MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
		' Called with the report key SalesOrderWO after all data rows. On the early refresh path
		' it is also called, even though the list was not rebuilt.
		addFooterRow("SalesOrderWO", MastList)
		' Every exit sets tmpentercnt and reportAbort to True, hides the progress bar and pumps
		' window messages so the final state is drawn.
		AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
	End Sub
End Class
