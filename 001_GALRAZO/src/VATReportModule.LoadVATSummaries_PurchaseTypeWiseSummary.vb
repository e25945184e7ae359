' Builds a purchase type wise summary in a ListView, with one row per STPTCode for the date range
' in ReportFilters(0) and ReportFilters(1). Each row shows the purchase and purchase-return
' amounts, their taxes and two nett columns. Rows come from GSTSummary through QueryExecutor, and
' each amount is formatted with Format_Num. Every column's running sum is added into
' Throw_Total_Footer at the same index as its row cell. The routine shares state with its caller
' through ByRef ReportReload and the AppGlobals flags tmpentercnt and reportAbort, which it sets
' both on the refresh-skip path and at normal completion.
Imports ADODB
Partial Public Class VATReportModule

    Public Sub LoadVATSummaries_PurchaseTypeWiseSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim cnt As Long

        ' A second call while the refresh box is checked and a report is already loaded does not
        ' rebuild anything: it sets the same globals as normal completion, hides the progress bar
        ' and leaves the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        
        ' Marks the report as loaded so the guard above takes effect on the next call.
        ReportReload = True
        LableHading.Text = "Purchase Type Wise Summary"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Called before any row is added; the loop below treats a blank footer slot as zero before
        ' adding to it.
        Call ClearArrayData(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim count As Double = 0


        ' Seven columns follow the order in which the row array is filled: name at index 0,
        ' purchase 1, tax 2, return 3, return tax 4, nett purchase 5 and nett tax 6.
        MastList.Columns.Add("Name", 150, HorizontalAlignment.Left)

        MastList.Columns.Add("Purchase", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("Purchase Return", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("Nett Purchase", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Nett Tax", 160, HorizontalAlignment.Right)


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call xHide("VATSummaries_PurchaseTypeWiseSummary", MastList)

        ' This row buffer of 51 cells is reused for every record; ThrowTotal holds the current
        ' row's nett purchase.
        Dim [Throw](50) As String, ThrowTotal As Double

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' The ERP date format is used only when the company date type matches xVATCompanyDateType
        ' and DateSettingRomanout is off; otherwise dates print as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = xVATCompanyDateType And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " & Date_ConvertToERPDateFormat(CDate(ReportFilters(0))) & " To : " & Date_ConvertToERPDateFormat(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        Dim sql As String

        ' There is one result row per STPTCode. Type 2 feeds the purchase columns and type 10
        ' feeds the return columns, each the type's within the range, tax CGST + SGST + IGST.
        Dim InRange As String = " and m.dated >= " & Date_ConvertToString(CDate(ReportFilters(0)), 0, False) & " and m.dated <= " & Date_ConvertToString(CDate(ReportFilters(1)), 0, False)
        sql = " select STPTCode,"
        sql = sql & " (select name from Master1 where Master1.Code=GSTSummary.STPTCode) as name,"
        sql = sql & " (select SUM(taxamt) from GSTSummary as m where m.STPTCode =GSTSummary.STPTCode and VchType=2" & InRange & ") as sale_amt,"
        sql = sql & " (select SUM(igstamt+cgstamt+sgstamt) from GSTSummary as m where m.STPTCode=GSTSummary.STPTCode and VchType=2" & InRange & ")  as tax_amt,"
        sql = sql & " (select  SUM(taxamt) from GSTSummary as m where m.STPTCode =GSTSummary.STPTCode and VchType=10" & InRange & ") as salereturn_amt,"
        sql = sql & " (select SUM(igstamt+cgstamt+sgstamt) from GSTSummary as m where m.STPTCode=GSTSummary.STPTCode and VchType=10" & InRange & ")  as salereturntax_amt "
        ' The outer query picks only the STPTCodes with at least one type 2 or 10 row inside the
        ' range. A correlated sum over no matching rows comes back NULL, which the loop shows as
        ' an empty cell.
        sql = sql & " from GSTSummary where vchtype in(2,10) "
        sql = sql & " and dated >= " & Date_ConvertToString(CDate(ReportFilters(0)), 0, False)
        sql = sql & "  and dated <= " & Date_ConvertToString(CDate(ReportFilters(1)), 0, False)

        sql = sql & " group by STPTCode order by STPTCode  "
        Dim outRecordSet As New Recordset
        outRecordSet = QueryExecutor.RunSqlQueryReturn(sql, 1)

        cnt = 1
        While Not outRecordSet.EOF
            ' Checked once per row; an abort keeps the rows already added and returns without
            ' hiding the progress bar.
            If AppGlobals.reportAbort Then Exit Sub
            ' cnt starts at 1, so with 4 records the bar shows 25, 50, 75 and then 100.
            PrgressBar.Value = (cnt / outRecordSet.RecordCount) * 100
            cnt = cnt + 1
            ' Cells 0 to 10 are blanked so that a NULL field in this record does not show the
            ' previous record's value.
            [Throw](0) = ""
            [Throw](1) = ""
            [Throw](2) = ""
            [Throw](3) = ""
            [Throw](4) = ""
            [Throw](5) = ""
            [Throw](6) = ""
            [Throw](7) = ""
            [Throw](8) = ""
            [Throw](9) = ""
            [Throw](10) = ""

            ' Numeric copies used for the nett columns; each stays 0 when its field is NULL.
            Dim WithTaxTotal As Double = 0.0
            Dim WithOutTaxTotal As Double = 0.0
            Dim SalesReturnTotalPurchase As Double = 0.0
            Dim SalesReturnTotalTax As Double = 0.0

            Dim SalesReturnTotalPurchase_1 As Double = 0.0
            Dim SalesReturnTotalTax_1 As Double = 0.0

            Dim TaxTotal As Double
            Dim SalesTotal As Double = 0.0
            Dim SalesTotal_1 As Double = 0.0


            count = 0
            ' count walks the cell index, and each block advances it even when its field is NULL,
            ' which keeps cells aligned with their columns.
            [Throw](CDbl(count)) = outRecordSet.Fields("name").Value
            count += 1

            If Not IsDBNull(outRecordSet.Fields("sale_amt").Value) Then
                [Throw](CDbl(count)) = Format_Num(outRecordSet.Fields("sale_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                WithTaxTotal = Format_Num(outRecordSet.Fields("sale_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                WithOutTaxTotal = Format_Num(outRecordSet.Fields("sale_amt").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                ' The footer slot accumulates this column and is rounded to 2 places on each add;
                ' for example, a blank slot becomes 0, and adding 100.5 and then 20 over two rows
                ' leaves 120.5.
                If Len(Trim$(Throw_Total_Footer(CDbl(count)))) = 0 Then Throw_Total_Footer(CDbl(count)) = 0
                Throw_Total_Footer(CDbl(count)) = Format_Num(CDbl(Throw_Total_Footer(CDbl(count))) + CDbl(outRecordSet.Fields("sale_amt").Value), 2)
            End If

            count += 1
            If Not IsDBNull(outRecordSet.Fields("tax_amt").Value) Then
                [Throw](CDbl(count)) = Format_Num(outRecordSet.Fields("tax_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                SalesTotal = Format_Num(outRecordSet.Fields("tax_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                SalesTotal_1 = Format_Num(outRecordSet.Fields("tax_amt").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim$(Throw_Total_Footer(CDbl(count)))) = 0 Then Throw_Total_Footer(CDbl(count)) = 0
                Throw_Total_Footer(CDbl(count)) = Format_Num(CDbl(Throw_Total_Footer(CDbl(count))) + CDbl(outRecordSet.Fields("tax_amt").Value), 2)
            End If

            count += 1

            If Not IsDBNull(outRecordSet.Fields("salereturn_amt").Value) Then
                ' Return amounts are shown and footed negated, so a stored 200 appears as -200 in
                ' cell 3 and lowers footer slot 3 by 200.
                [Throw](CDbl(count)) = Format_Num(outRecordSet.Fields("salereturn_amt").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)

                If Len(Trim$(Throw_Total_Footer(CDbl(count)))) = 0 Then Throw_Total_Footer(CDbl(count)) = 0
                Throw_Total_Footer(CDbl(count)) = Format_Num(CDbl(Throw_Total_Footer(CDbl(count))) + CDbl(outRecordSet.Fields("salereturn_amt").Value * (-1)), 2)
                ' SalesReturnTotalPurchase keeps the value as stored, not negated, and it is this
                ' value that feeds the nett purchase below.
                SalesReturnTotalPurchase = Format_Num(outRecordSet.Fields("salereturn_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                SalesReturnTotalPurchase_1 = Format_Num(outRecordSet.Fields("salereturn_amt").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
            End If

            count += 1
            If Not IsDBNull(outRecordSet.Fields("salereturntax_amt").Value) Then
                [Throw](CDbl(count)) = Format_Num(outRecordSet.Fields("salereturntax_amt").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                SalesReturnTotalTax = Format_Num(outRecordSet.Fields("salereturntax_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                SalesReturnTotalTax_1 = Format_Num(outRecordSet.Fields("salereturntax_amt").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)

                If Len(Trim$(Throw_Total_Footer(CDbl(count)))) = 0 Then Throw_Total_Footer(CDbl(count)) = 0
                Throw_Total_Footer(CDbl(count)) = Format_Num(CDbl(Throw_Total_Footer(CDbl(count))) + CDbl(outRecordSet.Fields("salereturntax_amt").Value * (-1)), 2)
            End If

            count += 1

            ' Nett purchase adds the purchase value and SalesReturnTotalPurchase as read from the
            ' record; when the purchase is NULL, the sum is the return value alone.
            ThrowTotal = WithTaxTotal + SalesReturnTotalPurchase
            [Throw](CDbl(count)) = Format_Num(ThrowTotal, DefaultInfoSettings.CurrencyDecimalPlace)
            If Len(Trim$(Throw_Total_Footer(CDbl(count)))) = 0 Then Throw_Total_Footer(CDbl(count)) = 0
            Throw_Total_Footer(CDbl(count)) = Format_Num(CDbl(Throw_Total_Footer(CDbl(count))) + ThrowTotal, 2)


            count += 1

            ' Nett tax pairs the two tax values the same way. Both nett cells are filled for every
            ' row, showing a formatted 0 when both inputs are NULL.
            TaxTotal = SalesTotal + SalesReturnTotalTax
            [Throw](CDbl(count)) = Format_Num(TaxTotal, DefaultInfoSettings.CurrencyDecimalPlace)

            If Len(Trim$(Throw_Total_Footer(CDbl(count)))) = 0 Then Throw_Total_Footer(CDbl(count)) = 0
            Throw_Total_Footer(CDbl(count)) = Format_Num(CDbl(Throw_Total_Footer(CDbl(count))) + TaxTotal, 2)

            count += 1


            ' The item is built from the whole array: cell 0 becomes the item text, and cells 1 to
            ' 6 fill the six amount columns.
            Dim I As New ListViewItem([Throw])
            ' The tag packs the register key, both filter values, the literal ONE and the row
            ' name, each followed by a semicolon.
            I.Tag = "VATSummaries_PurchaseTypeWiseRegister;" & ReportFilters(0) & ";" & ReportFilters(1) & ";ONE;" & outRecordSet.Fields("name").Value & ";"

            MastList.Items.Add(I)

            outRecordSet.MoveNext()
        End While
        ' Normal completion sets the same flags and hides the bar just as the refresh-skip exit
        ' does.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
