' Builds the bill reference details report: for the reference number in ReportFilters(2) it reads
' masteropening rows, pulling voucher number, series, account name and narration through
' subqueries, and writes one ListView row per entry. ReportFilters(0) picks the layout: "N" lists
' every account holding the reference and adds an Account column, while "Y" limits rows to the
' accounts resolved from ReportFilters(1) plus any branch filter and adds a closing balance
' footer. Each amount lands in Total Amt. or Amt. Adjusted depending on its method, and running
' column totals are kept in Throw_Total_Footer. ReportState flags shared with the caller drive the
' early exit and the abort check.
Imports ADODB
Partial Public Class OutStandRepModule



    ''' <summary>
    ''' ReportReload is ByRef, so the True set here reaches the caller and makes the next call with
    ''' RefreshReport checked return at once. ReportFilters(3) = "Y" adds a Narration column.
    ''' </summary>
    Sub loadBillRefernceDetails(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim SNo As Long

		' A checked RefreshReport with a report already loaded skips the rebuild and only resets
		' the abort flags and the progress bar.
		If RefreshReport.Checked And ReportReload = True Then

			ReportState.tmpentercnt = True
			ReportState.reportAbort = True
			PrgressBar.Visible = False
			Application.DoEvents()
			Exit Sub
		End If

		ReportReload = True


		LableHading.Text = "Bill Reference Details"

		MastList.Items.Clear()
		MastList.Columns.Clear()
		MastList.Refresh()

		Call AppGlobals.ProcessHeadersAndFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
		Dim BranchFilter As String = ""
		' The branch clause is built here but only the "Y" query and the closing balance query
		' append it. The two MasterName2Code type arguments are used as they stand.
		If AppGlobals.InventorySettings.EnableMultiBranch Then
			If ReportState.ReportBranchName <> "ALL" Then
				If ReportState.ReportBranchGroup = "ONE" Then
					BranchFilter = " and MultiBranch = " & AppGlobals.MasterData.MasterName2Code(ReportState.ReportBranchName, 24)
				ElseIf ReportState.ReportBranchGroup = "GROUP" Then
					BranchFilter = " and MultiBranch = " & AppGlobals.MasterData.MasterName2Code(ReportState.ReportBranchName, 23)
				End If
			End If
		End If

		' The Account column exists only in "N" mode, so every later column index is one higher in
		' "N" mode than in "Y" mode.
		If ReportFilters(0) = "N" Then
			MastList.Columns.Add("Account", 240, HorizontalAlignment.Left)
		End If
		MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
		MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
		MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
		MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Center)
		MastList.Columns.Add("Total Amt.", 100, HorizontalAlignment.Right)
		MastList.Columns.Add("Amt. Adjusted", 100, HorizontalAlignment.Right)
		If ReportFilters(3) = "Y" Then
			MastList.Columns.Add("Narration", 200, HorizontalAlignment.Left)
		End If

		Call AppGlobals.RemoveExtraColumns(MastList)

		MastList.View = View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True
		' Runs after RemoveExtraColumns, so it sees the final column set.
		Call add_Report_Column_Width_To_Database("BillReferenceDetails", MastList)
		Dim Lvi As System.Windows.Forms.ListViewItem
		Dim DumArr(7) As String


		Dim FilterString As String
		' The sentinel cannot match a real mastercode, so the first row always shows its account
		' name.
		Dim LastCode As Double = CDbl("99999999999.99")
		' refno is matched as a quoted literal with single quotes doubled. Rows come ordered by
		' date, not by account.
		FilterString = " select mastercode,vchtype,vchcode ,dated,duedate,method,amount  ,refno ,(select Narration1 from Tran1 as t where t.vchcode = MasterOpening.VchCode) as narration "
		FilterString = FilterString & " ,(select name from master1 where code=masteropening.mastercode) as account"
		FilterString = FilterString & " ,(select top 1 vchno from tran2 where vchcode=masteropening.vchcode and vchtype=masteropening.vchtype) as vchno"
		FilterString = FilterString & " ,(select top 1 seriescode from tran2 where vchcode=masteropening.vchcode and vchtype=masteropening.vchtype) as seriescode"
		FilterString = FilterString & " from masteropening "
		If ReportFilters(0) = "N" Then
			FilterString = FilterString & "  where refno = '" & Replace(ReportFilters(2), "'", "''") & "' "
		ElseIf ReportFilters(0) = "Y" Then
			FilterString = FilterString & "  where refno = '" & Replace(ReportFilters(2), "'", "''") & "' and mastercode in ( " & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 2) & ") " & BranchFilter
		End If
		FilterString = FilterString & " order by dated"

		Dim RSet As ADODB.Recordset
		RSet = New ADODB.Recordset
		RSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(FilterString)


		Dim VchNo As String = ""

		' Headers are reset a second time here, so header text must be set after this call to
		' survive.
		Call AppGlobals.ProcessHeadersAndFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


		If ReportFilters(0) = "N" Then
			Lbl_Header2.Text = "Bill Reference Number : " & ReportFilters(2)
		End If

		SNo = 1
		MastList.BeginUpdate()


		Do While RSet.EOF = False
			' The abort flag is set True at the end of every run, so the caller must clear it
			' before calling or the loop stops on the first row.
			If ReportState.reportAbort = True Then
				RSet.Close()
				MastList.EndUpdate()
				PrgressBar.Visible = False
				Exit Sub

			End If

			' SNo starts at 1, so with 4 records the bar reads 25, 50, 75 and then 100 on the last
			' row.
			PrgressBar.Value = (SNo / RSet.RecordCount) * 100
			SNo = SNo + 1

			' Clearing all eight slots stops values from the previous row leaking into columns the
			' current row leaves empty. In "Y" mode slot 7 always stays empty.
			DumArr(0) = ""
			DumArr(1) = ""
			DumArr(2) = ""
			DumArr(3) = ""
			DumArr(4) = ""
			DumArr(5) = ""
			DumArr(6) = ""
			DumArr(7) = ""

			If ReportFilters(0) = "N" Then

				' The name is blanked only when the previous row had the same account. Because
				' rows are ordered by date, mastercodes 5, 5, 7, 5 show name, blank, name, name.
				If LastCode <> RSet.Fields("mastercode").Value Then
					DumArr(0) = RSet.Fields("account").Value
				Else
					DumArr(0) = " "
				End If
				LastCode = RSet.Fields("mastercode").Value

				If IsDBNull(RSet.Fields("vchno").Value) Then
					DumArr(1) = " "
				Else
					DumArr(1) = Trim(RSet.Fields("vchno").Value)
				End If

				DumArr(2) = AppGlobals.MasterData.Vchtype2ShortName(RSet.Fields("vchtype").Value)

				If ReportState.Comp_CompanyDateType = Common_CompanyDateType Then
					DumArr(3) = DateConvert(RSet.Fields("dated").Value)
				Else
					DumArr(3) = Format(RSet.Fields("dated").Value, "dd-MM-yyyy")
				End If

				If ReportState.Comp_CompanyDateType = Common_CompanyDateType Then
					DumArr(4) = DateConvert(RSet.Fields("duedate").Value)
				Else
					DumArr(4) = Format(RSet.Fields("duedate").Value, "dd-MM-yyyy")
				End If

				' "New Ref." and "Append Ref." rows go to Total Amt. and all other methods go to
				' Amt. Adjusted. Negative amounts are shown and summed as positive values, so -500
				' and 200 give a column total of 700.
				If RSet.Fields("method").Value = "New Ref." Or RSet.Fields("method").Value = "Append Ref." Then

					If RSet.Fields("amount").Value < 0 Then
						DumArr(5) = NumberToWords.FormatAmount(RSet.Fields("amount").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

						' A blank footer slot is seeded with 0 so CDbl can parse it. The running
						' total is stored as formatted text and read back with CDbl on every row.
						If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0

						Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(RSet.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
					Else
						DumArr(5) = NumberToWords.FormatAmount(RSet.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

						If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0

						Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(RSet.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
					End If
				Else
					If RSet.Fields("amount").Value < 0 Then

						DumArr(6) = NumberToWords.FormatAmount(RSet.Fields("amount").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

						If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0

						Throw_Total_Footer(6) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(RSet.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)


					Else
						DumArr(6) = NumberToWords.FormatAmount(RSet.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

						If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0

						Throw_Total_Footer(6) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(RSet.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
					End If
				End If


				If ReportFilters(3) = "Y" Then
					If Not IsDBNull(RSet.Fields("narration").Value) Then
						DumArr(7) = RSet.Fields("narration").Value
					Else
						DumArr(7) = " "
					End If
				End If


				' The filled row array is passed to AddVchNoClickenabled together with the voucher
				' and account codes before the ListViewItem is built from it.
				Call AddVchNoClickenabled(MastList, DumArr, RSet.Fields("Vchcode").Value, 1, 1, 1, RSet.Fields("masterCode").Value)
				Lvi = New System.Windows.Forms.ListViewItem(DumArr)
				' A vchtype 0 row has its mastercode in the first Tag field, for example
				' "42;0;0;". Any other row gets "vchcode;seriescode;vchtype;", for example
				' "120;3;9;".
				If RSet.Fields("vchtype").Value = 0 Then
					Lvi.Tag = RSet.Fields("mastercode").Value & ";" & RSet.Fields("vchtype").Value & ";" & RSet.Fields("vchtype").Value & ";"
				Else
					Lvi.Tag = RSet.Fields("vchcode").Value & ";" & RSet.Fields("seriescode").Value & ";" & RSet.Fields("vchtype").Value & ";"
				End If
				MastList.Items.Add(Lvi)

			ElseIf ReportFilters(0) = "Y" Then
				' These labels are overwritten on every row, so the last row read decides the
				' account shown.
				If IsDBNull(RSet.Fields("refno").Value) Then
					Lbl_Header4.Text = "Account: "
					Lbl_Header5.Text = "Bill Reference No. : "
				Else
					Lbl_Header4.Text = "Account: " & RSet.Fields("account").Value
					Lbl_Header5.Text = "Bill Reference No. : " & RSet.Fields("refno").Value
				End If

				If IsDBNull(RSet.Fields("vchno").Value) Then
					' When no voucher number is found, the reference number fills the voucher
					' column. "N" mode shows a blank instead.
					DumArr(0) = ReportFilters(2)
				Else
					DumArr(0) = Trim(RSet.Fields("vchno").Value)
				End If

				DumArr(1) = AppGlobals.MasterData.Vchtype2ShortName(RSet.Fields("vchtype").Value)

				If ReportState.Comp_CompanyDateType = Common_CompanyDateType Then
					DumArr(2) = DateConvert(RSet.Fields("dated").Value)
				Else
					DumArr(2) = Format(RSet.Fields("dated").Value, "dd-MM-yyyy")
				End If

				If ReportState.Comp_CompanyDateType = Common_CompanyDateType Then
					DumArr(3) = DateConvert(RSet.Fields("duedate").Value)
				Else
					DumArr(3) = Format(RSet.Fields("duedate").Value, "dd-MM-yyyy")

				End If
				' The split matches "N" mode, but the footer slots are 4 and 5 because there is no
				' Account column.
				If RSet.Fields("method").Value = "New Ref." Or RSet.Fields("method").Value = "Append Ref." Then

					If RSet.Fields("amount").Value < 0 Then
						DumArr(4) = NumberToWords.FormatAmount(RSet.Fields("amount").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

						If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

						Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RSet.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

					Else

						DumArr(4) = NumberToWords.FormatAmount(RSet.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

						If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

						Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RSet.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
					End If
				Else
					If RSet.Fields("amount").Value < 0 Then

						DumArr(5) = NumberToWords.FormatAmount(RSet.Fields("amount").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

						If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0

						Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(RSet.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)


					Else
						DumArr(5) = NumberToWords.FormatAmount(RSet.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

						If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0

						Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(RSet.Fields("amount").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
					End If
				End If


				If ReportFilters(3) = "Y" Then
					If Not IsDBNull(RSet.Fields("narration").Value) Then
						DumArr(6) = RSet.Fields("narration").Value
					Else
						DumArr(6) = " "
					End If
				End If

				Call AddVchNoClickenabled(MastList, DumArr, RSet.Fields("Vchcode").Value, 1, 1, 1, RSet.Fields("masterCode").Value)
				Lvi = New System.Windows.Forms.ListViewItem(DumArr)
				If RSet.Fields("vchtype").Value = 0 Then
					Lvi.Tag = RSet.Fields("mastercode").Value & ";" & RSet.Fields("vchtype").Value & ";" & RSet.Fields("vchtype").Value & ";"
				Else
					Lvi.Tag = RSet.Fields("vchcode").Value & ";" & RSet.Fields("seriescode").Value & ";" & RSet.Fields("vchtype").Value & ";"
				End If
				MastList.Items.Add(Lvi)

			End If

			RSet.MoveNext()
		Loop
		RSet.Close()
		' The sum is grouped by the single filtered refno, so this loop reads at most one row.
		If ReportFilters(0) = "Y" Then
			Dim RSet2 As New ADODB.Recordset
			RSet2 = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(amount) as closing ,refno from masteropening where refno = '" & Replace(ReportFilters(2), "'", "''") & "' and mastercode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 2) & ") " & BranchFilter & " group by refno ")
			Do While RSet2.EOF = False

				If IsDBNull(RSet2.Fields("refno").Value) Then
					Lbl_Footer4.Text = " Closing Balance  :  Rs. "
				Else

					Lbl_Footer4.Text = " Closing Balance  :  Rs. " & NumberToWords.FormatAmount(RSet2.Fields("closing").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
					' A negative balance is shown without its sign, so -1500 and 1500 display the
					' same way.
					If RSet2.Fields("closing").Value < 0 Then
						Lbl_Footer4.Text = " Closing Balance  :  Rs. " & NumberToWords.FormatAmount(RSet2.Fields("closing").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
					End If

				End If
				RSet2.MoveNext()

			Loop
			RSet2.Close()
		End If

		' The grand total routine gets the per-column running totals and returns the array the
		' caller will see.
		Throw_Total_Footer = ProcessListviewGrandTotal(MastList, Throw_Total_Footer)


		MastList.EndUpdate()


		' Both flags are left True after a complete run, which matches the early-exit state.
		ReportState.tmpentercnt = True
		ReportState.reportAbort = True
		PrgressBar.Visible = False
		Application.DoEvents()



	End Sub


End Class
