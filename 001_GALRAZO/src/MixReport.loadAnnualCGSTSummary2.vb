' Fills a ListView with a per-voucher GST report for one tax rate. If the refresh box is checked
' and ReportReload is already True, nothing is rebuilt. Otherwise the method sets up the columns
' and header labels from ReportFilters and builds one of four SQL queries on gstsummary, chosen by
' period mode and by whether extra note and expense vouchers are included. It then adds one row
' per grouped voucher and keeps running Sale, CGST and SGST totals in Throw_Total_Footer slots 4
' to 6. CurrentCompany.reportAbort is checked before each row and set True when the method ends.
Partial Public Class MixReport

    Public Sub loadAnnualCGSTSummary2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar,
                 ByRef MastList As ListView, ByRef ReportFilters As ArrayList,
                 ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label,
                 ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label,
                 ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label,
                 ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label,
                 ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                 ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim CurrentCompany As StockValuationReport.ReportOptions = AppGlobals.Session
        Dim VoucherTypeInfo As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ReportRowNo As Long

        ' On a second call with refresh checked, the existing rows are kept and only the abort and
        ' busy flags are set. The shared tail after End If runs on both paths.
        If RefreshReport.Checked And ReportReload Then
            CurrentCompany.tmpentercnt = True
            CurrentCompany.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the ByRef flag here means the next call with refresh checked takes the short
            ' path above.
            ReportReload = True
            LableHading.Text = "Local Purchase ( @ " & ReportFilters(5) & " % (Local) )"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date ", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type ", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No./Ref.No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)
            ' The last column is headed UTSGST or SGST, but it is filled from the sgst field
            ' either way.
            If CurrentCompany.Comp_UTState Then
                MastList.Columns.Add("UTSGST Amt", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Eleven slots are allocated, but only indexes 0 to 6 are cleared and filled for the
            ' seven columns added above.
            Dim Row_Datas(10) As String
            CreateReportColumns("AnnualCGSTSummary2", MastList)

            ' ReportFilters layout: index 0 is the period mode; indexes 2 and 4 bound a MONTHLY
            ' range; indexes 1 and 3 are used otherwise; index 5 is the rate; index 6 set to "Y"
            ' adds note and expense vouchers.
            If ReportFilters(0) = "MONTHLY" Then
                Lbl_Header3.Text = "From : " & ReportFilters(2) & " To : " & ReportFilters(4)
            Else
                Lbl_Header3.Text = "From : " & ReportFilters(1) & " To : " & ReportFilters(3)
            End If

            Lbl_Header2.Text = "Local Sales ( @ " & ReportFilters(5) & " % (Local) )"

            Dim lvitem As ListViewItem
            Dim tmpSQURY As String
            ' Val keeps only the leading number and Str adds a leading space, which Trim removes.
            ' So "18 %" becomes "18", and text with no number becomes "0", giving the SQL a plain
            ' numeric literal.
            Dim TaxRate As String = Trim(Str(Val(ReportFilters(5))))

            If ReportFilters(6) = "Y" Then
                If ReportFilters(0) = "MONTHLY" Then
                    tmpSQURY = " select * from(select month(dated) as mname,dated,vchtype,vchno,vchcode,seriescode,partycode,refno,sum(igstamt) as igst, "
                    tmpSQURY = tmpSQURY & "(select name from master1 where code=gstsummary.partycode) as partyname, "
                    ' (cgstper+cgstper) is twice the CGST percentage, so a rate of 18 matches rows
                    ' whose cgstper is 9. The tran1 subquery adds vouchers of types 17 to 19 whose
                    ' t1 text is one of the three listed entries.
                    tmpSQURY = tmpSQURY & " sum(taxamt) as saleamt, sum(cgstamt) as cgst,sum(sgstamt) as sgst from gstsummary where igstamt=0 and (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and (cgstper+cgstper)= " & TaxRate & "  "
                    ' MONTHLY mode keeps every month number from the first month through the last
                    ' month inclusive.
                    tmpSQURY = tmpSQURY & " and month(dated) >= " & Get_MonthNo(ReportFilters(2)) & " and  month(dated) <= " & Get_MonthNo(ReportFilters(4)) & " "
                    tmpSQURY = tmpSQURY & " group by dated,vchtype,vchno,vchcode,seriescode,partycode,refno"
                    ' The outer filter tests igst, the summed IGST for each grouped voucher. Only
                    ' vouchers whose IGST total is zero are kept, ordered by voucher type and then
                    ' date.
                    tmpSQURY = tmpSQURY & " ) as v where igst=0 order by vchtype,dated"
                Else
                    tmpSQURY = " select * from(select month(dated) as mname,dated,vchtype,vchno,vchcode,seriescode,partycode,refno,sum(igstamt) as igst, "
                    tmpSQURY = tmpSQURY & "(select name from master1 where code=gstsummary.partycode) as partyname, "
                    tmpSQURY = tmpSQURY & " sum(taxamt) as saleamt, sum(cgstamt) as cgst,sum(sgstamt) as sgst from gstsummary where igstamt=0 and (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and (cgstper+cgstper)= " & TaxRate & "  "
                    ' In non-monthly mode, the two Get_MonthNumbers results are joined by a comma
                    ' inside one IN list, so only those months are matched.
                    tmpSQURY = tmpSQURY & " and month(dated) in (" & Get_MonthNumbers(ReportFilters(1)) & "," & Get_MonthNumbers(ReportFilters(3)) & ") "
                    tmpSQURY = tmpSQURY & " group by dated,vchtype,vchno,vchcode,seriescode,partycode,refno"
                    tmpSQURY = tmpSQURY & " ) as v where igst=0 order by vchtype,dated"
                End If
            Else
                If ReportFilters(0) = "MONTHLY" Then
                    tmpSQURY = " select * from(select month(dated) as mname,dated,vchtype,vchno,vchcode,seriescode,partycode,refno,sum(igstamt) as igst, "
                    tmpSQURY = tmpSQURY & "(select name from master1 where code=gstsummary.partycode) as partyname, "
                    ' Without the "Y" flag, only voucher types 2 and 10 are read.
                    tmpSQURY = tmpSQURY & " sum(taxamt) as saleamt, sum(cgstamt) as cgst,sum(sgstamt) as sgst from gstsummary where igstamt=0 and (vchtype in (" & 2 & "," & 10 & ")) and (cgstper+cgstper)= " & TaxRate & "  "
                    tmpSQURY = tmpSQURY & " and month(dated) >= " & Get_MonthNo(ReportFilters(2)) & " and  month(dated) <= " & Get_MonthNo(ReportFilters(4)) & " "
                    tmpSQURY = tmpSQURY & " group by dated,vchtype,vchno,vchcode,seriescode,partycode,refno"
                    tmpSQURY = tmpSQURY & " ) as v where igst=0 order by vchtype,dated"
                Else
                    tmpSQURY = " select * from(select month(dated) as mname,dated,vchtype,vchno,vchcode,seriescode,partycode,refno,sum(igstamt) as igst, "
                    tmpSQURY = tmpSQURY & "(select name from master1 where code=gstsummary.partycode) as partyname, "
                    tmpSQURY = tmpSQURY & " sum(taxamt) as saleamt, sum(cgstamt) as cgst,sum(sgstamt) as sgst from gstsummary where igstamt=0 and (vchtype in (" & 2 & "," & 10 & ")) and (cgstper+cgstper)= " & TaxRate & "  "
                    tmpSQURY = tmpSQURY & " and month(dated) in (" & Get_MonthNumbers(ReportFilters(1)) & "," & Get_MonthNumbers(ReportFilters(3)) & ") "
                    tmpSQURY = tmpSQURY & " group by dated,vchtype,vchno,vchcode,seriescode,partycode,refno"
                    tmpSQURY = tmpSQURY & " ) as v where igst=0 order by vchtype,dated"
                End If
            End If
            Dim RSet As ADODB.Recordset = New ADODB.Recordset
            RSet = QueryExecutor.RunSqlQueryReturn(tmpSQURY, 1)

            ReportRowNo = 1
            Do While Not RSet.EOF
                If CurrentCompany.reportAbort = True Then Exit Do
                ' The counter starts at 1, so with 4 records the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (ReportRowNo / RSet.RecordCount) * 100
                ReportRowNo = ReportRowNo + 1

                Row_Datas(0) = ""
                Row_Datas(1) = ""
                Row_Datas(2) = ""
                Row_Datas(3) = ""
                Row_Datas(4) = ""
                Row_Datas(5) = ""
                Row_Datas(6) = ""
                ' The date follows the company's system-date setting, and falls back to a fixed
                ' dd-MM-yyyy pattern otherwise.
                If CurrentCompany.Comp_CompanyDateType = system_date Then
                    Row_Datas(0) = FormatSystemDate(CDate(RSet.Fields("dated").Value))
                Else
                    Row_Datas(0) = Format(RSet.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Row_Datas(1) = VoucherTypeInfo.Vchtype2ShortName(CLng(RSet.Fields("vchtype").Value))
                ' For voucher types 14 and 19 the reference number is shown instead of the voucher
                ' number.
                If RSet.Fields("vchtype").Value = 14 Or RSet.Fields("vchtype").Value = 19 Then
                    Row_Datas(2) = Trim(RSet.Fields("refno").Value)
                Else
                    Row_Datas(2) = Trim(RSet.Fields("vchno").Value)
                End If
                ' The party subquery yields NULL when no master1 code matches, so the name is
                ' shown blank.
                If Not IsDBNull(RSet.Fields("partyname").Value) Then
                    Row_Datas(3) = RSet.Fields("partyname").Value
                Else
                    Row_Datas(3) = ""
                End If
                Row_Datas(4) = FormatAmount(CDbl(RSet.Fields("saleamt").Value), 2)
                ' A blank footer slot is seeded with 0 so that CDbl below has a number to parse.
                ' For example, sales of 100 and then 50.5 leave slot 4 holding the formatted sum
                ' 150.5.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                ' The total is kept as formatted text and read back with CDbl on the next row, so
                ' it relies on FormatAmount returning text that CDbl can parse.
                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RSet.Fields("saleamt").Value), 2)
                Row_Datas(5) = FormatAmount(CDbl(RSet.Fields("cgst").Value), 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(RSet.Fields("cgst").Value), 2)
                Row_Datas(6) = FormatAmount(CDbl(RSet.Fields("sgst").Value), 2)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(RSet.Fields("sgst").Value), 2)

                lvitem = New ListViewItem(Row_Datas)
                ' The tag holds vchcode, vchtype and seriescode, each followed by a semicolon, so
                ' the row can be traced back to its voucher.
                lvitem.Tag = RSet.Fields("vchcode").Value & ";" & RSet.Fields("vchtype").Value & ";" & RSet.Fields("seriescode").Value & ";"
                MastList.Items.Add(lvitem)
                RSet.MoveNext()
            Loop
            ' The recordset is closed whether the loop reached EOF or left early on an abort.
            RSet.Close()
        End If
        ' Both paths finish by setting these flags, so any loop that checks reportAbort stops.
        ' DoEvents then processes pending messages so that the hidden bar and the new rows are
        ' painted.
        CurrentCompany.tmpentercnt = True
        CurrentCompany.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
