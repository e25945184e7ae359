' Both methods fill a ListView report of masters: blocked ones from the masterhelp table and
' deactivated ones from master1, read through QueryExecutor as ADODB recordsets. Each follows the
' same sequence. If the refresh box is ticked and ReportReload is already True, it only runs the
' wrap-up. Otherwise it sets ReportReload, clears the list, writes the fiscal-year header, adds
' columns and picks a mastertype code from the first report filter. It then copies each row into a
' ListViewItem while advancing the progress bar. On both paths the method ends by setting
' AppGlobals.tmpentercnt and reportAbort to True and hiding the progress bar.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Public Class AuditApproveRepModule
	
	
	''' <summary>
	''' Lists blocked masters with their blocked voucher types and reason; only accounts (mastertype
	''' 2) or, for any other filter text, items (6) are covered.
	''' </summary>
	Public Sub loadListofBlockedMasters(ByRef LableHading As Label, Byref PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCount As Long
		Dim vchtypes() As String
		Dim vchname As String
		' ReportReload is ByRef and is set to True below, so a later call with the refresh box
		' ticked skips the query and just closes down the progress state.
		If RefreshReport.Checked = True And ReportReload = True Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			System.Windows.Forms.Application.DoEvents()
		Else
			ReportReload = True
			LableHading.Text = "List of Blocked Masters"
			MastList.Items.Clear()
			MastList.Columns.Clear()
			MastList.Refresh()
			
			Call PrintHeaders_or_Footers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
			'DATED
			If AppGlobals.Comp_CompanyDateType = LeapDate Then
				' The year end is the start plus one year minus one day, so a start of 1 April
				' gives 31 March of the next year. In LeapDate mode both dates go through
				' SqlFormatter.Roman2Eng instead of the dd-MM-yyyy format.
				Lbl_Header2.Text = " Fiscal Year from : " & SqlFormatter.Roman2Eng(AppGlobals.Comp_FYBegin_Roman) & "  to  " & SqlFormatter.Roman2Eng(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, AppGlobals.Comp_FYBegin_Roman)))
			Else
				Lbl_Header2.Text = " Fiscal Year from : " & Format(AppGlobals.Comp_FYBegin_Roman, "dd-MM-yyyy") & "  to  " & Format(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, AppGlobals.Comp_FYBegin_Roman)), "dd-MM-yyyy")
			End If
			
			MastList.Columns.Add("Blocked Account", 330, System.Windows.Forms.HorizontalAlignment.Left)
			MastList.Columns.Add("Blocked for Voucher Types", 500, System.Windows.Forms.HorizontalAlignment.Left)
			MastList.Columns.Add("Reason", 200, System.Windows.Forms.HorizontalAlignment.Left)
			MastList.View = System.Windows.Forms.View.Details
			MastList.GridLines = True
			MastList.FullRowSelect = True
			
			Dim listr As System.Windows.Forms.ListViewItem
			
			Dim short_RS As Recordset
			Dim MCGID As Long
			Dim Select_Qry As String
			Dim listarr(9) As String
			' set_columns receives the list after the three default columns have been added.
			Call set_columns("ListofBlockedMasters", MastList)
			
			' Item(0) of an empty ArrayList throws, so callers must supply at least one filter
			' entry.
			If ReportFilters.Item(0) = "Account" Then
				MCGID = 2
			Else
				MCGID = 6
			End If
			
			' Only flagged rows (blockmaster=-1) are read; the display name comes from a
			' correlated lookup of master1 by code.
			Select_Qry = "select mastercode,(select name from master1 as m where m.code=masterhelp.mastercode) as name,blocknotes,blockvchtype from masterhelp where blockmaster=-1 and mastertype=" & CStr(MCGID) & " "
			short_RS = New Recordset
			short_RS = QueryExecutor.RunSqlQueryReturn(Select_Qry, 1)
			' Starting the counter at 1 makes the first row show progress, e.g. 4 rows give 25,
			' 50, 75 and 100. With no rows the loop never runs, so RecordCount is never used as a
			' divisor.
			ReportRowCount = 1
			Do While short_RS.EOF = False
				Debug.Print(Now)
				' The abort flag is tested once per row, so a stop leaves the rows already added
				' in the list.
				If AppGlobals.reportAbort = True Then
					Exit Do
				End If
				PrgressBar.Value = (ReportRowCount / (short_RS.RecordCount)) * 100
				ReportRowCount = ReportRowCount + 1
				' listarr is reused for every row: slots 0 and 1 are blanked, slot 2 is
				' overwritten and slots 3 to 9 stay Nothing. The item therefore receives ten
				' entries, more than the three columns.
				listarr(0) = ""
				listarr(1) = ""
				listarr(0) = short_RS("name").Value
				' blockvchtype holds comma-separated voucher type codes, and each code is passed
				' to gVoucherUtil.Vchtype2LongName to build the text of the second column.
				vchtypes = Split(short_RS("blockvchtype").Value, ",")
				For i As Integer = 0 To vchtypes.Length - 1
					If i = 0 Or i = 1 Then
						vchname = gVoucherUtil.Vchtype2LongName(vchtypes(i))
					Else
						vchname = vchname & "," & gVoucherUtil.Vchtype2LongName(vchtypes(i))
					End If
				Next
				listarr(1) = vchname
				listarr(2) = short_RS("blocknotes").Value
				listr = New System.Windows.Forms.ListViewItem((listarr))
				MastList.Items.Add(listr) : short_RS.MoveNext()
			Loop 
			short_RS.Close()
		End If
		
		' This runs after both the reload and the skip path, so the abort flag always ends up True
		' and the next load is the one that clears it.
		AppGlobals.tmpentercnt = True
		AppGlobals.reportAbort = True
		PrgressBar.Visible = False
		System.Windows.Forms.Application.DoEvents()
	End Sub
	''' <summary>
	''' Lists deactivated masters of the chosen kind with their parent group name. The header,
	''' column setup and progress handling are the same as in the blocked report.
	''' </summary>
	Public Sub loadListofDeActivatedMasters(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCount As Long
		Dim MCGID As Long
		If RefreshReport.Checked = True And ReportReload = True Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			System.Windows.Forms.Application.DoEvents()
		Else
			ReportReload = True
			LableHading.Text = "List of DeActivated Masters"
			MastList.Items.Clear()
			MastList.Columns.Clear()
			MastList.Refresh()
			
			Call PrintHeaders_or_Footers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
			'DATED
			If AppGlobals.Comp_CompanyDateType = LeapDate Then
				Lbl_Header2.Text = " Fiscal Year from : " & SqlFormatter.Roman2Eng(AppGlobals.Comp_FYBegin_Roman) & "  to  " & SqlFormatter.Roman2Eng(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, AppGlobals.Comp_FYBegin_Roman)))
			Else
				Lbl_Header2.Text = " Fiscal Year from : " & Format(AppGlobals.Comp_FYBegin_Roman, "dd-MM-yyyy") & "  to  " & Format(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, AppGlobals.Comp_FYBegin_Roman)), "dd-MM-yyyy")
			End If
			
			MastList.Columns.Add("DeActivated Account", 500, System.Windows.Forms.HorizontalAlignment.Left)
			MastList.Columns.Add("Parent Group", 500, System.Windows.Forms.HorizontalAlignment.Left)
			MastList.View = System.Windows.Forms.View.Details
			MastList.GridLines = True
			MastList.FullRowSelect = True
			
			Dim listr As System.Windows.Forms.ListViewItem
			
			Dim short_RS As Recordset
			Dim Select_Qry As String
			Dim listarr(9) As String
			Call set_columns("ListofDeActivatedMasters", MastList)
			
			' Maps the filter text to a master1 mastertype code. Text that matches no branch
			' leaves MCGID at 0, so the query asks for mastertype=0.
			If ReportFilters.Item(0) = "Account" Then
				MCGID = 2
			ElseIf ReportFilters.Item(0) = "Account Group" Then 
				MCGID = 1
			ElseIf ReportFilters.Item(0) = "Account Group Category" Then 
				MCGID = 113
			ElseIf ReportFilters.Item(0) = "Account Category" Then 
				MCGID = 101
			ElseIf ReportFilters.Item(0) = "Item" Then 
				MCGID = 6
			ElseIf ReportFilters.Item(0) = "Item Group" Then 
				MCGID = 5
			ElseIf ReportFilters.Item(0) = "Item Category" Then 
				MCGID = 121
			ElseIf ReportFilters.Item(0) = "Cost Center" Then 
				MCGID = 4
			ElseIf ReportFilters.Item(0) = "Cost Center Group" Then 
				MCGID = 3
			ElseIf ReportFilters.Item(0) = "Currency" Then 
				MCGID = 7
			ElseIf ReportFilters.Item(0) = "Unit" Then 
				MCGID = 8
			ElseIf ReportFilters.Item(0) = "Bill Sundry" Then 
				MCGID = 9
			ElseIf ReportFilters.Item(0) = "MC" Then 
				MCGID = 11
			ElseIf ReportFilters.Item(0) = "MC Group" Then 
				MCGID = 10
			ElseIf ReportFilters.Item(0) = "BOM" Then 
				MCGID = 15
			ElseIf ReportFilters.Item(0) = "SaleMan 1" Then 
				MCGID = 117
			ElseIf ReportFilters.Item(0) = "SaleMan 2" Then 
				MCGID = 118
			ElseIf ReportFilters.Item(0) = "SaleMan 3" Then 
				MCGID = 119
			ElseIf ReportFilters.Item(0) = "Tax Category" Then 
				MCGID = 25
			ElseIf ReportFilters.Item(0) = "Country" Then 
				MCGID = 55
			ElseIf ReportFilters.Item(0) = "State" Then 
				MCGID = 56
			ElseIf ReportFilters.Item(0) = "Bin" Then 
				MCGID = 130
			ElseIf ReportFilters.Item(0) = "TDS TCS" Then 
				MCGID = 201
			ElseIf ReportFilters.Item(0) = "Dealer Type" Then 
				MCGID = 1000
			ElseIf ReportFilters.Item(0) = "Contact" Then 
				MCGID = 109
			ElseIf ReportFilters.Item(0) = "Contact Group" Then 
				MCGID = 110
			ElseIf ReportFilters.Item(0) = "Trade" Then 
				MCGID = 111
			ElseIf ReportFilters.Item(0) = "Department" Then 
				MCGID = 112
			ElseIf ReportFilters.Item(0) = "Narration" Then 
				MCGID = 116
			ElseIf ReportFilters.Item(0) = "Process Master" Then 
				MCGID = 206
			ElseIf ReportFilters.Item(0) = "Process Category" Then 
				MCGID = 207
			ElseIf ReportFilters.Item(0) = "Process BOM" Then 
				MCGID = 208
			ElseIf ReportFilters.Item(0) = "Worker Group" Then 
				MCGID = 209
			ElseIf ReportFilters.Item(0) = "Worker" Then 
				MCGID = 210
			ElseIf ReportFilters.Item(0) = "Machine" Then 
				MCGID = 211
			End If
			
			' b44=-1 selects deactivated rows, sorted by name. parentgrpname is Null when no
			' master1 row has a code equal to parentgrp.
			Select_Qry = "select parentgrp,name,code,(select name from master1 as m where m.code=master1.parentgrp) as parentgrpname from master1 where b44=-1 and mastertype=" & CStr(MCGID) & " order by name "
			
			short_RS = New Recordset
			short_RS = QueryExecutor.RunSqlQueryReturn(Select_Qry, 1)
			ReportRowCount = 1
			Do While short_RS.EOF = False
				Debug.Print(Now)
				If AppGlobals.reportAbort = True Then
					Exit Do
				End If
				' Uses the same 1-based progress formula as the blocked report.
				PrgressBar.Value = (ReportRowCount / (short_RS.RecordCount)) * 100
				
				ReportRowCount = ReportRowCount + 1
				listarr(0) = ""
				listarr(1) = ""
				listarr(0) = short_RS("name").Value
				' A missing parent group name is shown as "Undefined" rather than left blank,
				' because assigning a DBNull value to the string slot would fail.
				If Not IsDBNull(short_RS("parentgrpname").Value) Then
					listarr(1) = short_RS("parentgrpname").Value
				Else
					listarr(1) = "Undefined"
				End If
				listr = New System.Windows.Forms.ListViewItem((listarr))
				MastList.Items.Add(listr) : short_RS.MoveNext()
			Loop 
			short_RS.Close()
		End If
		
		AppGlobals.tmpentercnt = True
		AppGlobals.reportAbort = True
		PrgressBar.Visible = False
		System.Windows.Forms.Application.DoEvents()
	End Sub
End Class
