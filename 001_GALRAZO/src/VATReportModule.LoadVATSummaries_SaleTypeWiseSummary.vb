' Builds the sale type summary in a ListView. One grouped query over GSTSummary returns, for each
' STPTCode, its name and four sums, and the loop turns each result row into seven cells plus a
' tag. Running column totals live as strings in the caller's Throw_Total_Footer array, at the same
' index as the cell they total, so the cell position x drives both. AppGlobals.reportAbort is
' checked before every row and is set again, together with tmpentercnt, when loading ends.
Imports System.Data.OleDb
Imports System.Math
Imports System.Data.SQLite

Partial Public Class VATReportModule

    ''' <summary>
    ''' Fills MastList with sales, sales returns, their taxes and net figures per sale type,
    ''' adding each column into Throw_Total_Footer for the footer. If the report is already
    ''' loaded and RefreshReport is checked, it only stops the load.
    ''' </summary>
    Sub LoadVATSummaries_SaleTypeWiseSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long

        ' Both conditions are needed because ReportReload is only set True by the branch below, so
        ' this path is taken only on a call that comes after a load has started.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Setting this before the query is what sends the next call that has RefreshReport
            ' checked into the stop branch above.
            ReportReload = True
            LableHading.Text = "Sale Type Wise Summary"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            InitializeHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5,
                                   Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4,
                                   Throw_Total_Footer)

            Dim x As Double
            x = 0
            MastList.Columns.Add("Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sales Return", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Tax", 160, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ReadListViewHeader("VATSummaries_SaleTypeWiseSummary", MastList)

            ' The index in this array matches both the column order and the Throw_Total_Footer
            ' slot for that column, because x steps through them in the same order. Only indexes 0
            ' to 6 are filled.
            Dim Itmmm(50) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' A full display date is used only when the company date type is gCFullDisplay and
            ' DateSettingRomanout is off. Otherwise both ends use dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = gCFullDisplay And Not AppGlobals.DateSettingRomanout Then
                Lbl_Header2.Text = "From : " & FormatFullDisplayDate(CDate(ReportFilters(0))) & " To : " & FormatFullDisplayDate(CDate(ReportFilters(1)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            Dim aitm As ListViewItem

            ' VchType 9 feeds the sales columns and VchType 3 the sales return columns, each the
            ' type's within the range. Amounts come from taxamt and taxes from CGST + SGST + IGST.
            Dim InRange As String = " and m.dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & " and m.dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False)
            ' Each correlated subquery repeats InRange against alias m, so every sum covers only
            ' rows of the same STPTCode, voucher type and date range.
            Dim Qry As String = " select STPTCode,"
            Qry = Qry & "(select name from Master1 where Master1.Code=GSTSummary.STPTCode) as name,"
            Qry = Qry & "(select SUM(taxamt) from GSTSummary as m where m.STPTCode =GSTSummary.STPTCode and VchType=9" & InRange & ") as sale_amt,"
            Qry = Qry & "(select SUM(igstamt+cgstamt+sgstamt) from GSTSummary as m where m.STPTCode=GSTSummary.STPTCode and VchType=9" & InRange & ")  as tax_amt,"
            Qry = Qry & "(select  SUM(taxamt) from GSTSummary as m where m.STPTCode =GSTSummary.STPTCode and VchType=3" & InRange & ") as salereturn_amt,"
            Qry = Qry & "(select SUM(igstamt+cgstamt+sgstamt) from GSTSummary as m where m.STPTCode=GSTSummary.STPTCode and VchType=3" & InRange & ")  as salereturntax_amt"
            Qry = Qry & " from GSTSummary where vchtype in(9,3) "


            ' Because of this outer filter, a sale type appears only if it has at least one type 9
            ' or type 3 row in the range. A type with only returns gets NULL sale_amt and tax_amt,
            ' which leaves those cells blank.
            Qry = Qry & " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & ""

            ' One row per sale type.
            Qry = Qry & " group by STPTCode order by STPTCode  "

            Dim RSSql As ADODB.Recordset = New ADODB.Recordset
            RSSql = AppGlobals.RunSqlQueryReturn(Qry, 1)
            ' i counts the row being drawn, so the bar reaches 100 on the last row. With 4 rows it
            ' shows 25, 50, 75 and then 100.
            i = 1

            Do Until RSSql.EOF = True
                ' Returning here skips the flag setting and progress bar hiding that run after the
                ' loop.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                PrgressBar.Value = (CDbl(i) / CDbl(RSSql.RecordCount)) * 100
                i = i + 1
                ' A cell left as "" stays blank when its sum is NULL.
                Itmmm(0) = ""
                Itmmm(1) = ""
                Itmmm(2) = ""
                Itmmm(3) = ""
                Itmmm(4) = ""
                Itmmm(5) = ""
                Itmmm(6) = ""
                Itmmm(7) = ""
                Itmmm(8) = ""
                Itmmm(9) = ""
                Itmmm(10) = ""

                Dim Sales As Double
                x = 0
                ' These are declared inside the loop with zero initialisers, so a NULL field
                ' counts as 0 for this row instead of carrying over a value from the previous row.
                Dim SaleReturn As Double = 0

                Dim SaleAmount As Double = 0
                Dim NettSalesAmt As Double = 0
                Dim NettTaxAmt As Double = 0
                Dim SaleTax As Double = 0
                Dim SaleReturnTax As Double = 0
                Dim ReturnTaxAmt As Double = 0
                Dim NegReturnTaxAmt As Double = 0
                Dim Tmp_STPTCode As Integer = 0

                Itmmm(x) = RSSql.Fields("name").Value
                x = x + 1

                ' Sales is shown with its sign flipped, while SaleAmount keeps the signed sum for
                ' the Nett Sales step. That value goes through ValueFormatDecPoint and back to
                ' Double, so it is already rounded to CurrencyDecimalPlace.
                If IsDBNull(RSSql.Fields("sale_amt").Value) = False Then
                    Itmmm(x) = ValueFormatDecPoint(RSSql.Fields("sale_amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    SaleAmount = CStr(ValueFormatDecPoint(RSSql.Fields("sale_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                    SaleTax = CStr(ValueFormatDecPoint(RSSql.Fields("sale_amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace))
                    ' A blank footer slot is set to 0 first so that CDbl can parse it. Footer
                    ' totals are rounded to 2 places, whatever CurrencyDecimalPlace is.
                    If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                        Throw_Total_Footer(x) = 0
                    End If
                    Throw_Total_Footer(x) = ValueFormatDecPoint(CDbl(Throw_Total_Footer(x)) + CDbl(RSSql.Fields("sale_amt").Value * -1), 2)
                End If
                x = x + 1

                If IsDBNull(RSSql.Fields("tax_amt").Value) = False Then
                    Itmmm(x) = ValueFormatDecPoint(RSSql.Fields("tax_amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' NettTaxAmt holds the signed sales tax sum, not a net figure. It becomes one
                    ' only when it is added to ReturnTaxAmt at the Nett Tax step.
                    NettTaxAmt = CStr(ValueFormatDecPoint(RSSql.Fields("tax_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                    SaleReturnTax = CStr(ValueFormatDecPoint(RSSql.Fields("tax_amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace))
                    If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                        Throw_Total_Footer(x) = 0
                    End If
                    Throw_Total_Footer(x) = ValueFormatDecPoint(CDbl(Throw_Total_Footer(x)) + CDbl(RSSql.Fields("tax_amt").Value * -1), 2)
                End If

                x = x + 1
                If IsDBNull(RSSql.Fields("salereturn_amt").Value) = False Then
                    ' Return amounts are shown with the sign they have in the query, unlike the
                    ' sales columns, and SaleReturn keeps that same value.
                    Itmmm(x) = ValueFormatDecPoint(RSSql.Fields("salereturn_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                        Throw_Total_Footer(x) = 0
                    End If
                    Throw_Total_Footer(x) = ValueFormatDecPoint(CDbl(Throw_Total_Footer(x)) + CDbl(RSSql.Fields("salereturn_amt").Value), 2)
                    SaleReturn = CStr(ValueFormatDecPoint(RSSql.Fields("salereturn_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                    NettSalesAmt = CStr(ValueFormatDecPoint(RSSql.Fields("salereturn_amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace))
                End If
                x = x + 1

                If IsDBNull(RSSql.Fields("salereturntax_amt").Value) = False Then
                    Itmmm(x) = ValueFormatDecPoint(RSSql.Fields("salereturntax_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' ReturnTaxAmt keeps the signed return tax for the Nett Tax step, just as
                    ' SaleReturn does for Nett Sales.
                    ReturnTaxAmt = CStr(ValueFormatDecPoint(RSSql.Fields("salereturntax_amt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                    NegReturnTaxAmt = CStr(ValueFormatDecPoint(RSSql.Fields("salereturntax_amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace))
                    If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                        Throw_Total_Footer(x) = 0
                    End If
                    Throw_Total_Footer(x) = ValueFormatDecPoint(CDbl(Throw_Total_Footer(x)) + CDbl(RSSql.Fields("salereturntax_amt").Value), 2)
                End If

                x = x + 1

                Dim NettSales As Double
                ' For example, sale_amt -1000 and salereturn_amt 200 show as Sales 1000 and Sales
                ' Return 200. NettSales is then -800 and is shown as 800, which is Sales minus
                ' Sales Return.
                NettSales = SaleAmount + SaleReturn
                Itmmm(x) = ValueFormatDecPoint(NettSales * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                    Throw_Total_Footer(x) = 0
                End If
                Throw_Total_Footer(x) = ValueFormatDecPoint(Throw_Total_Footer(x) + (NettSales * -1), 2)

                x = x + 1
                Dim TaxAmount As Double
                ' This follows the same rule as Nett Sales: tax -150 and return tax 30 give a
                ' TaxAmount of -120, shown as 120, which is Tax minus the return Tax.
                TaxAmount = NettTaxAmt + ReturnTaxAmt
                Itmmm(x) = ValueFormatDecPoint(TaxAmount * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                    Throw_Total_Footer(x) = 0
                End If
                Throw_Total_Footer(x) = ValueFormatDecPoint(Throw_Total_Footer(x) + (TaxAmount * -1), 2)

                x = x + 1

                aitm = New ListViewItem(Itmmm)
                ' The tag is a semicolon-separated key made of the register name, both filter
                ' dates, the literal ONE and the sale type name, ending with a trailing semicolon.
                aitm.Tag = "VATSummaries_SaleTypeWiseRegister;" & ReportFilters(0) & ";" & ReportFilters(1) & ";ONE;" & RSSql.Fields("name").Value & ";"

                MastList.Items.Add(aitm)
                RSSql.MoveNext()

            Loop
            ' These are the same flag and progress bar steps as the stop branch. They run once
            ' every row has been added.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If

    End Sub
End Class
