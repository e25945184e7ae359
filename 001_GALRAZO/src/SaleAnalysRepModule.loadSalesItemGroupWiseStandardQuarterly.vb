' Builds a quarterly sales report per group in a ListView. It adds a row for each top-level group
' and one row for each of its direct subgroups, with a quantity column and an optional amount
' column for each of four quarters plus a total. The quarters start at the month of
' AppGlobals.Comp_BooksFrom, and monthnumber assigns each transaction month to a quarter. For each
' top group the code sums the transactions of its subgroups and of the masters filed directly
' under it, writes the group row and adds it into the footer. It then queries every subgroup a
' second time to write that subgroup's row. AppGlobals.reportAbort can stop the outer loop between
' groups.
Imports ADODB

Partial Public Class SaleAnalysRepModule


    ''' <summary>
    ''' ReportFilters is read by position. Item 0 = "Y" adds a mastercode2 filter taken from item 1.
    ''' Item 2 = "N" sums the amt column; any other value sums taxableamt. Item 3 = "Y" adds the
    ''' amount columns. Item 4 = "Y" shows groups whose direct query returns no rows. Item 5 is only
    ''' copied into row tags. Item 6 is compared with "ALL". Item 7 names the single group used when
    ''' item 6 is not "ALL". Throw_Total_Footer gathers column totals by column index across all
    ''' top-group rows.
    ''' </summary>
    Public Sub loadSalesItemGroupWiseStandardQuarterly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts top groups from 1 so the progress bar can show the share done. It is raised after
        ' the bar is set, so the first group shows 1/N.
        Dim rsCnt As Long

        ' Guards against re-entry. If a run has already marked ReportReload and the refresh box is
        ' checked, the call only sets the finish flags, hides the progress bar and returns. No
        ' columns or rows are touched in that case.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Marks that a load has started, so a later call made while RefreshReport is checked
            ' takes the early exit above.
            ReportReload = True
        End If

        LableHading.Text = "Item Group Wise Sales (Quarterly)"
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ' Resets the header and footer labels and the footer array first. The footer sums below
        ' treat a blank entry as zero, so entries left from an earlier report would otherwise
        ' carry into this one.
        initializeLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both arrays have 13 slots (0 To 12), but only indexes 0 to 11 are filled. The quarter
        ' tests below use only indexes 0 to 11.
        Dim shortmonthname(0 To 12)
        Dim monthnumber(0 To 12)
        Dim monthrange As Date = AppGlobals.Comp_BooksFrom
        ' Maps report positions to calendar months starting at the books-from month. With books
        ' starting 1 April, monthnumber becomes 4,5,6,7,8,9,10,11,12,1,2,3. Q1 is then Apr to Jun
        ' and Q4 is Jan to Mar. Every calendar month appears exactly once, so every month 1 to 12
        ' falls into one quarter.
        For monthloop As Integer = 0 To 11
            shortmonthname(monthloop) = Mid(MonthName(Month(DateAdd(DateInterval.Month, monthloop, monthrange))), 1, 3)
            monthnumber(monthloop) = Month(DateAdd(DateInterval.Month, monthloop, monthrange))
        Next


        ' Sets the column order that the ord2 cursor must follow later. With amounts on there are
        ' 11 columns: name, then Qty/Amt pairs for Q1 to Q4, then Total Qty and Total Amt. With
        ' amounts off there are 6 columns: name, Q1 to Q4 Qty and Total Qty.
        MastList.Columns.Add("Group Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Q1 Qty.", 100, HorizontalAlignment.Right)
        ' Each amount column depends on the same Item(3) = "Y" test that later decides whether
        ' ord2 steps over an amount slot. The two places must stay in step, or values land under
        ' the wrong headers.
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q2 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q3 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q4 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Total Amt ", 100, HorizontalAlignment.Right)

        adjlistview(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        passlistview("SalesItemGroupWiseStandardQuarterly", MastList)

        ' Row buffers hold 16 entries (0 To 15), which is more than the 11 columns at most. Only
        ' indexes 0 to 14 are blanked before each row. ListViewItem(String()) makes a subitem for
        ' every entry, so the unused trailing entries become empty subitems past the visible
        ' columns.
        Dim tmpcolhead(15) As String
        Dim tmpcoltotal(15) As String

        ' Stops the list from redrawing while rows are added. The matching EndUpdate is after the
        ' outer loop, which an abort exit also reaches.
        MastList.BeginUpdate()
        Dim mainitem As New ListViewItem
        initializeLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Sets the header text from ReportFilters Item(0) and Item(1). The Item(0) = "Y" branch
        ' shows the fixed "All MC" text, while the same value adds the mastercode2 filter in the
        ' transaction queries.
        If ReportFilters.Item(0) = "Y" Then
            Lbl_Header2.Text = "All Groups , All MC "
        Else
            Lbl_Header2.Text = "All Groups , MC : " & ReportFilters.Item(1)
        End If
        Lbl_Header5.Text = "Quarterly"
        Dim sSQL As String
        ' Selects top-level groups: master1 rows with mastertype 5 and parentgrp 0, sorted by name
        ' so the report rows come out in name order.
        sSQL = "select code, name from master1 where mastertype=5 and  parentgrp= 0"
        ' When Item(6) is not "ALL", the name in Item(7) is turned into a code with
        ' MasterData.MasterName2Code. The query is then limited to that one top group.
        If ReportFilters.Item(6) <> "ALL" Then sSQL = sSQL & " and code = " & MasterData.MasterName2Code(ReportFilters.Item(7), 5, 0)
        sSQL = sSQL & " order by name"

        Dim RS1 As New ADODB.Recordset
        RS1 = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
        ' Starts the progress count at 1 to match the first record of RS1.
        rsCnt = 1

        Dim RS2 As New Recordset

        Dim RS3 As New Recordset

        Dim RS4 As New Recordset


        ' ord2 is the column cursor for the row being built. It is reset to 0 before each row and
        ' advanced once per filled column, so it ends at 11 with amounts and at 6 without.
        Dim ord2 As Integer = 0
        ' Decides whether the current top group and its subgroup rows are written. It is set again
        ' for every top group, after its direct transactions have been read.
        Dim ShowReport As Boolean = False
        ' Per-subgroup quarter sums for quantity and amount, plus the grand totals (the G suffix).
        ' In the first pass they hold a single transaction row. In the second pass they hold a
        ' whole subgroup.
        Dim TotalQty1 As Double = 0.0
        Dim TotalAmt1 As Double = 0.0
        Dim TotalQty2 As Double = 0.0
        Dim TotalAmt2 As Double = 0.0
        Dim TotalQty3 As Double = 0.0
        Dim TotalAmt3 As Double = 0.0
        Dim TotalQty4 As Double = 0.0
        Dim TotalAmt4 As Double = 0.0
        Dim TotalQtyG As Double = 0.0
        Dim TotalAmtG As Double = 0.0

        ' Sums over all subgroups of the current top group. They are reset at the start of each
        ' top group and later added into the direct totals to give the group row.
        Dim GroupTotalQty1 As Double = 0.0
        Dim GroupTotalAmt1 As Double = 0.0
        Dim GroupTotalQty2 As Double = 0.0
        Dim GroupTotalAmt2 As Double = 0.0
        Dim GroupTotalQty3 As Double = 0.0
        Dim GroupTotalAmt3 As Double = 0.0
        Dim GroupTotalQty4 As Double = 0.0
        Dim GroupTotalAmt4 As Double = 0.0
        Dim GroupTotalQtyG As Double = 0.0
        Dim GroupTotalAmtG As Double = 0.0

        Dim sSQL1 As String = ""


        ' One pass per top-level group. Within a pass the subgroups are summed, then the direct
        ' transactions, then the group row is written, then the subgroup rows follow.
        Do While RS1.EOF = False
            ' Checked only here, between top groups, so an abort takes effect after the current
            ' group and all its subgroup rows have been written.
            If AppGlobals.reportAbort Then Exit Do
            ' With 4 top groups the bar shows 25, 50, 75 and 100 as each group starts. An empty
            ' RS1 never enters the loop, so RecordCount is never used as a zero divisor.
            PrgressBar.Value = (rsCnt / RS1.RecordCount) * 100
            rsCnt = rsCnt + 1
            ' Direct subgroups of the current top group, sorted by name. Only one level below the
            ' top group is read, so deeper levels are not walked.
            sSQL = "select code, name from master1 where mastertype=5 and  parentgrp = " & RS1.Fields("code").Value & "  order by name"
            RS2 = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
            ' Clears the group sums so one top group's subgroup totals never carry into the next.
            GroupTotalQty1 = 0.0
            GroupTotalAmt1 = 0.0
            GroupTotalQty2 = 0.0
            GroupTotalAmt2 = 0.0
            GroupTotalQty3 = 0.0
            GroupTotalAmt3 = 0.0
            GroupTotalQty4 = 0.0
            GroupTotalAmt4 = 0.0
            GroupTotalQtyG = 0.0
            GroupTotalAmtG = 0.0

            ' Subgroups are summed only when RecordCount is positive. Otherwise the group sums
            ' stay at zero.
            If RS2.RecordCount > 0 Then
                Do While RS2.EOF = False
                    ' Builds the transaction query for one subgroup. It returns per-month sums
                    ' that the quarter tests below sort into buckets.
                    sSQL1 = "select * from ( select "
                    ' Chooses the DatePart syntax for the database behind Acc_Model: the quoted
                    ' 'm' form or the bare M form. Only the second form names the column "month",
                    ' which is why the loops read the month with Fields(0) and not by name.
                    If Acc_Model = "Acc_Model" Then
                        sSQL1 = sSQL1 & " DatePart('m',dated)"
                    Else
                        sSQL1 = sSQL1 & " DatePart(M,dated) as month"
                    End If
                    ' Sums several value columns. The loops read only qty, amt and taxableamt.
                    ' Item(2) decides whether amt or taxableamt feeds the amount columns.
                    sSQL1 = sSQL1 & " ,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(v151) as amt,sum(v3) as taxableamt,"
                    sSQL1 = sSQL1 & "  vchtype from tran2"
                    ' Keeps only rows with vchtype 9 or 3 and trantype 1. It includes only masters
                    ' whose parentgrp is this subgroup's code, so masters nested one level deeper
                    ' under the subgroup are not counted.
                    sSQL1 = sSQL1 & " where vchtype in(9,3)  and trantype=1 and mastercode1 in (select code from master1 where parentgrp = " & RS2.Fields("code").Value & ") "
                    ' Adds the mastercode2 restriction from the name in Item(1) when Item(0) is
                    ' "Y". The same clause is repeated in the direct query and the second-pass
                    ' query, so all three stay comparable.
                    If ReportFilters.Item(0) = "Y" Then sSQL1 = sSQL1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")"
                    If Acc_Model = "Acc_Model" Then
                        ' Grouping by month, v4, vchtype and vchcode gives one row per voucher and
                        ' month, not one per month. The loops therefore add several rows into the
                        ' same quarter.
                        sSQL1 = sSQL1 & " group by DatePart('m',dated)  ,v4,vchtype,vchcode "
                    Else
                        sSQL1 = sSQL1 & " group by DatePart(M,dated)   ,v4,vchtype,vchcode "
                    End If
                    sSQL1 = sSQL1 & " ) as v "

                    RS4 = QueryExecutor.RunSqlQueryReturn(sSQL1, 1)
                    ' Starts the subgroup sums at zero before its rows are read. An empty result
                    ' adds nothing to the group sums.
                    TotalQty1 = 0.0
                    TotalAmt1 = 0.0
                    TotalQty2 = 0.0
                    TotalAmt2 = 0.0
                    TotalQty3 = 0.0
                    TotalAmt3 = 0.0
                    TotalQty4 = 0.0
                    TotalAmt4 = 0.0
                    TotalQtyG = 0.0
                    TotalAmtG = 0.0
                    If RS4.RecordCount > 0 Then
                        Do While RS4.EOF = False
                            ' In this pass the sums are reset for every transaction row and then
                            ' added into the group sums. Each row therefore reaches the group sums
                            ' exactly once, and nothing is kept per subgroup.
                            TotalQty1 = 0.0
                            TotalAmt1 = 0.0
                            TotalQty2 = 0.0
                            TotalAmt2 = 0.0
                            TotalQty3 = 0.0
                            TotalAmt3 = 0.0
                            TotalQty4 = 0.0
                            TotalAmt4 = 0.0
                            TotalQtyG = 0.0
                            TotalAmtG = 0.0
                            ' Item(2) = "N" selects the amt column. Any other value selects
                            ' taxableamt. The quarter and sign rules are the same in both
                            ' branches.
                            If ReportFilters.Item(2) = "N" Then
                                ' The month from Fields(0) is matched against the three months of
                                ' each quarter. With April books, month 5 matches monthnumber(1)
                                ' and goes to Q1, and month 2 matches monthnumber(10) and goes to
                                ' Q4.
                                If RS4.Fields(0).Value = monthnumber(0) Or RS4.Fields(0).Value = monthnumber(1) Or RS4.Fields(0).Value = monthnumber(2) Then
                                    TotalQty1 = TotalQty1 + RS4.Fields("qty").Value
                                    TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                    ' The amount takes the sign of the quantity. A row with qty -5
                                    ' and amt 100 adds -100. The display later negates both, so
                                    ' the row shows quantity 5 and amount 100. A row with qty 2
                                    ' and amt 40 adds 40, which then shows as -40.
                                    If RS4.Fields("qty").Value < 0 Then
                                        TotalAmt1 = TotalAmt1 + (RS4.Fields("amt").Value * -1)
                                        TotalAmtG = TotalAmtG + (RS4.Fields("amt").Value * -1)
                                    Else
                                        TotalAmt1 = TotalAmt1 + RS4.Fields("amt").Value
                                        TotalAmtG = TotalAmtG + RS4.Fields("amt").Value
                                    End If
                                ElseIf RS4.Fields(0).Value = monthnumber(3) Or RS4.Fields(0).Value = monthnumber(4) Or RS4.Fields(0).Value = monthnumber(5) Then
                                    TotalQty2 = TotalQty2 + RS4.Fields("qty").Value
                                    TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                    If RS4.Fields("qty").Value < 0 Then
                                        TotalAmt2 = TotalAmt2 + (RS4.Fields("amt").Value * -1)
                                        TotalAmtG = TotalAmtG + (RS4.Fields("amt").Value * -1)
                                    Else
                                        TotalAmt2 = TotalAmt2 + RS4.Fields("amt").Value
                                        TotalAmtG = TotalAmtG + RS4.Fields("amt").Value
                                    End If
                                ElseIf RS4.Fields(0).Value = monthnumber(6) Or RS4.Fields(0).Value = monthnumber(7) Or RS4.Fields(0).Value = monthnumber(8) Then
                                    TotalQty3 = TotalQty3 + RS4.Fields("qty").Value
                                    TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                    If RS4.Fields("qty").Value < 0 Then
                                        TotalAmt3 = TotalAmt3 + (RS4.Fields("amt").Value * -1)
                                        TotalAmtG = TotalAmtG + (RS4.Fields("amt").Value * -1)
                                    Else
                                        TotalAmt3 = TotalAmt3 + RS4.Fields("amt").Value
                                        TotalAmtG = TotalAmtG + RS4.Fields("amt").Value
                                    End If
                                ElseIf RS4.Fields(0).Value = monthnumber(9) Or RS4.Fields(0).Value = monthnumber(10) Or RS4.Fields(0).Value = monthnumber(11) Then
                                    TotalQty4 = TotalQty4 + RS4.Fields("qty").Value
                                    TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                    If RS4.Fields("qty").Value < 0 Then
                                        TotalAmt4 = TotalAmt4 + (RS4.Fields("amt").Value * -1)
                                        TotalAmtG = TotalAmtG + (RS4.Fields("amt").Value * -1)
                                    Else
                                        TotalAmt4 = TotalAmt4 + RS4.Fields("amt").Value
                                        TotalAmtG = TotalAmtG + RS4.Fields("amt").Value
                                    End If
                                End If
                                ' Adds this single row's bucket into the group sums. Only one
                                ' quarter is non-zero here, so the other nine additions add zero.
                                GroupTotalQty1 = GroupTotalQty1 + TotalQty1
                                GroupTotalAmt1 = GroupTotalAmt1 + TotalAmt1
                                GroupTotalQty2 = GroupTotalQty2 + TotalQty2
                                GroupTotalAmt2 = GroupTotalAmt2 + TotalAmt2
                                GroupTotalQty3 = GroupTotalQty3 + TotalQty3
                                GroupTotalAmt3 = GroupTotalAmt3 + TotalAmt3
                                GroupTotalQty4 = GroupTotalQty4 + TotalQty4
                                GroupTotalAmt4 = GroupTotalAmt4 + TotalAmt4
                                GroupTotalQtyG = GroupTotalQtyG + TotalQtyG
                                GroupTotalAmtG = GroupTotalAmtG + TotalAmtG
                            Else

                                ' Same quarter and sign rules as the branch above, but summing
                                ' taxableamt. Any change to bucketing or sign handling has to be
                                ' made in both branches and in the two other loops below.
                                If RS4.Fields(0).Value = monthnumber(0) Or RS4.Fields(0).Value = monthnumber(1) Or RS4.Fields(0).Value = monthnumber(2) Then
                                    TotalQty1 = TotalQty1 + RS4.Fields("qty").Value
                                    TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                    If RS4.Fields("qty").Value < 0 Then
                                        TotalAmt1 = TotalAmt1 + (RS4.Fields("taxableamt").Value * -1)
                                        TotalAmtG = TotalAmtG + (RS4.Fields("taxableamt").Value * -1)
                                    Else
                                        TotalAmt1 = TotalAmt1 + RS4.Fields("taxableamt").Value
                                        TotalAmtG = TotalAmtG + RS4.Fields("taxableamt").Value
                                    End If
                                ElseIf RS4.Fields(0).Value = monthnumber(3) Or RS4.Fields(0).Value = monthnumber(4) Or RS4.Fields(0).Value = monthnumber(5) Then
                                    TotalQty2 = TotalQty2 + RS4.Fields("qty").Value
                                    TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                    If RS4.Fields("qty").Value < 0 Then
                                        TotalAmt2 = TotalAmt2 + (RS4.Fields("taxableamt").Value * -1)
                                        TotalAmtG = TotalAmtG + (RS4.Fields("taxableamt").Value * -1)
                                    Else
                                        TotalAmt2 = TotalAmt2 + RS4.Fields("taxableamt").Value
                                        TotalAmtG = TotalAmtG + RS4.Fields("taxableamt").Value
                                    End If
                                ElseIf RS4.Fields(0).Value = monthnumber(6) Or RS4.Fields(0).Value = monthnumber(7) Or RS4.Fields(0).Value = monthnumber(8) Then
                                    TotalQty3 = TotalQty3 + RS4.Fields("qty").Value
                                    TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                    If RS4.Fields("qty").Value < 0 Then
                                        TotalAmt3 = TotalAmt3 + (RS4.Fields("taxableamt").Value * -1)
                                        TotalAmtG = TotalAmtG + (RS4.Fields("taxableamt").Value * -1)
                                    Else
                                        TotalAmt3 = TotalAmt3 + RS4.Fields("taxableamt").Value
                                        TotalAmtG = TotalAmtG + RS4.Fields("taxableamt").Value
                                    End If
                                ElseIf RS4.Fields(0).Value = monthnumber(9) Or RS4.Fields(0).Value = monthnumber(10) Or RS4.Fields(0).Value = monthnumber(11) Then
                                    TotalQty4 = TotalQty4 + RS4.Fields("qty").Value
                                    TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                    If RS4.Fields("qty").Value < 0 Then
                                        TotalAmt4 = TotalAmt4 + (RS4.Fields("taxableamt").Value * -1)
                                        TotalAmtG = TotalAmtG + (RS4.Fields("taxableamt").Value * -1)
                                    Else
                                        TotalAmt4 = TotalAmt4 + RS4.Fields("taxableamt").Value
                                        TotalAmtG = TotalAmtG + RS4.Fields("taxableamt").Value
                                    End If
                                End If
                                GroupTotalQty1 = GroupTotalQty1 + TotalQty1
                                GroupTotalAmt1 = GroupTotalAmt1 + TotalAmt1
                                GroupTotalQty2 = GroupTotalQty2 + TotalQty2
                                GroupTotalAmt2 = GroupTotalAmt2 + TotalAmt2
                                GroupTotalQty3 = GroupTotalQty3 + TotalQty3
                                GroupTotalAmt3 = GroupTotalAmt3 + TotalAmt3
                                GroupTotalQty4 = GroupTotalQty4 + TotalQty4
                                GroupTotalAmt4 = GroupTotalAmt4 + TotalAmt4
                                GroupTotalQtyG = GroupTotalQtyG + TotalQtyG
                                GroupTotalAmtG = GroupTotalAmtG + TotalAmtG
                            End If
                            RS4.MoveNext()
                        Loop
                    End If
                    RS2.MoveNext()
                Loop
            End If

            ' Builds the same transaction query for masters whose parentgrp is the top group
            ' itself. This catches sales filed directly under the group and not under one of its
            ' subgroups.
            sSQL1 = "select * from ( select "
            If Acc_Model = "Acc_Model" Then
                sSQL1 = sSQL1 & " DatePart('m',dated)"
            Else
                sSQL1 = sSQL1 & " DatePart(M,dated) as month"
            End If
            sSQL1 = sSQL1 & " ,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(v151) as amt,sum(v3) as taxableamt,"
            sSQL1 = sSQL1 & "  vchtype from tran2"

            sSQL1 = sSQL1 & " where vchtype in(9,3)  and trantype=1 and mastercode1 in (select code from master1 where parentgrp = " & RS1.Fields("code").Value & ") "
            If ReportFilters.Item(0) = "Y" Then sSQL1 = sSQL1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")"
            If Acc_Model = "Acc_Model" Then
                sSQL1 = sSQL1 & " group by DatePart('m',dated)  ,v4,vchtype,vchcode "
            Else
                sSQL1 = sSQL1 & " group by DatePart(M,dated)   ,v4,vchtype,vchcode "
            End If
            sSQL1 = sSQL1 & " ) as v "
            ' RS3 holds the top group's direct transaction rows. Their sums are kept apart from
            ' the subgroup sums until the two are combined below.
            RS3 = QueryExecutor.RunSqlQueryReturn(sSQL1, 1)
            ' Declared inside the loop and set to zero, so each top group starts its direct totals
            ' at zero.
            Dim tmptotalqty1 As Double = 0.0
            Dim tmptotalamt1 As Double = 0.0
            Dim tmptotalqty2 As Double = 0.0
            Dim tmptotalamt2 As Double = 0.0
            Dim tmptotalqty3 As Double = 0.0
            Dim tmptotalamt3 As Double = 0.0
            Dim tmptotalqty4 As Double = 0.0
            Dim tmptotalamt4 As Double = 0.0
            Dim tmptotalqtyg As Double = 0.0
            Dim tmptotalamtg As Double = 0.0

            ' Whether the group is shown depends only on the direct query returning rows. Subgroup
            ' activity alone does not set ShowReport, but the subgroup sums are still added in
            ' either branch.
            If RS3.RecordCount > 0 Then
                Do While RS3.EOF = False
                    ' Same Item(2) choice between amt and taxableamt as in the subgroup loop. Here
                    ' the sums accumulate across all direct rows, with no reset per row.
                    If ReportFilters.Item(2) = "N" Then
                        If RS3.Fields(0).Value = monthnumber(0) Or RS3.Fields(0).Value = monthnumber(1) Or RS3.Fields(0).Value = monthnumber(2) Then
                            tmptotalqty1 = tmptotalqty1 + RS3.Fields("qty").Value
                            tmptotalqtyg = tmptotalqtyg + RS3.Fields("qty").Value
                            If RS3.Fields("qty").Value < 0 Then
                                tmptotalamt1 = tmptotalamt1 + (RS3.Fields("amt").Value * -1)
                                tmptotalamtg = tmptotalamtg + (RS3.Fields("amt").Value * -1)
                            Else
                                tmptotalamt1 = tmptotalamt1 + RS3.Fields("amt").Value
                                tmptotalamtg = tmptotalamtg + RS3.Fields("amt").Value
                            End If
                        ElseIf RS3.Fields(0).Value = monthnumber(3) Or RS3.Fields(0).Value = monthnumber(4) Or RS3.Fields(0).Value = monthnumber(5) Then
                            tmptotalqty2 = tmptotalqty2 + RS3.Fields("qty").Value
                            tmptotalqtyg = tmptotalqtyg + RS3.Fields("qty").Value
                            If RS3.Fields("qty").Value < 0 Then
                                tmptotalamt2 = tmptotalamt2 + (RS3.Fields("amt").Value * -1)
                                tmptotalamtg = tmptotalamtg + (RS3.Fields("amt").Value * -1)
                            Else
                                tmptotalamt2 = tmptotalamt2 + RS3.Fields("amt").Value
                                tmptotalamtg = tmptotalamtg + RS3.Fields("amt").Value
                            End If
                        ElseIf RS3.Fields(0).Value = monthnumber(6) Or RS3.Fields(0).Value = monthnumber(7) Or RS3.Fields(0).Value = monthnumber(8) Then
                            tmptotalqty3 = tmptotalqty3 + RS3.Fields("qty").Value
                            tmptotalqtyg = tmptotalqtyg + RS3.Fields("qty").Value
                            If RS3.Fields("qty").Value < 0 Then
                                tmptotalamt3 = tmptotalamt3 + (RS3.Fields("amt").Value * -1)
                                tmptotalamtg = tmptotalamtg + (RS3.Fields("amt").Value * -1)
                            Else
                                tmptotalamt3 = tmptotalamt3 + RS3.Fields("amt").Value
                                tmptotalamtg = tmptotalamtg + RS3.Fields("amt").Value
                            End If
                        ElseIf RS3.Fields(0).Value = monthnumber(9) Or RS3.Fields(0).Value = monthnumber(10) Or RS3.Fields(0).Value = monthnumber(11) Then
                            tmptotalqty4 = tmptotalqty4 + RS3.Fields("qty").Value
                            tmptotalqtyg = tmptotalqtyg + RS3.Fields("qty").Value
                            If RS3.Fields("qty").Value < 0 Then
                                tmptotalamt4 = tmptotalamt4 + (RS3.Fields("amt").Value * -1)
                                tmptotalamtg = tmptotalamtg + (RS3.Fields("amt").Value * -1)
                            Else
                                tmptotalamt4 = tmptotalamt4 + RS3.Fields("amt").Value
                                tmptotalamtg = tmptotalamtg + RS3.Fields("amt").Value
                            End If
                        End If
                    Else
                        If RS3.Fields(0).Value = monthnumber(0) Or RS3.Fields(0).Value = monthnumber(1) Or RS3.Fields(0).Value = monthnumber(2) Then
                            tmptotalqty1 = tmptotalqty1 + RS3.Fields("qty").Value
                            tmptotalqtyg = tmptotalqtyg + RS3.Fields("qty").Value
                            If RS3.Fields("qty").Value < 0 Then
                                tmptotalamt1 = tmptotalamt1 + (RS3.Fields("taxableamt").Value * -1)
                                tmptotalamtg = tmptotalamtg + (RS3.Fields("taxableamt").Value * -1)
                            Else
                                tmptotalamt1 = tmptotalamt1 + RS3.Fields("taxableamt").Value
                                tmptotalamtg = tmptotalamtg + RS3.Fields("taxableamt").Value
                            End If
                        ElseIf RS3.Fields(0).Value = monthnumber(3) Or RS3.Fields(0).Value = monthnumber(4) Or RS3.Fields(0).Value = monthnumber(5) Then
                            tmptotalqty2 = tmptotalqty2 + RS3.Fields("qty").Value
                            tmptotalqtyg = tmptotalqtyg + RS3.Fields("qty").Value
                            If RS3.Fields("qty").Value < 0 Then
                                tmptotalamt2 = tmptotalamt2 + (RS3.Fields("taxableamt").Value * -1)
                                tmptotalamtg = tmptotalamtg + (RS3.Fields("taxableamt").Value * -1)
                            Else
                                tmptotalamt2 = tmptotalamt2 + RS3.Fields("taxableamt").Value
                                tmptotalamtg = tmptotalamtg + RS3.Fields("taxableamt").Value
                            End If
                        ElseIf RS3.Fields(0).Value = monthnumber(6) Or RS3.Fields(0).Value = monthnumber(7) Or RS3.Fields(0).Value = monthnumber(8) Then
                            tmptotalqty3 = tmptotalqty3 + RS3.Fields("qty").Value
                            tmptotalqtyg = tmptotalqtyg + RS3.Fields("qty").Value
                            If RS3.Fields("qty").Value < 0 Then
                                tmptotalamt3 = tmptotalamt3 + (RS3.Fields("taxableamt").Value * -1)
                                tmptotalamtg = tmptotalamtg + (RS3.Fields("taxableamt").Value * -1)
                            Else
                                tmptotalamt3 = tmptotalamt3 + RS3.Fields("taxableamt").Value
                                tmptotalamtg = tmptotalamtg + RS3.Fields("taxableamt").Value
                            End If
                        ElseIf RS3.Fields(0).Value = monthnumber(9) Or RS3.Fields(0).Value = monthnumber(10) Or RS3.Fields(0).Value = monthnumber(11) Then
                            tmptotalqty4 = tmptotalqty4 + RS3.Fields("qty").Value
                            tmptotalqtyg = tmptotalqtyg + RS3.Fields("qty").Value
                            If RS3.Fields("qty").Value < 0 Then
                                tmptotalamt4 = tmptotalamt4 + (RS3.Fields("taxableamt").Value * -1)
                                tmptotalamtg = tmptotalamtg + (RS3.Fields("taxableamt").Value * -1)
                            Else
                                tmptotalamt4 = tmptotalamt4 + RS3.Fields("taxableamt").Value
                                tmptotalamtg = tmptotalamtg + RS3.Fields("taxableamt").Value
                            End If
                        End If
                    End If
                    RS3.MoveNext()
                Loop
                ' Combines direct and subgroup sums. For example, a Q1 direct quantity of -10 plus
                ' subgroup sums of -15 gives -25, which shows as 25.
                tmptotalqty1 = tmptotalqty1 + GroupTotalQty1
                tmptotalamt1 = tmptotalamt1 + GroupTotalAmt1
                tmptotalqty2 = tmptotalqty2 + GroupTotalQty2
                tmptotalamt2 = tmptotalamt2 + GroupTotalAmt2
                tmptotalqty3 = tmptotalqty3 + GroupTotalQty3
                tmptotalamt3 = tmptotalamt3 + GroupTotalAmt3
                tmptotalqty4 = tmptotalqty4 + GroupTotalQty4
                tmptotalamt4 = tmptotalamt4 + GroupTotalAmt4
                tmptotalqtyg = tmptotalqtyg + GroupTotalQtyG
                tmptotalamtg = tmptotalamtg + GroupTotalAmtG
                ShowReport = True
            Else
                tmptotalqty1 = tmptotalqty1 + GroupTotalQty1
                tmptotalamt1 = tmptotalamt1 + GroupTotalAmt1
                tmptotalqty2 = tmptotalqty2 + GroupTotalQty2
                tmptotalamt2 = tmptotalamt2 + GroupTotalAmt2
                tmptotalqty3 = tmptotalqty3 + GroupTotalQty3
                tmptotalamt3 = tmptotalamt3 + GroupTotalAmt3
                tmptotalqty4 = tmptotalqty4 + GroupTotalQty4
                tmptotalamt4 = tmptotalamt4 + GroupTotalAmt4
                tmptotalqtyg = tmptotalqtyg + GroupTotalQtyG
                tmptotalamtg = tmptotalamtg + GroupTotalAmtG
                ' With no direct rows, the group and its subgroup rows are hidden unless Item(4)
                ' is "Y".
                ShowReport = False
                If ReportFilters.Item(4) = "Y" Then ShowReport = True
            End If

            ' Blanks the row buffer so values from the previous group's row never leak into unused
            ' columns.
            tmpcolhead(0) = ""
            tmpcolhead(1) = ""
            tmpcolhead(2) = ""
            tmpcolhead(3) = ""
            tmpcolhead(4) = ""
            tmpcolhead(5) = ""
            tmpcolhead(6) = ""
            tmpcolhead(7) = ""
            tmpcolhead(8) = ""
            tmpcolhead(9) = ""
            tmpcolhead(10) = ""
            tmpcolhead(11) = ""
            tmpcolhead(12) = ""
            tmpcolhead(13) = ""
            tmpcolhead(14) = ""
            ord2 = 0

            If ShowReport Then
                ' Column 0 holds the top group's name. The quantity and amount columns follow in
                ' the order set up at the column headers.
                tmpcolhead(ord2) = RS1.Fields("name").Value
                ord2 = ord2 + 1

                ' A zero quarter shows as blank. Non-zero sums are negated and formatted to 2
                ' decimals, so -25 shows as 25.00, as FormatAmount renders it.
                If tmptotalqty1 <> 0.0 Then
                    tmpcolhead(ord2) = FormatAmount((tmptotalqty1 * -1), 2)
                Else
                    tmpcolhead(ord2) = ""
                End If
                ' Footer entries are strings. A blank entry is set to 0 first, and the next line
                ' adds the negated sum to the stored text, so FormatAmount's output must convert
                ' back to a number. Only top-group rows feed the footer, never subgroup rows.
                If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalqty1 * -1), 2)
                ord2 = ord2 + 1

                ' Fills an amount slot and moves ord2 past it only when amount columns exist, so
                ' quantity values stay under their own headers when amounts are off.
                If ReportFilters.Item(3) = "Y" Then
                    If tmptotalamt1 <> 0.0 Then
                        tmpcolhead(ord2) = FormatAmount((tmptotalamt1 * -1), 2)
                    Else
                        tmpcolhead(ord2) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                    Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalamt1 * -1), 2)
                    ord2 = ord2 + 1
                End If
                If tmptotalqty2 <> 0.0 Then
                    tmpcolhead(ord2) = FormatAmount((tmptotalqty2 * -1), 2)
                Else
                    tmpcolhead(ord2) = ""
                End If
                If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalqty2 * -1), 2)
                ord2 = ord2 + 1

                If ReportFilters.Item(3) = "Y" Then
                    If tmptotalamt2 <> 0.0 Then
                        tmpcolhead(ord2) = FormatAmount((tmptotalamt2 * -1), 2)
                    Else
                        tmpcolhead(ord2) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                    Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalamt2 * -1), 2)
                    ord2 = ord2 + 1
                End If
                If tmptotalqty3 <> 0.0 Then
                    tmpcolhead(ord2) = FormatAmount((tmptotalqty3 * -1), 2)
                Else
                    tmpcolhead(ord2) = ""
                End If
                If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalqty3 * -1), 2)
                ord2 = ord2 + 1

                If ReportFilters.Item(3) = "Y" Then
                    If tmptotalamt3 <> 0.0 Then
                        tmpcolhead(ord2) = FormatAmount((tmptotalamt3 * -1), 2)
                    Else
                        tmpcolhead(ord2) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                    Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalamt3 * -1), 2)
                    ord2 = ord2 + 1
                End If
                If tmptotalqty4 <> 0.0 Then
                    tmpcolhead(ord2) = FormatAmount((tmptotalqty4 * -1), 2)
                Else
                    tmpcolhead(ord2) = ""
                End If
                If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalqty4 * -1), 2)
                ord2 = ord2 + 1

                If ReportFilters.Item(3) = "Y" Then
                    If tmptotalamt4 <> 0.0 Then
                        tmpcolhead(ord2) = FormatAmount((tmptotalamt4 * -1), 2)
                    Else
                        tmpcolhead(ord2) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                    Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalamt4 * -1), 2)
                    ord2 = ord2 + 1
                End If

                ' The total quantity is always formatted, even when it is zero, unlike the quarter
                ' columns, which go blank at zero.
                tmpcolhead(ord2) = FormatAmount((tmptotalqtyg * -1), 2)
                If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalqtyg * -1), 2)
                ord2 = ord2 + 1

                ' The total amount is filled only with amounts on. With amounts on it ends at
                ' index 10 and ord2 at 11. With amounts off, total quantity is the last column at
                ' index 5.
                If ReportFilters.Item(3) = "Y" Then
                    tmpcolhead(ord2) = FormatAmount((tmptotalamtg * -1), 2)
                    If Len(Trim(Throw_Total_Footer(ord2))) = 0 Then Throw_Total_Footer(ord2) = 0
                    Throw_Total_Footer(ord2) = FormatAmount(Throw_Total_Footer(ord2) + (tmptotalamtg * -1), 2)
                    ord2 = ord2 + 1
                End If

                ' The group row is added only when the total quantity is non-zero. The footer
                ' additions above still happen for a shown group whose total is zero. For example,
                ' +5 in Q1 and -5 in Q2 moves the footer's quarter columns but adds no row.
                If tmptotalqtyg <> 0.0 Then
                    mainitem = New ListViewItem(tmpcolhead)
                    mainitem.ForeColor = Color.Black
                    ' The tag is the report key followed by Item(0) to Item(5) and the top group's
                    ' name, each ending with ";". With filters Y, A, N, Y, N, B and a group named
                    ' G it reads "SalesItemGroupWiseStandardQuarterly2;Y;A;N;Y;N;B;G;".
                    mainitem.Tag = "SalesItemGroupWiseStandardQuarterly2" & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & RS1.Fields("name").Value & ";"
                    MastList.Items.Add(mainitem)
                End If


            End If

            ' Reads the subgroups again for the second pass. The first pass kept only group-level
            ' sums, so per-subgroup values have to be computed anew here.
            sSQL = "select code, name from master1 where mastertype=5 and  parentgrp = " & RS1.Fields("code").Value & "  order by name"
            RS2 = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
            Do While RS2.EOF = False

                sSQL1 = "select * from ( select "
                If Acc_Model = "Acc_Model" Then
                    sSQL1 = sSQL1 & " DatePart('m',dated)"
                Else
                    sSQL1 = sSQL1 & " DatePart(M,dated) as month"
                End If
                sSQL1 = sSQL1 & " ,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(v151) as amt,sum(v3) as taxableamt,"
                sSQL1 = sSQL1 & "  vchtype from tran2"
                sSQL1 = sSQL1 & " where vchtype in(9,3)  and trantype=1 and mastercode1 in (select code from master1 where parentgrp = " & RS2.Fields("code").Value & ") "
                If ReportFilters.Item(0) = "Y" Then sSQL1 = sSQL1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")"
                If Acc_Model = "Acc_Model" Then
                    sSQL1 = sSQL1 & " group by DatePart('m',dated)  ,v4,vchtype,vchcode "
                Else
                    sSQL1 = sSQL1 & " group by DatePart(M,dated)   ,v4,vchtype,vchcode "
                End If
                sSQL1 = sSQL1 & " ) as v "

                ' Runs the same transaction query as the first pass for this subgroup. This time
                ' the sums are not reset per row, so they build up the whole subgroup's quarter
                ' values.
                RS4 = QueryExecutor.RunSqlQueryReturn(sSQL1, 1)
                ' Reset once per subgroup, before its rows, so each blue row holds only its own
                ' subgroup's sums.
                TotalQty1 = 0.0
                TotalAmt1 = 0.0
                TotalQty2 = 0.0
                TotalAmt2 = 0.0
                TotalQty3 = 0.0
                TotalAmt3 = 0.0
                TotalQty4 = 0.0
                TotalAmt4 = 0.0
                TotalQtyG = 0.0
                TotalAmtG = 0.0
                If RS4.RecordCount > 0 Then
                    Do While RS4.EOF = False
                        ' Same amt or taxableamt choice, quarter buckets and sign rule as the
                        ' first pass. The results must match the amounts already added into the
                        ' group row.
                        If ReportFilters.Item(2) = "N" Then
                            If RS4.Fields(0).Value = monthnumber(0) Or RS4.Fields(0).Value = monthnumber(1) Or RS4.Fields(0).Value = monthnumber(2) Then
                                TotalQty1 = TotalQty1 + RS4.Fields("qty").Value
                                TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                If RS4.Fields("qty").Value < 0 Then
                                    TotalAmt1 = TotalAmt1 + (RS4.Fields("amt").Value * -1)
                                    TotalAmtG = TotalAmtG + (RS4.Fields("amt").Value * -1)
                                Else
                                    TotalAmt1 = TotalAmt1 + RS4.Fields("amt").Value
                                    TotalAmtG = TotalAmtG + RS4.Fields("amt").Value
                                End If
                            ElseIf RS4.Fields(0).Value = monthnumber(3) Or RS4.Fields(0).Value = monthnumber(4) Or RS4.Fields(0).Value = monthnumber(5) Then
                                TotalQty2 = TotalQty2 + RS4.Fields("qty").Value
                                TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                If RS4.Fields("qty").Value < 0 Then
                                    TotalAmt2 = TotalAmt2 + (RS4.Fields("amt").Value * -1)
                                    TotalAmtG = TotalAmtG + (RS4.Fields("amt").Value * -1)
                                Else
                                    TotalAmt2 = TotalAmt2 + RS4.Fields("amt").Value
                                    TotalAmtG = TotalAmtG + RS4.Fields("amt").Value
                                End If
                            ElseIf RS4.Fields(0).Value = monthnumber(6) Or RS4.Fields(0).Value = monthnumber(7) Or RS4.Fields(0).Value = monthnumber(8) Then
                                TotalQty3 = TotalQty3 + RS4.Fields("qty").Value
                                TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                If RS4.Fields("qty").Value < 0 Then
                                    TotalAmt3 = TotalAmt3 + (RS4.Fields("amt").Value * -1)
                                    TotalAmtG = TotalAmtG + (RS4.Fields("amt").Value * -1)
                                Else
                                    TotalAmt3 = TotalAmt3 + RS4.Fields("amt").Value
                                    TotalAmtG = TotalAmtG + RS4.Fields("amt").Value
                                End If
                            ElseIf RS4.Fields(0).Value = monthnumber(9) Or RS4.Fields(0).Value = monthnumber(10) Or RS4.Fields(0).Value = monthnumber(11) Then
                                TotalQty4 = TotalQty4 + RS4.Fields("qty").Value
                                TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                If RS4.Fields("qty").Value < 0 Then
                                    TotalAmt4 = TotalAmt4 + (RS4.Fields("amt").Value * -1)
                                    TotalAmtG = TotalAmtG + (RS4.Fields("amt").Value * -1)
                                Else
                                    TotalAmt4 = TotalAmt4 + RS4.Fields("amt").Value
                                    TotalAmtG = TotalAmtG + RS4.Fields("amt").Value
                                End If
                            End If
                        Else
                            If RS4.Fields(0).Value = monthnumber(0) Or RS4.Fields(0).Value = monthnumber(1) Or RS4.Fields(0).Value = monthnumber(2) Then
                                TotalQty1 = TotalQty1 + RS4.Fields("qty").Value
                                TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                If RS4.Fields("qty").Value < 0 Then
                                    TotalAmt1 = TotalAmt1 + (RS4.Fields("taxableamt").Value * -1)
                                    TotalAmtG = TotalAmtG + (RS4.Fields("taxableamt").Value * -1)
                                Else
                                    TotalAmt1 = TotalAmt1 + RS4.Fields("taxableamt").Value
                                    TotalAmtG = TotalAmtG + RS4.Fields("taxableamt").Value
                                End If
                            ElseIf RS4.Fields(0).Value = monthnumber(3) Or RS4.Fields(0).Value = monthnumber(4) Or RS4.Fields(0).Value = monthnumber(5) Then
                                TotalQty2 = TotalQty2 + RS4.Fields("qty").Value
                                TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                If RS4.Fields("qty").Value < 0 Then
                                    TotalAmt2 = TotalAmt2 + (RS4.Fields("taxableamt").Value * -1)
                                    TotalAmtG = TotalAmtG + (RS4.Fields("taxableamt").Value * -1)
                                Else
                                    TotalAmt2 = TotalAmt2 + RS4.Fields("taxableamt").Value
                                    TotalAmtG = TotalAmtG + RS4.Fields("taxableamt").Value
                                End If
                            ElseIf RS4.Fields(0).Value = monthnumber(6) Or RS4.Fields(0).Value = monthnumber(7) Or RS4.Fields(0).Value = monthnumber(8) Then
                                TotalQty3 = TotalQty3 + RS4.Fields("qty").Value
                                TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                If RS4.Fields("qty").Value < 0 Then
                                    TotalAmt3 = TotalAmt3 + (RS4.Fields("taxableamt").Value * -1)
                                    TotalAmtG = TotalAmtG + (RS4.Fields("taxableamt").Value * -1)
                                Else
                                    TotalAmt3 = TotalAmt3 + RS4.Fields("taxableamt").Value
                                    TotalAmtG = TotalAmtG + RS4.Fields("taxableamt").Value
                                End If
                            ElseIf RS4.Fields(0).Value = monthnumber(9) Or RS4.Fields(0).Value = monthnumber(10) Or RS4.Fields(0).Value = monthnumber(11) Then
                                TotalQty4 = TotalQty4 + RS4.Fields("qty").Value
                                TotalQtyG = TotalQtyG + RS4.Fields("qty").Value
                                If RS4.Fields("qty").Value < 0 Then
                                    TotalAmt4 = TotalAmt4 + (RS4.Fields("taxableamt").Value * -1)
                                    TotalAmtG = TotalAmtG + (RS4.Fields("taxableamt").Value * -1)
                                Else
                                    TotalAmt4 = TotalAmt4 + RS4.Fields("taxableamt").Value
                                    TotalAmtG = TotalAmtG + RS4.Fields("taxableamt").Value
                                End If
                            End If
                        End If
                        RS4.MoveNext()
                    Loop

                End If


                ' Blanks the subgroup row buffer. tmpcolhead is left untouched, so it still holds
                ' the current top group's row.
                tmpcoltotal(0) = ""
                tmpcoltotal(1) = ""
                tmpcoltotal(2) = ""
                tmpcoltotal(3) = ""
                tmpcoltotal(4) = ""
                tmpcoltotal(5) = ""
                tmpcoltotal(6) = ""
                tmpcoltotal(7) = ""
                tmpcoltotal(8) = ""
                tmpcoltotal(9) = ""
                tmpcoltotal(10) = ""
                tmpcoltotal(11) = ""
                tmpcoltotal(12) = ""
                tmpcoltotal(13) = ""
                tmpcoltotal(14) = ""
                ord2 = 0

                ' Subgroup rows follow the top group's ShowReport. They are written even when the
                ' subgroup's own total is zero, unlike the group row, which needs a non-zero total
                ' quantity.
                If ShowReport Then
                    ' Column 0 holds the subgroup name. The columns follow the same layout and
                    ' ord2 stepping as the group row.
                    tmpcoltotal(ord2) = RS2.Fields("name").Value
                    ord2 = ord2 + 1
                    If TotalQty1 <> 0.0 Then
                        tmpcoltotal(ord2) = FormatAmount((TotalQty1 * -1), 2)

                    Else
                        tmpcoltotal(ord2) = ""
                    End If
                    ord2 = ord2 + 1
                    If ReportFilters.Item(3) = "Y" Then
                        If TotalAmt1 <> 0.0 Then
                            tmpcoltotal(ord2) = FormatAmount((TotalAmt1 * -1), 2)
                        Else
                            tmpcoltotal(ord2) = ""
                        End If
                        ord2 = ord2 + 1
                    End If
                    If TotalQty2 <> 0.0 Then
                        tmpcoltotal(ord2) = FormatAmount((TotalQty2 * -1), 2)
                    Else
                        tmpcoltotal(ord2) = ""
                    End If
                    ord2 = ord2 + 1
                    If ReportFilters.Item(3) = "Y" Then
                        If TotalAmt2 <> 0.0 Then
                            tmpcoltotal(ord2) = FormatAmount((TotalAmt2 * -1), 2)
                        Else
                            tmpcoltotal(ord2) = ""
                        End If
                        ord2 = ord2 + 1
                    End If
                    If TotalQty3 <> 0.0 Then
                        tmpcoltotal(ord2) = FormatAmount((TotalQty3 * -1), 2)
                    Else
                        tmpcoltotal(ord2) = ""
                    End If
                    ord2 = ord2 + 1
                    If ReportFilters.Item(3) = "Y" Then
                        If TotalAmt3 <> 0.0 Then
                            tmpcoltotal(ord2) = FormatAmount((TotalAmt3 * -1), 2)
                        Else
                            tmpcoltotal(ord2) = ""
                        End If
                        ord2 = ord2 + 1
                    End If
                    If TotalQty4 <> 0.0 Then
                        tmpcoltotal(ord2) = FormatAmount((TotalQty4 * -1), 2)
                    Else
                        tmpcoltotal(ord2) = ""
                    End If
                    ord2 = ord2 + 1
                    If ReportFilters.Item(3) = "Y" Then
                        If TotalAmt4 <> 0.0 Then
                            tmpcoltotal(ord2) = FormatAmount((TotalAmt4 * -1), 2)
                        Else
                            tmpcoltotal(ord2) = ""
                        End If
                        ord2 = ord2 + 1
                    End If

                    ' The subgroup's total quantity is always formatted, so a subgroup with no
                    ' sales still shows 0 in this column.
                    tmpcoltotal(ord2) = FormatAmount((TotalQtyG * -1), 2)
                    ord2 = ord2 + 1
                    If ReportFilters.Item(3) = "Y" Then
                        tmpcoltotal(ord2) = FormatAmount((TotalAmtG * -1), 2)
                        ord2 = ord2 + 1
                    End If


                    ' Passes the current top group's row buffer to enterlistparent before each
                    ' subgroup row is added. The buffer holds the same values for every subgroup
                    ' of this group.
                    enterlistparent(MastList, tmpcolhead, 0, 1, 1, 1, 0)
                    ' Subgroup rows are blue so they stand apart from the black top-group rows.
                    mainitem = New ListViewItem(tmpcoltotal)
                    mainitem.ForeColor = Color.Blue
                    ' Same tag layout as the group row, but ending with the subgroup's name. The
                    ' report key is the same for both row kinds.
                    mainitem.Tag = "SalesItemGroupWiseStandardQuarterly2" & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & RS2.Fields("name").Value & ";"
                    MastList.Items.Add(mainitem)


                End If

                RS2.MoveNext()
            Loop

            ' Moves to the next top group. The abort flag is checked again at the top of the loop
            ' before any further queries run.
            RS1.MoveNext()
        Loop

        ' Lets the list redraw once with all rows in place, including when the loop ended early
        ' through reportAbort.
        MastList.EndUpdate()

        ' Sets reportAbort to True when the run ends. The outer loop exits on that flag, so a
        ' later run writes rows only if the flag is cleared before it starts.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the window process pending messages so the hidden progress bar and the filled list
        ' are shown before control returns.
        Application.DoEvents()



    End Sub

End Class
