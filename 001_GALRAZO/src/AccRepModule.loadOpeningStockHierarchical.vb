' Builds a three-level opening-stock report into a ListView as of the date in ReportFilters(4).
' Top rows are master1 rows of mastertype 5, either those with parentgrp 0 or the one chosen by
' name. Under each top row it lists the top row's direct children, then the items (mastertype 6)
' under each child, and last the items directly under the top row. Each item's quantity is its
' masteropnitem opening stock plus summed tran2 movements dated before that date, optionally with
' masterbundle rows added. Item rows add their quantity and value into Throw_Total_Footer(1) and
' (4). The RefreshReport and ReportReload pair stops a reload from running twice.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class AccRepModule

	''' <summary>
	''' ReportFilters is read by position: 0 is group mode (ALL or GROUP), 1 is group name, 2 is MC
	''' mode (ALL, ONE, GROUP or SELECTED), 3 is MC name, 4 is the as-on date, 5 is a SQL expression
	''' used as the item name column, 6 is "N" to hide zero-quantity rows, 7 is "Y" to show the
	''' Price and Amount columns, and 8 is "N" to leave out masterbundle rows. ReportReload is
	''' ByRef, so the caller's flag is changed here.
	''' </summary>
	Public Sub loadOpeningStockHierarchical(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
		Dim Datarow() As String
		Dim ListItm As System.Windows.Forms.ListViewItem
		Dim tmpstr As String
		Dim RsMaster As Recordset
		Dim Itemfilter As String
		Dim parent As String
		Dim RowCnt As Integer
		Dim toDate As Date
		Dim ItemQurey As String
		Dim ItemRs As Recordset
		Dim QSt1 As String
		Dim QSt2 As String
		Dim rsOp As Recordset
		Dim rsTran As Recordset
		Dim MCQry As String
		Dim MC As String
		Dim tstkQty As Double
		Dim ObValue As Double
		Dim ObQty As Double
		Dim tOPamt As Double
		Dim TOValue As Double
		Dim tnetWavg1 As Double
		Dim tobTotalQty As Double
		Dim rsMCItemsWise As Recordset
		Dim MCItemsWiseQry As String
		Dim SubStkQty As Double
		Dim SubObQty As Double
		Dim SubObValue As Double
		Dim SubOPamt As Double
		Dim SubTotalStkQTY As Double
		Dim SubTOValue As Double
		Dim SubNetWavg As Double
		Dim tmpVchType As String
		
        ' Re-entry guard. When the refresh box is ticked and a load has already happened, the
        ' method only raises the abort and enter flags, hides the progress bar and returns.
        ' Otherwise it marks ReportReload True, so the next ticked call takes this exit path.
        If RefreshReport.Checked And ReportReload Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Opening Stock Hierarchical"
		MastList.Items.Clear()
		MastList.Columns.Clear()
		MastList.Refresh()
		' The header and footer labels and the footer totals are prepared first. The lines below
		' then overwrite only the headers they set.
		FillReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
		Dim SubTotalWavg As Double
		SubTotalWavg = 99999999999.9
		
		If ReportFilters.Item(0) = "ALL" Then
			Lbl_Header4.Text = "Group : All Groups"
		ElseIf ReportFilters.Item(0) = "GROUP" Then 
			Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(1)
		End If
		
		
		' Only ALL and ONE change Lbl_Header3. For GROUP and SELECTED the label keeps whatever
		' FillReportHeading put there.
		If ReportFilters.Item(2) = "ALL" Then
			Lbl_Header3.Text = "MC : All MC"
		ElseIf ReportFilters.Item(2) = "ONE" Then 
			Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(3)
		End If
		
		Lbl_Header5.Text = "Report as on : " & ReportFilters.Item(4)
		' The plain text set on the line above is always replaced. Companies with DateFormatTag
		' get ConvOrgDate2Others; all others get dd-MM-yyyy, for example 01-04-2024.
		If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
			Lbl_Header5.Text = "Report as on : " & ConvOrgDate2Others(CDate(ReportFilters.Item(4)))
		Else
			Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
		End If
		
		' Three columns are always present. The Price and Amount columns are added only when
		' filter 7 is "Y", and later rows fill Datarow(3) and (4) only under the same test, so the
		' two stay in step.
		MastList.Columns.Add("Group Name/Item Details", 330, System.Windows.Forms.HorizontalAlignment.Left) ' Add Group Name/Item Details column
		MastList.Columns.Add("Qty.", 120, System.Windows.Forms.HorizontalAlignment.Right)
		MastList.Columns.Add("Unit", 120, System.Windows.Forms.HorizontalAlignment.Right)
		
		If ReportFilters.Item(7) = "Y" Then
			MastList.Columns.Add("Price", 120, System.Windows.Forms.HorizontalAlignment.Right)
			MastList.Columns.Add("Amount ", 120, System.Windows.Forms.HorizontalAlignment.Right)
		End If
		
		MastList.View = System.Windows.Forms.View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True
		
		funcListViewHeader_Ended("OpeningStockHierarchical", MastList)
		
		ReDim Datarow(5)
		' toDate is the day before the as-on date, for example 01-04-2024 gives 31-03-2024. It is
		' used only as the cut-off passed to ItemCostingValue.
		toDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, CDate(ReportFilters.Item(4)))
		RowCnt = 0
		
		RowCnt = InventorySettings.StkValueMethod
		' vchtype 39 stays in the movement sums only when JobTranfQty is enabled. The chosen text
		' is spliced after "T1." in every movement query below, including the masterbundle ones.
		If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
			tmpVchType = "vchtype not in(12,13,26,27,30,31,32,36)"
		Else
			tmpVchType = "vchtype not in(12,13,26,27,30,31,32,39,36)"
		End If
		
		tmpstr = ""
		
		' Top-level rows: every mastertype 5 row with parentgrp 0, sorted by name, or the codes
		' MasterName2Code returns for the chosen group name. Any other value in filter 0 leaves
		' tmpstr empty.
		If ReportFilters.Item(0) = "ALL" Then
			tmpstr = " select code , name from master1 where mastertype=5 and parentgrp=0 order by name "
		ElseIf ReportFilters.Item(0) = "GROUP" Then 
			tmpstr = " select code , name from master1 where mastertype=5  and code in (" & MasterData.MasterName2Code(CStr(ReportFilters.Item(1)), 5, 0) & ")  "
		End If
		
		RsMaster = New ADODB.Recordset
		RsMaster = QueryExecutor.RunSqlQueryReturn(tmpstr, 1)

		Itemfilter = ""
		
		ProgressCounter = 1
		Do While Not RsMaster.EOF
			' Abort is checked only here, once per top-level row. A request raised during a long
			' inner loop takes effect after the current top row and all of its children and items
			' have been written.
			If ReportOptions.reportAbort Then Exit Do
			' The percentage counts top rows started. The counter starts at 1, so with 4 top rows
			' the bar shows 25, 50, 75 and 100.
			PrgressBar.Value = CInt((ProgressCounter / RsMaster.RecordCount) * 100)
			ProgressCounter = ProgressCounter + 1
			
			'--------------------------------------------------------- Top Query -------------------------------------
			Datarow(0) = ""
			Datarow(1) = ""
			Datarow(2) = ""
			Datarow(3) = ""
			Datarow(4) = ""
			
			' GetStockValuation returns a comma-separated string that is read as quantity, price
			' and amount at indexes 0, 1 and 2. With Option Strict Off, the string at index 0 is
			' compared numerically below, so "0.00" counts as zero.
			Dim tmpArrValues() As String = Split(GetStockValuation(RsMaster.Fields("code").Value, 0, ReportFilters), ",")
			
			If ReportFilters.Item(6) = "N" Then
				' With filter 6 = "N" a top row is written only when its quantity is non-zero. The
				' else branch writes it in every case. The two branches build identical rows.
				If Not tmpArrValues(0) = 0 Then
					Datarow(0) = RsMaster.Fields("name").Value
					Datarow(1) = FormatAmount(CDbl(tmpArrValues(0)), 2)
					Datarow(2) = "Units"
					If ReportFilters.Item(7) = "Y" Then
						Datarow(3) = FormatAmount(CDbl(tmpArrValues(1)), 2)
						Datarow(4) = FormatAmount(CDbl(tmpArrValues(2)), 2)
					End If
					ListItm = New System.Windows.Forms.ListViewItem(Datarow)
					ListItm.ForeColor = Color.Blue
					' The tag packs the drill-down parameters as a semicolon string in a fixed
					' order, with the as-on date in two places. Anything that splits it depends on
					' these positions.
					ListItm.Tag = "GroupOpnstk;" & ReportFilters(4) & ";" & RsMaster.Fields("name").Value & ";" & ReportFilters(8) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
					MastList.Items.Add(ListItm)
				End If
			Else
				Datarow(0) = RsMaster.Fields("name").Value
				Datarow(1) = FormatAmount(CDbl(tmpArrValues(0)), 2)
				Datarow(2) = "Units"
				
				If ReportFilters.Item(7) = "Y" Then
					Datarow(3) = FormatAmount(CDbl(tmpArrValues(1)), 2)
					Datarow(4) = FormatAmount(CDbl(tmpArrValues(2)), 2)
				End If
				ListItm = New System.Windows.Forms.ListViewItem(Datarow)
				ListItm.ForeColor = Color.Blue
				ListItm.Tag = "GroupOpnstk;" & ReportFilters(4) & ";" & RsMaster.Fields("name").Value & ";" & ReportFilters(8) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
				MastList.Items.Add(ListItm)
			End If
			
			'-------------------------------------- End -------------------------------------

			tmpstr = "select code,name from master1 where " & " parentgrp in (" & RsMaster.Fields("code").Value & ") and mastertype=5 "

			' Child rows are the direct children of the current top row only, with no ORDER BY, so
			' they come out in database order. Deeper levels are not walked.
			Dim RsFilterMaster As New ADODB.Recordset
			RsFilterMaster = QueryExecutor.RunSqlQueryReturn(tmpstr, 1)
			
			Do While Not RsFilterMaster.EOF
				
				'--------------------------------------------------------- SubTop Query -------------------------------------
				Datarow(0) = ""
				Datarow(1) = ""
				Datarow(2) = ""
				Datarow(3) = ""
				Datarow(4) = ""

				' Child rows use GetGroupStockValuation rather than GetStockValuation. They are
				' shown in green with a "->" prefix, and they are not added into the footer
				' totals.
				tmpArrValues = Split(GetGroupStockValuation(RsFilterMaster.Fields("code").Value, 0, ReportFilters), ",")

				If ReportFilters.Item(6) = "N" Then
					If Not tmpArrValues(0) = 0 Then
						Datarow(0) = "   ->   " & RsFilterMaster.Fields("name").Value
						Datarow(1) = FormatAmount(CDbl(tmpArrValues(0)), 2)
						Datarow(2) = "Units"
						If ReportFilters.Item(7) = "Y" Then
							Datarow(3) = FormatAmount(CDbl(tmpArrValues(1)), 2)
							Datarow(4) = FormatAmount(CDbl(tmpArrValues(2)), 2)
						End If
						ListItm = New System.Windows.Forms.ListViewItem(Datarow)
						ListItm.ForeColor = Color.Green
						ListItm.Tag = "GroupOpnstk;" & ReportFilters(4) & ";" & RsFilterMaster.Fields("name").Value & ";" & ReportFilters(8) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
						MastList.Items.Add(ListItm)
					End If
				Else
					Datarow(0) = "   ->   " & RsFilterMaster.Fields("name").Value
					Datarow(1) = FormatAmount(CDbl(tmpArrValues(0)), 2)
					Datarow(2) = "Units"
					If ReportFilters.Item(7) = "Y" Then
						Datarow(3) = FormatAmount(CDbl(tmpArrValues(1)), 2)
						Datarow(4) = FormatAmount(CDbl(tmpArrValues(2)), 2)
					End If
					ListItm = New System.Windows.Forms.ListViewItem(Datarow)
					ListItm.ForeColor = Color.Green
					ListItm.Tag = "GroupOpnstk;" & ReportFilters(4) & ";" & RsFilterMaster.Fields("name").Value & ";" & ReportFilters(8) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
					MastList.Items.Add(ListItm)
				End If
				'-------------------------------------- End -------------------------------------

				ItemQurey = "select * from(select " & ReportFilters.Item(5) & " as ItemName, code,"
				ItemQurey = ItemQurey & " v25 as MRP ,sum(O1.v1) as MainOpeningStock, sum(O1.v2) as AltOpeningStock, sum(O1.v3) as SubOpeningStock, sum(O1.v4) as OpeningValue, "
				ItemQurey = ItemQurey & " (select m.name from master1 as m where m.code= M1.parentgrp) as ParentGrp,"
				ItemQurey = ItemQurey & " (select m.name from master1 as m where m.code= M1.v1) as mainUnit, "
				ItemQurey = ItemQurey & "(select a.name from master1 as a where a.code= M1.v4) as altUnit, "
				ItemQurey = ItemQurey & "(select s.name from master1 as s where s.code= M1.v8) as subUnit "
				ItemQurey = ItemQurey & " from master1 as M1 LEFT JOIN masteropnitem as O1 On M1.code=O1.mastercode1"
				ItemQurey = ItemQurey & " where (M1.mastertype=6 and M1.b18=-1 and M1.parentgrp in (" & RsFilterMaster.Fields("code").Value & "))"
				If ReportFilters.Item(2) = "ONE" Then
					
					ItemQurey = ItemQurey & " and (O1.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ")"
				ElseIf ReportFilters.Item(2) = "GROUP" Then 
					' The text returned by GroupNameMCList is followed directly by "-1" inside the
					' IN list.
					mc = GroupNameMCList(CStr(ReportFilters.Item(3)))
					ItemQurey = ItemQurey & " and (O1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & mc & "-1))) "
				ElseIf ReportFilters.Item(2) = "SELECTED" Then 
					ItemQurey = ItemQurey & " and (O1.mastercode2 in (" & ReportOptions.TempSelectedMC & ")) "
				End If
				ItemQurey = ItemQurey & " group by  M1.Name,M1.code,M1.v25,M1.parentgrp,M1.v1,M1.v4,M1.v8,M1.mastertype"
				ItemQurey = ItemQurey & ") as M order by M.ItemName"
				ItemRs = New ADODB.Recordset
				ItemRs = QueryExecutor.RunSqlQueryReturn(ItemQurey, 1)
				
				Do While Not ItemRs.EOF
					'-----------------------------------------------------Oposite Value -----------------------------------------------
          If ReportFilters.Item(8) = "N" Then
            QSt1 = "select mainqty,altqty,subqty,tAmt from ("
            QSt1 = QSt1 & " select sum(T1.v145) as mainqty, sum(T1.v146) as altqty, sum(T1.v147) as subqty, sum(T1.v151) as tAmt "
            QSt1 = QSt1 & " from tran2 as T1"
            QSt1 = QSt1 & " where "
					
            ' Only trantype 1 rows of this item are summed. A voucher is excluded entirely if any
            ' of its tran2 rows has adjrectype 25 or 8 together with vchtype 9 or 2. The date test
            ' is strict, so movements on the as-on day itself are not counted.
            QSt1 = QSt1 & " T1." & tmpVchType & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and T1.trantype=1 and T1.mastercode1=" & ItemRs.Fields("code").Value & " "
            QSt1 = QSt1 & " and T1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
            If ReportFilters.Item(2) = "ONE" Then
              QSt1 = QSt1 & " and T1.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ""
            ElseIf ReportFilters.Item(2) = "GROUP" Then
              parent = GroupNameMCList(CStr(ReportFilters.Item(3)))
              QSt1 = QSt1 & " and T1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & parent & "-1)) "
            ElseIf ReportFilters.Item(2) = "SELECTED" Then
              QSt1 = QSt1 & " and T1.mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
            End If

            QSt1 = QSt1 & ") as v"
          Else ''----with Bundle
            ' Bundle mode: the inner tran2 sum and the masterbundle sum each give one row. The
            ' outer SELECT adds them column by column. SUM skips a NULL side, so an item with
            ' movements in only one table still gets a figure.
            QSt1 = "select sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1) as subqty,sum(tAmt1) as tAmt from ("
            QSt1 = QSt1 & " select sum(T1.v145) as mainqty1, sum(T1.v146) as altqty1, sum(T1.v147) as subqty1, sum(T1.v151) as tAmt1"
            QSt1 = QSt1 & " from tran2 as T1"
            QSt1 = QSt1 & " where "
            QSt1 = QSt1 & " T1." & tmpVchType & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and T1.trantype=1 and T1.mastercode1=" & ItemRs.Fields("code").Value & " "
            QSt1 = QSt1 & " and T1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
            If ReportFilters.Item(2) = "ONE" Then
              QSt1 = QSt1 & " and T1.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ""
            ElseIf ReportFilters.Item(2) = "GROUP" Then
              parent = GroupNameMCList(CStr(ReportFilters.Item(3)))
              QSt1 = QSt1 & " and T1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & parent & "-1)) "
            ElseIf ReportFilters.Item(2) = "SELECTED" Then
              QSt1 = QSt1 & " and T1.mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
            End If

            QSt1 = QSt1 & " union all "

            QSt1 = QSt1 & " select sum(T1.mainqty) as mainqty1, sum(T1.altqty) as altqty1, sum(T1.subqty) as subqty1, sum(T1.GrdTag_GrdAmount) as tAmt1"
            QSt1 = QSt1 & " from masterbundle as T1"
            QSt1 = QSt1 & " where "
            ' masterbundle is matched on griditemcode and mccode instead of mastercode1 and
            ' mastercode2. It has no trantype test but uses the same voucher-type and voucher
            ' exclusions.
            QSt1 = QSt1 & " T1." & tmpVchType & " and T1.griditemcode=" & ItemRs.Fields("code").Value & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) "
            QSt1 = QSt1 & " and T1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
            If ReportFilters.Item(2) = "ONE" Then
              QSt1 = QSt1 & " and T1.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ""
            ElseIf ReportFilters.Item(2) = "GROUP" Then
              parent = GroupNameMCList(CStr(ReportFilters.Item(3)))
              QSt1 = QSt1 & " and T1.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & parent & "-1)) "
            ElseIf ReportFilters.Item(2) = "SELECTED" Then
              QSt1 = QSt1 & " and T1.mccode in (" & ReportOptions.TempSelectedMC & ") "
            End If
            
            QSt1 = QSt1 & ") as v"

          End If
					
					rsTran = New Recordset
					rsTran = QueryExecutor.RunSqlQueryReturn(QSt1, 1)
					
					' Runs once per item, since the movement query always yields one row.
					Do While Not rsTran.EOF
						'----------------------------------------------
						tnetWavg1 = 0
						
						If Not IsDBNull(rsTran.Fields("mainqty").Value) Then
							' Only the main-unit quantity is used. The alt and sub quantities
							' fetched by the queries do not enter the totals.
							tstkQty = ConvQty2Others(CStr(rsTran.Fields("mainqty").Value), InventorySettings.QtyDecimal)
						Else
							tstkQty = 0
						End If
						
						If Not IsDBNull(ItemRs.Fields("MainOpeningStock").Value) Then
							ObQty = CDbl(ItemRs.Fields("MainOpeningStock").Value)
						Else
							ObQty = 0
						End If
						
						If Not IsDBNull(ItemRs.Fields("OpeningValue").Value) Then
							ObValue = CDbl(ItemRs.Fields("OpeningValue").Value)
						Else
							ObValue = 0
						End If
						
						If Not IsDBNull(rsTran.Fields("tAmt").Value) Then
							' The movement amount is rounded to the currency decimal places before
							' it is added to the opening value.
							tOPamt = CDbl(FormatAmount(CDbl(rsTran.Fields("tAmt").Value), DefaultInfoSettings.CurrencyDecimalPlace))
						Else
							tOPamt = 0
						End If
						
						'Net section
						tobTotalQty = ObQty + tstkQty
						' Price is the total value divided by the total quantity. Example: opening
						' 100 units worth 2000 plus movements of 25 units worth 500 gives 2500 /
						' 125 = 20. A negative result is made positive and rounded, so -50 becomes
						' 50. A zero total quantity makes this Double division give Infinity or
						' NaN rather than raise an error.
						If ReportFilters.Item(7) = "Y" Then
							TOValue = tOPamt + ObValue
							tnetWavg1 = TOValue / tobTotalQty
							If tnetWavg1 < 0 Then
								tnetWavg1 = FormatAmount(tnetWavg1 * (-1), InventorySettings.ItemPriceDecimal)
							End If
							
							' When the items do not use separate valuation methods, the value is
							' replaced by costing. The code adds up ItemCostingValue for this item
							' against each mastertype 11 row with b1 = -1, narrowed by the MC
							' mode, with toDate as the cut-off. The price is then recomputed from
							' that value.
							If InventorySettings.SeparateStkValuationMethodForItems = False Then
								ItemQurey = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
								If ReportFilters.Item(2) = "ONE" Then
									ItemQurey = ItemQurey & " and code=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & " "
								ElseIf ReportFilters.Item(2) = "ALL" Then 
									ItemQurey = ItemQurey & " "
								ElseIf ReportFilters.Item(2) = "GROUP" Then 
									ItemQurey = ItemQurey & " and parentgrp in (" & GroupNameMCList(CStr(ReportFilters.Item(3))) & "- 1 ) "
								ElseIf ReportFilters.Item(2) = "SELECTED" Then 
									ItemQurey = ItemQurey & " and code in (" & ReportOptions.TempSelectedMC & ") "
								End If
								
								Dim rsMCItems As New ADODB.Recordset
								rsMCItems = QueryExecutor.RunSqlQueryReturn(ItemQurey, 1)
								
								Dim tCostingVal As Double : tCostingVal = 0
								Dim tTotalCostingVal As Double: tTotalCostingVal = 0
								Dim tTotalQty As Double: tTotalQty = 0
								Dim lastIcode As Long: lastIcode = -1
								
								' lastIcode starts at -1, so the first row resets the running
								' total and every later row adds to it. Rows costing 100, 200 and
								' 50 give TOValue 350. If no rows come back, TOValue keeps the
								' amount-based value.
								If rsMCItems.RecordCount > 0 Then
									Do While Not rsMCItems.EOF
										tCostingVal = MasterData.ItemCostingValue(ItemRs.Fields("code").Value, rsMCItems.Fields("code").Value, toDate)

										If lastIcode <> ItemRs.Fields("code").Value Then
											tTotalCostingVal = tCostingVal
										Else
											tTotalCostingVal = tTotalCostingVal + tCostingVal
										End If
										
										TOValue = tTotalCostingVal
										lastIcode = ItemRs.Fields("code").Value
										
										rsMCItems.MoveNext()
									Loop
								End If
								
								tnetWavg1 = TOValue / tobTotalQty
								If tnetWavg1 < 0 Then
									tnetWavg1 = FormatAmount(tnetWavg1 * (-1), InventorySettings.ItemPriceDecimal)
								End If
							End If
						End If
						'----Ending----
						
						'------------------------------------------------Ending Opd -------------------------------------------------------
						
						If ReportFilters.Item(6) = "N" Then
							' Item rows are skipped when the net quantity is zero and filter 6 is
							' "N". Each shown item adds its quantity, and when prices are on its
							' value, into the footer.
							If Not tobTotalQty = 0 Then
								Datarow(0) = "      =>   " & ItemRs.Fields("ItemName").Value
								Datarow(1) = FormatAmount(tobTotalQty, DefaultInfoSettings.CurrencyDecimalPlace)
								
								' A blank footer cell is seeded with 0 before adding. The running
								' total is re-rounded to 2 places on every addition.
								If Len(Trim(Throw_Total_Footer(1))) = 0 Then
									Throw_Total_Footer(1) = 0
								End If
								Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + tobTotalQty, 2)
								
								Datarow(2) = ItemRs.Fields("mainUnit").Value
								
								If ReportFilters.Item(7) = "Y" Then
									Datarow(3) = FormatAmount(tnetWavg1, InventorySettings.ItemPriceDecimal)
									Datarow(4) = FormatAmount(TOValue, DefaultInfoSettings.CurrencyDecimalPlace)
									
									If Len(Trim(Throw_Total_Footer(4))) = 0 Then
										Throw_Total_Footer(4) = 0
									End If
									Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + TOValue, 2)
								End If
								
								ListItm = New System.Windows.Forms.ListViewItem(Datarow)
								' Item rows carry a drill-down tag in a different layout from
								' group rows. It holds the item name, fixed ALL, Y and N flags,
								' and filters 4 to 8, in fixed positions.
								ListItm.Tag = "OpeningStockMCWise;ONE;;" & ItemRs.Fields("ItemName").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
								MastList.Items.Add(ListItm)
							End If
							
						Else
							Datarow(0) = "      =>   " & ItemRs.Fields("ItemName").Value
							Datarow(1) = FormatAmount(tobTotalQty, DefaultInfoSettings.CurrencyDecimalPlace)

							If Len(Trim(Throw_Total_Footer(1))) = 0 Then
								Throw_Total_Footer(1) = 0
							End If
							Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + tobTotalQty, 2)

							Datarow(2) = ItemRs.Fields("mainUnit").Value

							If ReportFilters.Item(7) = "Y" Then
								Datarow(3) = FormatAmount(tnetWavg1, InventorySettings.ItemPriceDecimal)
								Datarow(4) = FormatAmount(TOValue, DefaultInfoSettings.CurrencyDecimalPlace)

								If Len(Trim(Throw_Total_Footer(4))) = 0 Then
									Throw_Total_Footer(4) = 0
								End If
								Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + TOValue, 2)
							End If
							ListItm = New System.Windows.Forms.ListViewItem(Datarow)
							ListItm.Tag = "OpeningStockMCWise;ONE;;" & ItemRs.Fields("ItemName").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
							MastList.Items.Add(ListItm)
						End If
						
						rsTran.MoveNext()
					Loop
					
					ItemRs.MoveNext()
				Loop
				
				RsFilterMaster.MoveNext()
			Loop
			
			'--------------------------------------------------------- Group Items -------------------------------------
			MCItemsWiseQry = "select * from(select " & ReportFilters.Item(5) & " as ItemName, code,"
			MCItemsWiseQry = MCItemsWiseQry & " v25 as MRP ,sum(O1.v1) as MainOpeningStock, sum(O1.v2) as AltOpeningStock, sum(O1.v3) as SubOpeningStock, sum(O1.v4) as OpeningValue,  "
			MCItemsWiseQry = MCItemsWiseQry & " (select m.name from master1 as m where m.code= M1.parentgrp) as ParentGrp,"
			MCItemsWiseQry = MCItemsWiseQry & " (select m.name from master1 as m where m.code= M1.v1) as mainUnit, "
			MCItemsWiseQry = MCItemsWiseQry & "(select a.name from master1 as a where a.code= M1.v4) as altUnit, "
			MCItemsWiseQry = MCItemsWiseQry & "(select s.name from master1 as s where s.code= M1.v8) as subUnit "
			MCItemsWiseQry = MCItemsWiseQry & " from master1 as M1 LEFT JOIN masteropnitem as O1 On M1.code=O1.mastercode1"
			MCItemsWiseQry = MCItemsWiseQry & " where (M1.mastertype=6 and M1.b18=-1 and M1.parentgrp in (" & RsMaster.Fields("code").Value & "))"
			If ReportFilters.Item(2) = "ONE" Then
				MCItemsWiseQry = MCItemsWiseQry & " and (O1.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ")"
			ElseIf ReportFilters.Item(2) = "GROUP" Then 
				parent = GroupNameMCList(CStr(ReportFilters.Item(3)))
				MCItemsWiseQry = MCItemsWiseQry & " and (O1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & parent & "-1))) "
			ElseIf ReportFilters.Item(2) = "SELECTED" Then 
				MCItemsWiseQry = MCItemsWiseQry & " and (O1.mastercode2 in (" & ReportOptions.TempSelectedMC & ")) "
			End If
			MCItemsWiseQry = MCItemsWiseQry & " group by  M1.Name,M1.code,M1.v25,M1.parentgrp,M1.v1,M1.v4,M1.v8,M1.mastertype"
			MCItemsWiseQry = MCItemsWiseQry & ") as M order by M.ItemName"
			rsMCItemsWise = New ADODB.Recordset
			rsMCItemsWise = QueryExecutor.RunSqlQueryReturn(MCItemsWiseQry, 1)
			
			Do While Not rsMCItemsWise.EOF
				' Same movement query as for child items, built for the direct item's code. It
				' follows the same bundle, voucher-exclusion, strict-date and MC rules.
				If ReportFilters.Item(8) = "N" Then
					QSt2 = "select mainqty,altqty,subqty,tAmt from ("
					QSt2 = QSt2 & " select sum(T1.v145) as mainqty, sum(T1.v146) as altqty, sum(T1.v147) as subqty, sum(T1.v151) as tAmt "
					QSt2 = QSt2 & " from tran2 as T1"
					QSt2 = QSt2 & " where "
					QSt2 = QSt2 & " T1." & tmpVchType & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and T1.trantype=1 and T1.mastercode1=" & rsMCItemsWise.Fields("code").Value & ""
					QSt2 = QSt2 & " and T1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
					If ReportFilters.Item(2) = "ONE" Then
						QSt2 = QSt2 & " and T1.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ""
					ElseIf ReportFilters.Item(2) = "GROUP" Then
						parent = GroupNameMCList(CStr(ReportFilters.Item(3)))
						QSt2 = QSt2 & " and T1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & parent & "-1)) "
					ElseIf ReportFilters.Item(2) = "SELECTED" Then
						QSt2 = QSt2 & " and T1.mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
					End If
					
					QSt2 = QSt2 & ") as v"
				Else ''----with Bundle
					QSt2 = "select sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1) as subqty,sum(tAmt1) as tAmt from ("
					QSt2 = QSt2 & " select sum(T1.v145) as mainqty1, sum(T1.v146) as altqty1, sum(T1.v147) as subqty1, sum(T1.v151) as tAmt1"
					QSt2 = QSt2 & " from tran2 as T1"
					QSt2 = QSt2 & " where "
					QSt2 = QSt2 & " T1." & tmpVchType & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and T1.trantype=1 and T1.mastercode1=" & rsMCItemsWise.Fields("code").Value & " "
					QSt2 = QSt2 & " and T1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
					If ReportFilters.Item(2) = "ONE" Then
						QSt2 = QSt2 & " and T1.mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ""
					ElseIf ReportFilters.Item(2) = "GROUP" Then
						parent = GroupNameMCList(CStr(ReportFilters.Item(3)))
						QSt2 = QSt2 & " and T1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & parent & "-1)) "
					ElseIf ReportFilters.Item(2) = "SELECTED" Then
						QSt2 = QSt2 & " and T1.mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
					End If
					
					QSt2 = QSt2 & " union all "
					
					QSt2 = QSt2 & " select sum(T1.mainqty) as mainqty1, sum(T1.altqty) as altqty1, sum(T1.subqty) as subqty1, sum(T1.GrdTag_GrdAmount) as tAmt1"
					QSt2 = QSt2 & " from masterbundle as T1"
					QSt2 = QSt2 & " where "
					QSt2 = QSt2 & " T1." & tmpVchType & " and T1.griditemcode=" & rsMCItemsWise.Fields("code").Value & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & "))"
					QSt2 = QSt2 & " and T1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
					If ReportFilters.Item(2) = "ONE" Then
						QSt2 = QSt2 & " and T1.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ""
					ElseIf ReportFilters.Item(2) = "GROUP" Then
						parent = GroupNameMCList(CStr(ReportFilters.Item(3)))
						QSt2 = QSt2 & " and T1.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & parent & "-1)) "
					ElseIf ReportFilters.Item(2) = "SELECTED" Then
						QSt2 = QSt2 & " and T1.mccode in (" & ReportOptions.TempSelectedMC & ") "
					End If
					
					QSt2 = QSt2 & ") as v"
				End If
				
				rsOp = New Recordset
				rsOp = QueryExecutor.RunSqlQueryReturn(QSt2, 1)
				
				Do While Not rsOp.EOF
					SubNetWavg = 0
					
					If Not IsDBNull(rsOp.Fields("mainqty").Value) Then
						SubStkQty = ConvQty2Others(CStr(rsOp.Fields("mainqty").Value), InventorySettings.QtyDecimal)
					Else
						SubStkQty = 0
					End If
					
					If Not IsDBNull(rsMCItemsWise.Fields("MainOpeningStock").Value) Then
						SubObQty = CDbl(rsMCItemsWise.Fields("MainOpeningStock").Value)
					Else
						SubObQty = 0
					End If
					
					If Not IsDBNull(rsMCItemsWise.Fields("OpeningValue").Value) Then
						SubObValue = CDbl(rsMCItemsWise.Fields("OpeningValue").Value)
					Else
						SubObValue = 0
					End If
					
					If Not IsDBNull(rsOp.Fields("tAmt").Value) Then
						SubOPamt = CDbl(FormatAmount(CDbl(rsOp.Fields("tAmt").Value), DefaultInfoSettings.CurrencyDecimalPlace))
					Else
						SubOPamt = 0
					End If
					
					'Net section
					SubTotalStkQTY = SubObQty + SubStkQty
					If ReportFilters.Item(7) = "Y" Then
						SubTOValue = SubOPamt + SubObValue
						' Same price rule as for child items. Value divided by quantity is made
						' positive and rounded when negative, and it is replaced by summed
						' ItemCostingValue when valuation is not separate per item.
						SubNetWavg = SubTOValue / SubTotalStkQTY
						If SubNetWavg < 0 Then
							SubNetWavg = FormatAmount(SubNetWavg * (-1), InventorySettings.ItemPriceDecimal)
						End If
						
						If InventorySettings.SeparateStkValuationMethodForItems = False Then
							MCQry = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
							If ReportFilters.Item(2) = "ONE" Then
								MCQry = MCQry & " and code=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & " "
							ElseIf ReportFilters.Item(2) = "ALL" Then 
								MCQry = MCQry & " "
							ElseIf ReportFilters.Item(2) = "GROUP" Then 
								MCQry = MCQry & " and parentgrp in (" & GroupNameMCList(CStr(ReportFilters.Item(3))) & "- 1 ) "
							ElseIf ReportFilters.Item(2) = "SELECTED" Then 
								MCQry = MCQry & " and code in (" & ReportOptions.TempSelectedMC & ") "
							End If
							
							Dim rsMCItems As New ADODB.Recordset
							rsMCItems = QueryExecutor.RunSqlQueryReturn(MCQry, 1)
							
							Dim tCostingVal As Double : tCostingVal = 0
							Dim tTotalCostingVal As Double: tTotalCostingVal = 0
							Dim tTotalQty As Double: tTotalQty = 0
							Dim lastIcode As Long: lastIcode = -1
							
							If rsMCItems.RecordCount > 0 Then
								Do While Not rsMCItems.EOF
									' The running total resets on the first row because lastIcode
									' starts at -1. Later rows add their costing, so SubTOValue
									' ends as the sum over all returned rows.
									tCostingVal = MasterData.ItemCostingValue(rsMCItemsWise.Fields("code").Value, rsMCItems.Fields("code").Value, toDate)
									
									If lastIcode <> rsMCItemsWise.Fields("code").Value Then
										tTotalCostingVal = tCostingVal
									Else
										tTotalCostingVal = tTotalCostingVal + tCostingVal
									End If
									
									SubTOValue = tTotalCostingVal
									lastIcode = rsMCItemsWise.Fields("code").Value
									
									rsMCItems.MoveNext()
								Loop
							End If
							
							SubNetWavg = SubTOValue / SubTotalStkQTY
							If SubNetWavg < 0 Then
								SubNetWavg = FormatAmount(SubNetWavg * (-1), InventorySettings.ItemPriceDecimal)
							End If
						End If
					End If
					
					' Direct items get the "   ->   " prefix when zero rows are hidden but only
					' "->   " otherwise. Both branches add into the same footer totals as the
					' child items.
					If ReportFilters.Item(6) = "N" Then
						If Not SubTotalStkQTY = 0 Then
							Datarow(0) = "   ->   " & rsMCItemsWise.Fields("ItemName").Value
							Datarow(1) = FormatAmount(SubTotalStkQTY, DefaultInfoSettings.CurrencyDecimalPlace)
							
							If Len(Trim(Throw_Total_Footer(1))) = 0 Then
								Throw_Total_Footer(1) = 0
							End If
							Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + SubTotalStkQTY, 2)
							
							Datarow(2) = rsMCItemsWise.Fields("mainUnit").Value
							
							If ReportFilters.Item(7) = "Y" Then
								Datarow(3) = FormatAmount(SubNetWavg, InventorySettings.ItemPriceDecimal)
								Datarow(4) = FormatAmount(SubTOValue, DefaultInfoSettings.CurrencyDecimalPlace)
								
								If Len(Trim(Throw_Total_Footer(4))) = 0 Then
									Throw_Total_Footer(4) = 0
								End If
								Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + SubTOValue, 2)
							End If
							
							ListItm = New System.Windows.Forms.ListViewItem(Datarow)
							ListItm.Tag = "OpeningStockMCWise;ONE;;" & rsMCItemsWise.Fields("ItemName").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
							MastList.Items.Add(ListItm)
						End If
						
					Else
						Datarow(0) = "->   " & rsMCItemsWise.Fields("ItemName").Value
						Datarow(1) = FormatAmount(SubTotalStkQTY, DefaultInfoSettings.CurrencyDecimalPlace)
						
						If Len(Trim(Throw_Total_Footer(1))) = 0 Then
							Throw_Total_Footer(1) = 0
						End If
						Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + SubTotalStkQTY, 2)
						
						Datarow(2) = rsMCItemsWise.Fields("mainUnit").Value
						
						If ReportFilters.Item(7) = "Y" Then
							Datarow(3) = FormatAmount(SubNetWavg, InventorySettings.ItemPriceDecimal)
							Datarow(4) = FormatAmount(SubTOValue, DefaultInfoSettings.CurrencyDecimalPlace)
							
							If Len(Trim(Throw_Total_Footer(4))) = 0 Then
								Throw_Total_Footer(4) = 0
							End If
							Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + SubTOValue, 2)
						End If
						ListItm = New System.Windows.Forms.ListViewItem(Datarow)
						ListItm.Tag = "OpeningStockMCWise;ONE;;" & rsMCItemsWise.Fields("ItemName").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
						MastList.Items.Add(ListItm)
					End If
					
					rsOp.MoveNext()
				Loop
				
				rsMCItemsWise.MoveNext()
			Loop
			
			RsMaster.MoveNext()
		Loop


        ' Normal completion leaves the same flags as the early exit in the re-entry guard: abort
        ' and enter set, progress bar hidden. DoEvents lets the form repaint before control
        ' returns.
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        ReportOptions.tmpentercnt = True
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
