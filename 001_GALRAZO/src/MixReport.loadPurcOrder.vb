' Builds the purchase order statement in a ListView. Each order line becomes one row, and optional
' follow-up rows list the vouchers that cleared it. loadPurcOrder first lays out the columns from
' the ReportFilters flags and the loaded configuration, then builds one SQL query over VchItemRef,
' then walks the recordset. It writes each row into a positional string array whose slot order
' must match the column order. Running totals are kept per column index in Throw_Total_Footer and
' handed to funcDisplayReportFooterTotal after the loop. AppGlobals.reportAbort is polled on every
' row and ends the run by jumping to the cleanup label L6.
Imports DADA
Imports ADODB
Imports System.Data.OleDb
Imports System.Drawing.Printing
Partial Public Class MixReport

	''' <summary>
	''' ReportFilters is read only by position: 0 to 2 are account scope, 3 to 5 item scope, 6 to 8
	''' MC scope and 9 to 11 bin scope. Then 12 is the series, 13 and 14 the date range, 15 and 16
	''' the master1 name columns, 17 the unit mode and 18 the price and amount flag. Last come 19
	''' adjustments, 20 pending only, 21 order type, 22 parameters, 23 salesmen, 24 unapproved, 25
	''' optional fields and 26 narration. All parameters are ByRef, so ReportReload and
	''' Throw_Total_Footer changes reach the caller.
	''' </summary>
	Public Sub loadPurcOrder(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
		' Holds the parameter captions and SrNo count for the chosen item group, or for the
		' general setting when the group code is -1.
		Dim ObjTempParameter As GALRAZO.ConfigurationInfo.udtInvParameterSetting
		Dim ReportRowCounter As Long
		Dim myAcConfig As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
		Dim myProfile As GALRAZO.MasterConfig = AppGlobals.MasterSettings
		Dim objAccountConfig As GALRAZO.ConfigurationInfo.udtAccountConfiguration = AppGlobals.AccountSettings
		Dim objInvConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
		Dim objVoucherSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
		Dim TempVchseries As Long
		' Group code used to pick the parameter configuration; -1 selects the general one.
		Dim tmpTds As Long
		' Par1 to Par12 say which parameter columns exist. The column builder and both row
		' builders test them, so each flag means one slot in every row.
		Dim Par1, Par2, Par3, Par4, Par5, Par6, Par7, Par8, Par9, Par10, Par11, Par12 As Boolean
		Dim tmpSubQuery, ResultString, ResultString2 As String
		Dim test123, test1234 As String
		' Op1 to Op20 hold the decoded optional field text for the current row's voucher. The
		' lookup block in the row loop fills them before the row is written.
		Dim Op1, Op2, Op3, Op4, Op5, Op6, Op7, Op8, Op9, Op10, Op11, Op12, Op13, Op14, Op15, Op16, Op17, Op18, Op19, Op20 As String
		' Column captions for the optional fields, copied from the series configuration for each
		' enabled field.
		Dim OP_Caption1, OP_Caption2, OP_Caption3, OP_Caption4, OP_Caption5, OP_Caption6, OP_Caption7, OP_Caption8, OP_Caption9, OP_Caption10, OP_Caption11, OP_Caption12, OP_Caption13, OP_Caption14, OP_Caption15, OP_Caption16, OP_Caption17, OP_Caption18, OP_Caption19, OP_Caption20 As String
		Dim Op_chk1, Op_chk2, Op_chk3, Op_chk4, Op_chk5, Op_chk6, Op_chk7, Op_chk8, Op_chk9, Op_chk10, Op_chk11, Op_chk12, Op_chk13, Op_chk14, Op_chk15, Op_chk16, Op_chk17, Op_chk18, Op_chk19, Op_chk20 As Boolean
		' Operationsel1 to Operationsel20 decide which optional field columns are added. They come
		' from the OptFld count of the series configuration.
		Dim Operationsel1, Operationsel2, Operationsel3, Operationsel4, Operationsel5, Operationsel6, Operationsel7, Operationsel8, Operationsel9, Operationsel10, Operationsel11, Operationsel12, Operationsel13, Operationsel14, Operationsel15, Operationsel16, Operationsel17, Operationsel18, Operationsel19, Operationsel20 As Boolean
		Dim RcRs As Recordset, Query, TempString As String
		' When the refresh box is ticked and an earlier run already set ReportReload, all work is
		' skipped and control goes straight to the cleanup at L6. The list keeps its current rows
		' and columns.
		If RefreshReport.Checked And ReportReload Then
			AppGlobals.tmpentercnt = True
			AppGlobals.reportAbort = True
			PrgressBar.Visible = False
			Application.DoEvents()
			GoTo L6
		End If
		TempString = " "
		RcRs = New Recordset
		Dim tmpTds1 As Long
		' tmpTds1 is set once here and never reassigned. The row loop compares it with each row's
		' Vchcode, so the narration and optional field lookups run for every row whose Vchcode
		' differs from this value.
		tmpTds1 = "95455855555552"
		' Set True so that a later call with the refresh box ticked takes the early exit above.
		' The caller holds the flag through ByRef.
		ReportReload = True
		LableHading.Text = "Purchase Order Statement"
		' Both rows and columns are cleared, because this run's filters decide the column set.
		MastList.Items.Clear()
		MastList.Columns.Clear()
		MastList.Refresh()
		' Receives the header and footer labels and the footer total array before any column or
		' row is built.
		Call SetReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
		Dim vchtypes As String
		If ReportFilters(21) = "Both" Then
			vchtypes = "rectype in(" & 18 & "," & 21 & ")"
		ElseIf ReportFilters(21) = "Fixed Order" Then
			vchtypes = "rectype in( " & 18 & ")"
		Else
			vchtypes = "rectype in( " & 21 & ")"
		End If
		' tmpTds picks the parameter configuration. For ONE it is the parent group of the master
		' named in ReportFilters(2), looked up under master type 6. For GROUP it is the code of
		' ReportFilters(1) under master type 5. Any other scope leaves it at -1.
		tmpTds = -1
		If ReportFilters(0) = "ONE" Then
			tmpTds = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
		ElseIf ReportFilters(0) = "GROUP" Then
			tmpTds = MasterData.MasterName2Code(ReportFilters(1), 5, 0)
		End If
		Dim tmpItemGrpmst As MasterConfig.udtMasterItemGrp
		' If the loaded group has ParameterConfigType 0, its code is dropped and the general
		' configuration (-1) is used instead.
		tmpItemGrpmst = myProfile.LoadItemGrpMaster(tmpTds)
		If tmpItemGrpmst.ParameterConfigType = 0 Then
			tmpTds = -1
		End If
		' These scopes never set a group above, so tmpTds is already -1 here. This keeps it -1
		' after the LoadItemGrpMaster(-1) call.
		If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
			tmpTds = -1
		End If
		ObjTempParameter = myAcConfig.LoadConfigParameter(tmpTds)
		' SrNo works as a count: SrNo = 3 turns on Par1, Par2 and Par3. Any value outside 1 to 12,
		' including 0, leaves every flag False, so no parameter columns are added or filled.
		If ObjTempParameter.SrNo = 1 Then
			Par1 = True
		ElseIf ObjTempParameter.SrNo = 2 Then
			Par1 = True
			Par2 = True
		ElseIf ObjTempParameter.SrNo = 3 Then
			Par1 = True
			Par2 = True
			Par3 = True
		ElseIf ObjTempParameter.SrNo = 4 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
		ElseIf ObjTempParameter.SrNo = 5 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
			Par5 = True
		ElseIf ObjTempParameter.SrNo = 6 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
			Par5 = True
			Par6 = True
		ElseIf ObjTempParameter.SrNo = 7 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
			Par5 = True
			Par6 = True
			Par7 = True
		ElseIf ObjTempParameter.SrNo = 8 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
			Par5 = True
			Par6 = True
			Par7 = True
			Par8 = True
		ElseIf ObjTempParameter.SrNo = 9 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
			Par5 = True
			Par6 = True
			Par7 = True
			Par8 = True
			Par9 = True
		ElseIf ObjTempParameter.SrNo = 10 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
			Par5 = True
			Par6 = True
			Par7 = True
			Par8 = True
			Par9 = True
			Par10 = True
		ElseIf ObjTempParameter.SrNo = 11 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
			Par5 = True
			Par6 = True
			Par7 = True
			Par8 = True
			Par9 = True
			Par10 = True
			Par11 = True
		ElseIf ObjTempParameter.SrNo = 12 Then
			Par1 = True
			Par2 = True
			Par3 = True
			Par4 = True
			Par5 = True
			Par6 = True
			Par7 = True
			Par8 = True
			Par9 = True
			Par10 = True
			Par11 = True
			Par12 = True
		End If
		' The unapproved marker gets a narrow first column. Every row builder later writes or
		' skips slot 0 under the same filter, so this column and the row code must change
		' together.
		If ReportFilters(24) = "Y" Then
			MastList.Columns.Add("", 15, HorizontalAlignment.Center)
		End If
		' From here on, each Columns.Add fixes a slot position. The row loops fill Render_Data in
		' the same order, using Kch1 or Kh1 as a running index. Adding, removing or reordering a
		' column here needs the same change in the order row code and the adjustment row code of
		' both branches below.
		MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
		MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
		' The Type column exists only when both order types are listed; the row code adds its slot
		' under the same test.
		If ReportFilters(21) = "Both" Then MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
		MastList.Columns.Add("Party Name", 160, HorizontalAlignment.Left)
		MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)
		' The number of salesman columns follows NumberOfSaleman from 1 to 3; any other value adds
		' none. The query's salesman subqueries and the row slots use the same test, so their
		' counts agree.
		If ReportFilters(23) = "Y" Then
			If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
				MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
			End If
			If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
				MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
				MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
			End If
			If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
				MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
				MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
				MastList.Columns.Add("Saleman 3", 100, HorizontalAlignment.Left)
			End If
		End If
		' One column per active Par flag, captioned as Pn followed by the configured parameter
		' caption in brackets. With SrNo 2 this adds P1 and P2 columns only.
		If ReportFilters(22) = "Y" Then
			If Par1 = True Then MastList.Columns.Add("P1(" & ObjTempParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
			If Par2 = True Then MastList.Columns.Add("P2(" & ObjTempParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
			If Par3 = True Then MastList.Columns.Add("P3(" & ObjTempParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
			If Par4 = True Then MastList.Columns.Add("P4(" & ObjTempParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
			If Par5 = True Then MastList.Columns.Add("P5(" & ObjTempParameter.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
			If Par6 = True Then MastList.Columns.Add("P6(" & ObjTempParameter.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
			If Par7 = True Then MastList.Columns.Add("P7(" & ObjTempParameter.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
			If Par8 = True Then MastList.Columns.Add("P8(" & ObjTempParameter.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
			If Par9 = True Then MastList.Columns.Add("P9(" & ObjTempParameter.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
			If Par10 = True Then MastList.Columns.Add("P10(" & ObjTempParameter.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
			If Par11 = True Then MastList.Columns.Add("P11(" & ObjTempParameter.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
			If Par12 = True Then MastList.Columns.Add("P12(" & ObjTempParameter.ParaCaption12 & ")", 100, HorizontalAlignment.Left)
		End If
		' Each unit block has four columns: unit name, ordered, cleared and pending. Price and
		' amount are added when ReportFilters(18) is Y. All repeats the block for the main,
		' alternate and sub units, giving 12 or 18 columns. An unrecognised unit mode adds no
		' quantity columns at all.
		If ReportFilters(17) = "Main" Then
			MastList.Columns.Add(" Main Unit", 160, HorizontalAlignment.Left)
			MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
			If ReportFilters(18) = "Y" Then
				MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
			End If
		ElseIf ReportFilters(17) = "Alternate" Then
			MastList.Columns.Add(" Alt Unit", 160, HorizontalAlignment.Left)
			MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
			If ReportFilters(18) = "Y" Then
				MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Alt Amount", 100, HorizontalAlignment.Right)
			End If
		ElseIf ReportFilters(17) = "Sub" Then
			MastList.Columns.Add("Sub Unit", 160, HorizontalAlignment.Left)
			MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
			If ReportFilters(18) = "Y" Then
				MastList.Columns.Add("sub Price", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("sub Amount", 100, HorizontalAlignment.Right)
			End If
		ElseIf ReportFilters(17) = "All" Then
			MastList.Columns.Add(" Main Unit", 160, HorizontalAlignment.Left)
			MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
			If ReportFilters(18) = "Y" Then
				MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
			End If
			MastList.Columns.Add(" Alt Unit", 160, HorizontalAlignment.Left)
			MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
			If ReportFilters(18) = "Y" Then
				MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("Alt Amount", 100, HorizontalAlignment.Right)
			End If
			MastList.Columns.Add("Sub Unit", 160, HorizontalAlignment.Left)
			MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
			If ReportFilters(18) = "Y" Then
				MastList.Columns.Add("sub Price", 100, HorizontalAlignment.Right)
				MastList.Columns.Add("sub Amount", 100, HorizontalAlignment.Right)
			End If
		End If
		' Adjustment columns are filled only on the follow-up rows for clearing vouchers; order
		' rows leave them blank. Adj. Party exists only when open orders are enabled, so the block
		' is five or six columns wide.
		If ReportFilters(19) = "Y" Then
			MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Right)
			If objInvConfig.udtInvPurchaseOrderDet.EnablePurchOrderOpenOrder = True Then
				MastList.Columns.Add("Adj. Party", 100, HorizontalAlignment.Right)
			End If
			MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Adj. Amt", 100, HorizontalAlignment.Right)
			MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
		End If
		' The optional field columns follow the series named in ReportFilters(12), or the series
		' named Main when all series are selected. The values written into them later are decoded
		' with each voucher's own series configuration.
		If ReportFilters(25) = "Y" Then
			If ReportFilters(12) = "--All Series--" Then
				objVoucherSeriesConfig = myAcConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code("Main", MasterConfig.eMasterType.SeriesName), "OptionalWindow", 0)
			Else
				objVoucherSeriesConfig = myAcConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(12), MasterConfig.eMasterType.SeriesName), "OptionalWindow", 0)
			End If
			' OptFld works as a count: OptFld = 4 enables Operationsel1 to Operationsel4. Values
			' outside 1 to 20 enable none, so no optional field columns are added.
			If objVoucherSeriesConfig.OptFld = 1 Then Operationsel1 = True
			If objVoucherSeriesConfig.OptFld = 2 Then Operationsel1 = True : Operationsel2 = True
			If objVoucherSeriesConfig.OptFld = 3 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True
			If objVoucherSeriesConfig.OptFld = 4 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True
			If objVoucherSeriesConfig.OptFld = 5 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True
			If objVoucherSeriesConfig.OptFld = 6 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True
			If objVoucherSeriesConfig.OptFld = 7 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True
			If objVoucherSeriesConfig.OptFld = 8 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True
			If objVoucherSeriesConfig.OptFld = 9 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True
			If objVoucherSeriesConfig.OptFld = 10 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True
			If objVoucherSeriesConfig.OptFld = 11 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True
			If objVoucherSeriesConfig.OptFld = 12 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True
			If objVoucherSeriesConfig.OptFld = 13 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True : Operationsel13 = True
			If objVoucherSeriesConfig.OptFld = 14 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True : Operationsel13 = True : Operationsel14 = True
			If objVoucherSeriesConfig.OptFld = 15 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True : Operationsel13 = True : Operationsel14 = True : Operationsel15 = True
			If objVoucherSeriesConfig.OptFld = 16 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True : Operationsel13 = True : Operationsel14 = True : Operationsel15 = True : Operationsel16 = True
			If objVoucherSeriesConfig.OptFld = 17 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True : Operationsel13 = True : Operationsel14 = True : Operationsel15 = True : Operationsel16 = True : Operationsel17 = True
			If objVoucherSeriesConfig.OptFld = 18 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True : Operationsel13 = True : Operationsel14 = True : Operationsel15 = True : Operationsel16 = True : Operationsel17 = True : Operationsel18 = True
			If objVoucherSeriesConfig.OptFld = 19 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True : Operationsel13 = True : Operationsel14 = True : Operationsel15 = True : Operationsel16 = True : Operationsel17 = True : Operationsel18 = True : Operationsel19 = True
			If objVoucherSeriesConfig.OptFld = 20 Then Operationsel1 = True : Operationsel2 = True : Operationsel3 = True : Operationsel4 = True : Operationsel5 = True : Operationsel6 = True : Operationsel7 = True : Operationsel8 = True : Operationsel9 = True : Operationsel10 = True : Operationsel11 = True : Operationsel12 = True : Operationsel13 = True : Operationsel14 = True : Operationsel15 = True : Operationsel16 = True : Operationsel17 = True : Operationsel18 = True : Operationsel19 = True : Operationsel20 = True

			' udtMasterOptionalFld is zero-based, so field n takes its caption from index n-1.
			If Operationsel1 = True Then OP_Caption1 = objVoucherSeriesConfig.udtMasterOptionalFld(0).Caption
			If Operationsel2 = True Then OP_Caption2 = objVoucherSeriesConfig.udtMasterOptionalFld(1).Caption
			If Operationsel3 = True Then OP_Caption3 = objVoucherSeriesConfig.udtMasterOptionalFld(2).Caption
			If Operationsel4 = True Then OP_Caption4 = objVoucherSeriesConfig.udtMasterOptionalFld(3).Caption
			If Operationsel5 = True Then OP_Caption5 = objVoucherSeriesConfig.udtMasterOptionalFld(4).Caption
			If Operationsel6 = True Then OP_Caption6 = objVoucherSeriesConfig.udtMasterOptionalFld(5).Caption
			If Operationsel7 = True Then OP_Caption7 = objVoucherSeriesConfig.udtMasterOptionalFld(6).Caption
			If Operationsel8 = True Then OP_Caption8 = objVoucherSeriesConfig.udtMasterOptionalFld(7).Caption
			If Operationsel9 = True Then OP_Caption9 = objVoucherSeriesConfig.udtMasterOptionalFld(8).Caption
			If Operationsel10 = True Then OP_Caption10 = objVoucherSeriesConfig.udtMasterOptionalFld(9).Caption
			If Operationsel11 = True Then OP_Caption11 = objVoucherSeriesConfig.udtMasterOptionalFld(10).Caption
			If Operationsel12 = True Then OP_Caption12 = objVoucherSeriesConfig.udtMasterOptionalFld(11).Caption
			If Operationsel13 = True Then OP_Caption13 = objVoucherSeriesConfig.udtMasterOptionalFld(12).Caption
			If Operationsel14 = True Then OP_Caption14 = objVoucherSeriesConfig.udtMasterOptionalFld(13).Caption
			If Operationsel15 = True Then OP_Caption15 = objVoucherSeriesConfig.udtMasterOptionalFld(14).Caption
			If Operationsel16 = True Then OP_Caption16 = objVoucherSeriesConfig.udtMasterOptionalFld(15).Caption
			If Operationsel17 = True Then OP_Caption17 = objVoucherSeriesConfig.udtMasterOptionalFld(16).Caption
			If Operationsel18 = True Then OP_Caption18 = objVoucherSeriesConfig.udtMasterOptionalFld(17).Caption
			If Operationsel19 = True Then OP_Caption19 = objVoucherSeriesConfig.udtMasterOptionalFld(18).Caption
			If Operationsel20 = True Then OP_Caption20 = objVoucherSeriesConfig.udtMasterOptionalFld(19).Caption
			' Columns are appended in field order 1 to 20, the same order in which the row code
			' writes Op1, Op2 and onward.
			If Operationsel1 = True Then
				MastList.Columns.Add(OP_Caption1, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op1 "
			End If
			If Operationsel2 = True Then
				MastList.Columns.Add(OP_Caption2, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op2 "
			End If
			If Operationsel3 = True Then
				MastList.Columns.Add(OP_Caption3, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op3 "
			End If
			If Operationsel4 = True Then
				MastList.Columns.Add(OP_Caption4, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op4 "
			End If
			If Operationsel5 = True Then
				MastList.Columns.Add(OP_Caption5, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op5 "
			End If
			If Operationsel6 = True Then
				MastList.Columns.Add(OP_Caption6, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op6 "
			End If
			If Operationsel7 = True Then
				MastList.Columns.Add(OP_Caption7, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op7 "
			End If
			If Operationsel8 = True Then
				MastList.Columns.Add(OP_Caption8, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op8 "
			End If
			If Operationsel9 = True Then
				MastList.Columns.Add(OP_Caption9, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op9 "
			End If
			If Operationsel10 = True Then
				MastList.Columns.Add(OP_Caption10, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op10 "
			End If
			If Operationsel11 = True Then
				MastList.Columns.Add(OP_Caption11, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op11 "
			End If
			If Operationsel12 = True Then
				MastList.Columns.Add(OP_Caption12, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op12 "
			End If
			If Operationsel13 = True Then
				MastList.Columns.Add(OP_Caption13, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op13 "
			End If
			If Operationsel14 = True Then
				MastList.Columns.Add(OP_Caption14, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op14 "
			End If
			If Operationsel15 = True Then
				MastList.Columns.Add(OP_Caption15, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op15 "
			End If
			If Operationsel16 = True Then
				MastList.Columns.Add(OP_Caption16, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op16 "
			End If
			If Operationsel17 = True Then
				MastList.Columns.Add(OP_Caption17, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op17 "
			End If
			If Operationsel18 = True Then
				MastList.Columns.Add(OP_Caption18, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op18 "
			End If
			If Operationsel19 = True Then
				MastList.Columns.Add(OP_Caption19, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op19 "
			End If
			If Operationsel20 = True Then
				MastList.Columns.Add(OP_Caption20, 100, HorizontalAlignment.Left)
				TempString += ",vch1.Op20 "
			End If
		End If
		' Two narration columns come last. They match the two narration slots written at the end
		' of each order row.
		If ReportFilters(26) = "Y" Then
			MastList.Columns.Add("Narration 1", 100, HorizontalAlignment.Left)
			MastList.Columns.Add("Narration 2", 100, HorizontalAlignment.Left)
		End If
		' Runs once the column set is complete, before the header texts are set and before any row
		' is added.
		Call ProcessDisplayReport(MastList)
		' The header labels repeat the chosen scopes: unit mode, account scope, MC scope and bin
		' scope.
		Lbl_Header2.Text = "Unit : " & ReportFilters(17) & ""
		If ReportFilters(0) = "ALL" Then
			Lbl_Header4.Text = "All Accounts"
		ElseIf ReportFilters(0) = "GROUP" Then
			Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
		ElseIf ReportFilters(0) = "ONE" Then
			Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
		ElseIf ReportFilters(0) = "CATEGORY" Then
			Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
		End If
		' Any MC mode other than ALL or GROUP, SELECTED included, is labelled with the MC name
		' from ReportFilters(8).
		If ReportFilters(6) = "ALL" Then
			Lbl_Header5.Text = "All MCs"
		ElseIf ReportFilters(6) = "GROUP" Then
			Lbl_Header5.Text = "MC Group Name : " & ReportFilters(7)
		Else
			Lbl_Header5.Text = "MC Name : " & ReportFilters(8)
		End If
		' Any bin mode other than ALL or Under MC is labelled with the bin name from
		' ReportFilters(11).
		If ReportFilters(9) = "ALL" Then
			Lbl_Header3.Text = "All Bin"
		ElseIf ReportFilters(9) = "Under MC" Then
			Lbl_Header3.Text = "Under MC Name : " & ReportFilters(10)
		Else
			Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
		End If
		' This footer note explains the asterisk and the maroon rows, which appear only when
		' unapproved vouchers are included.
		If ReportFilters(24) = "Y" Then
			Lbl_Footer3.Text = " * Unapproved Vouchers "
			Lbl_Footer3.ForeColor = Color.Maroon
		End If
		MastList.View = View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True

		' Applied after every column has been added, so it works on the final column set under the
		' key PurcOrder.
		Call ApplyReportSettings("PurcOrder", MastList)
		'declaration and intilization

		Dim Render_Data(100) As String
		Dim isItemwise As Boolean = False
		' TempVchCode remembers the voucher of the last row written. It starts at -1, so the first
		' row shown prints its voucher date, number and party.
		Dim TempVchCode As Long = -1
		Dim tmpdateStr, tmpVchnoStr, tmpVchtype, tmpPartynm, tmpitemnm As String
		Dim tmpmunit, tmpaunit, tmpsunit As String
		Dim tmpmordqty, tmpmclrqty, tmpmpenqty, tmpaordqty As Double
		Dim tmpaclrqty, tmpapenqty, tmpsordqty, tmpsclrqty, tmpspenqty As Double
		Dim tmpAmount As Double
		Dim tmpPrice As Double
		Dim tmprefcode As String
		Dim tmpPara1, tmpPara2, tmpPara3, tmpPara4, tmpPara5 As String
		Dim tmpPara6, tmpPara7, tmpPara8, tmpPara9, tmpPara10 As String
		Dim tmpPara11, tmpPara12 As String
		tmpdateStr = "" : tmpVchnoStr = "" : tmpVchtype = ""
		tmpPartynm = "" : tmpitemnm = ""
		tmpmunit = "" : tmpaunit = "" : tmpsunit = ""
		tmpmordqty = 0 : tmpmclrqty = 0 : tmpmpenqty = 0
		tmpaordqty = 0 : tmpaclrqty = 0 : tmpapenqty = 0
		tmpsordqty = 0 : tmpsclrqty = 0 : tmpspenqty = 0
		tmpAmount = 0
		tmpPrice = 0
		tmpPara1 = "" : tmpPara2 = "" : tmpPara3 = "" : tmpPara4 = "" : tmpPara5 = "" : tmpPara6 = "" : tmpPara7 = "" : tmpPara8 = "" : tmpPara9 = "" : tmpPara10 = "" : tmpPara11 = "" : tmpPara12 = ""
		tmprefcode = ""

		' With ReportFilters(24) = N, only lines whose PostApprovalStatus is nonzero are read. Any
		' other value reads both approved and unapproved lines.
		Dim tmpposted As String = ""
		If ReportFilters(24) = "N" Then
			tmpposted = " and PostApprovalStatus <> 0 "
		End If
		' The query returns one row per order line. The final group by includes ItemSrNo, so two
		' lines for the same item in one voucher stay separate. sum(amount), sum(mainqty) and the
		' other sums therefore total only that line's rows.
		Query = "    Select refcode,vchcode,vchno,vchtype,partycode,rectype,itemcode,sum(amount) as amt,"
		Query += " mccode,bincode,dated,refno,para1,para2,para3,para4,para5, para6,para7,para8,para9,para10,para11,para12,PostApprovalStatus , "
		' ReportFilters(15) and (16) are placed into the select list as the master1 column to
		' read. They decide which column supplies the party and item names, and each must be a
		' valid column name for the query to run.
		Query += " (select Top 1 " & ReportFilters(15) & " from master1 as m where m.code= partycode and  m.mastertype = 2) as partyname,"
		Query += " (select Top 1 " & ReportFilters(16) & " from master1 as m where m.code= itemcode and  m.mastertype = 6) as itemname,"
		' Salesman names come from tran2 columns v84, v85 and v86, matched on the same voucher,
		' item serial and item, and then mapped to master1 names by code. The subqueries sit in
		' the select list, so each yields a saleman1 to saleman3 field that the row code reads by
		' name.
		If ReportFilters(23) = "Y" Then
			If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
				Query += " (select Top 1 name from master1 where code in "
				Query += " (select Top 1 v84 from tran2 as t where t.srno= VchItemRef.ItemSrNo and t.mastercode1= VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode "
				Query += " )) as saleman1,"
			End If
			If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
				Query += " (select Top 1 name from master1 where code in "
				Query += " (select Top 1 v84 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode "
				Query += " )) as saleman1,"
				Query += " (select Top 1 name from master1 where code in "
				Query += " (select Top 1 v85 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode "
				Query += " )) as saleman2,"
			End If
			If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
				Query += " (select Top 1 name from master1 where code in "
				Query += " (select Top 1 v84 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode "
				Query += " )) as saleman1,"
				Query += " (select Top 1 name from master1 where code in "
				Query += " (select Top 1 v85 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode "
				Query += " )) as saleman2,"
				Query += " (select Top 1 name from master1 where code in"
				Query += " (select Top 1 v86 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode "
				Query += " )) as saleman3,"
			End If
		End If
		' For each order reference, mordqty sums this line's own method=1 rows, mclrqty sums the
		' reference's method=2 rows and mpenqty sums every row of the reference. Example: an order
		' of 10 with clearing rows totalling -4 gives mordqty 10, mclrqty -4 and mpenqty 6. The
		' row code shows the cleared figure negated, as 4. The same pattern repeats for AltQty and
		' SubQty.
		Query += " (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as mpenqty,"
		Query += " (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as mclrqty,"
		Query += "  sum(mainqty)  as mordqty,"
		Query += " (select sum(AltQty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as apenqty,"
		Query += " (select sum(AltQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as aclrqty,"
		Query += " sum(AltQty)  as aordqty,"
		Query += " (select sum(SubQty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as spenqty,"
		Query += " (select sum(SubQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as sclrqty,"
		Query += " sum(SubQty) as sordqty,"
		' Unit names are looked up through the item's own master1 record. Columns v1, v4 and v8
		' hold the codes behind munit, aunit and sunit, and each code is resolved to a name among
		' master type 8 rows.
		Query += " (select Top 1 name from master1 as m where m.code in (select Top 1 v1 from master1 as m where m.code=VchItemRef.itemcode and m.mastertype=6) and m.mastertype=8) as munit,"
		Query += " (select Top 1 name from master1 as m where m.code in (select Top 1 v4 from master1 as m where m.code=VchItemRef.itemcode and m.mastertype=6) and m.mastertype=8)as aunit,"
		Query += " (select Top 1 name from master1 as m where m.code in (select Top 1 v8 from master1 as m where m.code=VchItemRef.itemcode and m.mastertype=6) and m.mastertype=8)as sunit"
		' Only vchtype 13 lines are read. The rectype clause then picks 18, 21 or both from
		' ReportFilters(21), the same choice that drives the Type column.
		Query += " from VchItemRef  where vchtype=13 " & tmpposted
		If ReportFilters(21) = "Both" Then
			Query += " and rectype in (18,21) "
		ElseIf ReportFilters(21) = "Fixed Order" Then
			Query += " and rectype in (18) "
		Else
			Query += " and rectype in (21) "
		End If
		' method=1 keeps only the order lines themselves. Clearing rows with method=2 are reached
		' only through the subqueries above and the later adjustment query.
		Query += " and method=1"
		' Both dates pass through funcDateToString and are joined into the text without quotes.
		' The helper's output must therefore already be a literal that the database accepts.
		Query += " and dated >= " & funcDateToString(ReportFilters(13), 0, False) & "  and dated <= " & funcDateToString(ReportFilters(14), 0, False) & " "
		' For a named series, the line's voucher must belong to that series in tran1; --All
		' Series-- adds no condition.
		If ReportFilters(12) = "--All Series--" Then
			Query += ""
		Else
			Query += " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(12), MasterConfig.eMasterType.SeriesName) & ")  "
		End If
		' Item scope filters itemcode: by group, single item, the selected list or a category. ALL
		' adds nothing.
		If ReportFilters(3) = "ALL" Then
			Query += ""
		ElseIf ReportFilters(3) = "GROUP" Then
			' The group helper's output is followed directly by -1 inside IN(...), so the list
			' always ends with -1 and is never empty.
			Query += " and  itemcode in (select code from master1 where parentgrp in (" & funcMasGrp(ReportFilters(4)) & "-1))"
		ElseIf ReportFilters(3) = "ONE" Then
			Query += " and itemcode = " & MasterData.MasterName2Code(ReportFilters(5), MasterConfig.eMasterType.Item, 0) & ""
		ElseIf ReportFilters(3) = "SELECTED" Then
			' SELECTED uses the code lists kept in AppGlobals.TempSelectedItem,
			' TempSelectedAccount and TempSelectedMC. They must already hold text that is valid
			' inside IN(...) when the report runs.
			Query += " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
		ElseIf ReportFilters(3) = "CATEGORY" Then
			Query += " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), MasterConfig.eMasterType.Category, 0) & "))"
		End If
		' Account scope filters partycode. The CATEGORY option looks up its category under the
		' Customers master type, not Account.
		If ReportFilters(0) = "ALL" Then
			Query += ""
		ElseIf ReportFilters(0) = "GROUP" Then
			Query += " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & funcAccGrp(ReportFilters(1), False) & "-1))"
		ElseIf ReportFilters(0) = "ONE" Then
			Query += " and partycode = " & MasterData.MasterName2Code(ReportFilters(2), MasterConfig.eMasterType.Account, 0) & " "
		ElseIf ReportFilters(0) = "SELECTED" Then
			Query += " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
		ElseIf ReportFilters(0) = "CATEGORY" Then
			Query += " and partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), MasterConfig.eMasterType.Customers, 0) & "))"
		End If
		' Bin filters apply only when bins are enabled, while the bin header label above is set
		' either way. Here the single-bin option is matched as ONE, whereas the header code labels
		' any value other than ALL and Under MC as a bin name.
		If objInvConfig.EnableBin = True Then
			If ReportFilters(9) = "ALL" Then
				Query += ""
			ElseIf ReportFilters(9) = "Under MC" Then
				Query += " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), MasterConfig.eMasterType.MCName, 0) & " "
			ElseIf ReportFilters(9) = "ONE" Then
				Query += " and Bincode = " & MasterData.MasterName2Code(ReportFilters(11), MasterConfig.eMasterType.Bin, 0) & " "
			End If
		End If
		' MC scope filters mccode. GROUP looks for master type 11 codes under the groups from
		' funcMCGrp, again closed with -1.
		If ReportFilters(6) = "ALL" Then
			Query += ""
		ElseIf ReportFilters(6) = "GROUP" Then
			Query += " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & funcMCGrp(ReportFilters(7)) & "-1))"
		ElseIf ReportFilters(6) = "ONE" Then
			Query += " and mccode = " & MasterData.MasterName2Code(ReportFilters(8), MasterConfig.eMasterType.MCName, 0) & " "
		ElseIf ReportFilters(6) = "SELECTED" Then
			Query += " and mccode in (" & AppGlobals.TempSelectedMC & ")"
		End If
		' Ordering by date, then voucher number, then voucher code keeps all lines of one voucher
		' next to each other. The TempVchCode check depends on this to blank repeated voucher
		' fields.
		Query += " group by refcode,vchcode,vchno,vchtype,partycode,rectype,ItemSrNo,itemcode,mccode,bincode,dated,refno,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12,PostApprovalStatus order by dated,vchno,vchcode"
		Dim rstSJO As New Recordset
		Dim rstTemp As New Recordset
		' The main recordset is read forward with EOF and MoveNext. Its RecordCount drives the
		' progress bar.
		rstSJO = QueryExecutor.RunSqlQueryReturn(Query, 1)
		ReportRowCounter = 1
		' Repainting is suspended while rows are added; EndUpdate follows the footer totals after
		' the loop.
		MastList.BeginUpdate()
		Do While rstSJO.EOF = False
			' reportAbort is checked before every row. If it is already True when the loop starts,
			' the loop stops at the first row, so it must be cleared before this method runs; L6
			' sets it back to True.
			If AppGlobals.reportAbort Then GoTo L6
			' Progress is the row number over the total times 100. With 50 rows, the first row
			' sets 2 and the last sets 100. The counter starts at 1 and is bumped after the
			' assignment, so 100 is reached only on the final row.
			PrgressBar.Value = (ReportRowCounter / rstSJO.RecordCount) * 100
			ReportRowCounter = ReportRowCounter + 1
			' The narration and optional field lookups run when Vchcode differs from tmpTds1.
			' Their results stay in test123, test1234 and Op1 to Op20 for the slot writes further
			' down.
			If Not tmpTds1 = rstSJO.Fields("Vchcode").Value Then
				test123 = ""
				test1234 = ""
				' Narration is read from tran1 for the row's voucher. If tran1 has no row for it,
				' both narrations stay blank.
				If ReportFilters(26) = "Y" Then
					ResultString = "select narration1,narration2 from tran1 where Vchcode = " & rstSJO.Fields("Vchcode").Value & ""
					RcRs = QueryExecutor.RunSqlQueryReturn(ResultString, 1)
					If RcRs.RecordCount > 0 Then
						test123 = RcRs.Fields("narration1").Value
						test1234 = RcRs.Fields("narration2").Value
					End If
				End If
				' The series configuration is reloaded from the voucher's own series, so each
				' voucher's optional fields are decoded with that series' field types. If tran1
				' has no row, TempVchseries keeps the previous voucher's series, which is 0 before
				' any has been read.
				If ReportFilters(25) = "Y" Then
					ResultString2 = "select * from Tran1 Where Vchcode = " & rstSJO.Fields("Vchcode").Value & ""
					rstTemp = QueryExecutor.RunSqlQueryReturn(ResultString2, 1)
					If rstTemp.RecordCount > 0 Then
						TempVchseries = rstTemp.Fields("seriescode").Value
					End If
					objVoucherSeriesConfig = myAcConfig.LoadVoucherSeriesConfig(TempVchseries, "OptionalWindow", 0)
					' All twenty values are blanked first. A voucher with no VchOtherInfo row then
					' shows empty optional fields instead of another voucher's.
					Op1 = ""
					Op2 = ""
					Op3 = ""
					Op4 = ""
					Op5 = ""
					Op6 = ""
					Op7 = ""
					Op8 = ""
					Op9 = ""
					Op10 = ""
					Op11 = ""
					Op12 = ""
					Op13 = ""
					Op14 = ""
					Op15 = ""
					Op16 = ""
					Op17 = ""
					Op18 = ""
					Op19 = ""
					Op20 = ""
					Op1 = ""
					Op2 = ""
					Op3 = ""
					Op4 = ""
					Op5 = ""
					Op6 = ""
					Op7 = ""
					Op8 = ""
					Op9 = ""
					Op10 = ""
					Op11 = ""

					' VchOtherInfo holds the raw optional field values for the voucher in columns
					' Op1 to Op20.
					ResultString2 = "select * from VchOtherInfo Where Vchcode = " & rstSJO.Fields("Vchcode").Value & ""
					rstTemp = QueryExecutor.RunSqlQueryReturn(ResultString2, 1)
					If rstTemp.RecordCount > 0 Then
						' Every slot is decoded the same way. When the field's Type is 1 and
						' MaintainDatabase is True, every # and @ is removed and MasterCode2Name
						' maps the rest to a name, so #123@ is looked up as 123. Any other type,
						' or Type 1 with MaintainDatabase False, is shown exactly as stored.
						If objVoucherSeriesConfig.udtMasterOptionalFld(0).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(0).MaintainDatabase = False Then
								Op1 = rstTemp.Fields("Op1").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(0).MaintainDatabase = True Then
								Op1 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op1").Value, "#", ""), "@", ""))
							End If
						Else
							Op1 = rstTemp.Fields("Op1").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(1).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(1).MaintainDatabase = False Then
								Op2 = rstTemp.Fields("Op2").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(1).MaintainDatabase = True Then
								Op2 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op2").Value, "#", ""), "@", ""))
							End If
						Else
							Op2 = rstTemp.Fields("Op2").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(2).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(2).MaintainDatabase = False Then
								Op3 = rstTemp.Fields("Op3").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(2).MaintainDatabase = True Then
								Op3 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op3").Value, "#", ""), "@", ""))
							End If
						Else
							Op3 = rstTemp.Fields("Op3").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(3).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(3).MaintainDatabase = False Then
								Op4 = rstTemp.Fields("Op4").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(3).MaintainDatabase = True Then
								Op4 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op4").Value, "#", ""), "@", ""))
							End If
						Else
							Op4 = rstTemp.Fields("Op4").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(4).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(4).MaintainDatabase = False Then
								Op5 = rstTemp.Fields("Op5").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(4).MaintainDatabase = True Then
								Op5 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op5").Value, "#", ""), "@", ""))
							End If
						Else
							Op5 = rstTemp.Fields("Op5").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(5).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(5).MaintainDatabase = False Then
								Op6 = rstTemp.Fields("Op6").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(5).MaintainDatabase = True Then
								Op6 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op6").Value, "#", ""), "@", ""))
							End If
						Else
							Op6 = rstTemp.Fields("Op6").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(6).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(6).MaintainDatabase = False Then
								Op7 = rstTemp.Fields("Op7").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(6).MaintainDatabase = True Then
								Op7 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op7").Value, "#", ""), "@", ""))
							End If
						Else
							Op7 = rstTemp.Fields("Op7").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(7).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(7).MaintainDatabase = False Then
								Op8 = rstTemp.Fields("Op8").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(7).MaintainDatabase = True Then
								Op8 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op8").Value, "#", ""), "@", ""))
							End If
						Else
							Op8 = rstTemp.Fields("Op8").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(8).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(8).MaintainDatabase = False Then
								Op9 = rstTemp.Fields("Op9").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(8).MaintainDatabase = True Then
								Op9 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op9").Value, "#", ""), "@", ""))
							End If
						Else
							Op9 = rstTemp.Fields("Op9").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(9).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(9).MaintainDatabase = False Then
								Op10 = rstTemp.Fields("Op10").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(9).MaintainDatabase = True Then
								Op10 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op10").Value, "#", ""), "@", ""))
							End If
						Else
							Op10 = rstTemp.Fields("Op10").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(10).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(10).MaintainDatabase = False Then
								Op11 = rstTemp.Fields("Op11").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(10).MaintainDatabase = True Then
								Op11 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op11").Value, "#", ""), "@", ""))
							End If
						Else
							Op11 = rstTemp.Fields("Op11").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(11).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(11).MaintainDatabase = False Then
								Op12 = rstTemp.Fields("Op12").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(11).MaintainDatabase = True Then
								Op12 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op12").Value, "#", ""), "@", ""))
							End If
						Else
							Op12 = rstTemp.Fields("Op12").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(12).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(12).MaintainDatabase = False Then
								Op13 = rstTemp.Fields("Op13").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(12).MaintainDatabase = True Then
								Op13 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op13").Value, "#", ""), "@", ""))
							End If
						Else
							Op13 = rstTemp.Fields("Op13").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(13).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(13).MaintainDatabase = False Then
								Op14 = rstTemp.Fields("Op14").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(13).MaintainDatabase = True Then
								Op14 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op14").Value, "#", ""), "@", ""))
							End If
						Else
							Op14 = rstTemp.Fields("Op14").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(14).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(14).MaintainDatabase = False Then
								Op15 = rstTemp.Fields("Op15").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(14).MaintainDatabase = True Then
								Op15 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op15").Value, "#", ""), "@", ""))
							End If
						Else
							Op15 = rstTemp.Fields("Op15").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(15).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(15).MaintainDatabase = False Then
								Op16 = rstTemp.Fields("Op16").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(15).MaintainDatabase = True Then
								Op16 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op16").Value, "#", ""), "@", ""))
							End If
						Else
							Op16 = rstTemp.Fields("Op16").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(16).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(16).MaintainDatabase = False Then
								Op17 = rstTemp.Fields("Op17").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(16).MaintainDatabase = True Then
								Op17 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op17").Value, "#", ""), "@", ""))
							End If
						Else
							Op17 = rstTemp.Fields("Op17").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(17).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(17).MaintainDatabase = False Then
								Op18 = rstTemp.Fields("Op18").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(17).MaintainDatabase = True Then
								Op18 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op18").Value, "#", ""), "@", ""))
							End If
						Else
							Op18 = rstTemp.Fields("Op18").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(18).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(18).MaintainDatabase = False Then
								Op19 = rstTemp.Fields("Op19").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(18).MaintainDatabase = True Then
								Op19 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op19").Value, "#", ""), "@", ""))
							End If
						Else
							Op19 = rstTemp.Fields("Op19").Value
						End If
						If objVoucherSeriesConfig.udtMasterOptionalFld(19).Type = 1 Then
							If objVoucherSeriesConfig.udtMasterOptionalFld(19).MaintainDatabase = False Then
								Op20 = rstTemp.Fields("Op20").Value
							ElseIf objVoucherSeriesConfig.udtMasterOptionalFld(19).MaintainDatabase = True Then
								Op20 = MasterData.MasterCode2Name(Replace(Replace(rstTemp.Fields("Op20").Value, "#", ""), "@", ""))
							End If
						Else
							Op20 = rstTemp.Fields("Op20").Value
						End If
					End If
				End If
			Else
			End If
			' Slots 0 to 60 are blanked for each recordset row. Some branches advance the slot
			' index without writing, and they rely on those slots being empty.
			Render_Data(0) = ""
			Render_Data(1) = ""
			Render_Data(2) = ""
			Render_Data(3) = ""
			Render_Data(4) = ""
			Render_Data(5) = ""
			Render_Data(6) = ""
			Render_Data(7) = ""
			Render_Data(8) = ""
			Render_Data(9) = ""
			Render_Data(10) = ""
			Render_Data(11) = ""
			Render_Data(12) = ""
			Render_Data(13) = ""
			Render_Data(14) = ""
			Render_Data(15) = ""
			Render_Data(16) = ""
			Render_Data(17) = ""
			Render_Data(18) = ""
			Render_Data(19) = ""
			Render_Data(20) = ""
			Render_Data(21) = ""
			Render_Data(22) = ""
			Render_Data(23) = ""
			Render_Data(24) = ""
			Render_Data(25) = ""
			Render_Data(26) = ""
			Render_Data(27) = ""
			Render_Data(28) = ""
			Render_Data(29) = ""
			Render_Data(30) = ""
			Render_Data(31) = ""
			Render_Data(32) = ""
			Render_Data(33) = ""
			Render_Data(34) = ""
			Render_Data(35) = ""
			Render_Data(36) = ""
			Render_Data(37) = ""
			Render_Data(38) = ""
			Render_Data(39) = ""
			Render_Data(40) = ""
			Render_Data(41) = ""
			Render_Data(42) = ""
			Render_Data(43) = ""
			Render_Data(44) = ""
			Render_Data(45) = ""
			Render_Data(46) = ""
			Render_Data(47) = ""
			Render_Data(48) = ""
			Render_Data(49) = ""
			Render_Data(50) = ""
			Render_Data(51) = ""
			Render_Data(52) = ""
			Render_Data(53) = ""
			Render_Data(54) = ""
			Render_Data(55) = ""
			Render_Data(56) = ""
			Render_Data(57) = ""
			Render_Data(58) = ""
			Render_Data(59) = ""
			Render_Data(60) = ""
			' Kch1 is the slot cursor for the order row. Each column written or skipped advances
			' it by one, so its value at any point is the index of the column being filled.
			Dim Kch1 As Integer = 0
			tmpPrice = 0
			' Names, units, the nine quantities, amount, price and Para1 to Para5 are reset so
			' that a null field shows blank or zero.
			tmpPartynm = "" : tmpitemnm = "" : tmpmunit = ""
			tmpmordqty = 0 : tmpaordqty = 0 : tmpsordqty = 0
			tmpmclrqty = 0 : tmpaclrqty = 0 : tmpsclrqty = 0
			tmpmpenqty = 0 : tmpapenqty = 0 : tmpspenqty = 0
			tmpAmount = 0
			tmpPara1 = "" : tmpPara2 = "" : tmpPara3 = "" : tmpPara4 = "" : tmpPara5 = ""
			tmpaunit = "" : tmpsunit = ""

			' Each field is read only when it is not DBNull; a null name or unit keeps the blank
			' from the reset.
			If Not IsDBNull(rstSJO.Fields("partyname").Value) Then tmpPartynm = rstSJO.Fields("partyname").Value
			If Not IsDBNull(rstSJO.Fields("itemname").Value) Then tmpitemnm = rstSJO.Fields("itemname").Value
			If Not IsDBNull(rstSJO.Fields("munit").Value) Then tmpmunit = rstSJO.Fields("munit").Value
			If Not IsDBNull(rstSJO.Fields("aunit").Value) Then tmpaunit = rstSJO.Fields("aunit").Value
			If Not IsDBNull(rstSJO.Fields("sunit").Value) Then tmpsunit = rstSJO.Fields("sunit").Value

			' Quantities pass through funcFormat with the currency decimal setting and are stored
			' as Double. A null sum, such as mclrqty when the reference has no method=2 rows,
			' stays 0.
			If Not IsDBNull(rstSJO.Fields("mordqty").Value) Then tmpmordqty = funcFormat(rstSJO.Fields("mordqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)
			If Not IsDBNull(rstSJO.Fields("mclrqty").Value) Then tmpmclrqty = funcFormat(rstSJO.Fields("mclrqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)
			If Not IsDBNull(rstSJO.Fields("mpenqty").Value) Then tmpmpenqty = funcFormat(rstSJO.Fields("mpenqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)

			If Not IsDBNull(rstSJO.Fields("aordqty").Value) Then tmpaordqty = funcFormat(rstSJO.Fields("aordqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)
			If Not IsDBNull(rstSJO.Fields("aclrqty").Value) Then tmpaclrqty = funcFormat(rstSJO.Fields("aclrqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)
			If Not IsDBNull(rstSJO.Fields("apenqty").Value) Then tmpapenqty = funcFormat(rstSJO.Fields("apenqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)

			If Not IsDBNull(rstSJO.Fields("sordqty").Value) Then tmpsordqty = funcFormat(rstSJO.Fields("sordqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)
			If Not IsDBNull(rstSJO.Fields("sclrqty").Value) Then tmpsclrqty = funcFormat(rstSJO.Fields("sclrqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)
			If Not IsDBNull(rstSJO.Fields("spenqty").Value) Then tmpspenqty = funcFormat(rstSJO.Fields("spenqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)

			If Not IsDBNull(rstSJO.Fields("amt").Value) Then tmpAmount = funcFormat(rstSJO.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
			' tmprefcode is kept for the adjustment query, which fetches the clearing rows of this
			' same order reference.
			tmprefcode = rstSJO.Fields("refcode").Value
			' Main unit price is the line amount over the ordered main quantity: an amount of 1500
			' for 12 units gives 125. The alternate and sub blocks divide by their own ordered
			' quantities instead.
			tmpPrice = funcFormat(tmpAmount / tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
			' Parameter codes are turned into names for display; the row tag still carries the raw
			' codes for Para1 to Para5.
			If Not IsDBNull(rstSJO.Fields("Para1").Value) Then tmpPara1 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para1").Value)
			If Not IsDBNull(rstSJO.Fields("Para2").Value) Then tmpPara2 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para2").Value)
			If Not IsDBNull(rstSJO.Fields("Para3").Value) Then tmpPara3 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para3").Value)
			If Not IsDBNull(rstSJO.Fields("Para4").Value) Then tmpPara4 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para4").Value)
			If Not IsDBNull(rstSJO.Fields("Para5").Value) Then tmpPara5 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para5").Value)
			If Not IsDBNull(rstSJO.Fields("Para6").Value) Then tmpPara6 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para6").Value)
			If Not IsDBNull(rstSJO.Fields("Para7").Value) Then tmpPara7 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para7").Value)
			If Not IsDBNull(rstSJO.Fields("Para8").Value) Then tmpPara8 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para8").Value)
			If Not IsDBNull(rstSJO.Fields("Para9").Value) Then tmpPara9 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para9").Value)
			If Not IsDBNull(rstSJO.Fields("Para10").Value) Then tmpPara10 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para10").Value)
			If Not IsDBNull(rstSJO.Fields("Para11").Value) Then tmpPara11 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para11").Value)
			If Not IsDBNull(rstSJO.Fields("Para12").Value) Then tmpPara12 = MasterData.MasterParameterCode2Name(rstSJO.Fields("Para12").Value)

			' ReportFilters(20) = Y shows only lines with something pending; the Else branch shows
			' every line. Both branches build the slot layout separately, so each must be kept in
			' step with the columns.
			If ReportFilters(20) = "Y" Then
				' A line is kept when any of its three pending quantities is nonzero, negative
				' values included. A skipped line does not set TempVchCode. If it was the first
				' line of its voucher, the next shown line of that voucher still prints the date,
				' number and party.
				If tmpmpenqty <> 0 Or tmpapenqty <> 0 Or tmpspenqty <> 0 Then
					' Slot 0 gets an asterisk for an unapproved line. The slot is used up whether
					' or not the mark is written.
					If ReportFilters(24) = "Y" Then
						If rstSJO.Fields("PostApprovalStatus").Value = 0 Then
							Render_Data(Kch1) = "*"
						End If
						Kch1 = Kch1 + 1
					End If
					' Only the first line of each voucher shows its date, number, type and party.
					' Later lines of the same voucher write blanks into the same slots, so the
					' column positions do not shift.
					If Not TempVchCode = rstSJO.Fields("vchcode").Value Then
						' With the English company date type the date goes through funcFullDate;
						' otherwise it is formatted as day-month-year with dashes.
						If AppGlobals.Comp_CompanyDateType = CompDateEnglish Then
							Render_Data(Kch1) = funcFullDate(rstSJO.Fields("dated").Value)
						Else
							Render_Data(Kch1) = Format(rstSJO.Fields("dated").Value, "dd-MM-yyyy")
						End If
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Trim(rstSJO.Fields("vchno").Value)
						Kch1 = Kch1 + 1
						' When both order types are shown, rectype 18 is labelled Fixed and any
						' other rectype Open.
						If ReportFilters(21) = "Both" Then
							If rstSJO.Fields("rectype").Value = 18 Then
								Render_Data(Kch1) = "Fixed"
								Kch1 = Kch1 + 1
							Else
								Render_Data(Kch1) = "Open"
								Kch1 = Kch1 + 1
							End If
						End If
						Render_Data(Kch1) = tmpPartynm
						Kch1 = Kch1 + 1
					Else
						Render_Data(Kch1) = ""
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = ""
						Kch1 = Kch1 + 1
						If ReportFilters(21) = "Both" Then
							If rstSJO.Fields("rectype").Value = 18 Then
								Render_Data(Kch1) = ""
								Kch1 = Kch1 + 1
							Else
								Render_Data(Kch1) = ""
								Kch1 = Kch1 + 1
							End If
						End If
						Render_Data(Kch1) = ""
						Kch1 = Kch1 + 1
					End If
					' Updated after the comparison, so the next line of the same voucher counts as
					' a repeat.
					TempVchCode = rstSJO.Fields("vchcode").Value
					Render_Data(Kch1) = tmpitemnm
					Kch1 = Kch1 + 1
					' A null salesman name leaves the slot blank, but the cursor still advances so
					' later columns stay aligned.
					If ReportFilters(23) = "Y" Then
						If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
							If Not IsDBNull(rstSJO.Fields("saleman1").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman1").Value
							Kch1 = Kch1 + 1
						End If
						If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
							If Not IsDBNull(rstSJO.Fields("saleman1").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman1").Value
							Kch1 = Kch1 + 1
							If Not IsDBNull(rstSJO.Fields("saleman2").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman2").Value
							Kch1 = Kch1 + 1
						End If
						If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
							If Not IsDBNull(rstSJO.Fields("saleman1").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman1").Value
							Kch1 = Kch1 + 1
							If Not IsDBNull(rstSJO.Fields("saleman2").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman2").Value
							Kch1 = Kch1 + 1
							If Not IsDBNull(rstSJO.Fields("saleman3").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman3").Value
							Kch1 = Kch1 + 1
						End If
					End If
					If ReportFilters(22) = "Y" Then
						If Par1 = True Then
							Render_Data(Kch1) = tmpPara1
							Kch1 = Kch1 + 1
						End If
						If Par2 = True Then
							Render_Data(Kch1) = tmpPara2
							Kch1 = Kch1 + 1
						End If
						If Par3 = True Then
							Render_Data(Kch1) = tmpPara3
							Kch1 = Kch1 + 1
						End If
						If Par4 = True Then
							Render_Data(Kch1) = tmpPara4
							Kch1 = Kch1 + 1
						End If
						If Par5 = True Then
							Render_Data(Kch1) = tmpPara5
							Kch1 = Kch1 + 1
						End If
					End If
					' Each unit block writes the unit name, then the ordered, cleared and pending
					' quantities, then price and amount if enabled. Each number is also added to
					' the footer total at the same slot index.
					If ReportFilters(17) = "Main" Then
						Render_Data(Kch1) = tmpmunit
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						' Throw_Total_Footer is indexed by the same slot number as the column. A
						' blank entry is first set to 0 so the addition works, and the running
						' total is then reformatted; an entry of 10 plus an ordered quantity of 5
						' becomes 15.
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpmclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						' A negative pending quantity is shown as zero with the inventory quantity
						' decimals and is not added to the pending total. The slot is still
						' advanced, so later columns stay aligned.
						If tmpmpenqty < 0 Then
							Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
						Else
							Render_Data(Kch1) = funcFormat(tmpmpenqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmpenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						End If
						Kch1 = Kch1 + 1
						' The price slot is summed into the footer like the other numbers, so its
						' footer total is the sum of the line prices.
						If ReportFilters(18) = "Y" Then
							Render_Data(Kch1) = funcFormat(tmpPrice, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpPrice, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
							Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
						End If
					ElseIf ReportFilters(17) = "Alternate" Then
						Render_Data(Kch1) = tmpaunit
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpaclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpaclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						If tmpapenqty < 0 Then
							Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
						Else
							Render_Data(Kch1) = funcFormat(tmpapenqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpapenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						End If
						Kch1 = Kch1 + 1
						If ReportFilters(18) = "Y" Then
							' Alternate price divides the line amount by the ordered alternate
							' quantity: an amount of 1500 over 30 alternate units gives 50.
							Render_Data(Kch1) = funcFormat(tmpAmount / tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount / tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
							Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
						End If
					ElseIf ReportFilters(17) = "Sub" Then
						Render_Data(Kch1) = tmpsunit
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpsclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpsclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						If tmpspenqty < 0 Then
							Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
						Else
							Render_Data(Kch1) = funcFormat(tmpspenqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpspenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						End If
						Kch1 = Kch1 + 1
						If ReportFilters(18) = "Y" Then
							Render_Data(Kch1) = funcFormat(tmpAmount / tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount / tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
							Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
						End If
					ElseIf ReportFilters(17) = "All" Then
						' All writes the main, alternate and sub blocks back to back, in the same
						' order as the All columns were added.
						Render_Data(Kch1) = tmpmunit
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpmclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						If tmpmpenqty < 0 Then
							Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
						Else
							Render_Data(Kch1) = funcFormat(tmpmpenqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmpenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						End If
						Kch1 = Kch1 + 1
						If ReportFilters(18) = "Y" Then
							Render_Data(Kch1) = funcFormat(tmpPrice, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpPrice, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
							Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
						End If

						Render_Data(Kch1) = tmpaunit
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpaclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpaclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						If tmpapenqty < 0 Then
							Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
						Else
							Render_Data(Kch1) = funcFormat(tmpapenqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpapenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						End If
						Kch1 = Kch1 + 1
						If ReportFilters(18) = "Y" Then
							Render_Data(Kch1) = funcFormat(tmpAmount / tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount / tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
							Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
						End If

						Render_Data(Kch1) = tmpsunit
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpsclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpsclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						If tmpspenqty < 0 Then
							Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
						Else
							Render_Data(Kch1) = funcFormat(tmpspenqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpspenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						End If
						Kch1 = Kch1 + 1
						If ReportFilters(18) = "Y" Then
							Render_Data(Kch1) = funcFormat(tmpAmount / tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount / tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
							Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
							Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
							Kch1 = Kch1 + 1
						End If
					End If
					' Five slots are skipped so that the optional fields and narration land after
					' the adjustment columns. Those slots stay blank from the reset, because
					' adjustment data appears only on its own rows.
					If ReportFilters(19) = "Y" Then
						Kch1 = Kch1 + 1
						Kch1 = Kch1 + 1
						Kch1 = Kch1 + 1
						Kch1 = Kch1 + 1
						Kch1 = Kch1 + 1
					End If
					' All twenty Op values are written in order. Each holds what the lookup
					' produced for this voucher, or blank.
					If ReportFilters(25) = "Y" Then
						Render_Data(Kch1) = Op1
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op2
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op3
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op4
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op5
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op6
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op7
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op8
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op9
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op10
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op11
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op12
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op13
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op14
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op15
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op16
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op17
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op18
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op19
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = Op20
						Kch1 = Kch1 + 1
					End If
					' Narration fills the last two slots, matching the last two columns added.
					If ReportFilters(26) = "Y" Then
						Render_Data(Kch1) = test123
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = test1234
						Kch1 = Kch1 + 1
					End If
					' ChangeColor gets Render_Data before the ListViewItem is built from it, so
					' anything it places in the array reaches this row.
					Call ChangeColor(MastList, Render_Data, rstSJO.Fields("Vchcode").Value, 1, 1, 1, rstSJO.Fields("PartyCode").Value)
					Dim Itm As New ListViewItem(Render_Data)
					' The tag is one semicolon-separated record. It holds a fixed leading word,
					' then the party, item, MC and bin names and the voucher code. Next come the
					' date range, the party name column choice, the unit mode and the price flag.
					' It ends with the raw codes of Para1 to Para5, rectype and a trailing
					' semicolon. Any reader that splits it by position depends on this order.
					Itm.Tag = "PurcOrderParadet;" & MasterData.MasterCode2Name(rstSJO.Fields("partycode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("itemcode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("bincode").Value) & ";" & rstSJO.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";" & rstSJO.Fields("para1").Value & ";" & rstSJO.Fields("para2").Value & ";" & rstSJO.Fields("para3").Value & ";" & rstSJO.Fields("para4").Value & ";" & rstSJO.Fields("para5").Value & ";" & rstSJO.Fields("rectype").Value & ";"
					' Unapproved lines are drawn in maroon only when unapproved vouchers are
					' included, matching the asterisk in slot 0.
					If ReportFilters(24) = "Y" And rstSJO.Fields("PostApprovalStatus").Value = 0 Then
						Itm.ForeColor = Color.Maroon
					End If
					MastList.Items.Add(Itm)
					' When adjustments are shown, each clearing voucher of this order reference
					' gets its own row directly below the order line. That row carries only
					' adjustment data.
					If ReportFilters(19) = "Y" Then
						Dim ResultString1 As String = ""
						ResultString1 = "    select refcode,vchcode,vchno,vchtype,partycode,itemcode,sum(amount) as amt,sum(mainqty) as mclrqty,"
						ResultString1 += " mccode,bincode,dated"
						' Clearing rows are grouped per clearing voucher. Several lines of one
						' voucher that clear this order appear as a single row with summed
						' quantity and amount.
						ResultString1 += " from VchItemRef where refcode=" & tmprefcode & " and method=2 "
						ResultString1 += " group by refcode,vchcode,vchno,vchtype,partycode,itemcode,mccode,bincode,dated" & " order by dated,vchno,vchcode"
						Dim rstSJOdetAdj As New Recordset
						rstSJOdetAdj = QueryExecutor.RunSqlQueryReturn(ResultString1, 1)
						Do While rstSJOdetAdj.EOF = False
							' An abort inside this loop leaves the current order line without its
							' remaining adjustment rows and skips the footer total step.
							If AppGlobals.reportAbort Then GoTo L6
							Render_Data(0) = ""
							Render_Data(1) = ""
							Render_Data(2) = ""
							Render_Data(3) = ""
							Render_Data(4) = ""
							Render_Data(5) = ""
							Render_Data(6) = ""
							Render_Data(7) = ""
							Render_Data(8) = ""
							Render_Data(9) = ""
							Render_Data(10) = ""
							Render_Data(11) = ""
							Render_Data(12) = ""
							Render_Data(13) = ""
							Render_Data(14) = ""
							Render_Data(15) = ""
							Render_Data(16) = ""
							Render_Data(17) = ""
							Render_Data(18) = ""
							Render_Data(19) = ""
							Render_Data(20) = ""
							Render_Data(21) = ""
							Render_Data(22) = ""
							Render_Data(23) = ""
							Render_Data(24) = ""
							Render_Data(25) = ""
							Render_Data(26) = ""
							Render_Data(27) = ""
							Render_Data(28) = ""
							Render_Data(29) = ""
							Render_Data(30) = ""
							Render_Data(31) = ""
							Render_Data(32) = ""
							Render_Data(33) = ""
							Render_Data(34) = ""
							Render_Data(35) = ""
							Render_Data(36) = ""
							Render_Data(37) = ""
							Render_Data(38) = ""
							Render_Data(39) = ""
							Render_Data(40) = ""
							Render_Data(41) = ""
							Render_Data(42) = ""
							Render_Data(43) = ""
							Render_Data(44) = ""
							Render_Data(45) = ""
							Render_Data(46) = ""
							Render_Data(47) = ""
							Render_Data(48) = ""
							Render_Data(49) = ""
							Render_Data(50) = ""
							Render_Data(51) = ""
							Render_Data(52) = ""
							Render_Data(53) = ""
							Render_Data(54) = ""
							Render_Data(55) = ""
							Render_Data(56) = ""
							Render_Data(57) = ""
							Render_Data(58) = ""
							Render_Data(59) = ""
							Render_Data(60) = ""
							' Kh1 restarts at 0 and walks the same slot layout as the order row,
							' writing blanks until it reaches the adjustment columns.
							Dim Kh1 As Integer = 0
							Dim tmpDated As String = ""
							Dim tmpVchno As String = ""
							Dim tmpVchtypeAdj As String = ""
							Dim tmpmclrqtyAdj, tmpAmountAdj As Double
							tmpmclrqtyAdj = 0
							tmpAmountAdj = 0
							' The date is taken as its default string form, not through the order
							' row's date formatting.
							If Not IsDBNull(rstSJOdetAdj.Fields("dated").Value) Then tmpDated = rstSJOdetAdj.Fields("dated").Value
							If Not IsDBNull(rstSJOdetAdj.Fields("vchno").Value) Then tmpVchno = rstSJOdetAdj.Fields("vchno").Value
							If Not IsDBNull(rstSJOdetAdj.Fields("vchtype").Value) Then tmpVchtypeAdj = rstSJOdetAdj.Fields("vchtype").Value
							If Not IsDBNull(rstSJOdetAdj.Fields("mclrqty").Value) Then tmpmclrqtyAdj = funcFormat(rstSJOdetAdj.Fields("mclrqty").Value, 2)
							' In the pending-only view, the adjustment amount is derived from the
							' order line: line amount over ordered main quantity, times the
							' cleared quantity. With amount 1000, ordered 10 and a cleared sum of
							' -4, this gives -400, shown negated as 400. The all-lines view uses
							' the clearing rows' own summed amount instead.
							If Not IsDBNull(rstSJOdetAdj.Fields("amt").Value) Then tmpAmountAdj = tmpAmount / tmpmordqty * tmpmclrqtyAdj
							' These blank writes follow the same filter tests as the order row's
							' leading columns, so the adjustment values fall under the adjustment
							' headers.
							If ReportFilters(24) = "Y" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							If ReportFilters(21) = "Both" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							If ReportFilters(23) = "Y" Then
								If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
								If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
								If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
							End If
							If ReportFilters(22) = "Y" Then
								If Par1 = True Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
								If Par2 = True Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
								If Par3 = True Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
								If Par4 = True Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
								If Par5 = True Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
							End If
							' The unit blocks are blanked with four slots each, plus two when
							' price is shown; All blanks three such blocks.
							If ReportFilters(17) = "Main" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								If ReportFilters(18) = "Y" Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
							ElseIf ReportFilters(17) = "Alternate" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								If ReportFilters(18) = "Y" Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
							ElseIf ReportFilters(17) = "Sub" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								If ReportFilters(18) = "Y" Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
							ElseIf ReportFilters(17) = "All" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								If ReportFilters(18) = "Y" Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								If ReportFilters(18) = "Y" Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								If ReportFilters(18) = "Y" Then
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
									Render_Data(Kh1) = ""
									Kh1 = Kh1 + 1
								End If
							End If
							' The adjustment columns get the date, then the voucher number and the
							' short name of its voucher type joined by a slash.
							Render_Data(Kh1) = tmpDated
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = Trim(tmpVchno) & "/" & MasterData.Vchtype2ShortName(tmpVchtypeAdj)
							Kh1 = Kh1 + 1
							' Adj. Party is written only when open orders are enabled, matching
							' the conditional column.
							If objInvConfig.udtInvPurchaseOrderDet.EnablePurchOrderOpenOrder = True Then
								Render_Data(Kh1) = MasterData.MasterCode2Name(rstSJOdetAdj.Fields("Partycode").Value)
								Kh1 = Kh1 + 1
							End If
							' Cleared quantity and amount are negated for display and added to the
							' footer totals at their own slots, so a clearing sum of -4 is shown
							' and totalled as 4.
							Render_Data(Kh1) = funcFormat(tmpmclrqtyAdj * -1, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kh1))) = 0 Then Throw_Total_Footer(Kh1) = 0
							Throw_Total_Footer(Kh1) = funcFormat(Throw_Total_Footer(Kh1) + tmpmclrqtyAdj * -1, DefaultInfoSettings.CurrencyDecimalPlace)
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = funcFormat(tmpAmountAdj * -1, DefaultInfoSettings.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(Kh1))) = 0 Then Throw_Total_Footer(Kh1) = 0
							Throw_Total_Footer(Kh1) = funcFormat(Throw_Total_Footer(Kh1) + tmpAmountAdj * -1, DefaultInfoSettings.CurrencyDecimalPlace)
							Kh1 = Kh1 + 1
							' The remarks slot is left blank.
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							' Adjustment rows carry the same tag as their order line, so the tag
							' identifies the order, not the clearing voucher.
							Call ChangeColor(MastList, Render_Data, rstSJO.Fields("Vchcode").Value, 1, 1, 1, rstSJO.Fields("PartyCode").Value)
							Dim Itma As New ListViewItem(Render_Data)
							MastList.Items.Add(Itma)
							Itma.Tag = "PurcOrderParadet;" & MasterData.MasterCode2Name(rstSJO.Fields("partycode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("itemcode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("bincode").Value) & ";" & rstSJO.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";" & rstSJO.Fields("para1").Value & ";" & rstSJO.Fields("para2").Value & ";" & rstSJO.Fields("para3").Value & ";" & rstSJO.Fields("para4").Value & ";" & rstSJO.Fields("para5").Value & ";" & rstSJO.Fields("rectype").Value & ";"
							rstSJOdetAdj.MoveNext()
						Loop
					End If
				End If
			Else
				' Every line is shown here, whatever its pending quantities. The slot layout below
				' repeats the one in the pending-only branch.
				If ReportFilters(24) = "Y" Then
					If rstSJO.Fields("PostApprovalStatus").Value = 0 Then
						Render_Data(Kch1) = "*"
					End If
					Kch1 = Kch1 + 1
				End If
				' Same voucher grouping as above: only the voucher's first line prints its date,
				' number, type and party.
				If Not TempVchCode = rstSJO.Fields("vchcode").Value Then
					If AppGlobals.Comp_CompanyDateType = CompDateEnglish Then
						Render_Data(Kch1) = funcFullDate(rstSJO.Fields("dated").Value)
					Else
						Render_Data(Kch1) = Format(rstSJO.Fields("dated").Value, "dd-MM-yyyy")
					End If
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Trim(rstSJO.Fields("vchno").Value)
					Kch1 = Kch1 + 1
					If ReportFilters(21) = "Both" Then
						If rstSJO.Fields("rectype").Value = 18 Then
							Render_Data(Kch1) = "Fixed"
							Kch1 = Kch1 + 1
						Else
							Render_Data(Kch1) = "Open"
							Kch1 = Kch1 + 1
						End If
					End If
					Render_Data(Kch1) = tmpPartynm
					Kch1 = Kch1 + 1
				Else
					Render_Data(Kch1) = ""
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = ""
					Kch1 = Kch1 + 1
					If ReportFilters(21) = "Both" Then
						If rstSJO.Fields("rectype").Value = 18 Then
							Render_Data(Kch1) = ""
							Kch1 = Kch1 + 1
						Else
							Render_Data(Kch1) = ""
							Kch1 = Kch1 + 1
						End If
					End If
					Render_Data(Kch1) = ""
					Kch1 = Kch1 + 1
				End If
				TempVchCode = rstSJO.Fields("vchcode").Value
				Render_Data(Kch1) = tmpitemnm
				Kch1 = Kch1 + 1
				If ReportFilters(23) = "Y" Then
					If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
						If Not IsDBNull(rstSJO.Fields("saleman1").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman1").Value
						Kch1 = Kch1 + 1
					End If
					If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
						If Not IsDBNull(rstSJO.Fields("saleman1").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman1").Value
						Kch1 = Kch1 + 1
						If Not IsDBNull(rstSJO.Fields("saleman2").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman2").Value
						Kch1 = Kch1 + 1
					End If
					If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
						If Not IsDBNull(rstSJO.Fields("saleman1").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman1").Value
						Kch1 = Kch1 + 1
						If Not IsDBNull(rstSJO.Fields("saleman2").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman2").Value
						Kch1 = Kch1 + 1
						If Not IsDBNull(rstSJO.Fields("saleman3").Value) Then Render_Data(Kch1) = rstSJO.Fields("saleman3").Value
						Kch1 = Kch1 + 1
					End If
				End If
				' In this branch, all twelve parameter flags are checked, one slot per active
				' flag.
				If ReportFilters(22) = "Y" Then
					If Par1 = True Then
						Render_Data(Kch1) = tmpPara1
						Kch1 = Kch1 + 1
					End If
					If Par2 = True Then
						Render_Data(Kch1) = tmpPara2
						Kch1 = Kch1 + 1
					End If
					If Par3 = True Then
						Render_Data(Kch1) = tmpPara3
						Kch1 = Kch1 + 1
					End If
					If Par4 = True Then
						Render_Data(Kch1) = tmpPara4
						Kch1 = Kch1 + 1
					End If
					If Par5 = True Then
						Render_Data(Kch1) = tmpPara5
						Kch1 = Kch1 + 1
					End If
					If Par6 = True Then
						Render_Data(Kch1) = tmpPara6
						Kch1 = Kch1 + 1
					End If
					If Par7 = True Then
						Render_Data(Kch1) = tmpPara7
						Kch1 = Kch1 + 1
					End If
					If Par8 = True Then
						Render_Data(Kch1) = tmpPara8
						Kch1 = Kch1 + 1
					End If
					If Par9 = True Then
						Render_Data(Kch1) = tmpPara9
						Kch1 = Kch1 + 1
					End If
					If Par10 = True Then
						Render_Data(Kch1) = tmpPara10
						Kch1 = Kch1 + 1
					End If
					If Par11 = True Then
						Render_Data(Kch1) = tmpPara11
						Kch1 = Kch1 + 1
					End If
					If Par12 = True Then
						Render_Data(Kch1) = tmpPara12
						Kch1 = Kch1 + 1
					End If
				End If
				' The unit blocks follow the same slot order and footer accumulation as in the
				' pending-only branch.
				If ReportFilters(17) = "Main" Then
					Render_Data(Kch1) = tmpmunit
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpmclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					If tmpmpenqty < 0 Then
						Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
					Else
						Render_Data(Kch1) = funcFormat(tmpmpenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmpenqty, DefaultInfoSettings.CurrencyDecimalPlace)
					End If
					Kch1 = Kch1 + 1
					If ReportFilters(18) = "Y" Then
						Render_Data(Kch1) = funcFormat(tmpPrice, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpPrice, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
					End If
				ElseIf ReportFilters(17) = "Alternate" Then
					Render_Data(Kch1) = tmpaunit
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpaclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpaclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					If tmpapenqty < 0 Then
						Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
					Else
						Render_Data(Kch1) = funcFormat(tmpapenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpapenqty, DefaultInfoSettings.CurrencyDecimalPlace)
					End If
					Kch1 = Kch1 + 1
					If ReportFilters(18) = "Y" Then
						Render_Data(Kch1) = funcFormat(tmpAmount / tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount / tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
					End If
				ElseIf ReportFilters(17) = "Sub" Then
					Render_Data(Kch1) = tmpsunit
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpsclrqty * -1, 2)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpsclrqty * -1, 2)
					Kch1 = Kch1 + 1
					If tmpspenqty < 0 Then
						Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
					Else
						Render_Data(Kch1) = funcFormat(tmpspenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpspenqty, DefaultInfoSettings.CurrencyDecimalPlace)
					End If
					Kch1 = Kch1 + 1
					If ReportFilters(18) = "Y" Then
						Render_Data(Kch1) = funcFormat(tmpAmount / tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount / tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
					End If
				ElseIf ReportFilters(17) = "All" Then
					Render_Data(Kch1) = tmpmunit
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpmclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					If tmpmpenqty < 0 Then
						Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
					Else
						Render_Data(Kch1) = funcFormat(tmpmpenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpmpenqty, DefaultInfoSettings.CurrencyDecimalPlace)
					End If
					Kch1 = Kch1 + 1
					If ReportFilters(18) = "Y" Then
						Render_Data(Kch1) = funcFormat(tmpPrice, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpPrice, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
					End If

					Render_Data(Kch1) = tmpaunit
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpaclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpaclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					If tmpapenqty < 0 Then
						Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
					Else
						Render_Data(Kch1) = funcFormat(tmpapenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpapenqty, DefaultInfoSettings.CurrencyDecimalPlace)
					End If
					Kch1 = Kch1 + 1
					If ReportFilters(18) = "Y" Then
						Render_Data(Kch1) = funcFormat(tmpAmount / tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount / tmpaordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
					End If

					Render_Data(Kch1) = tmpsunit
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = funcFormat(tmpsclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
					Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpsclrqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
					Kch1 = Kch1 + 1
					If tmpspenqty < 0 Then
						Render_Data(Kch1) = funcQtyFormat(0, objInvConfig.QtyDecimal)
					Else
						Render_Data(Kch1) = funcFormat(tmpspenqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpspenqty, DefaultInfoSettings.CurrencyDecimalPlace)
					End If
					Kch1 = Kch1 + 1
					If ReportFilters(18) = "Y" Then
						Render_Data(Kch1) = funcFormat(tmpAmount / tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount / tmpsordqty, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
						Render_Data(Kch1) = funcFormat(tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kch1))) = 0 Then Throw_Total_Footer(Kch1) = 0
						Throw_Total_Footer(Kch1) = funcFormat(Throw_Total_Footer(Kch1) + tmpAmount, DefaultInfoSettings.CurrencyDecimalPlace)
						Kch1 = Kch1 + 1
					End If
				End If
				' The adjustment slots are skipped here as well; they are filled only on the
				' adjustment rows.
				If ReportFilters(19) = "Y" Then
					Kch1 = Kch1 + 1
					Kch1 = Kch1 + 1
					Kch1 = Kch1 + 1
					Kch1 = Kch1 + 1
					Kch1 = Kch1 + 1
				End If
				If ReportFilters(25) = "Y" Then
					Render_Data(Kch1) = Op1
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op2
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op3
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op4
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op5
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op6
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op7
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op8
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op9
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = Op10
					Kch1 = Kch1 + 1
				End If
				If ReportFilters(26) = "Y" Then
					Render_Data(Kch1) = test123
					Kch1 = Kch1 + 1
					Render_Data(Kch1) = test1234
					Kch1 = Kch1 + 1
				End If
				Call ChangeColor(MastList, Render_Data, rstSJO.Fields("Vchcode").Value, 1, 1, 1, rstSJO.Fields("PartyCode").Value)
				Dim Itm As New ListViewItem(Render_Data)
				Itm.Tag = "PurcOrderParadet;" & MasterData.MasterCode2Name(rstSJO.Fields("partycode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("itemcode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("bincode").Value) & ";" & rstSJO.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";" & rstSJO.Fields("para1").Value & ";" & rstSJO.Fields("para2").Value & ";" & rstSJO.Fields("para3").Value & ";" & rstSJO.Fields("para4").Value & ";" & rstSJO.Fields("para5").Value & ";" & rstSJO.Fields("rectype").Value & ";"
				If ReportFilters(24) = "Y" And rstSJO.Fields("PostApprovalStatus").Value = 0 Then
					Itm.ForeColor = Color.Maroon
				End If
				MastList.Items.Add(Itm)
				' The adjustment rows here use the same layout as in the pending-only branch,
				' except that all twelve parameter slots are blanked.
				If ReportFilters(19) = "Y" Then
					Dim ResultString1 As String = ""
					ResultString1 = "    select refcode,vchcode,vchno,vchtype,partycode,itemcode,sum(amount) as amt,sum(mainqty) as mclrqty,"
					ResultString1 += " mccode,bincode,dated"
					ResultString1 += " from VchItemRef where refcode=" & tmprefcode & " and method=2 "
					ResultString1 += "   group by refcode,vchcode,vchno,vchtype,partycode,itemcode,mccode,bincode,dated" & " order by dated,vchno,vchcode"
					Dim rstSJOdetAdj As New Recordset
					rstSJOdetAdj = QueryExecutor.RunSqlQueryReturn(ResultString1, 1)
					Do While rstSJOdetAdj.EOF = False
						If AppGlobals.reportAbort Then GoTo L6
						Render_Data(0) = ""
						Render_Data(1) = ""
						Render_Data(2) = ""
						Render_Data(3) = ""
						Render_Data(4) = ""
						Render_Data(5) = ""
						Render_Data(6) = ""
						Render_Data(7) = ""
						Render_Data(8) = ""
						Render_Data(9) = ""
						Render_Data(10) = ""
						Render_Data(11) = ""
						Render_Data(12) = ""
						Render_Data(13) = ""
						Render_Data(14) = ""
						Render_Data(15) = ""
						Render_Data(16) = ""
						Render_Data(17) = ""
						Render_Data(18) = ""
						Render_Data(19) = ""
						Render_Data(20) = ""
						Render_Data(21) = ""
						Render_Data(22) = ""
						Render_Data(23) = ""
						Render_Data(24) = ""
						Render_Data(25) = ""
						Render_Data(26) = ""
						Render_Data(27) = ""
						Render_Data(28) = ""
						Render_Data(29) = ""
						Render_Data(30) = ""
						Render_Data(31) = ""
						Render_Data(32) = ""
						Render_Data(33) = ""
						Render_Data(34) = ""
						Render_Data(35) = ""
						Render_Data(36) = ""
						Render_Data(37) = ""
						Render_Data(38) = ""
						Render_Data(39) = ""
						Render_Data(40) = ""
						Render_Data(41) = ""
						Render_Data(42) = ""
						Render_Data(43) = ""
						Render_Data(44) = ""
						Render_Data(45) = ""
						Render_Data(46) = ""
						Render_Data(47) = ""
						Render_Data(48) = ""
						Render_Data(49) = ""
						Render_Data(50) = ""
						Render_Data(51) = ""
						Render_Data(52) = ""
						Render_Data(53) = ""
						Render_Data(54) = ""
						Render_Data(55) = ""
						Render_Data(56) = ""
						Render_Data(57) = ""
						Render_Data(58) = ""
						Render_Data(59) = ""
						Render_Data(60) = ""
						Dim Kh1 As Integer = 0
						Dim tmpDated As String = ""
						Dim tmpVchno As String = ""
						Dim tmpVchtypeAdj As String = ""
						Dim tmpmclrqtyAdj, tmpAmountAdj As Double
						tmpmclrqtyAdj = 0
						tmpAmountAdj = 0
						If Not IsDBNull(rstSJOdetAdj.Fields("dated").Value) Then tmpDated = rstSJOdetAdj.Fields("dated").Value
						If Not IsDBNull(rstSJOdetAdj.Fields("vchno").Value) Then tmpVchno = rstSJOdetAdj.Fields("vchno").Value
						If Not IsDBNull(rstSJOdetAdj.Fields("vchtype").Value) Then tmpVchtypeAdj = rstSJOdetAdj.Fields("vchtype").Value
						If Not IsDBNull(rstSJOdetAdj.Fields("mclrqty").Value) Then tmpmclrqtyAdj = funcFormat(rstSJOdetAdj.Fields("mclrqty").Value, 2)
						' Here the adjustment amount is the clearing rows' own summed amount, so
						' clearing lines totalling 380 show 380 after negation of -380, with no
						' derivation from the order price.
						If Not IsDBNull(rstSJOdetAdj.Fields("amt").Value) Then tmpAmountAdj = rstSJOdetAdj.Fields("amt").Value
						If ReportFilters(24) = "Y" Then
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
						End If
						Render_Data(Kh1) = ""
						Kh1 = Kh1 + 1
						Render_Data(Kh1) = ""
						Kh1 = Kh1 + 1
						If ReportFilters(21) = "Both" Then
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
						End If
						Render_Data(Kh1) = ""
						Kh1 = Kh1 + 1
						Render_Data(Kh1) = ""
						Kh1 = Kh1 + 1
						If ReportFilters(23) = "Y" Then
							If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If objAccountConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
						End If
						If ReportFilters(22) = "Y" Then
							If Par1 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par2 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par3 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par4 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par5 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par6 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par7 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par8 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par9 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par10 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par11 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							If Par12 = True Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
						End If
						If ReportFilters(17) = "Main" Then
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							If ReportFilters(18) = "Y" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
						ElseIf ReportFilters(17) = "Alternate" Then
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							If ReportFilters(18) = "Y" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
						ElseIf ReportFilters(17) = "Sub" Then
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							If ReportFilters(18) = "Y" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
						ElseIf ReportFilters(17) = "All" Then
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							If ReportFilters(18) = "Y" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							If ReportFilters(18) = "Y" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							Render_Data(Kh1) = ""
							Kh1 = Kh1 + 1
							If ReportFilters(18) = "Y" Then
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
								Render_Data(Kh1) = ""
								Kh1 = Kh1 + 1
							End If
						End If
						Render_Data(Kh1) = tmpDated
						Kh1 = Kh1 + 1
						Render_Data(Kh1) = Trim(tmpVchno) & "/" & MasterData.Vchtype2ShortName(tmpVchtypeAdj)
						Kh1 = Kh1 + 1
						If objInvConfig.udtInvPurchaseOrderDet.EnablePurchOrderOpenOrder = True Then
							Render_Data(Kh1) = MasterData.MasterCode2Name(rstSJOdetAdj.Fields("Partycode").Value)
							Kh1 = Kh1 + 1
						End If
						Render_Data(Kh1) = funcFormat(tmpmclrqtyAdj * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kh1))) = 0 Then Throw_Total_Footer(Kh1) = 0
						Throw_Total_Footer(Kh1) = funcFormat(Throw_Total_Footer(Kh1) + tmpmclrqtyAdj * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						Kh1 = Kh1 + 1
						Render_Data(Kh1) = funcFormat(tmpAmountAdj * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(Kh1))) = 0 Then Throw_Total_Footer(Kh1) = 0
						Throw_Total_Footer(Kh1) = funcFormat(Throw_Total_Footer(Kh1) + tmpAmountAdj * -1, DefaultInfoSettings.CurrencyDecimalPlace)
						Kh1 = Kh1 + 1
						Render_Data(Kh1) = ""
						Kh1 = Kh1 + 1
						Call ChangeColor(MastList, Render_Data, rstSJO.Fields("Vchcode").Value, 1, 1, 1, rstSJO.Fields("PartyCode").Value)
						Dim Itma As New ListViewItem(Render_Data)
						MastList.Items.Add(Itma)
						Itma.Tag = "PurcOrderParadet;" & MasterData.MasterCode2Name(rstSJO.Fields("partycode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("itemcode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(rstSJO.Fields("bincode").Value) & ";" & rstSJO.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";" & rstSJO.Fields("para1").Value & ";" & rstSJO.Fields("para2").Value & ";" & rstSJO.Fields("para3").Value & ";" & rstSJO.Fields("para4").Value & ";" & rstSJO.Fields("para5").Value & ";" & rstSJO.Fields("rectype").Value & ";"
						rstSJOdetAdj.MoveNext()
					Loop
				End If
			End If
			' Moves to the next order line; this line's adjustment rows have already been added.
			rstSJO.MoveNext()
		Loop
		' funcDisplayReportFooterTotal receives the per-slot totals. Its result replaces the
		' array, which the caller sees through ByRef.
		Throw_Total_Footer = funcDisplayReportFooterTotal(MastList, Throw_Total_Footer)
		MastList.EndUpdate()
' L6 is reached on normal completion, on abort and on the early refresh exit; abort and early exit
' bypass the footer total step. It sets reportAbort to True, hides the progress bar, and DoEvents
' lets the form handle pending messages.
L6:
		AppGlobals.tmpentercnt = True
		AppGlobals.reportAbort = True
		PrgressBar.Visible = False
		Application.DoEvents()
	End Sub


End Class
