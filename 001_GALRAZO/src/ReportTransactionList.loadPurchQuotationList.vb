' Builds a purchase quotation voucher listing (voucher type 27) in a ListView, with one row per
' item line and optional extra rows for cancelled vouchers and for item parameter details. It
' reads its filters from ReportFilters by position: 0 is the series name, 1 and 2 are the date
' range, 3 and 4 are column expressions for the party and item names, and 5 to 10 are "Y" switches
' for material centre, price and amount, tax number, parameter details, cancelled vouchers and
' optional fields. Columns are added first in a fixed order. Each row then fills Myitems through a
' running index Vchrow in that same order, so cells, headings and the totals in Throw_Total_Footer
' all line up by position. Reload and abort state is shared with the caller through the ByRef
' ReportReload flag and through AppGlobals.reportAbort and tmpentercnt.
Imports System.Data.SQLite
Imports ADODB
Imports System.Management
Imports GALRAZO.CustomFuncs


Partial Public Class ReportTransactionList

	''' <summary>
	''' Throw_Total_Footer is indexed by column position and accumulates running totals as formatted
	''' strings. An entry that is blank when its column is first totalled is treated as zero, so the
	''' caller can pass it in cleared.
	''' </summary>
	Public Sub loadPurchQuotationList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
	 ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
	 ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
	ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
	ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean _
	)
        Dim VocherOptBox As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim SetObj As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim ConfigSettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' Comp_CompanyDateType is compared with this constant to choose between FinancialDate and
        ' a plain dd-MM-yyyy format, both for the period header and for every voucher date in the
        ' list.
        Const PxFinCr As String = CompanyDateTypeAD
        Dim udtVchOptionalFld As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Drives the progress bar. It starts at 1 and is advanced once per fetched row, including
        ' cancelled and continuation rows.
        Dim ReportRowNo As Long

		' Counts the distinct live vouchers shown so far. The count goes into each item row's Tag
		' so the receiver knows the entry's position among TmpCode vouchers.
		Dim CurrEntryNo As Long

		' When refresh is ticked and the report has already been loaded once, the method only
		' resets the shared flags, hides the bar and returns without touching the list.
		' ReportReload is set True further down on every full build, so a second call with
		' RefreshReport checked leaves the existing rows in place.
		If RefreshReport.Checked = True And ReportReload = True Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			Application.DoEvents()
			Exit Sub
		End If

		' Holds the text spliced into "seriescode in (...)" when tag series grouping is on. If no
		' group row is found it stays "-1", so the filter becomes "in (-1)".
		Dim TagSeriesGroupCode As String = -1
		If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = True Then
			Dim RsCheck As New ADODB.Recordset
			RsCheck.CursorLocation = CursorLocationEnum.adUseClient
			Dim CheckSql As String
			' Looks up the configured tag series group among master1 rows of mastertype 51 and
			' takes its p1 field. Because p1 is pasted verbatim inside "in ( )", it must hold a
			' list of series codes in SQL form.
			CheckSql = "select top 1 p1 from master1  where mastertype=51 and code =" & ConfigSettings.GeneralDetails.TagSeriesGroup & " "
			RsCheck = QueryExecutor.RunSqlQueryReturn(CheckSql, 1)
			If RsCheck.RecordCount > 0 Then
				TagSeriesGroupCode = RsCheck.Fields("p1").Value
			End If
		End If

		' Code2NameFlag1 to Code2NameFlag20 mark which optional-field headings are added for a
		' single chosen series. All start False, so with "--All Series--" none is set and generic
		' headings are used instead.
		Dim Code2NameFlag1, Code2NameFlag2, Code2NameFlag3, Code2NameFlag4, Code2NameFlag5 As Boolean
		Dim Code2NameFlag6, Code2NameFlag7, Code2NameFlag8, Code2NameFlag9, Code2NameFlag10 As Boolean
		Dim Code2NameFlag11, Code2NameFlag12, Code2NameFlag13, Code2NameFlag14, Code2NameFlag15 As Boolean
		Dim Code2NameFlag16, Code2NameFlag17, Code2NameFlag18, Code2NameFlag19, Code2NameFlag20 As Boolean
		' No series-specific configuration exists for "--All Series--", so udtVchOptionalFld is
		' loaded only when a named series is chosen. The series name is turned into a code under
		' voucher type 27.
		If ReportFilters(0) = "--All Series--" Then
		Else
			udtVchOptionalFld = VocherOptBox.LoadVoucherSeriesConfig(MasterService.MasterSeriesName2Code(ReportFilters(0), 27), "OptionalWindow", 0)
			' OptFld N turns on flags 1 through N. For example OptFld = 3 sets flags 1, 2 and 3,
			' which later add the captions of udtMasterOptionalFld(0), (1) and (2) as three
			' columns. Values outside 1 to 20 set no flag, so no optional headings are added.
			If udtVchOptionalFld.OptFld = 1 Then
				Code2NameFlag1 = True
			ElseIf udtVchOptionalFld.OptFld = 2 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
			ElseIf udtVchOptionalFld.OptFld = 3 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
			ElseIf udtVchOptionalFld.OptFld = 4 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
			ElseIf udtVchOptionalFld.OptFld = 5 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
			ElseIf udtVchOptionalFld.OptFld = 6 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
			ElseIf udtVchOptionalFld.OptFld = 7 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
			ElseIf udtVchOptionalFld.OptFld = 8 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
			ElseIf udtVchOptionalFld.OptFld = 9 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
			ElseIf udtVchOptionalFld.OptFld = 10 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
			ElseIf udtVchOptionalFld.OptFld = 11 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
			ElseIf udtVchOptionalFld.OptFld = 12 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
			ElseIf udtVchOptionalFld.OptFld = 13 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
				Code2NameFlag13 = True
			ElseIf udtVchOptionalFld.OptFld = 14 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
				Code2NameFlag13 = True
				Code2NameFlag14 = True
			ElseIf udtVchOptionalFld.OptFld = 15 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
				Code2NameFlag13 = True
				Code2NameFlag14 = True
				Code2NameFlag15 = True
			ElseIf udtVchOptionalFld.OptFld = 16 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
				Code2NameFlag13 = True
				Code2NameFlag14 = True
				Code2NameFlag15 = True
				Code2NameFlag16 = True
			ElseIf udtVchOptionalFld.OptFld = 17 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
				Code2NameFlag13 = True
				Code2NameFlag14 = True
				Code2NameFlag15 = True
				Code2NameFlag16 = True
				Code2NameFlag17 = True
			ElseIf udtVchOptionalFld.OptFld = 18 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
				Code2NameFlag13 = True
				Code2NameFlag14 = True
				Code2NameFlag15 = True
				Code2NameFlag16 = True
				Code2NameFlag17 = True
				Code2NameFlag18 = True
			ElseIf udtVchOptionalFld.OptFld = 19 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
				Code2NameFlag13 = True
				Code2NameFlag14 = True
				Code2NameFlag15 = True
				Code2NameFlag16 = True
				Code2NameFlag17 = True
				Code2NameFlag18 = True
				Code2NameFlag19 = True
			ElseIf udtVchOptionalFld.OptFld = 20 Then
				Code2NameFlag1 = True
				Code2NameFlag2 = True
				Code2NameFlag3 = True
				Code2NameFlag4 = True
				Code2NameFlag5 = True
				Code2NameFlag6 = True
				Code2NameFlag7 = True
				Code2NameFlag8 = True
				Code2NameFlag9 = True
				Code2NameFlag10 = True
				Code2NameFlag11 = True
				Code2NameFlag12 = True
				Code2NameFlag13 = True
				Code2NameFlag14 = True
				Code2NameFlag15 = True
				Code2NameFlag16 = True
				Code2NameFlag17 = True
				Code2NameFlag18 = True
				Code2NameFlag19 = True
				Code2NameFlag20 = True
			End If
		End If

		'Report Label Headings
		ReportReload = True
		' ReportReload is set True just before this, so the caller sees the report as loaded even
		' if the loop is later aborted. The next refreshed call then takes the early exit at the
		' top.
		LableHading.Text = "List of Purchase Quotation Vouchers"

		' Old columns and rows are dropped so the column order built below always starts at index
		' 0 with Date.
		MastList.Columns.Clear()
		MastList.Items.Clear()
		MastList.Refresh()
		Dim Itemsindex As ListViewItem

		Dim LineNo As Double
		' LineNo holds the vchcode of the previous row and starts at a value chosen not to equal
		' any vchcode. This makes the very first fetched item line open a new voucher.
		LineNo = "99999999999.99"
		Dim Vchrow As Double

		'Column's Which are Only in Report

		MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
		' Date and Vch No are cells 0 and 1 and Party Name is cell 2. Every row builder below
		' writes those three directly and starts its running index at 3.
		MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
		MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

		' Only the heading depends on Comp_Country. The cell value always comes from the party's
		' t10 field, fetched as gstno.
		If ReportFilters(7) = "Y" Then
			If AppGlobals.Comp_Country <> "India" Then
				MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
			Else
				MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
			End If

		End If

		' When both this and the tax column are on, the material centre is cell 4. With only one
		' of them on, that column is cell 3.
		If ReportFilters(5) = "Y" Then
			MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
		End If
		' The item name lands at index 3 plus one for each of the tax and material centre switches
		' that is on. With both switches on, Item Name is 5, Qty 6 and Unit 7, and Price and
		' Amount become 8 and 9 when filter 6 is "Y".
		MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

		MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
		MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
		' Price and Amount are added as a pair, and every row builder pads or fills two cells
		' under the same switch to keep later cells aligned.
		If ReportFilters(6) = "Y" Then
			MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
		End If

		' Optional-field columns come last. For all series there is no single configuration to
		' read captions from, so twenty generic Op headings are added. For a named series, only
		' the flagged captions are added, in order.
		If ReportFilters(10) = "Y" Then
			If ReportFilters(0) = "--All Series--" Then
				MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
			Else
				' Flag k uses caption index k-1. Since flags are set as a contiguous run from 1,
				' the added headings are always the first OptFld captions in order.
				If Code2NameFlag1 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag2 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag3 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag4 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag5 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag6 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag7 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag8 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag9 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag10 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag11 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag12 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag13 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag14 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag15 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag16 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag17 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag18 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag19 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
				End If
				If Code2NameFlag20 = True Then
					MastList.Columns.Add(udtVchOptionalFld.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
				End If
			End If

		End If

		' Details view is needed for columns and subitems to show. MultiSelect lets the user pick
		' several voucher rows at once.
		MastList.View = View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True
		MastList.MultiSelect = True
		' Called after every column has been added, with the report key "PurchQuotationList" and
		' the finished list.
		setcol("PurchQuotationList", MastList)

		' Holds indices 0 to 90, one cell per possible column. Each row writes the leading cells
		' it needs and leaves the rest blank.
		Dim Myitems(90) As String
		Dim TmpCode As Long
		Dim SqlStr As String
		TmpCode = 0
		CurrEntryNo = 0
		' Counts vouchers rather than lines. The inner select groups item lines by vchcode, so a
		' voucher with five lines counts once.
		SqlStr = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 27 & " "
		If ReportFilters(0) = "--All Series--" Then
			' The series filter is repeated in each query below with the same rules: a named
			' series matches its code. With all series, grouping on restricts to the tag group's
			' codes, and grouping off excludes series code 1485.
			If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = True Then SqlStr = SqlStr & " and seriescode in (" & TagSeriesGroupCode & ") "
			If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = False Then SqlStr = SqlStr & " and seriescode <> 1485 "
		Else
			SqlStr = SqlStr & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), 27) & "  "
		End If
		' Both bounds are inclusive and are converted through DateToSqlValue, so a voucher dated
		' on either end date is included.
		SqlStr = SqlStr & " and dated >= " & DateToSqlValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & DateToSqlValue(CDate(ReportFilters(2)), 0, False) & " "
		SqlStr = SqlStr & "  group by vchcode  "

		'Cancelled Vouchers
		SqlStr = SqlStr & " union all "
		' Cancelled vouchers are counted from tran1 by their cancelled flag. They are joined with
		' union all, so their count adds to the item-bearing vouchers.
		SqlStr = SqlStr & " select vchcode from tran1 where vchtype=" & 27 & " and cancelled<>0"
		If ReportFilters(0) = "--All Series--" Then
			If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = True Then SqlStr = SqlStr & " and seriescode in (" & TagSeriesGroupCode & ") "
			If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = False Then SqlStr = SqlStr & " and seriescode <> 1485 "
		Else
			SqlStr = SqlStr & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), 27) & "  "
		End If
		SqlStr = SqlStr & " and dated >= " & DateToSqlValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & DateToSqlValue(CDate(ReportFilters(2)), 0, False) & " "
		' The derived table must carry an alias for the outer count to select from it.
		SqlStr = SqlStr & "  group by vchcode ) as v  "

		Dim Rs As New Recordset
		Rs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

		If Rs.RecordCount > 0 Then
			' TmpCode stays 0 when the count query returns no row. It is then written unchanged
			' into every item row's Tag.
			TmpCode = Rs.Fields("entryno").Value
		End If

		'Load All Vouchers
		SqlStr = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,  "
		' ReportFilters(3) is inserted as the column expression chosen from master1 for the party
		' (code in tran2.v80), so it must be a valid column name or expression. ReportFilters(4)
		' does the same for the item.
		SqlStr = SqlStr & " (select " & ReportFilters(3) & " from master1 where code in (tran2.v80)) as partyName,"
		' The unit is read as a master code from the item's v1 field. It is turned into a name per
		' row through MasterCode2Name.
		SqlStr = SqlStr & " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
		' Material centre name comes from the line's mastercode2, and cancel is read per line from
		' the owning tran1 voucher.
		SqlStr = SqlStr & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
		SqlStr = SqlStr & "    (select t10 from master1 where code = tran2.v80) as gstno,"
		' Quantity, price and amount come from tran2 columns v1, v43 and v151. The cancelled
		' branch below must supply the same columns in the same order for the union to work.
		SqlStr = SqlStr & " v1  as qty , v43 as price,v151  as amount"
		SqlStr = SqlStr & " from tran2 "
		SqlStr = SqlStr & " where trantype=1  and vchtype=" & 27 & ""
		If ReportFilters(0) = "--All Series--" Then
			If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = True Then SqlStr = SqlStr & " and seriescode in (" & TagSeriesGroupCode & ") "
			If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = False Then SqlStr = SqlStr & " and seriescode <> 1485 "
		Else
			SqlStr = SqlStr & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), 27) & "  "
		End If
		SqlStr = SqlStr & " and dated >= " & DateToSqlValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & DateToSqlValue(CDate(ReportFilters(2)), 0, False) & " "

		'Cancelled Vouchers
		If ReportFilters(9) = "Y" Then
			' Each cancelled voucher contributes one placeholder row: mastercode1, qty, price and
			' amount are 0 and itemName is '0'. Party, material centre and tax number come from
			' tran1.v1 and tran1.v2 instead of tran2.
			SqlStr = SqlStr & " union all "
			SqlStr = SqlStr & " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,cancelled as cancel,   "
			SqlStr = SqlStr & " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
			SqlStr = SqlStr & " '0' as itemName ,0 as unit,"
			SqlStr = SqlStr & " (select name from master1 where code=tran1.v2) as MC,"
			SqlStr = SqlStr & "   (select t10 from master1 where code = tran1.v1) as gstno,"
			SqlStr = SqlStr & " 0 as qty , 0 as price,0  as amount"
			SqlStr = SqlStr & " from tran1 "
			' Any nonzero cancelled value counts as cancelled, matching the test on the cancel
			' field in the row loop.
			SqlStr = SqlStr & " where vchtype=" & 27 & " and cancelled<>0  "
			If ReportFilters(0) = "--All Series--" Then
				If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = True Then SqlStr = SqlStr & " and seriescode in (" & TagSeriesGroupCode & ") "
				If ConfigSettings.GeneralDetails.EnableTagSeriesGroup = False Then SqlStr = SqlStr & " and seriescode <> 1485 "
			Else
				SqlStr = SqlStr & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), 27) & "  "
			End If
			SqlStr = SqlStr & " and dated >= " & DateToSqlValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & DateToSqlValue(CDate(ReportFilters(2)), 0, False) & " "
		End If
		' Sorting by dated, vchno and then vchcode keeps every line of one voucher adjacent. The
		' change test on LineNo depends on this to print the header cells only once per voucher.
		SqlStr = SqlStr & "  order by dated,vchno,vchcode "

		Dim RsVch As New Recordset
		RsVch = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

		Dim VchBreakCode As String
		VchBreakCode = "" '.........Voucher break based on code

		' AllocateHeader runs first, then headers 4 and 5 are overwritten with the series and the
		' period. Swapping these steps would let AllocateHeader replace them.
		Call AllocateHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer) '...... Allocate Header Titles

		Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
		' The period header uses the same date style choice as the rows.
		If AppGlobals.Comp_CompanyDateType = PxFinCr Then
			Lbl_Header5.Text = "From : " & FinancialDate(CDate(ReportFilters(1))) & " To : " & FinancialDate(CDate(ReportFilters(2)))
		Else
			Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
		End If

		ReportRowNo = 1
		While Not (RsVch.EOF)
			' The loop stops at once when reportAbort is True, leaving the rows added so far.
			' Nothing here clears the flag before the loop, so the caller must set it False before
			' calling or no row is drawn.
			If AppGlobals.reportAbort = True Then
				Exit Sub
			End If

			'-- Progress Bar
			PrgressBar.Value = (ReportRowNo) / RsVch.RecordCount * 100
			' The bar value was computed before this increment from ReportRowNo divided by the
			' total row count. With 40 rows the first gives 1/40*100 = 2.5, which is converted to
			' the bar's integer value, and the last gives 100. An empty result never enters the
			' loop, so the division is not reached.
			ReportRowNo = ReportRowNo + 1

			' Every cell is reset per row, because Myitems is reused and a shorter row would
			' otherwise carry values from the previous one.
			Myitems(0) = ""
			Myitems(1) = ""
			Myitems(2) = ""
			Myitems(3) = ""
			Myitems(4) = ""
			Myitems(5) = ""
			Myitems(6) = ""
			Myitems(7) = ""
			Myitems(8) = ""
			Myitems(9) = ""
			For i As Integer = 10 To 90
				Myitems(i) = ""
			Next

			' Vchrow is the running cell index for the current row. Each assignment below is
			' followed by an increment, so skipped switches shift later cells left.
			Vchrow = 0

			' A zero cancel value marks a live voucher line. Item lines of a cancelled voucher go
			' to the other branch and are dropped unless cancelled vouchers are requested.
			If RsVch.Fields("cancel").Value = 0 Then ' Not Cancelled Vouchers


				' A vchcode different from the previous row's starts a new voucher. Only then are
				' date, number, party and the optional tax and material centre cells filled and
				' CurrEntryNo advanced.
				If LineNo <> RsVch.Fields("vchcode").Value Then


					CurrEntryNo = CurrEntryNo + 1

					If AppGlobals.Comp_CompanyDateType = PxFinCr Then
						Myitems(0) = FinancialDate(RsVch.Fields("dated").Value)
					Else
						Myitems(0) = Format(RsVch.Fields("dated").Value, "dd-MM-yyyy")
					End If
					' The voucher number is trimmed so padding in the stored value does not shift
					' the centred column.
					Myitems(1) = Trim(RsVch.Fields("vchno").Value)

					' A party code with no matching master row gives DBNull, which is shown as an
					' empty cell instead of failing the assignment.
					If IsDBNull(RsVch.Fields("partyName").Value) <> True Then
						Myitems(2) = RsVch.Fields("partyName").Value
					Else
						Myitems(2) = ""
					End If

					' Cell 3 is the first switch-dependent column. Vchrow advances only for
					' switches that are on, matching the column order built above.
					Vchrow = 3
					If ReportFilters(7) = "Y" Then
						If IsDBNull(RsVch.Fields("gstno").Value) Then
							Myitems(Vchrow) = ""
							Vchrow = Vchrow + 1
						Else
							Myitems(Vchrow) = RsVch.Fields("gstno").Value
							Vchrow = Vchrow + 1
						End If
					End If

					If ReportFilters(5) = "Y" Then
						' A missing material centre name is shown as an empty cell.
						Myitems(Vchrow) = If(IsDBNull(RsVch.Fields("MC").Value), "", RsVch.Fields("MC").Value)
						Vchrow = Vchrow + 1
					End If

				Else
					' For a continuation line of the same voucher, the leading cells are blanked
					' and a single space is written in the optional tax and material centre cells.
					' This keeps Vchrow at the same item index as on the first line.
					Myitems(0) = ""
					Myitems(1) = ""
					Myitems(2) = ""
					Vchrow = 3
					If ReportFilters(7) = "Y" Then
						Myitems(Vchrow) = " "
						Vchrow = Vchrow + 1
					End If

					If ReportFilters(5) = "Y" Then
						Myitems(Vchrow) = " "
						Vchrow = Vchrow + 1
					End If
				End If
				' Updated after both branches, so the next row compares against this line's
				' voucher.
				LineNo = RsVch.Fields("vchcode").Value

				' itemName is written without a DBNull check, unlike the party and tax number.
				Myitems(Vchrow) = RsVch.Fields("itemName").Value
				Vchrow = Vchrow + 1

				' Quantities are shown and totalled as positive magnitudes. A line with qty -4
				' shows 4 and adds 4 to the Qty footer, just as +4 would.
				If RsVch.Fields("qty").Value > 0 Then
					Myitems(Vchrow) = RoundQty(RsVch.Fields("qty").Value, InventorySettings.QtyDecimal)
					' A blank footer cell for this column is seeded with 0 so CDbl can parse it on
					' the first addition.
					If Len(Trim(Throw_Total_Footer(Vchrow))) = 0 Then Throw_Total_Footer(Vchrow) = 0
					' The running total is kept as a string formatted to two places and re-parsed
					' on each addition. For example "10.50" plus 2.25 is stored as "12.75".
					Throw_Total_Footer(Vchrow) = Currencyformat(CDbl(Throw_Total_Footer(Vchrow)) + CDbl(RsVch.Fields("qty").Value), 2)
					Vchrow = Vchrow + 1
				Else
					Myitems(Vchrow) = RoundQty(RsVch.Fields("qty").Value * (-1), InventorySettings.QtyDecimal)
					If Len(Trim(Throw_Total_Footer(Vchrow))) = 0 Then Throw_Total_Footer(Vchrow) = 0
					Throw_Total_Footer(Vchrow) = Currencyformat(CDbl(Throw_Total_Footer(Vchrow)) + CDbl(RsVch.Fields("qty").Value * (-1)), 2)
					Vchrow = Vchrow + 1
				End If

				' The unit cell turns the unit master code fetched in the query into its name
				' through MasterCode2Name.
				Myitems(Vchrow) = MasterService.MasterCode2Name(RsVch.Fields("unit").Value)
				Vchrow = Vchrow + 1
				If ReportFilters(6) = "Y" Then
					' Price is formatted to the inventory price decimals and is not totalled.
					' Amount uses the currency decimals for display and feeds the footer total at
					' two places.
					Myitems(Vchrow) = Currencyformat(RsVch.Fields("price").Value, InventorySettings.ItemPriceDecimal)
					Vchrow = Vchrow + 1

					Myitems(Vchrow) = Currencyformat(RsVch.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Vchrow))) = 0 Then Throw_Total_Footer(Vchrow) = 0
					Throw_Total_Footer(Vchrow) = Currencyformat(CDbl(Throw_Total_Footer(Vchrow)) + CDbl(RsVch.Fields("amount").Value), 2)
					Vchrow = Vchrow + 1
				End If

				If ReportFilters(10) = "Y" Then
					' Runs one extra query per item line, keyed by the voucher code, so every line
					' of a voucher shows the same optional values.
					Rs = QueryExecutor.RunSqlQueryReturn("select * from vchotherinfo where vchcode=" & RsVch.Fields("vchcode").Value & "", 1)
					If Rs.RecordCount > 0 Then
						' When the voucher has a vchotherinfo row, all twenty op values are
						' written from the current index onward, whatever number of optional
						' headings was added. Values beyond the last column stay hidden. Without
						' such a row the cells stay blank.
						Myitems(Vchrow) = Rs.Fields("op1").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op2").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op3").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op4").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op5").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op6").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op7").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op8").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op9").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op10").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op11").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op12").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op13").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op14").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op15").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op16").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op17").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op18").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op19").Value
						Vchrow = Vchrow + 1
						Myitems(Vchrow) = Rs.Fields("op20").Value
						Vchrow = Vchrow + 1
					End If
				End If

				' The string-array constructor makes one subitem per element, so all 91 cells
				' exist. Details view shows only the cells that have a matching column.
				Itemsindex = New ListViewItem(Myitems)
				' Tag is a semicolon-separated string: vchcode, series code, voucher type 27, this
				' voucher's entry number and the voucher total, with a trailing semicolon. For
				' example "501;7;27;3;12;" marks the third of twelve vouchers. Parameter and
				' cancelled rows get no Tag.
				Itemsindex.Tag = RsVch.Fields("Vchcode").Value & ";" & RsVch.Fields("SeriesCode").Value & ";" & 27 & ";" & CurrEntryNo & ";" & TmpCode & ";"

				MastList.Items.Add(Itemsindex)
				' Parameter detail rows are added right under each item line, so they belong to
				' the item line just added.
				If ReportFilters(8) = "Y" Then
					' Cells 9 to 90 are cleared here, and cells 0 to 8 are cleared at the top of
					' each config row below. This removes the item line's values from the rows
					' that follow.
					For i As Integer = 9 To 90
						Myitems(i) = ""
					Next
					'Parameter wise Settings
					Dim udtItemGrp As MasterConfig.udtMasterItemGrp
					' The item's parameter group code selects the item group settings, whose
					' ParameterConfigType decides which parameterconfig rows apply.
					udtItemGrp = SetObj.LoadItemGrpMaster(MasterService.MasterCode2ParGrpCode(RsVch.Fields("mastercode1").Value))
					Dim TmpValue As Object
					Dim RsPara As Recordset
					' Type 0 reads the parameterconfig rows stored under itemgrpcode -1. Any other
					' type reads the rows stored for the item's parent group.
					If udtItemGrp.ParameterConfigType = 0 Then
						SqlStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
					Else
						SqlStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & RsVch.Fields("mastercode1").Value & ")"
					End If
					RsPara = New Recordset
					RsPara = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
					' Each matching config row causes a separate lookup of this item's parameter
					' details. Several config rows would therefore repeat the heading and detail
					' rows.
					While Not (RsPara.EOF)
						Myitems(0) = ""
						Myitems(1) = ""
						Myitems(2) = ""
						Myitems(3) = ""
						Myitems(4) = ""
						Myitems(5) = ""
						Myitems(6) = ""
						Myitems(7) = ""
						Myitems(8) = ""
						' numberofparameter decides how many P captions and parameter names go
						' into each detail cell. Only values 1 to 5 write a description.
						TmpValue = RsPara.Fields("numberofparameter").Value
						' Details are matched on item, voucher, voucher type 27 and the same date
						' range as the report. munit is the name of the item's unit master.
						SqlStr = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & RsVch.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & RsVch.Fields("mastercode1").Value & ""
						SqlStr = SqlStr & " and vchcode=" & RsVch.Fields("Vchcode").Value & " and vchtype=" & 27 & ""
						SqlStr = SqlStr & " and dated >= " & DateToSqlValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & DateToSqlValue(CDate(ReportFilters(2)), 0, False) & " "
						Dim Rsparadetail As New Recordset
						Rsparadetail = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
						' The heading row is added only when at least one detail exists, so items
						' without parameter entries add no extra rows.
						If Rsparadetail.RecordCount > 0 Then
							Myitems(0) = ""
							Myitems(1) = ""
							Myitems(2) = ""
							Vchrow = 3
							If ReportFilters(7) = "Y" Then
								Myitems(Vchrow) = " "
								Vchrow = Vchrow + 1
							End If
							If ReportFilters(5) = "Y" Then
								Myitems(Vchrow) = " "
								Vchrow = Vchrow + 1
							End If

							' The heading sits in the Item Name column. The index reached after
							' the optional tax and material centre cells equals the item index of
							' the main row.
							Myitems(Vchrow) = "***** Parameters wise details *****"
							Vchrow = Vchrow + 1
							Myitems(Vchrow) = ""
							Vchrow = Vchrow + 1
							Myitems(Vchrow) = ""
							Vchrow = Vchrow + 1

							If ReportFilters(6) = "Y" Then
								Myitems(Vchrow) = ""
								Vchrow = Vchrow + 1
								Myitems(Vchrow) = ""
								Vchrow = Vchrow + 1
							End If
							' Green marks the heading row, and chocolate marks each detail row and
							' each cancelled voucher row.
							Itemsindex = New ListViewItem(Myitems)
							Itemsindex.ForeColor = Color.Green
							MastList.Items.Add(Itemsindex)
							While Not Rsparadetail.EOF
								Myitems(0) = ""
								Myitems(1) = ""
								Myitems(2) = ""
								Vchrow = 3
								If ReportFilters(7) = "Y" Then
									Myitems(Vchrow) = " "
									Vchrow = Vchrow + 1
								End If
								If ReportFilters(5) = "Y" Then
									Myitems(Vchrow) = " "
									Vchrow = Vchrow + 1
								End If
								' Negative detail quantities are shown as positive, in the same
								' way as the main Qty cell. These quantities are not added to any
								' footer total.
								If Rsparadetail.Fields("mainqty").Value >= 0 Then
									If TmpValue = 1 Then
										' Each part reads "Pn(caption) : name", where the caption
										' comes from the config row and the name from
										' MasterParameterCode2Name on the stored parameter code.
										' The parts are followed by the quantity at two decimals
										' and the unit name in brackets.
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value, 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									ElseIf TmpValue = 2 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , P2(" & RsPara.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para2").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value, 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									ElseIf TmpValue = 3 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , P2(" & RsPara.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para2").Value) & " , P3(" & RsPara.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para3").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value, 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									ElseIf TmpValue = 4 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , P2(" & RsPara.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para2").Value) & " , P3(" & RsPara.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para3").Value) & " , P4(" & RsPara.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para4").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value, 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									ElseIf TmpValue = 5 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , P2(" & RsPara.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para2").Value) & " , P3(" & RsPara.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para3").Value) & " , P4(" & RsPara.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para4").Value) & " , P5(" & RsPara.Fields("p5").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para5").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value, 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									End If
								Else
									If TmpValue = 1 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value * (-1), 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									ElseIf TmpValue = 2 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , P2(" & RsPara.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para2").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value * (-1), 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									ElseIf TmpValue = 3 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , P2(" & RsPara.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para2").Value) & " , P3(" & RsPara.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para3").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value * (-1), 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									ElseIf TmpValue = 4 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , P2(" & RsPara.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para2").Value) & " , P3(" & RsPara.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para3").Value) & " , P4(" & RsPara.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para4").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value * (-1), 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									ElseIf TmpValue = 5 Then
										Myitems(Vchrow) = "P1(" & RsPara.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para1").Value) & " , P2(" & RsPara.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para2").Value) & " , P3(" & RsPara.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para3").Value) & " , P4(" & RsPara.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para4").Value) & " , P5(" & RsPara.Fields("p5").Value & ")" & " : " & MasterService.MasterParameterCode2Name(Rsparadetail.Fields("para5").Value) & " , Qty : " & Currencyformat(Rsparadetail.Fields("mainqty").Value * (-1), 2) & "(" & Rsparadetail.Fields("munit").Value & ")"
										Vchrow = Vchrow + 1
									End If
								End If
								' The Qty and Unit cells, and Price and Amount when shown, are
								' blanked for detail rows. Only the description in the item column
								' carries data.
								Myitems(Vchrow) = ""
								Vchrow = Vchrow + 1
								Myitems(Vchrow) = ""
								Vchrow = Vchrow + 1
								If ReportFilters(6) = "Y" Then
									Myitems(Vchrow) = ""
									Vchrow = Vchrow + 1
									Myitems(Vchrow) = ""
									Vchrow = Vchrow + 1
								End If
								Itemsindex = New ListViewItem(Myitems)
								Itemsindex.ForeColor = Color.Chocolate
								MastList.Items.Add(Itemsindex)
								Rsparadetail.MoveNext()
							End While
						End If
						' Moves to the next config row. The detail recordset is fetched again for
						' it with the same query.
						RsPara.MoveNext()
					End While
				End If

			Else

				' Cancelled vouchers produce a row only when filter 9 is "Y". Otherwise both the
				' placeholder row and any item lines of a cancelled voucher are skipped.
				If ReportFilters(9) = "Y" Then

					If AppGlobals.Comp_CompanyDateType = PxFinCr Then
						Myitems(0) = FinancialDate(RsVch.Fields("dated").Value)
					Else
						Myitems(0) = Format(RsVch.Fields("dated").Value, "dd-MM-yyyy")
					End If
					Myitems(1) = Trim(RsVch.Fields("vchno").Value)

					' The party column shows "Cancelled" instead of the party name, so the reader
					' can tell these rows apart from live vouchers.
					Myitems(2) = "Cancelled"

					' Cells 3 to 7, and 8 and 9 with prices on, are blanked. The row adds nothing
					' to the footer totals and does not change LineNo or CurrEntryNo.
					Vchrow = 3
					Myitems(Vchrow) = ""
					Vchrow = Vchrow + 1

					Myitems(Vchrow) = ""
					Vchrow = Vchrow + 1

					Myitems(Vchrow) = ""
					Vchrow = Vchrow + 1

					Myitems(Vchrow) = ""
					Vchrow = Vchrow + 1

					Myitems(Vchrow) = ""
					Vchrow = Vchrow + 1
					If ReportFilters(6) = "Y" Then
						Myitems(Vchrow) = ""
						Vchrow = Vchrow + 1

						Myitems(Vchrow) = ""
						Vchrow = Vchrow + 1
					End If

					Itemsindex = New ListViewItem(Myitems)
					Itemsindex.ForeColor = Color.Chocolate
					MastList.Items.Add(Itemsindex)

				End If

			End If
			' Moving to the next row comes last, so every branch above sees the same current
			' record.
			RsVch.MoveNext()

		End While

		' On normal completion both shared flags are set True, just as on the early refresh exit.
		' A later call will abort at its first row unless the caller clears reportAbort again.
		AppGlobals.tmpentercnt = True

		AppGlobals.reportAbort = True
		PrgressBar.Visible = False
		' DoEvents lets the form repaint the hidden bar and the filled list before control returns
		' to the caller.
		Application.DoEvents()

	End Sub

End Class
