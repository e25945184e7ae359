Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class MixReport

	''' <summary>
	''' ReportFilters is read by position: 0 is the account name, 1 and 2 are the from and to dates,
	''' 4 is the layout name and 11 is the reconciliation filter. Items 5, 6, 7, 8, 9, 10, 12, 14,
	''' 15 and 16 are "Y"/"N" switches for narration rows, the short narration column, optional
	''' fields, item lines, bill references, reconcile columns, cost center, purchase bill, PDC
	''' inclusion and unapproved vouchers. Throw_Total_Footer is indexed like the row array, so its
	''' Debit and Credit slots shift with VCHNOFOOTER.
	''' </summary>
	Public Sub LoadLedgerAccWiseOneParty(ByRef LableHading As Label, ByRef Lable11 As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim g As New ReportServices, e As New ReportServices, h As New FigureFormat, i As New ReportSteps, f As New SqlDates
		' A call that finds RefreshReport checked while ReportReload is already True does no
		' report work. It sets the same two flags as the normal end, hides the bar and jumps to
		' MyExit. Every other path sets ReportReload to True just below, and this method never
		' clears it. So with the box checked, the first call builds the report and a later call
		' with the same variable stops here until the caller resets the flag.
		If RefreshReport.Checked And ReportReload = True Then
			i.bkj.tmpentercnt = True
			i.bkj.reportAbort = True
			PrgressBar.Visible = False
			' DoEvents lets pending window messages run, so the hidden progress bar repaints
			' before control jumps to the shared exit.
			Application.DoEvents()
			GoTo MyExit
		End If
		ReportReload = True

		Dim RsTrans As New ADODB.Recordset
		Dim Sql As String
		Dim ConnectFrom As Boolean = False

		Dim Reconstr As String = ""
		Dim Reconstr1 As String = ""
		' Reconstr always ends up as text that can follow a column name directly, for example " =
		' 1234 " without sub-accounts or " in (1234 )" with them. Every query below appends it
		' after mastercode1, t2.mastercode1, t3.mastercode1, SubLedAcc or mastercode. With
		' sub-accounts enabled and no matching master2 row, the first " in (1234 )" form is kept.
		If g.ax.EnableSubAccount Then
			Reconstr = " in (" & g.as.MasterName2Code(ReportFilters.Item(0), 2, 0)
			Reconstr = Reconstr & " )"
			' Only the first returned master2 row is examined. V16 = 1 switches the report into
			' sub-account mode, and a non-null v17 supplies the code list that replaces the
			' selected account's code in Reconstr.
			RsTrans = g.bq.RunSqlQueryReturn("Select v16 , v17  from master2 where mastertype = 2 and code  " & Reconstr & "", 1)
			If (RsTrans.RecordCount > 0) Then
				If RsTrans.Fields("V16").Value = 1 Then
					' The message box is modal, so building the report waits until the user closes
					' it; the form is disposed immediately after.
					Dim objMsgOk As New frmMsgOk
					objMsgOk.TitleLabel.Text = "Sub Account"
					objMsgOk.MessageLabel.Text = "You Are Opening Sub Account's Ledger."
					objMsgOk.ShowDialog()
					objMsgOk.Dispose()

					' In sub-account mode the two strings take different roles. Reconstr holds the
					' v17 list, and Reconstr1 holds the selected account's own code. The opening
					' query matches mastercode1 against Reconstr1 and SubLedAcc against Reconstr,
					' and the transaction queries add a v24 filter on Reconstr1 next to the
					' mastercode1 filter on Reconstr.
					If Not IsDBNull(RsTrans.Fields("v17").Value) Then
						Reconstr = " in (" & RsTrans.Fields("v17").Value & " )"
						Reconstr1 = "  in (" & g.as.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") "
					End If

					ConnectFrom = True
				Else
					' This path rebuilds the same " in (code )" text that was set before the
					' master2 query, so an account that is not a sub-account keeps filtering on
					' its own code.
					If Not IsDBNull(RsTrans.Fields("v17").Value) Then
						Reconstr = " in (" & g.as.MasterName2Code(ReportFilters.Item(0), 2, 0)
						Reconstr = Reconstr & " )"
					End If
				End If
			End If
		Else
			Reconstr = " = " & g.as.MasterName2Code(ReportFilters.Item(0), 2, 0) & " "
		End If
		LableHading.Text = "Account Ledger"
		' Both items and columns are cleared because this run's filters decide the column set (the
		' leading marker column, reconcile columns, short narration). Columns left from an earlier
		' report would put the cells under the wrong headers.
		MastList.Items.Clear()
		MastList.Columns.Clear()
		MastList.Refresh()

		Dim Commstr_header As String

		i.ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

		Dim BranchStr As String = ""
		Dim masterBranchStr As String = ""

		' With multiple branches enabled, masterBranchStr starts as branch 0 and is appended only
		' to the TB_AccountLedger opening queries. BranchStr restricts t2.seriescode and is
		' appended only to the transaction queries. "ALL" leaves BranchStr empty and keeps branch
		' 0. A single branch ("ONE") or a branch group ("GROUP") adds both filters, taking the
		' branch code from MasterName2Code with type 24 or 23. Without multiple branches, both
		' strings stay empty.
		If g.bc.EnableMultiBranch Then
			masterBranchStr = "and branchcode = 0 "
			If i.bkj.ReportBranchName <> "ALL" Then
				If i.bkj.ReportBranchGroup = "ONE" Then
					BranchStr = BranchStr & " and t2.seriescode in (" & i.e(i.bkj.ReportBranchName, False) & " ) "
					masterBranchStr = " and branchcode = " & g.as.MasterName2Code(i.bkj.ReportBranchName, 24, 0)
				ElseIf i.bkj.ReportBranchGroup = "GROUP" Then
					BranchStr = BranchStr & " and t2.seriescode in (" & i.e(i.bkj.ReportBranchName, True) & " ) "
					masterBranchStr = " and branchcode = " & g.as.MasterName2Code(i.bkj.ReportBranchName, 23, 0)
				End If
			End If
		End If

		Dim VchtypeString As String = " and Vchtype not in (" & VchType.J & "," & VchType.GST_TDS & "," & VchType.Material_Receipts_Note & ",36 "
		If g.bc.AccountingPureInventoryVch Then
			If Not g.bc.udtInvPureInventoryDet.EnablePureInvMatIssue Then
				VchtypeString = VchtypeString & "," & VchType.Material_Issue
			End If
			If Not g.bc.udtInvPureInventoryDet.EnablePureInvMatRece Then
				VchtypeString = VchtypeString & "," & VchType.Material_Receipts
			End If
			If Not g.bc.udtInvPureInventoryDet.EnablePureInvStkTrans Then
				VchtypeString = VchtypeString & "," & VchType.StockTransfer
			End If
		Else
			VchtypeString = VchtypeString & "," & VchType.Material_Issue & "," & VchType.Material_Receipts & "," & VchType.StockTransfer
		End If
		VchtypeString = VchtypeString & " ) "

		Dim VchtypeStringTran As String = " and t2.Vchtype not in (" & VchType.J & "," & VchType.GST_TDS & "," & VchType.Material_Receipts_Note & ",36 "
		If g.bc.AccountingPureInventoryVch Then
			If Not g.bc.udtInvPureInventoryDet.EnablePureInvMatIssue Then
				VchtypeStringTran = VchtypeStringTran & "," & VchType.Material_Issue
			End If
			If Not g.bc.udtInvPureInventoryDet.EnablePureInvMatRece Then
				VchtypeStringTran = VchtypeStringTran & "," & VchType.Material_Receipts
			End If
			If Not g.bc.udtInvPureInventoryDet.EnablePureInvStkTrans Then
				VchtypeStringTran = VchtypeStringTran & "," & VchType.StockTransfer
			End If
		Else
			VchtypeStringTran = VchtypeStringTran & "," & VchType.Material_Issue & "," & VchType.Material_Receipts & "," & VchType.StockTransfer
		End If
		VchtypeStringTran = VchtypeStringTran & " ) "

		' VCHNOFOOTER is the column offset used by every user_replyf and Throw_Total_Footer index
		' below. When ReportFilters(16) is "Y", a 15-pixel leading column is added and the offset
		' becomes 1: Date is cell 1, Debit cell 5, Balance cell 7, and cell 0 holds the "*"
		' unapproved marker. When the offset is 0, user_replyf(0) and user_replyf(0 + VCHNOFOOTER)
		' are the same Date cell, so clearing both does no harm.
		Dim VCHNOFOOTER As Integer = 0

		If ReportFilters.Item(16) = "Y" Then
			MastList.Columns.Add("", 15, HorizontalAlignment.Left)
			VCHNOFOOTER = 1
		End If

		' The seven fixed columns sit at offsets 0 to 6 after VCHNOFOOTER: Date, Type, Vch No,
		' Account, Debit, Credit, Balance. The optional columns follow in the order the sc counter
		' fills them later. Reconcile and Remark are at 7 and 8, and Short Narration is at 9, or
		' at 7 when the reconcile columns are off.
		MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
		MastList.Columns.Add("Type", 70, HorizontalAlignment.Left)
		MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
		MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
		MastList.Columns.Add("Debit(" & g.ay.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
		MastList.Columns.Add("Credit(" & g.ay.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
		MastList.Columns.Add("Balance(" & g.ay.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
		If ReportFilters.Item(10) = "Y" Then
			MastList.Columns.Add("Reconcile", 70, HorizontalAlignment.Left)
			MastList.Columns.Add("Remark", 150, HorizontalAlignment.Left)
		End If
		If ReportFilters.Item(6) = "Y" Then
			MastList.Columns.Add("Short Narration", 150, HorizontalAlignment.Left)
		End If

		i.d(MastList)
		' Headers, subitems and grid lines are only shown in Details view. FullRowSelect makes a
		' click highlight the whole line rather than only the first cell.
		MastList.View = View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True
		i.ai("Rep5026", MastList)


		' One 16-element array (indexes 0 to 15) is reused for every row of every kind, and each
		' ListViewItem builds its subitems from the array's current strings. That is why each row
		' kind first blanks cells 0 to 9 + VCHNOFOOTER and then sets only what it shows. Indexes
		' above 9 + VCHNOFOOTER are never written.
		Dim user_replyf(15) As String

		' Dates are rendered with i.[as] when Comp_CompanyDateType equals i.bkx, and with the
		' fixed "dd-MM-yyyy" pattern otherwise. The same test is repeated for every date cell and
		' due date below, so the header and the rows use one style.
		If i.bkj.Comp_CompanyDateType = i.bkx Then
			Lbl_Header3.Text = "From : " & i.[as](CDate(ReportFilters.Item(1))) & " To : " & i.[as](CDate(ReportFilters.Item(2)))
		Else
			Lbl_Header3.Text = "From : " & VB.Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
		End If

		' A WinForms Label treats a single ampersand as a mnemonic prefix and hides it. Doubling
		' it makes an account name containing "&" display the character itself.
		Lbl_Header2.Text = "Account Name : " & VB.Replace(ReportFilters.Item(0), "&", "&&")


		' Master1 columns T2, T3 and T4 are joined with commas into Lbl_Header4. T2 is used only
		' when it is not null; T3 and T4 are added only when they are not null and not empty. With
		' T2 and T4 filled and T3 empty, for example, the label reads T2,T4.
		Sql = "select T2  as add1,T3 as add2,T4 as add3,T7 as pan1  from Master1 where Code  = " & g.as.MasterName2Code(ReportFilters.Item(0), 2, 0)

		Dim rsmasttemp As New ADODB.Recordset
		rsmasttemp = g.bq.RunSqlQueryReturn(Sql, 1)
		If rsmasttemp.RecordCount > 0 Then
			If Not IsDBNull(rsmasttemp.Fields("add1").Value) Then Lbl_Header4.Text = rsmasttemp.Fields("add1").Value
			If Not IsDBNull(rsmasttemp.Fields("add2").Value) Then If Len(rsmasttemp.Fields("add2").Value) > 0 Then Lbl_Header4.Text = Lbl_Header4.Text & "," & rsmasttemp.Fields("add2").Value
			If Not IsDBNull(rsmasttemp.Fields("add3").Value) Then If Len(rsmasttemp.Fields("add3").Value) > 0 Then Lbl_Header4.Text = Lbl_Header4.Text & "," & rsmasttemp.Fields("add3").Value
		End If

		Sql = "select defgrp from master1 where code =" & g.as.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
		Dim mastgrp As Double = 0
		RsTrans = g.br.RunSqlQueryReturn(Sql, 1)
		Do While Not RsTrans.EOF
			mastgrp = RsTrans.Fields("defgrp").Value
			RsTrans.MoveNext()
		Loop

		' If several rows match, the loop keeps the last Parentgrp. If none match, mastgroup stays
		' 0, and that 0 is what getAllUnderGrp receives below.
		Sql = "select Parentgrp from master1 where code =" & g.as.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
		Dim mastgroup As Double = 0
		RsTrans = g.br.RunSqlQueryReturn(Sql, 1)
		Do While Not RsTrans.EOF
			mastgroup = RsTrans.Fields("Parentgrp").Value
			RsTrans.MoveNext()
		Loop


		Dim Bstemp10Bsgroup As String = (i.aj(TB_Enum.BS.Fixet_Assets))
		Dim Bstemp10Bsgroup1 As String = (i.aj(TB_Enum.BS.Intangible_Assets))
		Dim Bstemp10Bsgroup2 As String = (i.aj(TB_Enum.BS.LivestockExcludedFromCurAsset))
		Dim Bstemp10Bsgroup3 As String = (i.aj(TB_Enum.BS.Long_Term_Investment))
		Dim Bstemp10Bsgroup4 As String = (i.aj(TB_Enum.BS.Long_Term_Loans_And_Advances))
		Dim Bstemp10Bsgroup5 As String = (i.aj(TB_Enum.BS.Non_Current_Assets_EX_Items))
		Dim Bstemp10Bsgroup6 As String = (i.aj(TB_Enum.BS.Share_Capital))
		Dim Bstemp10Bsgroup7 As String = (i.aj(TB_Enum.BS.BalanceOfProfit))
		Dim Closing_Balance1 As String = ""

		' Get only usefull opening
		If CDate(i.j()) = CDate(VB.Format(i.bkj.Comp_BooksFrom_Roman, "dd-MM-yyyy")) Then
			Bstemp10Bsgroup6 = ""
		End If

		Closing_Balance1 = Closing_Balance1 & Bstemp10Bsgroup & Bstemp10Bsgroup1 & Bstemp10Bsgroup2 & Bstemp10Bsgroup3 & Bstemp10Bsgroup4 & Bstemp10Bsgroup5 & Bstemp10Bsgroup6 & Bstemp10Bsgroup7 & "-1"

		Dim Closing_Balance As String = ""
		' The i.aj strings are concatenated with no separator of their own and then closed by -1.
		' The IN lists built from Closing_Balance therefore always have at least one entry, even
		' when every piece is blank. Parent codes in this list get their opening only from the
		' from-date's own calendar year in the query below.
		Closing_Balance = Closing_Balance & Bstemp10Bsgroup & Bstemp10Bsgroup1 & Bstemp10Bsgroup2 & Bstemp10Bsgroup3 & Bstemp10Bsgroup4 & Bstemp10Bsgroup5 & "-1"

		Dim NeedOpening As Boolean = False

		' SS-535   Ledge Report going into infinite loop when User makes a Ledger Group as show P/L in BS Type
		Dim GrpUnderll As String = g.as.getAllUnderGrp(mastgroup)
		' Passing the getAllUnderGrp list through a master1 lookup means only codes that exist as
		' master1 rows reach the comparison loop.
		Sql = "select Code from master1 where Code in (" & GrpUnderll & ") "
		RsTrans = g.br.RunSqlQueryReturn(Sql, 1)

		' NeedOpening becomes True as soon as any returned code equals one of the seven TB_Enum.BS
		' values tested below; Share_Capital is not among them. The Not NeedOpening guard only
		' skips the comparisons after a match, and the loop still moves through every row. With no
		' rows, NeedOpening stays False, and the opening balance is then always taken.
		Do While Not RsTrans.EOF
			If Not NeedOpening Then
				If (TB_Enum.BS.Fixet_Assets = RsTrans.Fields("Code").Value) Then
					NeedOpening = True
				ElseIf (TB_Enum.BS.Intangible_Assets = RsTrans.Fields("Code").Value) Then
					NeedOpening = True
				ElseIf (TB_Enum.BS.LivestockExcludedFromCurAsset = RsTrans.Fields("Code").Value) Then
					NeedOpening = True
				ElseIf (TB_Enum.BS.Long_Term_Loans_And_Advances = RsTrans.Fields("Code").Value) Then
					NeedOpening = True
				ElseIf (TB_Enum.BS.Long_Term_Investment = RsTrans.Fields("Code").Value) Then
					NeedOpening = True
				ElseIf (TB_Enum.BS.Non_Current_Assets_EX_Items = RsTrans.Fields("Code").Value) Then
					NeedOpening = True
				ElseIf (TB_Enum.BS.BalanceOfProfit = RsTrans.Fields("Code").Value) Then
					NeedOpening = True
				End If
			End If
			RsTrans.MoveNext()
		Loop


		' The opening balance is the sum of two single-row picks from TB_AccountLedger, each being
		' the latest balamt2 dated before the from-date. The first covers rows whose parentcode is
		' outside Closing_Balance and has no lower date bound. The second covers rows inside it
		' and is limited to the from-date's year. Each half has its own TOP 1 and ORDER BY inside
		' the UNION ALL, so each contributes at most one row. The opening column is the constant
		' 0, so bl carries the result.
		If ConnectFrom Then
			Commstr_header = "   SELECT    sum(vv.opening) as op ,sum(vv.bal) as bl " & " FROM "
			Commstr_header = Commstr_header & "("
			Commstr_header = Commstr_header & " select top 1   0 as opening , balamt2 as bal, date  from  TB_AccountLedger " & " where  mastercode1 " & Reconstr1 & " and SubLedAcc " & Reconstr & " and parentcode not  in (" & Closing_Balance & ") " & masterBranchStr
			Commstr_header = Commstr_header & " and  date < " & f.b(CDate(ReportFilters.Item(1)), 0, False) & "  order by date desc "
			Commstr_header = Commstr_header & "  union all  " & _
											  " select top 1  0 as opening , balamt2 as bal , date  from  TB_AccountLedger " & " where  mastercode1 " & Reconstr1 & " and SubLedAcc " & Reconstr & " and parentcode  in (" & Closing_Balance & ") " & masterBranchStr
			' year(date) >= Year(from-date) combined with date < from-date keeps only rows from
			' the start of the from-date's calendar year up to the day before it. A parent group
			' in Closing_Balance whose last entry is in an earlier year therefore contributes
			' nothing.
			Commstr_header = Commstr_header & " and year(date)>=" & Year(CDate(ReportFilters.Item(1))) & " and  date < " & f.b(CDate(ReportFilters.Item(1)), 0, False) & "  order by date desc "
			Commstr_header = Commstr_header & ")"
			Commstr_header = Commstr_header & " AS vv "
		Else
			Commstr_header = "   SELECT    sum(vv.opening) as op ,sum(vv.bal) as bl " & " FROM "
			Commstr_header = Commstr_header & "("
			Commstr_header = Commstr_header & " select top 1  0 as opening , balamt2 as bal , date  from  TB_AccountLedger " & " where  mastercode1 " & Reconstr & " and parentcode not  in (" & Closing_Balance & ") " & masterBranchStr
			Commstr_header = Commstr_header & " and  date < " & f.b(CDate(ReportFilters.Item(1)), 0, False) & "  order by date desc "
			Commstr_header = Commstr_header & "  union all  " & _
											  " select top 1  0 as opening , balamt2 as bal , date  from  TB_AccountLedger " & " where  mastercode1 " & Reconstr & " and parentcode  in (" & Closing_Balance & ") " & masterBranchStr
			Commstr_header = Commstr_header & " and year(date)>=" & Year(CDate(ReportFilters.Item(1))) & " and  date < " & f.b(CDate(ReportFilters.Item(1)), 0, False) & "  order by date desc "
			Commstr_header = Commstr_header & ")"
			Commstr_header = Commstr_header & " AS vv "
		End If

		Dim Rm As New ADODB.Recordset
		Rm = g.br.RunSqlQueryReturn(Commstr_header, 1)


		Dim ClosingAmt, OpeningAmtCheck As Double

		ClosingAmt = 0

		' Rm returns one row of sums. Because the outer SUM has no GROUP BY, that row still exists
		' with nulls when neither pick finds data, and ClosingAmt then stays 0. When NeedOpening
		' is set, the carried balance is ignored only when the from-date equals
		' Comp_BooksFrom_Roman; in every other case it is added. For example, picks of -1200 and
		' 200 give ClosingAmt = -1000.
		Do While Not Rm.EOF
			If NeedOpening Then

				If i.bkj.Comp_BooksFrom_Roman <> CDate(ReportFilters.Item(1)) Then

					If Not IsDBNull(Rm.Fields("op").Value) Then ClosingAmt = ClosingAmt + Rm.Fields("op").Value

					If Not IsDBNull(Rm.Fields("bl").Value) Then ClosingAmt = ClosingAmt + Rm.Fields("bl").Value
				End If

			Else
				If Not IsDBNull(Rm.Fields("op").Value) Then ClosingAmt = ClosingAmt + Rm.Fields("op").Value
				If Not IsDBNull(Rm.Fields("bl").Value) Then ClosingAmt = ClosingAmt + Rm.Fields("bl").Value
			End If

			Rm.MoveNext()
		Loop

		' Lable11's text picks the display style. "Show DrCr" prints ClosingAmt with its own sign.
		' Any other text shows a negative amount negated with " Dr", and zero or a positive amount
		' with " Cr", so -1000 is passed to h.g as 1000 and suffixed " Dr". The footer starts
		' equal to the opening, so a period with no rows still shows a closing amount.
		If Lable11.Text = "Show DrCr" Then
			Lbl_Header5.Text = "Opening Balance : " & h.g(ClosingAmt, g.ay.CurrencyDecimalPlace)
			Lbl_Footer4.Text = "Closing Amt. : " & h.g(ClosingAmt, g.ay.CurrencyDecimalPlace)
		Else
			If ClosingAmt < 0 Then
				Lbl_Header5.Text = "Opening Balance : " & h.g(ClosingAmt * -1, g.ay.CurrencyDecimalPlace) & " Dr"
				Lbl_Footer4.Text = "Closing Amt. : " & h.g(ClosingAmt * -1, g.ay.CurrencyDecimalPlace) & " Dr"
			Else
				Lbl_Header5.Text = "Opening Balance : " & h.g(ClosingAmt, g.ay.CurrencyDecimalPlace) & " Cr"
				Lbl_Footer4.Text = "Closing Amt. : " & h.g(ClosingAmt, g.ay.CurrencyDecimalPlace) & " Cr"
			End If
		End If

		Application.DoEvents()

		OpeningAmtCheck = ClosingAmt

		Dim RsAccountLedger As New ADODB.Recordset

		Dim Commstr As String

		' i.bki counts rows for the progress bar. Starting it at 1 means the first row shows 1/N
		' and the last row shows N/N, which is 100.
		i.bki = 1

		' The two layouts are chosen by exact text. Any other value of ReportFilters(4) adds no
		' rows and goes straight on to MyExit1.
		If ReportFilters.Item(4) = "Single Account (Auto)" Then
			Commstr = " select distinct *  "

			' When e.ag is "Acc_Model", the column is written with the iif() form; otherwise it
			' uses the standard CASE expression. Both forms choose dracr when this posting's
			' Vchamt is negative and cracr otherwise, so pname names the account on the opposite
			' side of the voucher.
			If e.ag = "Acc_Model" Then
				Commstr = Commstr & ",iif(Vchamt<0 ,dracr,cracr) as pname"
			Else
				Commstr = Commstr & ",case when Vchamt<0  then dracr "
				Commstr = Commstr & " else cracr end as pname"
			End If

			Commstr = Commstr & " from ( select "

			' t2 is the selected account's own tran2 line, and its v8 becomes Vchamt. The sign of
			' Vchamt decides the column: negative goes to Debit, zero or positive goes to Credit.
			' Vchamt is also added to the running balance. t22, v22 and t1 come through as tt22,
			' vv22 and tt1, which are the names the reconcile and narration code reads later.
			Commstr = Commstr & " t2.seriescode,t2.vchcode,t2.vchno,t2.dated,t2.vchtype,t2.srno,t2.mastercode1,t2.trantype,t2.t3,t2.t22 as tt22,t2.v22 as vv22,t2.t1 as tt1,t2.v8 as Vchamt,tran1.Dated2 as pdcDate "
			' vchaproval is tran1.v40 and vchaproval1 is tran1.Approvalstatus. A row is marked
			' unapproved when v40 is 0 and Approvalstatus is non-zero, which is exactly the set of
			' rows the approval filter below removes when unapproved vouchers are hidden.
			Commstr = Commstr & " ,tran1.v40 as vchaproval ,tran1.approvalstatus as vchaproval1"

			' vchtypename is the Alias of the master1 row whose code equals the voucher's series
			' code, and it fills the Type column in this layout.
			Commstr = Commstr & " ,(select top 1 master1.Alias from tran2 as t Left Join master1 on t.seriescode=master1.code  where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode and t.dated = tran1.dated) as vchtypename "
			' dracr is the name of the first other line (lowest srno, excluding this line's srno)
			' of the same voucher, trantype and date whose v8 is positive; cracr is the same with
			' v8 negative. For example, if the selected account has -1000 at srno 1 and Cash has
			' +1000 at srno 2, pname for the -1000 row is Cash's name.
			Commstr = Commstr & " ,(select top 1 master1.name from tran2 as t Left Join master1 on t.mastercode1=master1.code "
			Commstr = Commstr & " where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8>0  and t.srno<>t2.srno and t.trantype = t2.trantype and t.dated = tran1.dated group by master1.name ,  t.srno  order by t.srno ) as dracr"
			Commstr = Commstr & " ,(select top 1 master1.name from tran2 as t Left Join master1 on t.mastercode1=master1.code "
			Commstr = Commstr & " where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8<0  and t.srno<>t2.srno and t.trantype = t2.trantype and t.dated = tran1.dated group by master1.name ,  t.srno  order by t.srno) as cracr"

			' draNarr and CraNarr are the T1 of this same line, present only when its v8 has the
			' matching sign. draNarr2 and CraNarr2 are the T1 of the voucher's first negative or
			' positive line. The short narration column uses the line's own text first and falls
			' back to the first line on the other side.
			Commstr = Commstr & " ,(select top 1 t.T1 from tran2 as t where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8<0    and t.trantype = t2.trantype and t.dated = tran1.dated and t.srno = t2.srno group by t.T1 ,  t.srno  order by t.srno) as draNarr"
			Commstr = Commstr & " ,(select top 1 t.T1 from tran2 as t where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8<0    and t.trantype = t2.trantype and t.dated = tran1.dated group by t.T1 ,  t.srno  order by t.srno) as draNarr2"
			Commstr = Commstr & " ,(select top 1 t.T1 from tran2 as t where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8>0   and t.trantype = t2.trantype and t.dated = tran1.dated and t.srno = t2.srno group by t.T1 ,  t.srno  order by t.srno) as CraNarr"
			Commstr = Commstr & " ,(select top 1 t.T1 from tran2 as t where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8>0   and t.trantype = t2.trantype and t.dated = tran1.dated group by t.T1 ,  t.srno  order by t.srno) as CraNarr2"

			' tran1 is matched on both vchcode and seriescode. Because the join is a LEFT JOIN, a
			' line with no tran1 row still comes through with null pdcDate and approval fields.
			' That is only true when the approval filter below is not added, since a null
			' Approvalstatus with a null v40 cannot pass it.
			Commstr = Commstr & " from tran2  as t2 Left Join tran1 ON t2.vchcode = tran1.vchcode AND t2.seriescode = tran1.seriescode "

			' Only trantype 0, 1000 and 2000 lines produce ledger rows. Item lines (trantype 1 and
			' 2) are read separately for the detail rows.
			Commstr = Commstr & " where t2.mastercode1  " & Reconstr & " And t2.trantype in (0,1000,2000) " & BranchStr

			' "Reconciled Entries" keeps lines whose v22 is -1 or 1. "Un-Reconciled Entries" keeps
			' every other value, including null; the null case must be named explicitly because
			' NOT IN is never true for null. Any other filter text adds no condition.
			If ReportFilters.Item(11) = "Reconciled Entries" Then
				Commstr = Commstr & " and t2.v22 in(-1,1) "
			ElseIf ReportFilters.Item(11) = "Un-Reconciled Entries" Then
				Commstr = Commstr & " and (t2.v22 not in(-1,1) or t2.v22 is null) "
			End If

			' In sub-account mode, t2.v24 must also match the selected account's code (Reconstr1).
			' This applies on top of the mastercode1 match against the v17 list.
			If Reconstr1.Trim <> "" Then
				Commstr = Commstr & "and t2.v24 " & Reconstr1

			End If
			' Both dates are put into the SQL through f.b, and both ends of the range are
			' inclusive.
			Commstr = Commstr & " and t2.dated >=   " & f.b(CDate(ReportFilters.Item(1)), 0, False) & "  and t2.dated <=  " & f.b(CDate(ReportFilters.Item(2)), 0, False) & " "

			' NOT LIKE 'PDC' has no wildcards, so it acts as "not equal to PDC". The explicit IS
			' NULL keeps lines with no t3, which the NOT LIKE test alone would drop.
			If ReportFilters.Item(15) = "N" Then
				Commstr = Commstr & "  and  ( t2.t3 not like  'PDC'  or t2.t3 is null )   "
			End If

			' Unless unapproved vouchers are requested, a voucher must have Approvalstatus 0 or a
			' non-zero v40 to appear.
			If ReportFilters.Item(16) <> "Y" Then
				Commstr = Commstr & "  and (tran1.Approvalstatus = 0 or tran1.v40 <> 0) "
			End If

			' The outer SELECT DISTINCT * removes identical rows that the correlated subqueries
			' could otherwise repeat. Sorting by dated and then vchcode keeps all lines of one
			' voucher next to each other, which the vchcode-change check in the loop depends on:
			' if a voucher's lines were split, its extra rows would be written twice.
			Commstr = Commstr & " ) as v "

			Commstr = Commstr & " order by v.dated,v.vchcode,v.Vchtype,v.vchno,v.srno "


			RsAccountLedger = g.br.RunSqlQueryReturn(Commstr, 1)

			' The -9999 values mean that no voucher has been seen yet, so the flush of detail rows
			' is skipped on the first row. vchcodeprev uses its own sentinel and changes only when
			' a line is actually displayed.
			Dim cmp_vchcode As Long = -9999
			Dim cmp_pdcdate As String = ""
			Dim cmp_seriescode As Long = -9999
			Dim cmp_vchtype As Long = -9999
			Dim cmp_srno As Long = -9999

			Dim cmp_vchcodename As String = ""
			Dim cmp_vchcodenarr As String = ""
			Dim cmp_vchcodenarr2 As String = ""
			Dim cmp_rate1 As Double = 0
			Dim cmp_rate As Double = 0

			Dim RsTransExtra As New ADODB.Recordset
			Dim RsTransExtra2 As New ADODB.Recordset

			' LedgerAmt holds Mastercode1 of the last row read, which is an account code and not
			' an amount. The in-loop bill-reference query uses it as the masteropening mastercode.
			Dim LedgerAmt As Double = 0
			Dim ItemStr As String = ""
			Dim CurrSrNo As Integer = 0

			Dim ShowSrNo As Integer = 0

			Dim vchcodeprev As Long = -99999
			' BeginUpdate stops repainting while possibly thousands of items are added. It is
			' paired with the EndUpdate after MyExit1, which is reached both on a normal finish
			' and on an abort.
			MastList.BeginUpdate()
			If RsAccountLedger.RecordCount > 0 Then
				Do While Not RsAccountLedger.EOF

					' An abort jumps to MyExit1 rather than MyExit, so the footer totals and
					' EndUpdate still run for the rows already added.
					If i.bkj.reportAbort Then GoTo MyExit1

					' For 4 rows the bar shows 25, 50, 75 and 100. The Double result is converted
					' to the Integer Value property, which Option Strict Off permits.
					PrgressBar.Value = (i.bki / (RsAccountLedger.RecordCount)) * 100
					i.bki += 1

					ItemStr = ""
					' The srno is read before the flush below, but the flush tags its rows with
					' cmp_srno, which still holds the previous voucher's srno; CurrSrNo is only
					' used for this row's own item.
					CurrSrNo = RsAccountLedger.Fields("srno").Value
					If Not IsDBNull(RsAccountLedger.Fields("pname").Value) Then
						ItemStr = Trim(RsAccountLedger.Fields("pname").Value)
					End If

					' The flush runs only when the vchcode differs from the previous row's. At
					' this point the cmp_* variables, ShowSrNo, cmp_pdcdate and LedgerAmt still
					' describe the previous voucher. The order of the extra rows is: PDC date,
					' narrations, items with their total, bill references, optional fields, cost
					' center, purchase bill.
					If (cmp_vchcode <> RsAccountLedger.Fields("vchcode").Value) And (cmp_vchcode <> -9999) Then

						' ShowSrNo and cmp_pdcdate come from the previous voucher's last row, so a
						' voucher gets one "PDC Date" line when that row's t3 was "PDC".
						If ShowSrNo = 1 Then
							' This ten-line clearing block appears before every extra row. It
							' blanks cells 0 to 9 + VCHNOFOOTER so that nothing from the previous
							' row shows through; the extra row then writes only the Account cell
							' (3 + VCHNOFOOTER).
							user_replyf(0) = ""
							user_replyf(0 + VCHNOFOOTER) = ""
							user_replyf(1 + VCHNOFOOTER) = ""
							user_replyf(2 + VCHNOFOOTER) = ""
							user_replyf(3 + VCHNOFOOTER) = ""
							user_replyf(4 + VCHNOFOOTER) = ""
							user_replyf(5 + VCHNOFOOTER) = ""
							user_replyf(6 + VCHNOFOOTER) = ""
							user_replyf(7 + VCHNOFOOTER) = ""
							user_replyf(8 + VCHNOFOOTER) = ""
							user_replyf(9 + VCHNOFOOTER) = ""

							user_replyf(3 + VCHNOFOOTER) = "PDC Date : " & cmp_pdcdate

							i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
							Dim lvi As New ListViewItem(user_replyf)
							lvi.ForeColor = Color.Chocolate
							' The Tag has the form "vchcode;seriescode;vchtype;srno;", for example
							' "1502;17;9;2;". Extra rows carry the key of the voucher they belong
							' to, so selecting one refers to the same voucher as its ledger line.
							lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
							MastList.Items.Add(lvi)
						End If

						If ReportFilters.Item(5) = "Y" Then
							cmp_vchcodenarr = ""
							cmp_vchcodenarr2 = ""
							' Narrations are looked up by vchcode alone. If several tran1 rows
							' match, the last non-null narration1 and narration2 win.
							Sql = "select narration1,narration2 from tran1 where  vchcode = " & cmp_vchcode & " "
							RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)
							Do While Not RsTransExtra.EOF
								If Not IsDBNull(RsTransExtra.Fields("narration1").Value) Then
									cmp_vchcodenarr = RsTransExtra.Fields("narration1").Value
								End If
								If Not IsDBNull(RsTransExtra.Fields("narration2").Value) Then
									cmp_vchcodenarr2 = RsTransExtra.Fields("narration2").Value
								End If
								RsTransExtra.MoveNext()
							Loop
							user_replyf(0) = ""
							user_replyf(0 + VCHNOFOOTER) = ""
							user_replyf(1 + VCHNOFOOTER) = ""
							user_replyf(2 + VCHNOFOOTER) = ""
							user_replyf(3 + VCHNOFOOTER) = ""
							user_replyf(4 + VCHNOFOOTER) = ""
							user_replyf(5 + VCHNOFOOTER) = ""
							user_replyf(6 + VCHNOFOOTER) = ""
							user_replyf(7 + VCHNOFOOTER) = ""
							user_replyf(8 + VCHNOFOOTER) = ""
							user_replyf(9 + VCHNOFOOTER) = ""

							' Each narration gets its own blue row, and only when it is not blank
							' after trimming. A voucher with both narrations empty adds nothing
							' here.
							If VB.Len(Trim(cmp_vchcodenarr)) > 0 Then
								user_replyf(3 + VCHNOFOOTER) = cmp_vchcodenarr

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Blue
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
								MastList.Items.Add(lvi)
							End If


							If VB.Len(Trim(cmp_vchcodenarr2)) > 0 Then
								user_replyf(3 + VCHNOFOOTER) = cmp_vchcodenarr2

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Blue
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
								MastList.Items.Add(lvi)
							End If
						End If

						If ReportFilters.Item(8) = "Y" Then
							' Item lines are the voucher's trantype 1 and 2 rows, sorted by
							' trantype and then srno, so all trantype 1 lines come before the
							' trantype 2 lines.
							Sql = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
							Sql = Sql & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
							Sql = Sql & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
							Sql = Sql & " from tran2 where vchcode= " & cmp_vchcode & "  and trantype in (1,2) order by trantype,srno"

							RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)

							Do While Not RsTransExtra.EOF

								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""

								cmp_vchcodename = ""
								cmp_rate = 0
								cmp_rate1 = 0

								If Not IsDBNull(RsTransExtra.Fields("ItemName").Value) Then
									cmp_vchcodename = RsTransExtra.Fields("ItemName").Value
								End If

								' For trantype 1 the quantity v145 is negated when vchtype is 9,
								' 10 or 11. For every other vchtype, including 2, 3 and 4, it is
								' used as stored. For example, v145 = -5 on vchtype 9 becomes 5. A
								' null v145 leaves the quantity at 0.
								If RsTransExtra.Fields("trantype").Value = 1 Then
									If Not IsDBNull(RsTransExtra.Fields("v145").Value) Then
										cmp_rate = RsTransExtra.Fields("v145").Value

										If RsTransExtra.Fields("vchtype").Value = 9 Then
											cmp_rate = RsTransExtra.Fields("v145").Value * -1
										End If
										If RsTransExtra.Fields("vchtype").Value = 3 Then
											cmp_rate = RsTransExtra.Fields("v145").Value
										End If
										If RsTransExtra.Fields("vchtype").Value = 2 Then
											cmp_rate = RsTransExtra.Fields("v145").Value
										End If
										If RsTransExtra.Fields("vchtype").Value = 10 Then
											cmp_rate = RsTransExtra.Fields("v145").Value * -1
										End If
										If RsTransExtra.Fields("vchtype").Value = 11 Then
											cmp_rate = RsTransExtra.Fields("v145").Value * -1
										End If
										If RsTransExtra.Fields("vchtype").Value = 4 Then
											cmp_rate = RsTransExtra.Fields("v145").Value
										End If

									End If

									' The line reads "name : qty @ rate = amount". The rate is
									' v151 divided by the signed quantity and stays 0 when the
									' quantity is 0 or v151 is null. For example, qty 5 with v151
									' 500 gives a rate of 100 and the text "name : 5 @ 100 = 500",
									' with each number passed through h.g.
									cmp_vchcodename = cmp_vchcodename & " : " & h.g(cmp_rate, g.ay.CurrencyDecimalPlace)

									If Not IsDBNull(RsTransExtra.Fields("v151").Value) Then
										If cmp_rate <> 0 Then cmp_rate1 = CDbl(RsTransExtra.Fields("v151").Value) / cmp_rate
									End If

									cmp_vchcodename = cmp_vchcodename & " @ " & h.g(cmp_rate1, g.ay.CurrencyDecimalPlace)
									If Not IsDBNull(RsTransExtra.Fields("v151").Value) Then
										cmp_vchcodename = cmp_vchcodename & " = " & h.g(RsTransExtra.Fields("v151").Value, g.ay.CurrencyDecimalPlace)
									End If
								ElseIf RsTransExtra.Fields("trantype").Value = 2 Then
									' For trantype 2, a v7 of 0 shows v1 + v2 after the name. A
									' non-zero v7 shows "@ v7" followed by "% =" and the absolute
									' value of v3, so v7 = 18 and v3 = -90 read "name @ 18 % =
									' 90".
									If RsTransExtra.Fields("v7").Value = 0 Then
										cmp_vchcodename = cmp_vchcodename & " " & h.g(RsTransExtra.Fields("v1").Value + RsTransExtra.Fields("v2").Value, g.ay.CurrencyDecimalPlace)
									ElseIf RsTransExtra.Fields("v7").Value <> 0 Then
										If Not IsDBNull(RsTransExtra.Fields("v7").Value) Then
											cmp_vchcodename = cmp_vchcodename & " @ " & h.g(RsTransExtra.Fields("v7").Value, g.ay.CurrencyDecimalPlace)
										End If

										If Not IsDBNull(RsTransExtra.Fields("v3").Value) Then
											If RsTransExtra.Fields("v3").Value < 0 Then
												cmp_vchcodename = cmp_vchcodename & " % = " & h.g(RsTransExtra.Fields("v3").Value * -1, g.ay.CurrencyDecimalPlace)
											Else
												cmp_vchcodename = cmp_vchcodename & " % = " & h.g(RsTransExtra.Fields("v3").Value, g.ay.CurrencyDecimalPlace)
											End If
										End If
									End If
								End If

								user_replyf(3 + VCHNOFOOTER) = cmp_vchcodename
								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Chocolate
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"

								MastList.Items.Add(lvi)

								RsTransExtra.MoveNext()
							Loop

							' The cells are cleared once before the totals loop, because each
							' totals row sets only the Account cell.
							user_replyf(0) = ""
							user_replyf(0 + VCHNOFOOTER) = ""
							user_replyf(1 + VCHNOFOOTER) = ""
							user_replyf(2 + VCHNOFOOTER) = ""
							user_replyf(3 + VCHNOFOOTER) = ""
							user_replyf(4 + VCHNOFOOTER) = ""
							user_replyf(5 + VCHNOFOOTER) = ""
							user_replyf(6 + VCHNOFOOTER) = ""
							user_replyf(7 + VCHNOFOOTER) = ""
							user_replyf(8 + VCHNOFOOTER) = ""
							user_replyf(9 + VCHNOFOOTER) = ""

							' Quantities and amounts of trantype 1 lines are summed per vchtype,
							' and the sign is turned the same way as for single lines. A voucher
							' with no trantype 1 lines returns no group and therefore gets no
							' "Total Qty" row.
							Sql = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2  " & " where vchcode= " & cmp_vchcode & "  and trantype in (1)  group by vchcode,vchtype "
							RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)
							Do While Not RsTransExtra.EOF

								cmp_rate = 0
								If Not IsDBNull(RsTransExtra.Fields("totalqty").Value) Then
									cmp_rate = RsTransExtra.Fields("totalqty").Value
									If RsTransExtra.Fields("vchtype").Value = 9 Then
										cmp_rate = RsTransExtra.Fields("totalqty").Value * -1
									End If
									If RsTransExtra.Fields("vchtype").Value = 3 Then
										cmp_rate = RsTransExtra.Fields("totalqty").Value
									End If
									If RsTransExtra.Fields("vchtype").Value = 2 Then
										cmp_rate = RsTransExtra.Fields("totalqty").Value
									End If
									If RsTransExtra.Fields("vchtype").Value = 10 Then
										cmp_rate = RsTransExtra.Fields("totalqty").Value * -1
									End If
									If RsTransExtra.Fields("vchtype").Value = 11 Then
										cmp_rate = RsTransExtra.Fields("totalqty").Value * -1
									End If
									If RsTransExtra.Fields("vchtype").Value = 4 Then
										cmp_rate = RsTransExtra.Fields("totalqty").Value
									End If
								End If

								user_replyf(3 + VCHNOFOOTER) = "**** Total Qty = " & h.g(cmp_rate, g.ay.CurrencyDecimalPlace) & " Unit : Amt. = " & h.g(RsTransExtra.Fields("amount").Value, g.ay.CurrencyDecimalPlace) & " **** "
								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Chocolate
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
								MastList.Items.Add(lvi)

								RsTransExtra.MoveNext()
							Loop
						End If

						If ReportFilters.Item(9) = "Y" Then

							' The bill references for the previous voucher are filtered by
							' LedgerAmt, the Mastercode1 of the last row read before this flush.
							Sql = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & cmp_vchcode & " and mastercode=" & LedgerAmt & " "

							RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)

							Do While Not RsTransExtra.EOF

								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""

								cmp_vchcodename = ""

								If Not IsDBNull(RsTransExtra.Fields("method").Value) Then
									cmp_vchcodename = cmp_vchcodename & RsTransExtra.Fields("method").Value & " : "
								End If
								If Not IsDBNull(RsTransExtra.Fields("refno").Value) Then
									cmp_vchcodename = cmp_vchcodename & RsTransExtra.Fields("refno").Value & " Amt. "
								End If

								' When dc is 1 the amount is shown as stored with " Dr". Any other
								' dc shows the amount negated with " Cr", so a stored -250 reads
								' 250 Cr. A due date, when present, is appended in the company
								' date style.
								If RsTransExtra.Fields("dc").Value = 1 Then
									If Not IsDBNull(RsTransExtra.Fields("amount").Value) Then
										cmp_vchcodename = cmp_vchcodename & h.g(RsTransExtra.Fields("amount").Value, g.ay.CurrencyDecimalPlace) & " Dr "
									End If
								Else
									If Not IsDBNull(RsTransExtra.Fields("amount").Value) Then
										cmp_vchcodename = cmp_vchcodename & h.g(RsTransExtra.Fields("amount").Value * -1, g.ay.CurrencyDecimalPlace) & " Cr "
									End If
								End If

								If Not IsDBNull(RsTransExtra.Fields("duedate").Value) Then
									If i.bkj.Comp_CompanyDateType = i.bkx Then
										cmp_vchcodename = cmp_vchcodename & " Due Date : " & i.[as](RsTransExtra.Fields("duedate").Value) & " ; "
									Else
										cmp_vchcodename = cmp_vchcodename & " Due Date : " & VB.Format(RsTransExtra.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
									End If
								End If

								user_replyf(3 + VCHNOFOOTER) = cmp_vchcodename

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Blue
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
								MastList.Items.Add(lvi)

								RsTransExtra.MoveNext()
							Loop
						End If

						If ReportFilters.Item(7) = "Y" Then

							' Optional-field captions come from masteroptional rows whose
							' mastercode is the voucher's series code. Each caption's srno names a
							' column in vchotherinfo.
							Sql = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & cmp_vchcode & " )"

							RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)
							Dim fieldonsq As String = "aaaaaaaaaa"
							Do While Not RsTransExtra.EOF
								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""

								' The srno selects the column to read, so srno 3 reads
								' vchotherinfo.op3. The initial "aaaaaaaaaa" value is always
								' replaced before it is used.
								fieldonsq = "op" & RsTransExtra.Fields("srno").Value

								Sql = "select " & fieldonsq & " as opt from  vchotherinfo  where  vchcode=" & cmp_vchcode & "  "
								Dim rsTransExtra1 As New ADODB.Recordset
								rsTransExtra1 = g.br.RunSqlQueryReturn(Sql, 1)
								If rsTransExtra1.RecordCount > 0 Then
									Do While Not rsTransExtra1.EOF
										' Only non-blank values produce a row, with the caption, "
										' : ", and the value passed through MasterOptFldCode2Name.
										If Len(Trim(rsTransExtra1.Fields("opt").Value)) > 0 Then
											user_replyf(3 + VCHNOFOOTER) = RsTransExtra.Fields("caption").Value & " : " & g.as.MasterOptFldCode2Name(rsTransExtra1.Fields("opt").Value)
											i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
											Dim lvi As New ListViewItem(user_replyf)
											lvi.ForeColor = Color.Chocolate
											lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
											MastList.Items.Add(lvi)
										End If

										rsTransExtra1.MoveNext()
									Loop
								End If
								RsTransExtra.MoveNext()
							Loop
						End If

						If (ReportFilters.Item(12) = "Y") Then
							' Only the first TranCostCenter row by srno is used. The row is added
							' even when its name is null, and in that case the Account cell is
							' empty.
							Sql = "select top 1 mastercode2,(select name from master1 where code =  t.mastercode2) as CCName from TranCostCenter as t where vchcode = " & cmp_vchcode & " order by srno"
							RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)
							If RsTransExtra.RecordCount > 0 Then


								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""
								If Not IsDBNull(RsTransExtra.Fields("CCName").Value) Then
									user_replyf(3 + VCHNOFOOTER) = "Cost Center : " & RsTransExtra.Fields("CCName").Value
								End If

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Chocolate
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
								MastList.Items.Add(lvi)

							End If
						End If

						If ReportFilters.Item(14) = "Y" Then

							' Purchase bill number and date are shown only when the voucher's
							' tran1 row has vchtype Purchase or Material_Receipt; for any other
							' type the query returns nothing.
							Sql = "select purcBillNo,PurcBillDate  from  tran1 where vchtype in (" & VchType.Purchase & "," & VchType.Material_Receipt & ")" & " and vchcode=" & cmp_vchcode & " "

							RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)

							Do While Not RsTransExtra.EOF
								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""
								If i.bkj.Comp_CompanyDateType = i.bkx Then
									user_replyf(3 + VCHNOFOOTER) = RsTransExtra.Fields("purcBillNo").Value & " ; Dated : " & i.[as](RsTransExtra.Fields("PurcBillDate").Value)
								Else
									user_replyf(3 + VCHNOFOOTER) = RsTransExtra.Fields("purcBillNo").Value & " ; Dated : " & VB.Format(RsTransExtra.Fields("PurcBillDate").Value, "dd-MM-yyyy")
								End If

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Chocolate
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
								MastList.Items.Add(lvi)

								RsTransExtra.MoveNext()
							Loop
						End If
					End If

					' This row's keys are recorded before the zero-amount test. A voucher whose
					' lines are all zero still has its extra rows flushed later, even though it
					' shows no ledger line.
					cmp_vchcode = RsAccountLedger.Fields("vchcode").Value
					LedgerAmt = RsAccountLedger.Fields("Mastercode1").Value
					cmp_seriescode = RsAccountLedger.Fields("seriescode").Value
					cmp_vchtype = RsAccountLedger.Fields("vchtype").Value

					cmp_srno = CurrSrNo

					user_replyf(0) = ""
					user_replyf(0 + VCHNOFOOTER) = ""
					user_replyf(1 + VCHNOFOOTER) = ""
					user_replyf(2 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = ""
					user_replyf(4 + VCHNOFOOTER) = ""
					user_replyf(5 + VCHNOFOOTER) = ""
					user_replyf(6 + VCHNOFOOTER) = ""
					user_replyf(7 + VCHNOFOOTER) = ""
					user_replyf(8 + VCHNOFOOTER) = ""
					user_replyf(9 + VCHNOFOOTER) = ""


					Dim sR As Double = 0
					' sR holds the h.g result of Vchamt and stays 0 when Vchamt is null. A row
					' with sR = 0 adds nothing to the list, the totals or the balance.
					If Not IsDBNull(RsAccountLedger.Fields("Vchamt").Value) Then sR = h.g(RsAccountLedger.Fields("Vchamt").Value, g.ay.CurrencyDecimalPlace)

					cmp_pdcdate = ""
					ShowSrNo = 0
					' The PDC flag is recomputed for every row, so the flag the flush uses is the
					' one from the voucher's last row.
					If Not IsDBNull(RsAccountLedger.Fields("t3").Value) Then
						If RsAccountLedger.Fields("t3").Value = "PDC" Then
							ShowSrNo = 1
						End If
					End If
					' pdcDate is tran1.Dated2. It is rendered with i.[as] whatever the company
					' date style, unlike the Date column.
					If Not IsDBNull(RsAccountLedger.Fields("pdcDate").Value) Then
						cmp_pdcdate = i.[as](RsAccountLedger.Fields("PdcDate").Value)
					End If
					If (sR <> 0) Then

						' Date, Type and Vch No are filled only on the first displayed line of a
						' voucher. Later lines of the same vchcode leave those cells blank. A PDC
						' line's date gets a trailing "*".
						If (vchcodeprev <> RsAccountLedger.Fields("vchcode").Value) Then
							If ReportFilters.Item(16) = "Y" Then
								' The "*" goes into cell 0, which has its own column only when
								' VCHNOFOOTER is 1, and that column exists exactly when
								' ReportFilters(16) is "Y".
								If RsAccountLedger.Fields("Vchaproval").Value = 0 And RsAccountLedger.Fields("Vchaproval1").Value <> 0 Then
									user_replyf(0) = "*"
								End If
							End If
							If Not IsDBNull(RsAccountLedger.Fields("dated").Value) Then
								If ShowSrNo = 1 Then
									If i.bkj.Comp_CompanyDateType = i.bkx Then
										user_replyf(0 + VCHNOFOOTER) = i.[as](RsAccountLedger.Fields("dated").Value) & "*"
									Else
										user_replyf(0 + VCHNOFOOTER) = VB.Format(RsAccountLedger.Fields("dated").Value, "dd-MM-yyyy") & "*"
									End If
								Else
									If i.bkj.Comp_CompanyDateType = i.bkx Then
										user_replyf(0 + VCHNOFOOTER) = i.[as](RsAccountLedger.Fields("dated").Value)
									Else
										user_replyf(0 + VCHNOFOOTER) = VB.Format(RsAccountLedger.Fields("dated").Value, "dd-MM-yyyy")
									End If
								End If
							End If
							If Not IsDBNull(RsAccountLedger.Fields("vchtypename").Value) Then
								user_replyf(1 + VCHNOFOOTER) = RsAccountLedger.Fields("vchtypename").Value
							End If

							If Not IsDBNull(RsAccountLedger.Fields("vchno").Value) Then
								user_replyf(2 + VCHNOFOOTER) = Trim(RsAccountLedger.Fields("vchno").Value)
							End If

						Else
							user_replyf(0) = ""
							user_replyf(0 + VCHNOFOOTER) = ""
							user_replyf(1 + VCHNOFOOTER) = ""
							user_replyf(2 + VCHNOFOOTER) = ""
						End If

						' vchcodeprev changes only here, after a non-zero line has been shown.
						' Zero-amount lines therefore never take the first-line position of a
						' voucher.
						vchcodeprev = RsAccountLedger.Fields("vchcode").Value

						cmp_seriescode = RsAccountLedger.Fields("seriescode").Value
						cmp_vchtype = RsAccountLedger.Fields("vchtype").Value
						cmp_srno = CurrSrNo

						If Not IsDBNull(ItemStr) Then user_replyf(3 + VCHNOFOOTER) = ItemStr

						' A negative Vchamt is shown negated in Debit and added to
						' Throw_Total_Footer(4 + VCHNOFOOTER); a zero or positive Vchamt goes to
						' Credit and slot 5. A blank footer slot is first set to 0 so CDbl has a
						' number to read. The slots hold strings and are converted back with CDbl
						' on every add.
						If Not IsDBNull(RsAccountLedger.Fields("Vchamt").Value) Then
							If RsAccountLedger.Fields("Vchamt").Value < 0 Then
								user_replyf(4 + VCHNOFOOTER) = h.g(RsAccountLedger.Fields("Vchamt").Value * -1, g.ay.CurrencyDecimalPlace)
								If Len(Trim(Throw_Total_Footer(4 + VCHNOFOOTER))) = 0 Then Throw_Total_Footer(4 + VCHNOFOOTER) = 0
								Throw_Total_Footer(4 + VCHNOFOOTER) = h.g(CDbl(Throw_Total_Footer(4 + VCHNOFOOTER)) + CDbl(RsAccountLedger.Fields("Vchamt").Value * -1), g.ay.CurrencyDecimalPlace)
								user_replyf(5 + VCHNOFOOTER) = " "
							Else
								user_replyf(4 + VCHNOFOOTER) = " "
								user_replyf(5 + VCHNOFOOTER) = h.g(RsAccountLedger.Fields("Vchamt").Value, g.ay.CurrencyDecimalPlace)
								If Len(Trim(Throw_Total_Footer(5 + VCHNOFOOTER))) = 0 Then Throw_Total_Footer(5 + VCHNOFOOTER) = 0
								Throw_Total_Footer(5 + VCHNOFOOTER) = h.g(CDbl(Throw_Total_Footer(5 + VCHNOFOOTER)) + CDbl(RsAccountLedger.Fields("Vchamt").Value), g.ay.CurrencyDecimalPlace)
							End If

							' The signed amount is added to the running balance. For example, an
							' opening of -1000 followed by a Vchamt of +400 leaves -600, which the
							' next lines show as 600 Dr.
							ClosingAmt = ClosingAmt + CDbl(RsAccountLedger.Fields("Vchamt").Value)
						End If

						' The Balance cell and the footer label are both refreshed on every shown
						' line, so after the last line Lbl_Footer4 holds the closing balance in
						' the same style as the opening.
						If Lable11.Text = "Show DrCr" Then
							user_replyf(6 + VCHNOFOOTER) = h.g(ClosingAmt, g.ay.CurrencyDecimalPlace)
							Lbl_Footer4.Text = "Closing Amt. : " & user_replyf(6 + VCHNOFOOTER)
						Else
							If ClosingAmt < 0 Then
								user_replyf(6 + VCHNOFOOTER) = h.g(ClosingAmt * -1, g.ay.CurrencyDecimalPlace) & " Dr"
								Lbl_Footer4.Text = "Closing Amt. : " & user_replyf(6 + VCHNOFOOTER)
							Else
								user_replyf(6 + VCHNOFOOTER) = h.g(ClosingAmt, g.ay.CurrencyDecimalPlace) & " Cr"
								Lbl_Footer4.Text = "Closing Amt. : " & user_replyf(6 + VCHNOFOOTER)
							End If
						End If

						' sc starts at the first optional column (7) and advances past Reconcile
						' and Remark when they are shown. The short narration therefore lands at 9
						' with the reconcile columns and at 7 without them, matching the column
						' order set up earlier.
						Dim sc As Integer = 7
						If ReportFilters.Item(10) = "Y" Then
							If Not IsDBNull(RsAccountLedger.Fields("vv22").Value) Then
								' Only a v22 of -1 shows "Yes"; null and every other value show
								' "No". Remark is the line's t22 and is left blank when null.
								If RsAccountLedger.Fields("vv22").Value = -1 Then
									user_replyf(sc + VCHNOFOOTER) = "Yes"
									sc = sc + 1
								Else
									user_replyf(sc + VCHNOFOOTER) = "No"
									sc = sc + 1
								End If
							Else
								user_replyf(sc + VCHNOFOOTER) = "No"
								sc = sc + 1
							End If
							If Not IsDBNull(RsAccountLedger.Fields("tt22").Value) Then
								user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("tt22").Value
							End If
							sc = sc + 1
						End If
						' A debit line (Vchamt < 0) uses its own T1 and falls back to the first
						' credit line's T1 (CraNarr2). A credit line uses its own T1 and falls
						' back to the first debit line's (draNarr2). Each step fills the cell only
						' when it is still blank after trimming.
						If ReportFilters.Item(6) = "Y" Then
							If RsAccountLedger.Fields("Vchamt").Value < 0 Then
								If Len(Trim(user_replyf(sc + VCHNOFOOTER))) = 0 Then
									If Not IsDBNull(RsAccountLedger.Fields("draNarr").Value) Then user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("draNarr").Value
								End If
								If Len(Trim(user_replyf(sc + VCHNOFOOTER))) = 0 Then
									If Not IsDBNull(RsAccountLedger.Fields("CraNarr2").Value) Then user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("CraNarr2").Value
								End If
							Else
								If Len(Trim(user_replyf(sc + VCHNOFOOTER))) = 0 Then
									If Not IsDBNull(RsAccountLedger.Fields("CraNarr").Value) Then user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("CraNarr").Value
								End If
								If Len(Trim(user_replyf(sc + VCHNOFOOTER))) = 0 Then
									If Not IsDBNull(RsAccountLedger.Fields("draNarr2").Value) Then user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("draNarr2").Value
								End If
							End If
						End If

						i.av(MastList, user_replyf, RsAccountLedger.Fields("Vchcode").Value, 1, 1, 1, 0)
						' Unapproved lines, where v40 is 0 and Approvalstatus is non-zero, are
						' drawn in maroon, and this only happens when they were requested. All
						' other ledger lines keep the default colour.
						If ReportFilters.Item(16) = "Y" Then
							If RsAccountLedger.Fields("Vchaproval").Value = 0 And RsAccountLedger.Fields("Vchaproval1").Value <> 0 Then
								Dim LItem As New ListViewItem(user_replyf)
								LItem.Tag = RsAccountLedger.Fields("Vchcode").Value & ";" & RsAccountLedger.Fields("seriescode").Value & ";" & RsAccountLedger.Fields("vchtype").Value & ";" & CurrSrNo & ";"
								LItem.ForeColor = Color.Maroon
								MastList.Items.Add(LItem)
							Else
								Dim LItem As New ListViewItem(user_replyf)

								LItem.Tag = RsAccountLedger.Fields("Vchcode").Value & ";" & RsAccountLedger.Fields("seriescode").Value & ";" & RsAccountLedger.Fields("vchtype").Value & ";" & CurrSrNo & ";"

								MastList.Items.Add(LItem)
							End If
						Else
							Dim LItem As New ListViewItem(user_replyf)

							LItem.Tag = RsAccountLedger.Fields("Vchcode").Value & ";" & RsAccountLedger.Fields("seriescode").Value & ";" & RsAccountLedger.Fields("vchtype").Value & ";" & CurrSrNo & ";"

							MastList.Items.Add(LItem)
						End If

					End If

					RsAccountLedger.MoveNext()
				Loop

				' This block repeats the flush for the last voucher, because the loop only writes
				' extra rows when it sees the next vchcode. It uses the state left by the final
				' row.
				If ShowSrNo = 1 Then
					user_replyf(0) = ""
					user_replyf(0 + VCHNOFOOTER) = ""
					user_replyf(1 + VCHNOFOOTER) = ""
					user_replyf(2 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = ""
					user_replyf(4 + VCHNOFOOTER) = ""
					user_replyf(5 + VCHNOFOOTER) = ""
					user_replyf(6 + VCHNOFOOTER) = ""
					user_replyf(7 + VCHNOFOOTER) = ""
					user_replyf(8 + VCHNOFOOTER) = ""
					user_replyf(9 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = "PDC Date : " & cmp_pdcdate

					i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
					Dim lvi As New ListViewItem(user_replyf)
					lvi.ForeColor = Color.Chocolate
					lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
					MastList.Items.Add(lvi)
				End If

				If ReportFilters.Item(5) = "Y" Then
					cmp_vchcodenarr = ""
					cmp_vchcodenarr2 = ""
					Sql = "select narration1,narration2 from tran1 where  vchcode = " & cmp_vchcode & " "
					RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)
					Do While Not RsTransExtra.EOF
						If Not IsDBNull(RsTransExtra.Fields("narration1").Value) Then
							cmp_vchcodenarr = RsTransExtra.Fields("narration1").Value
						End If
						If Not IsDBNull(RsTransExtra.Fields("narration2").Value) Then
							cmp_vchcodenarr2 = RsTransExtra.Fields("narration2").Value
						End If
						RsTransExtra.MoveNext()
					Loop
					user_replyf(0) = ""
					user_replyf(0 + VCHNOFOOTER) = ""
					user_replyf(1 + VCHNOFOOTER) = ""
					user_replyf(2 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = ""
					user_replyf(4 + VCHNOFOOTER) = ""
					user_replyf(5 + VCHNOFOOTER) = ""
					user_replyf(6 + VCHNOFOOTER) = ""
					user_replyf(7 + VCHNOFOOTER) = ""
					user_replyf(8 + VCHNOFOOTER) = ""
					user_replyf(9 + VCHNOFOOTER) = ""

					If VB.Len(Trim(cmp_vchcodenarr)) > 0 Then
						user_replyf(3 + VCHNOFOOTER) = cmp_vchcodenarr

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Blue
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
						MastList.Items.Add(lvi)
					End If

					If VB.Len(Trim(cmp_vchcodenarr2)) > 0 Then
						user_replyf(3 + VCHNOFOOTER) = cmp_vchcodenarr2

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Blue
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
						MastList.Items.Add(lvi)
					End If
				End If

				If ReportFilters.Item(8) = "Y" Then
					Sql = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
					Sql = Sql & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
					Sql = Sql & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
					Sql = Sql & " from tran2 where vchcode= " & cmp_vchcode & "   and trantype in (1,2) order by trantype,srno"

					RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)

					Do While Not RsTransExtra.EOF
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""

						cmp_vchcodename = ""
						cmp_rate = 0
						cmp_rate1 = 0

						If Not IsDBNull(RsTransExtra.Fields("ItemName").Value) Then
							cmp_vchcodename = RsTransExtra.Fields("ItemName").Value
						End If

						If RsTransExtra.Fields("trantype").Value = 1 Then
							If Not IsDBNull(RsTransExtra.Fields("v145").Value) Then
								cmp_rate = RsTransExtra.Fields("v145").Value

								If RsTransExtra.Fields("vchtype").Value = 9 Then
									cmp_rate = RsTransExtra.Fields("v145").Value * -1
								End If
								If RsTransExtra.Fields("vchtype").Value = 3 Then
									cmp_rate = RsTransExtra.Fields("v145").Value
								End If
								If RsTransExtra.Fields("vchtype").Value = 2 Then
									cmp_rate = RsTransExtra.Fields("v145").Value
								End If
								If RsTransExtra.Fields("vchtype").Value = 10 Then
									cmp_rate = RsTransExtra.Fields("v145").Value * -1
								End If
								If RsTransExtra.Fields("vchtype").Value = 11 Then
									cmp_rate = RsTransExtra.Fields("v145").Value * -1
								End If
								If RsTransExtra.Fields("vchtype").Value = 4 Then
									cmp_rate = RsTransExtra.Fields("v145").Value
								End If

							End If

							cmp_vchcodename = cmp_vchcodename & " : " & h.g(cmp_rate, g.ay.CurrencyDecimalPlace)

							If Not IsDBNull(RsTransExtra.Fields("v151").Value) Then
								If cmp_rate <> 0 Then cmp_rate1 = CDbl(RsTransExtra.Fields("v151").Value) / cmp_rate
							End If

							cmp_vchcodename = cmp_vchcodename & " @ " & h.g(cmp_rate1, g.ay.CurrencyDecimalPlace)
							If Not IsDBNull(RsTransExtra.Fields("v151").Value) Then
								cmp_vchcodename = cmp_vchcodename & " = " & h.g(RsTransExtra.Fields("v151").Value, g.ay.CurrencyDecimalPlace)
							End If
						ElseIf RsTransExtra.Fields("trantype").Value = 2 Then
							If RsTransExtra.Fields("v7").Value = 0 Then
								cmp_vchcodename = cmp_vchcodename & " " & h.g(RsTransExtra.Fields("v1").Value + RsTransExtra.Fields("v2").Value, g.ay.CurrencyDecimalPlace)
							ElseIf RsTransExtra.Fields("v7").Value <> 0 Then
								If Not IsDBNull(RsTransExtra.Fields("v7").Value) Then
									cmp_vchcodename = cmp_vchcodename & " @ " & h.g(RsTransExtra.Fields("v7").Value, g.ay.CurrencyDecimalPlace)
								End If

								If Not IsDBNull(RsTransExtra.Fields("v3").Value) Then
									If RsTransExtra.Fields("v3").Value < 0 Then
										cmp_vchcodename = cmp_vchcodename & " % = " & h.g(RsTransExtra.Fields("v3").Value * -1, g.ay.CurrencyDecimalPlace)
									Else
										cmp_vchcodename = cmp_vchcodename & " % = " & h.g(RsTransExtra.Fields("v3").Value, g.ay.CurrencyDecimalPlace)
									End If
								End If
							End If
						End If

						user_replyf(3 + VCHNOFOOTER) = cmp_vchcodename
						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Chocolate
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
						MastList.Items.Add(lvi)
						RsTransExtra.MoveNext()
					Loop

					user_replyf(0) = ""
					user_replyf(0 + VCHNOFOOTER) = ""
					user_replyf(1 + VCHNOFOOTER) = ""
					user_replyf(2 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = ""
					user_replyf(4 + VCHNOFOOTER) = ""
					user_replyf(5 + VCHNOFOOTER) = ""
					user_replyf(6 + VCHNOFOOTER) = ""
					user_replyf(7 + VCHNOFOOTER) = ""
					user_replyf(8 + VCHNOFOOTER) = ""
					user_replyf(9 + VCHNOFOOTER) = ""

					Sql = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2  " & " where vchcode= " & cmp_vchcode & "  and trantype in (1)  group by vchcode,vchtype "
					RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)
					Do While Not RsTransExtra.EOF

						cmp_rate = 0
						If Not IsDBNull(RsTransExtra.Fields("totalqty").Value) Then
							cmp_rate = RsTransExtra.Fields("totalqty").Value
							If RsTransExtra.Fields("vchtype").Value = 9 Then
								cmp_rate = RsTransExtra.Fields("totalqty").Value * -1
							End If
							If RsTransExtra.Fields("vchtype").Value = 3 Then
								cmp_rate = RsTransExtra.Fields("totalqty").Value
							End If
							If RsTransExtra.Fields("vchtype").Value = 2 Then
								cmp_rate = RsTransExtra.Fields("totalqty").Value
							End If
							If RsTransExtra.Fields("vchtype").Value = 10 Then
								cmp_rate = RsTransExtra.Fields("totalqty").Value * -1
							End If
							If RsTransExtra.Fields("vchtype").Value = 11 Then
								cmp_rate = RsTransExtra.Fields("totalqty").Value * -1
							End If
							If RsTransExtra.Fields("vchtype").Value = 4 Then
								cmp_rate = RsTransExtra.Fields("totalqty").Value
							End If
						End If

						user_replyf(3 + VCHNOFOOTER) = "**** Total Qty = " & h.g(cmp_rate, g.ay.CurrencyDecimalPlace) & " Unit : Amt. = " & h.g(RsTransExtra.Fields("amount").Value, g.ay.CurrencyDecimalPlace) & " **** "
						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Chocolate
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
						MastList.Items.Add(lvi)

						RsTransExtra.MoveNext()
					Loop
				End If

				If ReportFilters.Item(9) = "Y" Then

					' After the loop the bill references are filtered with Reconstr, the selected
					' account predicate, instead of LedgerAmt as inside the loop.
					Sql = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & cmp_vchcode & " and mastercode " & Reconstr & " "

					RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)

					Do While Not RsTransExtra.EOF

						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""

						cmp_vchcodename = ""

						If Not IsDBNull(RsTransExtra.Fields("method").Value) Then
							cmp_vchcodename = cmp_vchcodename & RsTransExtra.Fields("method").Value & " : "
						End If
						If Not IsDBNull(RsTransExtra.Fields("refno").Value) Then
							cmp_vchcodename = cmp_vchcodename & RsTransExtra.Fields("refno").Value & " Amt. "
						End If

						If RsTransExtra.Fields("dc").Value = 1 Then
							If Not IsDBNull(RsTransExtra.Fields("amount").Value) Then
								cmp_vchcodename = cmp_vchcodename & h.g(RsTransExtra.Fields("amount").Value, g.ay.CurrencyDecimalPlace) & " Dr "
							End If
						Else
							If Not IsDBNull(RsTransExtra.Fields("amount").Value) Then
								cmp_vchcodename = cmp_vchcodename & h.g(RsTransExtra.Fields("amount").Value * -1, g.ay.CurrencyDecimalPlace) & " Cr "
							End If
						End If

						If Not IsDBNull(RsTransExtra.Fields("duedate").Value) Then
							If i.bkj.Comp_CompanyDateType = i.bkx Then
								cmp_vchcodename = cmp_vchcodename & " Due Date : " & i.[as](RsTransExtra.Fields("duedate").Value) & " ; "
							Else
								cmp_vchcodename = cmp_vchcodename & " Due Date : " & VB.Format(RsTransExtra.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
							End If
						End If

						user_replyf(3 + VCHNOFOOTER) = cmp_vchcodename

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Blue
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
						MastList.Items.Add(lvi)

						RsTransExtra.MoveNext()
					Loop
				End If

				If ReportFilters.Item(7) = "Y" Then

					Sql = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & cmp_vchcode & " )"

					RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)
					Dim fieldonsq As String = "aaaaaaaaaa"
					Do While Not RsTransExtra.EOF
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""

						fieldonsq = "op" & RsTransExtra.Fields("srno").Value

						Sql = "select " & fieldonsq & " as opt from  vchotherinfo  where  vchcode=" & cmp_vchcode & "  "
						Dim rsTransExtra1 As New ADODB.Recordset
						rsTransExtra1 = g.br.RunSqlQueryReturn(Sql, 1)
						If rsTransExtra1.RecordCount > 0 Then
							Do While Not rsTransExtra1.EOF
								If Len(Trim(rsTransExtra1.Fields("opt").Value)) > 0 Then

									user_replyf(3 + VCHNOFOOTER) = RsTransExtra.Fields("caption").Value & " : " & g.as.MasterOptFldCode2Name(rsTransExtra1.Fields("opt").Value)
									i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
									Dim lvi As New ListViewItem(user_replyf)
									lvi.ForeColor = Color.Chocolate
									lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
									MastList.Items.Add(lvi)
								End If

								rsTransExtra1.MoveNext()
							Loop
						End If
						RsTransExtra.MoveNext()
					Loop
				End If

				' After the loop the purchase bill rows are written before the cost center row,
				' while the flush inside the loop writes the cost center row first.
				If ReportFilters.Item(14) = "Y" Then

					Sql = "select purcBillNo,PurcBillDate  from  tran1 where vchtype in (" & VchType.Purchase & "," & VchType.Material_Receipt & ")" & " and vchcode=" & cmp_vchcode & " "

					RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)

					Do While Not RsTransExtra.EOF
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""

						If i.bkj.Comp_CompanyDateType = i.bkx Then
							user_replyf(3 + VCHNOFOOTER) = RsTransExtra.Fields("purcBillNo").Value & " ; Dated : " & i.[as](RsTransExtra.Fields("PurcBillDate").Value)
						Else
							user_replyf(3 + VCHNOFOOTER) = RsTransExtra.Fields("purcBillNo").Value & " ; Dated : " & VB.Format(RsTransExtra.Fields("PurcBillDate").Value, "dd-MM-yyyy")
						End If

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Chocolate
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
						MastList.Items.Add(lvi)

						RsTransExtra.MoveNext()
					Loop
				End If

				If (ReportFilters.Item(12) = "Y") Then
					Sql = "select top 1 mastercode2,(select name from master1 where code =  t.mastercode2) as CCName from TranCostCenter as t where vchcode = " & cmp_vchcode & " order by srno"
					RsTransExtra = g.br.RunSqlQueryReturn(Sql, 1)
					If RsTransExtra.RecordCount > 0 Then
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""

						If Not IsDBNull(RsTransExtra.Fields("CCName").Value) Then
							user_replyf(3 + VCHNOFOOTER) = "Cost Center : " & RsTransExtra.Fields("CCName").Value
						End If

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Chocolate
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srno & ";"
						MastList.Items.Add(lvi)

					End If
				End If

			End If


		ElseIf ReportFilters.Item(4) = "Full Voucher Details" Then

			' cmp_AccCode holds the selected account's code from the last row (t3.mastercode1),
			' and the bill-reference queries of this layout use it.
			Dim cmp_vchcode As Long = -9999
			Dim cmp_seriescode As Long = -9999
			Dim cmp_vchtype As Long = -9999
			Dim cmp_rate1 As Double = 0
			Dim cmp_rate As Double = 0
			Dim cmp_AccCode As Double = 0

			Dim CmpPdcdate As String = ""

			' tran2 is joined to itself on vchcode. t3 is the selected account's own line, which
			' the WHERE clause filters, and t2 runs over every line of the same voucher. Each
			' voucher touching the account therefore yields all its lines, and DISTINCT collapses
			' repeats when the account appears on several lines of the voucher.
			Commstr = " select distinct t2.dated, t2.SeriesCode, t2.vchno, t2.t1, t2.v22, t2.t22, " &
					  "t2.vchcode, t2.vchtype,t3.mastercode1 as AccCode, t2.mastercode1, t2.t3, t2.srno, t2.v3, t2.v8,tran1.Dated2 as pdcDate"

			Commstr = Commstr & ", (select top 1 printname from master1 where mastertype=21 and code<5000 and v1=t2.vchtype   ) as vchtypename"
			' partyname is the name of the account on each t2 line. It is the text shown in the
			' Account cell, followed by that line's v8.
			Commstr = Commstr & ", (select top 1 Name from master1 where code=t2.mastercode1) as partyname"
			' dramount, Cramount and Clamount are the sums of v6, v7 and v8 over the selected
			' account's lines in the voucher that share t2's trantype and date. Only the voucher's
			' first displayed row uses them. For example, account lines with v7 300 and v8 300 add
			' 300 to Credit and 300 to the balance.
			Commstr = Commstr & ", (select sum(t1.v6) from tran2 as t1 " &
								" where t1.mastercode1 = t3.mastercode1 " &
								" and t1.vchcode=t2.vchcode and t1.trantype=t2.trantype and t1.dated = t2.dated  ) as dramount"
			Commstr = Commstr & ", (select sum(t1.v7) from tran2 as t1 " &
								" where t1.mastercode1 = t3.mastercode1" &
								" and t1.vchcode=t2.vchcode and t1.trantype=t2.trantype and t1.dated = t2.dated  ) as Cramount"
			Commstr = Commstr & ", (select sum(t1.v8) from tran2 as t1 " &
								" where t1.mastercode1 = t3.mastercode1" &
								" and t1.vchcode=t2.vchcode and t1.trantype=t2.trantype and t1.dated = t2.dated  ) as Clamount "
			' Here tran1 is joined on vchcode alone, whereas the single-account query also matches
			' seriescode.
			Commstr = Commstr & " from ((tran2 as t2" & _
							   " left join tran2 as t3 on t3.vchcode = t2.vchcode)" & _
							   " left join tran1  on tran1.vchcode = t2.vchcode)" & _
							   "   where "

			' The account filter is on t3, the selected account's line, while trantype and branch
			' are tested on t2, the voucher line being listed.
			Commstr = Commstr & "   t3.mastercode1  " & Reconstr & " And t2.trantype in (0,1000,2000) " & BranchStr

			' The reconciliation filter tests the selected account's line (t3.v22). The Reconcile
			' column shows each listed line's own v22.
			If ReportFilters.Item(11) = "Reconciled Entries" Then
				Commstr = Commstr & " and t3.v22 in(-1,1) "
			ElseIf ReportFilters.Item(11) = "Un-Reconciled Entries" Then
				Commstr = Commstr & " and (t3.v22 not in(-1,1) or t3.v22 is null) "
			End If

			If Reconstr1.Trim <> "" Then
				Commstr = Commstr & "and t3.v24 " & Reconstr1
			End If
			' BETWEEN includes both the from and the to date.
			Commstr = Commstr & " and t2.dated Between   " & f.b(CDate(ReportFilters.Item(1)), 0, False) & "   and  " & f.b(CDate(ReportFilters.Item(2)), 0, False) & "   "
			' 16 flag for show unaproved voucher
			If ReportFilters.Item(15) = "N" Then
				Commstr = Commstr & " and  ( t2.t3 not like  'PDC'  or t2.t3 is null )    "
			End If
			If ReportFilters.Item(16) <> "Y" Then
				Commstr = Commstr & "  and (tran1.Approvalstatus = 0 or tran1.v40 <> 0) "
			End If
			' Sorting by dated, vchtype, vchno and then vchcode keeps one voucher's rows together
			' as long as all its lines share date, type and number. The first-row test and the
			' flush both depend on that grouping.
			Commstr = Commstr & " order by t2.dated,t2.vchtype,t2.vchno,t2.vchcode,t2.srno "

			RsAccountLedger = g.br.RunSqlQueryReturn(Commstr, 1)

			' cmp_srnoprev is the srno of a voucher's first row and is used in every Tag of that
			' voucher. vchcodeprevdated is a reusable text buffer for the Account cell, despite
			' its name. vchcodeprevnarr2 and vchcodeprevnarr3 hold narration1 and narration2.
			Dim cmp_srnoprev As Long = -9999
			Dim vchcodeprevdated As String = ""
			Dim vchcodeprevnarr2 As String = ""
			Dim vchcodeprevnarr3 As String = ""
			Dim currseq As Integer = 0

			Dim TransExtraSubLeder As New Recordset
			' This BeginUpdate pairs with the same EndUpdate after MyExit1 as in the
			' single-account layout.
			MastList.BeginUpdate()
			If RsAccountLedger.RecordCount > 0 Then
				Do While Not RsAccountLedger.EOF

					If i.bkj.reportAbort Then GoTo MyExit1

					PrgressBar.Value = (i.bki / (RsAccountLedger.RecordCount)) * 100
					i.bki += 1

					' Same scheme as the single-account layout: the previous voucher's details are
					' written when vchcode changes, and once more after the loop. Here currseq and
					' CmpPdcdate still hold the closing voucher's last row.
					If (cmp_vchcode <> RsAccountLedger.Fields("vchcode").Value) And (cmp_vchcode <> -9999) Then
						If currseq = 1 Then
							user_replyf(0) = ""
							user_replyf(0 + VCHNOFOOTER) = ""
							user_replyf(1 + VCHNOFOOTER) = ""
							user_replyf(2 + VCHNOFOOTER) = ""
							user_replyf(3 + VCHNOFOOTER) = ""
							user_replyf(4 + VCHNOFOOTER) = ""
							user_replyf(5 + VCHNOFOOTER) = ""
							user_replyf(6 + VCHNOFOOTER) = ""
							user_replyf(7 + VCHNOFOOTER) = ""
							user_replyf(8 + VCHNOFOOTER) = ""
							user_replyf(9 + VCHNOFOOTER) = ""
							' CmpPdcdate is the raw pdcDate value of the voucher's last row,
							' converted to text by string concatenation, not passed through the
							' date-style test.
							user_replyf(3 + VCHNOFOOTER) = "PDC Date : " & CmpPdcdate
							i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
							Dim lvi As New ListViewItem(user_replyf)
							lvi.ForeColor = Color.Chocolate
							' Extra rows are tagged with cmp_srnoprev, the srno of the voucher's
							' first row, not that of the line that triggered the flush.
							lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
							MastList.Items.Add(lvi)
						End If

						If ReportFilters.Item(5) = "Y" Then
							vchcodeprevnarr2 = ""
							vchcodeprevnarr3 = ""
							Commstr = "select narration1,narration2 from tran1 where  vchcode = " & cmp_vchcode & " "
							TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
							Do While Not TransExtraSubLeder.EOF
								If Not IsDBNull(TransExtraSubLeder.Fields("narration1").Value) Then
									vchcodeprevnarr2 = TransExtraSubLeder.Fields("narration1").Value
								End If
								If Not IsDBNull(TransExtraSubLeder.Fields("narration2").Value) Then
									vchcodeprevnarr3 = TransExtraSubLeder.Fields("narration2").Value
								End If
								TransExtraSubLeder.MoveNext()
							Loop
							user_replyf(0) = ""
							user_replyf(0 + VCHNOFOOTER) = ""
							user_replyf(1 + VCHNOFOOTER) = ""
							user_replyf(2 + VCHNOFOOTER) = ""
							user_replyf(3 + VCHNOFOOTER) = ""
							user_replyf(4 + VCHNOFOOTER) = ""
							user_replyf(5 + VCHNOFOOTER) = ""
							user_replyf(6 + VCHNOFOOTER) = ""
							user_replyf(7 + VCHNOFOOTER) = ""
							user_replyf(8 + VCHNOFOOTER) = ""
							user_replyf(9 + VCHNOFOOTER) = ""

							If VB.Len(Trim(vchcodeprevnarr2)) > 0 Then
								user_replyf(3 + VCHNOFOOTER) = vchcodeprevnarr2
								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Blue
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
								MastList.Items.Add(lvi)
							End If


							If VB.Len(Trim(vchcodeprevnarr3)) > 0 Then
								user_replyf(3 + VCHNOFOOTER) = vchcodeprevnarr3

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Blue
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
								MastList.Items.Add(lvi)
							End If
						End If

						If ReportFilters.Item(8) = "Y" Then
							Commstr = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
							Commstr = Commstr & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
							Commstr = Commstr & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
							Commstr = Commstr & " from tran2 where vchcode= " & cmp_vchcode & "  and trantype in (1,2) order by trantype,srno"

							TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)

							Do While Not TransExtraSubLeder.EOF

								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""

								vchcodeprevdated = ""
								cmp_rate = 0
								cmp_rate1 = 0

								If Not IsDBNull(TransExtraSubLeder.Fields("ItemName").Value) Then
									vchcodeprevdated = TransExtraSubLeder.Fields("ItemName").Value
								End If

								If TransExtraSubLeder.Fields("trantype").Value = 1 Then
									If Not IsDBNull(TransExtraSubLeder.Fields("v145").Value) Then
										cmp_rate = TransExtraSubLeder.Fields("v145").Value

										If TransExtraSubLeder.Fields("vchtype").Value = 9 Then
											cmp_rate = TransExtraSubLeder.Fields("v145").Value * -1
										End If
										If TransExtraSubLeder.Fields("vchtype").Value = 3 Then
											cmp_rate = TransExtraSubLeder.Fields("v145").Value
										End If
										If TransExtraSubLeder.Fields("vchtype").Value = 2 Then
											cmp_rate = TransExtraSubLeder.Fields("v145").Value
										End If
										If TransExtraSubLeder.Fields("vchtype").Value = 10 Then
											cmp_rate = TransExtraSubLeder.Fields("v145").Value * -1
										End If
										If TransExtraSubLeder.Fields("vchtype").Value = 11 Then
											cmp_rate = TransExtraSubLeder.Fields("v145").Value * -1
										End If
										If TransExtraSubLeder.Fields("vchtype").Value = 4 Then
											cmp_rate = TransExtraSubLeder.Fields("v145").Value
										End If

									End If

									vchcodeprevdated = vchcodeprevdated & " : " & h.g(cmp_rate, g.ay.CurrencyDecimalPlace)

									' AndAlso stops the division when the quantity is 0, so a zero
									' quantity leaves the rate at 0 instead of dividing by zero.
									If cmp_rate <> 0 AndAlso Not IsDBNull(TransExtraSubLeder.Fields("v151").Value) Then cmp_rate1 = CDbl(TransExtraSubLeder.Fields("v151").Value) / cmp_rate

									vchcodeprevdated = vchcodeprevdated & " @ " & h.g(cmp_rate1, g.ay.CurrencyDecimalPlace)

									If Not IsDBNull(TransExtraSubLeder.Fields("v151").Value) Then
										vchcodeprevdated = vchcodeprevdated & " = " & h.g(TransExtraSubLeder.Fields("v151").Value, g.ay.CurrencyDecimalPlace)
									End If

								ElseIf TransExtraSubLeder.Fields("trantype").Value = 2 Then
									If TransExtraSubLeder.Fields("v7").Value = 0 Then
										vchcodeprevdated = vchcodeprevdated & " " & h.g(TransExtraSubLeder.Fields("v1").Value + TransExtraSubLeder.Fields("v2").Value, g.ay.CurrencyDecimalPlace)
									ElseIf TransExtraSubLeder.Fields("v7").Value <> 0 Then
										If Not IsDBNull(TransExtraSubLeder.Fields("v7").Value) Then
											vchcodeprevdated = vchcodeprevdated & " @ " & h.g(TransExtraSubLeder.Fields("v7").Value, g.ay.CurrencyDecimalPlace)
										End If

										If Not IsDBNull(TransExtraSubLeder.Fields("v3").Value) Then
											If TransExtraSubLeder.Fields("v3").Value < 0 Then
												vchcodeprevdated = vchcodeprevdated & " % = " & h.g(TransExtraSubLeder.Fields("v3").Value * -1, g.ay.CurrencyDecimalPlace)
											Else
												vchcodeprevdated = vchcodeprevdated & " % = " & h.g(TransExtraSubLeder.Fields("v3").Value, g.ay.CurrencyDecimalPlace)
											End If
										End If
									End If
								End If

								user_replyf(3 + VCHNOFOOTER) = vchcodeprevdated
								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Chocolate
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
								MastList.Items.Add(lvi)


								TransExtraSubLeder.MoveNext()
							Loop

							user_replyf(0) = ""
							user_replyf(0 + VCHNOFOOTER) = ""
							user_replyf(1 + VCHNOFOOTER) = ""
							user_replyf(2 + VCHNOFOOTER) = ""
							user_replyf(3 + VCHNOFOOTER) = ""
							user_replyf(4 + VCHNOFOOTER) = ""
							user_replyf(5 + VCHNOFOOTER) = ""
							user_replyf(6 + VCHNOFOOTER) = ""
							user_replyf(7 + VCHNOFOOTER) = ""
							user_replyf(8 + VCHNOFOOTER) = ""
							user_replyf(9 + VCHNOFOOTER) = ""

							Commstr = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2  " & " where vchcode= " & cmp_vchcode & "  and trantype in (1)  group by vchcode,vchtype "
							TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
							Do While Not TransExtraSubLeder.EOF

								cmp_rate = 0
								If Not IsDBNull(TransExtraSubLeder.Fields("totalqty").Value) Then

									cmp_rate = TransExtraSubLeder.Fields("totalqty").Value
									If TransExtraSubLeder.Fields("vchtype").Value = 9 Then
										cmp_rate = TransExtraSubLeder.Fields("totalqty").Value * -1
									End If
									If TransExtraSubLeder.Fields("vchtype").Value = 3 Then
										cmp_rate = TransExtraSubLeder.Fields("totalqty").Value
									End If
									If TransExtraSubLeder.Fields("vchtype").Value = 2 Then
										cmp_rate = TransExtraSubLeder.Fields("totalqty").Value
									End If
									If TransExtraSubLeder.Fields("vchtype").Value = 10 Then
										cmp_rate = TransExtraSubLeder.Fields("totalqty").Value * -1
									End If
									If TransExtraSubLeder.Fields("vchtype").Value = 11 Then
										cmp_rate = TransExtraSubLeder.Fields("totalqty").Value * -1
									End If
									If TransExtraSubLeder.Fields("vchtype").Value = 4 Then
										cmp_rate = TransExtraSubLeder.Fields("totalqty").Value
									End If
								End If


								user_replyf(3 + VCHNOFOOTER) = "**** Total Qty = " & h.g(cmp_rate, g.ay.CurrencyDecimalPlace) & " Unit : Amt. = " & h.g(TransExtraSubLeder.Fields("amount").Value, g.ay.CurrencyDecimalPlace) & " **** "
								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Chocolate
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
								MastList.Items.Add(lvi)

								TransExtraSubLeder.MoveNext()
							Loop
						End If

						If ReportFilters.Item(9) = "Y" Then
							Commstr = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & cmp_vchcode & " and mastercode=" & cmp_AccCode & " "
							TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)

							Do While Not TransExtraSubLeder.EOF

								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""

								vchcodeprevdated = ""

								If Not IsDBNull(TransExtraSubLeder.Fields("method").Value) Then
									vchcodeprevdated = vchcodeprevdated & TransExtraSubLeder.Fields("method").Value & " : "
								End If
								If Not IsDBNull(TransExtraSubLeder.Fields("refno").Value) Then
									vchcodeprevdated = vchcodeprevdated & TransExtraSubLeder.Fields("refno").Value & " Amt. "
								End If

								If TransExtraSubLeder.Fields("dc").Value = 1 Then
									If Not IsDBNull(TransExtraSubLeder.Fields("amount").Value) Then
										vchcodeprevdated = vchcodeprevdated & h.g(TransExtraSubLeder.Fields("amount").Value, g.ay.CurrencyDecimalPlace) & " Dr "
									End If
								Else
									If Not IsDBNull(TransExtraSubLeder.Fields("amount").Value) Then
										vchcodeprevdated = vchcodeprevdated & h.g(TransExtraSubLeder.Fields("amount").Value * -1, g.ay.CurrencyDecimalPlace) & " Cr "
									End If
								End If

								If Not IsDBNull(TransExtraSubLeder.Fields("duedate").Value) Then
									If i.bkj.Comp_CompanyDateType = i.bkx Then
										vchcodeprevdated = vchcodeprevdated & " Due Date : " & i.[as](TransExtraSubLeder.Fields("duedate").Value) & " ; "
									Else
										vchcodeprevdated = vchcodeprevdated & " Due Date : " & VB.Format(TransExtraSubLeder.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
									End If
								End If

								user_replyf(3 + VCHNOFOOTER) = vchcodeprevdated

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Blue
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
								MastList.Items.Add(lvi)

								TransExtraSubLeder.MoveNext()
							Loop
						End If

						If ReportFilters.Item(7) = "Y" Then

							Commstr = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & cmp_vchcode & " )"

							TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
							Dim fieldonsq As String = "aaaaaaaaaa"
							Do While Not TransExtraSubLeder.EOF
								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""
								fieldonsq = "op" & TransExtraSubLeder.Fields("srno").Value

								Commstr = "select " & fieldonsq & " as opt from  vchotherinfo  where  vchcode=" & cmp_vchcode & "  "
								Dim rsTransExtra1 As New ADODB.Recordset
								rsTransExtra1 = g.br.RunSqlQueryReturn(Commstr, 1)
								If rsTransExtra1.RecordCount > 0 Then
									Do While Not rsTransExtra1.EOF
										If Len(Trim(rsTransExtra1.Fields("opt").Value)) > 0 Then
											user_replyf(3 + VCHNOFOOTER) = TransExtraSubLeder.Fields("caption").Value & " : " & g.as.MasterOptFldCode2Name(rsTransExtra1.Fields("opt").Value)
											i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
											Dim lvi As New ListViewItem(user_replyf)
											lvi.ForeColor = Color.Chocolate
											lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
											MastList.Items.Add(lvi)
										End If

										rsTransExtra1.MoveNext()
									Loop
								End If
								TransExtraSubLeder.MoveNext()
							Loop
						End If


						If (ReportFilters.Item(12) = "Y") Then
							Commstr = "select top 1 mastercode2,(select name from master1 where code =  t.mastercode2) as CCName from TranCostCenter as t where vchcode = " & cmp_vchcode & " order by srno"
							TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
							If TransExtraSubLeder.RecordCount > 0 Then
								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""
								If Not IsDBNull(TransExtraSubLeder.Fields("CCName").Value) Then
									user_replyf(3 + VCHNOFOOTER) = "Cost Center : " & TransExtraSubLeder.Fields("CCName").Value
								End If

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Chocolate
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
								MastList.Items.Add(lvi)

							End If
						End If

						If ReportFilters.Item(14) = "Y" Then

							Commstr = "select purcBillNo,PurcBillDate  from  tran1 where vchtype in (" & VchType.Purchase & "," & VchType.Material_Receipt & ")" & " and  vchcode=" & cmp_vchcode & " "

							TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)

							Do While Not TransExtraSubLeder.EOF
								user_replyf(0) = ""
								user_replyf(0 + VCHNOFOOTER) = ""
								user_replyf(1 + VCHNOFOOTER) = ""
								user_replyf(2 + VCHNOFOOTER) = ""
								user_replyf(3 + VCHNOFOOTER) = ""
								user_replyf(4 + VCHNOFOOTER) = ""
								user_replyf(5 + VCHNOFOOTER) = ""
								user_replyf(6 + VCHNOFOOTER) = ""
								user_replyf(7 + VCHNOFOOTER) = ""
								user_replyf(8 + VCHNOFOOTER) = ""
								user_replyf(9 + VCHNOFOOTER) = ""

								If i.bkj.Comp_CompanyDateType = i.bkx Then
									user_replyf(3 + VCHNOFOOTER) = TransExtraSubLeder.Fields("purcBillNo").Value & " ; Dated : " & i.[as](TransExtraSubLeder.Fields("PurcBillDate").Value)
								Else
									user_replyf(3 + VCHNOFOOTER) = TransExtraSubLeder.Fields("purcBillNo").Value & " ; Dated : " & VB.Format(TransExtraSubLeder.Fields("PurcBillDate").Value, "dd-MM-yyyy")
								End If

								i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
								Dim lvi As New ListViewItem(user_replyf)
								lvi.ForeColor = Color.Chocolate
								lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
								MastList.Items.Add(lvi)

								TransExtraSubLeder.MoveNext()
							Loop
						End If
					End If

					user_replyf(0) = ""
					user_replyf(0 + VCHNOFOOTER) = ""
					user_replyf(1 + VCHNOFOOTER) = ""
					user_replyf(2 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = ""
					user_replyf(4 + VCHNOFOOTER) = ""
					user_replyf(5 + VCHNOFOOTER) = ""
					user_replyf(6 + VCHNOFOOTER) = ""
					user_replyf(7 + VCHNOFOOTER) = ""
					user_replyf(8 + VCHNOFOOTER) = ""
					user_replyf(9 + VCHNOFOOTER) = ""

					' currseq is this layout's PDC flag. It is reset on every row, so after the
					' loop it describes the final row.
					currseq = 0

					If Not IsDBNull(RsAccountLedger.Fields("t3").Value) Then
						If RsAccountLedger.Fields("t3").Value = "PDC" Then
							currseq = 1
						End If
					End If

					CmpPdcdate = ""
					If (currseq = 1) Then
						If Not IsDBNull(RsAccountLedger.Fields("pdcDate").Value) Then
							CmpPdcdate = RsAccountLedger.Fields("pdcDate").Value
						End If
					End If

					vchcodeprevdated = ""
					' The first row of a voucher carries the date, a short type name, the number
					' and the voucher-level Debit, Credit and balance figures. Every later row of
					' the voucher shows only its line's party and amount.
					If cmp_vchcode <> RsAccountLedger.Fields("vchcode").Value Then

						If Not IsDBNull(RsAccountLedger.Fields("dated").Value) Then
							If currseq = 1 Then
								If i.bkj.Comp_CompanyDateType = i.bkx Then
									user_replyf(0 + VCHNOFOOTER) = i.[as](RsAccountLedger.Fields("dated").Value) & "*"
								Else
									user_replyf(0 + VCHNOFOOTER) = VB.Format(RsAccountLedger.Fields("dated").Value, "dd-MM-yyyy") & "*"
								End If
							Else
								If i.bkj.Comp_CompanyDateType = i.bkx Then
									user_replyf(0 + VCHNOFOOTER) = i.[as](RsAccountLedger.Fields("dated").Value)
								Else
									user_replyf(0 + VCHNOFOOTER) = VB.Format(RsAccountLedger.Fields("dated").Value, "dd-MM-yyyy")
								End If
							End If
						End If

						If Not IsDBNull(RsAccountLedger.Fields("vchtype").Value) Then
							' The Type column here comes from Vchtype2ShortName of the vchtype,
							' not from the series alias used in the single-account layout.
							user_replyf(1 + VCHNOFOOTER) = g.as.Vchtype2ShortName(RsAccountLedger.Fields("vchtype").Value)
						End If
						If Not IsDBNull(RsAccountLedger.Fields("vchno").Value) Then
							user_replyf(2 + VCHNOFOOTER) = Trim(RsAccountLedger.Fields("vchno").Value)
						End If
						If Not IsDBNull(RsAccountLedger.Fields("partyname").Value) Then
							vchcodeprevdated = RsAccountLedger.Fields("partyname").Value
						End If
						' A negative v8 is shown negated with " Dr" and any other value with "
						' Cr". A line of Cash with v8 = -500 reads "Cash : 500 Dr", with the
						' number passed through h.g.
						If RsAccountLedger.Fields("v8").Value < 0 Then
							vchcodeprevdated = vchcodeprevdated & " : " & h.g(RsAccountLedger.Fields("v8").Value * -1, g.ay.CurrencyDecimalPlace) & " Dr"
						Else
							vchcodeprevdated = vchcodeprevdated & " : " & h.g(RsAccountLedger.Fields("v8").Value, g.ay.CurrencyDecimalPlace) & " Cr"
						End If

						user_replyf(3 + VCHNOFOOTER) = vchcodeprevdated
						' Because the sums are taken only on the first row, each voucher adds its
						' account total to the footer and the balance exactly once, however many
						' lines it lists.
						If Not IsDBNull(RsAccountLedger.Fields("dramount").Value) Then
							user_replyf(4 + VCHNOFOOTER) = h.g(RsAccountLedger.Fields("dramount").Value, g.ay.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(4 + VCHNOFOOTER))) = 0 Then Throw_Total_Footer(4 + VCHNOFOOTER) = 0
							Throw_Total_Footer(4 + VCHNOFOOTER) = h.g(CDbl(Throw_Total_Footer(4 + VCHNOFOOTER)) + CDbl(RsAccountLedger.Fields("dramount").Value), g.ay.CurrencyDecimalPlace)
						End If

						If Not IsDBNull(RsAccountLedger.Fields("Cramount").Value) Then
							user_replyf(5 + VCHNOFOOTER) = h.g(RsAccountLedger.Fields("Cramount").Value, g.ay.CurrencyDecimalPlace)
							If Len(Trim(Throw_Total_Footer(5 + VCHNOFOOTER))) = 0 Then Throw_Total_Footer(5 + VCHNOFOOTER) = 0
							Throw_Total_Footer(5 + VCHNOFOOTER) = h.g(CDbl(Throw_Total_Footer(5 + VCHNOFOOTER)) + CDbl(RsAccountLedger.Fields("Cramount").Value), g.ay.CurrencyDecimalPlace)
						End If
						If Not IsDBNull(RsAccountLedger.Fields("Clamount").Value) Then
							ClosingAmt = ClosingAmt + CDbl(RsAccountLedger.Fields("Clamount").Value)
						End If

						' Unlike the single-account layout, this layout always uses the Dr/Cr form
						' and ignores the "Show DrCr" setting.
						If ClosingAmt < 0 Then
							user_replyf(6 + VCHNOFOOTER) = h.g(ClosingAmt * -1, g.ay.CurrencyDecimalPlace) & " Dr"
							Lbl_Footer4.Text = "Closing Amt. : " & h.g(ClosingAmt * -1, g.ay.CurrencyDecimalPlace) & " Dr"
						Else
							user_replyf(6 + VCHNOFOOTER) = h.g(ClosingAmt, g.ay.CurrencyDecimalPlace) & " Cr"
							Lbl_Footer4.Text = "Closing Amt. : " & h.g(ClosingAmt, g.ay.CurrencyDecimalPlace) & " Cr"
						End If

						Dim sc As Integer = 7
						If ReportFilters.Item(10) = "Y" Then
							If Not IsDBNull(RsAccountLedger.Fields("v22").Value) Then
								If RsAccountLedger.Fields("v22").Value = -1 Then
									user_replyf(sc + VCHNOFOOTER) = "Yes"
									sc = sc + 1
								Else
									user_replyf(sc + VCHNOFOOTER) = "No"
									sc = sc + 1
								End If
							Else
								user_replyf(sc + VCHNOFOOTER) = "No"
								sc = sc + 1
							End If
							If Not IsDBNull(RsAccountLedger.Fields("t22").Value) Then
								user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("t22").Value
							End If
							sc = sc + 1
						End If
						' The short narration is the listed line's own t1, with no fallback to
						' other lines.
						If ReportFilters.Item(6) = "Y" Then
							If Not IsDBNull(RsAccountLedger.Fields("t1").Value) Then
								user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("t1").Value
							End If
						End If

						' cmp_srnoprev changes only on a voucher's first row, so the Tag of every
						' later row of that voucher repeats this srno.
						cmp_srnoprev = RsAccountLedger.Fields("srno").Value

					Else

						' A continuation row blanks the marker, Date, Type and Vch No cells, so
						' only the indented line text and its reconcile and narration cells show.
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""

						If Not IsDBNull(RsAccountLedger.Fields("partyname").Value) Then
							vchcodeprevdated = RsAccountLedger.Fields("partyname").Value
						End If
						If RsAccountLedger.Fields("v8").Value < 0 Then
							vchcodeprevdated = vchcodeprevdated & " : " & h.g(RsAccountLedger.Fields("v8").Value * -1, g.ay.CurrencyDecimalPlace) & " Dr"
						Else
							vchcodeprevdated = vchcodeprevdated & " : " & h.g(RsAccountLedger.Fields("v8").Value, g.ay.CurrencyDecimalPlace) & " Cr"
						End If

						user_replyf(3 + VCHNOFOOTER) = vchcodeprevdated

						' Debit, Credit and Balance are blanked on continuation rows because the
						' voucher's amounts were already counted on its first row.
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""

						Dim sc As Integer = 7
						If ReportFilters.Item(10) = "Y" Then
							If Not IsDBNull(RsAccountLedger.Fields("v22").Value) Then
								If RsAccountLedger.Fields("v22").Value = -1 Then
									user_replyf(sc + VCHNOFOOTER) = "Yes"
									sc = sc + 1
								Else
									user_replyf(sc + VCHNOFOOTER) = "No"
									sc = sc + 1
								End If
							Else
								user_replyf(sc + VCHNOFOOTER) = "No"
								sc = sc + 1
							End If
							If Not IsDBNull(RsAccountLedger.Fields("t22").Value) Then
								user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("t22").Value
							End If
							sc = sc + 1
						End If
						If ReportFilters.Item(6) = "Y" Then
							If Not IsDBNull(RsAccountLedger.Fields("t1").Value) Then
								user_replyf(sc + VCHNOFOOTER) = RsAccountLedger.Fields("t1").Value
							End If
						End If
					End If


					' The keys are recorded after the row is built, so the next row's vchcode
					' comparison, and the flush it may trigger, refer to this voucher.
					cmp_vchcode = RsAccountLedger.Fields("vchcode").Value
					' The bill references filter masteropening by this account code.
					cmp_AccCode = RsAccountLedger.Fields("AccCode").Value
					cmp_seriescode = RsAccountLedger.Fields("seriescode").Value
					cmp_vchtype = RsAccountLedger.Fields("vchtype").Value

					' Every row of this layout is added, including lines whose v8 is 0. The Tag
					' uses the voucher's first srno.
					i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
					Dim lvi11 As New ListViewItem(user_replyf)
					lvi11.Tag = RsAccountLedger.Fields("Vchcode").Value & ";" & RsAccountLedger.Fields("seriescode").Value & ";" & RsAccountLedger.Fields("vchtype").Value & ";" & cmp_srnoprev & ";"
					MastList.Items.Add(lvi11)

					RsAccountLedger.MoveNext()
				Loop

				' This is the final flush for the last voucher. It uses currseq, CmpPdcdate,
				' cmp_AccCode and cmp_srnoprev as the last row left them.
				If currseq = 1 Then
					user_replyf(0) = ""
					user_replyf(0 + VCHNOFOOTER) = ""
					user_replyf(1 + VCHNOFOOTER) = ""
					user_replyf(2 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = ""
					user_replyf(4 + VCHNOFOOTER) = ""
					user_replyf(5 + VCHNOFOOTER) = ""
					user_replyf(6 + VCHNOFOOTER) = ""
					user_replyf(7 + VCHNOFOOTER) = ""
					user_replyf(8 + VCHNOFOOTER) = ""
					user_replyf(9 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = "PDC Date : " & CmpPdcdate
					i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
					Dim lvi As New ListViewItem(user_replyf)
					lvi.ForeColor = Color.Chocolate
					lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
					MastList.Items.Add(lvi)
				End If

				If ReportFilters.Item(5) = "Y" Then
					vchcodeprevnarr2 = ""
					vchcodeprevnarr3 = ""
					Commstr = "select narration1,narration2 from tran1 where  vchcode = " & cmp_vchcode & " "
					TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
					Do While Not TransExtraSubLeder.EOF
						If Not IsDBNull(TransExtraSubLeder.Fields("narration1").Value) Then
							vchcodeprevnarr2 = TransExtraSubLeder.Fields("narration1").Value
						End If
						If Not IsDBNull(TransExtraSubLeder.Fields("narration2").Value) Then
							vchcodeprevnarr3 = TransExtraSubLeder.Fields("narration2").Value
						End If
						TransExtraSubLeder.MoveNext()
					Loop
					user_replyf(0) = ""
					user_replyf(0 + VCHNOFOOTER) = ""
					user_replyf(1 + VCHNOFOOTER) = ""
					user_replyf(2 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = ""
					user_replyf(4 + VCHNOFOOTER) = ""
					user_replyf(5 + VCHNOFOOTER) = ""
					user_replyf(6 + VCHNOFOOTER) = ""
					user_replyf(7 + VCHNOFOOTER) = ""
					user_replyf(8 + VCHNOFOOTER) = ""
					user_replyf(9 + VCHNOFOOTER) = ""

					If VB.Len(Trim(vchcodeprevnarr2)) > 0 Then
						user_replyf(3 + VCHNOFOOTER) = vchcodeprevnarr2

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Blue
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
						MastList.Items.Add(lvi)
					End If

					If VB.Len(Trim(vchcodeprevnarr3)) > 0 Then
						user_replyf(3 + VCHNOFOOTER) = vchcodeprevnarr3

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Blue
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
						MastList.Items.Add(lvi)
					End If
				End If

				If ReportFilters.Item(8) = "Y" Then
					Commstr = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
					Commstr = Commstr & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
					Commstr = Commstr & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
					Commstr = Commstr & " from tran2 where vchcode= " & cmp_vchcode & "  and trantype in (1,2) order by trantype,srno"

					TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)

					Do While Not TransExtraSubLeder.EOF
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""

						vchcodeprevdated = ""
						cmp_rate = 0
						cmp_rate1 = 0

						If Not IsDBNull(TransExtraSubLeder.Fields("ItemName").Value) Then
							vchcodeprevdated = TransExtraSubLeder.Fields("ItemName").Value
						End If

						If TransExtraSubLeder.Fields("trantype").Value = 1 Then
							If Not IsDBNull(TransExtraSubLeder.Fields("v145").Value) Then
								cmp_rate = TransExtraSubLeder.Fields("v145").Value

								If TransExtraSubLeder.Fields("vchtype").Value = 9 Then
									cmp_rate = TransExtraSubLeder.Fields("v145").Value * -1
								End If
								If TransExtraSubLeder.Fields("vchtype").Value = 3 Then
									cmp_rate = TransExtraSubLeder.Fields("v145").Value
								End If
								If TransExtraSubLeder.Fields("vchtype").Value = 2 Then
									cmp_rate = TransExtraSubLeder.Fields("v145").Value
								End If
								If TransExtraSubLeder.Fields("vchtype").Value = 10 Then
									cmp_rate = TransExtraSubLeder.Fields("v145").Value * -1
								End If
								If TransExtraSubLeder.Fields("vchtype").Value = 11 Then
									cmp_rate = TransExtraSubLeder.Fields("v145").Value * -1
								End If
								If TransExtraSubLeder.Fields("vchtype").Value = 4 Then
									cmp_rate = TransExtraSubLeder.Fields("v145").Value
								End If

							End If

							vchcodeprevdated = vchcodeprevdated & " : " & h.g(cmp_rate, g.ay.CurrencyDecimalPlace)

							If cmp_rate <> 0 AndAlso Not IsDBNull(TransExtraSubLeder.Fields("v151").Value) Then cmp_rate1 = CDbl(TransExtraSubLeder.Fields("v151").Value) / cmp_rate

							vchcodeprevdated = vchcodeprevdated & " @ " & h.g(cmp_rate1, g.ay.CurrencyDecimalPlace)

							If Not IsDBNull(TransExtraSubLeder.Fields("v151").Value) Then
								vchcodeprevdated = vchcodeprevdated & " = " & h.g(TransExtraSubLeder.Fields("v151").Value, g.ay.CurrencyDecimalPlace)
							End If

						ElseIf TransExtraSubLeder.Fields("trantype").Value = 2 Then
							If TransExtraSubLeder.Fields("v7").Value = 0 Then
								vchcodeprevdated = vchcodeprevdated & " " & h.g(TransExtraSubLeder.Fields("v1").Value + TransExtraSubLeder.Fields("v2").Value, g.ay.CurrencyDecimalPlace)
							ElseIf TransExtraSubLeder.Fields("v7").Value <> 0 Then
								If Not IsDBNull(TransExtraSubLeder.Fields("v7").Value) Then
									vchcodeprevdated = vchcodeprevdated & " @ " & h.g(TransExtraSubLeder.Fields("v7").Value, g.ay.CurrencyDecimalPlace)
								End If

								If Not IsDBNull(TransExtraSubLeder.Fields("v3").Value) Then
									If TransExtraSubLeder.Fields("v3").Value < 0 Then
										vchcodeprevdated = vchcodeprevdated & " % = " & h.g(TransExtraSubLeder.Fields("v3").Value * -1, g.ay.CurrencyDecimalPlace)
									Else
										vchcodeprevdated = vchcodeprevdated & " % = " & h.g(TransExtraSubLeder.Fields("v3").Value, g.ay.CurrencyDecimalPlace)
									End If
								End If
							End If
						End If

						user_replyf(3 + VCHNOFOOTER) = vchcodeprevdated
						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Chocolate
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
						MastList.Items.Add(lvi)
						TransExtraSubLeder.MoveNext()
					Loop

					user_replyf(0) = ""
					user_replyf(0 + VCHNOFOOTER) = ""
					user_replyf(1 + VCHNOFOOTER) = ""
					user_replyf(2 + VCHNOFOOTER) = ""
					user_replyf(3 + VCHNOFOOTER) = ""
					user_replyf(4 + VCHNOFOOTER) = ""
					user_replyf(5 + VCHNOFOOTER) = ""
					user_replyf(6 + VCHNOFOOTER) = ""
					user_replyf(7 + VCHNOFOOTER) = ""
					user_replyf(8 + VCHNOFOOTER) = ""
					user_replyf(9 + VCHNOFOOTER) = ""

					Commstr = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2  " & " where vchcode= " & cmp_vchcode & "  and trantype in (1)  group by vchcode,vchtype "
					TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
					Do While Not TransExtraSubLeder.EOF

						cmp_rate = 0
						If Not IsDBNull(TransExtraSubLeder.Fields("totalqty").Value) Then

							cmp_rate = TransExtraSubLeder.Fields("totalqty").Value
							If TransExtraSubLeder.Fields("vchtype").Value = 9 Then
								cmp_rate = TransExtraSubLeder.Fields("totalqty").Value * -1
							End If
							If TransExtraSubLeder.Fields("vchtype").Value = 3 Then
								cmp_rate = TransExtraSubLeder.Fields("totalqty").Value
							End If
							If TransExtraSubLeder.Fields("vchtype").Value = 2 Then
								cmp_rate = TransExtraSubLeder.Fields("totalqty").Value
							End If
							If TransExtraSubLeder.Fields("vchtype").Value = 10 Then
								cmp_rate = TransExtraSubLeder.Fields("totalqty").Value * -1
							End If
							If TransExtraSubLeder.Fields("vchtype").Value = 11 Then
								cmp_rate = TransExtraSubLeder.Fields("totalqty").Value * -1
							End If
							If TransExtraSubLeder.Fields("vchtype").Value = 4 Then
								cmp_rate = TransExtraSubLeder.Fields("totalqty").Value
							End If
						End If


						user_replyf(3 + VCHNOFOOTER) = "**** Total Qty = " & h.g(cmp_rate, g.ay.CurrencyDecimalPlace) & " Unit : Amt. = " & h.g(TransExtraSubLeder.Fields("amount").Value, g.ay.CurrencyDecimalPlace) & " **** "
						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Chocolate
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
						MastList.Items.Add(lvi)
						TransExtraSubLeder.MoveNext()
					Loop
				End If

				If ReportFilters.Item(9) = "Y" Then
					Commstr = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & cmp_vchcode & " and mastercode=" & cmp_AccCode & " "

					TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
					Do While Not TransExtraSubLeder.EOF
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""
						vchcodeprevdated = ""
						If Not IsDBNull(TransExtraSubLeder.Fields("method").Value) Then
							vchcodeprevdated = vchcodeprevdated & TransExtraSubLeder.Fields("method").Value & " : "
						End If
						If Not IsDBNull(TransExtraSubLeder.Fields("refno").Value) Then
							vchcodeprevdated = vchcodeprevdated & TransExtraSubLeder.Fields("refno").Value & " Amt. "
						End If
						If TransExtraSubLeder.Fields("dc").Value = 1 Then
							If Not IsDBNull(TransExtraSubLeder.Fields("amount").Value) Then
								vchcodeprevdated = vchcodeprevdated & h.g(TransExtraSubLeder.Fields("amount").Value, g.ay.CurrencyDecimalPlace) & " Dr "
							End If
						Else
							If Not IsDBNull(TransExtraSubLeder.Fields("amount").Value) Then
								vchcodeprevdated = vchcodeprevdated & h.g(TransExtraSubLeder.Fields("amount").Value * -1, g.ay.CurrencyDecimalPlace) & " Cr "
							End If
						End If
						If Not IsDBNull(TransExtraSubLeder.Fields("duedate").Value) Then
							If i.bkj.Comp_CompanyDateType = i.bkx Then
								vchcodeprevdated = vchcodeprevdated & " Due Date : " & i.[as](TransExtraSubLeder.Fields("duedate").Value) & " ; "
							Else
								vchcodeprevdated = vchcodeprevdated & " Due Date : " & VB.Format(TransExtraSubLeder.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
							End If
						End If
						user_replyf(3 + VCHNOFOOTER) = vchcodeprevdated
						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Blue
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
						MastList.Items.Add(lvi)
						TransExtraSubLeder.MoveNext()
					Loop
				End If
				If ReportFilters.Item(7) = "Y" Then
					Commstr = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & cmp_vchcode & " )"

					TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
					Dim fieldonsq As String = "aaaaaaaaaa"
					Do While Not TransExtraSubLeder.EOF
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""
						fieldonsq = "op" & TransExtraSubLeder.Fields("srno").Value

						Commstr = "select " & fieldonsq & " as opt from  vchotherinfo  where  vchcode=" & cmp_vchcode & "  "
						Dim rsTransExtra1 As New ADODB.Recordset
						rsTransExtra1 = g.br.RunSqlQueryReturn(Commstr, 1)
						If rsTransExtra1.RecordCount > 0 Then
							Do While Not rsTransExtra1.EOF
								If Len(Trim(rsTransExtra1.Fields("opt").Value)) > 0 Then
									user_replyf(3 + VCHNOFOOTER) = TransExtraSubLeder.Fields("caption").Value & " : " & g.as.MasterOptFldCode2Name(rsTransExtra1.Fields("opt").Value)
									i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
									Dim lvi As New ListViewItem(user_replyf)
									lvi.ForeColor = Color.Chocolate
									lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
									MastList.Items.Add(lvi)
								End If
								rsTransExtra1.MoveNext()
							Loop
						End If
						TransExtraSubLeder.MoveNext()
					Loop
				End If

				If (ReportFilters.Item(12) = "Y") Then
					Commstr = "select top 1 mastercode2,(select name from master1 where code =  t.mastercode2) as CCName from TranCostCenter as t where vchcode = " & cmp_vchcode & " order by srno"
					TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)
					If TransExtraSubLeder.RecordCount > 0 Then
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""
						If Not IsDBNull(TransExtraSubLeder.Fields("CCName").Value) Then
							user_replyf(3 + VCHNOFOOTER) = "Cost Center : " & TransExtraSubLeder.Fields("CCName").Value
						End If

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Chocolate
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
						MastList.Items.Add(lvi)

					End If
				End If

				If ReportFilters.Item(14) = "Y" Then

					Commstr = "select purcBillNo,PurcBillDate  from  tran1 where vchtype in (" & VchType.Purchase & "," & VchType.Material_Receipt & ")" & " and  vchcode=" & cmp_vchcode & " "

					TransExtraSubLeder = g.br.RunSqlQueryReturn(Commstr, 1)

					Do While Not TransExtraSubLeder.EOF
						user_replyf(0) = ""
						user_replyf(0 + VCHNOFOOTER) = ""
						user_replyf(1 + VCHNOFOOTER) = ""
						user_replyf(2 + VCHNOFOOTER) = ""
						user_replyf(3 + VCHNOFOOTER) = ""
						user_replyf(4 + VCHNOFOOTER) = ""
						user_replyf(5 + VCHNOFOOTER) = ""
						user_replyf(6 + VCHNOFOOTER) = ""
						user_replyf(7 + VCHNOFOOTER) = ""
						user_replyf(8 + VCHNOFOOTER) = ""
						user_replyf(9 + VCHNOFOOTER) = ""

						If i.bkj.Comp_CompanyDateType = i.bkx Then
							user_replyf(3 + VCHNOFOOTER) = TransExtraSubLeder.Fields("purcBillNo").Value & " ; Dated : " & i.[as](TransExtraSubLeder.Fields("PurcBillDate").Value)
						Else
							user_replyf(3 + VCHNOFOOTER) = TransExtraSubLeder.Fields("purcBillNo").Value & " ; Dated : " & VB.Format(TransExtraSubLeder.Fields("PurcBillDate").Value, "dd-MM-yyyy")
						End If

						i.av(MastList, user_replyf, 0, 1, 1, 1, 0)
						Dim lvi As New ListViewItem(user_replyf)
						lvi.ForeColor = Color.Chocolate
						lvi.Tag = cmp_vchcode & ";" & cmp_seriescode & ";" & cmp_vchtype & ";" & cmp_srnoprev & ";"
						MastList.Items.Add(lvi)
						TransExtraSubLeder.MoveNext()
					Loop
				End If
			End If
		End If
' Both layouts reach this label, whether they finish normally or abort at the top of a loop. The
' totals and the legend are therefore still produced for a partial list.
MyExit1:
		' Throw_Total_Footer is replaced by whatever i.ax returns for the finished list, and
		' because the parameter is ByRef the caller receives that array.
		Throw_Total_Footer = i.ax(MastList, Throw_Total_Footer)

		' EndUpdate resumes painting and shows every item added since BeginUpdate in one redraw.
		MastList.EndUpdate()

		' The legend is shown only when unapproved vouchers were requested, which is also the only
		' case in which maroon rows and "*" markers can appear.
		If ReportFilters.Item(16) = "Y" Then
			Lbl_Footer3.Text = " * Unapproved Voucher "
			Lbl_Footer3.ForeColor = Color.Maroon
		End If

' Both the early exit and the normal end set tmpentercnt and reportAbort to True and hide the
' progress bar here.
MyExit:
		i.bkj.tmpentercnt = True
		i.bkj.reportAbort = True
		PrgressBar.Visible = False
		Application.DoEvents()
		' Debug.Print is a System.Diagnostics.Debug call, so it writes the finishing time only in
		' builds where DEBUG is defined.
		Debug.Print(VB.Now)

	End Sub


End Class
