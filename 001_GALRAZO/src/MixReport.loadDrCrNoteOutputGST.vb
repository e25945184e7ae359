' Builds the debit/credit note output GST summary grid for the report form, with running column
' totals. Each grid row is one combination of tax rate, cess rates, local/inter-state flag and
' zero-tax type. It takes the date range and date mode from ReportFilters and first collects the
' qualifying credit-side voucher codes from tran1. It then runs one aggregate query over
' gstsummary in which those vouchers count negatively and debit notes against sale count
' positively. Each result row becomes a ListView item whose Tag carries rate and filter values,
' while the Throw_Total_Footer array is added to column by column; ReportReload is set on a full
' load, so a later call with the refresh box checked only resets the completion state.
Option Strict Off
Option Explicit On

Partial Public Class MixReport
	Inherits System.Windows.Forms.Form
	
	
	Public Sub loadDrCrNoteOutputGST(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is checked and this report was already loaded, nothing is reloaded
        ' and only the completion state at the end is set. Otherwise ReportReload is raised, so
        ' the next refreshed call takes this shortcut.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
		ReportReload = True
		LableHading.Text = "Dr/Cr Note Output GST Summary"
		MastList.Items.Clear()
		MastList.Columns.Clear()
		MastList.Refresh()
		AdjustReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
		
		' The column order here must match the order in which TotRowData is filled in the loop,
		' because Cnt serves both as the cell index and as the Throw_Total_Footer index. The
		' optional Cess and Acess columns are added under exactly the same conditions as their
		' cells.
		MastList.Columns.Add("Details ", 360, System.Windows.Forms.HorizontalAlignment.Left)
		MastList.Columns.Add("Taxable Amt ", 150, System.Windows.Forms.HorizontalAlignment.Right)
		MastList.Columns.Add("IGST ", 150, System.Windows.Forms.HorizontalAlignment.Right)
		MastList.Columns.Add("CGST ", 150, System.Windows.Forms.HorizontalAlignment.Right)
		If AppGlobals.Comp_UTState Then
			MastList.Columns.Add("UTSGST", 150, System.Windows.Forms.HorizontalAlignment.Right)
		Else
			MastList.Columns.Add("SGST", 150, System.Windows.Forms.HorizontalAlignment.Right)
		End If
		If AppGlobals.Comp_EnableCess = True Or GstInfoSettings.EnableCess = True Then
			MastList.Columns.Add("Cess ", 150, System.Windows.Forms.HorizontalAlignment.Right)
		End If
		If AppGlobals.Comp_EnableACess = True Or GstInfoSettings.EnableAddCess = True Then
			MastList.Columns.Add("Acess ", 150, System.Windows.Forms.HorizontalAlignment.Right)
		End If
		MastList.Columns.Add("Total Tax ", 150, System.Windows.Forms.HorizontalAlignment.Right)
		MastList.View = System.Windows.Forms.View.Details
		MastList.GridLines = True
		MastList.FullRowSelect = True
		
		Dim Cnt As Integer = 0
		' Holds one row's cells: at most eight are used (label, taxable, IGST, CGST, SGST, cess,
		' additional cess, total), and slots 0 to 9 are blanked for each row.
		Dim TotRowData(10) As String
		
		
		ListView_ItemValues("DrCrNoteOutputGST", MastList)
		
		Dim listviwitm As System.Windows.Forms.ListViewItem
		Dim CRDRVchCode As Object
		
		' Filter mode "V" limits gstsummary rows by their own dated column. Any other mode limits
		' them to vouchers whose tran1 PurcBillDate falls in the range. The fragment starts with "
		' and" so it can follow the vchcode condition in both halves of the main query.
		If ReportFilters(2) = "V" Then
			CRDRVchCode = " and dated >= " & GetSQLDateString(CDate(ReportFilters(0)), 0, False) & " and  dated <= " & GetSQLDateString(CDate(ReportFilters(1)), 0, False) & ""
		Else
			CRDRVchCode = " and vchcode in (select vchcode from tran1 as g where "
			' Under the GST date type the filter strings are parsed with GSTStringtoDate instead
			' of CDate.
			If AppGlobals.Comp_CompanyDateType = G_GSTDate Then
				CRDRVchCode = CRDRVchCode & " g.PurcBillDate >= " & GetSQLDateString(GSTStringtoDate(ReportFilters(0)), 0, False) & " and  g.PurcBillDate <= " & GetSQLDateString(GSTStringtoDate(ReportFilters(1)), 0, False) & ""
			Else
				CRDRVchCode = CRDRVchCode & " g.PurcBillDate >= " & GetSQLDateString(CDate(ReportFilters(0)), 0, False) & " and  g.PurcBillDate <= " & GetSQLDateString(CDate(ReportFilters(1)), 0, False) & ""
			End If
			CRDRVchCode = CRDRVchCode & ")"
		End If
		
		If AppGlobals.Comp_CompanyDateType = G_GSTDate Then
			Lbl_Header2.Text = "Date From : " & GSTDateToString(CDate(ReportFilters(0))) & " To : " & GSTDateToString(CDate(ReportFilters(1)))
		Else
			Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
		End If
		' Seeding the list with -1 keeps the IN (...) clause valid when no voucher qualifies. The
		' loop appends each code, so codes 12 and 15 give "-1,12,15".
		Dim vchCode As String = "-1"
		' Credit-side vouchers: every type 3 voucher, plus type 18 and type 16 vouchers whose t1
		' text names a credit note against sale or a sale return.
		Dim sql As String = "select vchcode from tran1 where vchtype=" & 3 & ""
		sql = sql & " union all  select vchcode from tran1 where  vchtype=" & 18 & " and t1 in ('Cr. Note Issued against Sale')"
		sql = sql & " union all  select vchcode from tran1 where  vchtype=" & 16 & " and t1 in ('Sale Return-Interstate (Cr. Note)','Sale Return-Local (Cr. Note)')"
		Dim RSt As New ADODB.Recordset
		RSt = QueryExecutor.RunSqlQueryReturn(sql, 1)
		If RSt.RecordCount > 0 Then
			While RSt.EOF <> True
				vchCode = vchCode & "," & RSt.Fields("vchcode").Value
				RSt.MoveNext()
			End While
		End If
		' The first inner half sums the credit-side vouchers with every amount multiplied by -1,
		' and the second half sums type 17 debit notes against sale unchanged. The outer query
		' adds both per rate group, merging cgstper and sgstper into CSgstper1. A credit note with
		' taxable 1000 and a debit note with taxable 200 at the same rates give one row of -800.
		' Rows are ordered by total rate.
		Dim Query As String = "select sum(taxableamt1) as taxableamt,LocalInterState,ZeroTaxType,igstper,CSgstper1,surcharge,acessrate,sum(igst1) as igst,sum(CSgst1) as CSgst,sum(cgst1) as cgst ,sum(sgst1) as sgst,sum(totalgst1) as totalgst,sum(cess1) as cess, sum(acess1) as acess from ("
		Query = Query & " select sum(taxamt*-1) as taxableamt1,LocalInterState,ZeroTaxType,igstper,(cgstper+sgstper) as CSgstper1,surcharge,acessrate,"
		Query = Query & " sum(igstamt*-1) as igst1,(sum(cgstamt*-1) + sum(sgstamt*-1)) as CSgst1,sum(cgstamt*-1) as cgst1 ,sum(sgstamt*-1) as sgst1,"
		Query = Query & " (sum(igstamt*-1) + sum(cgstamt*-1) + sum(sgstamt*-1)+sum(surchargeamt*-1)+sum(acessamt*-1) ) as totalgst1,sum(surchargeamt*-1) as cess1,"
		Query = Query & " sum(acessamt*-1) as acess1 from gstsummary  where "
		Query = Query & " vchcode in (" & vchCode & ")  " & CRDRVchCode
		Query = Query & " group by igstper,cgstper,sgstper,LocalInterState,ZeroTaxType,surcharge,acessrate"
		Query = Query & " union all"
		Query = Query & " select sum(taxamt ) as taxableamt1,LocalInterState,ZeroTaxType,igstper,(cgstper+sgstper) as CSgstper1,surcharge,acessrate,"
		Query = Query & " sum(igstamt ) as igst1,(sum(cgstamt ) + sum(sgstamt ) ) as CSgst1,sum(cgstamt ) as cgst1 ,sum(sgstamt ) as sgst1,"
		Query = Query & " (sum(igstamt ) + sum(cgstamt ) + sum(sgstamt )+sum(surchargeamt )+sum(acessamt ) ) as totalgst1,sum(surchargeamt ) as cess1,"
		Query = Query & " sum(acessamt ) as acess1  from gstsummary where  "
		Query = Query & " vchcode in (select vchcode from tran1 where vchtype=" & 17 & " and t1 in ('Dr. Note Issued against Sale'))  " & CRDRVchCode
		Query = Query & " group by igstper,cgstper,sgstper,LocalInterState,ZeroTaxType,surcharge,acessrate ) as v group by  igstper,CSgstper1,LocalInterState,ZeroTaxType,surcharge,acessrate order by (igstper+CSgstper1) ,ZeroTaxType,LocalInterState"
		Dim RsT1 As New ADODB.Recordset
		RsT1 = QueryExecutor.RunSqlQueryReturn(Query, 1)
		' Each result row becomes one grid line, and Cnt restarts at 0 so the cells fill from left
		' to right.
		Do Until RsT1.EOF
			TotRowData(0) = ""
			TotRowData(1) = ""
			TotRowData(2) = ""
			TotRowData(3) = ""
			TotRowData(4) = ""
			TotRowData(5) = ""
			TotRowData(6) = ""
			TotRowData(7) = ""
			TotRowData(8) = ""
			TotRowData(9) = ""
			Cnt = 0
			' The first cell describes the rate. It reads inter-state when igstper is set,
			' otherwise local when the combined CGST+SGST rate is set, with surcharge and
			' acessrate appended when nonzero. For example, igstper 18 with surcharge 1 gives " @
			' 18 + 1 % (Inter-State)".
			If RsT1.Fields("igstper").Value <> 0 Then
				Dim tmpTxt As String = " @ " & RsT1.Fields("igstper").Value
				If RsT1.Fields("surcharge").Value <> 0 Then
					tmpTxt = tmpTxt & " + " & RsT1.Fields("surcharge").Value
				End If
				If RsT1.Fields("acessrate").Value <> 0 Then
					tmpTxt = tmpTxt & " + " & RsT1.Fields("acessrate").Value
				End If
				tmpTxt = tmpTxt & " % (Inter-State)"
				TotRowData(Cnt) = tmpTxt
				Cnt = Cnt + 1
			ElseIf RsT1.Fields("CSgstper1").Value <> 0 Then
				Dim tmpTxt As String = " @ " & RsT1.Fields("CSgstper1").Value
				If RsT1.Fields("surcharge").Value <> 0 Then
					tmpTxt = tmpTxt & " + " & RsT1.Fields("surcharge").Value
				End If
				If RsT1.Fields("acessrate").Value <> 0 Then
					tmpTxt = tmpTxt & " + " & RsT1.Fields("acessrate").Value
				End If
				tmpTxt = tmpTxt & " % (Local)"
				TotRowData(Cnt) = tmpTxt
				Cnt = Cnt + 1
			End If
			' Only rows with both rates zero get a label from ZeroTaxType (0 exempted, 1 zero
			' rated, 2 nil rated, 3 non GST), with the region taken from LocalInterState. A
			' ZeroTaxType outside 0 to 3 leaves the label blank but still advances Cnt.
			If RsT1.Fields("LocalInterState").Value = 0 Then
				If RsT1.Fields("igstper").Value = 0 And RsT1.Fields("CSgstper1").Value = 0 Then
					If RsT1.Fields("ZeroTaxType").Value = 0 Then
						TotRowData(Cnt) = "Exempted (Local)"
					ElseIf RsT1.Fields("ZeroTaxType").Value = 1 Then 
						TotRowData(Cnt) = "Zero Rated (Local)"
					ElseIf RsT1.Fields("ZeroTaxType").Value = 2 Then 
						TotRowData(Cnt) = "Nill Rated (Local)"
					ElseIf RsT1.Fields("ZeroTaxType").Value = 3 Then 
						TotRowData(Cnt) = "Non GST (Local)"
					End If
					Cnt = Cnt + 1
				End If
			Else
				If RsT1.Fields("igstper").Value = 0 And RsT1.Fields("CSgstper1").Value = 0 Then
					If RsT1.Fields("ZeroTaxType").Value = 0 Then
						TotRowData(Cnt) = "Exempted (Inter-State)"
					ElseIf RsT1.Fields("ZeroTaxType").Value = 1 Then 
						TotRowData(Cnt) = "Zero Rated (Inter-State)"
					ElseIf RsT1.Fields("ZeroTaxType").Value = 2 Then 
						TotRowData(Cnt) = "Nill Rated (Inter-State)"
					ElseIf RsT1.Fields("ZeroTaxType").Value = 3 Then 
						TotRowData(Cnt) = "Non GST (Inter-State)"
					End If
					Cnt = Cnt + 1
				End If
			End If
			
			' When an amount is not null, its cell is formatted to two decimals and the amount is
			' also added into the footer slot with the same index. A blank footer slot is first
			' set to 0 so CDbl can read it. A null amount shows 0 and leaves the footer untouched.
			' For example, taxable -800 followed by 500 leaves Throw_Total_Footer(1) at -300.
			If Not IsDBNull(RsT1.Fields("taxableamt").Value) Then
				TotRowData(Cnt) = FormatAmount(RsT1.Fields("taxableamt").Value, 2)
				If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
					Throw_Total_Footer(Cnt) = 0
				End If
				Throw_Total_Footer(Cnt) = FormatAmount(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsT1.Fields("taxableamt").Value), 2)
				Cnt = Cnt + 1
			Else
				TotRowData(Cnt) = FormatAmount(0, 2)
				Cnt = Cnt + 1
			End If
			If Not IsDBNull(RsT1.Fields("igst").Value) Then
				TotRowData(Cnt) = FormatAmount(RsT1.Fields("igst").Value, 2)
				If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
					Throw_Total_Footer(Cnt) = 0
				End If
				Throw_Total_Footer(Cnt) = FormatAmount(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsT1.Fields("igst").Value), 2)
				Cnt = Cnt + 1
			Else
				TotRowData(Cnt) = FormatAmount(0, 2)
				Cnt = Cnt + 1
			End If
			If Not IsDBNull(RsT1.Fields("cgst").Value) Then
				TotRowData(Cnt) = FormatAmount(RsT1.Fields("cgst").Value, 2)
				If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
					Throw_Total_Footer(Cnt) = 0
				End If
				Throw_Total_Footer(Cnt) = FormatAmount(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsT1.Fields("cgst").Value), 2)
				Cnt = Cnt + 1
			Else
				TotRowData(Cnt) = FormatAmount(0, 2)
				Cnt = Cnt + 1
			End If
			If Not IsDBNull(RsT1.Fields("sgst").Value) Then
				TotRowData(Cnt) = FormatAmount(RsT1.Fields("sgst").Value, 2)
				If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
					Throw_Total_Footer(Cnt) = 0
				End If
				Throw_Total_Footer(Cnt) = FormatAmount(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsT1.Fields("sgst").Value), 2)
				Cnt = Cnt + 1
			Else
				TotRowData(Cnt) = FormatAmount(0, 2)
				Cnt = Cnt + 1
			End If
			' The cess and additional cess cells exist only when their columns were added, so
			' without them the total lands at index 5 instead of 7.
			If AppGlobals.Comp_EnableCess = True Or GstInfoSettings.EnableCess = True Then
				If Not IsDBNull(RsT1.Fields("cess").Value) Then
					TotRowData(Cnt) = FormatAmount(RsT1.Fields("cess").Value, 2)
					If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
						Throw_Total_Footer(Cnt) = 0
					End If
					Throw_Total_Footer(Cnt) = FormatAmount(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsT1.Fields("cess").Value), 2)
					Cnt = Cnt + 1
				Else
					TotRowData(Cnt) = FormatAmount(0, 2)
					Cnt = Cnt + 1
				End If
			End If
			If AppGlobals.Comp_EnableACess = True Or GstInfoSettings.EnableAddCess = True Then
				If Not IsDBNull(RsT1.Fields("acess").Value) Then
					TotRowData(Cnt) = FormatAmount(RsT1.Fields("acess").Value, 2)
					If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
						Throw_Total_Footer(Cnt) = 0
					End If
					Throw_Total_Footer(Cnt) = FormatAmount(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsT1.Fields("acess").Value), 2)
					Cnt = Cnt + 1
				Else
					TotRowData(Cnt) = FormatAmount(0, 2)
					Cnt = Cnt + 1
				End If
			End If
			If Not IsDBNull(RsT1.Fields("totalgst").Value) Then
				TotRowData(Cnt) = FormatAmount(RsT1.Fields("totalgst").Value, 2)
				If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
					Throw_Total_Footer(Cnt) = 0
				End If
				Throw_Total_Footer(Cnt) = FormatAmount(CDbl(Throw_Total_Footer(Cnt)) + CDbl(RsT1.Fields("totalgst").Value), 2)
				Cnt = Cnt + 1
			Else
				TotRowData(Cnt) = FormatAmount(0, 2)
				Cnt = Cnt + 1
			End If
			listviwitm = New System.Windows.Forms.ListViewItem(TotRowData)
			' The Tag is a semicolon-separated drill-down key. It holds the report kind
			' (IGSTSummary2 for inter-state, CSGSTSummary2 for local), the from and to dates, the
			' rate, surcharge and acessrate, the DRCROutputGstSummary marker, the row label and
			' the filter mode. Zero-rate rows pass 0 for the three rates and are routed by
			' LocalInterState. A zero-rate row whose LocalInterState is neither 0 nor 1 gets no
			' Tag.
			If RsT1.Fields("igstper").Value <> 0 Then
				listviwitm.Tag = "IGSTSummary2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & RsT1.Fields("igstper").Value & ";" & RsT1.Fields("surcharge").Value & ";" & RsT1.Fields("acessrate").Value & ";DRCROutputGstSummary;" & TotRowData(0) & ";" & ReportFilters(2) & ";"
			ElseIf RsT1.Fields("igstper").Value = 0 And RsT1.Fields("CSgstper1").Value = 0 And RsT1.Fields("LocalInterState").Value = 1 Then 
				listviwitm.Tag = "IGSTSummary2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & 0 & ";" & 0 & ";" & 0 & ";DRCROutputGstSummary;" & TotRowData(0) & ";" & ReportFilters(2) & ";"
			ElseIf RsT1.Fields("CSgstper1").Value <> 0 Then 
				listviwitm.Tag = "CSGSTSummary2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & RsT1.Fields("CSgstper1").Value & ";" & RsT1.Fields("surcharge").Value & ";" & RsT1.Fields("acessrate").Value & ";DRCROutputGstSummary;" & TotRowData(0) & ";" & ReportFilters(2) & ";"
			ElseIf RsT1.Fields("igstper").Value = 0 And RsT1.Fields("CSgstper1").Value = 0 And RsT1.Fields("LocalInterState").Value = 0 Then 
				listviwitm.Tag = "CSGSTSummary2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & 0 & ";" & 0 & ";" & 0 & ";DRCROutputGstSummary;" & TotRowData(0) & ";" & ReportFilters(2) & ";"
			End If
			MastList.Items.Add((listviwitm))
			RsT1.MoveNext()
		Loop 
		End If
		' Reached on both paths: this marks the report run finished, hides the progress bar and
		' lets the form repaint before returning.
		AppGlobals.tmpentercnt = True
		AppGlobals.reportAbort = True
		PrgressBar.Visible = False
		System.Windows.Forms.Application.DoEvents()
		
	End Sub
End Class
