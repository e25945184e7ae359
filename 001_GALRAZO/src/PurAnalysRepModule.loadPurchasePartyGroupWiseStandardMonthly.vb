' Builds a grid of account groups, each with its quantity and amount spread over the twelve months
' of the books year, plus header labels, footer totals and a progress bar. It first lays out month
' columns starting at AppGlobals.Comp_BooksFrom. It then reads the groups. For each group it finds
' the ledgers that appear on tran2 rows with trantype 1 and vchtype 2 or 10, runs one grouped
' query that sums those rows per month, and folds the month rows into a single list row. Cell
' texts and the caller's Throw_Total_Footer array hold formatted strings that are summed as
' numbers, one footer index per column. AppGlobals.reportAbort is polled to stop part way, and
' both shared flags are raised at the guard exit and at the normal end.
Imports ADODB
Partial Public Class PurAnalysRepModule


    ''' <summary>
    ''' Fills MastList with one row per account group, summing its ledgers, with monthly purchase
    ''' figures across the financial year. ReportFilters is read by position: (0) "Y" turns on the
    ''' material centre filter, (1) is the material centre name, (2) is only copied into each row's
    ''' Tag, (3) "Y" or "N" chooses quantity-and-amount or amount-only columns, (4) "ALL" or a
    ''' single group, and (5) is that group's name. Throw_Total_Footer collects the footer totals as
    ''' strings, one per column index.
    ''' </summary>
    Public Sub loadPurchasePartyGroupWiseStandardMonthly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                                    ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' cnt numbers the groups from 1 and drives the progress bar as cnt out of
        ' rssales.RecordCount.
        Dim cnt As Long
        ' With RefreshReport ticked and ReportReload already True, the call builds nothing: it
        ' only raises the shared flags and hides the bar. Otherwise ReportReload is set, so a
        ' later call in the same state is skipped. The report is built only when ReportReload
        ' arrives False or RefreshReport is unticked.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages run, so the hidden bar is repainted before
            ' returning.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Standard - Monthly"
        ' Columns are cleared along with items because the quantity and amount-only layouts have
        ' different column sets.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call funcclearheadingsandfooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both arrays have thirteen slots (0 to 12), but only 0 to 11 are filled, one per month of
        ' the books year counted from bk_from.
        Dim mnths(12), month_no(12) As Object
        Dim bk_from As Date = AppGlobals.Comp_BooksFrom
        For i As Integer = 0 To 11
            ' Example: books from 1 April give mnths(0) "Apr" and month_no(0) 4, through mnths(11)
            ' "Mar" and month_no(11) 3. The month numbers are later matched against the month the
            ' query returns.
            mnths(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, bk_from))), 1, 3)
            month_no(i) = Month(DateAdd(DateInterval.Month, i, bk_from))
        Next
        MastList.Columns.Add("Account Name", 180, HorizontalAlignment.Left)

        ' In the quantity layout, column 0 is the name and month i takes column 2i+1 for quantity
        ' and 2i+2 for amount. Columns 25 and 26 hold the row totals, giving 27 columns in all.
        ' ItemArr and Throw_Total_Footer use the same indexes.
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add(mnths(0) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(1) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(2) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(3) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(4) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(5) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(6) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(7) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(8) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(9) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(10) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(11) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        ElseIf ReportFilters(3) = "N" Then
            MastList.Columns.Add(mnths(0), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(1), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(2), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(3), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(4), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(5), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(6), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(7), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(8), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(9), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(10), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(mnths(11), 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
        End If
        Call col_resize(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call FormatListView("PurchasePartyGroupWiseStandardMonthly", MastList)

        ' ItemArr holds one row's cell texts and is reused for every group. Its 101 slots cover
        ' the at most 27 cells either layout needs.
        Dim ItemArr(100) As String
        ' BeginUpdate suspends repainting while rows are added. Every exit after this point calls
        ' EndUpdate to undo it.
        MastList.BeginUpdate()
        Dim lvitem As New ListViewItem

        Call funcclearheadingsandfooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header4 states the group and material centre scope in words, and Header5 is fixed as
        ' "Monthly".
        If ReportFilters(4) = "ALL" Then
            If ReportFilters(0) = "Y" Then
                Lbl_Header4.Text = "All Groups , MC : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "All Groups , All MCs "
            End If
        Else
            If ReportFilters(0) = "Y" Then
                Lbl_Header4.Text = "Group : " & ReportFilters(5) & " , MC : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "Group : " & ReportFilters(5) & " , All MCs "
            End If
        End If
        Lbl_Header5.Text = "Monthly"
        Dim sqlquery As String
        ' Groups are master1 rows with mastertype 1 and a nonzero parentgrp. For a single group,
        ' its code is looked up from the name in ReportFilters(5) and written straight into the
        ' SQL text.
        If ReportFilters(4) = "ALL" Then
            sqlquery = "select code, name from master1 where mastertype=1 and parentgrp<>0"
        Else
            sqlquery = "select code, name from master1 where mastertype=1 and parentgrp<>0 and code=" & MasterData.MasterName2Code(ReportFilters(5), 1, 0) & ""
        End If

        Dim rssales As New ADODB.Recordset
        ' Each rssales row is one group, and only its code and name are read below.
        rssales = QueryExecutor.RunSqlQueryReturn(sqlquery, 1)
        Dim qty_amt, another_qty_amt As Double
        cnt = 1
        ' List rows appear in the order rssales returns the groups.
        While (Not rssales.EOF)
            ' Checked once per group and once per month row, so setting AppGlobals.reportAbort
            ' elsewhere stops the report part way.
            If AppGlobals.reportAbort = True Then
                ' Ending the update batch before leaving lets the list repaint with the rows added
                ' so far. The shared flags are not touched on this path.
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' Example: with 4 groups the bar reads 25, 50, 75 and 100 as cnt goes from 1 to 4.
            ' Groups that produce no row still advance it.
            PrgressBar.Value = (cnt / rssales.RecordCount) * 100
            cnt = cnt + 1
            ' These are the group's ledgers: master1 rows with mastertype 2 whose parentgrp is the
            ' group's code and whose code appears as v150 on at least one tran2 row with trantype
            ' 1 and vchtype 2 or 10. Only ledgers directly under the group qualify. The same text
            ' is reused as a subquery in the month query below.
            Dim allitems As String = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (2,10)) and parentgrp in (" & rssales.Fields("code").Value & ")"
            Dim rs_ledgers As New ADODB.Recordset
            rs_ledgers = QueryExecutor.RunSqlQueryReturn(allitems, 1)
            ' A group with no matching ledgers yields no row and adds nothing to the footer.
            If rs_ledgers.RecordCount > 0 Then
                    Dim query As String = "select * from(select "
                    ' Both forms put the month number first. The loop reads it by position as
                    ' Fields(0), so the alias makes no difference here.
                    If AccountModel = "Acc_Model" Then
                        query = query & " month(tran2.dated)"
                    Else
                        query = query & " month(tran2.dated) as m "
                    End If
                    ' amt sums v151 and qty sums v145 over all those ledgers, so the group gets one
                    ' row. party and partycode are subselects on its first ledger's code.
                    query = query & ", sum(v151) as amt, sum(v145) as qty, (select name from master1 as m where m.code in (" & rs_ledgers.Fields("code").Value & "))as party,"
                    query = query & "(select code from master1 as m where m.code in (" & rs_ledgers.Fields("code").Value & "))as partycode "
                    ' Filtering v150 with the same ledger subquery keeps the sums to this group's
                    ' ledgers. The vchtype and trantype tests repeat those of the ledger query.
                    query = query & "from tran2 where vchtype in (2,10) and trantype=1 and v150 in (" & allitems & ") "
                    ' With the material centre filter on, the centre name in ReportFilters(1) is
                    ' turned into a code, and only tran2 rows with that mastercode2 are summed.
                    If ReportFilters(0) = "Y" Then
                        query = query & "  and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"
                    End If
                    ' Only the twelve months from bk_from are summed, so each month number stands
                    ' for one month of the books year, not that month of every year the file
                    ' holds. The outer filter drops any month whose summed quantity is zero. A month
                    ' with an amount but zero quantity therefore never reaches the grid or the totals.
                    query = query & " and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)) as v where v.qty<>0"
                    Dim recSet As New ADODB.Recordset
                    ' The two ? markers are bound in order to bk_from and bk_from plus twelve
                    ' months. Example: books from 1 April cover every date up to, but not
                    ' including, the next 1 April.
                    recSet = AccountingVoucherUDT.RunParamQuery(query, New Object() {bk_from, DateAdd(DateInterval.Month, 12, bk_from)})
                    Dim oldacc As String = ""
                    ' oldaccnum starts at this marker for each group, so the first month row is
                    ' recognised as the start of a new row. Dim with an initializer re-runs on
                    ' every pass of the group loop.
                    Dim oldaccnum As Long = 999999999999999999
                    Dim oldcode As Object = ""

                    ' An empty month result leaves ItemArr untouched, and the row is not built
                    ' below.
                    If recSet.RecordCount <> 0 Then
                        While (Not recSet.EOF)
                            If AppGlobals.reportAbort = True Then
                                MastList.EndUpdate()
                                PrgressBar.Visible = False
                                Exit Sub
                            End If
                            ' The group code does not change while recSet is read. This block
                            ' therefore runs only for the group's first month row, after which
                            ' oldaccnum equals that code.
                            If oldaccnum = 999999999999999999 Or oldaccnum <> rssales.Fields("code").Value Then
                                If Not oldaccnum = 999999999999999999 Then
                                    MastList.Items.Add(lvitem)
                                End If
                                ' The cells must be blanked because ItemArr is shared across
                                ' groups. Without this, a month missing for this group would show
                                ' the previous group's figure. Indexes 0 to 30 cover all 27 cells
                                ' of the wider layout.
                                ItemArr(0) = ""
                                ItemArr(1) = ""
                                ItemArr(2) = ""
                                ItemArr(3) = ""
                                ItemArr(4) = ""
                                ItemArr(5) = ""
                                ItemArr(6) = ""
                                ItemArr(7) = ""
                                ItemArr(8) = ""
                                ItemArr(9) = ""
                                ItemArr(10) = ""
                                ItemArr(11) = ""
                                ItemArr(12) = ""
                                ItemArr(13) = ""
                                ItemArr(14) = ""
                                ItemArr(15) = ""
                                ItemArr(16) = ""
                                ItemArr(17) = ""
                                ItemArr(18) = ""
                                ItemArr(19) = ""
                                ItemArr(20) = ""
                                ItemArr(21) = ""
                                ItemArr(22) = ""
                                ItemArr(23) = ""
                                ItemArr(24) = ""
                                ItemArr(25) = ""
                                ItemArr(26) = ""
                                ItemArr(27) = ""
                                ItemArr(28) = ""
                                ItemArr(29) = ""
                                ItemArr(30) = ""
                                ' qty_amt and another_qty_amt are this row's running quantity and
                                ' amount, which feed the total cells.
                                qty_amt = 0
                                another_qty_amt = 0
                            End If

                            ' The name cell is written only on the group's first month row.
                            If oldaccnum <> rssales.Fields("code").Value Then
                                ItemArr(0) = rssales.Fields("name").Value
                            End If
                            oldaccnum = rssales.Fields("code").Value

                            ' Each month row matches exactly one branch, because the twelve
                            ' month_no values are distinct. Example: with books from April, a June
                            ' row matches month_no(2). The quantity layout then writes ItemArr(5)
                            ' and (6), and the amount-only layout writes ItemArr(3).
                            If recSet.Fields(0).Value = month_no(0) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(1) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    ' Footer cells may start blank, and an empty string cannot be
                                    ' converted to a number, so 0 is seeded first. The stored
                                    ' string is then added numerically to the new value and
                                    ' re-formatted. Each footer cell thus carries a running sum
                                    ' across all groups.
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatDecimal(Throw_Total_Footer(1) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(2) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatDecimal(Throw_Total_Footer(2) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ' In the amount-only layout, quantity is neither shown nor
                                    ' added to qty_amt.
                                    ItemArr(1) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatDecimal(Throw_Total_Footer(1) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(1) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(3) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = FormatDecimal(Throw_Total_Footer(3) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(4) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = FormatDecimal(Throw_Total_Footer(4) + CDbl(recSet.Fields("amt").Value), 2)
                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(2) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatDecimal(Throw_Total_Footer(2) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(2) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(5) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = FormatDecimal(Throw_Total_Footer(5) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(6) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                    Throw_Total_Footer(6) = FormatDecimal(Throw_Total_Footer(6) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(3) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = FormatDecimal(Throw_Total_Footer(3) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(3) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(7) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                    Throw_Total_Footer(7) = FormatDecimal(Throw_Total_Footer(7) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(8) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                    Throw_Total_Footer(8) = FormatDecimal(Throw_Total_Footer(8) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(4) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = FormatDecimal(Throw_Total_Footer(4) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(4) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(9) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                    Throw_Total_Footer(9) = FormatDecimal(Throw_Total_Footer(9) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(10) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                    Throw_Total_Footer(10) = FormatDecimal(Throw_Total_Footer(10) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(5) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = FormatDecimal(Throw_Total_Footer(5) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(5) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(11) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                    Throw_Total_Footer(11) = FormatDecimal(Throw_Total_Footer(11) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(12) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                    Throw_Total_Footer(12) = FormatDecimal(Throw_Total_Footer(12) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(6) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                    Throw_Total_Footer(6) = FormatDecimal(Throw_Total_Footer(6) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(6) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(13) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                    Throw_Total_Footer(13) = FormatDecimal(Throw_Total_Footer(13) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(14) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                    Throw_Total_Footer(14) = FormatDecimal(Throw_Total_Footer(14) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(7) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                    Throw_Total_Footer(7) = FormatDecimal(Throw_Total_Footer(7) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(7) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(15) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                    Throw_Total_Footer(15) = FormatDecimal(Throw_Total_Footer(15) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(16) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                    Throw_Total_Footer(16) = FormatDecimal(Throw_Total_Footer(16) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(8) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                    Throw_Total_Footer(8) = FormatDecimal(Throw_Total_Footer(8) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(8) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(17) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                    Throw_Total_Footer(17) = FormatDecimal(Throw_Total_Footer(17) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(18) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                    Throw_Total_Footer(18) = FormatDecimal(Throw_Total_Footer(18) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(9) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                    Throw_Total_Footer(9) = FormatDecimal(Throw_Total_Footer(9) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(9) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(19) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                    Throw_Total_Footer(19) = FormatDecimal(Throw_Total_Footer(19) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(20) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                    Throw_Total_Footer(20) = FormatDecimal(Throw_Total_Footer(20) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(10) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                    Throw_Total_Footer(10) = FormatDecimal(Throw_Total_Footer(10) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(10) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(21) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                    Throw_Total_Footer(21) = FormatDecimal(Throw_Total_Footer(21) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(22) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                    Throw_Total_Footer(22) = FormatDecimal(Throw_Total_Footer(22) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(11) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                    Throw_Total_Footer(11) = FormatDecimal(Throw_Total_Footer(11) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            ElseIf recSet.Fields(0).Value = month_no(11) Then
                                If ReportFilters(3) = "Y" Then
                                    ItemArr(23) = FormatDecimal(recSet.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                    Throw_Total_Footer(23) = FormatDecimal(Throw_Total_Footer(23) + CDbl(recSet.Fields("qty").Value), 2)
                                    ItemArr(24) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                    Throw_Total_Footer(24) = FormatDecimal(Throw_Total_Footer(24) + CDbl(recSet.Fields("amt").Value), 2)

                                    qty_amt = qty_amt + recSet.Fields("qty").Value
                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                Else
                                    ItemArr(12) = FormatDecimal(recSet.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                    Throw_Total_Footer(12) = FormatDecimal(Throw_Total_Footer(12) + CDbl(recSet.Fields("amt").Value), 2)

                                    another_qty_amt = another_qty_amt + recSet.Fields("amt").Value
                                End If
                            End If
                            ' The total cells are overwritten on each month row, so after the last
                            ' row they hold the whole year. The footer totals add only the current
                            ' row's figures, so nothing is counted twice. Example: April qty 5 amt
                            ' 100 and May qty 3 amt 60 make ItemArr(25) "5.00" and then "8.00",
                            ' while Throw_Total_Footer(25) grows by 5 and then by 3.
                            If ReportFilters(3) = "Y" Then
                                ItemArr(25) = FormatDecimal(qty_amt, 2)
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                Throw_Total_Footer(25) = FormatDecimal(Throw_Total_Footer(25) + CDbl(recSet.Fields("qty").Value), 2)
                                ItemArr(26) = FormatDecimal(another_qty_amt, 2)
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = FormatDecimal(Throw_Total_Footer(26) + CDbl(recSet.Fields("amt").Value), 2)
                            Else
                                ' The amount-only total follows the same pattern in cell and
                                ' footer index 13.
                                ItemArr(13) = FormatDecimal(another_qty_amt, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = FormatDecimal(Throw_Total_Footer(13) + CDbl(recSet.Fields("amt").Value), 2)
                            End If
                            ' The month rows are read in the order the grouped query returns them.
                            ' Cell placement depends only on the month number, not on that order.
                            recSet.MoveNext()
                        End While
                    End If
                    If recSet.RecordCount <> 0 Then
                    Call MaterialCenterAmountAdd(MastList, ItemArr, 0, 1, 1, 1, rssales.Fields("code").Value)
                    ' A fresh ListViewItem is built for each group from the finished ItemArr. Cell
                    ' 0 becomes its text and the rest become subitems.
                    lvitem = New ListViewItem(ItemArr)
                    ' The Tag is a semicolon-separated string. It holds a fixed report key,
                    ' ReportFilters 0 to 3, the group's name looked up from its code, and "Y",
                    ' followed by a trailing semicolon.
                    lvitem.Tag = "PurchasePartyGroupWiseStandardMonthly2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & MasterData.MasterCode2Name(rssales.Fields("code").Value) & ";" & "Y" & ";"
                    oldaccnum = rssales.Fields("code").Value
                    If oldaccnum = 999999999999999999 Or oldaccnum <> rssales.Fields("code").Value Then
                        MastList.Items.Add(lvitem)
                    End If
                    ' The group's row is added here, once for each group whose month query
                    ' returned at least one row.
                    MastList.Items.Add(lvitem)
                    End If
                    ' recSet is closed only on this path, because it is opened only when the group
                    ' had ledgers.
                    recSet.Close()
            End If
            ' rs_ledgers is closed for every group before moving to the next.
            rs_ledgers.Close()

            rssales.MoveNext()
        End While


        ' On the normal end, EndUpdate pairs with the earlier BeginUpdate. The shared flags are
        ' then raised the same way as at the guard exit at the top.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
