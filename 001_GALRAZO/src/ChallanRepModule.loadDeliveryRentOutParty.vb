' Builds a party-wise report of pending rent-out quantities in a ListView. It first adds columns
' based on flags in ReportFilters and on the number of inventory parameters. It then builds one
' SQL query whose derived table works out each row's pending quantity, and groups the rows that
' are still pending. While it walks the recordset, it fills each row in the same column order and
' adds to running totals in Throw_Total_Footer at matching column indexes. Each row gets a
' drill-down tag. AppGlobals.reportAbort and tmpentercnt are shared flags: the row loop checks the
' first, and every path ends by setting both.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class ChallanRepModule
	''' <summary>
	''' ReportFilters is read by index throughout: 0 is the account scope, 1 is the group, 2 is the
	''' single name or category, 3 and 4 are the from and to dates, and 5 is a master1 column name.
	''' The "Y"/"N" flags are 6 for material centre, 7 for item details, 8 for price and amount, and
	''' 10 for parameter columns.
	''' </summary>
	Public Sub loadDeliveryRentOutParty(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
	    Dim RptProgressCnt As Long
		' When the refresh box is checked and a load has already been flagged through
		' ReportReload, no report is built. The abort flags that the row loop tests are raised and
		' the progress bar is hidden instead.
		If RefreshReport.Checked = True And ReportReload = True Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			System.Windows.Forms.Application.DoEvents()
		Else
		' Setting ReportReload here means the next call made with the refresh box checked takes
		' the abort branch above.
		ReportReload = True
		LableHading.Text = "Pending Rent Out (Party Wise)"
		MastList.Items.Clear()
		MastList.Columns.Clear()
		MastList.Refresh()
		Call clearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
		Dim Par1, Par2, Par3, Par4, Par5, Par6, Par7, Par8, Par9, Par10, Par11, Par12 As Boolean
		Par1 = False
		Par2 = False
		Par3 = False
		Par4 = False
		Par5 = False
		Par6 = False
		Par7 = False
		Par8 = False
		Par9 = False
		Par10 = False
		Par11 = False
		Par12 = False
		' The parameter count N switches on Par1 through ParN. For example, N = 3 gives Par1 to
		' Par3 True and Par4 to Par12 False, and any count of 12 or more enables all twelve. If
		' ParameterDetails is off, all twelve stay False.
		If InventorySettings.ParameterDetails = True Then
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 12 Then
				Par12 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 11 Then
				Par11 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 10 Then
				Par10 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 9 Then
				Par9 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 8 Then
				Par8 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 7 Then
				Par7 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 6 Then
				Par6 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 5 Then
				Par5 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 4 Then
				Par4 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 3 Then
				Par3 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 2 Then
				Par2 = True
			End If
			If InventorySettings.udtInvParameterDet.NumberofParameter >= 1 Then
				Par1 = True
			End If
		End If
		' Column order here must match the order PRTLine is filled in the loop. For example, with
		' items, material centre and price on and parameters off, the columns are Party, Item, MC,
		' Pen. Qty., Unit, Price, Amount, so the pending quantity lands at index 3.
		MastList.Columns.Add("Party Name", 330, System.Windows.Forms.HorizontalAlignment.Left)
		If ReportFilters.Item(7) = "Y" Then
			MastList.Columns.Add("Item Details", 330, System.Windows.Forms.HorizontalAlignment.Left)
		End If
		If ReportFilters.Item(6) = "Y" Then
			MastList.Columns.Add("Material Centre", 100, System.Windows.Forms.HorizontalAlignment.Left)
		End If
		If ReportFilters.Item(10) = "Y" Then
			If Par1 = True Then MastList.Columns.Add("Param1", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par2 = True Then MastList.Columns.Add("Param2", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par3 = True Then MastList.Columns.Add("Param3", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par4 = True Then MastList.Columns.Add("Param4", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par5 = True Then MastList.Columns.Add("Param5", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par6 = True Then MastList.Columns.Add("Param6", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par7 = True Then MastList.Columns.Add("Param7", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par8 = True Then MastList.Columns.Add("Param8", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par9 = True Then MastList.Columns.Add("Param9", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par10 = True Then MastList.Columns.Add("Param10", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par11 = True Then MastList.Columns.Add("Param11", 100, System.Windows.Forms.HorizontalAlignment.Left)
			If Par12 = True Then MastList.Columns.Add("Param12", 100, System.Windows.Forms.HorizontalAlignment.Left)
		End If
		MastList.Columns.Add("Pen. Qty. ", 100, System.Windows.Forms.HorizontalAlignment.Right)
		If ReportFilters.Item(7) = "Y" Then
			MastList.Columns.Add("Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
			If ReportFilters.Item(8) = "Y" Then
				MastList.Columns.Add("Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
				MastList.Columns.Add("Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
			End If
		End If
		Call setWindowSorter(MastList)
		MastList.View = System.Windows.Forms.View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True
		
		' The array has 31 slots (0 to 30). The widest row is 19 columns: party, item, centre,
		' twelve parameters, quantity, unit, price and amount.
		Dim PRTLine(30) As String
		Dim RowCnt As Integer
		Dim tmpPartyName As String
		
		' This is called only after every column has been added, so it sees the final column
		' layout.
		createTmptable("Pending_RentOut_Party", MastList)
		
		' BeginUpdate is matched by the EndUpdate at ReportEnd. Both normal completion and an
		' abort reach that label.
		MastList.BeginUpdate()
		
		tmpPartyName = ""
		Dim RS As New ADODB.Recordset
		Dim Str1 As String
		' Without item details, only party, parameter and optional centre columns are selected.
		' The GROUP BY built later must list the same non-aggregated columns for each branch.
		If ReportFilters.Item(7) = "N" Then
			Str1 = " select v.Party_name,v.Party_name1," & _
			"V.Para1 AS Paraa1," & _
			"V.Para2 AS Paraa2," & _
			"V.Para3 AS Paraa3," & _
			"V.Para4 AS Paraa4," & _
			"V.Para5 AS Paraa5," & _
			"V.Para6 AS Paraa6," & _
			"V.Para7 AS Paraa7," & _
			"V.Para8 AS Paraa8," & _
			"V.Para9 AS Paraa9," & _
			"V.Para10 AS Paraa10," & _
			"V.Para11 AS Paraa11," & _
			"V.Para12 AS Paraa12  "
			If ReportFilters.Item(6) = "Y" Then Str1 = Str1 & " ,v.Mc_name "
		Else
			Str1 = " Select v.Party_name,v.Party_name1,v.Item_name,v.Mc_name,v.unit_name,v.price,v.price,V.Para1 AS Paraa1,V.Para2 AS Paraa2,V.Para3 AS Paraa3,V.Para4 AS Paraa4,V.Para5 AS Paraa5,V.Para6 AS Paraa6,V.Para7 AS Paraa7,V.Para8 AS Paraa8,V.Para9 AS Paraa9,V.Para10 AS Paraa10,V.Para11 AS Paraa11,V.Para12 AS Paraa12  "
		End If
		' The outer query sums quantity, pending and amount over the derived table v built by the
		' inner SELECT.
		Str1 = Str1 & " ,sum(qty) as qty1 ,sum(Pending)as Pending1,sum(amountt) as amountt1 from( "
		Str1 = Str1 & " SELECT "
		Str1 = Str1 & "  VR.dated,  (select seriescode from tran1 as t where t.vchcode=vr.vchcode) as series,vr.VchCode as vchcodee,vr.VchType as vchtypee"
		
		' The displayed Party_name comes from the master1 column named by ReportFilters(5). The
		' plain name is kept as Party_name1 for the row tag.
		Str1 &= " , VR.VchNo as Vchnoo, m1." & ReportFilters.Item(5) & " as Party_name,m1.name as Party_name1, m2.name as Item_name, m3.name as Mc_name, VR.MainQty as qty , "

		' Pending is the issued MainQty plus the summed adjustment quantity for the same item and
		' RefCode, with 0 used when no adjustment exists. For example, MainQty 10 with AdjQty -4
		' gives 6.
		Str1 = Str1 & "   vr.MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty) AS Pending, "
		' The unit name is found through the item's master row: its v1 value is looked up again as
		' a master1 code.
		Str1 = Str1 & "  (SELECT name FROM master1 WHERE code IN ( SELECT v1 FROM master1 WHERE mastertype = 6 AND code = VR.ItemCode )) AS unit_name,"
		' Price is the row's Amount divided by its MainQty. Amountt keeps the raw amount so the
		' outer query can sum it.
		Str1 = Str1 & " vr.Para1,vr.Para2,vr.Para3,vr.Para4,vr.Para5,vr.Para6,vr.Para7,vr.Para8,vr.Para9,vr.Para10,vr.Para11,vr.Para12,VR.Amount / VR.MainQty AS price, VR.Amount as Amountt "
		Str1 = Str1 & " FROM ((((VchItemRef AS VR"
		Str1 = Str1 & " LEFT JOIN master1 AS m1 ON VR.PartyCode = m1.Code) "
		Str1 = Str1 & " LEFT JOIN master1 AS m2 ON VR.ItemCode = m2.Code)"
		Str1 = Str1 & " LEFT JOIN master1 AS m3 ON VR.MCCode = m3.Code)"

		' Adjustments are pre-summed per ItemCode and RefCode from VchItemRef rows with Method 2
		' and VchType 4, so each issued row joins at most one total.
		Str1 = Str1 & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4   " & _
		" GROUP BY ItemCode, RefCode ) as A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "

		Str1 = Str1 & " WHERE VR.VchType = 11 AND VR.Method = 1 and vr.RecType in(64,65) "
		' BETWEEN makes both dates inclusive. They come from filter items 3 and 4, converted by
		' CDate before formatting.
		Str1 = Str1 & (" and  dated between " & FormatSQLDate(CDate(ReportFilters.Item(3)), 0, False) & " and " & FormatSQLDate(CDate(ReportFilters.Item(4)), 0, False))
		
		' The scope filter narrows partycode. "ALL" adds nothing. "GROUP" matches parent groups
		' from the converted list followed by -1. "ONE" matches name or alias, with single quotes
		' doubled. "SELECTED" inserts AppGlobals.TempSelectedAccount as it stands. "CATEGORY"
		' matches the category code looked up with type 101.
		If ReportFilters.Item(0) = "ALL" Then
			Str1 = Str1 & vbNullString
		ElseIf ReportFilters.Item(0) = "GROUP" Then
			Str1 = Str1 & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & convertMasterString(ReportFilters.Item(1), False) & "-1))"
		ElseIf ReportFilters.Item(0) = "ONE" Then
			Str1 = Str1 & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "') )"
		ElseIf ReportFilters.Item(0) = "SELECTED" Then
			Str1 = Str1 & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
		ElseIf ReportFilters.Item(0) = "CATEGORY" Then
			Str1 = Str1 & " and partycode in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
		End If
		
		' Rows whose pending is zero are removed before grouping, so fully adjusted issues add
		' nothing to the sums.
		Str1 = Str1 & " ) as v where Pending<>0  "
		If ReportFilters.Item(7) = "N" Then
			Str1 = Str1 & " group by v.Party_name,v.Party_name1,v.Para1,v.Para2,v.Para3,v.Para4,v.Para5,v.Para6,v.Para7,v.Para8,v.Para9,v.Para10,v.Para11,v.Para12  "
			If ReportFilters.Item(6) = "Y" Then Str1 = Str1 & " ,v.Mc_name "
		Else
			Str1 = Str1 & " group by v.Party_name,v.Party_name1,v.Item_name,v.Mc_name,v.unit_name,v.price,v.Para1,v.Para2,v.Para3,v.Para4,v.Para5,v.Para6,v.Para7,v.Para8,v.Para9,v.Para10,v.Para11,v.Para12  "
		End If
		
		RS = QueryExecutor.RunSqlQueryReturn(Str1, 1)
		RptProgressCnt = 1
		' The header describes the same scope value that chose the SQL filter above.
		If ReportFilters.Item(0) = "ONE" Then
			Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
		ElseIf ReportFilters.Item(0) = "ALL" Then
			Lbl_Header2.Text = "Account Name   : All"
		ElseIf ReportFilters.Item(0) = "GROUP" Then
			Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
		ElseIf ReportFilters.Item(0) = "SELECTED" Then
			Lbl_Header2.Text = "Account Name   : Selected"
		ElseIf ReportFilters.Item(0) = "CATEGORY" Then
			Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
		End If
		Lbl_Header3.Text = "From : " & VB.Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
		Do While RS.EOF = False
			If AppGlobals.reportAbort = True Then GoTo ReportEnd
			' The counter starts at 1, so the bar shows the share of rows including the current
			' one. For example, with 4 records the first row gives 25 and the last gives 100.
			PrgressBar.Value = (RptProgressCnt / RS.RecordCount) * 100
			RptProgressCnt = RptProgressCnt + 1
			
			' Clearing the array matters because null parameter or centre values skip assignment.
			' Without it, values from the previous row would show through.
			Array.Clear(PRTLine, 0, PRTLine.Length)
			RowCnt = 0
			' The party name is written only when it differs from the previous row's, so
			' consecutive rows for one party show it once. In both branches RowCnt ends at 1.
			If tmpPartyName <> RS.Fields("Party_name").Value Then
				
				PRTLine(RowCnt) = RS.Fields("Party_name").Value
				RowCnt = RowCnt + 1
				
			Else
				
				PRTLine(RowCnt) = ""
				RowCnt = 1
			End If
			tmpPartyName = RS.Fields("Party_name").Value
			If ReportFilters.Item(7) = "Y" Then
				
				PRTLine(RowCnt) = RS.Fields("Item_name").Value
				RowCnt = RowCnt + 1
				
			End If
			If ReportFilters.Item(6) = "Y" Then
				
				' RowCnt advances even when the centre name is null, which keeps later cells under
				' their headers.
				If Not IsDBNull(RS.Fields("Mc_name").Value) Then PRTLine(RowCnt) = RS.Fields("Mc_name").Value
				RowCnt = RowCnt + 1
				
			End If
			If ReportFilters.Item(10) = "Y" Then
				If Par1 = True Then
					' Parameter codes are turned into names one at a time. A null cell is left
					' blank, but its column position is still consumed.
					If Not IsDBNull(RS.Fields("Paraa1").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("Paraa1").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par2 = True Then
					If Not IsDBNull(RS.Fields("Paraa2").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("Paraa2").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par3 = True Then
					If Not IsDBNull(RS.Fields("paraa3").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa3").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par4 = True Then
					If Not IsDBNull(RS.Fields("paraa4").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa4").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par5 = True Then
					If Not IsDBNull(RS.Fields("paraa5").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa5").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par6 = True Then
					If Not IsDBNull(RS.Fields("paraa6").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa6").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par7 = True Then
					If Not IsDBNull(RS.Fields("paraa7").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa7").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par8 = True Then
					If Not IsDBNull(RS.Fields("paraa8").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa8").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par9 = True Then
					If Not IsDBNull(RS.Fields("paraa9").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa9").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par10 = True Then
					If Not IsDBNull(RS.Fields("paraa10").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa10").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par11 = True Then
					If Not IsDBNull(RS.Fields("paraa11").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa11").Value)
					End If
					RowCnt = RowCnt + 1
				End If
				If Par12 = True Then
					If Not IsDBNull(RS.Fields("paraa12").Value) Then
						PRTLine(RowCnt) = MasterData.MasterParameterCode2Name(RS.Fields("paraa12").Value)
					End If
					RowCnt = RowCnt + 1
				End If
			End If
			
			' The footer total uses the same index as the pending column. An empty slot starts at
			' "0". For example, rows with 6 and 4 leave 10 in that slot.
			PRTLine(RowCnt) = roundQty(RS.Fields("Pending1").Value, InventorySettings.QtyDecimal)
			If Len(Trim(Throw_Total_Footer(RowCnt))) = 0 Then Throw_Total_Footer(RowCnt) = CStr(0)
			Throw_Total_Footer(RowCnt) = roundDbl(CDbl(Throw_Total_Footer(RowCnt)) + CDbl(RS.Fields("Pending1").Value), DefaultCurrency.CurrencyDecimalPlace)
			RowCnt = RowCnt + 1
			
			If ReportFilters.Item(7) = "Y" Then
				
				' Unit, price and amount appear only with item details, matching the columns added
				' for filter 7 and filter 8.
				PRTLine(RowCnt) = RS.Fields("unit_name").Value
				RowCnt = RowCnt + 1
				
				If ReportFilters.Item(8) = "Y" Then
					
					PRTLine(RowCnt) = roundDbl(RS.Fields("price").Value, DefaultCurrency.CurrencyDecimalPlace)
					RowCnt = RowCnt + 1
					
					' The amount total accumulates at its own column index, just as the quantity
					' total does.
					PRTLine(RowCnt) = roundDbl(RS.Fields("Amountt1").Value, DefaultCurrency.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(RowCnt))) = 0 Then Throw_Total_Footer(RowCnt) = CStr(0)
					Throw_Total_Footer(RowCnt) = roundDbl(CDbl(Throw_Total_Footer(RowCnt)) + CDbl(RS.Fields("Amountt1").Value), DefaultCurrency.CurrencyDecimalPlace)
					RowCnt = RowCnt + 1
					
				End If
			End If
			' PRTLine is passed with the same column layout that was given to createTmptable.
			UpdatetoTempTable(MastList, PRTLine, 0, 1, 1, 1, 0)
			Dim X As New System.Windows.Forms.ListViewItem(PRTLine)
			
			' The tag is a semicolon-separated string of eight fields: the prefix, Party_name1,
			' the item name or blank, "ONE", blank, the centre or blank, and the from and to
			' dates.
			If ReportFilters.Item(7) = "N" Then
				If ReportFilters.Item(6) = "N" Then
					
					X.Tag = "DeliveryRentOutPartydl;" & RS.Fields("Party_name1").Value & ";" & "" & ";" & "ONE" & ";" & "" & ";" & "" & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4)
				Else
					
					X.Tag = "DeliveryRentOutPartydl;" & RS.Fields("Party_name1").Value & ";" & "" & ";" & "ONE" & ";" & "" & ";" & RS.Fields("Mc_name").Value & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4)
				End If
			Else
				
				X.Tag = "DeliveryRentOutPartydl;" & RS.Fields("Party_name1").Value & ";" & RS.Fields("Item_name").Value & ";" & "ONE" & ";" & "" & ";" & RS.Fields("Mc_name").Value & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4)
			End If
			MastList.Items.Add(X)
			
			RS.MoveNext()
		Loop 
		' The accumulated per-column totals are handed to updateTotalFooter once, after all rows
		' have been added.
		Throw_Total_Footer = updateTotalFooter(MastList, Throw_Total_Footer)
		
	End If
	
' This label is reached by normal completion, by the abort branch falling through, and by the GoTo
' on abort. Each path sets both flags to True and hides the progress bar.
ReportEnd:
	MastList.EndUpdate()
	
	AppGlobals.tmpentercnt = True
	AppGlobals.reportAbort = True
	PrgressBar.Visible = False
	System.Windows.Forms.Application.DoEvents()
	
End Sub
End Class
