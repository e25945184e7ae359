' Builds the "Sale VAT Summary" report in a ListView: it resets the grid and footer, sums the
' GSTSummary rows in the chosen date range for each code, tax rate and local/import flag, and adds
' one row per group. The rows show sales, tax, sales returns, return tax and the nett figures. The
' date range comes from ReportFilters(0) and (1), and Throw_Total_Footer gathers column totals as
' each row is added. The shared flags ReportReload, reportAbort and tmpentercnt decide whether a
' call builds the report or stops at once.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class VATReportModule
    ''' <summary>
    ''' Fills MastList with one row per group of tax code, rate and local/import flag, and
    ''' keeps a running footer total for each column. Columns and footer slots share the same index,
    ''' 1 to 6.
    ''' </summary>
    Public Sub LoadVATSummaries_SaleVATSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of rows handled so far, used only to work out the progress bar
        ' percentage.
        Dim tmpcnt As Long
        ' When the refresh box is ticked and a load has already happened, this call only raises
        ' the abort flags, hides the progress bar and returns. Otherwise it marks the report as
        ' loaded, so the next such call takes this branch.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Sale VAT Summary"


        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Called before the columns are rebuilt, with the header and footer labels and the footer
        ' array whose slots 1 to 6 are summed below.
        Call Total_Footer_Array_empty(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Acts as the column index into LI and Throw_Total_Footer for each row. It steps 0 to 6,
        ' matching the seven columns added next.
        Dim selectedMasterCount As Double = 0
        MastList.Columns.Add("Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Sales", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Sales Return", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Nett Sales", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Nett Tax", 160, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call CreateTmpStockTable("VATSummaries_SaleVATSummary", MastList)

        ' Holds one row's cell texts. Index 0 is the name column and indexes 1 to 6 are the amount
        ' columns, in column order.
        Dim LI(50) As String

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Uses StrDtSpace for the range only when the company date type is the Roman one and
        ' DateSettingRomanout is False. Every other case prints dd-MM-yyyy.
        If Comp_CompanyDateType = conCompanyDateType_Roman And DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " & StrDtSpace(CDate(ReportFilters(0))) & " To : " & StrDtSpace(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        'localinterstate
        Dim StrSql As String

        ' Rows with VchType 9 feed the sales columns and rows with VchType 3 feed the return
        ' columns. A subquery with no matching rows returns NULL, which leaves that cell blank.
        ' Each total is the type's at the row's rate within the range.
        Dim RateInRange As String = " and m.taxrate=GSTSummary.taxrate and m.dated >= " & funcGetDate(CDate(ReportFilters(0)), 0, False) & " and m.dated <= " & funcGetDate(CDate(ReportFilters(1)), 0, False)
        StrSql = " select STPTCode,taxrate,localinterstate,"
        StrSql += " (select name from Master1 where Master1.Code=GSTSummary.STPTCode) as name,"
        StrSql += " (select SUM(taxamt) from GSTSummary as m where m.STPTCode =GSTSummary.STPTCode and VchType=9" & RateInRange & ") as sale_amt,"
        StrSql += " (select SUM(igstamt+cgstamt+sgstamt) from GSTSummary as m where m.STPTCode=GSTSummary.STPTCode and VchType=9" & RateInRange & ")  as tax_amt,"
        StrSql += " (select  SUM(taxamt) from GSTSummary as m where m.STPTCode =GSTSummary.STPTCode and VchType=3" & RateInRange & ") as salereturn_amt,"
        StrSql += " (select SUM(igstamt+cgstamt+sgstamt) from GSTSummary as m where m.STPTCode=GSTSummary.STPTCode and VchType=3" & RateInRange & ")  as salereturntax_amt "
        StrSql += " from GSTSummary where vchtype in(9,3) "
        StrSql += " and dated >= " & funcGetDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcGetDate(CDate(ReportFilters(1)), 0, False) & ""
        StrSql += " group by STPTCode,taxrate,localinterstate order by STPTCode  "

        Dim mrs As Recordset = New Recordset
        mrs = AppGlobals.RunSqlQueryReturn(StrSql, 1)

        Dim liArray As ListViewItem
        tmpcnt = 1
        Do While Not mrs.EOF

            If reportAbort = True Then
                Exit Sub
            End If

            ' The percentage reaches 100 exactly on the last row, because tmpcnt starts at 1. With
            ' 4 rows the bar reads 25, 50, 75 and 100.
            PrgressBar.Value = (CDbl((tmpcnt) / CDbl(mrs.RecordCount) * 100))
            tmpcnt = tmpcnt + 1

            ' Blanks the cells again for each row, so a NULL total leaves its cell empty instead
            ' of showing the previous row's value.
            LI(0) = "" : LI(1) = "" : LI(2) = "" : LI(3) = "" : LI(4) = "" : LI(5) = "" : LI(6) = "" : LI(7) = "" : LI(8) = "" : LI(9) = "" : LI(10) = ""

            selectedMasterCount = 0

            Dim SaleAmt As Double = 0
            Dim SaleNettAmt As Double = 0

            Dim SalesRetAmt As Double = 0
            Dim SalesRetNettAmt As Double = 0

            Dim SaleTaxAmt As Double = 0
            Dim SaleTaxNettAmt As Double = 0

            Dim SaleTaxReturnAmt As Double = 0
            Dim SaleNettTaxReturnAmt As Double = 0

            ' A flag of 0 labels the row Local and any other value labels it Import. For example,
            ' rate 5 with flag 0 gives "Local-5%".
            If mrs.Fields("localinterstate").Value = 0 Then
                LI(selectedMasterCount) = "Local-" & mrs.Fields("taxrate").Value & "%"
            Else
                LI(selectedMasterCount) = "Import-" & mrs.Fields("taxrate").Value & "%"
            End If

            selectedMasterCount = selectedMasterCount + 1

            If Not IsDBNull(mrs.Fields("sale_amt").Value) Then
                ' Sales and their tax are shown with the sign flipped, so a sale_amt of -1000
                ' displays as 1000. The return columns below keep the stored sign.
                LI(selectedMasterCount) = NumberFormat(CDbl(mrs.Fields("sale_amt").Value * -1), Comp_CurrencyDecimalPlace)


                ' Keeps the unflipped value so it can be added to the return amount when the nett
                ' column is worked out.
                SaleAmt = NumberFormat(CDbl(mrs.Fields("sale_amt").Value), Comp_CurrencyDecimalPlace)

                SaleNettAmt = NumberFormat(CDbl(mrs.Fields("sale_amt").Value * -1), Comp_CurrencyDecimalPlace)

                ' A blank footer slot is seeded with "0" first, because CDbl on an empty string
                ' would throw.
                If Len(Trim(Throw_Total_Footer(selectedMasterCount))) = 0 Then Throw_Total_Footer(selectedMasterCount) = CStr(0)
                ' Footer totals are rounded to 2 places on each addition, not to
                ' Comp_CurrencyDecimalPlace like the cells.
                Throw_Total_Footer(selectedMasterCount) = NumberFormat(CDbl(Throw_Total_Footer(selectedMasterCount)) + CDbl(mrs.Fields("sale_amt").Value * -1), 2)
            End If

            selectedMasterCount = selectedMasterCount + 1
            If Not IsDBNull(mrs.Fields("tax_amt").Value) Then
                LI(selectedMasterCount) = NumberFormat(CDbl(mrs.Fields("tax_amt").Value * -1), Comp_CurrencyDecimalPlace)


                SaleTaxAmt = NumberFormat(CDbl(mrs.Fields("tax_amt").Value), Comp_CurrencyDecimalPlace)

                SaleTaxNettAmt = NumberFormat(CDbl(mrs.Fields("tax_amt").Value * -1), Comp_CurrencyDecimalPlace)

                If Len(Trim(Throw_Total_Footer(selectedMasterCount))) = 0 Then Throw_Total_Footer(selectedMasterCount) = CStr(0)
                Throw_Total_Footer(selectedMasterCount) = NumberFormat(CDbl(Throw_Total_Footer(selectedMasterCount)) + CDbl(mrs.Fields("tax_amt").Value * -1), 2)
            End If


            selectedMasterCount = selectedMasterCount + 1
            If Not IsDBNull(mrs.Fields("salereturn_amt").Value) Then
                ' Return amounts go into both the cell and the footer total as stored, without
                ' flipping the sign.
                LI(selectedMasterCount) = NumberFormat(CDbl(mrs.Fields("salereturn_amt").Value), Comp_CurrencyDecimalPlace)

                If Len(Trim(Throw_Total_Footer(selectedMasterCount))) = 0 Then Throw_Total_Footer(selectedMasterCount) = CStr(0)
                Throw_Total_Footer(selectedMasterCount) = NumberFormat(CDbl(Throw_Total_Footer(selectedMasterCount)) + CDbl(mrs.Fields("salereturn_amt").Value), 2)


                ' Like SaleAmt, this stays 0 when the column is NULL, so the nett total still
                ' works with only sales or only returns.
                SalesRetAmt = NumberFormat(CDbl(mrs.Fields("salereturn_amt").Value), Comp_CurrencyDecimalPlace)

                SalesRetNettAmt = NumberFormat(CDbl(mrs.Fields("salereturn_amt").Value * -1), Comp_CurrencyDecimalPlace)

            End If

            selectedMasterCount = selectedMasterCount + 1
            If Not IsDBNull(mrs.Fields("salereturntax_amt").Value) Then
                LI(selectedMasterCount) = NumberFormat(CDbl(mrs.Fields("salereturntax_amt").Value), Comp_CurrencyDecimalPlace)

                SaleTaxReturnAmt = NumberFormat(CDbl(mrs.Fields("salereturntax_amt").Value), Comp_CurrencyDecimalPlace)

                SaleNettTaxReturnAmt = NumberFormat(CDbl(mrs.Fields("salereturntax_amt").Value * -1), Comp_CurrencyDecimalPlace)

                If Len(Trim(Throw_Total_Footer(selectedMasterCount))) = 0 Then Throw_Total_Footer(selectedMasterCount) = CStr(0)
                Throw_Total_Footer(selectedMasterCount) = NumberFormat(CDbl(Throw_Total_Footer(selectedMasterCount)) + CDbl(mrs.Fields("salereturntax_amt").Value), 2)

            End If

            selectedMasterCount = selectedMasterCount + 1

            ' Nett sales is the sum of the raw sale and return values, then flipped for display.
            ' With sale_amt -1000 and salereturn_amt 200 the nett is -800, shown as 800.
            Dim SaleNettAmtTotal As Double = SaleAmt + SalesRetAmt

            ' Unlike the four columns before it, this cell is always filled. If both totals are
            ' NULL it shows 0.
            LI(selectedMasterCount) = NumberFormat(SaleNettAmtTotal * -1, Comp_CurrencyDecimalPlace)

            If Len(Trim(Throw_Total_Footer(selectedMasterCount))) = 0 Then Throw_Total_Footer(selectedMasterCount) = CStr(0)
            Throw_Total_Footer(selectedMasterCount) = NumberFormat(CDbl(Throw_Total_Footer(selectedMasterCount)) + SaleNettAmtTotal * -1, 2)

            selectedMasterCount = selectedMasterCount + 1
            'Nett Sales Tax
            Dim SaleTaxNett As Double = SaleTaxAmt + SaleTaxReturnAmt


            LI(selectedMasterCount) = NumberFormat(SaleTaxNett * -1, Comp_CurrencyDecimalPlace)

            If Len(Trim(Throw_Total_Footer(selectedMasterCount))) = 0 Then Throw_Total_Footer(selectedMasterCount) = CStr(0)
            Throw_Total_Footer(selectedMasterCount) = NumberFormat(CDbl(Throw_Total_Footer(selectedMasterCount)) + SaleTaxNett * -1, 2)


            selectedMasterCount = selectedMasterCount + 1
            liArray = New ListViewItem(LI)

            ' The tag carries the report key, the from and to filters, the local/import flag and
            ' the rate, joined by semicolons and ending in one. For example:
            ' VATSummaries_Sales;from;to;0;5;.
            liArray.Tag = "VATSummaries_Sales;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & mrs.Fields("localinterstate").Value & ";" & mrs.Fields("taxrate").Value & ";"
            MastList.Items.Add(liArray)
            mrs.MoveNext()
        Loop


        ' Both flags are left True and the bar is hidden, the same state the refresh branch at the
        ' top sets. An abort inside the loop returns before reaching here, so the bar stays
        ' visible in that case.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub



End Class
