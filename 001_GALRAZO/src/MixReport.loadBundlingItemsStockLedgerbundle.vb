' Builds a bundle-wise stock ledger for one item in a ListView. It reads the item's three unit
' names, then forms an opening balance from the opening-stock table plus transactions dated before
' the start date. It then lists every bundle movement in the date range, with in and out
' quantities, optional amounts and a running closing balance for each unit level. Filters arrive
' by position in ReportFilters, and the view and amount flags decide which columns exist. Row
' cells must be added in exactly the same order as the column headers, and footer totals build up
' in Throw_Total_Footer by cell index. Every exit passes through the ExitReport label.
Imports System.Data.SqlClient
Imports ADODB
Imports System.Math
Partial Public Class MixReport


	''' <summary>
	''' ReportFilters is read by index: 0 item name, 1 MC mode, 2 MC group name, 3 MC name, 4 bin
	''' mode, 5 under-MC name, 6 bin name, 7 and 8 the date range, 9 the master1 column used for the
	''' item name, 10 unit view, 11 amount flag. ReportReload is set here and read on the next call.
	''' </summary>
	Public Sub loadBundlingItemsStockLedgerbundle(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
							   ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
							   ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
							   ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
							   ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
							   ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Only EnableBin is read from these settings, and it decides whether the bin filter
        ' applies.
        Dim MyCompanyDetail As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim RecCtr As Long


		' These flags start False, so an unrecognised ReportFilters(10) value leaves only the
		' Date, Type and Vch. No. columns.
		Dim ViewMain As Boolean
		Dim ViewAlt As Boolean
		Dim ViewSubAlt As Boolean
		Dim ViewAmt As Boolean

		' With the refresh box checked, a call made while ReportReload is already True builds
		' nothing and goes straight to cleanup. Any other call arms ReportReload for the next one.
		If RefreshReport.Checked And ReportReload = True Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			Application.DoEvents()
			GoTo ExitReport
		Else
			ReportReload = True
		End If

		LableHading.Text = "Bundle wise Stock Ledger"
		MastList.Items.Clear()
		MastList.Columns.Clear()
		MastList.Refresh()

		ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

		If ReportFilters(10) = "All" Then
			ViewMain = True
			ViewAlt = True
			ViewSubAlt = True
		ElseIf ReportFilters(10) = "Main" Then
			ViewMain = True
		ElseIf ReportFilters(10) = "Alternate" Then
			ViewAlt = True
		ElseIf ReportFilters(10) = "Sub" Then
			ViewSubAlt = True
		End If
		' Only the exact string "Y" turns on the average and amount columns.
		If ReportFilters(11) = "Y" Then ViewAmt = True


		' Type 6 is the same master type that the unit query below filters on.
		Dim ItemCode As Long = MasterData.MasterName2Code(ReportFilters(0), 6, 0)


		Dim RsMast As ADODB.Recordset = New ADODB.Recordset
		Dim SqlStr As String
		Dim tmpQtyUnit As String = ""
		Dim tmpAQtyUnit As String = ""
		Dim tmpSQtyUnit As String = ""

		' Unit names come from the item's v1, v4 and v8 codes through subqueries. A missing name
		' leaves the unit string empty, so its headers read "()".
		SqlStr = " select v1,(select m1.name from master1 as m1 where m1.code=master1.v1) as MUnit"
		SqlStr = SqlStr & ",v4,(select m1.name from master1 as m1 where m1.code=master1.v4) as AUnit"
		SqlStr = SqlStr & ",v8,(select m1.name from master1 as m1 where m1.code=master1.v8) as SUnit"

		SqlStr = SqlStr & " from master1  where mastertype=6 and  code=" & ItemCode & "  "
		RsMast = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
		' If several rows matched, the last one's names would win.
		If RsMast.RecordCount > 0 Then
			Do While Not RsMast.EOF
				If Not IsDBNull(RsMast.Fields("MUnit").Value) Then tmpQtyUnit = RsMast.Fields("MUnit").Value
				If Not IsDBNull(RsMast.Fields("AUnit").Value) Then tmpAQtyUnit = RsMast.Fields("AUnit").Value
				If Not IsDBNull(RsMast.Fields("SUnit").Value) Then tmpSQtyUnit = RsMast.Fields("SUnit").Value
				RsMast.MoveNext()
			Loop
		End If

		' Each enabled level adds Qty In, then Avg and Amt In, then Qty Out, then Avg and Amt Out,
		' then Closing Bal., with the amount pairs only when ViewAmt is set. The row loop must
		' push cells in this same order. With All levels and amounts that is 3 + 3×7 = 24 columns,
		' which fits in tmpArr.
		MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
		MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
		MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
		If ViewMain Then MastList.Columns.Add("Qty. In (" & tmpQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewMain And ViewAmt Then MastList.Columns.Add("Avg. Amt. (" & tmpQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewMain And ViewAmt Then MastList.Columns.Add("Amt. In (" & tmpQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewMain Then MastList.Columns.Add("Qty. Out (" & tmpQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewMain And ViewAmt Then MastList.Columns.Add("Avg. Amt. (" & tmpQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewMain And ViewAmt Then MastList.Columns.Add("Amt. Out (" & tmpQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewMain Then MastList.Columns.Add("Closing Bal. (" & tmpQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewAlt Then MastList.Columns.Add("Qty. In (" & tmpAQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewAlt And ViewAmt Then MastList.Columns.Add("Avg. Amt. (" & tmpAQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewAlt And ViewAmt Then MastList.Columns.Add("Amt. In (" & tmpAQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewAlt Then MastList.Columns.Add("Qty. Out (" & tmpAQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewAlt And ViewAmt Then MastList.Columns.Add("Avg. Amt. (" & tmpAQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewAlt And ViewAmt Then MastList.Columns.Add("Amt. Out (" & tmpAQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewAlt Then MastList.Columns.Add("Closing Bal. (" & tmpAQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewSubAlt Then MastList.Columns.Add("Qty. In (" & tmpSQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewSubAlt And ViewAmt Then MastList.Columns.Add("Avg. Amt. (" & tmpSQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewSubAlt And ViewAmt Then MastList.Columns.Add("Amt. In (" & tmpSQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewSubAlt Then MastList.Columns.Add("Qty. Out (" & tmpSQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewSubAlt And ViewAmt Then MastList.Columns.Add("Avg. Amt. (" & tmpSQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewSubAlt And ViewAmt Then MastList.Columns.Add("Amt. Out (" & tmpSQtyUnit & ")", 100, HorizontalAlignment.Right)
		If ViewSubAlt Then MastList.Columns.Add("Closing Bal. (" & tmpSQtyUnit & ")", 100, HorizontalAlignment.Right)


		MastList.View = View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True


		If AppGlobals.Comp_CompanyDateType = AltDateTypeName Then
			Lbl_Header4.Text = "Date From : " & FormatDateText(CDate(ReportFilters(7))) & " To : " & FormatDateText(CDate(ReportFilters(8)))
		Else
			Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
		End If
		Lbl_Header2.Text = "Item Name : " & ReportFilters(0)

		' Any mode other than ALL or GROUP shows the name held at index 3.
		If ReportFilters(1) = "ALL" Then
			Lbl_Header5.Text = "All MCs"
		ElseIf ReportFilters(1) = "GROUP" Then
			Lbl_Header5.Text = "MC Group Name : " & ReportFilters(2)
		Else
			Lbl_Header5.Text = "MC Name : " & ReportFilters(3)
		End If

		' Because AND binds tighter than OR, the subquery excludes a voucher that matches either
		' the adjrectype/vchtype pair or the series list. This exclusion applies to both the
		' earlier-transaction opening query and the bundle query.
		Dim Condn3 As String
		Condn3 = " and vchtype not in (12,13,26,27,30,31,32,39,36) "
		Condn3 &= " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2) "
		Condn3 &= " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"

		' The period range includes both end dates. The opening range is strictly before the
		' start, so a movement on the start date appears in the ledger and not in the opening.
		Dim Condn As String = " dated>=" & SQ(CDate(ReportFilters(7)), 0, False) & " and dated<=" & SQ(CDate(ReportFilters(8)), 0, False) & " "
		Dim Condn2 As String = " dated<" & SQ(CDate(ReportFilters(7)), 0, False) & "  "

		Dim Condn4 As String = ""

		' The bin filter is added only to the bundle query, so the opening balance is never
		' narrowed by bin.
		If MyCompanyDetail.EnableBin Then
			If ReportFilters(4) = "ALL" Then
				Condn4 = ""
			End If
			If ReportFilters(4) = "Under MC" Then Condn4 = " and mccode = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
			If ReportFilters(4) = "ONE" Then Condn4 = " and Bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
		End If


		' The same MC choice is written twice: Condn5 filters masterbundle.mccode, and Condn6
		' filters mastercode2 in the opening queries. The SELECTED mode uses a code list held in
		' AppGlobals.TempSelectedMC.
		Dim Condn5 As String = ""
		Dim Condn6 As String = ""
		If ReportFilters(1) = "ALL" Then
			Condn5 = ""
			Condn6 = ""
		ElseIf ReportFilters(1) = "GROUP" Then
			Condn5 = " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & GetAllChrGrp(ReportFilters(2)) & "-1))"
			Condn6 = " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetAllChrGrp(ReportFilters(2)) & "-1))"
		ElseIf ReportFilters(1) = "ONE" Then
			Condn5 = " and mccode = " & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " "
			Condn6 = " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " "
		ElseIf ReportFilters(1) = "SELECTED" Then
			Condn5 = " and mccode in (" & AppGlobals.TempSelectedMC & ")"
			Condn6 = " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
		End If

		Dim MainOpQty As Double = 0
		Dim AltOpQty As Double = 0
		Dim SubAltOpQty As Double = 0
		' The opening starts from the summed opening-stock quantities of the three levels. Null
		' sums leave the level at 0.
		SqlStr = " select sum(v1) as MOpQty,sum(v2) as AOpQty,sum(v3) as SOpQty,sum(v4) as OpAmt"
		SqlStr = SqlStr & " from MasterOpnItem where mastercode1=" & ItemCode & " " & Condn6 & ""
		RsMast = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
		If RsMast.RecordCount > 0 Then
			Do While Not RsMast.EOF
				If Not IsDBNull(RsMast.Fields("MOpQty").Value) Then MainOpQty = RsMast.Fields("MOpQty").Value
				If Not IsDBNull(RsMast.Fields("AOpQty").Value) Then AltOpQty = RsMast.Fields("AOpQty").Value
				If Not IsDBNull(RsMast.Fields("SOpQty").Value) Then SubAltOpQty = RsMast.Fields("SOpQty").Value
				RsMast.MoveNext()
			Loop
		End If


		' Earlier trantype 1 quantities are added with their signs. For example, an opening stock
		' of 100 plus an earlier net sum of -30 gives an opening of 70.
		SqlStr = " select sum(v145) as MOpQty,sum(v146) as AOpQty,sum(v147) as SOpQty,sum(v151) as OpAmt"
		SqlStr = SqlStr & " from tran2  where " & Condn2 & " and  trantype=1 " & Condn3 & " and  mastercode1=" & ItemCode & " " & Condn6 & ""
		RsMast = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
		If RsMast.RecordCount > 0 Then
			Do While Not RsMast.EOF
				If Not IsDBNull(RsMast.Fields("MOpQty").Value) Then MainOpQty = MainOpQty + RsMast.Fields("MOpQty").Value
				If Not IsDBNull(RsMast.Fields("AOpQty").Value) Then AltOpQty = AltOpQty + RsMast.Fields("AOpQty").Value
				If Not IsDBNull(RsMast.Fields("SOpQty").Value) Then SubAltOpQty = SubAltOpQty + RsMast.Fields("SOpQty").Value
				RsMast.MoveNext()
			Loop
		End If


		' Any bin mode other than ALL or Under MC is labelled with the bin name at index 6.
		If ReportFilters(4) = "ALL" Then
			Lbl_Header3.Text = "All Bin, Opn Bal :"
		ElseIf ReportFilters(4) = "Under MC" Then
			Lbl_Header3.Text = "Under MC Name : " & ReportFilters(5) & ", Opn Bal :"
		Else
			Lbl_Header3.Text = "Bin Name : " & ReportFilters(6) & ", Opn Bal :"
		End If

		If ViewMain Then Lbl_Header3.Text = Lbl_Header3.Text & " " & FormatAmount(MainOpQty, 2) & "(" & tmpQtyUnit & ")/-"
		If ViewAlt Then Lbl_Header3.Text = Lbl_Header3.Text & " " & FormatAmount(AltOpQty, 2) & "(" & tmpAQtyUnit & ")/-"
		If ViewSubAlt Then Lbl_Header3.Text = Lbl_Header3.Text & " " & FormatAmount(SubAltOpQty, 2) & "(" & tmpSQtyUnit & ")/-"

		' The footer first shows the opening figures. It is rewritten after the loop, so an
		' aborted run keeps these values.
		Lbl_Footer4.Text = " Closing Bal. : "
		If ViewMain Then Lbl_Footer4.Text = Lbl_Footer4.Text & " " & FormatAmount(MainOpQty, 2) & "(" & tmpQtyUnit & ")/-"
		If ViewAlt Then Lbl_Footer4.Text = Lbl_Footer4.Text & " " & FormatAmount(AltOpQty, 2) & "(" & tmpAQtyUnit & ")/-"
		If ViewSubAlt Then Lbl_Footer4.Text = Lbl_Footer4.Text & " " & FormatAmount(SubAltOpQty, 2) & "(" & tmpSQtyUnit & ")/-"

		Dim tmpArr(40) As String
		' The inner query returns one row per distinct voucher, line, item, MC and bin. Each row
		' takes its quantities and amount from the tran2 line whose vchcode, item, MC and srno
		' match. The outer ORDER BY sorts by date and then by Mqty descending, so inward rows come
		' before outward rows on the same date. ReportFilters(9) is placed in the query as a
		' column name.
		SqlStr = " select * from (select vchcode,vchtype,vchno,dated,VchItemSrno "
		SqlStr = SqlStr & ",(select seriescode from tran1 where vchcode=masterbundle.vchcode) as seriescode"
		SqlStr = SqlStr & ",itemcode ,(select " & ReportFilters(9) & " from master1 where code=masterbundle.itemcode) as Iname"
		SqlStr = SqlStr & ",mccode,(select name from master1 where code=masterbundle.mccode) as McName"
		SqlStr = SqlStr & ",bincode ,(select name from master1 where code=masterbundle.bincode) as BinName"
		SqlStr = SqlStr & ",(select v145 from tran2 where vchcode=masterbundle.vchcode and trantype=1 and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode and srno=masterbundle.VchItemSrno ) as Mqty"
		SqlStr = SqlStr & ",(select v146 from tran2 where vchcode=masterbundle.vchcode and trantype=1 and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode and srno=masterbundle.VchItemSrno ) as Aqty"
		SqlStr = SqlStr & ",(select v147 from tran2 where vchcode=masterbundle.vchcode and trantype=1 and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode and srno=masterbundle.VchItemSrno ) as Sqty"
		SqlStr = SqlStr & ",(select v151 from tran2 where vchcode=masterbundle.vchcode and trantype=1 and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode and srno=masterbundle.VchItemSrno ) as Amt"
		SqlStr = SqlStr & " from masterbundle where " & Condn & " " & Condn3 & " and itemcode = " & ItemCode & " " & Condn5 & " " & Condn4 & ""
		SqlStr = SqlStr & "group by vchcode,vchtype,vchno,dated,VchItemSrno,itemcode,mccode,bincode ) as vv"
		SqlStr = SqlStr & " order by dated,Mqty desc,vchno,vchcode,Vchtype,VchItemSrno"

		RsMast = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)


		' The running balances start from the opening, so each row's closing figure includes all
		' earlier stock.
		Dim TotalOpnQty As Double = MainOpQty
		Dim TotalOpnAQty As Double = AltOpQty
		Dim TotalOpnSQty As Double = SubAltOpQty

		Dim Mqty As Double
		Dim Aqty As Double
		Dim Sqty As Double
		Dim Amt As Double
		Dim tmpCtr As Integer
		Dim MainAvgAmt As Double
		Dim AltAvgAmt As Double
		Dim SubAltAvgAmt As Double

		RecCtr = 1
		' This method never clears reportAbort and sets it True on exit, so the caller must reset
		' it to False or no rows are listed.
		Do While Not RsMast.EOF
			Application.DoEvents()
			If AppGlobals.reportAbort Then GoTo ExitReport

			' For example, with 4 records the bar reads 25, 50, 75 and then 100.
			PrgressBar.Value = (RecCtr / RsMast.RecordCount) * 100
			RecCtr = RecCtr + 1
			For i As Integer = 0 To 39
				tmpArr(i) = ""
			Next

			tmpCtr = 0
			Mqty = 0
			Aqty = 0
			Sqty = 0
			Amt = 0
			If Not IsDBNull(RsMast.Fields("Mqty").Value) Then Mqty = RsMast.Fields("Mqty").Value
			If Not IsDBNull(RsMast.Fields("Aqty").Value) Then Aqty = RsMast.Fields("Aqty").Value
			If Not IsDBNull(RsMast.Fields("Sqty").Value) Then Sqty = RsMast.Fields("Sqty").Value
			If Not IsDBNull(RsMast.Fields("Amt").Value) Then Amt = RsMast.Fields("Amt").Value

			' The average is amount per unit of that level. For example, Amt 500 over Mqty 20
			' gives 25. A zero quantity leaves the previous row's average in place.
			If Mqty <> 0 Then MainAvgAmt = Amt / Mqty
			If Aqty <> 0 Then AltAvgAmt = Amt / Aqty
			If Sqty <> 0 Then SubAltAvgAmt = Amt / Sqty

			' Quantities are signed, with positive values inward and negative values outward. For
			' example, an opening of 70 followed by +20 and then -15 gives closing figures of 90
			' and 75.
			TotalOpnQty = TotalOpnQty + Mqty
			TotalOpnAQty = TotalOpnAQty + Aqty
			TotalOpnSQty = TotalOpnSQty + Sqty
			If AppGlobals.Comp_CompanyDateType = AltDateTypeName Then
				tmpArr(tmpCtr) = FormatDateText(CDate(RsMast.Fields("dated").Value))
				tmpCtr = tmpCtr + 1
			Else
				tmpArr(tmpCtr) = Format(RsMast.Fields("dated").Value, "dd-MM-yyyy")
				tmpCtr = tmpCtr + 1
			End If
			tmpArr(tmpCtr) = MasterData.Vchtype2ShortName(RsMast.Fields("vchtype").Value)
			tmpCtr = tmpCtr + 1
			tmpArr(tmpCtr) = Trim(RsMast.Fields("vchno").Value)
			tmpCtr = tmpCtr + 1

			' A positive quantity fills the In cells and blanks the Out cells. Zero or negative
			' fills the Out cells instead. Either way the cell count stays equal to the header
			' layout, which keeps later levels aligned.
			If ViewMain Then
				If Mqty > 0 Then
					tmpArr(tmpCtr) = FormatAmount(Mqty, 2)
					' A blank footer slot is seeded with 0 before adding, because the running
					' total is stored as a formatted string and parsed back with CDbl.
					If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
					Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Mqty, 2)
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = FormatAmount(MainAvgAmt, 2)
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = FormatAmount(Amt, 2)
						If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
						Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Amt, 2)
						tmpCtr = tmpCtr + 1
					End If
					' These blanks stand in for the Out cells so that Closing Bal. lands in its
					' own column.
					tmpArr(tmpCtr) = ""
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
					End If
				Else
					tmpArr(tmpCtr) = ""
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
					End If
					' The outward quantity is negated for display, so Mqty -15 shows as 15.00 and
					' adds 15 to the Qty Out total. A zero quantity shows 0.00 here.
					tmpArr(tmpCtr) = FormatAmount(Mqty * -1, 2)
					If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
					Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + (Mqty * -1), 2)
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						' The average keeps its computed sign, so Amt 300 over Mqty -15 shows
						' -20.00. Amt In and Amt Out use different cell indexes, so they keep
						' separate footer totals.
						tmpArr(tmpCtr) = FormatAmount(MainAvgAmt, 2)
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = FormatAmount(Amt, 2)
						If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
						Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Amt, 2)
						tmpCtr = tmpCtr + 1
					End If
				End If
				' This is the running main-unit balance after the row.
				tmpArr(tmpCtr) = FormatAmount(TotalOpnQty, 2)
				tmpCtr = tmpCtr + 1
			End If
			' The alternate level repeats the main pattern, with the same amount divided by the
			' alternate quantity.
			If ViewAlt Then
				If Aqty > 0 Then
					tmpArr(tmpCtr) = FormatAmount(Aqty, 2)
					If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
					Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Aqty, 2)
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = FormatAmount(AltAvgAmt, 2)
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = FormatAmount(Amt, 2)
						If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
						Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Amt, 2)
						tmpCtr = tmpCtr + 1
					End If

					tmpArr(tmpCtr) = ""
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
					End If
				Else
					tmpArr(tmpCtr) = ""
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
					End If
					tmpArr(tmpCtr) = FormatAmount(Aqty * -1, 2)
					If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
					Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + (Aqty * -1), 2)
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = FormatAmount(AltAvgAmt, 2)
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = FormatAmount(Amt, 2)
						If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
						Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Amt, 2)
						tmpCtr = tmpCtr + 1
					End If
				End If
				tmpArr(tmpCtr) = FormatAmount(TotalOpnAQty, 2)
				tmpCtr = tmpCtr + 1
			End If
			' The sub level follows the same layout, keyed on the sign of Sqty.
			If ViewSubAlt Then
				If Sqty > 0 Then
					tmpArr(tmpCtr) = FormatAmount(Sqty, 2)
					If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
					Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Sqty, 2)
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = FormatAmount(SubAltAvgAmt, 2)
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = FormatAmount(Amt, 2)
						If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
						Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Amt, 2)
						tmpCtr = tmpCtr + 1
					End If


					tmpArr(tmpCtr) = ""
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
					End If
				Else
					tmpArr(tmpCtr) = ""
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = ""
						tmpCtr = tmpCtr + 1
					End If
					tmpArr(tmpCtr) = FormatAmount(Sqty * -1, 2)
					If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
					Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + (Sqty * -1), 2)
					tmpCtr = tmpCtr + 1
					If ViewAmt Then
						tmpArr(tmpCtr) = FormatAmount(SubAltAvgAmt, 2)
						tmpCtr = tmpCtr + 1
						tmpArr(tmpCtr) = FormatAmount(Amt, 2)
						If Len(Trim(Throw_Total_Footer(tmpCtr))) = 0 Then Throw_Total_Footer(tmpCtr) = 0
						Throw_Total_Footer(tmpCtr) = FormatAmount(CDbl(Throw_Total_Footer(tmpCtr)) + Amt, 2)
						tmpCtr = tmpCtr + 1
					End If
				End If
				tmpArr(tmpCtr) = FormatAmount(TotalOpnSQty, 2)
				tmpCtr = tmpCtr + 1
			End If

			' The whole array becomes the item's cells, and the first entries line up with the
			' columns added above.
			Dim lvItm As New ListViewItem(tmpArr)

			' The tag packs the voucher code, series code and voucher type, separated by
			' semicolons, for use by whoever handles the row.
			lvItm.Tag = RsMast.Fields("Vchcode").Value & ";" & RsMast.Fields("seriescode").Value & ";" & RsMast.Fields("vchtype").Value

			MastList.Items.Add(lvItm)

			RsMast.MoveNext()
		Loop

		' The final closing balances equal the opening plus every listed signed movement.
		Lbl_Footer4.Text = " Closing Bal. : "
		If ViewMain Then Lbl_Footer4.Text = Lbl_Footer4.Text & " " & FormatAmount(TotalOpnQty, 2) & "(" & tmpQtyUnit & ")/-"
		If ViewAlt Then Lbl_Footer4.Text = Lbl_Footer4.Text & " " & FormatAmount(TotalOpnAQty, 2) & "(" & tmpAQtyUnit & ")/-"
		If ViewSubAlt Then Lbl_Footer4.Text = Lbl_Footer4.Text & " " & FormatAmount(TotalOpnSQty, 2) & "(" & tmpSQtyUnit & ")/-"

' Both normal completion and an abort arrive here. Both flags are set True and the progress bar is
' hidden.
ExitReport:
		AppGlobals.tmpentercnt = True
		AppGlobals.reportAbort = True
		PrgressBar.Visible = False
		Application.DoEvents()

	End Sub

End Class
