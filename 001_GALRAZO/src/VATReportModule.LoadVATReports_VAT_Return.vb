' Builds a VAT return summary in a ListView for the date range in ReportFilters items 0 and 1. A
' re-entry guard runs first, then the list and header labels are reset. A grouped query on
' GSTSummary is folded into sales and purchase accumulators, which become rows 1 to 5. A carry
' amount summed from tran2 gives rows 6 and 7, and a per-voucher-type count from tran1 fills
' section 10. Rows that support drill-down carry a semicolon-separated Tag holding a detailed
' report key, both dates and a category name.
Imports System.Data.SQLite
Imports System.IO
Imports System.DateTime
Imports System.Drawing.Printing
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class VATReportModule

    ''' <summary>
    ''' Every argument is ByRef. ReportReload is both read and written here, so the caller's flag
    ''' persists between calls and decides whether the next call rebuilds the list or aborts.
    ''' </summary>
    Public Sub LoadVATReports_VAT_Return(ByRef LableHading As Label, _
                               ByRef PrgressBar As ProgressBar, _
                               ByRef MastList As ListView, _
                               ByRef ReportFilters As ArrayList, _
                               ByRef Throw_Total_Footer() As String, _
                               ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                               ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                               ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim sno As Long

        ''.......................CHECK FOR MULTIPLE CLICKS
        If RefreshReport.Checked = True And ReportReload = True Then
            ' This branch runs when the refresh box is checked and a load has already started. It
            ' raises the shared abort flags, hides the bar and returns without touching the list.
            ' Any loop that tests AppGlobals.reportAbort exits at its next check.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Records in the caller's variable that a load has begun, so a later call with
            ' RefreshReport checked takes the abort branch above.
            ReportReload = True
        End If

        ''.......................DEFINE VARIABLES
        Dim strSQL, Dated, Dated1 As String
        Dim VATPeriod As DateTime

        ''.......................CHANGE REPORT HADINGS
        LableHading.Text = "VAT Return"

        ''.......................CLEAR PREVIOUS ITEM LIST
        MastList.Items.Clear()
        ' Columns are cleared as well as items because the four columns are added again below;
        ' without this, each reload would append another set of columns.
        MastList.Columns.Clear()

        'Self Repair
        MastList.Refresh()

        ''.......................FILL DEFUAL HEADING VALUE 
        DefaulHeadingValue(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                                                  Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ''.......................CHANGE DEFUALT REORT HEADER AS NEED FOR REPORT 
        DefaulHeadingValue(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                                                  Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ''.......................CREATE REPORT HEDDINGS
        MastList.Columns.Add("Particulars", 220, HorizontalAlignment.Left)
        ' Each row fills DetailLineStr indexes 0 to 3, which map in order to these four columns:
        ' Particulars, Transaction Value, Tax Paid On Purchase, Tax Paid On Sales.
        MastList.Columns.Add("Transaction Value", 170, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax Paid On Purchase", 170, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax Paid On Sales", 170, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ''.......................ASTER HEAD HEADING
        Lbl_Header2.Text = "From : " & ReportFilters.Item(0) & " To : " & " " & ReportFilters.Item(1) & ""

        ''.......................CONVERT DATE ACCORDING TO COMPANY DATE SETTING
        Dated = ""
        Dim ID(12) As Integer
        ' Dated becomes a SQL condition over the From/To dates. The with-comma builder is used
        ' only for the English company date type with DateSettingRomanout off. The fragment is
        ' appended after "and" in both the GSTSummary and tran1 queries, so both sections cover
        ' the same period.
        If AppGlobals.Comp_CompanyDateType = DateTypeEnglish And AppGlobals.DateSettingRomanout = False Then
            Dated = ChangeDateFormatWithComma(ReportFilters.Item(0), ReportFilters.Item(1))
        Else
            Dated = ChangeDateFormatWithoutComma(ReportFilters.Item(0), ReportFilters.Item(1))
        End If

        ''.......................DEFINE REPORT VARIABLES 
        Dim DetailLineStr(15) As String
        Dim LastMonth As String
        Dim VATDate As String
        Dim VATLastMonth As Double
        Dim LastMonthVAT As String
        Dim SaleVoucher, DebitNote, CreditNote, PurchaseVoucher As Integer

        ''.......................DEFUAL VALUE
        VATLastMonth = 0
        'sales.......................SQL IMPLODE 
        Dim TSI1 As Double = 0
        ' Accumulators come in pairs. The name ending in 1 sums TaxableAmt (the transaction
        ' value), and the name ending in 2 sums IGST plus SGST (the tax). Each pair feeds one
        ' report row.
        Dim TSI2 As Double = 0
        Dim EXPORT1 As Double = 0
        Dim EXPORT2 As Double = 0
        Dim EXEMT1 As Double = 0
        Dim EXEMT2 As Double = 0
        Dim PUR1 As Double = 0
        Dim PUR2 As Double = 0
        Dim PURIMP1 As Double = 0
        Dim PURIMP2 As Double = 0
        Dim EXPPUR1 As Double = 0
        Dim EXPPUR2 As Double = 0
        Dim EXPPURIMP1 As Double = 0
        Dim EXPPURIMP2 As Double = 0
        Dim O1 As Double = 0
        Dim O2 As Double = 0
        Dim O12 As Double = 0
        Dim O22 As Double = 0
        Dim tax As Double = 0
        Dim itax As Double = 0
        Dim totalsale, totalpur As Double
        ' Grouping by voucher type, LocalInterstate, ZeroTaxType and tax rate returns one
        ' pre-summed row per combination, so the loop below only routes each row into a bucket.
        ' Only voucher types 2, 3, 9 and 10 are fetched.
        strSQL = " select vchtype,LocalInterstate,ZeroTaxType , taxrate "
        strSQL = strSQL & " ,sum(TaxAmt) as TaxableAmt ,sum(IGSTAmt) as IAmt ,sum(SGSTAmt) as SAmt"
        strSQL = strSQL & " from GSTSummary" & _
                " where vchtype in (2,9,3,10) " & _
                " and " & Dated & ""
        strSQL = strSQL & " group by vchtype,LocalInterstate,ZeroTaxType , taxrate " & _
                                   " order by vchtype"
        Dim rs As New ADODB.Recordset
        ' The query result replaces the Recordset created on the line above, and the loop reads it
        ' forward until EOF.
        rs = QueryExecutor.RunSqlQueryReturn(strSQL, 1)

        sno = 1
        Do While Not rs.EOF
            ''................... CHECK USER WANTS TO STOP REPROT
            If AppGlobals.reportAbort = True Then Exit Sub

            ''................... PROGRESS BAR 
            PrgressBar.Value = sno / rs.RecordCount * 100
            ' sno starts at 1 and rises after the bar is set, so with 4 rows the bar shows 25, 50,
            ' 75 and 100. An empty result skips the loop, so RecordCount is never used as a
            ' divisor then.
            sno = sno + 1

            DetailLineStr(0) = ""
            DetailLineStr(1) = ""
            DetailLineStr(2) = ""
            DetailLineStr(3) = ""

            ' Both values are reset for each row so a NULL sum adds zero rather than the previous
            ' row's amount. For example, IAmt NULL and SAmt 13 give itax = 13.
            tax = 0
            itax = 0

            If IsDBNull(rs.Fields("TaxableAmt").Value) = False Then tax = rs.Fields("TaxableAmt").Value
            If IsDBNull(rs.Fields("IAmt").Value) = False Then itax = itax + rs.Fields("IAmt").Value
            If IsDBNull(rs.Fields("SAmt").Value) = False Then itax = itax + rs.Fields("SAmt").Value

            ' Voucher types 9 and 3 form the sales side. A row with LocalInterstate 0 goes to
            ' taxable sales when its rate is nonzero and to exempted sales when its rate is zero.
            ' Any other LocalInterstate value goes to export whatever its rate, so vchtype 3,
            ' LocalInterstate 1, rate 13 lands in EXPORT1/EXPORT2.
            If rs.Fields("vchtype").Value = 9 Or rs.Fields("vchtype").Value = 3 Then

                If rs.Fields("LocalInterstate").Value = 0 Then

                    If rs.Fields("taxrate").Value <> 0 Then
                        TSI1 = TSI1 + tax
                        TSI2 = TSI2 + itax
                    Else
                        EXEMT1 = EXEMT1 + tax
                        EXEMT2 = EXEMT2 + itax
                    End If

                Else
                    EXPORT1 = EXPORT1 + tax
                    EXPORT2 = EXPORT2 + itax
                End If

            ElseIf rs.Fields("vchtype").Value = 2 Or rs.Fields("vchtype").Value = 10 Then

                ' Voucher types 2 and 10 form the purchase side. Local rows split by rate into PUR
                ' (taxable) or EXPPUR (zero rate). Non-local rows split the same way into PURIMP
                ' or EXPPURIMP, so imports, unlike exports, keep the taxable/exempt distinction.
                If rs.Fields("LocalInterstate").Value = 0 Then

                    If rs.Fields("taxrate").Value <> 0 Then
                        PUR1 = PUR1 + tax
                        PUR2 = PUR2 + itax
                    Else
                        EXPPUR1 = EXPPUR1 + tax
                        EXPPUR2 = EXPPUR2 + itax
                    End If

                Else
                    If rs.Fields("taxrate").Value <> 0 Then
                        PURIMP1 = PURIMP1 + tax
                        PURIMP2 = PURIMP2 + itax
                    Else
                        EXPPURIMP1 = EXPPURIMP1 + tax
                        EXPPURIMP2 = EXPPURIMP2 + itax
                    End If

                End If

            End If

            ' Without this step EOF never becomes true and the loop repeats the same row forever.
            rs.MoveNext()

        Loop
        ''.......................FIRST LINE
        DetailLineStr(0) = "1. Sales"

        ' Section heading rows reuse DetailLineStr and only replace index 0, so columns 1 to 3
        ' show whatever the array held last.
        Dim ListItem As New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)

        ''.......................SECOND LINE
        DetailLineStr(0) = " 1.1 Taxable Sales"
        ' Sales-side sums are multiplied by -1 before display, while purchase-side sums are shown
        ' as summed. For example, TSI1 = -5000 is passed to g_r as 5000. Sales tax goes in column
        ' 3, and the purchase-tax column gets zero.
        DetailLineStr(1) = g_r((TSI1 * -1), 2)
        DetailLineStr(2) = g_r(0, 2)
        DetailLineStr(3) = g_r((TSI2 * -1), 2)
        ListItem = New ListViewItem(DetailLineStr)
        ' The Tag format is "VATReports_VAT_Return_Detailed;<from>;<to>;<category>;" with a
        ' trailing semicolon. Heading, blank, 3.x and total rows get no Tag and so name no
        ' detailed report.
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";Taxable_Sales;"
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = " 1.2 Export"
        DetailLineStr(1) = g_r((EXPORT1 * -1), 2)
        DetailLineStr(2) = g_r(0, 2)
        DetailLineStr(3) = g_r((EXPORT2 * -1), 2)

        ListItem = New ListViewItem(DetailLineStr)
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";Export_Sales;"
        MastList.Items.Add(ListItem)


        DetailLineStr(0) = " 1.3 Exempted Sales"
        DetailLineStr(1) = g_r((EXEMT1 * -1), 2)
        DetailLineStr(2) = g_r(0, 2)
        DetailLineStr(3) = g_r((EXEMT2 * -1), 2)

        ListItem = New ListViewItem(DetailLineStr)
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";Exempted_Sales;"
        MastList.Items.Add(ListItem)

        ' All four cells are blanked so the next item shows as an empty separator row.
        DetailLineStr(0) = ""
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = ""
        ListItem = New ListViewItem(DetailLineStr)

        MastList.Items.Add(ListItem)

        DetailLineStr(0) = "2. Purchase"
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = " 2.1 Taxable Purchase"
        ' Purchase rows put the value in column 1, the tax in column 2 (Tax Paid On Purchase) and
        ' zero in column 3. This is the mirror of the sales rows.
        DetailLineStr(1) = g_r(PUR1, 2)
        DetailLineStr(2) = g_r(PUR2, 2)
        DetailLineStr(3) = g_r(0, 2)

        ListItem = New ListViewItem(DetailLineStr)
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";Taxable_Purchase;"
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = " 2.2 Taxable Import"
        DetailLineStr(1) = g_r(PURIMP1, 2)
        DetailLineStr(2) = g_r(PURIMP2, 2)
        DetailLineStr(3) = g_r(0, 2)
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";Taxable_Import_Purchase;"
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = " 2.3 Exempted Purchase"
        DetailLineStr(1) = g_r(EXPPUR1, 2)
        DetailLineStr(2) = g_r(EXPPUR2, 2)
        DetailLineStr(3) = g_r(0, 2)

        ListItem = New ListViewItem(DetailLineStr)
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";Exempted_Purchase;"
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = " 2.4 Exempted Import"
        DetailLineStr(1) = g_r(EXPPURIMP1, 2)
        DetailLineStr(2) = g_r(EXPPURIMP2, 2)
        DetailLineStr(3) = g_r(0, 2)
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";Exempted_Import_Purchase;"
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = ""
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = ""
        ListItem = New ListViewItem(DetailLineStr)

        MastList.Items.Add(ListItem)

        DetailLineStr(0) = "3. Other"
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)
        ''.......................FIRST LINE
        DetailLineStr(0) = " 3.1 Other Adjustments/Sale Returns"
        ' Row 3.1 is laid out like a purchase row, unsigned with its tax in column 2. Row 3.2 is
        ' laid out like a sales row, negated with its tax in column 3. The totals below add O2 and
        ' O22 to the matching columns.
        DetailLineStr(1) = g_r(O1, 2)
        DetailLineStr(2) = g_r(O2, 2)
        DetailLineStr(3) = g_r(0, 2)
        ListItem = New ListViewItem(DetailLineStr)
        MastList.Items.Add(ListItem)


        DetailLineStr(0) = " 3.2 Other Adjustments/Purchase Returns"
        DetailLineStr(1) = g_r(O12 * -1, 2)
        DetailLineStr(2) = g_r(0, 2)
        DetailLineStr(3) = g_r(O22 * -1, 2)
        ListItem = New ListViewItem(DetailLineStr)
        MastList.Items.Add(ListItem)


        DetailLineStr(0) = ""
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = ""
        ListItem = New ListViewItem(DetailLineStr)

        MastList.Items.Add(ListItem)

        ' Go by the sums rather than the names. totalsale adds the purchase-side tax shown in
        ' column 2 plus O2. totalpur is the negated sales-side tax shown in column 3 plus O22. Row
        ' 4 places each total under the column it came from.
        totalsale = PUR2 + PURIMP2 + EXPPUR2 + EXPPURIMP2 + O2
        totalpur = ((TSI2 + EXPORT2 + EXEMT2 + O22) * -1)
        ''.......................SECOND LINE
        DetailLineStr(0) = "4. Total"
        DetailLineStr(1) = ""
        DetailLineStr(2) = g_r(totalsale, 2)
        DetailLineStr(3) = g_r(totalpur, 2)
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = ""
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = ""

        ListItem = New ListViewItem(DetailLineStr)

        MastList.Items.Add(ListItem)

        DetailLineStr(0) = "5. Debit/Credit"
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        ' Row 5 is column-3 tax minus column-2 tax. For example, totalpur 1300 and totalsale 800
        ' give 500.
        DetailLineStr(3) = g_r(totalpur - totalsale, 2)
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)


        ' LastMonth stays "0" unless FindPeriot on the From date returns something other than 4.
        ' In that case it sums v8 over tran2 rows with trantype 0 for the master code that
        ' MasterName2Code("VAT", 2, 0) returns, dated strictly before the From date. A NULL sum
        ' (no such rows) also keeps "0".
        LastMonth = "0"
        LastMonthVAT = FindPeriot(ReportFilters.Item(0))
        If Not LastMonthVAT = 4 Then
            VATDate = ChangeDateFormatWithoutComma(ReportFilters.Item(0))
            Dim Rs0 As New ADODB.Recordset
            Rs0 = QueryExecutor.RunSqlQueryReturn("select sum(v8) as lastmonth from tran2 where trantype=0 and mastercode1 = " & _
                MasterData.MasterName2Code("VAT", 2, 0) & _
                " and dated <" & ConvDateSQL(VATDate, 0, False), 1)
            If Not IsDBNull(Rs0.Fields("lastmonth").Value) Then
                LastMonth = g_r(Rs0.Fields("lastmonth").Value, 2)
            End If

        End If

        '.......................THIRD LINE
        DetailLineStr(0) = "6. VAT to be adjusted from last month"
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = LastMonth
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)

        '.......................FOURTH LINE
        DetailLineStr(0) = "7. Net Tax Payable (5-6) Rs."
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        ' LastMonth is a String converted implicitly for the comparison and the arithmetic. A
        ' negative carry is flipped before subtracting, so both branches subtract its absolute
        ' value: row 5 = 500 with LastMonth "-200" or "200" gives 300.
        If LastMonth < 0 Then
            DetailLineStr(3) = g_r((totalpur - totalsale) - (LastMonth * -1), 2)
        Else
            DetailLineStr(3) = g_r((totalpur - totalsale) - (LastMonth), 2)
        End If
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)

        '.......................FIFTH LINE
        DetailLineStr(0) = "8. Amt. requested for Tax Refund from Govt."
        ' Rows 8 and 9 are written as labels only; their value cells are left empty.
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = ""
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)


        '.......................SIX LINE
        DetailLineStr(0) = "9. Total Payment (Rs)"
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = ""
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)

        ' Counts tran1 documents per voucher type over the same Dated condition, reusing rs for
        ' this second query.
        strSQL = " select vchtype ,count(vchtype) as cc from tran1" & _
                " where vchtype in (2,9,3,10) " & _
                " and " & Dated & " group by vchtype " & _
                " order by vchtype "

        rs = QueryExecutor.RunSqlQueryReturn(strSQL, 1)

        ' The counters are zeroed first so a voucher type with no documents in the period shows 0;
        ' the query returns no row for it.
        PurchaseVoucher = 0
        CreditNote = 0
        SaleVoucher = 0
        DebitNote = 0
        Do While Not rs.EOF

            ' Val turns the count field into a number. The mapping is 2 to PurchaseVoucher, 3 to
            ' CreditNote, 10 to SaleVoucher and 9 to DebitNote. The rows below follow the
            ' sales/purchase split of the first loop rather than these variable names.
            If rs.Fields("vchtype").Value = 2 Then

                PurchaseVoucher = Val(rs.Fields("cc").Value)

            End If

            If rs.Fields("vchtype").Value = 3 Then

                CreditNote = Val(rs.Fields("cc").Value)

            End If
            If rs.Fields("vchtype").Value = 10 Then

                SaleVoucher = Val(rs.Fields("cc").Value)

            End If
            If rs.Fields("vchtype").Value = 9 Then

                DebitNote = Val(rs.Fields("cc").Value)

            End If

            rs.MoveNext()

        Loop
        DetailLineStr(0) = "10. Details of Documents used during tax periods"
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = ""
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Blue
        MastList.Items.Add(ListItem)
        DetailLineStr(0) = " Number of Purchase Invoice"
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        ' The Integer count is converted implicitly to String when stored in the cell.
        DetailLineStr(3) = PurchaseVoucher
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Chocolate
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" _
        & ReportFilters.Item(1) & ";Purchase_All;"
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = " Number of Debit Note"
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        ' The "Debit Note" row shows the vchtype 10 count (held in SaleVoucher) and is tagged
        ' PurchaseReturn_All. This matches vchtype 10 being grouped with purchases above.
        DetailLineStr(3) = SaleVoucher
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Chocolate
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" _
        & ReportFilters.Item(1) & ";PurchaseReturn_All;"
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = " Number of Credit Note"
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        DetailLineStr(3) = CreditNote
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Chocolate
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" _
        & ReportFilters.Item(1) & ";SaleReturn_All;"
        MastList.Items.Add(ListItem)

        DetailLineStr(0) = " Number of Sales Invoice"
        DetailLineStr(1) = ""
        DetailLineStr(2) = ""
        ' The "Sales Invoice" row shows the vchtype 9 count (held in DebitNote) and is tagged
        ' Sale_All. This matches vchtype 9 being on the sales side above.
        DetailLineStr(3) = DebitNote
        ListItem = New ListViewItem(DetailLineStr)
        ListItem.ForeColor = Color.Chocolate
        ListItem.Tag = "VATReports_VAT_Return_Detailed;" & ReportFilters.Item(0) & ";" _
       & ReportFilters.Item(1) & ";Sale_All;"
        MastList.Items.Add(ListItem)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Called only after every row is in the list, so it sees the finished report under the key
        ' "VATReports_VAT_Return".
        AltRows("VATReports_VAT_Return", MastList)

        ' Progress Bar -------------------------------------
        AppGlobals.reportAbort = True
        ' On completion reportAbort is left True and the bar is hidden. DoEvents lets the form
        ' repaint before the method returns.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
