' Builds a quarterly purchase report per item. It reads positional filter choices, lays out the
' list columns and header labels, then assembles and runs one SQL query that sums purchase
' quantity and amount per month and item. The rows come back ordered by item name and are folded
' into four three-month buckets plus a year total per item. Each item's ListViewItem is rebuilt on
' every record, and it is only added to MastList, with its figures added into Throw_Total_Footer,
' once the next item begins or the records run out. A call made while RefreshReport is checked and
' ReportReload is already set cancels the run instead of building.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class PurAnalysRepModule
	

	''' <summary>
	''' ReportFilters is read by position: 0–2 give the item filter mode and its group or name, 3–5
	''' the account filter, 6–8 the MC filter, 9 the master1 column used as the item name, 10 the
	''' unit (Main, Alternate or Sub), 11 "Y" or "N" for amount columns, and 12 the amount source.
	''' </summary>
	Public Sub loadPurchaseItemWiseStandardQuarterly(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
		
		' Year totals for the current item across all four quarters, in the chosen unit. They are
		' reset whenever a new item starts.
		Dim Total_Amt, Total_Qty As Double
		Dim ItmBasicAmt As String
		
		Dim acccodegrp As String
		
		' MonthListN holds the month number (or, under CalenderA, the month name) of each of the
		' twelve months counted from the books start date. Records are matched against it to find
		' their quarter.
		Dim MonthList() As Object
		Dim MonthListN() As Object
		Dim BillNo As String
		Dim cnt As Integer
		
		Dim StartDate As Date
		Dim Header1() As String
		Dim lvitem As System.Windows.Forms.ListViewItem
		Dim ReportName As String
		Dim i As Integer
		Dim MyRecordSet As ADODB.Recordset
		
		Dim cnt2 As Integer
		' Code of the item whose row is being built. It starts at a value no item code matches, so
		' the first record always opens a new item.
		Dim CurrentId As Long
		Dim CurrentDateM As Object
		Dim CurrentDateMM As Object
		
		' Counts the items opened so far. While it is 0 there is no finished item to total or add.
		Dim SecoundFlg As Integer
		Dim CurrNo As Integer

        Dim tamt As Double
		Dim tqty As Double
		' Quarter accumulators for the current item: tqty11/tamt11 are Q1, tqty1/tamt1 are Q2,
		' tqty2/tamt2 are Q3 and tqty3/tamt3 are Q4.
		Dim tqty11 As Double
		Dim tamt11 As Double
		Dim tqty1 As Double
		Dim tamt1 As Double
		Dim tqty2 As Double
		Dim tamt2 As Double
		Dim tqty3 As Double
		Dim tamt3 As Double
		
		' Second press while a load is in progress: set the abort flags the row loop polls, hide
		' the progress bar, and let pending UI messages run so the running loop can see the flag.
		' Nothing is built on this path.
		If RefreshReport.Checked = True And ReportReload = True Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			System.Windows.Forms.Application.DoEvents()
		Else
			' ReportReload is ByRef, so the caller sees it as set. A later call with RefreshReport
			' checked then takes the cancel branch above.
			ReportReload = True
			LableHading.Text = "Standard - Quarterly"
			
			
			acccodegrp = ""
			' The account group code list is resolved here because the account GROUP clause
			' further down splices acccodegrp into the query.
			If ReportFilters(3) = "GROUP" Then
				acccodegrp = GetAcGroups(ReportFilters(4), False)
			End If
			
			'start fill into listViewX
			MastList.Items.Clear()
			MastList.Refresh()
			MastList.Columns.Clear()
			
			Call InitializeFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
			
			' Thirteen slots are allocated, but only indexes 0–11 are filled and compared.
			ReDim MonthList(12)
			ReDim MonthListN(12)
			
			StartDate = AppGlobals.Comp_BooksFrom
			' Twelve months from the books start date. In the non-CalenderA branch, books starting
			' in April give MonthListN = 4,5,6,7,8,9,10,11,12,1,2,3, so Q1 is April–June and Q4 is
			' January–March.
			For cnt = 0 To 11
				If AppGlobals.Comp_CompanyDateType = CalenderA Then
					MonthList(cnt) = LocalizeMonthName(RemoveApostFromStr(MonthName(Month(DateAdd(Microsoft.VisualBasic.DateInterval.Month, cnt, StartDate)))))
					MonthListN(cnt) = RemoveApostFromStr(MonthName(Month(DateAdd(Microsoft.VisualBasic.DateInterval.Month, cnt, StartDate))))
				Else
					MonthList(cnt) = Mid(MonthName(Month(DateAdd(Microsoft.VisualBasic.DateInterval.Month, cnt, StartDate))), 1, 3)
					MonthListN(cnt) = Month(DateAdd(Microsoft.VisualBasic.DateInterval.Month, cnt, StartDate))
				End If
			Next 
			
			MyRecordSet = New ADODB.Recordset
			
			MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
			MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
			
			' Column order here sets the index of every value in Header1 and Throw_Total_Footer.
			' Name and unit are 0 and 1; the quarter quantities, each optionally followed by its
			' amount, start at 2.
			MastList.Columns.Add("Q1 Qty.", 150, HorizontalAlignment.Right)
			If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 150, HorizontalAlignment.Right)
			MastList.Columns.Add("Q2 Qty.", 150, HorizontalAlignment.Right)
			If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 150, HorizontalAlignment.Right)
			MastList.Columns.Add("Q3 Qty.", 150, HorizontalAlignment.Right)
			If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 150, HorizontalAlignment.Right)
			MastList.Columns.Add("Q4 Qty.", 150, HorizontalAlignment.Right)
			If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 150, HorizontalAlignment.Right)
			MastList.Columns.Add("Total Qty.", 150, HorizontalAlignment.Right)
			If ReportFilters(11) = "Y" Then MastList.Columns.Add("Total Amt ", 150, HorizontalAlignment.Right)
			
			' The amount column sums v151 by default, or v45 when the item basic amount is chosen.
			' The query also sums both fields separately.
			ItmBasicAmt = "v151"
			If ReportFilters(12) = "Item Basic Amount" Then ItmBasicAmt = "v45"
			
			
			ListViewColumnSorter(MastList)
			MastList.View = System.Windows.Forms.View.Details
			MastList.GridLines = True
			MastList.FullRowSelect = True
			Call DisplayListHeading("PurchaseItemWiseStandardQuarterly", MastList)
			
			
			
			' Header1 has 26 slots, more than the widest layout uses (12 with amounts).
			' ListViewItem(Header1) therefore gets the unused slots as trailing blank subitems.
			ReDim Header1(25)
			lvitem = New System.Windows.Forms.ListViewItem
			
			InitializeFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
			
			' Header labels echo the active filters: Lbl_Header2 shows the item filter,
			' Lbl_Header4 the account filter and Lbl_Header3 the MC filter.
			If ReportFilters(0) = "ONE" Then
				Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
			ElseIf ReportFilters(0) = "GROUP" Then 
				Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
			ElseIf ReportFilters(0) = "ALL" Then 
				Lbl_Header2.Text = "Item : All Items "
			ElseIf ReportFilters(0) = "SELECTED" Then 
				Lbl_Header2.Text = "Item : Selected "
			ElseIf ReportFilters(0) = "CATEGORY" Then 
				Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
			End If
			
			If ReportFilters(3) = "ONE" Then
				Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
			ElseIf ReportFilters(3) = "GROUP" Then 
				Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
			ElseIf ReportFilters(3) = "ALL" Then 
				Lbl_Header4.Text = "Account : All Accounts "
			ElseIf ReportFilters(3) = "SELECTED" Then 
				Lbl_Header4.Text = "Account : Selected "
			End If
			
			If ReportFilters(6) = "ONE" Then
				Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
			ElseIf ReportFilters(6) = "GROUP" Then 
				Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
			ElseIf ReportFilters(6) = "ALL" Then 
				Lbl_Header3.Text = "MC : All MCs "
			ElseIf ReportFilters(6) = "SELECTED" Then 
				Lbl_Header3.Text = "MC : Selected "
			End If
			
			Lbl_Header5.Text = "Quaterly"
			
			' The inner select aggregates tran2 per month and item. The outer select over alias v
			' drops rows whose quantity in the chosen unit is zero and sorts by item name.
			ReportName = "select * from ( select "
			
			If Acc_Model = "Acc_Model" Then
				' The quoted-interval DatePart form is Access/Jet syntax and the unquoted form is
				' SQL Server syntax. The month number must be the first column, because the loop
				' reads it positionally as Fields(0).
				ReportName = ReportName & " DatePart('m',dated)"
			Else
				ReportName = ReportName & " DatePart(M,dated) as month"
			End If
			
			' The query returns quantity in all three units; only the one picked by
			' ReportFilters(10) is used below.
			ReportName = ReportName & " ,mastercode1,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(" & ItmBasicAmt & ") as amt,sum(v45) as itmbasicamt, sum(v151) as Cogs"
			
			'Name of the Item
			ReportName = ReportName & " , (select " & ReportFilters(9) & " as name from master1 where code=tran2.mastercode1) as itemname"
			
			'To Get the Main Unit Name
			ReportName = ReportName & " ,  (select name from master1 where code=tran2.v4) as mainunit "
			'To Get the Alternate Unit Name
			ReportName = ReportName & " , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
			'To Get the Sub Unit Name
			ReportName = ReportName & " , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
			
			ReportName = ReportName & " from tran2"
			' Only tran2 rows with vchtype 2 or 10 and trantype 1 are counted, whatever the
			' filters.
			ReportName = ReportName & " where vchtype in (2,10) and trantype=1   "
			
			If ReportFilters(0) = "ONE" Then
				' Apostrophes in the name are doubled so they survive inside the SQL literal. The
				' item matches on either its name or its alias.
				ReportName = ReportName & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "') ) "
			ElseIf ReportFilters(0) = "GROUP" Then 
				' -1 is concatenated directly after the helper's group list as the last entry of
				' the IN list.
				ReportName = ReportName & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetMasterGroups(ReportFilters(1)) & "-1)) "
			ElseIf ReportFilters(0) = "ALL" Then 
				ReportName = ReportName & ""
			ElseIf ReportFilters(0) = "SELECTED" Then 
				' TempSelectedItem is inserted unchanged into IN (...), so it must already hold a
				' comma-separated list of codes.
				ReportName = ReportName & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
			ElseIf ReportFilters(0) = "CATEGORY" Then 
				ReportName = ReportName & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
			End If
			
			If ReportFilters(3) = "ONE" Then
				' With a single account, matching vouchers come only from tran1 headers with
				' vchtype 2. "ALL" has no branch and adds no account restriction.
				ReportName = ReportName & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(5) & "", "'", "''") & "')) and vchtype=2  )  "
			ElseIf ReportFilters(3) = "GROUP" Then 
				ReportName = ReportName & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & acccodegrp & " -1 ) )) "
			ElseIf ReportFilters(3) = "SELECTED" Then 
				ReportName = ReportName & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & " )) "
			End If
			
			' The MC filter works on mastercode2 against master1 entries of mastertype 11, in the
			' same way as the item filter.
			If ReportFilters(6) = "ONE" Then
				ReportName = ReportName & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(8) & "", "'", "''") & "') ) "
			ElseIf ReportFilters(6) = "GROUP" Then 
				ReportName = ReportName & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroups(ReportFilters(7)) & "-1)) "
			ElseIf ReportFilters(6) = "ALL" Then 
				ReportName = ReportName & ""
			ElseIf ReportFilters(6) = "SELECTED" Then 
				ReportName = ReportName & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & " ) "
			End If
			
			If Acc_Model = "Acc_Model" Then
				' Grouping also by v4 means one item can yield several rows for the same month.
				' Each such row is added into the same quarter bucket.
				ReportName = ReportName & " group by DatePart('m',dated) ,mastercode1 ,v4 "
			Else
				ReportName = ReportName & " group by DatePart(M,dated) ,mastercode1 ,v4 "
			End If
			
			' The unit choice decides which summed quantity must be non-zero and also closes the
			' derived table.
			If ReportFilters(10) = "Main" Then
				ReportName = ReportName & " ) as v where v.qty <> 0  order by itemname "
			ElseIf ReportFilters(10) = "Alternate" Then 
				ReportName = ReportName & " ) as v where v.altqty <> 0  order by itemname "
			ElseIf ReportFilters(10) = "Sub" Then 
				ReportName = ReportName & " ) as v where v.subqty <> 0  order by itemname "
			End If
			
			
			MyRecordSet = QueryExecutor.RunSqlQueryReturn(ReportName, 1)
			BillNo = ""
			' The sentinel and SecoundFlg = 0 together make the first record open an item without
			' flushing anything.
			CurrentId = -999999999999999999
			CurrentDateMM = ""
			SecoundFlg = 0
			
			MastList.BeginUpdate()
			
			tqty = 0
			tamt = 0
			CurrNo = 0
			' Footer slots start at index 2, matching the first quarter column after name and
			' unit.
			cnt2 = 2
			' reccnt drives the progress bar and is reset for this run.
			reccnt = 1
			' An empty result skips straight to the cleanup label, leaving the columns and headers
			' in place with no rows and untouched footers.
			If MyRecordSet.RecordCount = 0 Then GoTo cals
			
			
			While Not MyRecordSet.EOF
                ' Polled once per record. On abort the item being built is never added and the
                ' footer totals stop where they are.
                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                ' reccnt starts at 1 and is read before it is incremented, so four records show
                ' 25, 50, 75 and 100.
                PrgressBar.Value = (reccnt / MyRecordSet.RecordCount) * 100

                reccnt = reccnt + 1
				
				' A change of mastercode1 marks a new item. This relies on each item's records
				' arriving consecutively, which the order by item name gives while item names are
				' distinct.
				If CurrentId <> MyRecordSet.Fields("mastercode1").Value Then
					' Flush the finished previous item: its quarter and year figures are added
					' into the footer slots in column order, then its row is added to the list.
					If SecoundFlg <> 0 Then
						cnt2 = 2
						If ReportFilters(11) = "Y" Then
							
							' A zero quarter is not added, so a footer slot stays blank when every
							' item is zero there. A blank slot is seeded with 0 first so CDbl can
							' parse it.
							If tqty11 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								' The footer holds formatted strings. Each addition parses the
								' stored text, adds the item's figure and formats it again to 2
								' decimals.
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty11), 2)
							End If
							cnt2 = cnt2 + 1
							If tamt11 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tamt11), 2)
							End If
							cnt2 = cnt2 + 1
							
							
							If tqty1 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty1), 2)
							End If
							cnt2 = cnt2 + 1
							If tamt1 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tamt1), 2)
							End If
							cnt2 = cnt2 + 1
							
							
							If tqty2 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty2), 2)
							End If
							cnt2 = cnt2 + 1
							If tamt2 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tamt2), 2)
							End If
							cnt2 = cnt2 + 1
							
							
							If tqty3 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty3), 2)
							End If
							cnt2 = cnt2 + 1
							If tamt3 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tamt3), 2)
							End If
							cnt2 = cnt2 + 1
							
							
							' The year quantity and amount slots are added unconditionally, even
							' when zero.
							If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
								Throw_Total_Footer(cnt2) = 0
							End If
							Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(Total_Qty), 2)
							cnt2 = cnt2 + 1
							
							If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
								Throw_Total_Footer(cnt2) = 0
							End If
							Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(Total_Amt), 2)
							cnt2 = cnt2 + 1
							
						ElseIf ReportFilters(11) = "N" Then 
							If tqty11 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty11), 2)
							End If
							cnt2 = cnt2 + 1
							
							
							If tqty1 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty1), 2)
							End If
							cnt2 = cnt2 + 1
							
							
							
							If tqty2 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty2), 2)
							End If
							cnt2 = cnt2 + 1
							
							
							
							If tqty3 <> 0 Then
								If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
									Throw_Total_Footer(cnt2) = 0
								End If
								Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty3), 2)
							End If
							cnt2 = cnt2 + 1
							
							
							
							If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
								Throw_Total_Footer(cnt2) = 0
							End If
							Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(Total_Qty), 2)
							cnt2 = cnt2 + 1
						End If
						
						If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
							Throw_Total_Footer(cnt2) = 0
						End If
						Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(Total_Qty), 2)
						cnt2 = cnt2 + 1
						' lvitem still holds the row built from the previous item's last record,
						' so it carries that item's complete totals.
						MastList.Items.Add(lvitem)
						
					End If
					SecoundFlg = SecoundFlg + 1
					
					' Slots 0–23 are cleared so no values from the previous item carry over into
					' the new one.
					Header1(0) = ""
					Header1(1) = ""
					Header1(2) = ""
					Header1(3) = ""
					Header1(4) = ""
					Header1(5) = ""
					Header1(6) = ""
					Header1(7) = ""
					Header1(8) = ""
					Header1(9) = ""
					Header1(10) = ""
					Header1(11) = ""
					Header1(12) = ""
					Header1(13) = ""
					Header1(14) = ""
					Header1(15) = ""
					Header1(16) = ""
					Header1(17) = ""
					Header1(18) = ""
					Header1(19) = ""
					Header1(20) = ""
					Header1(21) = ""
					Header1(22) = ""
					Header1(23) = ""
					
					' All accumulators restart at zero for the new item.
					tqty11 = 0
					tqty1 = 0
					tqty2 = 0
					tqty3 = 0
					tamt11 = 0
					tamt1 = 0
					tamt2 = 0
					tamt3 = 0
					tqty = 0
					tamt = 0
					Total_Qty = 0
					Total_Amt = 0
				End If
				
				' The row is rebuilt from index 0 on every record: item name from the code, then
				' the unit name matching the chosen unit.
				CurrNo = 0
				Header1(CurrNo) = MasterData.MasterCode2Name(MyRecordSet.Fields("mastercode1").Value)
				CurrNo = CurrNo + 1
				
				
				If ReportFilters(10) = "Main" Then
					Header1(CurrNo) = MyRecordSet.Fields("mainunit").Value
					CurrNo = CurrNo + 1
				ElseIf ReportFilters(10) = "Alternate" Then 
					Header1(CurrNo) = MyRecordSet.Fields("altunit").Value
					CurrNo = CurrNo + 1
				ElseIf ReportFilters(10) = "Sub" Then 
					Header1(CurrNo) = MyRecordSet.Fields("subunit").Value
					CurrNo = CurrNo + 1
				End If
				
				' Fields(0) is the month number from DatePart. With books from April, a February
				' record (2) matches MonthListN(10) and goes to Q4.
				CurrentDateM = 0
				If ((MyRecordSet.Fields(0).Value = MonthListN(0)) Or (MyRecordSet.Fields(0).Value = MonthListN(1)) Or (MyRecordSet.Fields(0).Value = MonthListN(2))) Then
					If ReportFilters(10) = "Main" Then
						tqty11 = tqty11 + MyRecordSet.Fields("qty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("qty").Value
					ElseIf ReportFilters(10) = "Alternate" Then 
						tqty11 = tqty11 + MyRecordSet.Fields("altqty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("altqty").Value
					ElseIf ReportFilters(10) = "Sub" Then 
						tqty11 = tqty11 + MyRecordSet.Fields("subqty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("subqty").Value
					End If
					
					' The amount is added to the quarter regardless of which unit supplies the
					' quantity.
					tamt11 = tamt11 + MyRecordSet.Fields("amt").Value
					Total_Amt = Total_Amt + MyRecordSet.Fields("amt").Value
				ElseIf ((MyRecordSet.Fields(0).Value = MonthListN(3)) Or (MyRecordSet.Fields(0).Value = MonthListN(4)) Or (MyRecordSet.Fields(0).Value = MonthListN(5))) Then 
					If ReportFilters(10) = "Main" Then
						tqty1 = tqty1 + MyRecordSet.Fields("qty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("qty").Value
					ElseIf ReportFilters(10) = "Alternate" Then 
						tqty1 = tqty1 + MyRecordSet.Fields("altqty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("altqty").Value
					ElseIf ReportFilters(10) = "Sub" Then 
						tqty1 = tqty1 + MyRecordSet.Fields("subqty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("subqty").Value
					End If
					
					tamt1 = tamt1 + MyRecordSet.Fields("amt").Value
					Total_Amt = Total_Amt + MyRecordSet.Fields("amt").Value
				ElseIf ((MyRecordSet.Fields(0).Value = MonthListN(6)) Or (MyRecordSet.Fields(0).Value = MonthListN(7)) Or (MyRecordSet.Fields(0).Value = MonthListN(8))) Then 
					If ReportFilters(10) = "Main" Then
						tqty2 = tqty2 + MyRecordSet.Fields("qty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("qty").Value
					ElseIf ReportFilters(10) = "Alternate" Then 
						tqty2 = tqty2 + MyRecordSet.Fields("altqty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("altqty").Value
					ElseIf ReportFilters(10) = "Sub" Then 
						tqty2 = tqty2 + MyRecordSet.Fields("subqty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("subqty").Value
					End If
					
					tamt2 = tamt2 + MyRecordSet.Fields("amt").Value
					Total_Amt = Total_Amt + MyRecordSet.Fields("amt").Value
				ElseIf ((MyRecordSet.Fields(0).Value = MonthListN(9)) Or (MyRecordSet.Fields(0).Value = MonthListN(10)) Or (MyRecordSet.Fields(0).Value = MonthListN(11))) Then 
					If ReportFilters(10) = "Main" Then
						tqty3 = tqty3 + MyRecordSet.Fields("qty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("qty").Value
					ElseIf ReportFilters(10) = "Alternate" Then 
						tqty3 = tqty3 + MyRecordSet.Fields("altqty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("altqty").Value
					ElseIf ReportFilters(10) = "Sub" Then 
						tqty3 = tqty3 + MyRecordSet.Fields("subqty").Value
						Total_Qty = Total_Qty + MyRecordSet.Fields("subqty").Value
					End If
					
					tamt3 = tamt3 + MyRecordSet.Fields("amt").Value
					Total_Amt = Total_Amt + MyRecordSet.Fields("amt").Value
				End If
				
				
				' Quantities use ARFormat with the inventory quantity decimals, and amounts use 2
				' decimals. A zero quarter shows blank, while the two total columns always show a
				' value.
				If ReportFilters(11) = "Y" Then
					If Not CDbl(tqty11) = 0 Then
						Header1(CurrNo) = ARFormat(CDbl(tqty11), InventorySettings.QtyDecimal)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					If Not CDbl(tamt11) = 0 Then
						Header1(CurrNo) = NumberFormat(CDbl(tamt11), 2)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					
					If Not CDbl(tqty1) = 0 Then
						Header1(CurrNo) = ARFormat(CDbl(tqty1), InventorySettings.QtyDecimal)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					If Not CDbl(tamt1) = 0 Then
						Header1(CurrNo) = NumberFormat(CDbl(tamt1), 2)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					
					
					If Not CDbl(tqty2) = 0 Then
						Header1(CurrNo) = ARFormat(CDbl(tqty2), InventorySettings.QtyDecimal)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					If Not CDbl(tamt2) = 0 Then
						Header1(CurrNo) = NumberFormat(CDbl(tamt2), 2)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					
					If Not CDbl(tqty3) = 0 Then
						Header1(CurrNo) = ARFormat(CDbl(tqty3), InventorySettings.QtyDecimal)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					If Not CDbl(tamt3) = 0 Then
						Header1(CurrNo) = NumberFormat(CDbl(tamt3), 2)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					Header1(CurrNo) = ARFormat(CDbl(Total_Qty), InventorySettings.QtyDecimal)
					CurrNo = CurrNo + 1
					Header1(CurrNo) = NumberFormat(CDbl(Total_Amt), 2)
					CurrNo = CurrNo + 1
				ElseIf ReportFilters(11) = "N" Then 
					
					If Not CDbl(tqty11) = 0 Then
						Header1(CurrNo) = ARFormat(CDbl(tqty11), InventorySettings.QtyDecimal)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					
					
					If Not CDbl(tqty1) = 0 Then
						Header1(CurrNo) = ARFormat(CDbl(tqty1), InventorySettings.QtyDecimal)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					
					If Not CDbl(tqty2) = 0 Then
						Header1(CurrNo) = ARFormat(CDbl(tqty2), InventorySettings.QtyDecimal)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					
					If Not CDbl(tqty3) = 0 Then
						Header1(CurrNo) = ARFormat(CDbl(tqty3), InventorySettings.QtyDecimal)
					Else
						Header1(CurrNo) = ""
					End If
					CurrNo = CurrNo + 1
					Header1(CurrNo) = ARFormat(CDbl(Total_Qty), InventorySettings.QtyDecimal)
					CurrNo = CurrNo + 1
					
				End If
				Call DisplayInListView(MastList, Header1, 0, 1, 1, 1, MyRecordSet.Fields("mastercode1").Value)
				
				' A fresh ListViewItem is built from the running totals on each record. For an
				' item with Q1 rows of 5 and 3, the first build shows 5 and the second 8, and only
				' the last build is kept.
				lvitem = New System.Windows.Forms.ListViewItem(Header1)
				' The Tag is "ItemPurchaseTrans;" followed by the item name and every filter value
				' from index 3 onward, each terminated by a semicolon.
				lvitem.Tag = "ItemPurchaseTrans" & ";" & MasterData.MasterCode2Name(MyRecordSet.Fields("mastercode1").Value) & ";"
				For i = 3 To ReportFilters.Count - 1
					lvitem.Tag = lvitem.Tag & ReportFilters(i) & ";"
				Next 
				
				' The code is recorded only after the row is built, so the next record's
				' comparison sees this item.
				CurrentId = MyRecordSet.Fields("mastercode1").Value
				MyRecordSet.MoveNext()
			End While 
			' Final flush for the last item, which the loop never reaches a following item for. It
			' repeats the in-loop footer steps in the same order.
			cnt2 = 2
			If ReportFilters(11) = "Y" Then
				If Not CDbl(tqty11) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty11), 2)
				End If
				cnt2 = cnt2 + 1
				If Not CDbl(tamt11) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tamt11), 2)
				End If
				cnt2 = cnt2 + 1
				
				
				If Not CDbl(tqty1) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty1), 2)
				End If
				cnt2 = cnt2 + 1
				If Not CDbl(tamt1) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tamt1), 2)
				End If
				cnt2 = cnt2 + 1
				
				
				If Not CDbl(tqty2) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty2), 2)
				End If
				cnt2 = cnt2 + 1
				If Not CDbl(tamt2) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tamt2), 2)
				End If
				cnt2 = cnt2 + 1
				
				
				If Not CDbl(tqty3) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty3), 2)
				End If
				cnt2 = cnt2 + 1
				If Not CDbl(tamt3) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tamt3), 2)
				End If
				cnt2 = cnt2 + 1
				
				
				If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
					Throw_Total_Footer(cnt2) = 0
				End If
				Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(Total_Qty), 2)
				cnt2 = cnt2 + 1
				
				If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
					Throw_Total_Footer(cnt2) = 0
				End If
				Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(Total_Amt), 2)
				cnt2 = cnt2 + 1
			ElseIf ReportFilters(11) = "N" Then 
				If Not CDbl(tqty11) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty11), 2)
				End If
				cnt2 = cnt2 + 1
				
				If Not CDbl(tqty1) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty1), 2)
				End If
				cnt2 = cnt2 + 1
				
				If Not CDbl(tqty2) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty2), 2)
				End If
				cnt2 = cnt2 + 1
				
				If Not CDbl(tqty3) = 0 Then
					If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
						Throw_Total_Footer(cnt2) = 0
					End If
					Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(tqty3), 2)
				End If
				cnt2 = cnt2 + 1
				
				If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
					Throw_Total_Footer(cnt2) = 0
				End If
				Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(Total_Qty), 2)
				cnt2 = cnt2 + 1
			End If
			
			If VB.Len(VB.Trim(Throw_Total_Footer(cnt2))) = 0 Then
				Throw_Total_Footer(cnt2) = 0
			End If
			Throw_Total_Footer(cnt2) = NumberFormat(CDbl(Throw_Total_Footer(cnt2)) + CDbl(Total_Qty), 2)
			cnt2 = cnt2 + 1
			' Adds the last item's row, built from its final record.
			MastList.Items.Add(lvitem)
			
' Also reached directly when the query returned no records.
cals: 
			MastList.EndUpdate()
			' The same flags are set on completion as on cancel. reportAbort is never cleared in
			' this method, so while it stays true a later run's loop exits on its first record.
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			System.Windows.Forms.Application.DoEvents()
		End If
	End Sub
End Class
