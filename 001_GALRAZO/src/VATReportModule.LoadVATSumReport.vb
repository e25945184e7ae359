' Builds a month-by-month VAT summary in a ListView. One aggregated query over GSTSummary returns,
' for each voucher-type group, twelve monthly sums of the taxable amount and of the two tax-amount
' columns. Each group's sums are routed into slot arrays indexed 1 to 12. The arrays are then
' written out section by section (sales, sales return, purchase, purchase return), with per-month
' section totals kept in Tmp_TotalAmt and Tmp_TotalVAT and cleared between sections. Net sales and
' net purchase give a monthly VAT figure, which is chained onto an opening ledger balance to give
' a running payable or receivable row. Progress and cancellation go through the shared reportAbort
' and reccnt fields and the progress bar that is passed in.
Partial Public Class VATReportModule

    ''' <summary>
    ''' ReportFilters is read by position: item 0 selects the mode ("Month-Wise" or not), items 1
    ''' and 3 are the from and to values in month-wise mode, and items 2 and 4 are the from and to
    ''' dates otherwise. ReportReload is ByRef so the flag set here survives into the caller's next
    ''' call.
    ''' </summary>
    Public Sub LoadVATSumReport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' Re-entry guard: when Refresh is checked and a previous call has already set
        ' ReportReload, this call only raises reportAbort and hides the bar. The record loop below
        ' checks reportAbort on every row and stops, and DoEvents lets pending UI messages run
        ' before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Set before any work is done, so a second call made while Refresh is checked takes the
        ' early exit above instead of rebuilding the list.
        ReportReload = True

        Dim TransactionId As Double
        Dim i As Integer
        Dim StrSql, StrSql1 As String
        Dim SNO As Integer

        LableHading.Text = "Vat Summary Report"

        ' Items and columns are both cleared because the column set depends on the chosen month
        ' range; every column is rebuilt below, starting with the 220-wide label column.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        TransactionId = 0
        Dim DynamicColumns As Integer = 0
        Dim DynamicHeader As String = ""
        Dim Header(24) As String

        Call DeclareAccessArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call DeclareAccessArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("VATSumReport", 220, HorizontalAlignment.Left)
        Dim PageVisitStatus(14) As Boolean
        Dim MonList As New List(Of Integer)
        ' Month columns and MonList are filled only when the company date type equals
        ' DateGregorian. Otherwise MonList stays empty, so every per-month loop below runs zero
        ' times and only labels and totals are written.
        If Comp_CompanyDateType = DateGregorian Then
            Dim StartMonth, EndMonth As Integer
            ' Month-wise mode takes month numbers from items 1 and 3 through GetNepMonthEQVNo.
            ' Date mode takes Month() of the dates in items 2 and 4 through GetMonthEQVNo.
            If ReportFilters.Item(0) = "Month-Wise" Then
                StartMonth = GetNepMonthEQVNo(ReportFilters.Item(1))
                EndMonth = GetNepMonthEQVNo(ReportFilters.Item(3))
            Else
                StartMonth = GetMonthEQVNo(Month(ReportFilters.Item(2)))
                EndMonth = GetMonthEQVNo(Month(ReportFilters.Item(4)))
                ' When the from and to dates fall in the same month of different years, EndMonth
                ' drops by one so the loop below wraps through twelve months. For example, April
                ' to April of the next year gives 4 to 12 and then 1 to 3, which is twelve columns
                ' instead of one.
                If StartMonth = EndMonth Then
                    If Year(ReportFilters.Item(2)) <> Year(ReportFilters.Item(4)) Then
                        EndMonth = EndMonth - 1
                    End If
                End If
            End If

            ' Walks from StartMonth to EndMonth inclusive, wrapping from 12 back to 1. A start of
            ' 11 and an end of 2 yield 11, 12, 1, 2: four headers and four MonList entries.
            ' MonList order is the column order, and every row loop below iterates MonList, so the
            ' cells line up with these headers.
            Do
                Dim TmpMont As Integer
                TmpMont = StartMonth
                Header(DynamicColumns) = GetMonthNameByNo(TmpMont) & " Qty."
                MonList.Add(TmpMont)
                PageVisitStatus(DynamicColumns + 1) = True
                DynamicColumns = DynamicColumns + 1
                If StartMonth = EndMonth Then
                    Exit Do
                End If
                StartMonth = StartMonth + 1
                If StartMonth > 12 Then
                    StartMonth = 1
                End If
            Loop
            ' Only filled header slots become columns, so the number of month columns equals
            ' MonList.Count.
            For i = 0 To UBound(Header)
                If Not String.IsNullOrEmpty(Header(i)) Then
                    MastList.Columns.Add(Header(i), 120, HorizontalAlignment.Right)
                End If
            Next
        End If
        Dim FromDate, ToDate As String
        ' FromDate and ToDate are kept as strings and are used only in the row Tags. In month-wise
        ' mode they come from items 1 and 3 through NepToEngDate and CDate; otherwise items 2 and
        ' 4 are used as they are.
        If ReportFilters.Item(0) = "Month-Wise" Then
            FromDate = CDate(NepToEngDate(ReportFilters.Item(1)))
            ToDate = CDate(NepToEngDate(ReportFilters.Item(3)))
        Else
            FromDate = ReportFilters.Item(2)
            ToDate = ReportFilters.Item(4)
        End If

        ' Total is added last. With n month columns it is ListView column n+1, which matches cell
        ' Str(n+1), where the per-row loops leave their index after the last month.
        MastList.Columns.Add("Total", 170, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Str holds one row's cells: index 0 is the label, 1 to n are the months, then the total.
        ' The same array is reused for every ListViewItem, so each row overwrites only the cells
        ' it sets.
        Dim Str(15) As String
        Dim SalesTaxableAmt(11) As Double
        Dim SalesTaxableVAT(11) As Double
        Dim SalesExportAmt(11) As Double
        Dim SalesExportVAT(11) As Double
        Dim SalesExemptAmt(11) As Double
        Dim SalesExemptVAT(11) As Double
        Dim SalesReturnExemptAmt(11) As Double
        Dim SalesReturnTaxableAmt(11) As Double
        Dim SalesReturnTaxableVAT(11) As Double
        Dim PurchaseTaxableAmt(11) As Double
        Dim PurchaseTaxableVAT(11) As Double
        Dim ImportTaxableAmt(11) As Double
        Dim ImportTaxableVAT(11) As Double
        Dim CapitalPurchaseTaxableAmt(11) As Double
        ' The query returns one row per vchtype/LocalInterstate/ZeroTaxType/taxrate/STPTCode
        ' group. Columns tax_k, I_k and S_k are TaxAmt, IGSTAmt and SGSTAmt summed for one
        ' calendar month. Slot k runs from month 7 (k=1) through 12 (k=6), then month 1 (k=7)
        ' through 6 (k=12). MONTH() ignores the year, so the same month of two years lands in one
        ' slot. CPEnable comes from a subquery on master1 keyed by the group's STPTCode.
        StrSql = "SELECT  vchtype, LocalInterstate, ZeroTaxType, taxrate,(select B8 from master1 where code=GSTSummary.STPTCode) as CPEnable,  "
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 7, TaxAmt, 0)) AS tax_1,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 8, TaxAmt, 0)) AS tax_2,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 9, TaxAmt, 0)) AS tax_3,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 10, TaxAmt, 0)) AS tax_4,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 11, TaxAmt, 0)) AS tax_5,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 12, TaxAmt, 0)) AS tax_6,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 1, TaxAmt, 0)) AS tax_7,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 2, TaxAmt, 0)) AS tax_8,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 3, TaxAmt, 0)) As tax_9,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 4, TaxAmt, 0)) AS tax_10,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 5, TaxAmt, 0)) As tax_11,"
        StrSql = StrSql & " SUM(IIF(MONTH(dated)= 6, TaxAmt, 0)) AS tax_12,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 7, IGSTAmt, 0)) As I_1,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 8, IGSTAmt, 0)) As I_2,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 9, IGSTAmt, 0)) As I_3,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 10, IGSTAmt, 0)) As I_4,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 11, IGSTAmt, 0)) As I_5,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 12, IGSTAmt, 0)) As I_6,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 1, IGSTAmt, 0)) As I_7,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 2, IGSTAmt, 0)) As I_8,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 3, IGSTAmt, 0)) As I_9,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 4, IGSTAmt, 0)) As I_10,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 5, IGSTAmt, 0)) As I_11,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 6, IGSTAmt, 0)) As I_12,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 7, SGSTAmt, 0)) As S_1,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 8, SGSTAmt, 0)) As S_2,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 9, SGSTAmt, 0)) As S_3,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 10, SGSTAmt, 0)) As S_4,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 11, SGSTAmt, 0)) As S_5,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 12, SGSTAmt, 0)) As S_6,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 1, SGSTAmt, 0)) As S_7,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 2, SGSTAmt, 0)) As S_8,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 3, SGSTAmt, 0)) As S_9,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 4, SGSTAmt, 0)) As S_10,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 5, SGSTAmt, 0)) As S_11,"
        StrSql = StrSql & " SUM(IIf(Month(dated) = 6, SGSTAmt, 0)) As S_12"
        ' Only four vchtype values are read, and each has its own branch in the record loop below.
        ' ZeroTaxType is grouped on but not used for routing.
        StrSql = StrSql & " FROM GSTSummary	WHERE  vchtype IN (2,9,3,10) "
        ' The date bounds are written into the SQL text through FormatDBValue, using items 1 and 3
        ' in month-wise mode and items 2 and 4 as dates otherwise.
        If ReportFilters.Item(0) = "Month-Wise" Then
            StrSql = StrSql & " And dated >= " & FormatDBValue(NepToEngDate(ReportFilters.Item(1)), 0, False) & " AND dated <= " & FormatDBValue(EngToNepDate(ReportFilters.Item(3)), 0, False) & " "
        Else
            StrSql = StrSql & " And dated >= " & FormatDBValue(CDate(ReportFilters.Item(2)), 0, False) & " AND dated <=  " & FormatDBValue(CDate(ReportFilters.Item(4)), 0, False) & " "
        End If
        StrSql = StrSql & "GROUP BY  vchtype, LocalInterstate, ZeroTaxType, taxrate,STPTCode ORDER BY  vchtype "
        ' The period label shows items 1 and 3 in both modes.
        Lbl_Header4.Text = "From : " & ReportFilters.Item(1) & " To : " & ReportFilters.Item(3)
        Dim Rs As New ADODB.Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(StrSql, 1)
        ' reccnt starts at 1 and rises once per row, so the bar reaches 100 on the last row. With
        ' four rows it shows 25, 50, 75 and then 100.
        reccnt = 1
        Dim VAtPrevBalance As Double = 0
        ' The opening balance is the BalAmt2 of the latest TB_AccountLedger row for master code
        ' 1464 dated before the start. TOP 1 with ORDER BY Date DESC picks that row. The start
        ' date is always taken from item 1 through NepToEngDate, whatever the mode.
        StrSql1 = " Select top 1 BalAmt2 from TB_AccountLedger where mastercode1=1464 And Date< " & FormatDBValue(NepToEngDate(ReportFilters.Item(1)), 0, False) & " order by Date desc "

        Dim RS1 As New ADODB.Recordset
        RS1 = QueryExecutor.RunSqlQueryReturn(StrSql1, 1)
        ' No matching row, or a null BalAmt2, leaves the opening balance at 0. It is added only to
        ' the first listed month of the running VAT balance further down.
        If RS1.RecordCount >= 1 Then
            If Not IsDBNull(RS1.Fields("BalAmt2").Value) Then
                VAtPrevBalance = RS1.Fields("BalAmt2").Value
            End If
        Else
            VAtPrevBalance = 0
        End If
        ' These arrays are indexed by the query's slot k (1 to 12). They are sized 0 to 14 so the
        ' grand totals stored later at index MonList.Count + 1 also fit.
        Dim Tmp_SalesTaxableAmt(14) As Double
        Dim Tmp_SalesTaxableVAT(14) As Double
        Dim Tmp_SalesExportAmt(14) As Double
        Dim Tmp_SalesExportVAT(14) As Double
        Dim Tmp_SalesExemptAmt(14) As Double
        Dim Tmp_SalesExemptVAT(14) As Double
        Dim Tmp_PurchaseTaxableAmt(14) As Double
        Dim Tmp_PurchaseTaxableVAT(14) As Double
        Dim Tmp_PurchaseImportTaxableAmt(14) As Double
        Dim Tmp_PurchaseImportTaxableVAT(14) As Double
        Dim Tmp_PurchaseExemptAmt(14) As Double
        Dim Tmp_PurchaseExemptTaxAmt(14) As Double
        Dim Tmp_SalesReturnTaxableAmt(14) As Double
        Dim Tmp_SalesReturnTaxableVAT(14) As Double
        Dim Tmp_CPTaxableAmt(14) As Double
        Dim Tmp_CPTaxableVAT(14) As Double
        Dim TotalSA As Double = 0
        Dim Tmp_TotalAmt(14) As Double
        Dim Tmp_TotalVAT(14) As Double
        Dim TotalSalesVAT(14) As Double
        Dim TotalSales(14) As Double
        Dim TotalPurchaseVAT(14) As Double
        Dim TotalPurchase(14) As Double
        Dim NetSales(14) As Double
        Dim NetPurchase(14) As Double
        Dim VATPayable(14) As Double
        Dim TotalPurchaseAmt(14) As Double
        Dim Tmp_PurchaseReturnTaxableAmt(14) As Double
        Dim Tmp_PurchaseReturnTaxableVAT(14) As Double
        Dim Tmp_PurchaseReturnExemptAmt(14) As Double
        Dim Tmp_PurchaseReturnImportTaxableAmt(14) As Double
        Dim Tmp_PurchaseReturnImportTaxableVAT(14) As Double
        Dim Tmp_PurchaseReturnCreditNoteImportTaxableAmt(14) As Double
        Dim Tmp_PurchaseReturnCreditNoteImportTaxableVAT(14) As Double
        Dim Tmp_ImportReturnTaxableAmt(14) As Double
        Dim Tmp_ImportReturnTaxableVAT(14) As Double
        Dim Tmp_PurchaseReturnExemptTaxAmt(14) As Double
        Dim Tmp_CPRTaxableAmt(14) As Double
        Dim Tmp_CPRTaxableVAT(14) As Double
        ' SNo1 mirrors the loop counter SNO while the recordset is read. Afterwards it is reused
        ' as the slot that GetMonthEQVNo returns for each MonList month.
        Dim SNo1 As Integer = 0
        ' Each group row adds its twelve monthly sums into at most one amount/VAT pair of slot
        ' arrays. The pair is chosen by vchtype, LocalInterstate, taxrate and, for types 2 and 10,
        ' CPEnable.
        Do While Rs.EOF = False
            ' Checked once per group row. If reportAbort was raised, the method returns before any
            ' data row is added, leaving only the rebuilt columns.
            If reportAbort = True Then
                Exit Sub
            Else
                PrgressBar.Value = ((reccnt / Rs.RecordCount) * 100)
                reccnt = reccnt + 1
            End If
            Str(0) = ""
            Str(1) = ""
            Str(2) = ""
            Str(3) = ""
            ' vchtype 9 feeds the Sales section. Local rows (LocalInterstate 0) with a non-zero
            ' rate go to the taxable arrays, local rows with a zero rate go to the exempt arrays,
            ' and every other LocalInterstate value goes to the export arrays whatever the rate.
            If Rs.Fields("vchtype").Value = 9 Then
                If Rs.Fields("LocalInterstate").Value = 0 Then
                    If Rs.Fields("taxrate").Value <> 0 Then
                        For SNO = 1 To 12
                            SNo1 = SNO
                            If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                Tmp_SalesTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                            End If
                            ' VAT for a month is I_k + S_k, added only when both are non-null; one
                            ' null skips that month's VAT while the amount is still added.
                            ' Example: Tax_3 = 1000, I_3 = 0, S_3 = 130 adds 1000 to amount slot 3
                            ' and 130 to VAT slot 3.
                            If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                Tmp_SalesTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                            End If
                        Next
                    Else
                        For SNO = 1 To 12
                            SNo1 = SNO
                            If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                Tmp_SalesExemptAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                            End If
                            If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                Tmp_SalesExemptVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                            End If
                        Next
                    End If
                Else
                    ' Export rows are summed in the same way as taxable rows, into their own pair
                    ' of arrays.
                    For SNO = 1 To 12
                        SNo1 = SNO
                        If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                            Tmp_SalesExportAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                        End If
                        If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                            Tmp_SalesExportVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                        End If
                    Next
                End If
            ElseIf Rs.Fields("vchtype").Value = 2 Then
                ' vchtype 2: when CPEnable is non-zero, only local rows with a non-zero rate reach
                ' the capital purchase arrays, and other CPEnable rows add nothing. Without
                ' CPEnable, local taxable rows go to purchase taxable, local zero-rate rows go to
                ' purchase exempt, and non-local rows go to the import arrays.
                If Rs.Fields("CPEnable").Value <> 0 Then
                    If Rs.Fields("LocalInterstate").Value = 0 And Rs.Fields("taxrate").Value <> 0 Then
                        For SNO = 1 To 12
                            SNo1 = SNO
                            If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                Tmp_CPTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                            End If
                            If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                Tmp_CPTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                            End If
                        Next
                    End If
                Else
                    If Rs.Fields("LocalInterstate").Value = 0 Then
                        If Rs.Fields("taxrate").Value <> 0 Then
                            For SNO = 1 To 12
                                SNo1 = SNO
                                If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                    Tmp_PurchaseTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                                End If
                                If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                    Tmp_PurchaseTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                                End If
                            Next
                        Else
                            For SNO = 1 To 12
                                SNo1 = SNO
                                If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                    Tmp_PurchaseExemptAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                                End If
                                If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                    Tmp_PurchaseExemptTaxAmt(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                                End If
                            Next
                        End If
                    Else
                        ' Both taxrate branches add into the same import arrays, so for non-local
                        ' rows the rate has no effect on where the sums land.
                        If Rs.Fields("taxrate").Value <> 0 Then
                            For SNO = 1 To 12
                                SNo1 = SNO
                                If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                    Tmp_PurchaseImportTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                                End If
                                If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                    Tmp_PurchaseImportTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                                End If
                            Next
                        Else
                            For SNO = 1 To 12
                                SNo1 = SNO
                                If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                    Tmp_PurchaseImportTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                                End If
                                If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                    Tmp_PurchaseImportTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                                End If
                            Next
                        End If
                    End If
                End If
            ElseIf Rs.Fields("vchtype").Value = 3 Then
                ' vchtype 3 counts only local rows; non-local rows add nothing. Taxable rows go to
                ' Tmp_PurchaseReturnTaxable*, which the report prints under "Sales Return".
                ' Zero-rate rows add their amount to Tmp_PurchaseReturnExemptAmt and no VAT.
                If Rs.Fields("LocalInterstate").Value = 0 Then
                    If Rs.Fields("taxrate").Value <> 0 Then
                        For SNO = 1 To 12
                            SNo1 = SNO
                            If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                Tmp_PurchaseReturnTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                            End If
                            If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                Tmp_PurchaseReturnTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                            End If
                        Next
                    Else
                        For SNO = 1 To 12
                            SNo1 = SNO
                            If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                Tmp_PurchaseReturnExemptAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                            End If
                        Next
                    End If
                End If
            ElseIf Rs.Fields("vchtype").Value = 10 Then
                ' vchtype 10 follows the same split as vchtype 2. With CPEnable, local taxable
                ' rows go to the capital purchase return arrays. Otherwise local taxable rows go
                ' to Tmp_PurchaseReturnImportTaxable*, printed as "Taxable Purchase Return", and
                ' local zero-rate rows go to Tmp_PurchaseReturnCreditNoteImportTaxable*, whose
                ' amount is printed as "Exempted Purchase Return".
                If Rs.Fields("CPEnable").Value <> 0 Then
                    If Rs.Fields("LocalInterstate").Value = 0 And Rs.Fields("taxrate").Value <> 0 Then
                        For SNO = 1 To 12
                            SNo1 = SNO
                            If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                Tmp_CPRTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                            End If
                            If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                Tmp_CPRTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                            End If
                        Next
                    End If
                Else
                    If Rs.Fields("LocalInterstate").Value = 0 Then
                        If Rs.Fields("taxrate").Value <> 0 Then
                            For SNO = 1 To 12
                                SNo1 = SNO
                                If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                    Tmp_PurchaseReturnImportTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                                End If
                                If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                    Tmp_PurchaseReturnImportTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                                End If
                            Next
                        Else
                            For SNO = 1 To 12
                                SNo1 = SNO
                                If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                    Tmp_PurchaseReturnCreditNoteImportTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                                End If
                                If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                    Tmp_PurchaseReturnCreditNoteImportTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                                End If
                            Next
                        End If
                    Else
                        ' Non-local type 10 rows go to the import return arrays whatever their
                        ' rate, because both branches write the same pair.
                        If Rs.Fields("taxrate").Value <> 0 Then
                            For SNO = 1 To 12
                                SNo1 = SNO
                                If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                    Tmp_ImportReturnTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                                End If
                                If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                    Tmp_ImportReturnTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                                End If
                            Next
                        Else
                            For SNO = 1 To 12
                                SNo1 = SNO
                                If Not IsDBNull(Rs.Fields("Tax_" & SNO).Value) Then
                                    Tmp_ImportReturnTaxableAmt(SNo1) += Rs.Fields("Tax_" & SNO).Value
                                End If
                                If Not IsDBNull(Rs.Fields("I_" & SNO).Value) And Not IsDBNull(Rs.Fields("S_" & SNO).Value) Then
                                    Tmp_ImportReturnTaxableVAT(SNo1) += Rs.Fields("I_" & SNO).Value + Rs.Fields("S_" & SNO).Value
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            ' Advancing here is what lets the loop reach EOF; every branch above falls through to
            ' this line.
            Rs.MoveNext()
        Loop
        'Capital Purchase 
        Dim Tmp_TotalTaxVAT_CP(14) As Double
        Tmp_TotalTaxVAT_CP(14) = Tmp_PurchaseTaxableVAT(SNo1) + Tmp_PurchaseImportTaxableVAT(SNo1) + Tmp_PurchaseExemptTaxAmt(SNo1) + Tmp_PurchaseReturnTaxableVAT(SNo1)
        Dim Tmp_TotalTaxVAT_CPR(14) As Double
        Tmp_TotalTaxVAT_CPR(14) = (Tmp_SalesTaxableVAT(SNo1) + Tmp_SalesExportVAT(SNo1) + Tmp_SalesExemptVAT(SNo1) + Tmp_PurchaseReturnImportTaxableVAT(SNo1)) * -1


        ' Section heading rows carry only a label, a colour and no Tag.
        Str(0) = "Sales"
        Dim lvt As ListViewItem
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Blue
        MastList.Items.Add(lvt)

        'Taxable Sales Amt
        Str(0) = "Taxable Sales"
        i = 1
        TotalSA = 0
        ' Pattern used by every data row below. For each MonList month in column order,
        ' GetMonthEQVNo gives the slot, the slot value is formatted into the next cell, it is
        ' added to the row total, and it is folded into Tmp_TotalAmt or Tmp_TotalVAT for the
        ' section total. Sales values are multiplied by -1 for display, so a slot holding -1000
        ' shows as 1,000.00.
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber((Tmp_SalesTaxableAmt(SNo1)) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_SalesTaxableAmt(SNo1))
            Tmp_TotalAmt(SNo1) += (Tmp_SalesTaxableAmt(SNo1)) * -1
        Next
        ' After the loop, i is MonList.Count + 1, the Total column. TotalSA holds the raw sum, so
        ' it is negated here in the same way as the month cells.
        Str(i) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        ' The Tag is a semicolon-separated string: a register name, the from and to values, and
        ' four N flags. Rows under a heading share the register name of their section.
        lvt.Tag = "VATRegister_SaleBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'VAT for Taxable Sales
        Str(0) = "VAT on Taxable Sales"
        i = 1
        TotalSA = 0

        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber((Tmp_SalesTaxableVAT(SNo1)) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_SalesTaxableVAT(SNo1))
            Tmp_TotalVAT(SNo1) += (Tmp_SalesTaxableVAT(SNo1)) * -1
        Next
        Str(i) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_SaleBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Export Sales
        Str(0) = "Export Sales"
        i = 1
        TotalSA = 0

        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber((Tmp_SalesExportAmt(SNo1)) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_SalesExportAmt(SNo1))
            Tmp_TotalAmt(SNo1) += (Tmp_SalesExportAmt(SNo1)) * -1
        Next
        Str(i) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_SaleBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Exempted Sales
        Str(0) = "Local Exempted Sales"
        i = 1
        TotalSA = 0

        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber((Tmp_SalesExemptAmt(SNo1)) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_SalesExemptAmt(SNo1))
            Tmp_TotalVAT(SNo1) += (Tmp_SalesExemptAmt(SNo1)) * -1
        Next
        Str(i) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_SaleBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Total Sales
        Str(0) = "Total Sales/Export"
        i = 1
        TotalSA = 0
        ' The section total per month is the accumulated amount minus the accumulated VAT. The
        ' formatted text is stored back into TotalSalesVAT(k) as a Double, and the grand total
        ' goes to TotalSalesVAT(n+1) so the Net Sales row can read it.
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_TotalAmt(SNo1) - Tmp_TotalVAT(SNo1), 2)
            TotalSalesVAT(SNo1) = Str(i)
            i = i + 1
            TotalSA = TotalSA + (Tmp_TotalAmt(SNo1) - Tmp_TotalVAT(SNo1))
        Next
        Str(i) = FormatNumber(TotalSA, 2)
        TotalSalesVAT(i) = TotalSA
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Blue
        MastList.Items.Add(lvt)

        'Sales Return
        For i = 0 To 12
            Tmp_TotalAmt(i) = 0
            Tmp_TotalVAT(i) = 0
        Next
        ' Spacer row. Clearing cells 0 to 13 keeps month and total values from the previous row
        ' out of it and out of the heading row that follows.
        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        Str(5) = ""
        Str(6) = ""
        Str(7) = ""
        Str(8) = ""
        Str(9) = ""
        Str(10) = ""
        Str(11) = ""
        Str(12) = ""
        Str(13) = ""
        lvt = New ListViewItem(Str)
        MastList.Items.Add(lvt)

        Str(0) = "Sales Return"
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Blue
        MastList.Items.Add(lvt)

        'Exempted Sales Return
        Str(0) = "Exempted Sales Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            ' Sales return rows are printed with their stored sign. Unlike sales rows they are not
            ' multiplied by -1.
            Str(i) = FormatNumber(Tmp_PurchaseReturnExemptAmt(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_PurchaseReturnExemptAmt(SNo1)
            Tmp_TotalAmt(SNo1) += Tmp_PurchaseReturnExemptAmt(SNo1)
        Next
        Str(i) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_SaleReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Taxable Sales Return Amt
        Str(0) = "Taxable Sales Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_PurchaseReturnTaxableAmt(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_PurchaseReturnTaxableAmt(SNo1)
            Tmp_TotalAmt(SNo1) += Tmp_PurchaseReturnTaxableAmt(SNo1)
        Next
        Str(i) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_SaleReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'VAT for Taxable Sales Return
        Str(0) = "VAT on Sales Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_PurchaseReturnTaxableVAT(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_PurchaseReturnTaxableVAT(SNo1)
            Tmp_TotalVAT(SNo1) += Tmp_PurchaseReturnTaxableVAT(SNo1)
        Next
        Str(i) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_SaleReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)
        'Total Sales/Export Return
        Str(0) = "Total Sales/Export Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            ' Same amount-minus-VAT step as the sales total. The results go into TotalSales, per
            ' slot and at index n+1.
            Str(i) = FormatNumber(Tmp_TotalAmt(SNo1) - Tmp_TotalVAT(SNo1), 2)
            TotalSales(SNo1) = Str(i)
            i = i + 1
            TotalSA = TotalSA + (Tmp_TotalAmt(SNo1) - Tmp_TotalVAT(SNo1))
        Next
        Str(i) = FormatNumber(TotalSA, 2)
        TotalSales(i) = TotalSA
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Blue
        MastList.Items.Add(lvt)

        'Total Amount
        For i = 0 To 12
            Tmp_TotalAmt(i) = 0
            Tmp_TotalVAT(i) = 0
        Next

        'net_Sales Tamount

        Str(0) = "Net Sales"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(TotalSalesVAT(SNo1) - TotalSales(SNo1), 2)
            NetSales(SNo1) = Str(i)
            i = i + 1
        Next
        ' i after the loop is again n+1, where both grand totals were stored. This holds because
        ' every loop runs over the same MonList.
        Str(i) = FormatNumber(TotalSalesVAT(i) - TotalSales(i), 2)
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Green
        MastList.Items.Add(lvt)

        'blank
        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        Str(5) = ""
        Str(6) = ""
        Str(7) = ""
        Str(8) = ""
        Str(9) = ""
        Str(10) = ""
        Str(11) = ""
        Str(12) = ""
        Str(13) = ""
        lvt = New ListViewItem(Str)
        MastList.Items.Add(lvt)

        Str(0) = "Purchase"
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Blue
        MastList.Items.Add(lvt)

        'Taxable Purhase Amt
        Str(0) = "Taxable Purchase"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            ' Purchase rows keep their stored sign and accumulate unnegated into the section
            ' totals.
            Str(i) = FormatNumber(Tmp_PurchaseTaxableAmt(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_PurchaseTaxableAmt(SNo1)
            Tmp_TotalAmt(SNo1) += Tmp_PurchaseTaxableAmt(SNo1)
        Next
        Str(i) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'VAT_for Taxable_Purhase
        Str(0) = "VAT on Taxable Purhase"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_PurchaseTaxableVAT(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_PurchaseTaxableVAT(SNo1)
            Tmp_TotalVAT(SNo1) += Tmp_PurchaseTaxableVAT(SNo1)
        Next
        Str(i) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Taxable Import Amt
        Str(0) = "Taxable Import"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_PurchaseImportTaxableAmt(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_PurchaseImportTaxableAmt(SNo1)
            Tmp_TotalAmt(SNo1) += Tmp_PurchaseImportTaxableAmt(SNo1)
        Next
        Str(13) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'VAT_for Taxable_Import
        Str(0) = "VAT on Taxable Import"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_PurchaseImportTaxableVAT(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_PurchaseImportTaxableVAT(SNo1)
            Tmp_TotalVAT(SNo1) += Tmp_PurchaseImportTaxableVAT(SNo1)
        Next
        Str(13) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Taxable Capital Purchase Amt
        Str(0) = "Taxable Capital Purchase"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_CPTaxableAmt(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_CPTaxableAmt(SNo1)
            Tmp_TotalAmt(SNo1) += Tmp_CPTaxableAmt(SNo1)
        Next
        Str(13) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'VAT on Capital Purchase
        Str(0) = "VAT on Capital Purchase"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_CPTaxableVAT(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_CPTaxableVAT(SNo1)
            Tmp_TotalVAT(SNo1) += Tmp_CPTaxableVAT(SNo1)
        Next
        Str(13) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Exempted Purchase/Import
        Str(0) = "Exempted Purchase/Import"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_PurchaseExemptAmt(SNo1), 2)
            i = i + 1
            TotalSA = TotalSA + Tmp_PurchaseExemptAmt(SNo1)
            Tmp_TotalAmt(SNo1) += Tmp_PurchaseExemptAmt(SNo1)
        Next
        Str(13) = FormatNumber(TotalSA, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Total Purchase
        Str(0) = "Total Purchase/Import"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            ' The purchase section total per month and the grand total at n+1 are stored in
            ' TotalPurchaseVAT, to be read by the Net Purchase row.
            Str(i) = FormatNumber(Tmp_TotalAmt(SNo1) - Tmp_TotalVAT(SNo1), 2)
            TotalPurchaseVAT(SNo1) = Str(i)
            i = i + 1
            TotalSA = TotalSA + (Tmp_TotalAmt(SNo1) - Tmp_TotalVAT(SNo1))
        Next
        Str(i) = FormatNumber(TotalSA, 2)
        TotalPurchaseVAT(i) = TotalSA
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Blue
        MastList.Items.Add(lvt)

        'Purchase Return
        For i = 0 To 12
            Tmp_TotalAmt(i) = 0
            Tmp_TotalVAT(i) = 0
        Next
        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        Str(5) = ""
        Str(6) = ""
        Str(7) = ""
        Str(8) = ""
        Str(9) = ""
        Str(10) = ""
        Str(11) = ""
        Str(12) = ""
        Str(13) = ""
        lvt = New ListViewItem(Str)
        MastList.Items.Add(lvt)

        Str(0) = "Purchase Return"
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Blue
        MastList.Items.Add(lvt)

        'Taxable Purchase Return Amt
        Str(0) = "Taxable Purchase Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            ' Purchase return rows are negated for display like sales rows. The accumulators take
            ' the raw values, and the section total row negates the difference instead.
            Str(i) = FormatNumber(Tmp_PurchaseReturnImportTaxableAmt(SNo1) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_PurchaseReturnImportTaxableAmt(SNo1))
            Tmp_TotalAmt(SNo1) += (Tmp_PurchaseReturnImportTaxableAmt(SNo1))
        Next
        Str(13) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'VAT_for_Taxable_Purchase_Return
        Str(0) = "VAT on Taxable Purchase Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_PurchaseReturnImportTaxableVAT(SNo1) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_PurchaseReturnImportTaxableVAT(SNo1))
            Tmp_TotalVAT(SNo1) += (Tmp_PurchaseReturnImportTaxableVAT(SNo1))
        Next
        Str(13) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Taxable Import Return
        Str(0) = "Taxable Import Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_ImportReturnTaxableAmt(SNo1) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_ImportReturnTaxableAmt(SNo1))
            Tmp_TotalAmt(SNo1) += (Tmp_ImportReturnTaxableAmt(SNo1))
        Next
        Str(13) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'VAT_for_Taxable_Import_Return
        Str(0) = "VAT on Taxable Import Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_ImportReturnTaxableVAT(SNo1) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_ImportReturnTaxableVAT(SNo1))
            Tmp_TotalVAT(SNo1) += (Tmp_ImportReturnTaxableVAT(SNo1))
        Next
        Str(13) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)


        'Capital Purchase Return
        Str(0) = "Capital Purchase Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_CPRTaxableAmt(SNo1) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_CPRTaxableAmt(SNo1))
            Tmp_TotalAmt(SNo1) += (Tmp_CPRTaxableAmt(SNo1))
        Next
        Str(13) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'VAT for Capital Purchase Return
        Str(0) = "VAT on Capital Purchase Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_CPRTaxableVAT(SNo1) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_CPRTaxableVAT(SNo1))
            Tmp_TotalVAT(SNo1) += (Tmp_CPRTaxableVAT(SNo1))
        Next
        Str(13) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Exempted Purchase Return Amt
        Str(0) = "Exempted Purchase Return"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(Tmp_PurchaseReturnCreditNoteImportTaxableAmt(SNo1) * -1, 2)
            i = i + 1
            TotalSA = TotalSA + (Tmp_PurchaseReturnCreditNoteImportTaxableAmt(SNo1))
            Tmp_TotalAmt(SNo1) += (Tmp_PurchaseReturnCreditNoteImportTaxableAmt(SNo1))
        Next
        Str(13) = FormatNumber(TotalSA * -1, 2)
        lvt = New ListViewItem(Str)
        lvt.Tag = "VATRegister_PurchaseReturnBillWise;" & FromDate & ";" & ToDate & ";N;N;N;N"
        MastList.Items.Add(lvt)

        'Total Purchase
        Str(0) = "Total Purchase/Import"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            ' TotalPurchase(k) keeps the negated difference, and TotalPurchase(n+1) is negated as
            ' well. Net Purchase therefore subtracts values in their displayed sign.
            Str(i) = FormatNumber((Tmp_TotalAmt(SNo1) - Tmp_TotalVAT(SNo1)) * -1, 2)
            TotalPurchase(SNo1) = Str(i)
            i = i + 1
            TotalSA = TotalSA + (Tmp_TotalAmt(SNo1) - Tmp_TotalVAT(SNo1))
        Next
        Str(i) = FormatNumber(TotalSA * -1, 2)
        TotalPurchase(i) = TotalSA * -1
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Blue
        MastList.Items.Add(lvt)

        'reset
        For i = 0 To 12
            Tmp_TotalAmt(i) = 0
            Tmp_TotalVAT(i) = 0
        Next

        'Net Purchase
        Str(0) = "Net Purchase"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(TotalPurchaseVAT(SNo1) - TotalPurchase(SNo1), 2)
            NetPurchase(SNo1) = Str(i)
            i = i + 1
        Next
        Str(i) = FormatNumber(TotalPurchaseVAT(i) - TotalPurchase(i), 2)
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Green
        MastList.Items.Add(lvt)


        'blank
        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        Str(5) = ""
        Str(6) = ""
        Str(7) = ""
        Str(8) = ""
        Str(9) = ""
        Str(10) = ""
        Str(11) = ""
        Str(12) = ""
        Str(13) = ""
        lvt = New ListViewItem(Str)
        MastList.Items.Add(lvt)


        ' Running VAT balance per slot. The first listed month adds the opening ledger balance,
        ' and each later month adds the previous month's result through temp, which holds the slot
        ' of the month before it in list order. Example: with an opening balance of 500, a first
        ' month with net purchase 2000 and net sales 3000 gives −500; a second month with 1000 and
        ' 800 gives 200 + (−500) = −300.
        Dim VatAmount(14) As Double
        Dim FirstVatBal As Boolean = True
        Dim temp As Integer = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            If FirstVatBal = True Then
                VatAmount(SNo1) = (NetPurchase(SNo1) - NetSales(SNo1)) + VAtPrevBalance
                FirstVatBal = False
            Else
                VatAmount(SNo1) = (NetPurchase(SNo1) - NetSales(SNo1)) + VatAmount(temp)
            End If
            temp = SNo1
        Next

        'net_Sales and purchase
        'vat_amount_CrRsDr
        Str(0) = "VAT Amount Credit/(Debit) for the Month"
        i = 1
        TotalSA = 0
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(NetPurchase(SNo1) - NetSales(SNo1), 2)
            VATPayable(SNo1) = Str(i)
            i = i + 1
        Next
        lvt = New ListViewItem(Str)
        MastList.Items.Add(lvt)

        'Previous Month VAT_Amount_CrRsDr
        i = 1
        Str(0) = "Previous Month VAT Credit"
        i = 1
        TotalSA = 0
        FirstVatBal = True
        ' The first month shows the opening balance; each later month shows the running balance of
        ' the month before it. temp still holds a slot from the previous loop, but FirstVatBal
        ' makes sure it is not read for the first month.
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            If FirstVatBal = True Then
                Str(i) = FormatNumber((VAtPrevBalance), 2)
                FirstVatBal = False
            Else
                Str(i) = FormatNumber((VatAmount(temp)), 2)
            End If
            temp = SNo1
            i = i + 1
        Next
        lvt = New ListViewItem(Str)
        MastList.Items.Add(lvt)

        i = 1
        Dim TotalVATPayable(14) As Double
        Str(0) = "VAT Payable/(Receivable)"
        i = 1
        TotalSA = 0
        ' Prints the running balance computed above. The last cell is the closing figure for the
        ' chosen range.
        For Each Val As Integer In MonList
            SNo1 = GetMonthEQVNo(Val)
            Str(i) = FormatNumber(VatAmount(SNo1), 2)
            i = i + 1
        Next
        lvt = New ListViewItem(Str)
        lvt.ForeColor = Color.Maroon
        MastList.Items.Add(lvt)
        i = 1

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Leaves reportAbort raised and hides the bar after a full build. DoEvents lets the UI
        ' repaint before control returns to the caller.
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
