' Builds an entry-basis interest ledger for one account in a ListView. It sets up columns and
' header labels from ReportFilters, then adds an opening-balance row, then one row per voucher
' line in the date range, then writes closing balances to the footer labels. Each amount earns
' simple interest from its date to the report's end date, less grace days, at separate debit and
' credit rates. Running totals for the amount and interest columns are held as numeric strings in
' Throw_Total_Footer, and the footer step reads them back. The ReportReload flag and
' ReportOptions.reportAbort decide whether a call rebuilds the report or only raises the stop
' flags.
Imports ADODB

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the account name, 1 and 2 are the from and to
    ''' dates, 3 and 4 are the debit rate and debit grace days, and 5 and 6 are the credit rate and
    ''' credit grace days. Index 7 is the period ('Annually', anything else counts as monthly), 8 is
    ''' the divisor of the yearly formula, 9 is the side ('All', 'Credit' or 'Debit') and 11 is the
    ''' rounding mode. Throw_Total_Footer needs at least nine slots. With any other side value, no
    ''' interest column and no row are added.
    ''' </summary>
    Public Sub loadInterestLedgerEntry_OLD(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' DtmStr is the start of the current interest span as a yyyy-MM-dd string. DTF and DTM are
        ' that span's day counts after the debit and the credit grace days.
        Dim DtmStr, strSQL As String
        Dim DTM, DTF As Double
        Dim dgstitem As Double
        Dim opnbal As Double
        Dim results As String()
        Dim lstTmp As ListViewItem
        Dim Rst_Report As Recordset

        Dim vchamt As Double

        ' Month and year of the current voucher's date. The monthly formula divides by the number
        ' of days in that month.
        Dim InterestCapMonth As Integer
        Dim InterestCapYear As Integer

        ' Interest on the current amount, signed like the amount. The debit figure is shown only
        ' when negative and the credit figure only when positive.
        Dim InterestDrAmt1 As Double
        Dim InterestCrAmt1 As Double

        ' With RefreshReport checked and ReportReload already set by an earlier build, nothing is
        ' rebuilt. The call only raises both ReportOptions flags and hides the progress bar, and
        ' DoEvents lets the form repaint before returning.
        If RefreshReport.Checked And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building, so the next call with RefreshReport checked takes the stop path
            ' above.
            ReportReload = True
            LableHading.Text = "Interest Ledger (Entry Basis)"
            ' Both items and columns are cleared, because the column set depends on
            ' ReportFilters(9) and would pile up on a reload.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            'Changes for Print for Days
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            'Changes for Print for Days
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Days", 60, HorizontalAlignment.Left)
            ' 'All' adds two interest columns, so a row has nine cells (0–8) and credit interest
            ' goes in cell 8. 'Credit' and 'Debit' add one, so cell 7 is the only interest cell,
            ' which is why the one-sided branches below write results(7) for either side.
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
            StockValuationReport.ListColSetting("InterestLedgerEntry", MastList)

            ' Eleven slots (0–10) shared by every row. The voucher loop blanks slots 0–8 before
            ' each row, while the opening row starts from the freshly sized array.
            ReDim results(10)

            Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
            ' Date2Roman is used when the company date type matches DateFormatTag, otherwise dates
            ' print as dd-MM-yyyy. The same test picks the format of each row's date below.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header3.Text = "From : " & StockValuationReport.Date2Roman(ReportFilters(1)) & " To : " & StockValuationReport.Date2Roman(ReportFilters(2))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            ' 'All' shows both rates and both grace values. The one-sided modes show only their
            ' own pair, and write the grace line only when it is nonzero, so Lbl_Header5 otherwise
            ' keeps what ResetReportLabels left in it.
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

            ' Builds the NOT IN list of voucher types left out of the voucher query. It opens the
            ' parenthesis and lists fixed types, including a literal 36. The closing parenthesis
            ' is added only after the inventory types are decided, so any further type must be
            ' appended before that step.
            Dim StrVchtype As String = " and Vchtype not in (" & vchtype.Osn & "," & vchtype.Ctr & "," & vchtype.WagesProcessing & "," & vchtype.WagesReceipt & "," & vchtype.WagesPayment & ",36 "
            'Removing inventory challan entries from account report based on setting
            If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                    StrVchtype = StrVchtype & "," & vchtype.MaterialIssue
                End If
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                    StrVchtype = StrVchtype & "," & vchtype.MaterialReceipt
                End If
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                    StrVchtype = StrVchtype & "," & vchtype.StockTransfer
                End If
            Else
                StrVchtype = StrVchtype & "," & vchtype.MaterialIssue & "," & vchtype.MaterialReceipt & "," & vchtype.StockTransfer
            End If
            StrVchtype = StrVchtype & " ) "
            ' Every working value starts at zero. opnbal stays 0 if the opening sum comes back
            ' NULL, and that suppresses the opening row.
            DtmStr = ""
            vchamt = 0
            dgstitem = 0
            DTF = 0
            DTM = 0
            InterestDrAmt1 = 0
            InterestCrAmt1 = 0
            opnbal = 0
            InterestCapMonth = 0
            InterestCapYear = 0
            'Opening
            strSQL = " select sum(bal) as opnBal from ("
            ' The account code is looked up from its name with MasterName2Code each time it is
            ' needed, here and in the Tags and voucher query below.
            strSQL = strSQL & " select v12 as bal from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            strSQL = strSQL & " union all select sum(v3) as bal from tran2 as t2 "
            strSQL = strSQL & " where t2.mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and  t2.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and t2.vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) ) as v "
            Rst_Report = New ADODB.Recordset()
            Rst_Report = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSQL, 1)
            ' The loop body runs once, for the single summed row.
            If Rst_Report.RecordCount > 0 Then
                Do While Not (Rst_Report.EOF)
                    ' Opening interest is counted from the books-start date
                    ' (Comp_BooksFrom_Roman), not from the report's from date, through the to date
                    ' inclusive. For a books start 100 days before the to date and 5 debit grace
                    ' days: DTF = 100 + 1 - 5 = 96.
                    DtmStr = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "yyyy-MM-dd")  'SET TO DEFAULT SOLJAMA DATE
                    'First day diff
                    DTF = DateDiff("d", DtmStr, CDate(ReportFilters(2)))
                    DTF = DTF + 1 - ReportFilters(4)
                    'End First Day Diff
                    'second Day difference
                    DTM = DateDiff("d", DtmStr, CDate(ReportFilters(2)))
                    DTM = DTM + 1 - ReportFilters(6)
                    'End Second Day difference

                    If Not IsDBNull(Rst_Report.Fields("opnBal").Value) Then
                        opnbal = Rst_Report.Fields("opnBal").Value
                    End If

                    ' Yearly: amount × days × rate% / ReportFilters(8). Otherwise the rate is
                    ' treated as monthly and multiplied by 12 before the same division. Example:
                    ' opnbal -10000, DTF 96, rate 12, divisor 365 gives -10000 × 96 × 0.12 / 365 ≈
                    ' -315.62. A monthly rate of 1 gives the same figure.
                    If ReportFilters(7) = "Annually" Then
                        InterestDrAmt1 = opnbal * DTF * ((ReportFilters(3) / 100) / ReportFilters(8))
                        InterestCrAmt1 = opnbal * DTM * ((ReportFilters(5) / 100) / ReportFilters(8))
                    Else  'monthly
                        InterestDrAmt1 = opnbal * DTF * (((ReportFilters(3) * 12) / 100) / ReportFilters(8))
                        InterestCrAmt1 = opnbal * DTM * (((ReportFilters(5) * 12) / 100) / ReportFilters(8))
                    End If

                    ' A zero opening balance adds no row and leaves every total slot untouched.
                    If opnbal <> 0 Then
                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            results(0) = StockValuationReport.Date2Roman(DtmStr)
                        Else
                            results(0) = Format(CDate(DtmStr), "dd-MM-yyyy")
                        End If
                        results(1) = "Opng"
                        results(2) = ""
                        results(3) = "Opening Bal."
                        ' A negative balance is a debit: it is shown positive in the Debit cell
                        ' and added to total slot 4. Any other balance goes to the Credit cell and
                        ' slot 5. The untouched slot still has 0 added, so it too ends up
                        ' reformatted to two decimals.
                        If opnbal < 0 Then
                            results(4) = NumberToWords.FormatAmount(opnbal * -1, 2)
                            ' Total slots are strings. A blank slot is set to 0 first so that the
                            ' implicit numeric addition on the next line has a number to start
                            ' from. The sum is then stored back as a two-decimal formatted amount.
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + (opnbal * -1), 2)
                            results(5) = ""
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + 0, 2)
                        Else
                            results(4) = ""
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + 0, 2)
                            results(5) = NumberToWords.FormatAmount(opnbal, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + (opnbal), 2)
                        End If

                        ' In 'All' the side is chosen by the sign of the computed interest, not of
                        ' the amount. Negative debit interest fills cell 7 with a 'Dr' day count.
                        ' Otherwise, positive credit interest fills cell 8 with a 'Cr' day count.
                        ' A grace larger than the span makes the day count negative and flips the
                        ' sign.
                        If ReportFilters(9) = "All" Then
                            If InterestDrAmt1 < 0 Then
                                results(6) = DTF & " Dr"
                                'Changes for Print for Days
                                If ReportFilters(11) = "Not Reqd" Then
                                    results(7) = NumberToWords.FormatAmount(InterestDrAmt1 * -1, AppGlobals.InventorySettings.ItemPriceDecimal) '"Interest Debit" column
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (InterestDrAmt1 * -1), 2)
                                    ' dgstitem adds the signed interest after rounding. For debits
                                    ' that is the value before negation, so it moves the opposite
                                    ' way to the displayed figure.
                                    dgstitem = dgstitem + (InterestDrAmt1)
                                ElseIf ReportFilters(11) = "Automatic" Then
                                    results(7) = NumberToWords.FormatAmount(Math.Round(InterestDrAmt1) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Round(InterestDrAmt1) * -1), 2)
                                    dgstitem = dgstitem + (Math.Round(InterestDrAmt1))
                                ElseIf ReportFilters(11) = "Always Lower" Then
                                    results(7) = NumberToWords.FormatAmount((Math.Ceiling(InterestDrAmt1)) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount((Throw_Total_Footer(7) + ((Math.Ceiling(InterestDrAmt1)) * -1)), 2)
                                    dgstitem = dgstitem + (Math.Ceiling(InterestDrAmt1))
                                ElseIf ReportFilters(11) = "Always Upper" Then
                                    results(7) = NumberToWords.FormatAmount(Math.Floor(InterestDrAmt1) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Floor(InterestDrAmt1) * -1), 2)
                                    dgstitem = dgstitem + (Math.Floor(InterestDrAmt1))
                                End If
                            ElseIf InterestCrAmt1 > 0 Then
                                results(6) = DTM & " Cr"
                                If ReportFilters(11) = "Not Reqd" Then
                                    results(8) = NumberToWords.FormatAmount((InterestCrAmt1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                        Throw_Total_Footer(8) = 0
                                    End If
                                    Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + (InterestCrAmt1), 2)
                                    dgstitem = dgstitem + (InterestCrAmt1)
                                ElseIf ReportFilters(11) = "Automatic" Then
                                    results(8) = NumberToWords.FormatAmount(Math.Round(InterestCrAmt1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                        Throw_Total_Footer(8) = 0
                                    End If
                                    Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Round(InterestCrAmt1), 2)
                                    dgstitem = dgstitem + (Math.Round(InterestCrAmt1))
                                ElseIf ReportFilters(11) = "Always Upper" Then
                                    results(8) = NumberToWords.FormatAmount((Math.Ceiling(InterestCrAmt1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                        Throw_Total_Footer(8) = 0
                                    End If
                                    Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Ceiling(InterestCrAmt1), 2)
                                    dgstitem = dgstitem + (Math.Ceiling(InterestCrAmt1))
                                ElseIf ReportFilters(11) = "Always Lower" Then
                                    results(8) = NumberToWords.FormatAmount((Math.Floor(InterestCrAmt1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                        Throw_Total_Footer(8) = 0
                                    End If
                                    Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Floor(InterestCrAmt1), 2)
                                    dgstitem = dgstitem + (Math.Floor(InterestCrAmt1))
                                End If
                            Else
                                results(6) = ""
                                results(7) = ""
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, 2)
                                results(8) = ""
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + 0, 2)
                            End If
                            ' The opening row's Tag is the account code followed by ';0;0;'. It
                            ' has the same code;series;type; shape as the voucher rows' Tags
                            ' below, with zeros where no voucher exists.
                            lstTmp = New Windows.Forms.ListViewItem(results)
                            lstTmp.Tag = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ";0" & ";0" & ";"
                            MastList.Items.Add(lstTmp)
                        ElseIf ReportFilters(9) = "Credit" Then
                            If InterestCrAmt1 > 0 Then
                                results(6) = DTM
                                If ReportFilters(11) = "Not Reqd" Then
                                    results(7) = NumberToWords.FormatAmount((InterestCrAmt1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + InterestCrAmt1, 2)
                                    dgstitem = dgstitem + (InterestCrAmt1)
                                ElseIf ReportFilters(11) = "Automatic" Then
                                    ' In 'Credit' mode the 'Automatic' cell is formatted with two
                                    ' decimals, while the other rounding modes use
                                    ' ItemPriceDecimal.
                                    results(7) = NumberToWords.FormatAmount(Math.Round(InterestCrAmt1), 2)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Round(InterestCrAmt1), 2)
                                    dgstitem = dgstitem + (Math.Round(InterestCrAmt1))
                                ElseIf ReportFilters(11) = "Always Upper" Then
                                    results(7) = NumberToWords.FormatAmount((Math.Ceiling(InterestCrAmt1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Ceiling(InterestCrAmt1), 2)
                                    dgstitem = dgstitem + (Math.Ceiling(InterestCrAmt1))
                                ElseIf ReportFilters(11) = "Always Lower" Then
                                    results(7) = NumberToWords.FormatAmount((Math.Floor(InterestCrAmt1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Floor(InterestCrAmt1), 2)
                                    dgstitem = dgstitem + (Math.Floor(InterestCrAmt1))
                                End If
                            ElseIf InterestCrAmt1 = 0 Then
                                results(7) = ""
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, 2)
                            End If
                            lstTmp = New Windows.Forms.ListViewItem(results)
                            lstTmp.Tag = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ";0" & ";0" & ";"
                            MastList.Items.Add(lstTmp)
                        ElseIf ReportFilters(9) = "Debit" Then
                            ' Same debit rounding rules as in 'All'. The total goes to slot 7,
                            ' which is the only interest column in this mode.
                            If InterestDrAmt1 < 0 Then
                                results(6) = DTF
                                'Changes for Print for Days
                                If ReportFilters(11) = "Not Reqd" Then
                                    results(7) = NumberToWords.FormatAmount(InterestDrAmt1 * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (InterestDrAmt1 * -1), 2)
                                    dgstitem = dgstitem + (InterestDrAmt1)
                                ElseIf ReportFilters(11) = "Automatic" Then
                                    results(7) = NumberToWords.FormatAmount(Math.Round(InterestDrAmt1) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Round(InterestDrAmt1) * -1), 2)
                                    dgstitem = dgstitem + (Math.Round(InterestDrAmt1))
                                ElseIf ReportFilters(11) = "Always Lower" Then
                                    results(7) = NumberToWords.FormatAmount((Math.Ceiling(InterestDrAmt1)) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount((Throw_Total_Footer(7) + ((Math.Ceiling(InterestDrAmt1)) * -1)), 2)
                                    dgstitem = dgstitem + (Math.Ceiling(InterestDrAmt1))
                                ElseIf ReportFilters(11) = "Always Upper" Then
                                    results(7) = NumberToWords.FormatAmount(Math.Floor(InterestDrAmt1) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                        Throw_Total_Footer(7) = 0
                                    End If
                                    Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Floor(InterestDrAmt1) * -1), 2)
                                    dgstitem = dgstitem + (Math.Floor(InterestDrAmt1))
                                End If
                            ElseIf InterestDrAmt1 = 0 Then
                                results(7) = ""
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, 2)
                            End If
                            lstTmp = New Windows.Forms.ListViewItem(results)
                            lstTmp.Tag = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ";0" & ";0" & ";"
                            MastList.Items.Add(lstTmp)
                        End If


                    End If
                    Rst_Report.MoveNext()
                Loop
            End If
            ' Closed before Rst_Report is reassigned to the voucher query.
            Rst_Report.Close()
            'closing
            strSQL = " select * ,iif(Vchamt<0 ,(select name from master1 where code=v.dracr),(select name from master1 where code=v.cracr)) as pname "
            strSQL = strSQL & " from (select seriescode,vchcode,vchno,dated,vchtype,srno,mastercode1,trantype, v8 as Vchamt,"
            strSQL = strSQL & " (select top 1 t2.mastercode1 from tran2 as t2  where trantype in (0)  and t2.vchcode=tran2.vchcode  and t2.srno<>tran2.srno and t2.v8>0 order by t2.srno) as dracr,"
            strSQL = strSQL & " (select top 1 t2.mastercode1 from tran2 as t2  where trantype in (0)  and t2.vchcode=tran2.vchcode  and t2.srno<>tran2.srno and t2.v8<0 order by t2.srno) as cracr"
            strSQL = strSQL & " from tran2  where  mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " And trantype = 0 "
            ' Same approval filter as the opening query, so only vouchers counted in the opening
            ' balance's rule appear here.
            strSQL = strSQL & " and vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) "

            ' 'Credit' keeps only v8 > 0 lines and 'Debit' only v8 < 0 lines, so a one-sided
            ' report never lists the other side's vouchers. 'All' adds no condition.
            If ReportFilters(9) = "All" Then
                strSQL = strSQL & " "
            ElseIf ReportFilters(9) = "Credit" Then
                strSQL = strSQL & " and v8>0 "
            ElseIf ReportFilters(9) = "Debit" Then
                strSQL = strSQL & " and v8<0 "
            End If

            ' Both ends are inclusive, matching the +1 in each day count. Rows are ordered by
            ' date, then voucher number, so the list reads in date order.
            strSQL = strSQL & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            strSQL = strSQL & " " & StrVchtype & " ) as v order by dated,vchno "
            Rst_Report = New ADODB.Recordset()
            Rst_Report = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSQL, 1)
            ' ProgressCounter is not a local, so it is reset here before the rows are counted.
            ProgressCounter = 1
            Do While Not (Rst_Report.EOF = True)
                ' Checked before every row. If reportAbort is already True when the loop starts,
                ' the method closes the recordset and exits at the first row. The headers and
                ' opening row are then in place, but no voucher rows or footers.
                If StockValuationReport.ReportOptions.reportAbort = True Then
                    Rst_Report.Close()
                    Exit Sub
                End If
                ' Share of rows done, from a 1-based counter: with 4 rows the bar steps 25, 50,
                ' 75, 100.
                PrgressBar.Value = (ProgressCounter / Rst_Report.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                ' Every cell and working value is blanked so nothing from the previous voucher
                ' leaks into this row's cells or interest.
                results(0) = ""
                results(1) = ""
                results(2) = ""
                results(3) = ""
                results(4) = ""
                results(5) = ""
                results(6) = ""
                results(7) = ""
                results(8) = ""
                vchamt = 0
                dgstitem = 0

                DTF = 0
                DTM = 0
                InterestDrAmt1 = 0
                InterestCrAmt1 = 0
                opnbal = 0
                DtmStr = ""

                vchamt = Rst_Report.Fields("vchamt").Value

                InterestCapMonth = Month(Rst_Report.Fields("dated").Value)
                InterestCapYear = Year(Rst_Report.Fields("dated").Value)

                ' A voucher's interest runs from its own date to the to date inclusive, less
                ' grace. For a voucher 30 days before the to date with debit grace 5: DTF = 30 + 1
                ' - 5 = 26. With grace 40, DTF would be -9 and the interest's sign would flip.
                DtmStr = Format(CDate(Rst_Report.Fields("dated").Value), "yyyy-MM-dd")
                DTF = DateDiff("d", DtmStr, CDate(ReportFilters(2)))
                DTF = DTF + 1 - ReportFilters(4)
                'Changes for Print for Days

                'This is for second Day diff
                DTM = DateDiff("d", DtmStr, CDate(ReportFilters(2)))
                DTM = DTM + 1 - ReportFilters(6)
                ' The yearly formula matches the opening row: -10000 × 26 × 0.12 / 365 ≈ -85.48.
                ' The monthly formula differs from the opening row's. Amount × rate% is spread
                ' over the days of the voucher's own month, then multiplied by the day count.
                ' Example: -10000 at 1% in a 30-day month with DTF 26 gives -100 / 30 × 26 ≈
                ' -86.67.
                If ReportFilters(7) = "Annually" Then
                    InterestDrAmt1 = vchamt * DTF * ((ReportFilters(3) / 100) / ReportFilters(8))
                    InterestCrAmt1 = vchamt * DTM * ((ReportFilters(5) / 100) / ReportFilters(8))
                Else 'Monthly
                    InterestDrAmt1 = vchamt * ReportFilters(3) / 100
                    InterestDrAmt1 = InterestDrAmt1 / StockValuationReport.DaysInMonth(InterestCapMonth, InterestCapYear) * DTF
                    InterestCrAmt1 = vchamt * ReportFilters(5) / 100
                    InterestCrAmt1 = InterestCrAmt1 / StockValuationReport.DaysInMonth(InterestCapMonth, InterestCapYear) * DTM
                End If

                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                    results(0) = StockValuationReport.Date2Roman(DtmStr)
                Else
                    results(0) = Format(CDate(DtmStr), "dd-MM-yyyy")
                End If
                ' Vchtype2ShortName turns the voucher type code into the Type cell's text. The
                ' voucher number is trimmed of padding.
                results(1) = AppGlobals.MasterData.Vchtype2ShortName(Rst_Report.Fields("vchtype").Value)
                results(2) = Trim(Rst_Report.Fields("vchno").Value)
                ' The counter account found by the query's pname lookup goes in the Account cell.
                results(3) = Rst_Report.Fields("pname").Value
                ' Same Debit/Credit split and slot-4/slot-5 totals as the opening row, applied to
                ' each voucher amount.
                If vchamt < 0 Then
                    results(4) = NumberToWords.FormatAmount(vchamt * -1, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + (vchamt * -1), 2)
                    results(5) = ""
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                        Throw_Total_Footer(5) = 0
                    End If
                    Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + 0, 2)
                Else
                    results(4) = ""
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + 0, 2)
                    results(5) = NumberToWords.FormatAmount(vchamt, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                        Throw_Total_Footer(5) = 0
                    End If
                    Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + (vchamt), 2)
                End If

                ' Per-voucher interest follows the same side choice, rounding modes and total
                ' slots as the opening row above.
                If ReportFilters(9) = "All" Then
                    If InterestDrAmt1 < 0 Then
                        results(6) = DTF & " Dr"
                        'Changes for Print for Days
                        If ReportFilters(11) = "Not Reqd" Then
                            results(7) = NumberToWords.FormatAmount(InterestDrAmt1 * -1, AppGlobals.InventorySettings.ItemPriceDecimal) '"Interest Debit" column
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (InterestDrAmt1 * -1), 2)
                            dgstitem = dgstitem + (InterestDrAmt1)
                        ElseIf ReportFilters(11) = "Automatic" Then
                            results(7) = NumberToWords.FormatAmount(Math.Round(InterestDrAmt1) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Round(InterestDrAmt1) * -1), 2)
                            dgstitem = dgstitem + (Math.Round(InterestDrAmt1))
                        ElseIf ReportFilters(11) = "Always Lower" Then
                            results(7) = NumberToWords.FormatAmount((Math.Ceiling(InterestDrAmt1)) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount((Throw_Total_Footer(7) + ((Math.Ceiling(InterestDrAmt1)) * -1)), 2)
                            dgstitem = dgstitem + (Math.Ceiling(InterestDrAmt1))
                        ElseIf ReportFilters(11) = "Always Upper" Then
                            results(7) = NumberToWords.FormatAmount(Math.Floor(InterestDrAmt1) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Floor(InterestDrAmt1) * -1), 2)
                            dgstitem = dgstitem + (Math.Floor(InterestDrAmt1))
                        End If
                    ElseIf InterestCrAmt1 > 0 Then
                        results(6) = DTM & " Cr"
                        If ReportFilters(11) = "Not Reqd" Then
                            results(8) = NumberToWords.FormatAmount((InterestCrAmt1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + (InterestCrAmt1), 2)
                            dgstitem = dgstitem + (InterestCrAmt1)
                        ElseIf ReportFilters(11) = "Automatic" Then
                            results(8) = NumberToWords.FormatAmount(Math.Round(InterestCrAmt1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Round(InterestCrAmt1), 2)
                            dgstitem = dgstitem + (Math.Round(InterestCrAmt1))
                        ElseIf ReportFilters(11) = "Always Upper" Then
                            results(8) = NumberToWords.FormatAmount((Math.Ceiling(InterestCrAmt1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Ceiling(InterestCrAmt1), 2)
                            dgstitem = dgstitem + (Math.Ceiling(InterestCrAmt1))
                        ElseIf ReportFilters(11) = "Always Lower" Then
                            results(8) = NumberToWords.FormatAmount((Math.Floor(InterestCrAmt1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + Math.Floor(InterestCrAmt1), 2)
                            dgstitem = dgstitem + (Math.Floor(InterestCrAmt1))
                        End If
                    Else
                        results(6) = ""
                        results(7) = ""
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, 2)
                        results(8) = ""
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = 0
                        End If
                        Throw_Total_Footer(8) = NumberToWords.FormatAmount(Throw_Total_Footer(8) + 0, 2)
                    End If
                    ' The Tag holds vchcode;seriescode;vchtype; so the row can be traced back to
                    ' its voucher.
                    lstTmp = New Windows.Forms.ListViewItem(results)
                    lstTmp.Tag = Rst_Report.Fields("Vchcode").Value & ";" & Rst_Report.Fields("seriescode").Value & ";" & Rst_Report.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lstTmp)
                ElseIf ReportFilters(9) = "Credit" Then
                    ' When the credit span is negative, the interest can be negative here. The row
                    ' is still added with blank day and interest cells, because they were cleared
                    ' at the top of the loop.
                    If InterestCrAmt1 > 0 Then
                        results(6) = DTM
                        If ReportFilters(11) = "Not Reqd" Then
                            results(7) = NumberToWords.FormatAmount((InterestCrAmt1), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + InterestCrAmt1, 2)
                            dgstitem = dgstitem + (InterestCrAmt1)
                        ElseIf ReportFilters(11) = "Automatic" Then
                            results(7) = NumberToWords.FormatAmount(Math.Round(InterestCrAmt1), 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Round(InterestCrAmt1), 2)
                            dgstitem = dgstitem + (Math.Round(InterestCrAmt1))
                        ElseIf ReportFilters(11) = "Always Upper" Then
                            results(7) = NumberToWords.FormatAmount((Math.Ceiling(InterestCrAmt1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Ceiling(InterestCrAmt1), 2)
                            dgstitem = dgstitem + (Math.Ceiling(InterestCrAmt1))
                        ElseIf ReportFilters(11) = "Always Lower" Then
                            results(7) = NumberToWords.FormatAmount((Math.Floor(InterestCrAmt1)), AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + Math.Floor(InterestCrAmt1), 2)
                            dgstitem = dgstitem + (Math.Floor(InterestCrAmt1))
                        End If
                    ElseIf InterestCrAmt1 = 0 Then
                        results(7) = ""
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, 2)
                    End If
                    lstTmp = New Windows.Forms.ListViewItem(results)
                    lstTmp.Tag = Rst_Report.Fields("Vchcode").Value & ";" & Rst_Report.Fields("seriescode").Value & ";" & Rst_Report.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lstTmp)
                ElseIf ReportFilters(9) = "Debit" Then
                    ' Negative debit interest is negated for display. Ceiling gives the smaller
                    ' magnitude for 'Always Lower' and Floor the larger for 'Always Upper'.
                    If InterestDrAmt1 < 0 Then
                        results(6) = DTF
                        'Changes for Print for Days
                        If ReportFilters(11) = "Not Reqd" Then
                            results(7) = NumberToWords.FormatAmount(InterestDrAmt1 * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (InterestDrAmt1 * -1), 2)
                            dgstitem = dgstitem + (InterestDrAmt1)
                        ElseIf ReportFilters(11) = "Automatic" Then
                            results(7) = NumberToWords.FormatAmount(Math.Round(InterestDrAmt1) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Round(InterestDrAmt1) * -1), 2)
                            dgstitem = dgstitem + (Math.Round(InterestDrAmt1))
                        ElseIf ReportFilters(11) = "Always Lower" Then
                            results(7) = NumberToWords.FormatAmount((Math.Ceiling(InterestDrAmt1)) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount((Throw_Total_Footer(7) + ((Math.Ceiling(InterestDrAmt1)) * -1)), 2)
                            dgstitem = dgstitem + (Math.Ceiling(InterestDrAmt1))
                        ElseIf ReportFilters(11) = "Always Upper" Then
                            results(7) = NumberToWords.FormatAmount(Math.Floor(InterestDrAmt1) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + (Math.Floor(InterestDrAmt1) * -1), 2)
                            dgstitem = dgstitem + (Math.Floor(InterestDrAmt1))
                        End If
                    ElseIf InterestDrAmt1 = 0 Then
                        results(6) = ""
                        results(7) = ""
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + 0, 2)
                    End If
                    lstTmp = New Windows.Forms.ListViewItem(results)
                    lstTmp.Tag = Rst_Report.Fields("Vchcode").Value & ";" & Rst_Report.Fields("seriescode").Value & ";" & Rst_Report.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lstTmp)
                End If
                Rst_Report.MoveNext()


            Loop
            ' Closed after a full pass. The abort path closes it on its own before leaving.
            Rst_Report.Close()
            Dim Credit, Debit, EffectiveBal As Double
            Debit = 0
            Credit = 0
            EffectiveBal = 0
            ' Blank slots default to 0 so the subtractions below work even when no row touched
            ' them.
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                Throw_Total_Footer(5) = 0
            End If
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                Throw_Total_Footer(4) = 0
            End If
            ' Debit here holds the closing account balance, credits minus debits: slot 5 = 10000
            ' and slot 4 = 15000 give -5000. In 'All', Credit is interest credit minus interest
            ' debit (slot 8 - slot 7). With 0 and 85 that gives -85.
            If ReportFilters(9) = "All" Then
                Debit = Throw_Total_Footer(5) - Throw_Total_Footer(4)
                Lbl_Footer1.Text = "Closing Account Bal. : " & StockValuationReport.DisplayAmountinWord(Debit, Label11)
                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                    Throw_Total_Footer(7) = 0
                End If
                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                    Throw_Total_Footer(8) = 0
                End If
                Credit = Throw_Total_Footer(8) - Throw_Total_Footer(7)
                Lbl_Footer2.Text = "Closing Interest Bal. : " & StockValuationReport.DisplayAmountinWord(Credit, Label11)
            ElseIf ReportFilters(9) = "Credit" Then
                Debit = Throw_Total_Footer(5) - Throw_Total_Footer(4)
                Lbl_Footer1.Text = "Closing Account Bal. : " & StockValuationReport.DisplayAmountinWord(Debit, Label11)
                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                    Throw_Total_Footer(7) = 0
                End If
                Credit = Throw_Total_Footer(7)
                Lbl_Footer2.Text = "Closing Interest Bal. : " & StockValuationReport.DisplayAmountinWord(Credit, Label11)
            ElseIf ReportFilters(9) = "Debit" Then
                Debit = Throw_Total_Footer(5) - Throw_Total_Footer(4)
                Lbl_Footer1.Text = "Closing Account Bal. : " & StockValuationReport.DisplayAmountinWord(Debit, Label11)
                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                    Throw_Total_Footer(7) = 0
                End If
                ' Debit interest was totalled as a positive figure, so it is negated here: 85 of
                ' debit interest becomes -85.
                Credit = (Throw_Total_Footer(7) * -1)
                Lbl_Footer2.Text = "Closing Interest Bal. : " & StockValuationReport.DisplayAmountinWord(Credit, Label11)
            End If
            ' The effective balance is the sum of the two: -5000 account balance and -85 interest
            ' give -5085.
            EffectiveBal = Debit + Credit
            Lbl_Footer3.Text = "Effective Bal. : " & StockValuationReport.DisplayAmountinWord(EffectiveBal, Label11)

            ' A normal run ends by raising the same flags as the stop path. reportAbort must be
            ' cleared before a later build, or that build's voucher loop ends at its first row.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
