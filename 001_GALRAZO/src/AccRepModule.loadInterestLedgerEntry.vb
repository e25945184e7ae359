' Builds an interest ledger for one account in the ListView. It recreates the columns, fills the
' header labels from the filter list, adds an opening-balance row, then adds one row per voucher
' line in the date range, and ends by writing the closing, interest and effective balances to the
' footer labels. Each row's interest is amount × days × rate, where days run from the row's date
' to the report's end date less credit or grace days, and the result is rounded by the chosen
' mode. Column totals build up as strings in Throw_Total_Footer, and the footer figures are read
' back from them. ReportReload and the shared StockValuationReport.ReportOptions flags decide
' whether a call runs and are set again when it finishes.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the account name, 1 and 2 the from and to
    ''' dates, 3 and 4 the debit rate and grace days, 5 and 6 the credit rate and grace days. Index
    ''' 7 is the rate period ("Annually" or other), 8 the divisor in the interest formula, 9 the
    ''' side shown ("All", "Credit" or "Debit"), 11 the rounding mode, and 13 "Y" to take credit
    ''' days from the account record. Throw_Total_Footer is changed in place, and ReportReload is
    ''' set to True whenever a run goes ahead.
    ''' </summary>
    Public Sub loadInterestLedgerEntry(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' During the row loops ClosBal holds the debit-side day count and clsdays the credit-side
        ' day count. After the loops ClosBal is reused for the closing account balance and
        ' TotITBal for the closing interest.
        Dim OpenBal, TotalOpenBal, ClosBal, TotITBal, ClosEffecBal, ClsBooksFrm_Roman As Double
        Dim tempam As Double
        Dim M As ListViewItem
        Dim Master As ADODB.Recordset
        Dim tmonth, tyear As Integer
        Dim mtvchrec, Mastrec, FirstRow As ADODB.Recordset
        Dim qrystra, qrystr, qrystr2, qrytxt As String
        ' calint is the debit-side interest, using rate filter 3 and day count ClosBal.
        ' calinttotal is the credit-side interest, using rate filter 5 and day count clsdays.
        Dim vchamt, calint, calinttotal, rate As Double
        Dim VchFilters, ClsBooksFrm As String

        Dim clsdays As Double

        ' With the refresh box ticked, a call goes ahead only while ReportReload is False, and
        ' that call then sets it True. The next call with the box still ticked just sets both
        ' option flags, hides the progress bar and returns, leaving the list as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Interest Ledger (Entry Basis)"

        ' Both items and columns are cleared because the number of interest columns depends on
        ' filter 9 and may differ from the last run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Called before any column exists and before this method adds anything to
        ' Throw_Total_Footer.
        Call StockValuationReport.ClPermitment(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Days", 60, HorizontalAlignment.Right)
        ' The interest columns follow filter 9. In "All" mode Interest Debit is index 7 and
        ' Interest Credit is index 8. In a single-side mode the one interest column is index 7, so
        ' in "Credit" mode Temp(7) and Throw_Total_Footer(7) hold credit interest.
        If ReportFilters(9) = "All" Then
            MastList.Columns.Add("Interest Debit", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest Credit", 140, HorizontalAlignment.Right)
        ElseIf ReportFilters(9) = "Credit" Then
            MastList.Columns.Add("Interest Credit", 140, HorizontalAlignment.Right)
        ElseIf ReportFilters(9) = "Debit" Then
            MastList.Columns.Add("Interest Debit", 140, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Applied once the full column set exists, with "InterestLedgerEntry" as the report key.
        Call StockValuationReport.UserPermission("InterestLedgerEntry", MastList)


        ' Temp(10) has 11 slots (0 to 10). Rows use 0 to 8 in column order: date, type, voucher
        ' number, account, debit, credit, days, then one or two interest columns. The same array
        ' serves every row, so a slot that no branch sets keeps its earlier value until the reset
        ' at the top of the transaction loop.
        Dim Temp(10) As String '  Array defind

        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
        ' CDate on filters 1 and 2 means both must convert to dates. The same conversions recur in
        ' the queries and in the day counts below.
        Lbl_Header3.Text = "From : " & StockValuationReport.ConvDate(CDate(ReportFilters(1))) & " To : " & StockValuationReport.ConvDate(CDate(ReportFilters(2)))

        ' The account name is turned into its code here. Each later query makes the same
        ' MasterName2Code call with the same arguments.
        qrytxt = " select ParentGrp as grp from master1 where code = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)
        Dim objRs2 As New ADODB.Recordset
        objRs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrytxt, 1)
        ' Credit days come from the account's V4 (debit) and V3 (credit) fields only when its
        ' parent group is 116 or 117. For any other group, a constant query yields one row of
        ' zeros. Either way ObjRD1 has daysdr and dayscr fields for the headers and day counts
        ' below.
        If objRs2.Fields("grp").Value = "116" Or objRs2.Fields("grp").Value = "117" Then
            qrystra = " select V4 as daysdr,V3 as dayscr from Master1 where Code = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
        Else
            qrystra = " select 0 as daysdr,0 as dayscr"
        End If
        Dim ObjRD1 As New ADODB.Recordset
        ObjRD1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrystra, 1)

        ' Filter 13 = "Y" makes the headers and the day counts use the account's credit days
        ' instead of the grace-day filters 4 and 6. In that mode the "All" header still shows the
        ' grace days, but the day counts subtract only the credit days.
        If ReportFilters(13) = "Y" Then
            If ReportFilters(9) = "All" Then
                Lbl_Header4.Text = "Interest Rate : " & ReportFilters(3) & " % Dr " & ReportFilters(5) & " % Cr"
                Lbl_Header5.Text = "Credit Days : " & ObjRD1.Fields("daysdr").Value & " Dr " & ObjRD1.Fields("dayscr").Value & " Cr " & " , " & " Grace Days : " & ReportFilters(4) & " Dr " & ReportFilters(6) & " Cr"
            ElseIf ReportFilters(9) = "Debit" Then
                Lbl_Header4.Text = "Interest Rate : " & ReportFilters(3)
                ' Header 5 is written only when the grace days are non-zero. Otherwise this method
                ' leaves that label's text unchanged.
                If ReportFilters(4) <> 0 Then
                    Lbl_Header5.Text = "Credit Days : " & ObjRD1.Fields("daysdr").Value & "," & "Grace Days : " & ReportFilters(4)
                End If
            ElseIf ReportFilters(9) = "Credit" Then
                Lbl_Header4.Text = "Interest Rate : " & ReportFilters(5)
                If ReportFilters(6) <> 0 Then
                    Lbl_Header5.Text = "Credit Days : " & ObjRD1.Fields("dayscr").Value & "," & "Grace Days : " & ReportFilters(6)
                End If
            End If
        Else

            ' Without filter 13 the headers show only rates and grace days. The same per-mode rule
            ' applies: a single-side header 5 appears only for non-zero grace days.
            If ReportFilters(9) = "All" Then
                Lbl_Header4.Text = "Interest Rate : " & ReportFilters(3) & " % Dr " & ReportFilters(5) & " % Cr"
                Lbl_Header5.Text = "Grace Days : " & ReportFilters(4) & " Dr " & ReportFilters(6) & " Cr"
            ElseIf ReportFilters(9) = "Debit" Then
                Lbl_Header4.Text = "Interest Rate : " & ReportFilters(3)
                If ReportFilters(4) <> 0 Then
                    Lbl_Header5.Text = "Grace Days : " & ReportFilters(4)
                End If
            ElseIf ReportFilters(9) = "Credit" Then
                Lbl_Header4.Text = "Interest Rate : " & ReportFilters(5)
                If ReportFilters(6) <> 0 Then
                    Lbl_Header5.Text = "Grace Days : " & ReportFilters(6)
                End If
            End If
        End If



        'Opening Balance ...

        Dim Vchcnd As String

        ' Builds a NOT IN list of voucher types that the transaction rows skip. Journal, payment,
        ' receipt, contra, fund transfer and type 36 are always left out. Material issue, material
        ' receipt and stock transfer are also left out unless pure-inventory accounting is on and
        ' that voucher's own option is enabled. Only the transaction query uses this list; the
        ' opening balance query doesn't.
        Vchcnd = " and Vchtype not in (" & VoucherType.Journal & "," & VoucherType.Payment & "," & VoucherType.receipt & "," & VoucherType.Contra & "," & VoucherType.FundTransfer & ",36 "

        If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                Vchcnd = Vchcnd + "," & VoucherType.MaterialIssue
            End If
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                Vchcnd = Vchcnd + "," & VoucherType.MaterialReceipt
            End If
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                Vchcnd = Vchcnd + "," & VoucherType.Stktransfer
            End If
        Else
            Vchcnd = Vchcnd + "," & VoucherType.MaterialIssue & "," & VoucherType.MaterialReceipt & "," & VoucherType.Stktransfer
        End If
        ' The closing parenthesis is added only after every optional type has been appended, so
        ' the list stays valid whichever options are on.
        Vchcnd = Vchcnd + " ) "

        ' Every running value starts at zero before the opening-balance pass, because interest and
        ' totals below add to or read from these variables.
        ClsBooksFrm = ""
        OpenBal = 0
        TotITBal = 0
        ClosBal = 0
        clsdays = 0
        calint = 0
        calinttotal = 0
        TotalOpenBal = 0
        tyear = 0
        tmonth = 0

        Dim opnqiv As String
        ' The opening balance is the account's v12 in master1 plus the sum of v3 over its tran2
        ' lines dated before the from date. Only vouchers whose tran1 row has Approvalstatus 0 or
        ' a non-zero v40 count. The outer SUM over the union gives a single row; it is null only
        ' when both parts are null, and the IsDBNull check then leaves TotalOpenBal at 0.
        opnqiv = " select sum(bal) as opnBal from ("

        opnqiv = opnqiv & " select v12 as bal from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
        opnqiv = opnqiv & " union all select sum(v3) as bal from tran2 as t2 "
        opnqiv = opnqiv & " where t2.mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)
        opnqiv = opnqiv & " and  t2.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False)
        opnqiv = opnqiv & "  and t2.vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) ) as v "

        Dim ObjRD As New ADODB.Recordset
        ObjRD = AppGlobals.QueryExecutor.RunSqlQueryReturn(opnqiv, 1)

        ' The aggregate query returns a single row, so the loop body runs once and adds at most
        ' one opening row.
        If ObjRD.RecordCount > 0 Then

            While Not ObjRD.EOF


                ' Opening-row day counts run from the company's books-from date, not the report's
                ' from date, to the to date, counting both ends (+1), less the credit or grace
                ' days. Example: a to date 29 days after books-from gives DateDiff 29, plus 1 is
                ' 30, and debit grace 5 leaves ClosBal = 25. If the days subtracted exceed the
                ' span, the count goes negative.
                ClsBooksFrm = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "yyyy-MM-dd")
                If ReportFilters(13) = "Y" Then
                    ClosBal = DateDiff("d", ClsBooksFrm, CDate(ReportFilters(2)))
                    ClosBal = ClosBal + 1 - ObjRD1.Fields("daysdr").Value
                    clsdays = DateDiff("d", ClsBooksFrm, CDate(ReportFilters(2)))
                    clsdays = clsdays + 1 - ObjRD1.Fields("dayscr").Value
                Else
                    ClosBal = DateDiff("d", ClsBooksFrm, CDate(ReportFilters(2)))
                    ClosBal = ClosBal + 1 - ReportFilters(4)
                    clsdays = DateDiff("d", ClsBooksFrm, CDate(ReportFilters(2)))
                    clsdays = clsdays + 1 - ReportFilters(6)
                End If


                ' A null sum leaves TotalOpenBal at 0, so no opening row is added below.
                If Not IsDBNull(ObjRD.Fields("opnBal").Value) Then
                    TotalOpenBal = ObjRD.Fields("opnBal").Value
                End If


                ' For "Annually": balance × days × rate / 100 / filter 8. Example: balance -10000,
                ' 25 days, 12% and divisor 365 give -10000 × 25 × 0.12 / 365 = -82.19. Otherwise
                ' the rate is multiplied by 12 before the same division, so 1% acts like 12% in
                ' the annual formula.
                If ReportFilters(7) = "Annually" Then


                    calint = TotalOpenBal * ClosBal * (ReportFilters(3) / 100 / ReportFilters(8))
                    calinttotal = TotalOpenBal * clsdays * (ReportFilters(5) / 100 / ReportFilters(8))
                Else


                    calint = TotalOpenBal * ClosBal * (ReportFilters(3) * 12 / 100 / ReportFilters(8))
                    calinttotal = TotalOpenBal * clsdays * (ReportFilters(5) * 12 / 100 / ReportFilters(8))
                End If

                ' A zero opening balance adds no row and nothing to the totals. Its interest would
                ' be zero anyway.
                If TotalOpenBal <> 0 Then


                    ' With the AD company date type the books-from date goes through ConvDate;
                    ' otherwise it is shown as dd-MM-yyyy. Transaction rows below always use
                    ' ConvDate.
                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = CompanyDateTypeAD Then
                        Temp(0) = StockValuationReport.ConvDate(CDate(ClsBooksFrm))
                    Else
                        Temp(0) = Format(CDate(ClsBooksFrm), "dd-MM-yyyy")
                    End If

                    Temp(1) = "Opng"
                    Temp(2) = ""
                    Temp(3) = "Opening Bal."
                    ' A negative balance is shown as a positive amount in the Debit column (index
                    ' 4) and added to the debit total. A zero or positive one goes in the Credit
                    ' column (index 5). Each total is first set to 0 if blank, then rewritten as a
                    ' formatted string with the new amount added, relying on late-bound conversion
                    ' between string and number.
                    If TotalOpenBal < 0 Then
                        ' Opening amounts are formatted with the currency decimal places.
                        ' Transaction rows below use the item price decimal setting for all their
                        ' amounts.
                        Temp(4) = NumberToWords.FormatAmount(TotalOpenBal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + (TotalOpenBal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Temp(5) = ""
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + 0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        Temp(4) = ""
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + 0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Temp(5) = NumberToWords.FormatAmount(TotalOpenBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + TotalOpenBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    ' In "All" mode debit interest is tested first. With a positive rate and day
                    ' count, calint is negative only for a negative (debit) balance. Failing that,
                    ' a positive calinttotal fills the credit interest column. If neither holds,
                    ' both interest cells and the days cell are blank.
                    If ReportFilters(9) = "All" Then
                        If calint < 0 Then
                            ' The days cell shows the debit-side day count used in calint, after
                            ' credit or grace days are removed.
                            Temp(6) = ClosBal
                            ' Rounding acts on the magnitude of the negative calint. "Always
                            ' Lower" uses Math.Ceiling (toward zero) and "Always Upper" uses
                            ' Math.Floor. For -82.19, Lower shows 82 and Upper shows 83.
                            ' Math.Round rounds halves to even by default, so -82.5 becomes -82. A
                            ' mode not listed leaves the interest cell unset and adds nothing to
                            ' the total.
                            If ReportFilters(11) = "Not Reqd" Then
                                Temp(7) = NumberToWords.FormatAmount(calint * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (calint * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + calint
                            ElseIf ReportFilters(11) = "Automatic" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Round(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Round(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Round(calint)
                            ElseIf ReportFilters(11) = "Always Lower" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Ceiling(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Ceiling(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Ceiling(calint)
                            ElseIf ReportFilters(11) = "Always Upper" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Floor(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Floor(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Floor(calint)
                            End If
                        ElseIf calinttotal > 0 Then
                            ' The credit-side day count, with credit days or filter 6 removed, is
                            ' what appears in the days cell for credit interest.
                            Temp(6) = clsdays
                            If ReportFilters(11) = "Not Reqd" Then
                                Temp(8) = NumberToWords.FormatAmount(calinttotal, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + calinttotal, AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + calinttotal
                            ElseIf ReportFilters(11) = "Automatic" Then
                                Temp(8) = NumberToWords.FormatAmount(Math.Round(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Round(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Round(calinttotal)
                            ElseIf ReportFilters(11) = "Always Upper" Then
                                Temp(8) = NumberToWords.FormatAmount(Math.Ceiling(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Ceiling(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Ceiling(calinttotal)
                            ElseIf ReportFilters(11) = "Always Lower" Then
                                Temp(8) = NumberToWords.FormatAmount(Math.Floor(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Floor(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Floor(calinttotal)
                            End If
                        Else
                            ' Both interest totals still pass through the blank-to-0 step, so they
                            ' hold numbers even when no row has added interest yet.
                            Temp(6) = ""
                            Temp(7) = ""
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                            Temp(8) = ""
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                        End If

                        ' The item takes the whole Temp array, so its slots fill the columns in
                        ' order. The opening row's Tag is the account code followed by ";0;0;",
                        ' while transaction rows put voucher code, series code and voucher type in
                        ' those three positions.
                        M = New ListViewItem(Temp)
                        M.Tag = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ";0" & ";0" & ";"
                        MastList.Items.Add(M)

                    ElseIf ReportFilters(9) = "Credit" Then
                        If calinttotal > 0 Then
                            Temp(6) = clsdays
                            If ReportFilters(11) = "Not Reqd" Then
                                Temp(7) = NumberToWords.FormatAmount(calinttotal, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + calinttotal, AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + calinttotal
                            ElseIf ReportFilters(11) = "Automatic" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Round(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Round(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Round(calinttotal)
                            ElseIf ReportFilters(11) = "Always Upper" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Ceiling(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Ceiling(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Ceiling(calinttotal)
                            ElseIf ReportFilters(11) = "Always Lower" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Floor(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Floor(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Floor(calinttotal)
                            End If
                        ElseIf calinttotal = 0 Then
                            Temp(7) = ""
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                        End If
                        M = New ListViewItem(Temp)
                        M.Tag = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ";0" & ";0" & ";"
                        MastList.Items.Add(M)
                    ElseIf ReportFilters(9) = "Debit" Then
                        If calint < 0 Then
                            Temp(6) = ClosBal
                            If ReportFilters(11) = "Not Reqd" Then
                                Temp(7) = NumberToWords.FormatAmount(calint * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (calint * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + calint
                            ElseIf ReportFilters(11) = "Automatic" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Round(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Round(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Round(calint)
                            ElseIf ReportFilters(11) = "Always Lower" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Ceiling(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Ceiling(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Ceiling(calint)
                            ElseIf ReportFilters(11) = "Always Upper" Then
                                Temp(7) = NumberToWords.FormatAmount(Math.Floor(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Floor(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                TotITBal = TotITBal + Math.Floor(calint)
                            End If
                        ElseIf calint = 0 Then
                            Temp(7) = ""
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                        End If
                        M = New ListViewItem(Temp)
                        M.Tag = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ";0" & ";0" & ";"
                        MastList.Items.Add(M)
                    End If
                End If

                ObjRD.MoveNext()
            End While

        End If

        'Transaction
        qrystr = " select * ,iif(Vchamt<0 ,(select name from master1 where code=v.dracr),(select name from master1 where code=v.cracr)) as pname "
        ' Each row is one tran2 line of this account with trantype 0, with its v8 as Vchamt. dracr
        ' is the first other line (by srno) in the same voucher with a positive v8, and cracr the
        ' first with a negative v8. The outer iif picks the opposite side for display: a negative
        ' Vchamt shows dracr's name, anything else shows cracr's. A voucher with several opposite
        ' lines therefore shows only the lowest-srno one.
        qrystr = qrystr & " from (" &
            "select seriescode,vchcode,vchno,dated,vchtype,srno,mastercode1,trantype, v8 as Vchamt,"

        qrystr = qrystr & " (select top 1 t2.mastercode1 from tran2 as t2 " & _
            " where trantype in (0)  and t2.vchcode=tran2.vchcode  and t2.srno<>tran2.srno and t2.v8>0 order by t2.srno) as dracr," & _
            " (select top 1 t2.mastercode1 from tran2 as t2 " & _
            " where trantype in (0)  and t2.vchcode=tran2.vchcode  and t2.srno<>tran2.srno and t2.v8<0 order by t2.srno) as cracr" & _
            " from tran2  where  mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " And trantype = 0 "
        ' The same approval rule as the opening balance query, so the opening and the period rows
        ' count the same vouchers.
        qrystr = qrystr & " and vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) "

        ' "Credit" keeps only positive v8 lines and "Debit" only negative ones. Lines with v8 = 0
        ' can appear only in "All" mode.
        If ReportFilters(9) = "All" Then
            qrystr = qrystr & " "
        ElseIf ReportFilters(9) = "Credit" Then
            qrystr = qrystr & " and v8>0 "
        ElseIf ReportFilters(9) = "Debit" Then
            qrystr = qrystr & " and v8<0 "
        End If

        ' Both ends of the date range are inclusive. The lines before the from date are already in
        ' the opening balance through its strict less-than test.
        qrystr = qrystr & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "" & _
                " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
        ' The voucher-type exclusion is applied inside the derived table, so excluded vouchers
        ' never reach the outer select.
        qrystr = qrystr & " " & Vchcnd & ""
        ' Rows come out by date, then voucher number, which is the order they are added to the
        ' list.
        qrystr = qrystr & " ) as v order by dated,vchno "

        Mastrec = New ADODB.Recordset
        Mastrec = AppGlobals.QueryExecutor.RunSqlQueryReturn(qrystr, 1)

        ' reccnt starts at 1 and rises after each update, so with 4 records the bar reads 25, 50,
        ' 75 and 100.
        StockValuationReport.reccnt = 1
        While Not Mastrec.EOF

            ' An abort stops mid-report. Rows added so far stay in the list, the footer labels
            ' aren't computed, and the progress bar stays visible.
            If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub
            PrgressBar.Value = StockValuationReport.reccnt / Mastrec.RecordCount * 100
            StockValuationReport.reccnt = StockValuationReport.reccnt + 1

            ' Slots 0 to 8 and the running values are cleared per voucher line, so nothing carries
            ' over from the previous row or the opening row.
            Temp(0) = ""
            Temp(1) = ""
            Temp(2) = ""
            Temp(3) = ""
            Temp(4) = ""
            Temp(5) = ""
            Temp(6) = ""
            Temp(7) = ""
            Temp(8) = ""
            OpenBal = 0
            TotalOpenBal = 0
            ClosBal = 0
            TotITBal = 0
            calint = 0
            calinttotal = 0
            ClsBooksFrm = ""
            clsdays = 0

            ' Vchamt keeps its sign: negative goes to the Debit column and positive to the Credit
            ' column.
            OpenBal = Mastrec.Fields("vchamt").Value
            ' tyear receives the month and tmonth the year. HowManyDays is later called as (tyear,
            ' tmonth), so the month is passed first.
            tyear = Month(Mastrec.Fields("dated").Value)
            tmonth = Year(Mastrec.Fields("dated").Value)
            ' Days for each line run from its own voucher date to the to date inclusive, less
            ' credit or grace days. Example: a voucher 10 days before the to date gives 10 + 1 =
            ' 11, and 3 credit days leave 8. If the days removed exceed the span, the count goes
            ' negative, the interest sign flips, and the row gets no interest cell.
            ClsBooksFrm = Format(CDate(Mastrec.Fields("dated").Value), "yyyy-MM-dd")
            If ReportFilters(13) = "Y" Then
                ClosBal = DateDiff("d", ClsBooksFrm, CDate(ReportFilters(2)))
                ClosBal = ClosBal + 1 - ObjRD1.Fields("daysdr").Value
                clsdays = DateDiff("d", ClsBooksFrm, CDate(ReportFilters(2)))
                clsdays = clsdays + 1 - ObjRD1.Fields("dayscr").Value
            Else
                ClosBal = DateDiff("d", ClsBooksFrm, CDate(ReportFilters(2)))
                ClosBal = ClosBal + 1 - ReportFilters(4)
                clsdays = DateDiff("d", ClsBooksFrm, CDate(ReportFilters(2)))
                clsdays = clsdays + 1 - ReportFilters(6)
            End If

            ' "Annually" uses the same formula as the opening row.
            If ReportFilters(7) = "Annually" Then


                calint = OpenBal * ClosBal * (ReportFilters(3) / 100 / ReportFilters(8))
                calinttotal = OpenBal * clsdays * (ReportFilters(5) / 100 / ReportFilters(8))
            Else


                ' The non-annual path differs from the opening row: amount × rate / 100, divided
                ' by HowManyDays for the voucher's month, times the day count. Example: -10000 at
                ' 1% is -100; if HowManyDays returns 30 that is -3.33 a day, and over 8 days about
                ' -26.67.
                calint = OpenBal * ReportFilters(3) / 100
                calint = calint / StockValuationReport.HowManyDays(tyear, tmonth) * ClosBal
                calinttotal = OpenBal * ReportFilters(5) / 100
                calinttotal = calinttotal / StockValuationReport.HowManyDays(tyear, tmonth) * clsdays
            End If


            Temp(0) = StockValuationReport.ConvDate(CDate(ClsBooksFrm))
            ' Type is the short name for the voucher type, the voucher number is trimmed, and the
            ' account is the opposite-side name chosen by the query.
            Temp(1) = AppGlobals.MasterData.Vchtype2ShortName(Mastrec.Fields("vchtype").Value)
            Temp(2) = Trim(Mastrec.Fields("vchno").Value)
            Temp(3) = Mastrec.Fields("pname").Value
            ' Same debit/credit split and running totals as the opening row. Totals 4 and 5
            ' therefore hold the opening balance plus every period line.
            If OpenBal < 0 Then
                Temp(4) = NumberToWords.FormatAmount(OpenBal * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + (OpenBal * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                Temp(5) = ""
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
            Else
                Temp(4) = ""
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                Temp(5) = NumberToWords.FormatAmount(OpenBal, AppGlobals.InventorySettings.ItemPriceDecimal)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + OpenBal, AppGlobals.InventorySettings.ItemPriceDecimal)
            End If

            ' The interest branches match the opening row's: debit first in "All", and the same
            ' magnitude-based rounding, where Ceiling lowers and Floor raises a negative amount.
            If ReportFilters(9) = "All" Then
                If calint < 0 Then
                    Temp(6) = ClosBal
                    If ReportFilters(11) = "Not Reqd" Then
                        Temp(7) = NumberToWords.FormatAmount(calint * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (calint * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + calint
                    ElseIf ReportFilters(11) = "Automatic" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Round(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Round(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Round(calint)
                    ElseIf ReportFilters(11) = "Always Lower" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Ceiling(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Ceiling(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Ceiling(calint)
                    ElseIf ReportFilters(11) = "Always Upper" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Floor(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Floor(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Floor(calint)
                    End If
                ElseIf calinttotal > 0 Then
                    Temp(6) = clsdays
                    If ReportFilters(11) = "Not Reqd" Then
                        Temp(8) = NumberToWords.FormatAmount(calinttotal, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = 0
                        End If
                        Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + calinttotal, AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + calinttotal
                    ElseIf ReportFilters(11) = "Automatic" Then
                        Temp(8) = NumberToWords.FormatAmount(Math.Round(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = 0
                        End If
                        Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Round(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Round(calinttotal)
                    ElseIf ReportFilters(11) = "Always Upper" Then
                        Temp(8) = NumberToWords.FormatAmount(Math.Ceiling(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = 0
                        End If
                        Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Ceiling(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Ceiling(calinttotal)
                    ElseIf ReportFilters(11) = "Always Lower" Then
                        Temp(8) = NumberToWords.FormatAmount(Math.Floor(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = 0
                        End If
                        Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Floor(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Floor(calinttotal)
                    End If
                Else
                    Temp(6) = ""
                    Temp(7) = ""
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                        Throw_Total_Footer(7) = 0
                    End If
                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                    Temp(8) = ""
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                        Throw_Total_Footer(8) = 0
                    End If
                    Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If
                M = New ListViewItem(Temp)
                ' The Tag joins voucher code, series code and voucher type with semicolons, each
                ' followed by ";".
                M.Tag = Mastrec.Fields("Vchcode").Value & ";" & Mastrec.Fields("seriescode").Value & ";" & Mastrec.Fields("vchtype").Value & ";"
                MastList.Items.Add(M)
            ElseIf ReportFilters(9) = "Credit" Then
                If calinttotal > 0 Then
                    Temp(6) = clsdays
                    If ReportFilters(11) = "Not Reqd" Then
                        Temp(7) = NumberToWords.FormatAmount(calinttotal, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + calinttotal, AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + calinttotal
                    ElseIf ReportFilters(11) = "Automatic" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Round(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Round(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Round(calinttotal)
                    ElseIf ReportFilters(11) = "Always Upper" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Ceiling(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Ceiling(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Ceiling(calinttotal)
                    ElseIf ReportFilters(11) = "Always Lower" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Floor(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Floor(calinttotal), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Floor(calinttotal)
                    End If
                ElseIf calinttotal = 0 Then
                    Temp(7) = ""
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                        Throw_Total_Footer(7) = 0
                    End If
                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If
                M = New ListViewItem(Temp)
                M.Tag = Mastrec.Fields("Vchcode").Value & ";" & Mastrec.Fields("seriescode").Value & ";" & Mastrec.Fields("vchtype").Value & ";"
                MastList.Items.Add(M)
            ElseIf ReportFilters(9) = "Debit" Then
                If calint < 0 Then
                    Temp(6) = ClosBal
                    If ReportFilters(11) = "Not Reqd" Then
                        Temp(7) = NumberToWords.FormatAmount(calint * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (calint * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + calint
                    ElseIf ReportFilters(11) = "Automatic" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Round(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Round(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Round(calint)
                    ElseIf ReportFilters(11) = "Always Lower" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Ceiling(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Ceiling(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Ceiling(calint)
                    ElseIf ReportFilters(11) = "Always Upper" Then
                        Temp(7) = NumberToWords.FormatAmount(Math.Floor(calint) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Floor(calint) * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                        TotITBal = TotITBal + Math.Floor(calint)
                    End If
                ElseIf calint = 0 Then
                    Temp(6) = ""
                    Temp(7) = ""
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                        Throw_Total_Footer(7) = 0
                    End If
                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If
                M = New ListViewItem(Temp)
                M.Tag = Mastrec.Fields("Vchcode").Value & ";" & Mastrec.Fields("seriescode").Value & ";" & Mastrec.Fields("vchtype").Value & ";"
                MastList.Items.Add(M)
            End If
            Mastrec.MoveNext()

        End While
        ' After all rows, the closing balance comes from the footer strings, with blanks set to 0
        ' first. It is credit total minus debit total. Example: credits 5000 and debits 8000 give
        ' -3000.
        ClosBal = 0
        TotITBal = 0
        ClosEffecBal = 0
        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
            Throw_Total_Footer(5) = 0
        End If
        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
            Throw_Total_Footer(4) = 0
        End If
        ' In "All" mode the closing interest is credit interest total (index 8) minus debit
        ' interest total (index 7). The debit total is kept as positive amounts, so it has to be
        ' subtracted.
        If ReportFilters(9) = "All" Then
            ClosBal = CDbl(Throw_Total_Footer(5)) - CDbl(Throw_Total_Footer(4))
            Lbl_Footer1.Text = "Closing Account Bal. : " & StockValuationReport.ViewAmt(ClosBal, Label11)
            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                Throw_Total_Footer(7) = 0
            End If
            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                Throw_Total_Footer(8) = 0
            End If
            TotITBal = CDbl(Throw_Total_Footer(8)) - CDbl(Throw_Total_Footer(7))
            Lbl_Footer2.Text = "Closing Interest Bal. : " & StockValuationReport.ViewAmt(TotITBal, Label11)
        ElseIf ReportFilters(9) = "Credit" Then
            ClosBal = CDbl(Throw_Total_Footer(5)) - CDbl(Throw_Total_Footer(4))
            Lbl_Footer1.Text = "Closing Account Bal. : " & StockValuationReport.ViewAmt(ClosBal, Label11)
            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                Throw_Total_Footer(7) = 0
            End If
            ' In "Credit" mode index 7 already holds positive credit interest and is taken as it
            ' is, through late-bound conversion of the string.
            TotITBal = Throw_Total_Footer(7)
            Lbl_Footer2.Text = "Closing Interest Bal. : " & StockValuationReport.ViewAmt(TotITBal, Label11)
        ElseIf ReportFilters(9) = "Debit" Then
            ClosBal = CDbl(Throw_Total_Footer(5)) - CDbl(Throw_Total_Footer(4))
            Lbl_Footer1.Text = "Closing Account Bal. : " & StockValuationReport.ViewAmt(ClosBal, Label11)
            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                Throw_Total_Footer(7) = 0
            End If
            ' In "Debit" mode index 7 holds debit interest as positive amounts, so it is negated
            ' to match the sign of the debit balance.
            TotITBal = CDbl(Throw_Total_Footer(7)) * -1
            Lbl_Footer2.Text = "Closing Interest Bal. : " & StockValuationReport.ViewAmt(TotITBal, Label11)
        End If
        ' Effective balance = closing balance + closing interest. Example: -3000 with debit
        ' interest 82 gives -3000 + (-82) = -3082.
        ClosEffecBal = ClosBal + TotITBal
        Lbl_Footer3.Text = "Effective Bal. : " & StockValuationReport.ViewAmt(ClosEffecBal, Label11)
        ' AvgTotal runs after the footer labels are written, so the labels use the sums built in
        ' this method. The array reference is replaced by whatever AvgTotal returns.
        Throw_Total_Footer = StockValuationReport.AvgTotal(MastList, Throw_Total_Footer)

        ' The same flags the early-exit path sets. Since ReportReload is now True, the next call
        ' with the refresh box ticked returns without rebuilding the report.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
