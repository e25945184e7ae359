' Builds a multi-currency ledger report for one account in a ListView and its header and footer
' labels. The first call builds the report; a later call made while RefreshReport is checked and
' ReportReload is still True only raises the abort flags. A build runs in this order: set the
' columns for the chosen display mode, read the opening balances with one aggregate query, then
' read the account's voucher lines in the date range. Each line updates running base and alternate
' currency balances and adds a row, plus optional narration rows. ReportOptions.reportAbort,
' ProgressCounter and the caller's ReportReload flag carry state between calls.
Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 account name, 1 currency scope ("ALL" or a single
    ''' currency), 2 currency name, 3 display mode ("Base Currency", "Alt. Currency" or "Both
    ''' Currency"), 4 and 5 the from and to dates, 6 "Y" to add narration columns and rows.
    ''' </summary>
    Public Sub LoadMutliCurrencyLedger(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                                              ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                                              ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)


        ' This branch builds nothing. It raises the abort flags, which the row loop below checks
        ' before each row, and hides the progress bar.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Set before the build starts, so the next call with RefreshReport checked takes the
            ' abort branch above instead of starting a second build.
            ReportReload = True

            LableHading.Text = "Mutli Currency Ledger"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The list and footer are cleared first so rows and totals from a previous run never
            ' mix with this one.
            Call ResetReportFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                                Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim BranchSelection As String = ""

            ' For "ONE" and "GROUP", the selected branch name goes through BracQuo with the flag
            ' False or True. The result becomes a seriescode filter on the row query only; the
            ' opening-balance query does not use it.
            If ReportOptions.ReportBranchName <> "ALL" Then
                If ReportOptions.ReportBranchGroup = "ONE" Then
                    BranchSelection = BranchSelection & " and seriescode in (" & BracQuo(ReportOptions.ReportBranchName, False) & " ) "
                ElseIf ReportOptions.ReportBranchGroup = "GROUP" Then
                    BranchSelection = BranchSelection & " and seriescode in (" & BracQuo(ReportOptions.ReportBranchName, True) & " ) "
                End If
            End If


            ' The column layout here has to match the order in which the row loop fills SalesArray
            ' through icnt. A column added or moved in one place needs the same change in the
            ' other.
            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 240, HorizontalAlignment.Left)

            ' Base mode adds 3 amount columns. Alt mode adds 3 for one currency, or 4 with a
            ' leading Currency column for all currencies. Both mode adds the alternate set
            ' followed by the base set.
            If ReportFilters(3) = "Base Currency" Then
                MastList.Columns.Add("Debit Amt(" & DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Credit Amt(" & DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Balance(" & DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)

            ElseIf ReportFilters(3) = "Alt. Currency" Then
                If ReportFilters(1) <> "ALL" Then
                    MastList.Columns.Add("Debit Amt (" & ReportFilters(2) & ")", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Credit Amt (" & ReportFilters(2) & ")", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Balance (" & ReportFilters(2) & ")", 120, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Currency", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Debit Amt", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Credit Amt", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Balance", 120, HorizontalAlignment.Right)
                End If

            ElseIf ReportFilters(3) = "Both Currency" Then
                If ReportFilters(1) <> "ALL" Then
                    MastList.Columns.Add("Debit Amt (" & ReportFilters(2) & ")", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Credit Amt (" & ReportFilters(2) & ")", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Balance (" & ReportFilters(2) & ")", 120, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Currency", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Debit Amt", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Credit Amt", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Balance", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Debit Amt(" & DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Credit Amt(" & DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Balance(" & DefaultInfoSettings.CurrencySymbol & ")", 120, HorizontalAlignment.Right)
            End If

            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Short Narration", 150, HorizontalAlignment.Left)
            End If

            ' Holds 16 strings. The widest row (Both mode, all currencies, with narration) uses
            ' indexes 0 to 11.
            Dim SalesArray(15) As String

            ' Called only after every column has been added, so it receives the complete column
            ' set for this report key.
            Call SetListColumns("MutliCurrencyLedger", MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim icnt As Integer = 0

            Lbl_Header2.Text = "AccountName : " & ReportFilters(0)
            If ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "All Currency"
            Else
                Lbl_Header4.Text = "Currency : " & ReportFilters(2)
            End If

            ' The from and to dates are shown through AccountingFinDate when the company date type
            ' equals DateFormatTag. Otherwise they use a fixed day-month-year pattern with dashes.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header3.Text = "From : " & AccountingFinDate(CDate(ReportFilters(4))) & " To : " & AccountingFinDate(CDate(ReportFilters(5)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If


            ' mCurrBal holds the opening balance in the alternate currency (v3 side) and OpBal
            ' holds it in the base currency (v8 side). Both stay 0 when the query returns NULL.
            Dim mCurrBal As Double = 0
            Dim OpBal As Double = 0

            Dim str As String
            If ReportFilters(1) <> "ALL" Then

                ' Two aggregate rows are joined with UNION ALL and summed by the outer query. The
                ' first row holds the account's negated multicurrency opening figures for the
                ' chosen currency. The second sums v3 and v8 of the account's tran2 lines in
                ' vouchers whose tran1.v23 is that currency, dated strictly before the from date.
                ' Example: opbal 100 and opbalrs 8000 give -100 and -8000; prior v3 of 40 and v8
                ' of 3200 then give mcurr -60 and currr -4800.
                str = " select sum(mcurrency) as mcurr , sum(curr) as currr  from (select sum(opbal *-1) as mcurrency,sum(opbalrs *-1) as curr from multicurrency where code=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and currency=" & MasterData.MasterName2Code(ReportFilters(2), 7, 0) & ""
                str = str & " union all "
                str = str & " select sum(v3) ,sum(v8) from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and vchcode in (select vchcode from tran1 where v23=" & MasterData.MasterName2Code(ReportFilters(2), 7, 0) & ") "
                str = str & " and  dated< " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
                str = str & " ) as v"
            Else
                ' With all currencies, both parts drop the currency condition. The opening figures
                ' and the prior movements are then summed across every currency of the account.
                str = " select sum(mcurrency) as mcurr , sum(curr) as currr  from (select sum(opbal *-1) as mcurrency,sum(opbalrs *-1) as curr from multicurrency where code=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
                str = str & " union all "
                str = str & " select sum(v3) ,sum(v8) from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
                str = str & " and dated< " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
                str = str & " ) as v"
            End If

            Dim RsTemp3 As New ADODB.Recordset
            RsTemp3 = QueryExecutor.RunSqlQueryReturn(str, 1)

            ' The outer query is a plain aggregate, so this loop runs once. SUM skips a NULL part,
            ' so mcurr or currr comes back NULL only when neither part has a value.
            While RsTemp3.EOF = False
                If IsDBNull(RsTemp3.Fields("mcurr").Value) = False Then
                    mCurrBal = RsTemp3.Fields("mcurr").Value
                End If

                If IsDBNull(RsTemp3.Fields("currr").Value) = False Then
                    OpBal = RsTemp3.Fields("currr").Value
                End If

                RsTemp3.MoveNext()
            End While
            RsTemp3.Close()

            ' Both labels start at the opening balance, so a period with no lines shows a closing
            ' amount equal to the opening. The loop below rewrites the footer after each row.
            If ReportFilters(1) <> "ALL" Then
                If ReportFilters(3) = "Base Currency" Then
                    Lbl_Header5.Text = "Opening Amt. Rs. : " & Value2Rupees(OpBal, Label11)
                    Lbl_Footer4.Text = "Closing Amt. Rs. : " & Value2Rupees(OpBal, Label11)
                ElseIf ReportFilters(3) = "Alt. Currency" Then
                    Lbl_Header5.Text = "Opening Amt. " & ReportFilters(2) & " : " & Value2Rupees(mCurrBal, Label11)
                    Lbl_Footer4.Text = "Closing Amt. " & ReportFilters(2) & " : " & Value2Rupees(mCurrBal, Label11)
                ElseIf ReportFilters(3) = "Both Currency" Then
                    Lbl_Header5.Text = "Opening Amt. " & ReportFilters(2) & " : " & Value2Rupees(mCurrBal, Label11) & ";" & "Rs. : " & Value2Rupees(OpBal, Label11)
                    Lbl_Footer4.Text = "Closing Amt. " & ReportFilters(2) & " : " & Value2Rupees(mCurrBal, Label11) & ";" & "Rs. : " & Value2Rupees(OpBal, Label11)
                End If
            Else
                ' With all currencies, only the base amount is shown, because the alternate sum
                ' mixes currencies.
                Lbl_Header5.Text = "Opening Amt. Rs. : " & Value2Rupees(OpBal, Label11)
                Lbl_Footer4.Text = "Closing Amt. Rs. : " & Value2Rupees(OpBal, Label11)
            End If

            Dim str1 As String
            ' Lists only trantype 0 lines of this account within the inclusive from and to dates.
            ' v3 is the alternate-currency amount and v8 the base amount.
            str1 = "select seriescode,dated,vchtype,vchcode,vchno,v3,v8,mastercode1,trantype "
            ' Gives the name of the master whose code is the voucher's tran1.v23. This is the same
            ' column the currency filters compare against.
            str1 = str1 & ",(select name from master1 where code in(select v23 from tran1 where vchcode=tran2.vchcode)) as curr"
            ' The counter-account is the name on the lowest-srno trantype 0 line of the same
            ' voucher that posts to a different master. snarr on the next line takes t1 from that
            ' same line.
            str1 = str1 & ",(select name from master1 where code in (select top 1 t.mastercode1 from tran2 as t where t.vchcode=tran2.vchcode and t.mastercode1<>" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and trantype=0 order by srno)) as account"
            str1 = str1 & " ,(select top 1 t.t1 from tran2 as t where t.vchcode=tran2.vchcode and t.mastercode1<>" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and trantype=0 order by srno) as snarr "
            str1 = str1 & " from tran2 where trantype=0 and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "" & BranchSelection
            str1 = str1 & " and dated >= " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(5)), 0, False) & ""
            ' The row query adds the currency condition only when the scope is exactly "ONE"; any
            ' other value lists every currency.
            If ReportFilters(1) = "ONE" Then str1 = str1 & " and Vchcode in (select vchcode from tran1 where v23 =" & MasterData.MasterName2Code(ReportFilters(2), 7, 0) & " )"
            ' Sorting by date, then voucher type, number and code gives the running balance a
            ' stable order within a day.
            str1 = str1 & "  order by dated,vchtype,vchno,vchcode"

            Dim AccountSales As New ADODB.Recordset
            AccountSales = QueryExecutor.RunSqlQueryReturn(str1, 1)

            Dim BalanceAmt As Double = 0
            Dim Amount As Double = 0
            Dim CurrbalanceAmt As Double = 0
            Dim CurrAmount As Double = 0

            ' ProgressCounter starts at 1, so the bar already shows progress on the first row.
            ' With 4 rows it shows 25, 50, 75 and 100.
            ProgressCounter = 1
            Dim icnt1 As Integer = 1

            ' Rows are added only when RecordCount is positive. Otherwise the recordset is closed
            ' and the method ends normally.
            If AccountSales.RecordCount > 0 Then
                While Not AccountSales.EOF

                    ' This check runs before each row. This method only ever sets reportAbort to
                    ' True, so the flag must be False on entry for any rows to be listed. The exit
                    ' here skips the flag reset and progress-bar hide at the end of the method.
                    If ReportOptions.reportAbort Then
                        AccountSales.Close()
                        Exit Sub
                    End If

                    PrgressBar.Value = ProgressCounter / AccountSales.RecordCount * 100
                    ProgressCounter = ProgressCounter + 1

                    ' Cleared for each row so values from a longer previous layout or a narration
                    ' row do not carry over.
                    SalesArray(0) = ""
                    SalesArray(1) = ""
                    SalesArray(2) = ""
                    SalesArray(3) = ""
                    SalesArray(4) = ""
                    SalesArray(5) = ""
                    SalesArray(6) = ""
                    SalesArray(7) = ""
                    SalesArray(8) = ""
                    SalesArray(9) = ""
                    SalesArray(10) = ""
                    SalesArray(11) = ""
                    SalesArray(12) = ""
                    SalesArray(13) = ""
                    SalesArray(14) = ""
                    Dim Dramount As Double = 0
                    Dim Cramount As Double = 0

                    ' Dramount holds the base amount v8 and Cramount the alternate amount v3,
                    ' whatever their names suggest.
                    Dramount = AccountSales.Fields("v8").Value
                    Cramount = AccountSales.Fields("v3").Value


                    ' The first row starts from the opening balances; later rows add to the
                    ' previous total. Amount always equals BalanceAmt after a row, so the balance
                    ' is a running sum. Example: OpBal -4800 with v8 of -200 then 50 gives -5000,
                    ' then -4950.
                    If icnt1 = 1 Then
                        BalanceAmt = OpBal + Dramount
                        CurrbalanceAmt = mCurrBal + Cramount
                        Amount = BalanceAmt
                        CurrAmount = CurrbalanceAmt
                        icnt1 = 2
                    Else
                        BalanceAmt = Amount + Dramount
                        CurrbalanceAmt = CurrAmount + Cramount
                        Amount = BalanceAmt
                        CurrAmount = CurrbalanceAmt
                    End If
                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                        SalesArray(0) = AccountingFinDate(AccountSales.Fields("dated").Value)
                    Else
                        SalesArray(0) = Format(AccountSales.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    SalesArray(1) = MasterData.Vchtype2ShortName(AccountSales.Fields("vchtype").Value)
                    SalesArray(2) = Trim(AccountSales.Fields("vchno").Value)
                    SalesArray(3) = AccountSales.Fields("account").Value
                    ' icnt is the next free slot in SalesArray after the four fixed columns. The
                    ' amount columns are packed from index 4 in the same order as the headers.
                    icnt = 4
                    If ReportFilters(3) = "Base Currency" Then
                        ' A negative amount goes, negated, in the debit column and a positive one
                        ' in the credit column. Zero leaves both blank. For example, v8 of -200
                        ' fills debit with 200 and leaves credit empty.
                        If AccountSales.Fields("v8").Value < 0 Then
                            SalesArray(icnt) = FormatAmount(AccountSales.Fields("v8").Value * -1, 2)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = ""
                            icnt = icnt + 1
                        End If
                        If AccountSales.Fields("v8").Value > 0 Then
                            SalesArray(icnt) = FormatAmount(AccountSales.Fields("v8").Value, 2)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = ""
                            icnt = icnt + 1
                        End If
                        SalesArray(icnt) = Value2Rupees(BalanceAmt, Label11)
                        icnt = icnt + 1
                    ElseIf ReportFilters(3) = "Alt. Currency" Then
                        ' With all currencies, the voucher's currency name fills the extra
                        ' Currency column added for that layout.
                        If ReportFilters(1) = "ALL" Then
                            SalesArray(icnt) = AccountSales.Fields("curr").Value
                            icnt = icnt + 1
                        End If
                        If AccountSales.Fields("v3").Value < 0 Then
                            SalesArray(icnt) = FormatAmount(AccountSales.Fields("v3").Value * -1, 2)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = ""
                            icnt = icnt + 1
                        End If
                        If AccountSales.Fields("v3").Value > 0 Then
                            SalesArray(icnt) = FormatAmount(AccountSales.Fields("v3").Value, 2)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = ""
                            icnt = icnt + 1
                        End If
                        If ReportFilters(1) <> "ALL" Then
                            SalesArray(icnt) = Value2Rupees(CurrbalanceAmt, Label11)
                            icnt = icnt + 1
                        Else
                            ' With all currencies, the running alternate balance adds amounts of
                            ' different currencies, so it is shown as "N.A" instead of a number.
                            SalesArray(icnt) = "N.A"
                            icnt = icnt + 1
                        End If
                    ElseIf ReportFilters(3) = "Both Currency" Then

                        If ReportFilters(1) = "ALL" Then
                            SalesArray(icnt) = AccountSales.Fields("curr").Value
                            icnt = icnt + 1
                        End If

                        If AccountSales.Fields("v3").Value < 0 Then
                            SalesArray(icnt) = FormatAmount(AccountSales.Fields("v3").Value * -1, 2)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = ""
                            icnt = icnt + 1
                        End If
                        If AccountSales.Fields("v3").Value > 0 Then
                            SalesArray(icnt) = FormatAmount(AccountSales.Fields("v3").Value, 2)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = ""
                            icnt = icnt + 1
                        End If

                        If ReportFilters(1) <> "ALL" Then
                            SalesArray(icnt) = Value2Rupees(CurrbalanceAmt, Label11)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = "N.A"
                            icnt = icnt + 1
                        End If

                        ' Both mode adds the base set (debit, credit, balance) after the alternate
                        ' set, matching the header order.
                        If AccountSales.Fields("v8").Value < 0 Then
                            SalesArray(icnt) = FormatAmount(AccountSales.Fields("v8").Value * -1, 2)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = ""
                            icnt = icnt + 1
                        End If
                        If AccountSales.Fields("v8").Value > 0 Then
                            SalesArray(icnt) = FormatAmount(AccountSales.Fields("v8").Value, 2)
                            icnt = icnt + 1
                        Else
                            SalesArray(icnt) = ""
                            icnt = icnt + 1
                        End If
                        SalesArray(icnt) = Value2Rupees(BalanceAmt, Label11)
                        icnt = icnt + 1
                    End If

                    ' The short narration goes in the slot right after the last amount column,
                    ' which is the Short Narration column added last.
                    If ReportFilters(6) = "Y" Then
                        SalesArray(icnt) = AccountSales.Fields("snarr").Value
                    End If
                    Dim ListStock As New ListViewItem(SalesArray)
                    ' The tag holds vchcode, vchtype and seriescode, each followed by a semicolon.
                    ' Narration rows carry the same tag, so selecting them points at the same
                    ' voucher.
                    ListStock.Tag = AccountSales.Fields("vchcode").Value & ";" & AccountSales.Fields("vchtype").Value & ";" & AccountSales.Fields("seriescode").Value & ";"
                    MastList.Items.Add(ListStock)

                    ' Each non-blank narration1 or narration2 of the voucher becomes its own blue
                    ' row. The text sits in the Account column and all other cells are blank.
                    If ReportFilters(6) = "Y" Then
                        Dim str4 As String
                        str4 = "select narration1,narration2 from tran1 where vchcode=" & AccountSales.Fields("vchcode").Value & " "
                        Dim RsTemp4 As New ADODB.Recordset
                        RsTemp4 = QueryExecutor.RunSqlQueryReturn(str4, 1)
                        While Not RsTemp4.EOF
                            If Len(Trim(RsTemp4.Fields("narration1").Value)) > 0 Then

                                SalesArray(0) = ""
                                SalesArray(1) = ""
                                SalesArray(2) = ""
                                SalesArray(3) = ""
                                SalesArray(3) = RsTemp4.Fields("narration1").Value
                                SalesArray(4) = ""
                                SalesArray(5) = ""
                                SalesArray(6) = ""
                                SalesArray(7) = ""
                                SalesArray(8) = ""
                                SalesArray(9) = ""
                                SalesArray(10) = ""
                                SalesArray(11) = ""
                                SalesArray(12) = ""
                                SalesArray(13) = ""
                                SalesArray(14) = ""
                                Dim Listsaales As New ListViewItem(SalesArray)
                                Listsaales.ForeColor = Color.Blue
                                Listsaales.Tag = AccountSales.Fields("vchcode").Value & ";" & AccountSales.Fields("vchtype").Value & ";" & AccountSales.Fields("seriescode").Value & ";"
                                MastList.Items.Add(Listsaales)
                            End If
                            If Len(Trim(RsTemp4.Fields("narration2").Value)) > 0 Then

                                SalesArray(0) = ""
                                SalesArray(1) = ""
                                SalesArray(2) = ""
                                SalesArray(3) = ""
                                SalesArray(3) = RsTemp4.Fields("narration2").Value
                                SalesArray(4) = ""
                                SalesArray(5) = ""
                                SalesArray(6) = ""
                                SalesArray(7) = ""
                                SalesArray(8) = ""
                                SalesArray(9) = ""
                                SalesArray(10) = ""
                                SalesArray(11) = ""
                                SalesArray(12) = ""
                                SalesArray(13) = ""
                                SalesArray(14) = ""
                                Dim Listsaales As New ListViewItem(SalesArray)
                                Listsaales.Tag = AccountSales.Fields("vchcode").Value & ";" & AccountSales.Fields("vchtype").Value & ";" & AccountSales.Fields("seriescode").Value & ";"
                                Listsaales.ForeColor = Color.Blue
                                MastList.Items.Add(Listsaales)
                            End If
                            RsTemp4.MoveNext()
                        End While
                        RsTemp4.Close()
                    End If
                    ' The footer is rewritten after each row. After the loop ends or is aborted,
                    ' it shows the balance through the last listed row, in the same currency
                    ' combination as the opening header.
                    AccountSales.MoveNext()
                    If ReportFilters(1) <> "ALL" Then
                        If ReportFilters(3) = "Base Currency" Then
                            Lbl_Footer4.Text = "Closing Amt. Rs. : " & Value2Rupees(BalanceAmt, Label11)
                        ElseIf ReportFilters(3) = "Alt. Currency" Then
                            Lbl_Footer4.Text = "Closing Amt. " & ReportFilters(2) & " : " & Value2Rupees(CurrbalanceAmt, Label11)
                        ElseIf ReportFilters(3) = "Both Currency" Then
                            Lbl_Footer4.Text = "Closing Amt. " & ReportFilters(2) & " : " & Value2Rupees(CurrbalanceAmt, Label11) & ";" & "Rs. : " & Value2Rupees(BalanceAmt, Label11)
                        End If
                    Else
                        Lbl_Footer4.Text = "Closing Amt. Rs. : " & Value2Rupees(BalanceAmt, Label11)
                    End If
                End While
            End If
            AccountSales.Close()

            ' Both flags are set to True at the end of every normal build. The abort branch at the
            ' top of the method leaves them in the same state.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True

            ' The bar is hidden and pending UI messages are handled so the finished list repaints.
            PrgressBar.Visible = False
            Application.DoEvents()

        End If


    End Sub

End Class
