' Builds a gate-pass-out report in MastList: each outgoing pass line (method 1) that still has a
' pending quantity is listed, followed by one row for each adjusting entry (method 2) that shares
' its refcode. The columns are added first, and every row then fills Rowstr in the same column
' order, while Throw_Total_Footer collects running totals at those same indexes.
' AppGlobals.reportAbort is shared with the caller: a second call with Refresh ticked raises it to
' stop a running build, and both row loops check it. Every path ends at LastLine, which closes the
' recordsets, recalculates the footer totals and hides the progress bar.
Imports ADODB
Partial Public Class AdvInvRepModule

	Public Sub loadPendingGatePassOutlist(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim Int_Countrec As Long
		' When Refresh is ticked and a report has already been loaded, this call stops the running
		' build instead of starting one, and jumps straight to the shared cleanup at LastLine.
		If RefreshReport.Checked = True And ReportReload = True Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			Application.DoEvents()
			GoTo LastLine
		End If
		' Marks a build as started, so the next call made with Refresh ticked takes the stop path
		' above.
		ReportReload = True
		LableHading.Text = "Gate Pass Out Statement"
		MastList.Items.Clear()
		MastList.Columns.Clear()
		MastList.Refresh()
		' Header4 and Header5 are set after this call, so the assignments below have the final say
		' on those two labels.
		reportHeading_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

		Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
		If AppGlobals.Comp_CompanyDateType = CalMonth Then
			Lbl_Header5.Text = "From : " & dtlSimpleDBDate(CType(ReportFilters(4), Date)) & " To : " & dtlSimpleDBDate(CType(ReportFilters(5), Date))
		Else
			Lbl_Header5.Text = "From : " & Format(CType(ReportFilters(4), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(5), Date), "dd-MM-yyyy")
		End If
		' The column order here must match the order in which the loops fill Rowstr, and footer
		' totals are indexed by the same position. The optional Amount and Location columns shift
		' every later column by one each.
		MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
		MastList.Columns.Add("Vchno", 80, HorizontalAlignment.Left)
		MastList.Columns.Add("Vchtype", 80, HorizontalAlignment.Left)
		MastList.Columns.Add("Party Name", 80, HorizontalAlignment.Left)
		MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
		MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
		MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
		MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
		MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
		If ReportFilters(8) = "Y" Then
			MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
		End If

		If ReportFilters(7) = "Y" Then
			MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
		End If
		MastList.Columns.Add("Adj. Date", 100, HorizontalAlignment.Left)
		MastList.Columns.Add("Adj. Vchno.", 100, HorizontalAlignment.Left)
		MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
		MastList.Columns.Add("Adj. Vchtype", 100, HorizontalAlignment.Left)
		ListViewColumnSorter(MastList)
		MastList.View = View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True

		Dim Rowstr(50) As String
		Call DrawReportHeader("PendingGatePassOutlist", MastList)
		Dim lvitem As ListViewItem
		' i is a Double used as an array index, but it only ever holds whole numbers, so each
		' index is exact.
		Dim i As Double = 0.0
		Dim Sql As String
		Dim Sql2 As String

		Dim rsCopy As New Recordset
		' PendingQTY sums MainQty over every row with this refcode, both methods, and AdjQTY sums
		' only the method-2 rows. If method-2 rows hold negative quantities, for example 10 out
		' and -4 back, PendingQTY is 6 and the Adj. Qty. cell shows 4.
		Sql = "   select dated,vchno,vchtype,vchcode,MainQty,refcode,"
		' ReportFilters(6) is placed in the query as a column name, so it chooses which master1
		' column is shown for the party and item names.
		Sql = Sql & " (select " & ReportFilters(6) & " from master1 as m where m.code=VchItemRef_GatePass.Partycode) as party_name,"
		Sql = Sql & " (select " & ReportFilters(6) & " from master1 as m where m.code=VchItemRef_GatePass.itemcode) as item_name,"
		Sql = Sql & " (select name from master1 as m where m.code=VchItemRef_GatePass.mccode) as mclocation, "
		Sql = Sql & " (select sum(MainQty)  from VchItemRef_GatePass as t where t.Refcode=VchItemRef_GatePass.Refcode) as PendingQTY,"
		Sql = Sql & " (select sum(MainQty)  from VchItemRef_GatePass as t where t.Refcode=VchItemRef_GatePass.Refcode and t.Method=2) as AdjQTY,"
		Sql = Sql & " (select MainQty from VchItemRef_GatePass as t where t.Refcode=VchItemRef_GatePass.refcode and t.Method=1) as qty,"
		Sql = Sql & " (select Amount from VchItemRef_GatePass as t where t.refcode=VchItemRef_GatePass.refcode and t.Method=1) as amt,"
		Sql = Sql & " (select name from master1 where code in(select itemcode from VchItemRef_GatePass as t where t.Refcode=VchItemRef_GatePass.Refcode)) as unit,"
		Sql = Sql & " (select Top 1 vchno from VchItemRef_GatePass as v where v.refcode=VchItemRef_GatePass.refcode and v.method =2) as adjvchno,"
		Sql = Sql & " (select Top 1 vchtype from VchItemRef_GatePass as v where v.refcode=VchItemRef_GatePass.refcode and v.method =2) as adjvchtype,"
		Sql = Sql & " (select Top 1 dated from VchItemRef_GatePass as v where v.refcode=VchItemRef_GatePass.refcode and v.method =2) as adjdate,"
		Sql = Sql & " (select seriescode from Tran1 as t where t.vchcode=VchItemRef_GatePass.vchcode) as seriescode"
		Sql = Sql & " from VchItemRef_GatePass where method=1 "
		' A scope value other than ALL, GROUP, ONE or SELECTED adds no party filter.
		If ReportFilters(0) = "ALL" Then
			Sql = Sql & ""
		ElseIf ReportFilters(0) = "GROUP" Then
			' The group list is followed directly by -1, so it must end in a comma. The -1 also
			' keeps the IN list from being empty.
			Sql = Sql & "  and partycode in (select code from master1 where mastertype=2  and parentgrp in (" & GetLevelwise_Account_Groupcodes(ReportFilters(1), False) & "-1))"
		ElseIf ReportFilters(0) = "ONE" Then
			' The party matches on either name or alias, and single quotes are doubled so that a
			' name containing an apostrophe stays inside the literal.
			Sql = Sql & "  and partycode in (select code from master1 where  mastertype=2   and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
		ElseIf ReportFilters(0) = "SELECTED" Then
			Sql = Sql & "  and partycode in (" & AppGlobals.TempSelectedAccount & ")"
		End If
		If ReportFilters(3) = "--All Series--" Then
			Sql = Sql & ""
		Else
			Sql = Sql & " and vchcode in(select vchcode from tran1 as t where t.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(3), 29) & ")  "
		End If
		' Both ends of the date range are inclusive.
		Sql = Sql & " and dated >= " & funcDatePickerString(CType(ReportFilters(4), Date), 0, False) & "  and dated <= " & funcDatePickerString(CType(ReportFilters(5), Date), 0, False) & "  "
		Sql = Sql & "  order by dated,vchcode"
		Dim rs As New Recordset
		rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sql, 1)
		Int_Countrec = 1
		Do While Not rs.EOF()
			If AppGlobals.reportAbort = True Then
				Exit Do
			End If
			' Passes that are fully settled (PendingQTY of 0) are skipped. Skipped rows do not
			' advance Int_Countrec, so the bar ends below 100: with 4 rows and one skipped, it
			' reaches 25, 50 and 75.
			If CDbl(rs.Fields("PendingQTY").Value) = 0 Then GoTo Nextrec

			PrgressBar.Value = Int_Countrec / rs.RecordCount * 100
			Int_Countrec = Int_Countrec + 1
			i = 0.0
			' Only slots 0 to 19 are cleared. Cells that are skipped on purpose, such as a null
			' location, rely on this to appear blank.
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			Rowstr(i) = "" : i = i + 1
			i = 0.0
			i = 0.0
			If AppGlobals.Comp_CompanyDateType = CalMonth Then
				Rowstr(i) = dtlSimpleDBDate(CType(rs.Fields("dated").Value, Date))
			Else
				Rowstr(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
			End If
			i = i + 1
			Rowstr(i) = Trim(rs.Fields("vchno").Value) : i = i + 1
			If Not IsDBNull(rs.Fields("Vchtype").Value) Then
				Rowstr(i) = AppGlobals.MasterData.Vchtype2ShortName(CLng(rs.Fields("Vchtype").Value))
			End If
			i = i + 1
			Rowstr(i) = rs.Fields("party_name").Value : i = i + 1
			Rowstr(i) = rs.Fields("item_name").Value : i = i + 1
			Rowstr(i) = NumberFormat(rs.Fields("MainQty").Value, AppGlobals.InventorySettings.QtyDecimal)
			' An empty footer slot is seeded with 0 so that CDbl does not fail on "". Each total
			' is rounded to 2 places after every addition.
			If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
			Throw_Total_Footer(i) = DblDecFix(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("MainQty").Value), 2)
			i = i + 1
			' With no method-2 rows, AdjQTY is null: the cell stays blank and its footer total is
			' not touched.
			If Not IsDBNull(rs.Fields("AdjQTY").Value) Then
				Rowstr(i) = NumberFormat(rs.Fields("AdjQTY").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
				If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
				Throw_Total_Footer(i) = DblDecFix(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("AdjQTY").Value * -1), 2)
				i = i + 1
			Else
				Rowstr(i) = "" : i = i + 1
			End If
			Rowstr(i) = NumberFormat(rs.Fields("PendingQTY").Value, AppGlobals.InventorySettings.QtyDecimal)
			If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
			Throw_Total_Footer(i) = DblDecFix(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("PendingQTY").Value), 2)
			i = i + 1
			Rowstr(i) = rs.Fields("unit").Value : i = i + 1

			If ReportFilters(8) = "Y" Then
				' The cell is rounded to the currency's decimal places, but the footer total is
				' rounded to 2.
				Rowstr(i) = DblDecFix(rs.Fields("amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
				If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
				Throw_Total_Footer(i) = DblDecFix(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("amt").Value), 2)
				i = i + 1
			End If

			If ReportFilters(7) = "Y" Then
				' A null location leaves the cell blank but still advances i, keeping the
				' adjustment columns aligned.
				If Not IsDBNull(rs.Fields("mclocation").Value) Then Rowstr(i) = rs.Fields("mclocation").Value
				i = i + 1
			End If

			' On the pass row, the adjustment columns are always left blank. Those details appear
			' on the rows added by the inner loop.
			If Not IsDBNull(rs.Fields("adjdate").Value) Then
				Rowstr(i) = ""
			End If
			i = i + 1
			If Not IsDBNull(rs.Fields("adjvchno").Value) Then
				Rowstr(i) = ""
			End If
			i = i + 1
			If Not IsDBNull(rs.Fields("adjvchtype").Value) Then
				Rowstr(i) = ""
				i = i + 1
			Else
				Rowstr(i) = ""
			End If

			Call AddItemInList(MastList, Rowstr, CLng(rs.Fields("Vchcode").Value), 1, 1, 1, 0)
			lvitem = New ListViewItem(Rowstr)
			' Tag is "vchcode;vchtype;seriescode;" with a trailing semicolon.
			lvitem.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("SeriesCode").Value & ";"
			MastList.Items.Add(lvitem)
			' Fetches the adjusting entries for this pass, linked by refcode. Each becomes its own
			' row beneath the pass row.
			Sql2 = "select *,(select seriescode from Tran1 as t where t.vchcode=VchItemRef_GatePass.vchcode) as seriescode from VchItemRef_GatePass where  refcode = " & rs.Fields("Refcode").Value & " and Method = 2"
			' Closes the previous pass's adjustment recordset before it is reused.
			If rsCopy IsNot Nothing AndAlso rsCopy.State = ObjectStateEnum.adStateOpen Then rsCopy.Close()
			rsCopy = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sql2, 1)

			Do While Not rsCopy.EOF()
				' Unlike the outer check, a stop request here jumps straight to cleanup and skips
				' the remaining rows of this pass.
				If AppGlobals.reportAbort = True Then
					GoTo LastLine
				End If
				i = 0.0
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				i = 0.0
				i = 0.0
				' Blanks the nine fixed pass columns, plus Amount and Location when they are
				' shown, so the adjustment fields land in the last four columns. With both options
				' on, the adjustment date goes to index 11.
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				Rowstr(i) = "" : i = i + 1
				If ReportFilters(8) = "Y" Then
					Rowstr(i) = "" : i = i + 1
				End If
				If ReportFilters(7) = "Y" Then
					Rowstr(i) = "" : i = i + 1
				End If

				' The adjustment date is always shown as dd-MM-yyyy, whatever the company date
				' type.
				If Not IsDBNull(rsCopy.Fields("dated").Value) Then Rowstr(i) = Format(rsCopy.Fields("dated").Value, "dd-MM-yyyy")
				i = i + 1
				If Not IsDBNull(rsCopy.Fields("Vchno").Value) Then Rowstr(i) = Trim(rsCopy.Fields("Vchno").Value)
				i = i + 1
				If Not IsDBNull(rsCopy.Fields("MainQty").Value) Then
					' The quantity is negated for display, and its total goes into the second Qty.
					' column's footer slot.
					Rowstr(i) = NumberFormat(rsCopy.Fields("MainQty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
					If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
					Throw_Total_Footer(i) = DblDecFix(CDbl(Throw_Total_Footer(i)) + CDbl(rsCopy.Fields("MainQty").Value * -1), 2)
					i = i + 1
				Else
					Rowstr(i) = "" : i = i + 1
				End If
				' The voucher type is mapped to a short name only when the field holds a value;
				' otherwise the cell is blank.
				If Len(rsCopy.Fields("Vchtype").Value) > 0 Then
					If Not IsDBNull(rsCopy.Fields("Vchtype").Value) Then
						If Not IsDBNull(rsCopy.Fields("Vchtype").Value) Then
							Rowstr(i) = AppGlobals.MasterData.Vchtype2ShortName(CLng(rsCopy.Fields("Vchtype").Value))
						End If
					Else
						Rowstr(i) = ""
					End If
				Else
					Rowstr(i) = ""
				End If
				i = i + 1
				Call AddItemInList(MastList, Rowstr, CLng(rsCopy.Fields("Vchcode").Value), 1, 1, 1, 0)
				lvitem = New ListViewItem(Rowstr)
				' Adjustment rows carry their own voucher's code, type and series, so opening one
				' opens the adjusting voucher rather than the pass.
				lvitem.Tag = rsCopy.Fields("Vchcode").Value & ";" & rsCopy.Fields("vchtype").Value & ";" & rsCopy.Fields("seriescode").Value & ";"
				MastList.Items.Add(lvitem)
				rsCopy.MoveNext()
			Loop
Nextrec:
			rs.MoveNext()
		Loop
' Reached after a finished build, after a stop inside either loop, and from the Refresh stop path.
' On that last path rs and rsCopy are Nothing, which the checks below allow for.
LastLine:
		If rsCopy IsNot Nothing AndAlso rsCopy.State = ObjectStateEnum.adStateOpen Then rsCopy.Close()
		If rs IsNot Nothing AndAlso rs.State = ObjectStateEnum.adStateOpen Then rs.Close()
		' Throw_Total_Footer is replaced with what GetListviewColumnTotal returns for the list as
		' it now stands.
		Throw_Total_Footer = GetListviewColumnTotal(MastList, Throw_Total_Footer)
		AppGlobals.tmpentercnt = True
		' reportAbort is left True, so it must be cleared before the next build, or the outer loop
		' exits on its first row.
		AppGlobals.reportAbort = True
		PrgressBar.Visible = False
		Application.DoEvents()
	End Sub

End Class
