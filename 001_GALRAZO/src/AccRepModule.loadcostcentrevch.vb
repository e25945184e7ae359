' Builds a voucher-type by cost-centre summary in a ListView for the date range held in the first
' two ReportFilters entries. A first query totals each voucher type's negative and non-negative
' trancostcenter values in that range. For each type, a second query sums values per account, and
' each account becomes a row with a debit or credit amount and a running nett balance, followed by
' a total row taken from the first query's sums. Column totals build up in the caller's
' Throw_Total_Footer array. ReportReload and the StockValuationReport.ReportOptions flags link
' repeated calls: a second call while RefreshReport is checked only sets the flags and hides the
' progress bar.
Option Strict Off
Option Explicit On

Partial Public Class AccRepModule
	
	''' <summary>
	''' Most controls are filled in place. ReportFilters must hold the start and end dates at
	''' indexes 0 and 1 as values CDate accepts, and Throw_Total_Footer needs entries up to index 4,
	''' since indexes 2 to 4 are written.
	''' </summary>
	Public Sub loadcostcentrevch(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
		
		Dim display() As String
		Dim l_lst_Printlist As ListViewItem
		Dim Rs_card As ADODB.Recordset
		Dim sqlstring As String
		Dim LastName As Object
		Dim credit As Object
		Dim debit As Object
		Dim Indent As Double
		Dim amount1 As Double
		Dim Rs_Master As ADODB.Recordset
		Dim CostCentre As String
		Dim Numerator As Double
		Dim balamount As Double
		Dim NettAmt As Double
		' When an earlier call has already set ReportReload and refresh is checked, the list is
		' left as it is and only the flags set at the end of a full run are applied.
		If (RefreshReport.Checked And ReportReload = True) Then
			StockValuationReport.ReportOptions.tmpentercnt = True
			StockValuationReport.ReportOptions.reportAbort = True
			PrgressBar.Visible = False
			System.Windows.Forms.Application.DoEvents()
			Exit Sub
		End If
		
		' Set before any work, so the next call with RefreshReport checked takes the early exit
		' above.
		ReportReload = True
		LableHading.Text = "Voucher Type - Cost Centre Summary"
		
		MastList.Items.Clear()
		MastList.Columns.Clear()
		
		MastList.Refresh()
		
		Call StockValuationReport.setTopHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
		
		MastList.Columns.Add("Type", 200, System.Windows.Forms.HorizontalAlignment.Left)
		MastList.Columns.Add("Cost Centre", 350, System.Windows.Forms.HorizontalAlignment.Left)
		MastList.Columns.Add("Debit Bal.", 150, System.Windows.Forms.HorizontalAlignment.Right)
		MastList.Columns.Add("Credit Bal.", 150, System.Windows.Forms.HorizontalAlignment.Right)
		MastList.Columns.Add("Nett. Bal.", 150, System.Windows.Forms.HorizontalAlignment.Right)
		
		
		MastList.View = System.Windows.Forms.View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True
		
		Call StockValuationReport.ManualHeader("costcentrevch", MastList)
		
		' The header shows the range in the company's financial-date display when the company date
		' type matches DateFormatTag, otherwise as plain dd-MM-yyyy.
		If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
			Lbl_Header5.Text = "From : " & StockValuationReport.DisplayFinDate(CDate(ReportFilters.Item(0))) & " To : " & StockValuationReport.DisplayFinDate(CDate(ReportFilters.Item(1)))
		Else
			Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
		End If
		
		' Only indexes 0 to 4 are used, one per column; the same array is reused for every row, so
		' each row clears all five before filling them.
		ReDim display(10)
		
		debit = 0
		credit = 0
		' Per voucher type, drbal sums only negative values and crbal only zero or positive
		' values, both within the same inclusive date range as the outer where clause, so drbal is
		' negative or null.
		sqlstring = "select vchtype as name,(select sum(value1) from trancostcenter as t where t.vchtype=trancostcenter.vchtype and t.value1<0 and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(0)), 0, False) & " and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & ") as drbal,(select sum(value1) from trancostcenter as t where t.vchtype=trancostcenter.vchtype and t.value1>=0 and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(0)), 0, False) & " and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & ") as crbal from trancostcenter"
		sqlstring = sqlstring & " where" & " dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(0)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & ""
		sqlstring = sqlstring & " group by vchtype"
		Rs_card = New ADODB.Recordset
		Rs_card = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring, 1)
		
		While Not Rs_card.EOF
			
			If IsDBNull(Rs_card.Fields("drbal").Value) Then
				debit = 0
			Else
				' A null sum means no values of that sign and becomes 0; drbal is negated so debit
				' holds a positive amount, e.g. drbal -250 gives debit 250.
				debit = NumberToWords.FormatAmount(CDbl(Rs_card.Fields("drbal").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
			End If
			If IsDBNull(Rs_card.Fields("crbal").Value) Then
				credit = 0
			Else
				credit = NumberToWords.FormatAmount(CDbl(Rs_card.Fields("crbal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
			End If
			
			' Reset for each voucher type, so the running balance and the first-row flag start
			' fresh per type.
			balamount = 0
			NettAmt = 0
			amount1 = 0
			Numerator = 0
			Indent = 0
			
			' Gives one row per account code and voucher type, with the name looked up in master1
			' by mastercode2; the type value from the first recordset is placed straight into the
			' SQL text.
			sqlstring = "SELECT mastercode2,(select name from master1 as m where m.code=trancostcenter.mastercode2) as accname,sum(value1) as amount,vchtype from trancostcenter"
			sqlstring = sqlstring & " where " & " dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(0)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & ""
			sqlstring = sqlstring & " and vchtype in(" & Rs_card.Fields("name").Value & ") group by mastercode2,vchtype"
			Rs_Master = New ADODB.Recordset
			Rs_Master = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring, 1)
			CostCentre = ""
			
			' ProgressCounter lives outside this sub; resetting it here makes the bar run up to
			' 100 again for each voucher type.
			ProgressCounter = 1
			
			If Rs_Master.RecordCount > 0 Then
				While Not Rs_Master.EOF
					' On abort, both recordsets are closed and the sub returns without a total row
					' and without the flag updates at the end.
					If StockValuationReport.ReportOptions.reportAbort Then
						Rs_Master.Close()
						Rs_card.Close()
						Exit Sub
					End If
					
					' For example, 4 account rows move the bar to 25, 50, 75 and 100.
					PrgressBar.Value = CInt(ProgressCounter / Rs_Master.RecordCount * 100)
					ProgressCounter = ProgressCounter + 1
					display(0) = ""
					display(1) = ""
					display(2) = ""
					display(3) = ""
					display(4) = ""
					' LastName carries the previous type across rows, so only the first row of a
					' voucher type shows its long name and later rows leave column 0 blank.
					If LastName <> Rs_card.Fields("name").Value Then
						display(0) = AppGlobals.MasterData.Vchtype2LongName(CLng(Rs_card.Fields("name").Value))
					Else
						display(0) = ""
					End If
					LastName = Rs_card.Fields("name").Value
					display(1) = Rs_Master.Fields("accname").Value
					
					' A negative amount shows as a positive debit and is added to footer entry 2.
					' Otherwise the column stays blank, but an empty footer entry is still set to
					' "0". Footer sums are rounded to 2 places.
					If Rs_Master.Fields("amount").Value < 0 Then
						display(2) = NumberToWords.FormatAmount(CDbl(Rs_Master.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = CStr(0)
						Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(Rs_Master.Fields("amount").Value * -1), 2)
					Else
						display(2) = ""
						If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = CStr(0)
						Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(0), 2)
						
					End If
					
					' Only positive amounts reach the credit column and footer entry 3, so a zero
					' amount appears in neither column.
					If Rs_Master.Fields("amount").Value > 0 Then
						display(3) = NumberToWords.FormatAmount(CDbl(Rs_Master.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
						If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = CStr(0)
						Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(Rs_Master.Fields("amount").Value), 2)
					Else
						display(3) = ""
						If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = CStr(0)
						Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(0), 2)
						
					End If
					
					' Numerator serves here as a first-row flag. balamount becomes the running sum
					' of the type's signed amounts, each first rounded to the currency decimal
					' places; amount1 stays 0.
					If Numerator = 0 Then
						balamount = amount1 + CDbl(NumberToWords.FormatAmount(CDbl(Rs_Master.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
						Numerator = 1
					Else
						NettAmt = balamount + CDbl(NumberToWords.FormatAmount(CDbl(Rs_Master.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
						balamount = NettAmt
					End If
					
					' Example: amounts -100 then 40 give Debit 100 with Nett 100 Dr, then Credit
					' 40 with a balance of -60, shown as 60 Dr.
					If balamount < 0 Then
						display(4) = NumberToWords.FormatAmount(balamount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
					Else
						display(4) = NumberToWords.FormatAmount(balamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
					End If
					
					l_lst_Printlist = New ListViewItem(display)
					l_lst_Printlist.ForeColor = System.Drawing.Color.Blue
					' The Tag holds a semicolon-separated drill-down string: report key, account
					' name, "ALL", two empty fields, then the from and to dates, ending in a
					' semicolon.
					l_lst_Printlist.Tag = "costcentreledger" & ";" & Rs_Master.Fields("accname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";"
					MastList.Items.Add(l_lst_Printlist)
					
					Rs_Master.MoveNext()
				End While
				
				display(0) = ""
				
				' The total row uses the first query's per-type sums rather than adding up the
				' rows shown above it.
				display(1) = "**** Total ****"
				display(2) = NumberToWords.FormatAmount(CDbl(debit), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
				display(3) = NumberToWords.FormatAmount(CDbl(credit), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
				' Numerator is reused for nett = credit - debit. Footer entry 4 adds the absolute
				' nett, so one type at 60 Dr and another at 60 Cr add 120 to it, not 0.
				Numerator = CDbl(debit * -1 + credit)
				
				If Numerator >= 0 Then
					display(4) = NumberToWords.FormatAmount(Numerator, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
					If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = CStr(0)
					Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + Numerator, 2)
				Else
					display(4) = NumberToWords.FormatAmount(Numerator * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
					If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = CStr(0)
					Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + Numerator * -1, 2)
				End If
				
				l_lst_Printlist = New ListViewItem(display)
				MastList.Items.Add(l_lst_Printlist)
				
				' Blank spacer row after the type's total.
				display(0) = ""
				display(1) = ""
				display(2) = ""
				display(3) = ""
				display(4) = ""
				l_lst_Printlist = New ListViewItem(display)
				MastList.Items.Add(l_lst_Printlist)
				
			Else
				' For a type with no account rows, column 0 shows the raw vchtype value instead of
				' the long name.
				display(0) = ""
				display(1) = ""
				display(2) = ""
				display(3) = ""
				display(4) = ""
				display(0) = Rs_card.Fields("name").Value
				display(1) = ""
				display(2) = ""
				display(3) = ""
				display(4) = ""
				l_lst_Printlist = New ListViewItem(display)
				l_lst_Printlist.ForeColor = System.Drawing.Color.Blue
				l_lst_Printlist.Tag = "costcentreledger" & ";" & Rs_Master.Fields("accname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";"
				MastList.Items.Add(l_lst_Printlist)
			End If
			Rs_Master.Close()
			
			' A blank row follows every voucher type, so a type with account rows ends with two
			' blank rows.
			display(0) = ""
			
			display(1) = ""
			display(2) = ""
			display(3) = ""
			display(4) = ""
			
			l_lst_Printlist = New ListViewItem(display)
			MastList.Items.Add(l_lst_Printlist)
			
			Rs_card.MoveNext()
		End While
		Rs_card.Close()
		' A completed run sets the same flags and hides the progress bar in the same way as the
		' early exit at the top.
		StockValuationReport.ReportOptions.tmpentercnt = True
		StockValuationReport.ReportOptions.reportAbort = True
		PrgressBar.Visible = False
		System.Windows.Forms.Application.DoEvents()
		
	End Sub
End Class
