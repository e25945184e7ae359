' Builds the hierarchical opening trial balance in a ListView. Each chosen group gets a blue row,
' then its own ledgers, then each sub-group row followed by that sub-group's ledgers.
' ReportFilters drives the column layout, which groups are read and which rows appear.
' Throw_Total_Footer gathers the running debit and credit totals at the same indexes as the amount
' columns. Each group's balance is worked out by separate ledger queries before its row is added,
' and the same ledgers are then queried again to emit their own rows. The
' StockValuationReport.ReportOptions flags are checked between groups and set again at both the
' early exit and the normal end, and ReportReload makes a second call with Refresh ticked leave
' the list as it is.
Imports ADODB
Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters is read by index: (0) "ALL" or one group, (1) the group name, (2) the as-on
    ''' date, (3) a master1 column expression used as the ledger label, (4) "Y" to list zero-balance
    ''' ledgers, (5) "Y" to list zero-balance groups, (6) and (7) "Y" to collapse sub-group 116 or
    ''' 117 into one row, (8) "Y" for the three-column layout, and (9) and (10) "Y" to keep ledgers
    ''' under parents 117 and 116.
    ''' </summary>
    Public Sub LoadOpening_Hierar_Trial(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With Refresh ticked and a report already built, only the abort and entry flags are set
        ' and the progress bar is hidden. The rows already in the list stay untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' This is set before any row is built, so a later call with Refresh ticked takes the exit
        ' above even when this run is aborted part way through.
        ReportReload = True
        Dim NewItem As ListViewItem

        LableHading.Text = "Trial Balance - Hierarchical"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        StockValuationReport.SetHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim rsGrp As New Recordset
        'COLUMNS
        MastList.Columns.Add("Account/Group Detail", 410, HorizontalAlignment.Left)
        ' Filter 8 "Y" gives three columns of ledger amounts only, so amounts go to side2(1) for
        ' debit and side2(2) for credit. The placement code further down tests for "N" to choose
        ' the five-column indexes.
        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("AccountBalance (Dr.)", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("AccountBalance (Cr.)", 180, HorizontalAlignment.Right)
        Else
            ' The five columns alternate group and ledger amounts: Group Dr at index 1, Account Dr
            ' at 2, Group Cr at 3 and Account Cr at 4. The footer entries are filled at the same
            ' indexes.
            MastList.Columns.Add("Group Balance (Dr.)", 170, HorizontalAlignment.Right)
            MastList.Columns.Add("AccountBalance (Dr.)", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Group Balance (Cr.)", 170, HorizontalAlignment.Right)
            MastList.Columns.Add("AccountBalance (Cr.)", 180, HorizontalAlignment.Right)
        End If
        'Column Property
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        StockValuationReport.funcLoadListViewColumn("OpnTrialHierarchical", MastList)

        ' One buffer of 11 entries is reused for every row, and a ListViewItem is built from it
        ' before it is reassigned. Each loop blanks the entries it may fill, so text from the
        ' previous row does not carry over. Only the first three or five entries fall under a
        ' column.
        Dim side2() As String = New String(10) {}

        StockValuationReport.SetHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header 4 names the scope: all top-level groups, or the single group named in filter 1.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Groups"
        Else
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        End If
        ' The formatted date below replaces this text in either branch.
        Lbl_Header5.Text = "Report as on : " & ReportFilters(2)
        ' When the company date type matches DateFormatTag, the as-on date is shown through
        ' getSystemToFYDate. Otherwise it is shown as dd-MM-yyyy.
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header5.Text = "Report as on : " & StockValuationReport.getSystemToFYDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' This query picks the groups that become the top-level rows of the report. Each returned
        ' code and name drives one pass of the main loop.
        Dim SQLGroup As String = " select code, name  "
        SQLGroup &= " from master1 "
        ' For "ALL", only groups with parentgrp 0 are taken, in name order. Any other value of
        ' filter 0 takes the group named in filter 1.
        If ReportFilters(0) = "ALL" Then
            SQLGroup &= " where mastertype=1"
            ' This rule repeats in every query in this method. When the setting is on and its
            ' filter is not "Y", rows whose parentgrp is 117 (credit setting, filter 9) or 116
            ' (debit setting, filter 10) are dropped. With the setting off, the filter has no
            ' effect.
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                If ReportFilters(9) = "Y" Then
                    SQLGroup &= " "
                Else
                    SQLGroup &= " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                If ReportFilters(10) = "Y" Then
                    SQLGroup &= " "
                Else
                    SQLGroup &= " and parentgrp not in(116)"
                End If
            End If
            ' This clause is appended after the exclusions, so the ORDER BY closes the WHERE
            ' clause built above.
            SQLGroup &= " and parentgrp=0 order by name "
        Else
            ' The group is matched by exact name from filter 1. Single quotes are doubled so a
            ' name with an apostrophe stays inside the SQL literal, and appending "" turns a
            ' Nothing filter into an empty string. No ORDER BY is added, so if several groups
            ' share the name, each becomes a top-level row in whatever order the database returns.
            SQLGroup &= " where code in (select code from master1 where mastertype=1 and (name='" & Replace(ReportFilters(1) & "", "'", "''") & "') )"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                If ReportFilters(9) = "Y" Then
                    SQLGroup &= " "
                Else
                    SQLGroup &= " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                If ReportFilters(10) = "Y" Then
                    SQLGroup &= " "
                Else
                    SQLGroup &= " and parentgrp not in(116)"
                End If
            End If
        End If
        ' This group recordset is the outer loop of the whole report, and its RecordCount also
        ' scales the progress bar.
        rsGrp = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLGroup, 1)
        ' groupBal and later subGroupBal are Object, so the sums below are late-bound additions of
        ' v12 values and formatted balances.
        Dim groupBal As Object = 0
        ' ProgressCounter is shared state held outside this method. It restarts at 1 here and
        ' counts only top-level groups, not sub-groups or ledgers.
        ProgressCounter = 1

        ' For each top-level group the steps are: total its ledgers and its sub-groups' ledgers,
        ' write the group row, write its own ledger rows, then write each sub-group row followed
        ' by that sub-group's ledgers.
        Do While Not rsGrp.EOF
            ' An abort is noticed only between top-level groups. The rows added so far stay, rsGrp
            ' is closed, and the flag reset and progress-bar hiding at the end are skipped.
            If StockValuationReport.ReportOptions.reportAbort Then rsGrp.Close() : Exit Sub
            ' With 8 groups, the first pass shows CInt(12.5) = 12, because CInt rounds halves to
            ' even. The third shows CInt(37.5) = 38, and the last shows 100.
            PrgressBar.Value = CInt((ProgressCounter / rsGrp.RecordCount) * 100)
            ProgressCounter = ProgressCounter + 1

            ' Only entries 0 to 6 are blanked for a group row, and a group row writes at most
            ' entries 0, 1 and 3.
            side2(0) = ""
            side2(1) = ""
            side2(2) = ""
            side2(3) = ""
            side2(4) = ""
            side2(5) = ""
            side2(6) = ""
            ' groupBal restarts for each top-level group. It covers the group's own ledgers plus
            ' the ledgers of the groups returned by the GrpCode in-list query further down.
            groupBal = 0

            ' Whatever cnsting returns for the group name goes into a parentgrp in-list just ahead
            ' of -1, which always closes the list. It is recomputed from the same name before each
            ' later use.
            Dim GrpCode As String = StockValuationReport.cnsting(CStr(rsGrp.Fields("name").Value), False)

            'Accounts directly under the group
            Dim RsAccount As New Recordset
            ' Filter 3 is spliced in as a column expression and read back as nam. This pass uses
            ' only v12 and bal, to total the group's own ledgers before its row is written.
            Dim RsAccountQry As String = " select code, " & ReportFilters(3) & " as nam,v12 "
            ' The subquery sums v3 over this ledger's tran2 rows with trantype 0. A ledger with no
            ' such rows gets a null bal, which the loop treats as 0.
            RsAccountQry &= " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0"
            ' The cutoff is inclusive, so vouchers dated on the as-on day itself count toward the
            ' balance.
            RsAccountQry &= " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
            RsAccountQry &= " group by mastercode1 ) as bal "
            ' Only ledgers (mastertype 2) whose parentgrp is exactly this group's code are read
            ' here. Ledgers of its sub-groups are added by the query pair that follows.
            RsAccountQry &= " from master1 where mastertype=2 and parentgrp in (" & rsGrp.Fields("code").Value & ") "
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                If ReportFilters(9) = "Y" Then
                    RsAccountQry &= " "
                Else
                    RsAccountQry &= " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                If ReportFilters(10) = "Y" Then
                    RsAccountQry &= " "
                Else
                    RsAccountQry &= " and parentgrp not in(116)"
                End If
            End If
            RsAccountQry &= " order by name"
            RsAccount = AppGlobals.QueryExecutor.RunSqlQueryReturn(RsAccountQry, 1)
            ' This is a totalling pass only; no rows are written in this loop.
            Do While Not RsAccount.EOF
                Dim TempVarGrp As Object
                If Not IsDBNull(RsAccount.Fields("bal").Value) Then
                    ' bal is passed through FormatAmount with the currency decimal places before
                    ' it is added, so each ledger's tran2 total enters the sum in that formatted
                    ' form.
                    TempVarGrp = NumberToWords.FormatAmount(CDbl(RsAccount.Fields("bal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    TempVarGrp = 0
                End If
                ' A ledger's balance is v12 plus its tran2 total. For v12 of -800 and bal of 300
                ' the result is -500, which pulls the group toward the debit side.
                Dim TempVarGrp1 As Object = RsAccount.Fields("v12").Value + TempVarGrp
                groupBal = groupBal + (TempVarGrp1)
                RsAccount.MoveNext()
            Loop
            RsAccount.Close()

            GrpCode = StockValuationReport.cnsting(CStr(rsGrp.Fields("name").Value), False)
            Dim rsGrand1 As New Recordset
            ' Groups whose parentgrp is in the GrpCode list are read here only so their ledgers
            ' can be added into groupBal. The identical query is run again below to write their
            ' rows.
            Dim GrandChildQry1 As String = " select code, name from master1 where mastertype=1 and parentgrp in (" & GrpCode & "-1)"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                If ReportFilters(9) = "Y" Then
                    GrandChildQry1 &= " "
                Else
                    GrandChildQry1 &= " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                If ReportFilters(10) = "Y" Then
                    GrandChildQry1 &= " "
                Else
                    GrandChildQry1 &= " and parentgrp not in(116)"
                End If
            End If
            GrandChildQry1 &= "  order by name"
            ' This query is opened once per top-level group. An empty result leaves groupBal as
            ' the total of the direct ledgers alone.
            rsGrand1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(GrandChildQry1, 1)
            ' For each such group, its own ledgers' v12 plus bal are added to the top-level
            ' group's total. Groups nested further beneath it are not read in this loop.
            Do While Not rsGrand1.EOF
                Dim RsAccount1 As New Recordset
                ' This is the same ledger query as the direct one above, pointed at the
                ' sub-group's code.
                Dim RsAccountQry1 As String = " select code," & ReportFilters(3) & " as nam,v12 "
                RsAccountQry1 &= " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0"
                RsAccountQry1 &= " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
                RsAccountQry1 &= " group by mastercode1 ) as bal  "
                RsAccountQry1 &= " from master1 where mastertype=2 and parentgrp in (" & rsGrand1.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        RsAccountQry1 &= " "
                    Else
                        RsAccountQry1 &= " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        RsAccountQry1 &= " "
                    Else
                        RsAccountQry1 &= " and parentgrp not in(116)"
                    End If
                End If
                RsAccountQry1 &= " order by name"
                RsAccount1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(RsAccountQry1, 1)

                Do While Not RsAccount1.EOF
                    Dim TempVarGrand1 As Object
                    If Not IsDBNull(RsAccount1.Fields("bal").Value) Then
                        TempVarGrand1 = NumberToWords.FormatAmount(CDbl(RsAccount1.Fields("bal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        TempVarGrand1 = 0
                    End If
                    Dim TempVarGrand11 As Object = RsAccount1.Fields("v12").Value + TempVarGrand1
                    groupBal = groupBal + (TempVarGrand11)
                    RsAccount1.MoveNext()
                Loop
                RsAccount1.Close()
                rsGrand1.MoveNext()
            Loop
            rsGrand1.Close()


            ' Filter 5 "Y" writes a row for every top-level group, zero or not; otherwise the row
            ' appears only for a non-zero total. The group's ledgers and sub-groups below are
            ' processed either way.
            If ReportFilters(5) = "Y" Then
                side2(0) = rsGrp.Fields("name").Value
                ' Group totals are shown only in the five-column layout; with filter 8 "Y" the
                ' group row carries just its name. Group rows never add to Throw_Total_Footer, so
                ' the footers sum ledger rows and collapsed sub-group rows only.
                If ReportFilters(8) = "N" Then
                    ' A negative total goes under Group Balance (Dr.) with its sign removed, and a
                    ' positive one under Group Balance (Cr.). For -1500, side2(1) gets the
                    ' formatted 1500 and side2(3) stays blank.
                    If groupBal < 0 Then
                        side2(1) = NumberToWords.FormatAmount(CDbl(groupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf groupBal > 0 Then
                        side2(3) = NumberToWords.FormatAmount(CDbl(groupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        side2(1) = ""
                        side2(3) = ""
                    End If
                End If
                NewItem = New ListViewItem(side2)
                ' Blue marks top-level group rows. These rows get no Tag, unlike the ledger rows
                ' below.
                NewItem.ForeColor = Color.Blue
                MastList.Items.Add(NewItem)
            Else

                If groupBal <> 0 Then
                    side2(0) = rsGrp.Fields("name").Value
                    If ReportFilters(8) = "N" Then
                        If groupBal < 0 Then
                            side2(1) = NumberToWords.FormatAmount(CDbl(groupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf groupBal > 0 Then
                            side2(3) = NumberToWords.FormatAmount(CDbl(groupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            side2(1) = ""
                            side2(3) = ""
                        End If
                    End If
                    NewItem = New ListViewItem(side2)
                    NewItem.ForeColor = Color.Blue
                    MastList.Items.Add(NewItem)
                End If
            End If

            'Account rows directly under the group
            Dim rsSub As New Recordset
            ' The group's own ledgers are queried again, now to write one row each beneath the
            ' group row in name order.
            Dim RsSubQry As String = " select code, " & ReportFilters(3) & " as nam,v12 "
            RsSubQry &= " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0"
            RsSubQry &= " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
            RsSubQry &= " group by mastercode1 ) as bal "
            RsSubQry &= " from master1 where mastertype=2 and parentgrp in (" & rsGrp.Fields("code").Value & ")"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                If ReportFilters(9) = "Y" Then
                    RsSubQry &= " "
                Else
                    RsSubQry &= " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                If ReportFilters(10) = "Y" Then
                    RsSubQry &= " "
                Else
                    RsSubQry &= " and parentgrp not in(116)"
                End If
            End If
            RsSubQry &= " order by name"
            rsSub = AppGlobals.QueryExecutor.RunSqlQueryReturn(RsSubQry, 1)

            ' Each ledger row blanks entries 0 to 6 first, so amounts from the group row or the
            ' previous ledger do not leak into it.
            Do While Not rsSub.EOF
                Dim TempVarGrand As Object
                side2(0) = ""
                side2(1) = ""
                side2(2) = ""
                side2(3) = ""
                side2(4) = ""
                side2(5) = ""
                side2(6) = ""
                If Not IsDBNull(rsSub.Fields("bal").Value) Then
                    TempVarGrand = NumberToWords.FormatAmount(CDbl(rsSub.Fields("bal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    TempVarGrand = 0
                End If
                ' The ledger balance is formed as in the totalling loop: v12 plus the formatted
                ' tran2 total, with a null bal counted as 0.
                Dim TempVarGrand1 As Object = rsSub.Fields("v12").Value + TempVarGrand


                ' With filter 4 "Y", every ledger is listed, and a zero one shows no amount.
                ' Otherwise only non-zero ledgers get a row, and so only they reach the footers.
                If ReportFilters(4) = "Y" Then '' Sub Head is kept
                    ' The arrow and spaces indent ledger names under their group. Sub-group
                    ' ledgers further down use a longer indent.
                    side2(0) = "|->      " & rsSub.Fields("nam").Value
                    ' In the five-column layout, ledger amounts go to the account columns, index 2
                    ' for debit and 4 for credit. The footer entry with the same index grows by
                    ' the same amount.
                    If ReportFilters(8) = "N" Then
                        If TempVarGrand1 < 0 Then
                            side2(2) = NumberToWords.FormatAmount(CDbl(TempVarGrand1 * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ' A blank footer entry starts at 0. The running total is then
                            ' re-formatted with a fixed 2 decimals each time, while the row amount
                            ' uses CurrencyDecimalPlace.
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(TempVarGrand1 * (-1)), 2)
                        ElseIf TempVarGrand1 > 0 Then
                            side2(4) = NumberToWords.FormatAmount(CDbl(TempVarGrand1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(TempVarGrand1), 2)
                        End If
                    Else
                        ' In the three-column layout, debit goes to index 1 and credit to index 2,
                        ' matched again by the footer entries of the same index.
                        If TempVarGrand1 < 0 Then
                            side2(1) = NumberToWords.FormatAmount(CDbl(TempVarGrand1 * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(TempVarGrand1 * (-1)), 2)
                        ElseIf TempVarGrand1 > 0 Then
                            side2(2) = NumberToWords.FormatAmount(CDbl(TempVarGrand1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(TempVarGrand1), 2)
                        End If
                    End If


                    NewItem = New ListViewItem(side2)
                    NewItem.ForeColor = Color.Chocolate
                    ' The tag is a semicolon-separated record: "Rep5026", the ledger code, the
                    ' as-on date, filter 3, the text "Single Account (Auto)", five "N" flags,
                    ' filters 9 and 10, and a final "N". Each part ends with ";".
                    NewItem.Tag = "Rep5026;" & rsSub.Fields("code").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "N" & ";"
                    MastList.Items.Add(NewItem)
                Else
                    ' A zero-balance ledger is skipped here and adds nothing to any footer.
                    If TempVarGrand1 <> 0 Then
                        side2(0) = "|->      " & rsSub.Fields("nam").Value
                        If ReportFilters(8) = "N" Then
                            If TempVarGrand1 < 0 Then
                                side2(2) = NumberToWords.FormatAmount(CDbl(TempVarGrand1 * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(TempVarGrand1 * (-1)), 2)
                            ElseIf TempVarGrand1 > 0 Then
                                side2(4) = NumberToWords.FormatAmount(CDbl(TempVarGrand1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(TempVarGrand1), 2)
                            End If
                        Else
                            If TempVarGrand1 < 0 Then
                                side2(1) = NumberToWords.FormatAmount(CDbl(TempVarGrand1 * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(TempVarGrand1 * (-1)), 2)
                            ElseIf TempVarGrand1 > 0 Then
                                side2(2) = NumberToWords.FormatAmount(CDbl(TempVarGrand1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(TempVarGrand1), 2)
                            End If
                        End If
                        NewItem = New ListViewItem(side2)
                        NewItem.ForeColor = Color.Chocolate
                        NewItem.Tag = "Rep5026;" & rsSub.Fields("code").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "N" & ";"
                        MastList.Items.Add(NewItem)
                    End If
                End If

                rsSub.MoveNext()
            Loop
            rsSub.Close()


            ''Subgroups of the group
            GrpCode = StockValuationReport.cnsting(CStr(rsGrp.Fields("name").Value), False)
            ' subGroupBal is reset for each sub-group below. It holds only ledgers whose parentgrp
            ' is that sub-group's code.
            Dim subGroupBal As Object = 0
            Dim RsSubGrp As New Recordset
            ' This is the same in-list and exclusions as the totalling query above, so the
            ' sub-groups written here are the ones whose ledgers were already counted into
            ' groupBal.
            Dim SubGroupQry As String = " select code, name from master1 where mastertype=1 and parentgrp in (" & GrpCode & "-1)"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                If ReportFilters(9) = "Y" Then
                    SubGroupQry &= " "
                Else
                    SubGroupQry &= " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                If ReportFilters(10) = "Y" Then
                    SubGroupQry &= " "
                Else
                    SubGroupQry &= " and parentgrp not in(116)"
                End If
            End If
            SubGroupQry &= " order by name"
            ' Sub-groups come back in name order, and each is finished, with its row and ledgers,
            ' before the next one starts.
            RsSubGrp = AppGlobals.QueryExecutor.RunSqlQueryReturn(SubGroupQry, 1)

            ' Each sub-group gets an optional row and then, unless it is collapsed, one row per
            ' ledger. Entries 0 to 7 are blanked for it.
            Do While Not RsSubGrp.EOF
                side2(0) = ""
                side2(1) = ""
                side2(2) = ""
                side2(3) = ""
                side2(4) = ""
                side2(5) = ""
                side2(6) = ""
                side2(7) = ""
                subGroupBal = 0

                Dim rsAcc As New Recordset
                Dim RsAccSub2Qry As String = " select code," & ReportFilters(3) & " as nam,v12 "
                RsAccSub2Qry &= " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0 "
                RsAccSub2Qry &= " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
                RsAccSub2Qry &= " group by mastercode1 ) as bal  "
                ' Only this sub-group's own ledgers form subGroupBal, and that is the total its
                ' row shows.
                RsAccSub2Qry &= " from master1 where mastertype=2 and parentgrp in (" & RsSubGrp.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        RsAccSub2Qry &= " "
                    Else
                        RsAccSub2Qry &= " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        RsAccSub2Qry &= " "
                    Else
                        RsAccSub2Qry &= " and parentgrp not in(116)"
                    End If
                End If
                RsAccSub2Qry &= " order by name"
                rsAcc = AppGlobals.QueryExecutor.RunSqlQueryReturn(RsAccSub2Qry, 1)
                ' This totalling pass is separate from the row pass below. Both read the same
                ' ledger selection whenever the sub-group is not collapsed.
                Do While Not rsAcc.EOF
                    Dim TempVarGrand As Object
                    If Not IsDBNull(rsAcc.Fields("bal").Value) Then
                        TempVarGrand = NumberToWords.FormatAmount(CDbl(rsAcc.Fields("bal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        TempVarGrand = 0
                    End If

                    Dim TempVarGrand1 As Object = rsAcc.Fields("v12").Value + TempVarGrand
                    subGroupBal = subGroupBal + (TempVarGrand1)
                    rsAcc.MoveNext()
                Loop
                rsAcc.Close()

                ' Filter 5 applies to sub-group rows the same way it applies to group rows.
                If ReportFilters(5) = "Y" Then
                    ' The " .  " prefix marks a sub-group row. The row keeps the default colour
                    ' and has no tag.
                    side2(0) = " .  " & RsSubGrp.Fields("name").Value
                    If ReportFilters(8) = "N" Then
                        If subGroupBal < 0 Then
                            side2(1) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ' Filters 6 and 7 choose which sub-groups collapse: 6 "Y" picks code
                            ' 116, 7 "Y" picks code 117, and both pick either. A collapsed
                            ' sub-group's total is copied into the account column and its footer,
                            ' standing in for its ledgers, which the ListHead step leaves out. For
                            ' a collapsed 116 at -2000, side2(1) and side2(2) both show 2000 and
                            ' footer 2 grows by 2000.
                            If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                If RsSubGrp.Fields("code").Value = 116 Then
                                    side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal * (-1)), 2)
                                End If
                            ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                If RsSubGrp.Fields("code").Value = 117 Then
                                    side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal * (-1)), 2)
                                End If
                            ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                If RsSubGrp.Fields("code").Value = 116 Or RsSubGrp.Fields("code").Value = 117 Then
                                    side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal * (-1)), 2)
                                End If
                            End If
                        ElseIf subGroupBal > 0 Then
                            ' The credit side mirrors the debit side: the total goes to Group
                            ' Balance (Cr.) at index 3, and a collapsed sub-group also fills index
                            ' 4 and footer 4.
                            side2(3) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                If RsSubGrp.Fields("code").Value = 116 Then
                                    side2(4) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(subGroupBal), 2)
                                End If
                            ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                If RsSubGrp.Fields("code").Value = 117 Then
                                    side2(4) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(subGroupBal), 2)
                                End If
                            ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                If RsSubGrp.Fields("code").Value = 116 Or RsSubGrp.Fields("code").Value = 117 Then
                                    side2(4) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(subGroupBal), 2)
                                End If
                            End If
                        Else
                            ' A zero total clears the amount entries, so the row shows only the
                            ' name.
                            side2(1) = ""
                            side2(2) = ""
                            side2(3) = ""
                            side2(4) = ""
                        End If
                    Else
                        ' In the three-column layout, a sub-group row shows an amount only when
                        ' the sub-group is collapsed, at index 1 for debit or 2 for credit. Any
                        ' other sub-group row carries just its name, and its ledgers supply the
                        ' figures.
                        If subGroupBal < 0 Then
                            If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                If RsSubGrp.Fields("code").Value = 116 Then
                                    side2(1) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(subGroupBal * (-1)), 2)
                                End If
                            ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                If RsSubGrp.Fields("code").Value = 117 Then
                                    side2(1) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(subGroupBal * (-1)), 2)
                                End If
                            ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                If RsSubGrp.Fields("code").Value = 116 Or RsSubGrp.Fields("code").Value = 117 Then
                                    side2(1) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(subGroupBal * (-1)), 2)
                                End If
                            End If
                        ElseIf subGroupBal > 0 Then
                            If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                If RsSubGrp.Fields("code").Value = 116 Then
                                    side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal), 2)
                                End If
                            ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                If RsSubGrp.Fields("code").Value = 117 Then
                                    side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal), 2)
                                End If
                            ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                If RsSubGrp.Fields("code").Value = 116 Or RsSubGrp.Fields("code").Value = 117 Then
                                    side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal), 2)
                                End If
                            End If
                        Else
                            side2(1) = ""
                            side2(2) = ""
                        End If
                    End If
                    NewItem = New ListViewItem(side2)
                    MastList.Items.Add(NewItem)
                Else
                    ' Without filter 5, the same placement runs only for a non-zero total. A
                    ' collapsed sub-group with a zero total adds nothing and lists no ledgers
                    ' either.
                    If subGroupBal <> 0 Then
                        side2(0) = " .  " & RsSubGrp.Fields("name").Value
                        If ReportFilters(8) = "N" Then
                            If subGroupBal < 0 Then
                                side2(1) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                    If RsSubGrp.Fields("code").Value = 116 Then
                                        side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal * (-1)), 2)
                                    End If
                                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                    If RsSubGrp.Fields("code").Value = 117 Then
                                        side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal * (-1)), 2)
                                    End If
                                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                    If RsSubGrp.Fields("code").Value = 116 Or RsSubGrp.Fields("code").Value = 117 Then
                                        side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal * (-1)), 2)
                                    End If
                                End If
                            ElseIf subGroupBal > 0 Then
                                side2(3) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                    If RsSubGrp.Fields("code").Value = 116 Then
                                        side2(4) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(subGroupBal), 2)
                                    End If
                                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                    If RsSubGrp.Fields("code").Value = 117 Then
                                        side2(4) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(subGroupBal), 2)
                                    End If
                                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                    If RsSubGrp.Fields("code").Value = 116 Or RsSubGrp.Fields("code").Value = 117 Then
                                        side2(4) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(subGroupBal), 2)
                                    End If
                                End If
                            Else
                                side2(1) = ""
                                side2(2) = ""
                                side2(3) = ""
                                side2(4) = ""
                            End If
                        Else
                            If subGroupBal < 0 Then
                                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                    If RsSubGrp.Fields("code").Value = 116 Then
                                        side2(1) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(subGroupBal * (-1)), 2)
                                    End If
                                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                    If RsSubGrp.Fields("code").Value = 117 Then
                                        side2(1) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(subGroupBal * (-1)), 2)
                                    End If
                                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                    If RsSubGrp.Fields("code").Value = 116 Or RsSubGrp.Fields("code").Value = 117 Then
                                        side2(1) = NumberToWords.FormatAmount(CDbl(subGroupBal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(subGroupBal * (-1)), 2)
                                    End If
                                End If
                            ElseIf subGroupBal > 0 Then
                                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                    If RsSubGrp.Fields("code").Value = 116 Then
                                        side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal), 2)
                                    End If
                                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                    If RsSubGrp.Fields("code").Value = 117 Then
                                        side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal), 2)
                                    End If
                                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                    If RsSubGrp.Fields("code").Value = 116 Or RsSubGrp.Fields("code").Value = 117 Then
                                        side2(2) = NumberToWords.FormatAmount(CDbl(subGroupBal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(subGroupBal), 2)
                                    End If
                                End If
                            Else
                                side2(1) = ""
                                side2(2) = ""
                            End If
                        End If
                        NewItem = New ListViewItem(side2)
                        MastList.Items.Add(NewItem)
                    End If
                End If

                'Account details for this SUBGROUP
                Dim ListHead As String = ""
                ' ListHead is built only for sub-groups that are not collapsed. Each ledger
                ' therefore reaches the footers once, either through its own row or through its
                ' sub-group's collapsed row.
                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                    If RsSubGrp.Fields("code").Value <> 116 Then
                        ListHead = " select code," & ReportFilters(3) & " as nam,v12 "
                        ListHead &= " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0 "
                        ListHead &= " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
                        ListHead &= " group by mastercode1 ) as bal  "
                        ListHead &= " from master1 where mastertype=2 and parentgrp in (" & RsSubGrp.Fields("code").Value & ") "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                            If ReportFilters(9) = "Y" Then
                                ListHead &= "  "
                            Else
                                ListHead &= "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                            If ReportFilters(10) = "Y" Then
                                ListHead &= "  "
                            Else
                                ListHead &= "  and parentgrp not in(116)"
                            End If
                        End If

                        ListHead &= " order by name"
                    End If
                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                    If RsSubGrp.Fields("code").Value <> 117 Then
                        ListHead = " select code," & ReportFilters(3) & " as nam,v12 "
                        ListHead &= " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0 "
                        ListHead &= " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
                        ListHead &= " group by mastercode1 ) as bal  "
                        ListHead = ListHead & " from master1 where mastertype=2 and parentgrp in (" & RsSubGrp.Fields("code").Value & ") "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                            If ReportFilters(9) = "Y" Then
                                ListHead &= "  "
                            Else
                                ListHead &= "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                            If ReportFilters(10) = "Y" Then
                                ListHead &= "  "
                            Else
                                ListHead &= "  and parentgrp not in(116)"
                            End If
                        End If
                        ListHead &= " order by name"
                    End If
                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                    If RsSubGrp.Fields("code").Value <> 116 And RsSubGrp.Fields("code").Value <> 117 Then
                        ListHead = " select code," & ReportFilters(3) & " as nam,v12 "
                        ListHead &= " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0 "
                        ListHead &= " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
                        ListHead &= " group by mastercode1 ) as bal  "
                        ListHead = ListHead & " from master1 where mastertype=2 and parentgrp in (" & RsSubGrp.Fields("code").Value & ") "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                            If ReportFilters(9) = "Y" Then
                                ListHead &= "  "
                            Else
                                ListHead &= "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                            If ReportFilters(10) = "Y" Then
                                ListHead &= "  "
                            Else
                                ListHead &= "  and parentgrp not in(116)"
                            End If
                        End If
                        ListHead &= " order by name"
                    End If


                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "N" Then 'NOW NONE OF THIS REselected
                    ' With neither filter set, every sub-group lists its ledgers. If filters 6 and
                    ' 7 hold none of the four Y and N pairs, ListHead stays empty and no sub-group
                    ' lists ledgers.
                    ListHead = " select code," & ReportFilters(3) & " as nam,v12 "
                    ListHead &= " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0 "
                    ListHead &= "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                    ListHead &= " group by mastercode1 ) as bal  "
                    ListHead = ListHead & " from master1 where mastertype=2 and parentgrp in (" & RsSubGrp.Fields("code").Value & ") "
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            ListHead &= "  "
                        Else
                            ListHead &= "  and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            ListHead &= "  "
                        Else
                            ListHead &= "  and parentgrp not in(116)"
                        End If
                    End If
                    ListHead &= " order by name"
                End If

                ' An empty ListHead means the sub-group is collapsed, or filters 6 and 7 matched
                ' no pair, so no ledger query runs.
                If Len(ListHead) > 0 Then
                    Dim rsAcc1 As New Recordset
                    rsAcc1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(ListHead, 1)


                    ' These ledger rows follow the same rules as the group's own ledgers above:
                    ' filter 4 for zero balances, filter 8 for the columns and footers, chocolate
                    ' colour and the same tag layout.
                    Do While Not rsAcc1.EOF
                        Dim TempVarAcc As Object
                        side2(0) = ""
                        side2(1) = ""
                        side2(2) = ""
                        side2(3) = ""
                        side2(4) = ""
                        side2(5) = ""
                        side2(6) = ""
                        If Not IsDBNull(rsAcc1.Fields("bal").Value) Then
                            TempVarAcc = NumberToWords.FormatAmount(CDbl(rsAcc1.Fields("bal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            TempVarAcc = 0
                        End If
                        Dim TempVarAcc_1 As Object = rsAcc1.Fields("v12").Value + TempVarAcc

                        If ReportFilters(4) = "Y" Then '' Sub Head is kept

                            ' The longer indent places these ledgers one level under their
                            ' sub-group row.
                            side2(0) = "|->         " & rsAcc1.Fields("nam").Value
                            If ReportFilters(8) = "N" Then
                                If TempVarAcc_1 < 0 Then
                                    side2(2) = NumberToWords.FormatAmount(CDbl(TempVarAcc_1 * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(TempVarAcc_1 * (-1)), 2)

                                ElseIf TempVarAcc_1 > 0 Then
                                    side2(4) = NumberToWords.FormatAmount(CDbl(TempVarAcc_1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(TempVarAcc_1), 2)

                                End If
                            Else
                                If TempVarAcc_1 < 0 Then
                                    side2(1) = NumberToWords.FormatAmount(CDbl(TempVarAcc_1 * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(TempVarAcc_1 * (-1)), 2)

                                ElseIf TempVarAcc_1 > 0 Then
                                    side2(2) = NumberToWords.FormatAmount(CDbl(TempVarAcc_1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(TempVarAcc_1), 2)

                                End If
                            End If
                            NewItem = New ListViewItem(side2)
                            NewItem.ForeColor = Color.Chocolate
                            ' This uses the same tag layout as the group's own ledger rows,
                            ' carrying this ledger's code.
                            NewItem.Tag = "Rep5026;" & rsAcc1.Fields("code").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "N" & ";"
                            MastList.Items.Add(NewItem)
                        Else
                            If TempVarAcc_1 <> 0 Then
                                side2(0) = "|->         " & rsAcc1.Fields("nam").Value
                                If ReportFilters(8) = "N" Then
                                    If TempVarAcc_1 < 0 Then
                                        side2(2) = NumberToWords.FormatAmount(CDbl(TempVarAcc_1 * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(TempVarAcc_1 * (-1)), 2)

                                    ElseIf TempVarAcc_1 > 0 Then
                                        side2(4) = NumberToWords.FormatAmount(CDbl(TempVarAcc_1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(TempVarAcc_1), 2)

                                    End If
                                Else
                                    If TempVarAcc_1 < 0 Then
                                        side2(1) = NumberToWords.FormatAmount(CDbl(TempVarAcc_1 * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(TempVarAcc_1 * (-1)), 2)

                                    ElseIf TempVarAcc_1 > 0 Then
                                        side2(2) = NumberToWords.FormatAmount(CDbl(TempVarAcc_1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(TempVarAcc_1), 2)

                                    End If
                                End If
                                NewItem = New ListViewItem(side2)
                                NewItem.ForeColor = Color.Chocolate
                                NewItem.Tag = "Rep5026;" & rsAcc1.Fields("code").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "N" & ";"
                                MastList.Items.Add(NewItem)
                            End If
                        End If

                        rsAcc1.MoveNext()
                    Loop
                    rsAcc1.Close()

                End If

                RsSubGrp.MoveNext()
            Loop
            RsSubGrp.Close()


            ' The loop moves to the next top-level group only after the group's own ledgers and
            ' every sub-group with its ledgers are written. The list therefore reads group, own
            ' ledgers, then sub-groups in name order.
            rsGrp.MoveNext()
        Loop
        rsGrp.Close()
        ' This point is reached only when every group has run. It leaves the same flags and
        ' progress-bar state as the early exit at the top, which the abort exit inside the loop
        ' does not.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
