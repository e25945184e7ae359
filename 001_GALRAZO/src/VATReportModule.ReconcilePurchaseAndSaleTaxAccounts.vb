' Builds two reconciliation reports in a ListView, one for purchase-side voucher types and one for
' sale-side types. For each voucher in a date range, the report compares the tax posted to ledger
' accounts with the tax totals recorded in the gstsummary table. Both loaders follow the same
' order: a refresh guard, then resetting the heading and list, calling SetReportFooter, adding
' eight columns, and writing the date range into Lbl_Header5. They then call
' GetAllVatReportAccount and run one SQL query, adding an account row and a tax row for each
' voucher whose combined amount passes the threshold in ReportFilters(2). Callers share state
' through the ByRef ReportReload flag and through AppGlobals.reportAbort, which is polled inside
' the loop and set to True when a load ends. The third method runs only the same refresh guard.
Imports System.Drawing.Bitmap
Imports System.Threading.Thread
Imports System.Drawing.Printing
Imports System.Timers
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Partial Public Class VATReportModule

    ''' <summary>
    ''' Fills MastList with the purchase reconciliation. ReportFilters is read by position: index 0
    ''' is the start date, index 1 the end date, and index 2 the numeric threshold. CDate and CDbl
    ''' throw if those entries cannot be converted. Every other label and array is passed on to
    ''' SetReportFooter.
    ''' </summary>
    Public Sub LoadVATReports_ReconcileAccountPurchaseTax(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                                         ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                                         ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Holds the 1-based number of the record being processed and is used only to drive the
        ' progress bar.
        Dim pub_rptSrno As Long
        '//---Check Report is ready to refresh
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Reached when the refresh box is ticked and ReportReload is already True from an
            ' earlier call. The list keeps its current contents, and only the progress bar and
            ' global flags are updated before returning.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so the caller's variable becomes True here. Any later call made
        ' while RefreshReport is checked will stop at the guard above.
        ReportReload = True

        LableHading.Text = "Reconcile Account with Purchase"
        ' Columns are cleared as well as items, because the same ListView is reused by other
        ' reports with different column sets.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call SetReportFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Cell_Data positions 0 to 7 fill these eight columns left to right, so the column order
        ' and the index order must be changed together.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch/Bill No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Particular", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Local Tax Rate", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Import Tax Rate", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Cess Amt", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("ACess Amt", 150, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Dates use DateToString only when the company date type matches DsplyDateFrmt and Roman
        ' output is off. In every other case they are written as day, month and four-digit year
        ' separated by hyphens. Row dates below use the same rule.
        If AppGlobals.Comp_CompanyDateType = DsplyDateFrmt And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header5.Text = "From : " + DateToString(CDate(ReportFilters(0))) + " To : " + DateToString(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "From : " + Format(CDate(ReportFilters(0)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' The array has 21 slots, but only the first nine are cleared and only the first eight
        ' match real columns. Slots 9 to 20 stay Nothing.
        Dim Cell_Data(20) As String
        Dim RS As ADODB.Recordset

        ' Called after the columns are built and before any voucher rows are read, with a report
        ' key that matches this method's name.
        Call GetAllVatReportAccount("VATReports_ReconcileAccountPurchaseTax", MastList)

        Dim lvitem As ListViewItem
        Dim Sql As String
        ' The query returns one row per voucher header in tran1. Each amount comes from a scalar
        ' subquery correlated on vchcode. A voucher with no matching detail or summary rows gets
        ' NULL in that column, and the IsDBNull checks below turn it into 0.
        Sql = "   select seriescode,dated,vchtype,vchcode,vchno,"
        ' AccAmt sums the v8 values in tran2 for accounts whose master1 parent group is 122.
        Sql = Sql + "(select sum(v8) from tran2 where vchcode=tran1.vchcode and mastercode1 in (select code from master1 where parentgrp in (122))) as AccAmt ,"
        ' The next three columns sum v8 for accounts under parent group 118, split by the master1
        ' v25 values 15, 6 and 7.
        Sql = Sql + "(select sum(v8) from tran2 where vchcode=tran1.vchcode and mastercode1 in (select code from master1 where parentgrp in (118) and v25=15)) as IgstAccAmt ,"
        Sql = Sql + "(select sum(v8) from tran2 where vchcode=tran1.vchcode and mastercode1 in (select code from master1 where parentgrp in (118) and v25=6)) as CessAccAmt ,"
        Sql = Sql + "(select sum(v8) from tran2 where vchcode=tran1.vchcode and mastercode1 in (select code from master1 where parentgrp in (118) and v25=7)) as AcessAccAmt ,"
        ' These columns total the tax fields stored in gstsummary for the same voucher, so each
        ' row carries both the ledger side and the summary side.
        Sql = Sql + "(select sum(taxamt) from gstsummary where vchcode=tran1.vchcode) as TaxAmt,"
        Sql = Sql + "(select sum(IGStAmt) from gstsummary where vchcode=tran1.vchcode) as IgstAmt,"
        Sql = Sql + "(select sum(CGStAmt) from gstsummary where vchcode=tran1.vchcode) as CgstAmt,"
        Sql = Sql + "(select sum(SGStAmt) from gstsummary where vchcode=tran1.vchcode) as SgstAmt,"
        Sql = Sql + "(select sum(SurchargeAmt) from gstsummary where vchcode=tran1.vchcode) as CessAmt,"
        Sql = Sql + "(select sum(AcessAmt) from gstsummary where vchcode=tran1.vchcode) as ACessAmt"
        ' Only vouchers of type 2 or 10 are included.
        Sql = Sql + " from tran1 where vchtype in (" + CStr(2) + "," + CStr(10) + ") "
        ' Both date bounds are inclusive. The dates are written with FormatDateTime in
        ' general-date form and joined straight into the SQL text, so the database must accept
        ' that literal form.
        Sql = Sql + " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False)
        ' Sorting by date, then voucher number, then vchcode keeps the pairs of rows for one
        ' voucher together and in a stable order.
        Sql = Sql + " order by dated,vchno,vchcode "
        RS = New ADODB.Recordset
        ' The recordset created on the previous line is replaced by the one returned from
        ' RunSqlQueryReturn.
        RS = QueryExecutor.RunSqlQueryReturn(Sql, 1)
        pub_rptSrno = 1

        ' If RecordCount is zero or negative, as ADO reports for some cursor types, no rows are
        ' read, but RS.Close below still runs.
        If RS.RecordCount > 0 Then
            Do While RS.EOF = False
                ' reportAbort is checked before each record. Setting it to True from elsewhere
                ' stops the load after closing the recordset, leaving the progress bar visible and
                ' the rows added so far in the list.
                If AppGlobals.reportAbort = True Then
                    RS.Close()
                    Exit Sub
                End If

                ' For example, with 3 records the value moves through 33, 67 and 100, because the
                ' Double result is rounded when it is stored as the progress bar's integer value.
                PrgressBar.Value = pub_rptSrno / RS.RecordCount * 100
                pub_rptSrno = pub_rptSrno + 1
                ' Clears the slots left over from the previous voucher, so a voucher that adds no
                ' rows cannot pass stale text on to the next one.
                Cell_Data(0) = ""
                Cell_Data(1) = ""
                Cell_Data(2) = ""
                Cell_Data(3) = ""
                Cell_Data(4) = ""
                Cell_Data(5) = ""
                Cell_Data(6) = ""
                Cell_Data(7) = ""
                Cell_Data(8) = ""

                ' The initializers run on every pass, so each voucher starts from zero even though
                ' the variables are declared inside the loop.
                Dim VATAccAmt As Double = 0
                Dim IgstAccAmt As Double = 0
                Dim CgstAccAmt As Double = 0
                Dim SgstAccAmt As Double = 0
                Dim CessAccAmt As Double = 0
                Dim ACessAccAmt As Double = 0
                Dim TTaxAmt As Double = 0
                Dim IGstAmt As Double = 0
                Dim CgstAmt As Double = 0
                Dim SgstAmt As Double = 0
                Dim CessAmt As Double = 0
                Dim ACessAmt As Double = 0
                Dim TamtAmt As Double = 0
                '//---Account

                If Not IsDBNull(RS.Fields("AccAmt").Value) Then
                    ' The value from ReturnAmountWithCurrencyFormat is stored in a Double, so
                    ' whatever it returns must convert back to a number.
                    VATAccAmt = ReturnAmountWithCurrencyFormat(RS.Fields("AccAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If Not IsDBNull(RS.Fields("IgstAccAmt").Value) Then
                    IgstAccAmt = ReturnAmountWithCurrencyFormat(RS.Fields("IgstAccAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If Not IsDBNull(RS.Fields("CessAccAmt").Value) Then
                    CessAccAmt = ReturnAmountWithCurrencyFormat(RS.Fields("CessAccAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(RS.Fields("AcessAccAmt").Value) Then
                    ACessAccAmt = ReturnAmountWithCurrencyFormat(RS.Fields("AcessAccAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                '//---Item Tax Amt
                If Not IsDBNull(RS.Fields("TaxAmt").Value) Then
                    TTaxAmt = ReturnAmountWithCurrencyFormat(RS.Fields("TaxAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(RS.Fields("IgstAmt").Value) Then
                    IGstAmt = ReturnAmountWithCurrencyFormat(RS.Fields("IgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If Not IsDBNull(RS.Fields("CessAmt").Value) Then
                    CessAmt = ReturnAmountWithCurrencyFormat(RS.Fields("CessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(RS.Fields("ACessAmt").Value) Then
                    ACessAmt = ReturnAmountWithCurrencyFormat(RS.Fields("ACessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If


                ' The ledger amount and the summary tax are added rather than subtracted, so
                ' opposite signs cancel out. For example, an account amount of -500 and a tax of
                ' 500 give 0, while -500 and 480 give -20, which becomes 20 below.
                TamtAmt = VATAccAmt + TTaxAmt
                If TamtAmt < 0 Then
                    TamtAmt = TamtAmt * -1
                End If
                ' Differences at or below the threshold are treated as reconciled. With a
                ' threshold of 10, a difference of 20 is shown and a difference of 8 is hidden. A
                ' difference of exactly 0 is never shown, whatever the threshold.
                If TamtAmt <= CDbl(ReportFilters(2)) Then TamtAmt = 0


                ' Each voucher that passes adds two rows: an "Account" row with the ledger
                ' amounts, then a "VAT" row with the gstsummary amounts.
                If TamtAmt <> 0 Then

                    If AppGlobals.Comp_CompanyDateType = DsplyDateFrmt And AppGlobals.DateSettingRomanout = False Then
                        Cell_Data(0) = DateToString(RS.Fields("dated").Value)
                    Else
                        Cell_Data(0) = Format(RS.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    ' Turns the numeric voucher type into its short display name.
                    Cell_Data(1) = AppGlobals.Vchtype2ShortName(RS.Fields("vchtype").Value)
                    ' The voucher number is trimmed, so padded values display without surrounding
                    ' spaces.
                    Cell_Data(2) = Trim(RS.Fields("vchno").Value)
                    Cell_Data(3) = "Account "
                    ' Amounts are shown as absolute values. Debit and credit signs are not visible
                    ' in the list, only the size of each amount.
                    Cell_Data(4) = ReturnAmountWithCurrencyFormat(VATAccAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If VATAccAmt < 0 Then
                        Cell_Data(4) = ReturnAmountWithCurrencyFormat(VATAccAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(5) = ReturnAmountWithCurrencyFormat(IgstAccAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If IgstAccAmt < 0 Then
                        Cell_Data(5) = ReturnAmountWithCurrencyFormat(IgstAccAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If


                    Cell_Data(6) = ReturnAmountWithCurrencyFormat(CessAccAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If CessAccAmt < 0 Then
                        Cell_Data(6) = ReturnAmountWithCurrencyFormat(CessAccAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(7) = ReturnAmountWithCurrencyFormat(ACessAccAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If ACessAccAmt < 0 Then
                        Cell_Data(7) = ReturnAmountWithCurrencyFormat(ACessAccAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    ' The item is built from the whole 21-slot array, not just the eight shown
                    ' columns.
                    lvitem = New ListViewItem(Cell_Data)
                    ' The tag is "vchcode;vchtype;seriescode ;", with a space before the last
                    ' semicolon. Code that splits the tag on ";" gets the voucher code, type and
                    ' series code in that order.
                    lvitem.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("VchType").Value & ";" & RS.Fields("seriescode").Value & " ;"
                    MastList.Items.Add(lvitem)

                    ' Clearing before the second row leaves its date, type and number cells blank,
                    ' so the VAT row reads as part of the account row above it.
                    Cell_Data(0) = ""
                    Cell_Data(1) = ""
                    Cell_Data(2) = ""
                    Cell_Data(3) = ""
                    Cell_Data(4) = ""
                    Cell_Data(5) = ""
                    Cell_Data(6) = ""
                    Cell_Data(7) = ""

                    '//---VAT
                    Cell_Data(0) = ""
                    Cell_Data(1) = ""
                    Cell_Data(2) = ""
                    ' The columns here have the same meaning as on the account row. Position 4
                    ' holds the total summary tax, and positions 5 to 7 hold the summary IGST,
                    ' surcharge and additional cess.
                    Cell_Data(3) = "VAT"
                    Cell_Data(4) = ReturnAmountWithCurrencyFormat(TTaxAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If TTaxAmt < 0 Then
                        Cell_Data(4) = ReturnAmountWithCurrencyFormat(TTaxAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(5) = ReturnAmountWithCurrencyFormat(IGstAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If IGstAmt < 0 Then
                        Cell_Data(5) = ReturnAmountWithCurrencyFormat(IGstAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(6) = ReturnAmountWithCurrencyFormat(CessAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If CessAmt < 0 Then
                        Cell_Data(6) = ReturnAmountWithCurrencyFormat(CessAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(7) = ReturnAmountWithCurrencyFormat(ACessAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If ACessAmt < 0 Then
                        Cell_Data(7) = ReturnAmountWithCurrencyFormat(ACessAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    ' The VAT row carries the same tag as the account row, so selecting either row
                    ' identifies the same voucher.
                    lvitem = New ListViewItem(Cell_Data)
                    lvitem.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("VchType").Value & ";" & RS.Fields("seriescode").Value & " ;"
                    MastList.Items.Add(lvitem)

                End If


                ' Moves to the next voucher whether or not rows were added, so vouchers under the
                ' threshold are skipped silently.
                RS.MoveNext()
            Loop
        End If
        ' Closing also runs when no rows were read, because the recordset was opened in every
        ' case.
        RS.Close()
        AppGlobals.tmpentercnt = True
        ' reportAbort is left True after a full load. The caller must reset it to False before the
        ' next load, or the loop will stop at the first record.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form repaint, so the hidden progress bar and the new rows appear before control
        ' returns.
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Builds the sale-side reconciliation the same way as the purchase loader. The differences are
    ''' that it takes ledger amounts from parent group 123, selects voucher types 9 and 3, and
    ''' titles column 5 "Export Tax Rate".
    ''' </summary>
    Public Sub LoadVATReports_ReconcileAccountSaleTax(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                                         ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                                         ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Used only to compute the progress percentage for the current record.
        Dim pub_rptSrno As Long
        '//---Check Report is ready to refresh
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded in the caller's variable, so the refresh guard can stop a
        ' repeat call.
        ReportReload = True

        LableHading.Text = "Reconcile Account with Sales"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call SetReportFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch/Bill No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Particular", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Local Tax Rate", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Export Tax Rate", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Cess Amt", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("ACess Amt", 150, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        If AppGlobals.Comp_CompanyDateType = DsplyDateFrmt And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header5.Text = "From : " + DateToString(CDate(ReportFilters(0))) + " To : " + DateToString(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "From : " + Format(CDate(ReportFilters(0)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        Dim Cell_Data(20) As String
        Dim RS As ADODB.Recordset

        ' Uses the sale report key. The call sits between column setup and the query, as in the
        ' purchase loader.
        Call GetAllVatReportAccount("VATReports_ReconcileAccountSaleTax", MastList)

        Dim lvitem As ListViewItem
        Dim Sql As String
        Sql = "select seriescode,dated,vchtype,vchcode,vchno,"
        ' The ledger total comes from accounts under parent group 123. The three 118-group columns
        ' that follow use the same v25 splits as the purchase query.
        Sql = Sql + "(select sum(v8) from tran2 where vchcode=tran1.vchcode and mastercode1 in (select code from master1 where parentgrp in (123))) as AccAmt ,"
        Sql = Sql + "(select sum(v8) from tran2 where vchcode=tran1.vchcode and mastercode1 in (select code from master1 where parentgrp in (118) and v25=15)) as IgstAccAmt ,"
        Sql = Sql + "(select sum(v8) from tran2 where vchcode=tran1.vchcode and mastercode1 in (select code from master1 where parentgrp in (118) and v25=6)) as CessAccAmt ,"
        Sql = Sql + "(select sum(v8) from tran2 where vchcode=tran1.vchcode and mastercode1 in (select code from master1 where parentgrp in (118) and v25=7)) as AcessAccAmt ,"
        Sql = Sql + "(select sum(taxamt) from gstsummary where vchcode=tran1.vchcode) as TaxAmt,"
        Sql = Sql + "(select sum(IGStAmt) from gstsummary where vchcode=tran1.vchcode) as IgstAmt,"
        ' This query returns a CgstAmt column but no SgstAmt column.
        Sql = Sql + "(select sum(CGStAmt) from gstsummary where vchcode=tran1.vchcode) as CgstAmt,"
        Sql = Sql + "(select sum(SurchargeAmt) from gstsummary where vchcode=tran1.vchcode) as CessAmt,"
        Sql = Sql + "(select sum(AcessAmt) from gstsummary where vchcode=tran1.vchcode) as ACessAmt"
        ' Only vouchers of type 9 or 3 are included. The date bounds and sort order match the
        ' purchase query.
        Sql = Sql + " from tran1 where vchtype in (" + CStr(9) + "," + CStr(3) + ") "
        Sql = Sql + " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False)
        Sql = Sql + " order by dated,vchno,vchcode "
        RS = New ADODB.Recordset
        RS = QueryExecutor.RunSqlQueryReturn(Sql, 1)

        pub_rptSrno = 1

        ' A zero or negative RecordCount skips the loop, leaving only the columns and header text
        ' in the list.
        If RS.RecordCount > 0 Then
            Do While RS.EOF = False
                ' The abort check runs before each record, so an abort stops the load before the
                ' progress bar or list is updated for the current record.
                If AppGlobals.reportAbort = True Then
                    RS.Close()
                    Exit Sub
                End If

                ' For example, with 4 records the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = pub_rptSrno / RS.RecordCount * 100
                pub_rptSrno = pub_rptSrno + 1
                Cell_Data(0) = ""
                Cell_Data(1) = ""
                Cell_Data(2) = ""
                Cell_Data(3) = ""
                Cell_Data(4) = ""
                Cell_Data(5) = ""
                Cell_Data(6) = ""
                Cell_Data(7) = ""
                Cell_Data(8) = ""

                Dim VATAccAmt As Double = 0
                Dim IgstAccAmt As Double = 0
                Dim CgstAccAmt As Double = 0
                Dim SgstAccAmt As Double = 0
                Dim CessAccAmt As Double = 0
                Dim ACessAccAmt As Double = 0
                Dim TTaxAmt As Double = 0
                Dim IGstAmt As Double = 0
                Dim CgstAmt As Double = 0
                Dim SgstAmt As Double = 0
                Dim CessAmt As Double = 0
                Dim ACessAmt As Double = 0
                Dim TamtAmt As Double = 0
                '//---Account

                If Not IsDBNull(RS.Fields("AccAmt").Value) Then
                    VATAccAmt = ReturnAmountWithCurrencyFormat(RS.Fields("AccAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If Not IsDBNull(RS.Fields("IgstAccAmt").Value) Then
                    IgstAccAmt = ReturnAmountWithCurrencyFormat(RS.Fields("IgstAccAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If Not IsDBNull(RS.Fields("CessAccAmt").Value) Then
                    CessAccAmt = ReturnAmountWithCurrencyFormat(RS.Fields("CessAccAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(RS.Fields("AcessAccAmt").Value) Then
                    ACessAccAmt = ReturnAmountWithCurrencyFormat(RS.Fields("AcessAccAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                '//---Item Tax Amt
                If Not IsDBNull(RS.Fields("TaxAmt").Value) Then
                    TTaxAmt = ReturnAmountWithCurrencyFormat(RS.Fields("TaxAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(RS.Fields("IgstAmt").Value) Then
                    IGstAmt = ReturnAmountWithCurrencyFormat(RS.Fields("IgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If Not IsDBNull(RS.Fields("CessAmt").Value) Then
                    CessAmt = ReturnAmountWithCurrencyFormat(RS.Fields("CessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(RS.Fields("ACessAmt").Value) Then
                    ACessAmt = ReturnAmountWithCurrencyFormat(RS.Fields("ACessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                ' For example, a ledger amount of 1200 and a summary tax of -1200 sum to 0 and are
                ' hidden. A ledger amount of 1200 and a tax of -1150 leave 50.
                TamtAmt = VATAccAmt + TTaxAmt
                If TamtAmt < 0 Then
                    TamtAmt = TamtAmt * -1
                End If

                ' With a threshold of 50, that 50 is also hidden, because the comparison is "at or
                ' below". Only a difference of 51 or more would be listed.
                If TamtAmt <= CDbl(ReportFilters(2)) Then TamtAmt = 0

                If TamtAmt <> 0 Then

                    If AppGlobals.Comp_CompanyDateType = DsplyDateFrmt And AppGlobals.DateSettingRomanout = False Then
                        Cell_Data(0) = DateToString(RS.Fields("dated").Value)
                    Else
                        Cell_Data(0) = Format(RS.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    Cell_Data(1) = AppGlobals.Vchtype2ShortName(RS.Fields("vchtype").Value)
                    Cell_Data(2) = Trim(RS.Fields("vchno").Value)
                    Cell_Data(3) = "Account "
                    ' The sign is dropped for display, so a credit and a debit of the same size
                    ' look identical in this column.
                    Cell_Data(4) = ReturnAmountWithCurrencyFormat(VATAccAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If VATAccAmt < 0 Then
                        Cell_Data(4) = ReturnAmountWithCurrencyFormat(VATAccAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(5) = ReturnAmountWithCurrencyFormat(IgstAccAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If IgstAccAmt < 0 Then
                        Cell_Data(5) = ReturnAmountWithCurrencyFormat(IgstAccAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If


                    Cell_Data(6) = ReturnAmountWithCurrencyFormat(CessAccAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If CessAccAmt < 0 Then
                        Cell_Data(6) = ReturnAmountWithCurrencyFormat(CessAccAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(7) = ReturnAmountWithCurrencyFormat(ACessAccAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If ACessAccAmt < 0 Then
                        Cell_Data(7) = ReturnAmountWithCurrencyFormat(ACessAccAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    lvitem = New ListViewItem(Cell_Data)
                    ' Uses the same "vchcode;vchtype;seriescode ;" layout as the purchase report,
                    ' so code reading either report's tags can split them the same way.
                    lvitem.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("VchType").Value & ";" & RS.Fields("seriescode").Value & " ;"
                    MastList.Items.Add(lvitem)

                    ' Blanking the first columns before the second row keeps the date and voucher
                    ' number only on the account row of each pair.
                    Cell_Data(0) = ""
                    Cell_Data(1) = ""
                    Cell_Data(2) = ""
                    Cell_Data(3) = ""
                    Cell_Data(4) = ""
                    Cell_Data(5) = ""
                    Cell_Data(6) = ""
                    Cell_Data(7) = ""

                    '//---VAT
                    Cell_Data(0) = ""
                    Cell_Data(1) = ""
                    Cell_Data(2) = ""
                    ' Labels the row holding the gstsummary amounts, placed directly under the
                    ' voucher's account row.
                    Cell_Data(3) = "VAT"
                    Cell_Data(4) = ReturnAmountWithCurrencyFormat(TTaxAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If TTaxAmt < 0 Then
                        Cell_Data(4) = ReturnAmountWithCurrencyFormat(TTaxAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(5) = ReturnAmountWithCurrencyFormat(IGstAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If IGstAmt < 0 Then
                        Cell_Data(5) = ReturnAmountWithCurrencyFormat(IGstAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(6) = ReturnAmountWithCurrencyFormat(CessAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If CessAmt < 0 Then
                        Cell_Data(6) = ReturnAmountWithCurrencyFormat(CessAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Cell_Data(7) = ReturnAmountWithCurrencyFormat(ACessAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If ACessAmt < 0 Then
                        Cell_Data(7) = ReturnAmountWithCurrencyFormat(ACessAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    lvitem = New ListViewItem(Cell_Data)
                    lvitem.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("VchType").Value & ";" & RS.Fields("seriescode").Value & " ;"
                    ' The second row of each pair is added immediately after the first, so the
                    ' pairs stay next to each other in the list order.
                    MastList.Items.Add(lvitem)
                End If

                ' Advances once per voucher, regardless of whether two rows or none were added.
                RS.MoveNext()
            Loop
        End If
        RS.Close()
        AppGlobals.tmpentercnt = True
        ' Leaves reportAbort True after loading, so the caller must reset it before the next load
        ' of this or the purchase report.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub


    ''' <summary>
    ''' Takes the same parameters as the loaders above but only runs the refresh guard. When the
    ''' guard lets the call through, it sets ReportReload and returns, leaving the list, columns and
    ''' labels unchanged.
    ''' </summary>
    Public Sub LoadVATRegister_PurchaseReturnPartyWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                                             ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                                             ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        '//---Check Report is ready to refresh
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Reached when the refresh box is ticked and the report has already been marked as
            ' loaded. It resets the shared flags and hides the progress bar.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Updates the caller's ReportReload through ByRef, so a later call made with refresh
        ' checked returns at the guard.
        ReportReload = True

    End Sub
End Class
