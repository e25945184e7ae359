' Builds a sale-type-wise register in a ListView, with one row per voucher from GSTSummary
' restricted to voucher types 9 and 3 within a date range, optionally narrowed to one sales type.
' The method has two paths. When refresh is checked and a report is already loaded, it only raises
' the abort flags. Otherwise it marks the report as loaded, sets up columns and header labels,
' runs one grouped query and fills rows while adding each money column into Throw_Total_Footer.
' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is "All" or "ONE", and 3
' is the sales type name.
Option Strict Off
Option Explicit On

Imports BADAPTER

Partial Public Class VATReportModule

    Public Sub LoadVATSummaries_SaleTypeWiseRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim RecordCnt As Long


        ' Both conditions must hold to take this branch, which rebuilds nothing. It sets the same
        ' flags and hides the progress bar, as the end of a completed load does.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            Dim StrReportTitle As String
            Dim ItmX As ListViewItem
            Dim strHeadArr(50) As String
            Dim SQLQuery As String
            Dim RSreport As ADODB.Recordset
            Dim i As Double
            ' Setting this before loading means the next call made with refresh checked takes the
            ' abort branch instead of reloading.
            ReportReload = True

            StrReportTitle = "Sale Type Wise Register"
            LableHading.Text = StrReportTitle
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before any row is added, because the loop below adds into Throw_Total_Footer
            ' slot by slot, starting from whatever this leaves there.
            InitReportDataHeadersAndFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            i = 0

            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("VchNo.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Account", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Amount", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Amount", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Other Amount", 160, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called only after all nine columns exist, passing this report's key together with
            ' the list.
            InitReportHeadersWidth("VATSummaries_SaleTypeWiseRegister", MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Only "ONE" names a specific type; any other value, not just "All", is labelled as
            ' all types.
            If ReportFilters(2) = "ONE" Then
                Lbl_Header2.Text = "Sales Type : " & ReportFilters(3)
            Else
                Lbl_Header2.Text = "Sales Type : All"
            End If

            ' The same date rule is used for each row's date below: funGetDateBlank under the
            ' ADINBEFORE company setting when the roman-out setting is off, otherwise a plain
            ' dd-MM-yyyy format.
            If AppGlobals.Comp_CompanyDateType = ADINBEFORE And Not AppGlobals.DateSettingRomanout = True Then
                Lbl_Header3.Text = "From : " & funGetDateBlank(ReportFilters(0)) & " To : " & funGetDateBlank(ReportFilters(1))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            ' Sale, taxable and tax amounts are summed per group, but total_amt is a separate sum
            ' over all Tran1 lines of the voucher and ignores the grouping.
            SQLQuery = " select vchcode , vchno,dated,seriescode,vchtype,"
            SQLQuery = SQLQuery & " (select name from Master1 as m where Code=gstsummary.PartyCode) as Account_name,"
            SQLQuery = SQLQuery & "  (select name from Master1 as m where Code= GSTSummary.STPTCode) as type,"
            SQLQuery = SQLQuery & " (select SUM(amount) from Tran1 where tran1.vchcode=GSTSummary.VchCode) as total_amt, "
            ' The Tax column sums the central, state and integrated parts.
            SQLQuery = SQLQuery & " SUM(actualamt) as sale_amt,SUM(taxamt) as taxable_amt,SUM(cgstamt+sgstamt+igstamt) as taxamt"
            ' Only types 9 and 3 are fetched; the Other Amount calculation later treats type 9 one
            ' way and every other type, here 3, the other way.
            SQLQuery = SQLQuery & " from GSTSummary where  vchtype in(9,3) "

            SQLQuery = SQLQuery & " and dated >= " & funGetDateQuoted(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funGetDateQuoted(CDate(ReportFilters(1)), 0, False)

            ' Any value other than "ONE", including "All", adds no type filter, which matches the
            ' header text chosen above.
            If (ReportFilters(2) = "All") Then
                SQLQuery = SQLQuery & " "
            ElseIf (ReportFilters(2) = "ONE") Then
                ' The sales type name from filter slot 3 is turned into its code through
                ' MasterName2Code before it is placed in the IN list.
                SQLQuery = SQLQuery & " and STPTCode in (" & MasterData.MasterName2Code(CStr(ReportFilters(3)), 13, 0) & ")"
            End If

            ' Because PartyCode and STPTCode are grouping keys, a voucher with several sale types
            ' gives several rows, and each row repeats the full voucher total_amt.
            SQLQuery = SQLQuery & " group by VchCode,VchNo,Dated,SeriesCode,vchtype,PartyCode,STPTCode "
            RSreport = New ADODB.Recordset
            RSreport = AppGlobals.RunSqlQueryReturn(SQLQuery, 1)
            RecordCnt = 1

            While RSreport.EOF = False

                ' An abort closes the recordset and leaves at once, skipping the cleanup after the
                ' loop, so the progress bar stays visible.
                If AppGlobals.reportAbort = True Then RSreport.Close() : Exit Sub
                ' The percentage comes from the running count over RecordCount; for example, the
                ' 5th of 20 records gives 25.
                PrgressBar.Value = (RecordCnt / RSreport.RecordCount) * 100
                RecordCnt = RecordCnt + 1
                ' Slots 0 to 10 are cleared for each row so that nothing carries over from the
                ' previous record; only slots 0 to 8 map to columns.
                strHeadArr(0) = ""
                strHeadArr(1) = ""
                strHeadArr(2) = ""
                strHeadArr(3) = ""
                strHeadArr(4) = ""
                strHeadArr(5) = ""
                strHeadArr(6) = ""
                strHeadArr(7) = ""
                strHeadArr(8) = ""
                strHeadArr(9) = ""
                strHeadArr(10) = ""


                Dim Calculated_Amt As Double
                Dim Calculated_Amt2 As Double
                Dim amt1 As Double
                Dim amt2 As Double
                Dim amt3 As Double
                Dim amt4 As Double
                ' i is both the column index in strHeadArr and the slot in Throw_Total_Footer, so
                ' each total lines up with its column.
                i = 0
                Calculated_Amt = 0
                Calculated_Amt2 = 0
                amt1 = 0
                amt2 = 0
                amt3 = 0
                amt4 = 0

                If AppGlobals.Comp_CompanyDateType = ADINBEFORE And Not AppGlobals.DateSettingRomanout = True Then
                    strHeadArr(i) = funGetDateBlank(RSreport.Fields("dated").Value)

                Else
                    strHeadArr(i) = Format(CDate(RSreport.Fields("dated").Value), "dd-MM-yyyy")
                End If

                i = i + 1
                strHeadArr(i) = Trim(RSreport.Fields("vchno").Value)

                i = i + 1
                strHeadArr(i) = RSreport.Fields("Account_name").Value

                i = i + 1
                strHeadArr(i) = RSreport.Fields("type").Value

                i = i + 1

                ' A null amount leaves the cell blank and the footer unchanged. A blank footer
                ' slot is seeded with 0 so that CDbl does not fail on the first addition.
                If Not IsDBNull(RSreport.Fields("total_amt").Value) Then
                    strHeadArr(i) = funFormat(RSreport.Fields("total_amt").Value, objAppSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = funFormat(CDbl(Throw_Total_Footer(i)) + CDbl(RSreport.Fields("total_amt").Value), 2)
                End If

                i = i + 1
                ' The sign is flipped for display and for the total, so a stored -1000 shows as
                ' 1000.
                If Not IsDBNull(RSreport.Fields("sale_amt").Value) Then
                    strHeadArr(i) = funFormat(RSreport.Fields("sale_amt").Value * -1, objAppSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = funFormat(CDbl(Throw_Total_Footer(i)) + CDbl(RSreport.Fields("sale_amt").Value * -1), 2)
                End If

                i = i + 1
                If Not IsDBNull(RSreport.Fields("taxable_amt").Value) Then
                    strHeadArr(i) = funFormat(RSreport.Fields("taxable_amt").Value * -1, objAppSettings.CurrencyDecimalPlace)

                    ' amt3 and amt1 hold the sign-flipped taxable and tax amounts, while amt4 and
                    ' amt2 hold them unflipped. Each branch of the Other Amount calculation uses
                    ' one pair.
                    amt3 = funFormat(RSreport.Fields("taxable_amt").Value * -1, objAppSettings.CurrencyDecimalPlace)

                    amt4 = funFormat(RSreport.Fields("taxable_amt").Value, objAppSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = funFormat(CDbl(Throw_Total_Footer(i)) + CDbl(RSreport.Fields("taxable_amt").Value * -1), 2)
                End If

                i = i + 1
                If Not IsDBNull(RSreport.Fields("taxamt").Value) Then
                    strHeadArr(i) = funFormat(RSreport.Fields("taxamt").Value * -1, objAppSettings.CurrencyDecimalPlace)

                    amt1 = funFormat(RSreport.Fields("taxamt").Value * -1, objAppSettings.CurrencyDecimalPlace)
                    amt2 = funFormat(RSreport.Fields("taxamt").Value, objAppSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = funFormat(CDbl(Throw_Total_Footer(i)) + CDbl(RSreport.Fields("taxamt").Value * -1), 2)
                End If

                i = i + 1
                ' For type 9 the result is total - (flipped taxable + flipped tax): a total of
                ' 1200 with taxable -1000 and tax -180 gives 1200 - 1180 = 20. For type 3 the
                ' result is -(total - (raw taxable + raw tax)): a total of 1200 with taxable 1000
                ' and tax 180 shows -20. A null total counts as 0 in both branches.
                If RSreport.Fields("vchtype").Value = 9 Then

                    Calculated_Amt = IIf(IsDBNull(RSreport.Fields("total_amt").Value), 0, RSreport.Fields("total_amt").Value) - (amt3 + amt1)
                    strHeadArr(i) = funFormat(Calculated_Amt, objAppSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = funFormat(Throw_Total_Footer(i) + Calculated_Amt, 2)
                    i = i + 1
                Else
                    Calculated_Amt = IIf(IsDBNull(RSreport.Fields("total_amt").Value), 0, RSreport.Fields("total_amt").Value) - (amt4 + amt2)
                    strHeadArr(i) = funFormat(Calculated_Amt * -1, objAppSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = funFormat(Throw_Total_Footer(i) + Calculated_Amt * -1, 2)
                    i = i + 1
                End If


                ' The array fills the nine columns in order. Its extra empty slots become extra
                ' subitems that have no column and so are not shown.
                ItmX = New ListViewItem(strHeadArr)
                ' The Tag holds voucher code, series code and voucher type, each followed by a
                ' semicolon, for example "12;3;9;".
                ItmX.Tag = RSreport.Fields("Vchcode").Value & ";" & RSreport.Fields("seriescode").Value & ";" & RSreport.Fields("vchtype").Value & ";"

                MastList.Items.Add(ItmX)
                RSreport.MoveNext()
            End While
            RSreport.Close()

            ' Sets the same flags as the abort branch, so these flags mark the end of a run
            ' whether it finished or stopped early.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
