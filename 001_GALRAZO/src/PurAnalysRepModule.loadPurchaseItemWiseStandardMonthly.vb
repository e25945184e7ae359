' Fills a ListView with quantities and amounts summed from tran2 per item and month: a quantity
' column for each month, optional price and amount columns beside it, then totals. Captions and
' header labels come from positional ReportFilters values, and one SQL query sums quantity and
' amount per month, item and v4. Records of one item merge into a shared cell buffer, so the row
' rebuilt after each record holds every month seen so far; it is added when the next item starts
' or the records end. Column sums go into Throw_Total_Footer at the cells' own indexes.
' reportAbort, tmpentercnt and ReportReload coordinate skipping or stopping a load.
Imports ADODB

Partial Public Class PurAnalysRepModule

    ''' <summary>
    ''' Reads ReportFilters by position. Slots 0 to 2 choose items, 3 to 5 accounts and 6 to 8 MCs.
    ''' Slots 9 and 10 give the first and last month, and 11 is the master1 column shown as the item
    ''' name. Slot 12 is the unit mode (Main, Alternate or Sub), 13 and 14 switch the amount and
    ''' price columns, and 15 picks the column that supplies amounts. Labels, progress bar and list
    ''' are changed in place. Throw_Total_Footer receives per-column totals indexed like the row
    ''' cells, and ReportReload is left True once a load has started.
    ''' </summary>
    Public Sub loadPurchaseItemWiseStandardMonthly(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim RecCount As Long

        Dim MyStr As String
        Dim acctgrp As String

        ' When the refresh box is ticked and ReportReload is already True, as this method leaves
        ' it once a load has started, nothing is rebuilt. Both shared flags are set exactly as at
        ' normal completion, the progress bar is hidden, and pending messages are processed before
        ' returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so a later call with RefreshReport ticked takes the early exit
        ' above; being ByRef, this is the caller's own variable.
        ReportReload = True

        LableHading.Text = "Standard - Monthly"
        acctgrp = ""

        ' The account-group list is only read by the GROUP branch of the account condition added
        ' to the SQL later; in every other account mode it stays empty and is never used.
        If ReportFilters(3) = "GROUP" Then acctgrp = GetAcctGrpFilterStr(ReportFilters(4), False) Else acctgrp = ""

        ' Items and columns are cleared so the layout below starts at index 0. Cell 0 is the item
        ' name, cell 1 the unit, and month cells begin at 2, which TotalColIndex and the
        ' row-filling cursor both rely on. InitLable receives the header and footer labels and the
        ' footer array before they are refilled.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        InitLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' MonthCaption has 38 slots, enough for 12 months times 3 captions (36); unfilled slots
        ' stay Nothing and are skipped when columns are added. MonthNo uses slots 0 to 11 for the
        ' calendar month numbers of the twelve months counted from CompStD.
        Dim MonthShortName(24) As Object
        Dim MonthCaption(37) As Object
        Dim MonthNo(12) As Object
        Dim CompStD As Date
        Dim i As Integer
        Dim k As Integer
        Dim selectionFilter As String
        Dim TotalColIndex As Integer
        Dim ColNo As Integer

        ' CompStD is the first month of the report. The twelve MonthNo slots are counted forward
        ' from it, so slot 0 is always the start month and matches the first caption group.
        CompStD = MonthNameToDate(ReportFilters(9))
        i = 0
        k = 0
        selectionFilter = ""

        ' Comp_CompanyDateType picks which helper family turns the from and to months into a SQL
        ' date condition. The same test is repeated for the caption month numbering below, so both
        ' follow one convention.
        If Comp_CompanyDateType = DATEBOTH Then
            selectionFilter = GetDateFilterStr(ReportFilters(9), ReportFilters(10))
        Else
            selectionFilter = GetDateFilterStr2(ReportFilters(9), ReportFilters(10))
        End If

        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        ' Exactly one of these branches is expected to add the unit column, because cell 1 of
        ' every row is later filled with the unit name that matches ReportFilters(12).
        If ReportFilters(12) = "Main" Then
            MastList.Columns.Add("Main Unit", 60, HorizontalAlignment.Left)
        ElseIf ReportFilters(12) = "Alternate" Then
            MastList.Columns.Add(" Alt Unit", 60, HorizontalAlignment.Left)
        ElseIf ReportFilters(12) = "Sub" Then
            MastList.Columns.Add(" Sub Unit", 60, HorizontalAlignment.Left)
        End If

        ' Captions are built month by month from the start month to the end month. When the start
        ' is after month 3 and the end before month 4, the range crosses the year end, so it runs
        ' from the start to 12 and then from 1 to the end. Every other combination is one
        ' ascending run. Example: start 10 and end 2 gives months 10, 11, 12, 1 and 2. Start 4 and
        ' end 4 fails the first three tests, falls to the last branch and yields month 4 only.
        If Comp_CompanyDateType = DATEBOTH Then
            If ConvertMonthNumber(ReportFilters(9)) > 3 And ConvertMonthNumber(ReportFilters(10)) > 4 Then
                For i = ConvertMonthNumber(ReportFilters(9)) To ConvertMonthNumber(ReportFilters(10))
                    ' Each month contributes one group of captions, in the same order as the row
                    ' cells written later. Qty is always included. Price is added only when both
                    ' ReportFilters(13) and (14) are Y, and Amount whenever (13) is Y. A group is
                    ' therefore 1, 2 or 3 columns wide, and (14) on its own adds nothing.
                    MonthCaption(k) = GetMonthName(i) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
            ElseIf ConvertMonthNumber(ReportFilters(9)) < 4 And ConvertMonthNumber(ReportFilters(10)) < 4 Then
                For i = ConvertMonthNumber(ReportFilters(9)) To ConvertMonthNumber(ReportFilters(10))
                    MonthCaption(k) = GetMonthName(i) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
            ElseIf ConvertMonthNumber(ReportFilters(9)) > 3 And ConvertMonthNumber(ReportFilters(10)) < 4 Then
                ' Year-end wrap: the first loop covers the start month through 12, and the second
                ' continues at 1 with k still advancing, so captions stay in calendar order. Start
                ' 4 and end 3 gives twelve groups, 4 to 12 then 1 to 3; with price and amount
                ' switched on, k reaches 36.
                For i = ConvertMonthNumber(ReportFilters(9)) To 12
                    MonthCaption(k) = GetMonthName(i) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
                For i = 1 To ConvertMonthNumber(ReportFilters(10))
                    MonthCaption(k) = GetMonthName(i) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
            Else
                ' Covers the remaining ranges as one ascending run, such as start 1 and end 6
                ' (months 1 to 6) or start 4 and end 4.
                For i = ConvertMonthNumber(ReportFilters(9)) To ConvertMonthNumber(ReportFilters(10))
                    MonthCaption(k) = GetMonthName(i) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
            End If
        Else
            ' The other date type mirrors the branches above using ConvertMonthNumber2 and
            ' GetMonthNameDescp. It produces the same group sizes and order, so the column layout
            ' and the row-filling code below do not depend on which type is active.
            If ConvertMonthNumber2(ReportFilters(9)) > 3 And ConvertMonthNumber2(ReportFilters(10)) > 4 Then
                For i = ConvertMonthNumber2(ReportFilters(9)) To ConvertMonthNumber2(ReportFilters(10))
                    MonthCaption(k) = GetMonthNameDescp(i, False) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
            ElseIf ConvertMonthNumber2(ReportFilters(9)) < 4 And ConvertMonthNumber2(ReportFilters(10)) < 4 Then
                For i = ConvertMonthNumber2(ReportFilters(9)) To ConvertMonthNumber2(ReportFilters(10))
                    MonthCaption(k) = GetMonthNameDescp(i, False) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
            ElseIf ConvertMonthNumber2(ReportFilters(9)) > 3 And ConvertMonthNumber2(ReportFilters(10)) < 4 Then
                ' Same year-end wrap as in the first family: from the start month to 12, then from
                ' 1 to the end month, with k continuing across both loops.
                For i = ConvertMonthNumber2(ReportFilters(9)) To 12
                    MonthCaption(k) = GetMonthNameDescp(i, False) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
                For i = 1 To ConvertMonthNumber2(ReportFilters(10))
                    MonthCaption(k) = GetMonthNameDescp(i, False) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
            Else
                For i = ConvertMonthNumber2(ReportFilters(9)) To ConvertMonthNumber2(ReportFilters(10))
                    MonthCaption(k) = GetMonthNameDescp(i, False) & " Qty."
                    k = k + 1
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MonthCaption(k) = " Price"
                        k = k + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        MonthCaption(k) = " Amount"
                        k = k + 1
                    End If
                Next
            End If

        End If

        ' TotalColIndex starts at 2, after the name and unit columns, and gains one for each
        ' caption added, so it ends as the cell index of Total Qty. Example: three months with
        ' amount but no price give 6 captions. Month cells are then 2 to 7, Total Qty is cell 8
        ' and Total Amt is cell 9.
        TotalColIndex = 2
        For ColNo = 0 To UBound(MonthCaption)
            ' Unfilled caption slots are Nothing, so only the captions built above become columns,
            ' in the order they were built.
            If MonthCaption(ColNo) <> Nothing Then
                MastList.Columns.Add(MonthCaption(ColNo), 110, HorizontalAlignment.Right)
                TotalColIndex += 1
            End If
        Next

        ' Total Qty is always present; each row fills it at TotalColIndex with the item's quantity
        ' summed over all months.
        MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)

        ' Total Amt appears only when amounts are switched on, matching the cell each row writes
        ' at TotalColIndex + 1.
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)

        SetTheGridControlFillStyle(MastList)

        ' MonthNo holds the calendar month number of each of the twelve months from CompStD,
        ' wrapping past December. A start in month 4 gives 4, 5, ..., 12, 1, 2, 3, so slot m
        ' matches the m-th caption group. Records are matched to columns through this table, not
        ' by their month number directly.
        For i = 0 To 11
            ' MonthShortName keeps the first three letters of each month's full name from
            ' MonthName, for the same twelve months as MonthNo.
            MonthShortName(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, CompStD)), False), 1, 3)
            MonthNo(i) = (Month(DateAdd(DateInterval.Month, i, CompStD)))
        Next

        Dim rsFilt As New ADODB.Recordset
        Dim BasicAmountFilt As String
        ' amt feeds every amount and price cell. It is summed from v151 by default, and from v45
        ' when ReportFilters(15) is "Item Basic Amount". Both columns are also summed on their own
        ' as itembasicamt and Cogs.
        BasicAmountFilt = "v151"
        If ReportFilters(15) = "Item Basic Amount" Then
            BasicAmountFilt = "v45"
        End If
        MastList.View = View.Details

        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' items is the cell buffer for one row and is kept across records of the same item, so
        ' cells filled by an earlier record survive until the item changes. Its 101 slots exceed
        ' the highest cell used: with twelve three-column months that is 39 (Total Amt). ListItem
        ' holds the row built from the buffer and is replaced after each record.
        Dim items(100) As String
        Dim ListItem As New ListViewItem


        ' Repainting stays suspended until EndUpdate, which both the abort path inside the loop
        ' and the normal end call.
        MastList.BeginUpdate()


        InitLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header lines describe the active filters. ReportFilters(0), (3) and (6) hold the modes
        ' for items, accounts and MCs. Each name or group shown comes from the same slot that the
        ' matching SQL branch below uses.
        If ReportFilters(0) = "ONE" Then Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        If ReportFilters(0) = "GROUP" Then Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        If ReportFilters(0) = "ALL" Then Lbl_Header2.Text = "Item : All Items "
        If ReportFilters(0) = "SELECTED" Then Lbl_Header2.Text = "Item : Selected"
        If ReportFilters(0) = "CATEGORY" Then Lbl_Header2.Text = "Item Category : " & ReportFilters(2)

        If ReportFilters(3) = "ONE" Then Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        If ReportFilters(3) = "GROUP" Then Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        If ReportFilters(3) = "ALL" Then Lbl_Header4.Text = "Account : All Accounts "
        If ReportFilters(3) = "SELECTED" Then Lbl_Header4.Text = "Account : Selected"

        If ReportFilters(6) = "ONE" Then Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        If ReportFilters(6) = "GROUP" Then Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        If ReportFilters(6) = "ALL" Then Lbl_Header3.Text = "MC : All MCs "
        If ReportFilters(6) = "SELECTED" Then Lbl_Header3.Text = "MC : Selected"


        ' From and To are shown exactly as given in ReportFilters(9) and (10), the same values
        ' used for the date condition and the caption range.
        Lbl_Header5.Text = "From : " & (ReportFilters(9)) & " To : " & ReportFilters(10)


        ' The query is a derived table wrapped in an outer select, so the outer WHERE can drop
        ' rows whose chosen quantity sums to zero. Its first column is the month of dated. The
        ' loop reads that column by position as Fields(0), so the two DatePart spellings chosen by
        ' gDateFrom need not share a column name.
        MyStr = "select * from ( select "
        If gDateFrom = "Acc_Model" Then
            MyStr = MyStr & " DatePart('m',dated)"
        Else
            MyStr = MyStr & " DatePart(M,dated) as month"
        End If

        ' Every quantity form is summed whatever the unit mode; the loop then picks qty, altqty or
        ' subqty according to ReportFilters(12).
        MyStr = MyStr & ",mastercode1,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(" & BasicAmountFilt & ") as amt,sum(v45) as itembasicamt,sum(v151) as Cogs"
        ' ReportFilters(11) is placed as the column expression selected from master1. It decides
        ' what text appears as the item name, and through the outer ORDER BY it also sets the row
        ' order.
        MyStr = MyStr & " , (select " & ReportFilters(11) & " as name from master1 where code=tran2.mastercode1) as itemname"
        ' mainunit is looked up from the v4 on the tran2 row, whereas altunit and subunit come
        ' from v4 and v8 on the item's own master1 record. Because v4 is also a grouping column,
        ' it is a single value on each result row.
        MyStr = MyStr & " , (select name from master1 where code=tran2.v4) as mainunit "
        MyStr = MyStr & " , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
        MyStr = MyStr & " , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
        MyStr = MyStr & " from tran2"

        ' selectionFilter is appended after a literal AND, so it must be a complete condition on
        ' its own.
        MyStr = MyStr & " where vchtype in (2,10) and trantype=1 and " & selectionFilter & "  "
        If ReportFilters(0) = "ONE" Then
            ' Single quotes in the name are doubled before it is embedded in the string literal.
            ' The item is matched by either name or alias among mastertype 6 records.
            MyStr = MyStr & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The literal -1 is written directly after the helper's string to close the IN list;
            ' if the helper returns an empty string, the list is just (-1).
            MyStr = MyStr & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemGrpFilterStr(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            MyStr = MyStr & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedItem is a shared string inserted verbatim as the IN list, so it must
            ' already be a comma-separated list of item codes when the report runs.
            MyStr = MyStr & " and mastercode1 in (" & TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' The category name is turned into a code through MasterName2Code with 121 and 0 as
            ' passed here. Items are kept when mastercategory links them to that code.
            MyStr = MyStr & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & AppGlobals.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If

        ' Account modes restrict rows by vchcode to vouchers whose tran1 v1 is one of the chosen
        ' accounts (mastertype 2). The ONE branch also requires vchtype 2 inside that subquery.
        ' ALL adds no condition because no branch handles it.
        If ReportFilters(3) = "ONE" Then
            MyStr = MyStr & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "')) " _
                & "and vchtype=2  )  "
        ElseIf ReportFilters(3) = "GROUP" Then
            ' acctgrp was built from ReportFilters(4) at the start of the method; the -1 written
            ' after it closes the IN list, as in the item group filter.
            MyStr = MyStr & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & acctgrp & " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            ' TempSelectedAccount, like TempSelectedItem, is inserted verbatim as a list of codes,
            ' here matched against tran1 v1.
            MyStr = MyStr & " and  vchcode in (select vchcode  from tran1 where v1 in (" & TempSelectedAccount & ")) "
        End If

        ' The MC condition works on mastercode2 against mastertype 11 records, with the same
        ' name-or-alias matching, quote doubling and -1 list closure as the item condition.
        If ReportFilters(6) = "ONE" Then
            MyStr = MyStr & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias='" & Replace(ReportFilters(8), "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            MyStr = MyStr & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMcList(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            MyStr = MyStr & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            MyStr = MyStr & "  and mastercode2 in (" & TempSelectedMC & ") "
        End If


        ' Grouping includes v4, so one item can yield several result rows for the same month. The
        ' loop adds them into the same month cell with += rather than overwriting.
        If gDateFrom = "Acc_Model" Then
            MyStr = MyStr & " group by DatePart('m',dated) ,mastercode1 ,v4 "
        Else
            MyStr = MyStr & " group by DatePart(M,dated) ,mastercode1 ,v4 "
        End If


        ' Only the quantity of the chosen unit mode must be non-zero. Ordering by itemname keeps
        ' records of one item next to each other, which the item-change test in the loop depends
        ' on. Records are not ordered by month, so an item's months can arrive in any order, and
        ' each lands in its own slot.
        If ReportFilters(12) = "Main" Then
            MyStr = MyStr & " ) as v where v.qty <> 0  order by itemname "
        ElseIf ReportFilters(12) = "Alternate" Then
            MyStr = MyStr & " ) as v where v.altqty <> 0  order by itemname "
        ElseIf ReportFilters(12) = "Sub" Then
            MyStr = MyStr & " ) as v where v.subqty <> 0  order by itemname "
        End If

        ' Runs the finished statement; the loop below relies on RecordCount for progress and on
        ' forward navigation with MoveNext.
        rsFilt = QueryExecutor.RunSqlQueryReturn(MyStr, 1)

        Dim itemname As String
        itemname = ""
        Dim tmpQty As Double
        Dim TmpAltQty As Double
        Dim valAdded As Integer
        ' noItems counts items started and is 0 only before the first record, which is how the
        ' loop knows there is no previous row to add yet.
        Dim noItems As Integer
        ' Per-month accumulators indexed by MonthNo slot. Itemqty, itemaltqty and itemSubqty hold
        ' the current item's running quantity in each unit, and Itemtotal holds its running
        ' amount; together they give that month's price.
        Dim Itemqty(12) As Double
        Dim itemaltqty(12) As Double
        Dim itemSubqty(12) As Double
        Dim Itemtotal(12) As Double
        ' GrandTotalQty and GrandTotalAmt sum the finished items. Totalqty and Totalamt are the
        ' current item's running totals across all its months.
        Dim GrandTotalAmt As Double
        Dim GrandTotalQty As Double
        Dim Totalqty As Double
        Dim Totalamt As Double
        ' A sentinel code held before the first record, so the first record always counts as a new
        ' item. It fits in a Long and is tested again after the loop to tell whether any record
        ' was processed.
        Dim MastCode1 As Long = -999999999999999999
        Dim Price As Object
        Dim temp As Integer
        Dim index As Integer
        ' RecCount starts at 1, so the first record already moves the progress bar.
        RecCount = 1
        index = 0

        ' With an empty result no row and no footer totals are produced; the recordset is still
        ' closed below.
        If rsFilt.RecordCount <> 0 Then

            Do While Not rsFilt.EOF

                ' The shared reportAbort flag is checked once per record. When it is True, the
                ' method leaves at once, and the pending row and grand totals are never added. It
                ' must be False on entry for any record to be shown, since this method only ever
                ' sets it to True.
                If reportAbort = True Then
                    MastList.EndUpdate()
                    rsFilt.Close()
                    PrgressBar.Visible = False
                    Exit Sub
                End If

                ' Progress is the share of records reached: with 4 records the bar reads 25, 50,
                ' 75 and 100.
                PrgressBar.Value = RecCount / rsFilt.RecordCount * 100
                RecCount += 1


                ' A change of mastercode1 closes the previous item: its finished ListItem is added
                ' and its totals join the grand totals. On the very first record noItems is still
                ' 0, so there is nothing to add.
                If MastCode1 <> rsFilt.Fields("mastercode1").Value Then
                    If noItems <> 0 Then
                        MastList.Items.Add(ListItem)
                        GrandTotalQty += Totalqty
                        GrandTotalAmt += Totalamt
                    End If

                    ' The whole row buffer is blanked, so cells for months this new item never
                    ' reaches stay empty instead of showing the previous item's figures. Slots 0
                    ' to 40 cover every cell a row can use.
                    items(0) = ""
                    items(1) = ""
                    items(2) = ""
                    items(3) = ""
                    items(4) = ""
                    items(5) = ""
                    items(6) = ""
                    items(7) = ""
                    items(8) = ""
                    items(9) = ""
                    items(10) = ""
                    items(11) = ""
                    items(12) = ""
                    items(13) = ""
                    items(14) = ""
                    items(15) = ""
                    items(16) = ""
                    items(17) = ""
                    items(18) = ""
                    items(19) = ""
                    items(20) = ""
                    items(21) = ""
                    items(22) = ""
                    items(23) = ""
                    items(24) = ""
                    items(25) = ""
                    items(26) = ""
                    items(27) = ""
                    items(28) = ""
                    items(29) = ""
                    items(30) = ""
                    items(31) = ""
                    items(32) = ""
                    items(33) = ""
                    items(34) = ""
                    items(35) = ""
                    items(36) = ""
                    items(37) = ""
                    items(38) = ""
                    items(39) = ""
                    items(31) = ""
                    items(32) = ""
                    items(33) = ""
                    items(34) = ""
                    items(35) = ""
                    items(36) = ""
                    items(37) = ""
                    items(38) = ""
                    items(39) = ""
                    items(40) = ""
                    tmpQty = 0
                    TmpAltQty = 0
                    Totalqty = 0
                    Totalamt = 0
                    ' Only the accumulator of the active unit mode is reset, since it is the only
                    ' one read or written for the rest of the run. Itemtotal is always reset
                    ' because every mode adds amounts to it.
                    For temp = 0 To 11
                        If ReportFilters(12) = "Main" Then
                            Itemqty(temp) = 0
                        ElseIf ReportFilters(12) = "Alternate" Then
                            itemaltqty(temp) = 0
                        ElseIf ReportFilters(12) = "Sub" Then
                            itemSubqty(temp) = 0
                        End If
                        Itemtotal(temp) = 0
                    Next
                    noItems += 1
                End If
                ' index is the cell cursor. It restarts at 0 for every record because each record
                ' walks the full layout (name, unit, then all twelve month groups), stepping past
                ' groups it does not fill.
                index = 0
                ''For itemname
                items(index) = rsFilt.Fields("itemname").Value
                index += 1

                ' Cell 1 gets the unit name of the active mode, taken from the column the query
                ' fetched for it.
                If ReportFilters(12) = "Main" Then
                    items(index) = rsFilt.Fields("mainunit").Value
                ElseIf ReportFilters(12) = "Alternate" Then
                    items(index) = rsFilt.Fields("altunit").Value
                ElseIf ReportFilters(12) = "Sub" Then
                    items(index) = rsFilt.Fields("subunit").Value
                End If

                index += 1
                Price = 0

                ' the Check For the Month No And Displying The items Qty in Month Wise
                If rsFilt.Fields(0).Value = MonthNo(0) Then
                    ' Month slot 0, the start month. The record's amount is added to the slot's
                    ' running total before the quantity, because the price computed next divides
                    ' the accumulated amount by the accumulated quantity of the same slot. The
                    ' cells show the item's running values, while the footer receives only this
                    ' record's own quantity and amount.
                    Itemtotal(0) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(0) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(0), InventorySettings.QtyDecimal)
                        ' A blank footer entry is seeded with 0 so CDbl can convert it. The footer
                        ' at this index then grows by the record's quantity, which builds the
                        ' column sum over all items.
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        ' Price is the month's average so far: amounts 300 and 200 over quantities
                        ' 10 and 10 give 500 / 20 = 25. A zero accumulated quantity gives 0
                        ' instead of a division.
                        If Not Itemqty(0) = 0 Then
                            Price = Itemtotal(0) / Itemqty(0)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(0) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(0), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        ' Totalqty sums the alternate quantities here, so Total Qty is in the same
                        ' unit as the month cells of this mode.
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(0) = 0 Then
                            Price = Itemtotal(0) / itemaltqty(0)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(0) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(0), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(0) = 0 Then
                            Price = Itemtotal(0) / itemSubqty(0)
                        Else
                            Price = 0
                        End If
                    End If

                    ' Cells after the quantity follow the caption order: price only when both
                    ' flags are Y, then amount whenever ReportFilters(13) is Y. Price uses the
                    ' quantity decimals and amount uses the currency decimals. The footer price
                    ' entry adds each record's Price, so it holds a sum of prices rather than an
                    ' average.
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If

                        items(index) = FormatDecimal(Itemtotal(0), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If

                Else
                    ' A record from another month still moves index past this slot's whole group
                    ' (1, 2 or 3 cells), so later months land in their own columns. The width
                    ' skipped here follows the same rules as the caption groups built earlier.
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 1, the month after the start. Its quantity cell is 2 plus the group width:
                ' cell 3 with quantity only, cell 4 with quantity and amount, cell 5 with price
                ' too.
                If rsFilt.Fields(0).Value = MonthNo(1) Then
                    Itemtotal(1) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(1) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(1), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(1) = 0 Then
                            Price = Itemtotal(1) / Itemqty(1)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(1) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(1), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(1) = 0 Then
                            Price = Itemtotal(1) / itemaltqty(1)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(1) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(1), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(1) = 0 Then
                            Price = Itemtotal(1) / itemSubqty(1)
                        Else
                            Price = 0
                        End If
                    End If

                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(1), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 2 begins at cell 2 + 2 × width; with three-column groups that puts quantity
                ' in cell 8, price in 9 and amount in 10.
                If rsFilt.Fields(0).Value = MonthNo(2) Then
                    Itemtotal(2) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(2) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(2), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(2) = 0 Then
                            Price = Itemtotal(2) / Itemqty(2)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(2) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(2), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(2) = 0 Then
                            Price = Itemtotal(2) / itemaltqty(2)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(2) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(2), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(2) = 0 Then
                            Price = Itemtotal(2) / itemSubqty(2)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(2), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 3 starts at cell 2 + 3 × width. With a start in month 4, MonthNo(3) is 7,
                ' so only records whose first field is 7 enter this block.
                If rsFilt.Fields(0).Value = MonthNo(3) Then
                    Itemtotal(3) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(3) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(3), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(3) = 0 Then
                            Price = Itemtotal(3) / Itemqty(3)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(3) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(3), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(3) = 0 Then
                            Price = Itemtotal(3) / itemaltqty(3)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(3) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(3), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(3) = 0 Then
                            Price = Itemtotal(3) / itemSubqty(3)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(3), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 4: with a start in month 10, MonthNo(4) is 2, because the twelve slots wrap
                ' past December, so month-2 records fill this group.
                If rsFilt.Fields(0).Value = MonthNo(4) Then
                    Itemtotal(4) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(4) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(4), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(4) = 0 Then
                            Price = Itemtotal(4) / Itemqty(4)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(4) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(4), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(4) = 0 Then
                            Price = Itemtotal(4) / itemaltqty(4)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(4) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(4), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(4) = 0 Then
                            Price = Itemtotal(4) / itemSubqty(4)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(4), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 5 starts at cell 2 + 5 × width; with quantity and amount per month, that
                ' puts quantity in cell 12 and amount in cell 13.
                If rsFilt.Fields(0).Value = MonthNo(5) Then
                    Itemtotal(5) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(5) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(5), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(5) = 0 Then
                            Price = Itemtotal(5) / Itemqty(5)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(5) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(5), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(5) = 0 Then
                            Price = Itemtotal(5) / itemaltqty(5)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(5) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(5), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(5) = 0 Then
                            Price = Itemtotal(5) / itemSubqty(5)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(5), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 6 is reached by every record: a record that matched an earlier slot still
                ' passes through here and only advances index.
                If rsFilt.Fields(0).Value = MonthNo(6) Then
                    Itemtotal(6) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(6) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(6), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(6) = 0 Then
                            Price = Itemtotal(6) / Itemqty(6)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(6) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(6), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(6) = 0 Then
                            Price = Itemtotal(6) / itemaltqty(6)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(6) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(6), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(6) = 0 Then
                            Price = Itemtotal(6) / itemSubqty(6)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(6), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 7: with a start in month 6, MonthNo(7) is 1; with quantity-only groups its
                ' cell is 9.
                If rsFilt.Fields(0).Value = MonthNo(7) Then
                    Itemtotal(7) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(7) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(7), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(7) = 0 Then
                            Price = Itemtotal(7) / Itemqty(7)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(7) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(7), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(7) = 0 Then
                            Price = Itemtotal(7) / itemaltqty(7)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(7) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(7), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(7) = 0 Then
                            Price = Itemtotal(7) / itemSubqty(7)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(7), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 8 starts at cell 2 + 8 × width. Its Totalqty and Totalamt additions, like
                ' those of every slot, feed the total cells written after the twelfth slot.
                If rsFilt.Fields(0).Value = MonthNo(8) Then
                    Itemtotal(8) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(8) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(8), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(8) = 0 Then
                            Price = Itemtotal(8) / Itemqty(8)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(8) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(8), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(8) = 0 Then
                            Price = Itemtotal(8) / itemaltqty(8)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(8) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(8), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(8) = 0 Then
                            Price = Itemtotal(8) / itemSubqty(8)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(8), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 9 is the tenth month from the start; with a start in month 4, MonthNo(9) is
                ' 1, so month-1 records land here.
                If rsFilt.Fields(0).Value = MonthNo(9) Then
                    Itemtotal(9) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(9) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(9), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(9) = 0 Then
                            Price = Itemtotal(9) / Itemqty(9)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(9) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(9), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(9) = 0 Then
                            Price = Itemtotal(9) / itemaltqty(9)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(9) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(9), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(9) = 0 Then
                            Price = Itemtotal(9) / itemSubqty(9)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(9), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 10 begins at cell 32 when every month has three columns (2 + 10 × 3).
                If rsFilt.Fields(0).Value = MonthNo(10) Then
                    Itemtotal(10) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(10) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(10), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(10) = 0 Then
                            Price = Itemtotal(10) / Itemqty(10)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(10) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(10), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(10) = 0 Then
                            Price = Itemtotal(10) / itemaltqty(10)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(10) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(10), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(10) = 0 Then
                            Price = Itemtotal(10) / itemSubqty(10)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(10), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' Slot 11, the last of the twelve. With three-column groups its quantity is cell
                ' 35 and its amount cell 37, and index ends at 38. That is where TotalColIndex
                ' points when all twelve months have captions.
                If rsFilt.Fields(0).Value = MonthNo(11) Then
                    Itemtotal(11) += rsFilt.Fields("amt").Value
                    If ReportFilters(12) = "Main" Then
                        Itemqty(11) += rsFilt.Fields("qty").Value
                        items(index) = FormatDecimal(Itemqty(11), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("qty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("qty").Value
                        If Not Itemqty(11) = 0 Then
                            Price = Itemtotal(11) / Itemqty(11)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        itemaltqty(11) += rsFilt.Fields("altqty").Value
                        items(index) = FormatDecimal(itemaltqty(11), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("altqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("altqty").Value
                        If Not itemaltqty(11) = 0 Then
                            Price = Itemtotal(11) / itemaltqty(11)
                        Else
                            Price = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        itemSubqty(11) += rsFilt.Fields("subqty").Value
                        items(index) = FormatDecimal(itemSubqty(11), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("subqty").Value), InventorySettings.QtyDecimal)
                        index += 1
                        Totalqty += rsFilt.Fields("subqty").Value
                        If Not itemSubqty(11) = 0 Then
                            Price = Itemtotal(11) / itemSubqty(11)
                        Else
                            Price = 0
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            items(index) = FormatDecimal(CDbl(Price), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                            Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(Price), InventorySettings.QtyDecimal)
                            index += 1
                        End If
                        items(index) = FormatDecimal(Itemtotal(11), gAccSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                        Throw_Total_Footer(index) = FormatDecimal(CDbl(Throw_Total_Footer(index)) + CDbl(rsFilt.Fields("amt").Value), gAccSetting.CurrencyDecimalPlace)
                        index += 1
                        Totalamt += rsFilt.Fields("amt").Value
                    End If
                Else
                    index += 1
                    If ReportFilters(13) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            index += 1
                        End If
                        index += 1
                    End If
                End If

                ' valAdded counts records that start a new item. MastCode1 still holds the
                ' previous record's code here, because it is updated only at the end of the
                ' record.
                If MastCode1 <> rsFilt.Fields("mastercode1").Value Then
                    valAdded += 1
                End If

                ' The total cells are rewritten on every record from the item's running totals, so
                ' the last record of an item leaves its complete totals in the row.
                items(TotalColIndex) = FormatDecimal(Totalqty, InventorySettings.QtyDecimal)
                If ReportFilters(13) = "Y" Then
                    items(TotalColIndex + 1) = FormatDecimal(Totalamt, gAccSetting.CurrencyDecimalPlace)
                End If
                ' Called for every record with the buffer as it now stands and the item's
                ' mastercode1, before the ListViewItem is rebuilt from the same buffer.
                AddSubTotalRowInListView(MastList, items, 0, 1, 1, 1, rsFilt.Fields("mastercode1").Value)

                ' Rebuilt after each record from the shared buffer, so an item's row grows month
                ' by month. Example with a start in month 4 and amount columns: a month-4 record
                ' with quantity 10 and amount 100 fills cells 2 and 3. The same item's month-5
                ' record, quantity 5 and amount 60, skips slot 0 (index 2 to 4) and fills cells 4
                ' and 5, while cells 2 and 3 keep 10 and 100. The row then shows both months, with
                ' Total Qty 15 and Total Amt 160.
                ListItem = New ListViewItem(items)

                'To Add Tag Value in Listview for Item Drill - Down
                ListItem.Tag = "ItemPurchaseTrans;" & AppGlobals.MasterCode2Name(rsFilt.Fields("mastercode1").Value) & ";"
                ' The drill-down Tag is "ItemPurchaseTrans;", then the item name from
                ' MasterCode2Name, then every filter from index 3 to the end, each followed by a
                ' semicolon; filters 0 to 2 are not included.
                For i = 3 To ReportFilters.Count - 1
                    ListItem.Tag = ListItem.Tag & ReportFilters(i) & ";"
                Next
                ' Updated only after the record is fully processed, so the next record's
                ' item-change test and valAdded check compare against this record.
                MastCode1 = rsFilt.Fields("mastercode1").Value
                rsFilt.MoveNext()

            Loop
            ' After the loop, the last item's totals have not yet joined the grand totals, since
            ' that happens only when a following item starts. With the ONE item filter the grand
            ' totals are taken from that item alone; otherwise its totals are added. The sentinel
            ' test skips this when no record was processed.
            If Not MastCode1 = -999999999999999999 Then
                If ReportFilters(0) = "ONE" Then
                    GrandTotalQty = Totalqty
                    GrandTotalAmt = Totalamt
                Else
                    GrandTotalQty += Totalqty
                    GrandTotalAmt += Totalamt
                End If
            End If

            ' The Total Qty and Total Amt footer entries are overwritten with the grand totals,
            ' rather than accumulated per record like the month entries. The Total Amt entry is
            ' set even when that column is not shown.
            If Len(Trim(Throw_Total_Footer(TotalColIndex))) = 0 Then Throw_Total_Footer(TotalColIndex) = 0
            Throw_Total_Footer(TotalColIndex) = FormatDecimal(CDbl(GrandTotalQty), InventorySettings.QtyDecimal)
            If Len(Trim(Throw_Total_Footer(TotalColIndex + 1))) = 0 Then Throw_Total_Footer(TotalColIndex + 1) = 0
            Throw_Total_Footer(TotalColIndex + 1) = FormatDecimal(CDbl(GrandTotalAmt), gAccSetting.CurrencyDecimalPlace)

            ' The last item's row still has to be added here, because inside the loop rows are
            ' added only when the next item begins.
            MastList.Items.Add(ListItem)
        End If
        ' The recordset is closed on every path that reaches this point, including an empty
        ' result.
        rsFilt.Close()

        MastList.EndUpdate()
        ' Completion leaves both shared flags True, the same state the early exit at the top
        ' produces, and hides the progress bar. DoEvents lets the list and labels repaint before
        ' control returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
