' Builds a month-by-month VAT register for purchases or sales into a ListView, using the filters
' in ReportFilters: item 0 is the register name, items 1 and 2 are the period bounds, and item 3
' is the "Y" flag that adds the extra voucher type. One SQL query over GSTSummary returns rows per
' date, voucher and tax classification. Each row's amounts are sign-normalised and routed to one
' column group, then added into thirteen-slot arrays indexed by fiscal month, with April in slot
' 0. VATSummaryPeriod then lists which months to emit and in what order, and each emitted row also
' adds into the running totals in Throw_Total_Footer. The shared AppGlobals flags and the
' ReportReload argument tie this run to the progress bar and to repeated refresh calls.
Imports ADODB
Imports GALRAZO.CommonModule
Partial Public Class VATReportModule

    ''' <summary>
    ''' The ByRef arguments are how the caller gets the report back: the labels, the ListView, the
    ''' footer totals and the ReportReload flag are all changed in place. ReportFilters must hold at
    ''' least four items.
    ''' </summary>
    Public Sub LoadMonthlyVATRegister(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim VCounter As Long
        Dim VatPostingCondition As String
        Dim ConvertedFromDate As Date, ConvertedToDate As Date
        Dim FoundColumnHeadings() As Integer
        Dim TDescription As String

        ' This guard works as a one-shot toggle. The first call with ReportReload False sets it
        ' True and builds the report. A later call with the refresh box still checked finds it
        ' True, raises the abort and entry flags, hides the progress bar and returns without
        ' rebuilding.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        ' Only "Purchase Register" and "Sales Register" are recognised. Any other value leaves the
        ' heading, the amount columns, the type header and the voucher-type clause unset.
        If ReportFilters.Item(0) = "Purchase Register" Then LableHading.Text = "Monthly VAT Register - Purchase"
        If ReportFilters.Item(0) = "Sales Register" Then LableHading.Text = "Monthly VAT Register - Sales"
        ' The list is emptied of rows and columns before the columns are rebuilt, so a repeated
        ' run never appends a second set of headings.
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        '------TO CLEAR FROM DESIGN PAGE - FOOTER&HEADER
        CleartextOnDesignPage(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Month and invoice count come first and Capital Tax comes last for both registers. With
        ' the seven register-specific columns in between, that gives ten columns, matching
        ' Values(0) to Values(9).
        MastList.Columns.Add("Month", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("No. Of Invoice", 120, HorizontalAlignment.Center)

        If ReportFilters.Item(0) = "Purchase Register" Then
            MastList.Columns.Add("Purchase Amount", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Exempted Purchase", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Purchase", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Local Tax", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Import", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Import Tax", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Capital Purchase", 130, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(0) = "Sales Register" Then
            MastList.Columns.Add("Sales Amount", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Exempted Sales", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Sales", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Local Tax", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Export", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Export Tax", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Capital Sales", 130, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Capital Tax", 130, HorizontalAlignment.Right)
        ' VatPostingCondition is cleared here because it is assigned again below from the selected
        ' date branch.
        VatPostingCondition = "" : ReDim FoundColumnHeadings(12)
        'ENTER HEADER TYPE
        If ReportFilters.Item(0) = "Purchase Register" Then
            ' Item 3 equal to "Y" picks the "Including Return" caption. The same flag widens the
            ' voucher-type filter in the query below and travels in each row's Tag.
            If ReportFilters.Item(3) = "Y" Then
                Lbl_Header3.Text = "Type :- Purchase Including Return"
            Else
                Lbl_Header3.Text = "Type :- Purchase Only"
            End If
        ElseIf ReportFilters.Item(0) = "Sales Register" Then
            If ReportFilters.Item(3) = "Y" Then
                Lbl_Header3.Text = "Type :- Sales Including Return"
            Else
                Lbl_Header3.Text = "Type :- Sales Only"
            End If
        End If

        ' When the from and to filters are identical, the header reads as a single month.
        ' Otherwise it shows the range.
        If ReportFilters.Item(1) = ReportFilters.Item(2) Then
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                Lbl_Header2.Text = "Report as Shown of : " & ReportFilters.Item(1) & " Month "
            Else
                Lbl_Header2.Text = "Report as Shown of : " & ReportFilters.Item(1) & " Month "
            End If
        Else
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                Lbl_Header2.Text = "From : " & ReportFilters.Item(1) & " To : " & ReportFilters.Item(2)
            Else
                Lbl_Header2.Text = "From : " & ReportFilters.Item(1) & " To : " & ReportFilters.Item(2)
            End If
        End If

        ' The company date type and DateSettingRomanout together choose between two families of
        ' helpers. The Ind-prefixed set converts the filter strings with IndToEngDate, and the
        ' Eng-prefixed set uses EngFromDate/EngToDate. Either way, VatPostingCondition becomes a
        ' SQL fragment that is spliced into the WHERE clause. TDescription comes from
        ' VATSummaryPeriod on the converted dates and later drives which months are output.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
            VatPostingCondition = IndDateCondition(ReportFilters.Item(1), ReportFilters.Item(2))
            ConvertedFromDate = IndToEngDate(ReportFilters.Item(1))
            ConvertedToDate = IndToEngDate(ReportFilters.Item(2))
            TDescription = VATSummaryPeriod(ConvertedFromDate, ConvertedToDate)
        Else
            VatPostingCondition = EngDateCondition(ReportFilters.Item(1), ReportFilters.Item(2))
            ConvertedFromDate = EngFromDate(ReportFilters.Item(1))
            ConvertedToDate = EngToDate(ReportFilters.Item(2))
            TDescription = VATSummaryPeriod(ConvertedFromDate, ConvertedToDate)
        End If

        ' Values has sixteen slots, but only 0 to 9 are filled for each list row. TRn holds the
        ' month number of the current record.
        Dim Values(15) As String, VATRegisterMast As ADODB.Recordset, Selector As System.Windows.Forms.ListViewItem, LQuery As String, TRn As Integer
        ' Each PC array holds one running sum per fiscal-month slot for a single report column, so
        ' all nine arrays share the same slot numbering.
        Dim PCInvoiceCount() As Double, PCTotalPurchase() As Double, PCExemptedPurchase() As Double, PCTaxablePurchase() As Double, PCLocalTax() As Double, PCImportPurchase() As Double, PCImportTax() As Double, PCCapitalPurchase() As Double, PCCapitalTax() As Double
        ' These per-row working values are reset for each record, so a row adds only its own
        ' amounts to the month slot.
        Dim tPurchase As Double, ExemptedPurchase As Double, TaxablePurchase As Double, LocalTax As Double, ImportPurchase As Double, ImportTax As Double, CapitalPurchase As Double, CapitalTax As Double
        Dim tImportTax As Double, tLocalPurchase As Double, tTaxable As Double
        Dim LastVchCode As Long, VatCompanies() As String

        ' The outer query regroups the inner result by the classification values looked up from
        ' master1. Voucher rows with the same date, voucher, type, exempt value, capital flag and
        ' region therefore merge into one line. Ordering by date and then voucher code keeps rows
        ' of one voucher next to each other, which the invoice counting relies on.
        LQuery = "select dated,vchcode,vchtype,ExemptType,CPEnable,STPTRegion,sum(TaxableAmt) as TaxableAmt1,sum(PurAmt) as PurAmt1"
        LQuery = LQuery & " ,sum(IAmt) as IAmt1,sum(SAmt) as SAmt1 from ("
        ' Both TaxableAmt and PurAmt sum the same TaxAmt column, so each row's total figure and
        ' taxable figure come out equal. IGSTAmt and SGSTAmt feed the import-side and local-side
        ' tax respectively.
        LQuery = LQuery & " select dated,vchtype,vchcode,TaxCat,STPTCode,sum(TaxAmt) as TaxableAmt,sum(TaxAmt) as PurAmt"
        LQuery = LQuery & " ,sum(IGSTAmt) as IAmt,sum(SGSTAmt) as SAmt "
        ' Three correlated lookups into master1 supply the fields that route amounts later.
        ' ExemptType is V2+V3+V4 of the tax category, and CPEnable (B8) and STPTRegion (V6) come
        ' from the STPTCode record.
        LQuery = LQuery & " ,(select V2+V3+V4 from master1 where code=GSTSummary.TaxCat) as ExemptType"
        LQuery = LQuery & " ,(select B8 from master1 where code=GSTSummary.STPTCode) as CPEnable"
        LQuery = LQuery & " ,(select V6 from master1 where code=GSTSummary.STPTCode) as STPTRegion"
        LQuery = LQuery & " from GSTSummary where "
        ' The purchase register takes vchtype 2, plus 10 when item 3 is "Y". The sales register
        ' takes vchtype 9, plus 3 when item 3 is "Y". Types 3 and 10 are the ones forced negative
        ' in the loop below.
        If ReportFilters.Item(0) = "Purchase Register" Then
            If ReportFilters.Item(3) = "Y" Then
                LQuery = LQuery & "  vchtype in (2,10) and " & VatPostingCondition & " "
            Else
                LQuery = LQuery & " vchtype = 2 and " & VatPostingCondition & " "
            End If
        ElseIf ReportFilters.Item(0) = "Sales Register" Then
            If ReportFilters.Item(3) = "Y" Then
                LQuery = LQuery & "  vchtype in (3,9) and " & VatPostingCondition & " "
            Else
                LQuery = LQuery & " vchtype = 9 and " & VatPostingCondition & " "
            End If
        End If
        LQuery = LQuery & "  group by dated,vchcode,TaxCat,STPTCode,vchtype ) as v "
        LQuery = LQuery & "  group by dated,vchcode,ExemptType,CPEnable,STPTRegion,vchtype order by dated,vchcode"

        VATRegisterMast = New ADODB.Recordset
        ' The query goes through QueryExecutor.RunSqlQueryReturn with a mode argument of 1. The
        ' Recordset created on the previous line is replaced by the returned one.
        VATRegisterMast = QueryExecutor.RunSqlQueryReturn(LQuery, 1)
        ' VCounter starts at 1, so the progress bar already shows some progress on the first
        ' record. For example, with 50 records the first row gives 2 percent and the last gives
        ' 100.
        VCounter = 1

        TRn = 0

        ' Thirteen slots (0 to 12) are allocated, but only 0 to 11 are ever filled, one per month
        ' from April to March.
        ReDim PCInvoiceCount(12)
        ReDim PCTotalPurchase(12)
        ReDim PCExemptedPurchase(12)
        ReDim PCTaxablePurchase(12)
        ReDim PCLocalTax(12)
        ReDim PCImportPurchase(12)
        ReDim PCImportTax(12)
        ReDim PCCapitalPurchase(12)
        ReDim PCCapitalTax(12)

        tPurchase = 0
        ExemptedPurchase = 0
        TaxablePurchase = 0
        LocalTax = 0
        ImportPurchase = 0
        ImportTax = 0
        CapitalPurchase = 0
        CapitalTax = 0
        tImportTax = 0
        tLocalPurchase = 0
        tTaxable = 0
        For asdf = 0 To 12
            PCInvoiceCount(asdf) = 0
            PCTotalPurchase(asdf) = 0
            PCExemptedPurchase(asdf) = 0
            PCTaxablePurchase(asdf) = 0
            PCLocalTax(asdf) = 0
            PCImportPurchase(asdf) = 0
            PCImportTax(asdf) = 0
            PCCapitalPurchase(asdf) = 0
            PCCapitalTax(asdf) = 0
        Next
        ' The sentinel is far below any real voucher code, so the first record always counts as a
        ' new invoice.
        LastVchCode = -9999999999999
        Do While VATRegisterMast.EOF = False
            ' The abort flag is tested on every record, so it must be False when a run reaches
            ' this loop. On abort, the recordset is closed and the rows gathered so far are never
            ' written to the list.
            If AppGlobals.reportAbort = True Then VATRegisterMast.Close() : Exit Sub
            PrgressBar.Value = (VCounter / VATRegisterMast.RecordCount) * 100
            VCounter = VCounter + 1

            ' Values is cleared on each pass. The output phase below fills it again for each
            ' month, so nothing from the record loop carries into the list rows.
            Values(0) = "" : Values(1) = "" : Values(2) = ""
            Values(3) = "" : Values(4) = "" : Values(5) = ""
            Values(6) = "" : Values(7) = "" : Values(8) = ""
            Values(9) = ""

            tPurchase = 0
            ExemptedPurchase = 0
            TaxablePurchase = 0
            LocalTax = 0
            ImportPurchase = 0
            ImportTax = 0
            CapitalPurchase = 0
            CapitalTax = 0
            tImportTax = 0
            tLocalPurchase = 0
            tTaxable = 0

            ' Null sums from the query stay at zero instead of failing in CDbl.
            If IsDBNull(VATRegisterMast.Fields("PurAmt1").Value) = False Then tPurchase = CDbl(VATRegisterMast.Fields("PurAmt1").Value)
            If IsDBNull(VATRegisterMast.Fields("IAmt1").Value) = False Then tImportTax = CDbl(VATRegisterMast.Fields("IAmt1").Value)
            If IsDBNull(VATRegisterMast.Fields("SAmt1").Value) = False Then tLocalPurchase = CDbl(VATRegisterMast.Fields("SAmt1").Value)

            If IsDBNull(VATRegisterMast.Fields("TaxableAmt1").Value) = False Then tTaxable = CDbl(VATRegisterMast.Fields("TaxableAmt1").Value)

            ' Rows of vchtype 3 or 10 are forced to non-positive values, and all other rows to
            ' non-negative values, whatever sign the stored amount had. For example, a type-10 row
            ' with PurAmt1 500 contributes -500, and a type-2 row holding -500 contributes +500.
            If VATRegisterMast.Fields("vchtype").Value = 3 Or VATRegisterMast.Fields("vchtype").Value = 10 Then
                If tPurchase > 0 Then tPurchase = tPurchase * -1
                If tImportTax > 0 Then tImportTax = tImportTax * -1
                If tLocalPurchase > 0 Then tLocalPurchase = tLocalPurchase * -1
                If tTaxable > 0 Then tTaxable = tTaxable * -1
            Else
                If tPurchase < 0 Then tPurchase = tPurchase * -1
                If tImportTax < 0 Then tImportTax = tImportTax * -1
                If tLocalPurchase < 0 Then tLocalPurchase = tLocalPurchase * -1
                If tTaxable < 0 Then tTaxable = tTaxable * -1
            End If

            ' Each row feeds exactly one column group, and the capital flag is checked first. A
            ' capital row puts its taxable amount into the capital column and both tax parts into
            ' Capital Tax, e.g. IAmt 18 plus SAmt 9 gives 27. Otherwise, an ExemptType of 0 makes
            ' the amount exempt. A non-zero ExemptType with STPTRegion 0 goes to taxable with the
            ' SGST-side tax, and any other region goes to import/export with the IGST-side tax.
            ' tPurchase enters the total column in every case.
            If VATRegisterMast.Fields("CPEnable").Value <> 0 Then
                CapitalPurchase = tTaxable : CapitalTax = tImportTax + tLocalPurchase
            Else
                If VATRegisterMast.Fields("ExemptType").Value = 0 Then ExemptedPurchase = tTaxable
                If VATRegisterMast.Fields("ExemptType").Value <> 0 Then
                    If VATRegisterMast.Fields("STPTRegion").Value = 0 Then
                        TaxablePurchase = tTaxable : LocalTax = tLocalPurchase
                    Else
                        ImportPurchase = tTaxable : ImportTax = tImportTax
                    End If
                End If
            End If

            ' The month number is taken with the same date convention as the period, using
            ' IndMonthNo for the Ind branch and Month() otherwise. It must fall in 1 to 12, or the
            ' row is silently skipped by the blocks below.
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                TRn = IndMonthNo(VATRegisterMast.Fields("dated").Value)
            Else
                TRn = Month(VATRegisterMast.Fields("dated").Value)
            End If

            ' The twelve blocks map calendar months onto fiscal slots: months 4 to 12 go to slots
            ' 0 to 8, and months 1 to 3 go to slots 9 to 11. A January row (TRn 1) therefore lands
            ' in slot 9. Each block counts an invoice only when vchcode differs from the previous
            ' record, so several classification rows of one voucher count once. LastVchCode is
            ' shared across months, because rows are sorted by date.
            If TRn = 4 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(0) = PCInvoiceCount(0) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(0) = PCTotalPurchase(0) + tPurchase : PCExemptedPurchase(0) = PCExemptedPurchase(0) + ExemptedPurchase
                PCTaxablePurchase(0) = PCTaxablePurchase(0) + TaxablePurchase : PCLocalTax(0) = PCLocalTax(0) + LocalTax
                PCImportPurchase(0) = PCImportPurchase(0) + ImportPurchase : PCImportTax(0) = PCImportTax(0) + ImportTax
                PCCapitalPurchase(0) = PCCapitalPurchase(0) + CapitalPurchase : PCCapitalTax(0) = PCCapitalTax(0) + CapitalTax
            End If
            If TRn = 5 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(1) = PCInvoiceCount(1) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(1) = PCTotalPurchase(1) + tPurchase : PCExemptedPurchase(1) = PCExemptedPurchase(1) + ExemptedPurchase
                PCTaxablePurchase(1) = PCTaxablePurchase(1) + TaxablePurchase : PCLocalTax(1) = PCLocalTax(1) + LocalTax
                PCImportPurchase(1) = PCImportPurchase(1) + ImportPurchase : PCImportTax(1) = PCImportTax(1) + ImportTax
                PCCapitalPurchase(1) = PCCapitalPurchase(1) + CapitalPurchase : PCCapitalTax(1) = PCCapitalTax(1) + CapitalTax
            End If
            If TRn = 6 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(2) = PCInvoiceCount(2) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(2) = PCTotalPurchase(2) + tPurchase : PCExemptedPurchase(2) = PCExemptedPurchase(2) + ExemptedPurchase
                PCTaxablePurchase(2) = PCTaxablePurchase(2) + TaxablePurchase : PCLocalTax(2) = PCLocalTax(2) + LocalTax
                PCImportPurchase(2) = PCImportPurchase(2) + ImportPurchase : PCImportTax(2) = PCImportTax(2) + ImportTax
                PCCapitalPurchase(2) = PCCapitalPurchase(2) + CapitalPurchase : PCCapitalTax(2) = PCCapitalTax(2) + CapitalTax
            End If
            If TRn = 7 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(3) = PCInvoiceCount(3) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(3) = PCTotalPurchase(3) + tPurchase : PCExemptedPurchase(3) = PCExemptedPurchase(3) + ExemptedPurchase
                PCTaxablePurchase(3) = PCTaxablePurchase(3) + TaxablePurchase : PCLocalTax(3) = PCLocalTax(3) + LocalTax
                PCImportPurchase(3) = PCImportPurchase(3) + ImportPurchase : PCImportTax(3) = PCImportTax(3) + ImportTax
                PCCapitalPurchase(3) = PCCapitalPurchase(3) + CapitalPurchase : PCCapitalTax(3) = PCCapitalTax(3) + CapitalTax
            End If
            If TRn = 8 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(4) = PCInvoiceCount(4) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(4) = PCTotalPurchase(4) + tPurchase : PCExemptedPurchase(4) = PCExemptedPurchase(4) + ExemptedPurchase
                PCTaxablePurchase(4) = PCTaxablePurchase(4) + TaxablePurchase : PCLocalTax(4) = PCLocalTax(4) + LocalTax
                PCImportPurchase(4) = PCImportPurchase(4) + ImportPurchase : PCImportTax(4) = PCImportTax(4) + ImportTax
                PCCapitalPurchase(4) = PCCapitalPurchase(4) + CapitalPurchase : PCCapitalTax(4) = PCCapitalTax(4) + CapitalTax
            End If
            If TRn = 9 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(5) = PCInvoiceCount(5) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(5) = PCTotalPurchase(5) + tPurchase : PCExemptedPurchase(5) = PCExemptedPurchase(5) + ExemptedPurchase
                PCTaxablePurchase(5) = PCTaxablePurchase(5) + TaxablePurchase : PCLocalTax(5) = PCLocalTax(5) + LocalTax
                PCImportPurchase(5) = PCImportPurchase(5) + ImportPurchase : PCImportTax(5) = PCImportTax(5) + ImportTax
                PCCapitalPurchase(5) = PCCapitalPurchase(5) + CapitalPurchase : PCCapitalTax(5) = PCCapitalTax(5) + CapitalTax
            End If
            If TRn = 10 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(6) = PCInvoiceCount(6) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(6) = PCTotalPurchase(6) + tPurchase : PCExemptedPurchase(6) = PCExemptedPurchase(6) + ExemptedPurchase
                PCTaxablePurchase(6) = PCTaxablePurchase(6) + TaxablePurchase : PCLocalTax(6) = PCLocalTax(6) + LocalTax
                PCImportPurchase(6) = PCImportPurchase(6) + ImportPurchase : PCImportTax(6) = PCImportTax(6) + ImportTax
                PCCapitalPurchase(6) = PCCapitalPurchase(6) + CapitalPurchase : PCCapitalTax(6) = PCCapitalTax(6) + CapitalTax
            End If
            If TRn = 11 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(7) = PCInvoiceCount(7) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(7) = PCTotalPurchase(7) + tPurchase : PCExemptedPurchase(7) = PCExemptedPurchase(7) + ExemptedPurchase
                PCTaxablePurchase(7) = PCTaxablePurchase(7) + TaxablePurchase : PCLocalTax(7) = PCLocalTax(7) + LocalTax
                PCImportPurchase(7) = PCImportPurchase(7) + ImportPurchase : PCImportTax(7) = PCImportTax(7) + ImportTax
                PCCapitalPurchase(7) = PCCapitalPurchase(7) + CapitalPurchase : PCCapitalTax(7) = PCCapitalTax(7) + CapitalTax
            End If
            If TRn = 12 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(8) = PCInvoiceCount(8) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(8) = PCTotalPurchase(8) + tPurchase : PCExemptedPurchase(8) = PCExemptedPurchase(8) + ExemptedPurchase
                PCTaxablePurchase(8) = PCTaxablePurchase(8) + TaxablePurchase : PCLocalTax(8) = PCLocalTax(8) + LocalTax
                PCImportPurchase(8) = PCImportPurchase(8) + ImportPurchase : PCImportTax(8) = PCImportTax(8) + ImportTax
                PCCapitalPurchase(8) = PCCapitalPurchase(8) + CapitalPurchase : PCCapitalTax(8) = PCCapitalTax(8) + CapitalTax
            End If
            If TRn = 1 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(9) = PCInvoiceCount(9) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(9) = PCTotalPurchase(9) + tPurchase : PCExemptedPurchase(9) = PCExemptedPurchase(9) + ExemptedPurchase
                PCTaxablePurchase(9) = PCTaxablePurchase(9) + TaxablePurchase : PCLocalTax(9) = PCLocalTax(9) + LocalTax
                PCImportPurchase(9) = PCImportPurchase(9) + ImportPurchase : PCImportTax(9) = PCImportTax(9) + ImportTax
                PCCapitalPurchase(9) = PCCapitalPurchase(9) + CapitalPurchase : PCCapitalTax(9) = PCCapitalTax(9) + CapitalTax
            End If
            If TRn = 2 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(10) = PCInvoiceCount(10) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(10) = PCTotalPurchase(10) + tPurchase : PCExemptedPurchase(10) = PCExemptedPurchase(10) + ExemptedPurchase
                PCTaxablePurchase(10) = PCTaxablePurchase(10) + TaxablePurchase : PCLocalTax(10) = PCLocalTax(10) + LocalTax
                PCImportPurchase(10) = PCImportPurchase(10) + ImportPurchase : PCImportTax(10) = PCImportTax(10) + ImportTax
                PCCapitalPurchase(10) = PCCapitalPurchase(10) + CapitalPurchase : PCCapitalTax(10) = PCCapitalTax(10) + CapitalTax
            End If
            If TRn = 3 Then
                If LastVchCode <> VATRegisterMast.Fields("vchcode").Value Then PCInvoiceCount(11) = PCInvoiceCount(11) + 1
                LastVchCode = VATRegisterMast.Fields("vchcode").Value
                PCTotalPurchase(11) = PCTotalPurchase(11) + tPurchase : PCExemptedPurchase(11) = PCExemptedPurchase(11) + ExemptedPurchase
                PCTaxablePurchase(11) = PCTaxablePurchase(11) + TaxablePurchase : PCLocalTax(11) = PCLocalTax(11) + LocalTax
                PCImportPurchase(11) = PCImportPurchase(11) + ImportPurchase : PCImportTax(11) = PCImportTax(11) + ImportTax
                PCCapitalPurchase(11) = PCCapitalPurchase(11) + CapitalPurchase : PCCapitalTax(11) = PCCapitalTax(11) + CapitalTax
            End If

            ' MoveNext is the only way the loop advances, so every path through the body must
            ' reach it. The abort exit leaves the loop before it.
            VATRegisterMast.MoveNext()
        Loop
        ' The recordset is closed once all rows are added into the month arrays. Everything after
        ' this point reads only those arrays.
        VATRegisterMast.Close()

        ' VATSummaryPeriod returns "-1" when there is no usable period, and then no rows are
        ' written. Otherwise it returns month numbers separated by semicolons. The list rows
        ' follow that order, not slot order, so a string "1;2" lists January then February.
        If Not (TDescription = "-1") Then
            VatCompanies = Split(TDescription, ";")
            For Tqw = 0 To UBound(VatCompanies)
                ' TIndex resets to -1 for each token, so a token that is not "1" to "12" adds no
                ' row and no totals.
                Dim TIndex As Integer = -1
                ' Each branch turns the month number into a display name with IndMonth or
                ' EngMonth, following the date convention. It also sets the fiscal slot with the
                ' same April-to-slot-0 mapping used when adding amounts.
                If VatCompanies(Tqw) = "4" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(4)
                    Else
                        Values(0) = EngMonth(4, False)
                    End If
                    TIndex = 0
                ElseIf VatCompanies(Tqw) = "5" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(5)
                    Else
                        Values(0) = EngMonth(5, False)
                    End If
                    TIndex = 1
                ElseIf VatCompanies(Tqw) = "6" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(6)
                    Else
                        Values(0) = EngMonth(6, False)
                    End If
                    TIndex = 2
                ElseIf VatCompanies(Tqw) = "7" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(7)
                    Else
                        Values(0) = EngMonth(7, False)
                    End If
                    TIndex = 3
                ElseIf VatCompanies(Tqw) = "8" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(8)
                    Else
                        Values(0) = EngMonth(8, False)
                    End If
                    TIndex = 4
                ElseIf VatCompanies(Tqw) = "9" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(9)
                    Else
                        Values(0) = EngMonth(9, False)
                    End If
                    TIndex = 5
                ElseIf VatCompanies(Tqw) = "10" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(10)
                    Else
                        Values(0) = EngMonth(10, False)
                    End If
                    TIndex = 6
                ElseIf VatCompanies(Tqw) = "11" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(11)
                    Else
                        Values(0) = EngMonth(11, False)
                    End If
                    TIndex = 7
                ElseIf VatCompanies(Tqw) = "12" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(12)
                    Else
                        Values(0) = EngMonth(12, False)
                    End If
                    TIndex = 8
                ElseIf VatCompanies(Tqw) = "1" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(1)
                    Else
                        Values(0) = EngMonth(1, False)
                    End If
                    TIndex = 9
                ElseIf VatCompanies(Tqw) = "2" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(2)
                    Else
                        Values(0) = EngMonth(2, False)
                    End If
                    TIndex = 10
                ElseIf VatCompanies(Tqw) = "3" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeInternational And AppGlobals.DateSettingRomanout = False Then
                        Values(0) = IndMonth(3)
                    Else
                        Values(0) = EngMonth(3, False)
                    End If
                    TIndex = 11
                End If
                If TIndex <> -1 Then
                    ' The invoice count is stored as a double and turned into text for the list
                    ' cell.
                    Values(1) = PCInvoiceCount(TIndex)
                    ' A blank footer cell is seeded with 0 so that CDbl can parse it. Each footer
                    ' cell holds a FFN-formatted string that is parsed again and extended on the
                    ' next month. After all months, cells 1 to 9 hold the column totals for every
                    ' month listed.
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = FFN(CDbl(Throw_Total_Footer(1)) + PCInvoiceCount(TIndex), 2)

                    ' Values(2) to Values(9) follow the column order built at the top: total,
                    ' exempt, taxable, local tax, import/export, its tax, capital amount and
                    ' capital tax. Each is formatted with FFN to two places, and the same slot
                    ' value is added into the matching footer cell.
                    Values(2) = FFN(PCTotalPurchase(TIndex), 2)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FFN(CDbl(Throw_Total_Footer(2)) + PCTotalPurchase(TIndex), 2)

                    Values(3) = FFN(PCExemptedPurchase(TIndex), 2)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = FFN(CDbl(Throw_Total_Footer(3)) + PCExemptedPurchase(TIndex), 2)

                    Values(4) = FFN(PCTaxablePurchase(TIndex), 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = FFN(CDbl(Throw_Total_Footer(4)) + PCTaxablePurchase(TIndex), 2)

                    Values(5) = FFN(PCLocalTax(TIndex), 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = FFN(CDbl(Throw_Total_Footer(5)) + PCLocalTax(TIndex), 2)

                    Values(6) = FFN(PCImportPurchase(TIndex), 2)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = FFN(CDbl(Throw_Total_Footer(6)) + PCImportPurchase(TIndex), 2)

                    Values(7) = FFN(PCImportTax(TIndex), 2)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = FFN(CDbl(Throw_Total_Footer(7)) + PCImportTax(TIndex), 2)

                    Values(8) = FFN(PCCapitalPurchase(TIndex), 2)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = FFN(CDbl(Throw_Total_Footer(8)) + PCCapitalPurchase(TIndex), 2)

                    Values(9) = FFN(PCCapitalTax(TIndex), 2)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = FFN(CDbl(Throw_Total_Footer(9)) + PCCapitalTax(TIndex), 2)

                    ' The row is built from the whole Values array, but only the first ten entries
                    ' line up with the ten columns.
                    Selector = New ListViewItem(Values)
                    ' The Tag is a semicolon-separated string. It holds a drill-down key naming
                    ' the purchase or sale bill-wise view, CDateINFormat of the month name moved
                    ' forward one day, CDateUSFormat of the month name, and the item 3 "Y" flag.
                    ' Whatever reads the Tag relies on this field order.
                    If ReportFilters.Item(0) = "Purchase Register" Then Selector.Tag = "VATRegister_PurchaseBillWise;" & DateAdd(DateInterval.Day, 1, CDateINFormat(Values(0))) & ";" & CDateUSFormat(Values(0)) & ";" & ReportFilters.Item(3) & ";" Else If ReportFilters.Item(0) = "Sales Register" Then Selector.Tag = "VATRegister_SaleBillWise;" & DateAdd(DateInterval.Day, 1, CDateINFormat(Values(0))) & ";" & CDateUSFormat(Values(0)) & ";" & ReportFilters.Item(3) & ";"
                    MastList.Items.Add(Selector)
                End If
            Next Tqw
        End If

        ' Details view with grid lines and full-row selection is set after the rows are added.
        ' FormatListView then applies the layout stored under the "VATReports_MonthlyVATRegister"
        ' key.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        FormatListView("VATReports_MonthlyVATRegister", MastList)
        ' The run ends by setting the abort flag and hiding the progress bar. DoEvents lets the
        ' form repaint before control returns.
        AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub
End Class
