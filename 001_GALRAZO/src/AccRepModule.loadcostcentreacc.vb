' Builds the account by cost centre summary report in a ListView: for each selected cost centre it
' lists each selected account with its opening, debit, credit and running net balance, then a
' total row and a blank spacer row. Three nested recordset loops drive it: cost centres from
' master1, accounts from master1, then that pair's costcenterdetails rows, each row triggering a
' date-ranged trancostcenter query. Grand totals are added into the caller's Throw_Total_Footer
' string array, slots 2 to 5, one per balance column. The caller's ReportReload flag and the
' shared ReportOptions.reportAbort flag decide whether a call rebuilds the list or stops at once.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Security.Cryptography
Imports System.Management


Partial Public Class AccRepModule
#Region "Account- Cost Centre Summary"
    ''' <summary>
    ''' ReportFilters is read by position: 0 account mode, 1 account group name, 2 account name, 3
    ''' cost centre mode, 4 cost centre group name, 5 cost centre name, 6 and 7 from and to dates, 8
    ''' a column expression pasted into the name subselects. Throw_Total_Footer must have at least
    ''' six slots, since slots 2 to 5 are read and written.
    ''' </summary>
    Public Sub loadcostcentreacc(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and a load has already run, this call only sets the
        ' end-of-report flags, hides the progress bar and returns, leaving the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ' Setting the ByRef flag here makes the next call with the refresh box ticked take the
            ' early exit above.
            ReportReload = True
            LableHading.Text = "Account- Cost Centre Summary"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The fixed header and footer labels are drawn before the columns are rebuilt, so the
            ' account and date lines written below replace whatever it put in Lbl_Header4 and
            ' Lbl_Header5.
            Call DisplayFixedHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Six columns in this order; ColItemArr slots 0 to 5 map to them one for one, and
            ' footer slots 2 to 5 match the four amount columns.
            MastList.Columns.Add("Account", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Cost Centre", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Opn. Bal.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Debit Bal.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Bal.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett. Bal.", 150, HorizontalAlignment.Right)
            Call AccountprvRefresh("costcentreacc", MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Any mode other than these four leaves Lbl_Header4 with whatever text it already
            ' held.
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header4.Text = "AccountName : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = "AccountGroup : " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header4.Text = "Account:- All Accounts "
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header4.Text = "Account:- Selected"
            End If

            ' With the company date type equal to DateFormatTag, the range is shown through
            ' FormatDateReport; otherwise filters 6 and 7 must parse with CDate or this line
            ' throws.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & FormatDateReport(ReportFilters.Item(6)) & " To : " & FormatDateReport(ReportFilters.Item(7))
            Else
                Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")

            End If


            ' Eleven slots are allocated but only 0 to 5 are filled; the same array is reused for
            ' every row, so each row clears slots 0 to 5 before filling them.
            Dim ColItemArr(10) As String
            ' acccode1 keeps the last account code written and is never reset, so the account name
            ' appears only on the first row of a run for the same account, even across cost
            ' centres.
            Dim acccode1 As Object
            Dim TotOpnBal As Double = 0
            ' Declared as Object, so the sums below on these two are late bound.
            Dim TotDrAmt As Object = 0
            Dim TotcrAmt As Object = 0

            'Summary Of Acounts
            Dim rsUClass As New Recordset

            ' mastertype 4 rows are the cost centres that drive the outer loop; the mode in filter
            ' 3 narrows them to all, one by name, or those whose parentgrp is the code of the
            ' named group.
            Dim Sql As String = "Select Code,name from master1 as m where m.mastertype=4"
            ' "ALL Cost Centres" adds nothing; any value other than the two tested strings falls
            ' to the group branch.
            If ReportFilters.Item(3) = "ALL Cost Centres" Then
                Sql = Sql & ""
            ElseIf ReportFilters.Item(3) = "One Cost Centre" Then
                Sql = Sql & "  and m.code=" & MasterData.MasterName2Code(ReportFilters.Item(5), 4, 0) & ""
            Else
                Sql = Sql & "  and m.code in(select code from master1 as m1 where m1.parentgrp=" & MasterData.MasterName2Code(ReportFilters.Item(4), 3, 0) & ")"
            End If
            rsUClass = QueryExecutor.RunSqlQueryReturn(Sql, 1)

            ' An empty cost centre result skips straight to the tail, so the list keeps only its
            ' columns.
            While Not rsUClass.EOF
                Dim Dwntotamt As Double = 0
                Dim rsAccount As New ADODB.Recordset
                ' The account query is rebuilt and rerun for every cost centre; the ALL mode adds
                ' no filter, so every mastertype 2 row is read. v67 is read for use as a cost
                ' centre code in the detail query.
                Sql = "Select code,name,v67 from master1 as m where m.mastertype=2  "
                If ReportFilters(0) = "ONE" Then
                    ' Matches the name against either name or alias, doubling single quotes so a
                    ' name such as O'Neil stays one literal.
                    Sql = Sql & " and  (m.name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or m.alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "')"
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    Sql = Sql & " and  m.parentgrp = (" & MasterData.MasterName2Code(ReportFilters.Item(1), 1, 0) & "  ) "
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    ' TempSelectedAccount is pasted in as an IN list, so it must already hold
                    ' comma-separated codes.
                    Sql = Sql & " and  m.code in (" & ReportOptions.TempSelectedAccount & ") "
                End If
                rsAccount = QueryExecutor.RunSqlQueryReturn(Sql, 1)
                While Not rsAccount.EOF

                    ' The three balances are reset per account, so nothing carries from one
                    ' account to the next.
                    TotOpnBal = 0
                    TotDrAmt = 0
                    TotcrAmt = 0
                    'Cost centre wise Debit and Credit Balances


                    Sql = "select mastercode as code,(select " & ReportFilters.Item(8) & " from master1 as m where m.code=costcenterdetails.mastercode2) as nm,(select name from master1 as m where m.code=costcenterdetails.mastercode) as Inm,amount as opnbal,drcr,(select sum(value1) from trancostcenter as t where t.mastercode2=costcenterdetails.mastercode2 and t.value1<0) as drbal,(select sum(value1) from trancostcenter as t where t.mastercode2=costcenterdetails.mastercode2 and t.value1>=0) as crbal from costcenterdetails where mastercode=" & rsUClass.Fields("code").Value & " and mastercode2=" & rsAccount.Fields("code").Value & " and len(mastercode2)<>0"
                    Dim rsTotDrCr As New ADODB.Recordset
                    rsTotDrCr = QueryExecutor.RunSqlQueryReturn(Sql, 1)
                    ' A pair with no costcenterdetails row goes to the Else branch, which uses a
                    ' zero opening balance and filters by the current cost centre code instead of
                    ' v67.
                    If rsTotDrCr.RecordCount > 0 Then
                        While Not rsTotDrCr.EOF

                            ' A null opening counts as 0; otherwise drcr equal to 1 flips its
                            ' sign, while null or any other drcr keeps it. For example, 500 with
                            ' drcr 1 becomes -500.
                            If IsDBNull(rsTotDrCr.Fields("opnbal").Value) Then
                                TotOpnBal = 0
                            Else
                                If IsDBNull(rsTotDrCr.Fields("drcr").Value) OrElse rsTotDrCr.Fields("drcr").Value <> 1 Then
                                    TotOpnBal = FormatAmount(rsTotDrCr.Fields("opnbal").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    TotOpnBal = FormatAmount(rsTotDrCr.Fields("opnbal").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If

                            ' drbal is a sum of negative values, so negating gives a positive
                            ' debit figure: -300 becomes 300.
                            If IsDBNull(rsTotDrCr.Fields("drbal").Value) Then
                                TotDrAmt = 0
                            Else
                                TotDrAmt = FormatAmount(rsTotDrCr.Fields("drbal").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)

                            End If

                            If IsDBNull(rsTotDrCr.Fields("crbal").Value) Then
                                TotcrAmt = 0
                            Else
                                TotcrAmt = FormatAmount(rsTotDrCr.Fields("crbal").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If


                            Dwntotamt = 0

                            Dim Tot As Double = 0
                            Dim DwnTot As Double = 0
                            Dim rsAccountCost As New Recordset
                            Dim AccountGrByCostCentre As String = "", TotAmount As Double = 0, Totamtflag As Double = 0
                            'Details
                            Dim Sqldetail As String
                            ' Filter 8 sits inside the subselect as a column name, so it must name
                            ' a real master1 column.
                            Sqldetail = "SELECT mastercode2,(select " & ReportFilters.Item(8) & " from master1 as m where m.code=trancostcenter.mastercode2) as accname,sum(value1) as amount from trancostcenter"
                            Sqldetail = Sqldetail & " where"
                            Sqldetail = Sqldetail & " dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(6)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(7)), 0, False) & ""
                            ' mastercode2 is compared with the account's v67 and mastercode1 with
                            ' the account code; both values are inserted unquoted, so they must be
                            ' numeric.
                            Sqldetail = Sqldetail & " and mastercode2 =" & rsAccount.Fields("v67").Value & " and mastercode1 =" & rsAccount.Fields("code").Value & ""
                            ' Because mastercode2 is fixed by the where clause, grouping on it
                            ' yields at most one row: the net sum of value1 in the date range.
                            Sqldetail = Sqldetail & " group by mastercode2"

                            rsAccountCost = QueryExecutor.RunSqlQueryReturn(Sqldetail, 1)
                            AccountGrByCostCentre = ""

                            ' The counter starts at 1, so the first record already shows 1/N of
                            ' the bar; with one record the bar jumps to 100.
                            ProgressCounter = 1
                            Totamtflag = 0
                            ' The running net starts from the opening balance; both branches of
                            ' the Totamtflag test below then add the same rounded amount.
                            Tot = TotOpnBal
                            If rsAccountCost.RecordCount > 0 Then
                                While Not rsAccountCost.EOF
                                    ' An abort exits at once, skipping the tail, so tmpentercnt is
                                    ' not set and the progress bar stays visible.
                                    If ReportOptions.reportAbort Then
                                        Exit Sub
                                    End If
                                    PrgressBar.Value = CInt(ProgressCounter / rsAccountCost.RecordCount * 100)
                                    ProgressCounter = ProgressCounter + 1
                                    ColItemArr(0) = ""
                                    ColItemArr(1) = ""
                                    ColItemArr(2) = ""
                                    ColItemArr(3) = ""
                                    ColItemArr(4) = ""
                                    ColItemArr(5) = ""
                                    If acccode1 <> rsAccount.Fields("code").Value Then
                                        ColItemArr(0) = rsAccount.Fields("name").Value                          'Account Name
                                    Else
                                        ColItemArr(0) = ""
                                    End If
                                    acccode1 = rsAccount.Fields("code").Value
                                    ' The cost centre name shown comes from the account's v67, not
                                    ' from the cost centre in the outer loop.
                                    ColItemArr(1) = MasterData.MasterCode2Name(rsAccount.Fields("v67").Value)     'CostCentreName

                                    ' The opening column shows the opening balance with its sign
                                    ' flipped, so 500 stored as -500 displays as 500.
                                    ColItemArr(2) = FormatAmount(TotOpnBal * (-1), 2)
                                    ' Footer slots are strings; a blank slot is seeded with 0
                                    ' before adding, then the sum is rounded to 2 places and
                                    ' stored back as a string.
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + (TotOpnBal * (-1)), 2)

                                    ' DwnTot keeps the last detail amount read; the total row
                                    ' below uses it to decide whether that amount adds to debit or
                                    ' credit.
                                    DwnTot = FormatAmount(rsAccountCost.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                                    ' Negative amounts are debits and show as positive in the
                                    ' debit column; positive amounts show in the credit column;
                                    ' zero leaves both blank.
                                    If rsAccountCost.Fields("amount").Value < 0 Then
                                        ColItemArr(3) = FormatAmount(rsAccountCost.Fields("amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + (rsAccountCost.Fields("amount").Value * (-1)), 2)
                                    Else
                                        ColItemArr(3) = ""
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + (0), 2)

                                    End If
                                    If rsAccountCost.Fields("amount").Value > 0 Then
                                        ColItemArr(4) = FormatAmount(rsAccountCost.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + (rsAccountCost.Fields("amount").Value), 2)
                                    Else
                                        ColItemArr(4) = ""
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + (0), 2)

                                    End If
                                    If Totamtflag = 0 Then
                                        Tot = Tot + FormatAmount(rsAccountCost.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        Totamtflag = 1
                                    Else
                                        TotAmount = Tot + FormatAmount(rsAccountCost.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        Tot = TotAmount
                                    End If
                                    ' Net sign rule: negative shows as Dr and positive or zero as
                                    ' Cr. Opening 100 with amount -250 gives Tot -150, shown as
                                    ' 150 Dr.
                                    If Tot < 0 Then
                                        ColItemArr(5) = FormatAmount((Tot * -1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                    Else
                                        ColItemArr(5) = FormatAmount(Tot, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                    End If

                                    ' Blue rows are detail lines; total and spacer rows keep the
                                    ' default colour.
                                    Dim Itm As New ListViewItem(ColItemArr)
                                    Itm.ForeColor = Color.Blue
                                    ' The tag is a semicolon-delimited string: report key, cost
                                    ' centre name, mode ONE, an empty field, account name, then
                                    ' the from and to dates exactly as given in the filters.
                                    Itm.Tag = "costcentreledger" & ";" & MasterData.MasterCode2Name(rsAccount.Fields("v67").Value) & ";" & "ONE" & ";" & "" & ";" & rsAccount.Fields("name").Value & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";"
                                    MastList.Items.Add(Itm)
                                    rsAccountCost.MoveNext()
                                End While
                                'Total 
                                ColItemArr(0) = ""
                                ' Written only when the detail query returned rows, so an account
                                ' with an opening balance but no movement in the range produces no
                                ' rows at all.
                                ColItemArr(1) = "**** " & "Total " & "****"
                                ColItemArr(2) = FormatAmount(TotOpnBal * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                                ' The last detail amount is added to the whole-history drbal or
                                ' crbal total from costcenterdetails. For example, TotDrAmt 40
                                ' with DwnTot -250 gives 290 in the debit column.
                                If DwnTot < 0 Then
                                    TotDrAmt = TotDrAmt + (DwnTot * (-1))
                                    ColItemArr(3) = FormatAmount(TotDrAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If DwnTot > 0 Then
                                    TotcrAmt = TotcrAmt + DwnTot
                                    ColItemArr(4) = FormatAmount(TotcrAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                ' Here the opening balance is added without a sign flip.
                                ' Continuing the example: 100 - 290 + 0 = -190, shown as 190 Dr.
                                Dwntotamt = TotOpnBal + (TotDrAmt * (-1)) + TotcrAmt
                                ' Footer slot 5 always receives the absolute net, so Dr and Cr
                                ' totals add together rather than offset: -190 adds 190.
                                If Dwntotamt >= 0 Then
                                    ColItemArr(5) = FormatAmount(Dwntotamt, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + (Dwntotamt), 2)
                                Else
                                    ColItemArr(5) = FormatAmount(Dwntotamt * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + (Dwntotamt * (-1)), 2)
                                End If

                                Dim Itm1 As New ListViewItem(ColItemArr)
                                MastList.Items.Add(Itm1)

                                ' The cleared array becomes a blank spacer row separating this
                                ' account from the next block.
                                ColItemArr(0) = ""
                                ColItemArr(1) = ""
                                ColItemArr(2) = ""
                                ColItemArr(3) = ""
                                ColItemArr(4) = ""
                                ColItemArr(5) = ""
                                Dim itmSpace As New ListViewItem(ColItemArr)
                                MastList.Items.Add(itmSpace)
                            End If
                            ' Each costcenterdetails row for the pair repeats the whole detail
                            ' query and its block of rows, so duplicate detail rows produce
                            ' duplicate blocks.
                            rsTotDrCr.MoveNext()
                        End While
                    Else
                        ' No costcenterdetails row means a zero opening balance and zero
                        ' whole-history debit and credit totals for this pair.
                        TotOpnBal = 0
                        TotDrAmt = 0
                        TotcrAmt = 0
                        Dwntotamt = 0
                        Dim Tot As Double = 0
                        Dim DwnTot As Double = 0
                        Dim rsAccountCost As New Recordset
                        Dim AccountGrByCostCentre As String = "", TotAmount As Double = 0, Totamtflag As Double = 0
                        'Details
                        Dim Sqldetail As String
                        Sqldetail = "SELECT mastercode2,(select " & ReportFilters.Item(8) & " from master1 as m where m.code=trancostcenter.mastercode2) as accname,sum(value1) as amount from trancostcenter"
                        Sqldetail = Sqldetail & " where "
                        Sqldetail = Sqldetail & " dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(6)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(7)), 0, False) & ""
                        ' Unlike the branch above, mastercode2 is the current cost centre's code,
                        ' so the movement read here is tied to the outer loop.
                        Sqldetail = Sqldetail & " and mastercode2 =" & rsUClass.Fields("Code").Value & " and mastercode1 =" & rsAccount.Fields("code").Value & ""
                        Sqldetail = Sqldetail & " group by mastercode2"
                        rsAccountCost = QueryExecutor.RunSqlQueryReturn(Sqldetail, 1)
                        AccountGrByCostCentre = ""
                        ProgressCounter = 1
                        Totamtflag = 0
                        ' With TotOpnBal at 0, the running net starts at zero and simply tracks
                        ' the detail amounts.
                        Tot = TotOpnBal
                        If rsAccountCost.RecordCount > 0 Then
                            While Not rsAccountCost.EOF
                                If ReportOptions.reportAbort Then
                                    Exit Sub
                                End If
                                PrgressBar.Value = CInt(ProgressCounter / rsAccountCost.RecordCount * 100)
                                ProgressCounter = ProgressCounter + 1
                                ColItemArr(0) = ""
                                ColItemArr(1) = ""
                                ColItemArr(2) = ""
                                ColItemArr(3) = ""
                                ColItemArr(4) = ""
                                ColItemArr(5) = ""
                                If acccode1 <> rsAccount.Fields("code").Value Then
                                    ColItemArr(0) = rsAccount.Fields("name").Value                          'Account Name
                                Else
                                    ColItemArr(0) = ""
                                End If
                                acccode1 = rsAccount.Fields("code").Value
                                ' The cost centre name here comes from the outer loop's code, so
                                ' this row names the cost centre actually being listed.
                                ColItemArr(1) = MasterData.MasterCode2Name(rsUClass.Fields("Code").Value)     'CostCentreName
                                ColItemArr(2) = FormatAmount(TotOpnBal * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + (TotOpnBal * (-1)), 2)
                                ' TotAmount keeps the last detail amount and plays the role that
                                ' DwnTot plays in the branch above when the total row is built.
                                TotAmount = FormatAmount(rsAccountCost.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If rsAccountCost.Fields("amount").Value < 0 Then
                                    ColItemArr(3) = FormatAmount(rsAccountCost.Fields("amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + (rsAccountCost.Fields("amount").Value * (-1)), 2)
                                Else
                                    ColItemArr(3) = ""
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + (0), 2)

                                End If
                                If rsAccountCost.Fields("amount").Value > 0 Then
                                    ColItemArr(4) = FormatAmount(rsAccountCost.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + (rsAccountCost.Fields("amount").Value), 2)
                                Else
                                    ColItemArr(4) = ""
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + (0), 2)

                                End If
                                ' Both branches add the rounded amount to Tot; DwnTot here only
                                ' holds the intermediate sum.
                                If Totamtflag = 0 Then
                                    Tot = Tot + FormatAmount(rsAccountCost.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    Totamtflag = 1
                                Else
                                    DwnTot = Tot + FormatAmount(rsAccountCost.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    Tot = DwnTot
                                End If
                                If Tot < 0 Then
                                    ColItemArr(5) = FormatAmount((Tot * -1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                Else
                                    ColItemArr(5) = FormatAmount(Tot, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                End If


                                Dim Itm As New ListViewItem(ColItemArr)
                                Itm.ForeColor = Color.Blue
                                Itm.Tag = "costcentreledger" & ";" & MasterData.MasterCode2Name(rsUClass.Fields("Code").Value) & ";" & "ONE" & ";" & "" & ";" & rsAccount.Fields("name").Value & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";"
                                MastList.Items.Add(Itm)
                                rsAccountCost.MoveNext()
                            End While
                            'Total 
                            ColItemArr(0) = ""
                            ColItemArr(1) = "**** " & "Total " & "****"
                            ColItemArr(2) = FormatAmount(TotOpnBal * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                            ' TotDrAmt and TotcrAmt start at 0 in this branch, so the total row
                            ' shows just the last amount on its debit or credit side.
                            If TotAmount < 0 Then

                                TotDrAmt = TotDrAmt + (TotAmount * (-1))
                                ColItemArr(3) = FormatAmount(TotDrAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If TotAmount > 0 Then
                                TotcrAmt = TotcrAmt + TotAmount
                                ColItemArr(4) = FormatAmount(TotcrAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            ' TotOpnBal is 0 in this branch, so the net is simply TotcrAmt -
                            ' TotDrAmt; an amount of -80 gives -80, shown as 80 Dr.
                            Dwntotamt = (TotOpnBal * (-1)) + (TotDrAmt * (-1)) + TotcrAmt
                            If Dwntotamt >= 0 Then
                                ColItemArr(5) = FormatAmount(Dwntotamt, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + (Dwntotamt), 2)
                            Else
                                ColItemArr(5) = FormatAmount(Dwntotamt * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + (Dwntotamt * (-1)), 2)
                            End If
                            ' The total row carries no tag and no colour, unlike the blue detail
                            ' rows above it.
                            Dim Itm1 As New ListViewItem(ColItemArr)
                            MastList.Items.Add(Itm1)

                            ' Blank spacer row ending this account's block, as in the branch
                            ' above.
                            ColItemArr(0) = ""
                            ColItemArr(1) = ""
                            ColItemArr(2) = ""
                            ColItemArr(3) = ""
                            ColItemArr(4) = ""
                            ColItemArr(5) = ""
                            Dim itmSpace As New ListViewItem(ColItemArr)
                            MastList.Items.Add(itmSpace)
                        End If
                    End If

                    rsAccount.MoveNext()
                End While
                rsUClass.MoveNext()
            End While
        End If
        ' Reached after a full build or after the early exit; these flags mark the report as
        ' finished and hide the progress bar.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False

        ' DoEvents lets the form repaint the hidden bar and the filled list before control
        ' returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub
#End Region

End Class
