' Builds an item-by-month report in a ListView from the tran2 lines with vchtype 2 and trantype 1,
' using the twelve months that start at the company's books-from date. One aggregated SQL query
' returns a row per item, month number and v4. The loop then folds those rows into one list row
' per item: each month's figures go into that month's column slots, and running quantity and
' amount totals are kept for the item. An item's row is added to the list only when the next item
' begins, or after the last record. Column totals build up in parallel in Throw_Total_Footer,
' whose slots use the same indexes as the list columns. ReportFilters drives the filters, the
' unit, the column layout and the header text, so the same filter values shape both the columns
' and the cells.
Imports System.Math
Imports ADODB
Partial Public Class PurAnalysRepModule

    ''' <summary>
    ''' Fills MastList, the header labels and the footer totals. The positions of ReportFilters are
    ''' read as follows: 0 is the item scope (ONE, GROUP, ALL, SELECTED, CATEGORY), 1 the item group
    ''' and 2 the item or category name. 3 is the account scope, 4 its group and 5 its name. 6 is
    ''' the MC scope, 7 its group and 8 its name. 9 and 10 are the date range. 11 is the SQL
    ''' expression for the item's display name. 12 is the unit (Main, Alternate, Sub). 13 is Y or N
    ''' for amounts, 14 is Y for prices and 15 is the amount basis.
    ''' </summary>
    Sub loadPurchaseItemWiseStandardMonthly_0033(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts records as they are processed, starting at 1, so that the progress bar reaches
        ' 100 on the last record.
        Dim reportcounter As Long
        ' When RefreshReport is ticked and ReportReload is already True from an earlier build, the
        ' call only marks the report as finished and returns, so the current list stays on screen.
        ' When RefreshReport is not ticked, the report is always rebuilt.
        If RefreshReport.Checked Then
            If ReportReload = True Then
                ' These are the same end-state steps the method takes after a full build (flags
                ' set, progress bar hidden), so the early return leaves the same state as a
                ' completed report.
                AppGlobals.tmpentercnt = True
                AppGlobals.reportAbort = True
                PrgressBar.Visible = False
                ' Lets pending window messages run so that the hidden progress bar is repainted
                ' before control goes back to the caller.
                Application.DoEvents()
                Exit Sub
            End If
        End If
        ' Records that a build has taken place. ReportReload is passed ByRef, so the caller's flag
        ' changes, and the next call with RefreshReport ticked takes the early return above.
        ReportReload = True

        ' Fixed heading for this report layout; it does not depend on any filter.
        LableHading.Text = "Standard - Monthly"
        Dim TmpGroupCode As String = ""
        ' The account group list is fetched here, before the SQL is built. Only the account GROUP
        ' filter below uses it; for other account scopes it stays empty and is never added to the
        ' query.
        If ReportFilters(3) = "GROUP" Then
            TmpGroupCode = getAccountGroupList(ReportFilters(4), False)
        End If
        ' Both rows and columns are removed, because the column set depends on ReportFilters(13)
        ' and (14) and can differ from the previous run. Refresh shows the emptied list before the
        ' slower query runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Resets the four header labels, the four footer labels and the Throw_Total_Footer slots
        ' before any new values are written into them.
        ClearHeadFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' MothName holds the three-letter column captions and MothCode the month numbers, both in
        ' books order. Index 12 is allocated but only 0 to 11 are filled and read.
        Dim MothName(12) As Object, MothCode(12) As Object, CrDate As Date
        ' The twelve report months start at the company's books-from date rather than at January,
        ' so column order follows the books year.
        CrDate = AppGlobals.Comp_BooksFrom
        For i As Integer = 0 To 11
            ' Example: with books starting in April, i = 0 takes the first three letters of
            ' MonthName(4), and i = 9 crosses into the next year and gives MonthName(1). MonthName
            ' follows the current culture, so captions appear in the user's language.
            MothName(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, CrDate))), 1, 3)
            ' With an April start, MothCode becomes 4, 5, … 12, 1, 2, 3. Twelve consecutive months
            ' cover every month number exactly once, so any month DatePart returns matches exactly
            ' one index, and that index selects the column block in the loop.
            MothCode(i) = Month(DateAdd(DateInterval.Month, i, CrDate))
        Next



        Dim dateCondition As String = ""
        ' Turns the raw date range in ReportFilters(9) and (10) into SQL condition text. A
        ' FiscalYear company uses checkYearCondition and any other date type uses
        ' checkBooksDateCondition. The result is joined into the WHERE clause after an AND.
        If AppGlobals.Comp_CompanyDateType = FiscalYear Then
            dateCondition = checkYearCondition(ReportFilters(9), ReportFilters(10))
        Else
            dateCondition = checkBooksDateCondition(ReportFilters(9), ReportFilters(10))
        End If


        ' Will hold the aggregated rows; the recordset returned by QueryExecutor replaces it
        ' before it is read.
        Dim dtMaster As New Recordset
        ' Column order here must match the MyRow and Throw_Total_Footer indexes used in the loop:
        ' 0 is the name, 1 the unit, then each month's block, then the totals.
        MastList.Columns.Add("Item Name", 180, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
        ' Each month adds Qty, then Price only when both ReportFilters(13) and (14) are Y, then
        ' Amt when (13) is Y. A month block is therefore 3, 2 or 1 columns wide, and month i
        ' starts at index 2 + 3i, 2 + 2i or 2 + i. The loop's index arithmetic follows the same
        ' rule.
        MastList.Columns.Add(MothName(0) & " Qty.", 70, HorizontalAlignment.Right)
        ' A Price column never appears without amounts: ReportFilters(14) has no effect unless
        ' (13) is Y, and the loop's branches check the same pair.
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(1) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(2) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(3) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(4) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(5) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(6) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(7) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(8) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(9) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(10) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MothName(11) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then MastList.Columns.Add("Price", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
        ' The totals come after the last month. With prices and amounts, Total Qty is at index 38
        ' and Total Amt at 39. With amounts only, they are at 26 and 27. With quantities only,
        ' Total Qty is at 14 and there is no amount total. That gives 40, 28 or 15 columns.
        MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)

        ' Chooses which tran2 column is summed as amt, the figure used for every Amt cell and
        ' every rate: v151 unless ReportFilters(15) is exactly "Item Basic Amount", in which case
        ' v45.
        Dim cogsfield As String = "v151"
        If ReportFilters(15) = "Item Basic Amount" Then cogsfield = "v45"
        ' Details view is needed for the added columns and subitems to be displayed. Grid lines
        ' and full-row selection only affect appearance.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called after all columns have been created, so that widths stored under this report's
        ' key are applied to the complete, final column set.
        setColumnWidth("PurchaseItemWiseStandardMonthly", MastList)

        ' Working buffer for one list row, indexed exactly like the columns. It has room for 101
        ' cells, while the loop clears indexes 0 to 40 and writes no higher than 39.
        Dim MyRow(100) As String
        ' Holds the list row most recently built from MyRow. It is added to MastList only when the
        ' item changes, or once after the last record.
        Dim ItemListView As New ListViewItem
        ClearHeadFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Header 2 describes the item scope. An unrecognised scope value leaves the label as
        ' cleared above.
        If ReportFilters(0) = "ONE" Then
            ' For ONE the item name is taken from ReportFilters(2), the same value used to match
            ' name or alias in the SQL.
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Item : All Items "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item : Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
        End If
        ' Header 4 describes the account scope. ALL adds no SQL condition below, which is the same
        ' effect as an unrecognised value.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Account : All Accounts "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Account : Selected"
        End If
        ' Header 3 describes the MC scope, read from ReportFilters(6) to (8), matching the
        ' mastercode2 filter added to the query.
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected"
        End If
        ' Shows the date strings exactly as passed, not the SQL condition built from them.
        Lbl_Header5.Text = "From : " & ReportFilters(9) & " To : " & ReportFilters(10)

        ' The query is an aggregate wrapped in select * from (...) as v. The wrapper lets the
        ' outer WHERE test the summed quantity aliases and lets ORDER BY use the itemname alias.
        Dim sqlQry As String = "select "
        sqlQry &= "* from ( "
        sqlQry &= "select "
        ' The month expression is written in two SQL dialects chosen by DatabaseType. The
        ' Acc_Model form has no alias, which works because the loop reads the month by position as
        ' Fields(0). The month must therefore stay the first selected column.
        If DatabaseType = "Acc_Model" Then
            sqlQry &= " DatePart('m',dated)"
        Else
            sqlQry &= " DatePart(M,dated) as month"
        End If
        ' Sums per group. qty, altqty and subqty are the three unit quantities (v145, v146, v147).
        ' amt is the column picked by cogsfield. itembasicamt and Cogs are v45 and v151 summed
        ' regardless of that choice.
        sqlQry &= ",mastercode1,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(" & cogsfield & ") as amt,sum(v45) as itembasicamt,sum(v151) as Cogs"
        ' ReportFilters(11) is inserted as a column expression over master1, so it decides the
        ' text the report shows as the item name and the text the rows are sorted by.
        sqlQry &= " , (select " & ReportFilters(11) & " as name from master1 where code=tran2.mastercode1) as itemname"
        ' mainunit is the name of the master referenced by the line's own v4, which is also one of
        ' the GROUP BY columns.
        sqlQry &= " , (select name from master1 where code=tran2.v4) as mainunit "
        ' altunit comes from the item master's v4 and subunit from its v8, each through a nested
        ' lookup. ReportFilters(12) later decides which of the three unit names is displayed.
        sqlQry &= " , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
        sqlQry &= " , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
        sqlQry &= " from tran2"
        ' Only tran2 lines with vchtype 2 and trantype 1 that satisfy the date condition are
        ' aggregated. Every optional filter below is added as a further AND.
        sqlQry &= " where vchtype=2 and trantype=1 and " & dateCondition & "  "

        ' Item scope: ALL adds nothing. The other scopes restrict mastercode1 to a set of codes.
        If ReportFilters(0) = "ONE" Then
            ' Matches on either name or alias among master1 rows of mastertype 6. Single quotes in
            ' the text are doubled, so a name containing an apostrophe stays inside the SQL string
            ' literal.
            sqlQry &= " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The literal -1 is appended directly after the helper's text, so that text must be
            ' empty or end with a comma. For example, a result of 5,7, gives parentgrp in
            ' (5,7,-1).
            sqlQry &= " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & getItemGroupList(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            sqlQry &= ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' AppGlobals.TempSelectedItem is pasted in unchanged as the IN list. It must already
            ' hold a comma-separated list of codes when this method runs.
            sqlQry &= " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' Category scope looks up the code for the name in ReportFilters(2) through
            ' MasterData.MasterName2Code, then keeps items linked to that code in mastercategory.
            sqlQry &= " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If

        ' Account filters go through the voucher header. A line qualifies when its vchcode appears
        ' in tran1 with a v1 that matches the account condition.
        If ReportFilters(3) = "ONE" Then
            ' For ONE, the account is matched by name or alias among mastertype 2 masters, with
            ' quotes doubled as for items. The tran1 row must also have vchtype 2.
            sqlQry &= " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "')) and vchtype=2  )  "
        ElseIf ReportFilters(3) = "GROUP" Then
            ' Uses the list fetched at the start of the method, with the same rule that the text
            ' ends in a comma before -1 is appended.
            sqlQry &= " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & TmpGroupCode & " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            ' AppGlobals.TempSelectedAccount is used unchanged as the IN list of tran1.v1 values.
            sqlQry &= " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
        End If

        ' MC scope restricts mastercode2 in the same way, against mastertype 11 masters. ALL adds
        ' nothing.
        If ReportFilters(6) = "ONE" Then
            sqlQry &= " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias='" & Replace(ReportFilters(8), "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            ' The list from getMCList is closed with -1, following the same convention as the item
            ' group case.
            sqlQry &= "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & getMCList(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            sqlQry &= ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            ' AppGlobals.TempSelectedMC supplies the selected MC codes as an IN list.
            sqlQry &= "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If

        ' Groups by month number, item and the line's v4. An item can therefore return several
        ' rows, and more than one for the same month if v4 differs. The year is not part of the
        ' key, so when the date range spans more than twelve months, lines from the same calendar
        ' month of different years are summed together.
        If DatabaseType = "Acc_Model" Then
            sqlQry &= " group by DatePart('m',dated) ,mastercode1 ,v4 "
        Else
            sqlQry &= " group by DatePart(M,dated) ,mastercode1 ,v4 "
        End If



        ' Drops groups whose quantity in the chosen unit is zero, and sorts by the displayed item
        ' name. The loop starts a new list row whenever mastercode1 changes, so it depends on one
        ' item's rows arriving next to each other in this order.
        If ReportFilters(12) = "Main" Then
            sqlQry &= " ) as v where v.qty <> 0  order by itemname "
        ElseIf ReportFilters(12) = "Alternate" Then
            sqlQry &= " ) as v where v.altqty <> 0  order by itemname "
        ElseIf ReportFilters(12) = "Sub" Then
            sqlQry &= " ) as v where v.subqty <> 0  order by itemname "
        End If
        ' Runs the finished SQL text and returns an ADODB recordset, which the loop walks from
        ' start to EOF.
        dtMaster = QueryExecutor.RunSqlQueryReturn(sqlQry, 1)
        Dim TmpSupGroup As String = String.Empty
        Dim Tmpama As Double = 0.0
        Dim Tmpnrm As Double = 0.0
        Dim count1 As Double = 0.0
        Dim amtcount1 As Double = 0.0
        ' Sentinel meaning no item has been seen yet. The first record always differs from it,
        ' which starts the first row without adding an empty one.
        Dim ItemCode As Long = 999999999999999999
        Dim SupName As Object = ""
        ' Progress counting starts at 1 because the bar is updated before the counter is
        ' incremented.
        reportcounter = 1
        ' An empty result skips both the loop and the final add, leaving MastList with its columns
        ' but no rows.
        If dtMaster.RecordCount <> 0 Then
            While Not dtMaster.EOF
                ' AppGlobals.reportAbort lets other code stop the build between records. It must
                ' be False on entry, because this method itself sets it True on exit. Leaving here
                ' skips the final add and leaves the progress bar visible.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                ' Percentage of records processed. With 40 records, the 10th record gives 10 / 40
                ' × 100 = 25 and the last gives 100. The division is in Double, so integer
                ' truncation does not distort the value.
                PrgressBar.Value = (CDbl(reportcounter) / dtMaster.RecordCount) * 100
                reportcounter = reportcounter + 1
                ' Item boundary. When mastercode1 differs from the previous record's, the previous
                ' item's finished row is added and the per-item buffers are reset.
                If ItemCode = 999999999999999999 Or ItemCode <> dtMaster.Fields("mastercode1").Value Then
                    ' Skipped for the first record, where ItemCode still holds the sentinel and
                    ' there is no earlier row to add.
                    If ItemCode <> 999999999999999999 Then
                        MastList.Items.Add(ItemListView)
                    End If
                    ' Blanks every slot a row can use, so that months with no data show empty
                    ' cells instead of values carried over from the previous item. This runs only
                    ' at item boundaries, so one item's months build up across its records.
                    MyRow(0) = ""
                    MyRow(1) = ""
                    MyRow(2) = ""
                    MyRow(3) = ""
                    MyRow(4) = ""
                    MyRow(5) = ""
                    MyRow(6) = ""
                    MyRow(7) = ""
                    MyRow(8) = ""
                    MyRow(9) = ""
                    MyRow(10) = ""
                    MyRow(11) = ""
                    MyRow(12) = ""
                    MyRow(13) = ""
                    MyRow(14) = ""
                    MyRow(15) = ""
                    MyRow(16) = ""
                    MyRow(17) = ""
                    MyRow(18) = ""
                    MyRow(19) = ""
                    MyRow(20) = ""
                    MyRow(21) = ""
                    MyRow(22) = ""
                    MyRow(23) = ""
                    MyRow(24) = ""
                    MyRow(25) = ""
                    MyRow(26) = ""
                    MyRow(27) = ""
                    MyRow(28) = ""
                    MyRow(29) = ""
                    MyRow(30) = ""
                    MyRow(31) = ""
                    MyRow(32) = ""
                    MyRow(33) = ""
                    MyRow(34) = ""
                    MyRow(35) = ""
                    MyRow(36) = ""
                    MyRow(37) = ""
                    MyRow(38) = ""
                    MyRow(39) = ""
                    MyRow(31) = ""
                    MyRow(32) = ""
                    MyRow(33) = ""
                    MyRow(34) = ""
                    MyRow(35) = ""
                    MyRow(36) = ""
                    MyRow(37) = ""
                    MyRow(38) = ""
                    MyRow(39) = ""
                    MyRow(40) = ""


                    ' count1 and amtcount1 hold the current item's running quantity and amount,
                    ' which feed its Total columns. They restart at zero for each item.
                    Tmpama = 0.0
                    Tmpnrm = 0.0
                    count1 = 0.0
                    amtcount1 = 0.0

                End If


                ' The name and unit are filled once per item, from its first record. The unit
                ' column follows ReportFilters(12), matching the quantity field the month blocks
                ' read.
                If ItemCode <> dtMaster.Fields("mastercode1").Value Then
                    MyRow(0) = dtMaster.Fields("itemname").Value
                    If ReportFilters(12) = "Main" Then
                        MyRow(1) = dtMaster.Fields("mainunit").Value
                    ElseIf ReportFilters(12) = "Alternate" Then
                        MyRow(1) = dtMaster.Fields("altunit").Value
                    ElseIf ReportFilters(12) = "Sub" Then
                        MyRow(1) = dtMaster.Fields("subunit").Value
                    End If
                End If

                ' Average price for this record: amount divided by the quantity in the chosen
                ' unit. It is computed only in branches that can show a Price cell.
                Dim tmprate As Object = 0
                ' Snapshots of the item's running totals before this record. The footer totals
                ' later add only this record's increment, count1 - count0.
                Dim count0 As Double = count1, amtcount0 As Double = amtcount1
                ' Fields(0) is the month number. Matching MothCode(0) selects the first month
                ' block. Unlike later blocks, this one writes the quantity at index 2 before
                ' checking the amount settings, because the first month starts at index 2 in every
                ' layout.
                If dtMaster.Fields(0).Value = MothCode(0) Then
                    If ReportFilters(12) = "Main" Then
                        ' Quantity in the main unit. The same value goes into the cell, into
                        ' footer slot 2 and into the item's running count.
                        MyRow(2) = FormatValue(dtMaster.Fields("qty").Value, 2)
                        ' A blank or Nothing footer slot is set to 0 before the addition. Trim and
                        ' Len treat Nothing as empty, and a blank string cannot be converted to a
                        ' number.
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        ' The footer total is kept as text. Visual Basic converts it to a number
                        ' for the +, and FormatValue turns the sum back into text for the next
                        ' record.
                        Throw_Total_Footer(2) = FormatValue(Throw_Total_Footer(2) + CDbl(dtMaster.Fields("qty").Value), 2)
                        count1 += dtMaster.Fields("qty").Value
                        ' A zero quantity gets a rate of 0 instead of a division by zero. Example:
                        ' an amt of 1500 over a qty of 12 gives 125.
                        If dtMaster.Fields("qty").Value <> 0 Then
                            tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                        Else
                            tmprate = 0
                        End If

                    ElseIf ReportFilters(12) = "Alternate" Then
                        ' Alternate unit: the same steps using altqty, so the rate is per
                        ' alternate unit.
                        MyRow(2) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatValue(Throw_Total_Footer(2) + CDbl(dtMaster.Fields("altqty").Value), 2)
                        count1 += dtMaster.Fields("altqty").Value
                        If dtMaster.Fields("altqty").Value <> 0 Then
                            tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                        Else
                            tmprate = 0
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        ' Sub unit: the same steps using subqty, giving a rate per sub unit.
                        MyRow(2) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatValue(Throw_Total_Footer(2) + CDbl(dtMaster.Fields("subqty").Value), 2)
                        count1 += dtMaster.Fields("subqty").Value
                        If dtMaster.Fields("subqty").Value <> 0 Then
                            tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                        Else
                            tmprate = 0
                        End If
                    End If

                    ' With prices and amounts, the first month takes index 2 for quantity, 3 for
                    ' price and 4 for amount. The footer slots with the same indexes receive the
                    ' same figures.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        MyRow(3) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        ' The price footer adds up each record's rate. For example, rates of 100
                        ' and 150 on two items give 250.
                        Throw_Total_Footer(3) = FormatValue(Throw_Total_Footer(3) + CDbl(tmprate), 2)
                        MyRow(4) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatValue(Throw_Total_Footer(4) + CDbl(dtMaster.Fields("amt").Value), 2)
                        ' amtcount1 builds up the item's amount for the Total Amt column.
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts without prices: the first month's amount takes index 3, straight
                        ' after the quantity at 2. The rate computed above is not written
                        ' anywhere.
                        MyRow(3) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatValue(Throw_Total_Footer(3) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(1) Then
                    ' Second month. From here on, each block first picks the layout from
                    ' ReportFilters(13) and (14), because the column index depends on it, and then
                    ' the unit from (12). With prices, month 1 uses 5, 6 and 7 (2 + 3 × 1 onward).
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        If ReportFilters(12) = "Main" Then
                            MyRow(5) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatValue(Throw_Total_Footer(5) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(5) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatValue(Throw_Total_Footer(5) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(5) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatValue(Throw_Total_Footer(5) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If


                        End If

                        ' The rate written here comes from whichever unit branch ran above. If
                        ' ReportFilters(12) matched none of them, it stays at its initial 0.
                        MyRow(6) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatValue(Throw_Total_Footer(6) + CDbl(tmprate), 2)

                        ' The amount always follows the price, at the block's third index. Its
                        ' footer slot and amtcount1 are updated together.
                        MyRow(7) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = FormatValue(Throw_Total_Footer(7) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only: month 1 uses 4 for quantity and 5 for amount (2 + 2 × 1).
                        ' No rate is needed in this layout.
                        If ReportFilters(12) = "Main" Then
                            MyRow(4) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatValue(Throw_Total_Footer(4) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(4) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatValue(Throw_Total_Footer(4) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(4) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatValue(Throw_Total_Footer(4) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                        ' The amount cell and footer use the index after the quantity, whichever
                        ' unit supplied that quantity.
                        MyRow(5) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatValue(Throw_Total_Footer(5) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only: month 1 is index 3 (2 + 1). Nothing is added to
                        ' amtcount1, which stays 0 for the whole item in this layout.
                        If ReportFilters(12) = "Main" Then
                            MyRow(3) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatValue(Throw_Total_Footer(3) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(3) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatValue(Throw_Total_Footer(3) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(3) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatValue(Throw_Total_Footer(3) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If

                    End If

                ElseIf dtMaster.Fields(0).Value = MothCode(2) Then
                    ' Third month. With prices it uses 8, 9 and 10, with amounts only 6 and 7, and
                    ' with quantities only 4. The footer slots use the same indexes.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        If ReportFilters(12) = "Main" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If
                        ' Price for the third month at index 9, summed into footer slot 9 as in
                        ' the other blocks.
                        MyRow(9) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = FormatValue(Throw_Total_Footer(9) + CDbl(tmprate), 2)

                        MyRow(10) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = FormatValue(Throw_Total_Footer(10) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the third month: quantity at 6 and amount at 7.
                        If ReportFilters(12) = "Main" Then
                            MyRow(6) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatValue(Throw_Total_Footer(6) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(6) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatValue(Throw_Total_Footer(6) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(6) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatValue(Throw_Total_Footer(6) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                        MyRow(7) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = FormatValue(Throw_Total_Footer(7) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the third month: index 4.
                        If ReportFilters(12) = "Main" Then
                            MyRow(4) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatValue(Throw_Total_Footer(4) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(4) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatValue(Throw_Total_Footer(4) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(4) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatValue(Throw_Total_Footer(4) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If

                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(3) Then
                    ' Fourth month. With prices it uses 11, 12 and 13, with amounts only 8 and 9,
                    ' and with quantities only 5.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        If ReportFilters(12) = "Main" Then
                            MyRow(11) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatValue(Throw_Total_Footer(11) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(11) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatValue(Throw_Total_Footer(11) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(11) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatValue(Throw_Total_Footer(11) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If

                        MyRow(12) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = FormatValue(Throw_Total_Footer(12) + CDbl(tmprate), 2)

                        MyRow(13) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = FormatValue(Throw_Total_Footer(13) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the fourth month: quantity at 8 and amount at 9,
                        ' following 2 + 2 × 3.
                        If ReportFilters(12) = "Main" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                        MyRow(9) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = FormatValue(Throw_Total_Footer(9) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the fourth month: index 5, following 2 + 3.
                        If ReportFilters(12) = "Main" Then
                            MyRow(5) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatValue(Throw_Total_Footer(5) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(5) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatValue(Throw_Total_Footer(5) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(5) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatValue(Throw_Total_Footer(5) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(4) Then
                    ' Fifth month. With prices it uses 14, 15 and 16, with amounts only 10 and 11,
                    ' and with quantities only 6.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        If ReportFilters(12) = "Main" Then
                            MyRow(14) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatValue(Throw_Total_Footer(14) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(14) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatValue(Throw_Total_Footer(14) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(14) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatValue(Throw_Total_Footer(14) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If

                        MyRow(15) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                        Throw_Total_Footer(15) = FormatValue(Throw_Total_Footer(15) + CDbl(tmprate), 2)

                        MyRow(16) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                        Throw_Total_Footer(16) = FormatValue(Throw_Total_Footer(16) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the fifth month: quantity at 10 and amount at 11.
                        If ReportFilters(12) = "Main" Then
                            MyRow(10) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatValue(Throw_Total_Footer(10) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(10) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatValue(Throw_Total_Footer(10) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(10) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatValue(Throw_Total_Footer(10) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                        MyRow(11) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = FormatValue(Throw_Total_Footer(11) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the fifth month: index 6.
                        If ReportFilters(12) = "Main" Then
                            MyRow(6) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatValue(Throw_Total_Footer(6) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(6) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatValue(Throw_Total_Footer(6) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(6) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatValue(Throw_Total_Footer(6) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(5) Then
                    ' Sixth month. With prices it uses 17, 18 and 19, with amounts only 12 and 13,
                    ' and with quantities only 7.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        If ReportFilters(12) = "Main" Then
                            MyRow(17) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = FormatValue(Throw_Total_Footer(17) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(17) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = FormatValue(Throw_Total_Footer(17) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(17) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = FormatValue(Throw_Total_Footer(17) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If

                        MyRow(18) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                        Throw_Total_Footer(18) = FormatValue(Throw_Total_Footer(18) + CDbl(tmprate), 2)

                        MyRow(19) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                        Throw_Total_Footer(19) = FormatValue(Throw_Total_Footer(19) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the sixth month: quantity at 12 and amount at 13.
                        If ReportFilters(12) = "Main" Then
                            MyRow(12) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatValue(Throw_Total_Footer(12) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(12) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatValue(Throw_Total_Footer(12) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(12) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatValue(Throw_Total_Footer(12) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                        MyRow(13) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = FormatValue(Throw_Total_Footer(13) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" Then


                        ' Quantities only for the sixth month: index 7.
                        If ReportFilters(12) = "Main" Then
                            MyRow(7) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatValue(Throw_Total_Footer(7) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(7) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatValue(Throw_Total_Footer(7) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(7) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatValue(Throw_Total_Footer(7) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If


                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(6) Then
                    ' Seventh month. With prices it uses 20, 21 and 22, with amounts only 14 and
                    ' 15, and with quantities only 8.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        If ReportFilters(12) = "Main" Then
                            MyRow(20) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = FormatValue(Throw_Total_Footer(20) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(20) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = FormatValue(Throw_Total_Footer(20) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(20) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = FormatValue(Throw_Total_Footer(20) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If

                        MyRow(21) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                        Throw_Total_Footer(21) = FormatValue(Throw_Total_Footer(21) + CDbl(tmprate), 2)

                        MyRow(22) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                        Throw_Total_Footer(22) = FormatValue(Throw_Total_Footer(22) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the seventh month: quantity at 14 and amount at 15.
                        If ReportFilters(12) = "Main" Then
                            MyRow(14) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatValue(Throw_Total_Footer(14) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(14) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatValue(Throw_Total_Footer(14) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(14) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatValue(Throw_Total_Footer(14) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                        MyRow(15) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                        Throw_Total_Footer(15) = FormatValue(Throw_Total_Footer(15) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the seventh month: index 8.
                        If ReportFilters(12) = "Main" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(8) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatValue(Throw_Total_Footer(8) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If

                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(7) Then
                    ' Eighth month. With prices it uses 23, 24 and 25, with amounts only 16 and
                    ' 17, and with quantities only 9.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        If ReportFilters(12) = "Main" Then
                            MyRow(23) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = FormatValue(Throw_Total_Footer(23) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(23) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = FormatValue(Throw_Total_Footer(23) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(23) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = FormatValue(Throw_Total_Footer(23) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If

                        MyRow(24) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                        Throw_Total_Footer(24) = FormatValue(Throw_Total_Footer(24) + CDbl(tmprate), 2)

                        MyRow(25) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                        Throw_Total_Footer(25) = FormatValue(Throw_Total_Footer(25) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the eighth month: quantity at 16 and amount at 17.
                        If ReportFilters(12) = "Main" Then
                            MyRow(16) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = FormatValue(Throw_Total_Footer(16) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(16) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = FormatValue(Throw_Total_Footer(16) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(16) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = FormatValue(Throw_Total_Footer(16) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If

                        MyRow(17) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                        Throw_Total_Footer(17) = FormatValue(Throw_Total_Footer(17) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value


                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the eighth month: index 9.
                        If ReportFilters(12) = "Main" Then
                            MyRow(9) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatValue(Throw_Total_Footer(9) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(9) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatValue(Throw_Total_Footer(9) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(9) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatValue(Throw_Total_Footer(9) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If

                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(8) Then
                    ' Ninth month. With prices it uses 26, 27 and 28, with amounts only 18 and 19,
                    ' and with quantities only 10.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then

                        If ReportFilters(12) = "Main" Then
                            MyRow(26) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = FormatValue(Throw_Total_Footer(26) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(26) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = FormatValue(Throw_Total_Footer(26) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(26) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = FormatValue(Throw_Total_Footer(26) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If

                        MyRow(27) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                        Throw_Total_Footer(27) = FormatValue(Throw_Total_Footer(27) + CDbl(tmprate), 2)

                        MyRow(28) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(28))) = 0 Then Throw_Total_Footer(28) = 0
                        Throw_Total_Footer(28) = FormatValue(Throw_Total_Footer(28) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the ninth month: quantity at 18 and amount at 19.
                        If ReportFilters(12) = "Main" Then
                            MyRow(18) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = FormatValue(Throw_Total_Footer(18) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(18) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = FormatValue(Throw_Total_Footer(18) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(18) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = FormatValue(Throw_Total_Footer(18) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If

                        MyRow(19) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                        Throw_Total_Footer(19) = FormatValue(Throw_Total_Footer(19) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the ninth month: index 10.
                        If ReportFilters(12) = "Main" Then
                            MyRow(10) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatValue(Throw_Total_Footer(10) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(10) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatValue(Throw_Total_Footer(10) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(10) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatValue(Throw_Total_Footer(10) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If

                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(9) Then
                    ' Tenth month. With prices it uses 29, 30 and 31, with amounts only 20 and 21,
                    ' and with quantities only 11.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then

                        If ReportFilters(12) = "Main" Then
                            MyRow(29) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(29))) = 0 Then Throw_Total_Footer(29) = 0
                            Throw_Total_Footer(29) = FormatValue(Throw_Total_Footer(29) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(29) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(29))) = 0 Then Throw_Total_Footer(29) = 0
                            Throw_Total_Footer(29) = FormatValue(Throw_Total_Footer(29) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(29) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(29))) = 0 Then Throw_Total_Footer(29) = 0
                            Throw_Total_Footer(29) = FormatValue(Throw_Total_Footer(29) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If
                        MyRow(30) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(30))) = 0 Then Throw_Total_Footer(30) = 0
                        Throw_Total_Footer(30) = FormatValue(Throw_Total_Footer(30) + CDbl(tmprate), 2)

                        MyRow(31) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(31))) = 0 Then Throw_Total_Footer(31) = 0
                        Throw_Total_Footer(31) = FormatValue(Throw_Total_Footer(31) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the tenth month: quantity at 20 and amount at 21.
                        If ReportFilters(12) = "Main" Then
                            MyRow(20) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = FormatValue(Throw_Total_Footer(20) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(20) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = FormatValue(Throw_Total_Footer(20) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(20) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = FormatValue(Throw_Total_Footer(20) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                        MyRow(21) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                        Throw_Total_Footer(21) = FormatValue(Throw_Total_Footer(21) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the tenth month: index 11.
                        If ReportFilters(12) = "Main" Then
                            MyRow(11) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatValue(Throw_Total_Footer(11) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(11) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatValue(Throw_Total_Footer(11) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(11) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatValue(Throw_Total_Footer(11) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(10) Then
                    ' Eleventh month. With prices it uses 32, 33 and 34, with amounts only 22 and
                    ' 23, and with quantities only 12.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then

                        If ReportFilters(12) = "Main" Then
                            MyRow(32) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(32))) = 0 Then Throw_Total_Footer(32) = 0
                            Throw_Total_Footer(32) = FormatValue(Throw_Total_Footer(32) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(32) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(32))) = 0 Then Throw_Total_Footer(32) = 0
                            Throw_Total_Footer(32) = FormatValue(Throw_Total_Footer(32) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(32) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(32))) = 0 Then Throw_Total_Footer(32) = 0
                            Throw_Total_Footer(32) = FormatValue(Throw_Total_Footer(32) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If

                        MyRow(33) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(33))) = 0 Then Throw_Total_Footer(33) = 0
                        Throw_Total_Footer(33) = FormatValue(Throw_Total_Footer(33) + CDbl(tmprate), 2)

                        MyRow(34) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(34))) = 0 Then Throw_Total_Footer(34) = 0
                        Throw_Total_Footer(34) = FormatValue(Throw_Total_Footer(34) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the eleventh month: quantity at 22 and amount at 23.
                        If ReportFilters(12) = "Main" Then
                            MyRow(22) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = FormatValue(Throw_Total_Footer(22) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(22) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = FormatValue(Throw_Total_Footer(22) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(22) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = FormatValue(Throw_Total_Footer(22) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                        MyRow(23) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                        Throw_Total_Footer(23) = FormatValue(Throw_Total_Footer(23) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the eleventh month: index 12.
                        If ReportFilters(12) = "Main" Then
                            MyRow(12) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatValue(Throw_Total_Footer(12) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(12) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatValue(Throw_Total_Footer(12) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(12) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatValue(Throw_Total_Footer(12) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                    End If
                ElseIf dtMaster.Fields(0).Value = MothCode(11) Then

                    ' Last month. With prices it uses 35, 36 and 37, with amounts only 24 and 25,
                    ' and with quantities only 13. MothCode covers all twelve month numbers, so
                    ' each record falls into exactly one of these blocks.
                    If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        If ReportFilters(12) = "Main" Then
                            MyRow(35) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(35))) = 0 Then Throw_Total_Footer(35) = 0
                            Throw_Total_Footer(35) = FormatValue(Throw_Total_Footer(35) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                            If dtMaster.Fields("qty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("qty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(35) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(35))) = 0 Then Throw_Total_Footer(35) = 0
                            Throw_Total_Footer(35) = FormatValue(Throw_Total_Footer(35) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                            If dtMaster.Fields("altqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("altqty").Value
                            Else
                                tmprate = 0
                            End If

                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(35) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(35))) = 0 Then Throw_Total_Footer(35) = 0
                            Throw_Total_Footer(35) = FormatValue(Throw_Total_Footer(35) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                            If dtMaster.Fields("subqty").Value <> 0 Then
                                tmprate = dtMaster.Fields("amt").Value / dtMaster.Fields("subqty").Value
                            Else
                                tmprate = 0
                            End If

                        End If

                        MyRow(36) = FormatValue(tmprate, 2)
                        If Len(Trim(Throw_Total_Footer(36))) = 0 Then Throw_Total_Footer(36) = 0
                        Throw_Total_Footer(36) = FormatValue(Throw_Total_Footer(36) + CDbl(tmprate), 2)

                        MyRow(37) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(37))) = 0 Then Throw_Total_Footer(37) = 0
                        Throw_Total_Footer(37) = FormatValue(Throw_Total_Footer(37) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value
                    ElseIf ReportFilters(13) = "Y" Then
                        ' Amounts only for the last month: quantity at 24 and amount at 25, just
                        ' before the totals at 26 and 27.
                        If ReportFilters(12) = "Main" Then
                            MyRow(24) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = FormatValue(Throw_Total_Footer(24) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(24) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = FormatValue(Throw_Total_Footer(24) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(24) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = FormatValue(Throw_Total_Footer(24) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If

                        MyRow(25) = FormatValue(dtMaster.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                        Throw_Total_Footer(25) = FormatValue(Throw_Total_Footer(25) + CDbl(dtMaster.Fields("amt").Value), 2)
                        amtcount1 += dtMaster.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" Then
                        ' Quantities only for the last month: index 13, just before Total Qty at
                        ' 14.
                        If ReportFilters(12) = "Main" Then
                            MyRow(13) = FormatValue(dtMaster.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = FormatValue(Throw_Total_Footer(13) + CDbl(dtMaster.Fields("qty").Value), 2)
                            count1 += dtMaster.Fields("qty").Value
                        ElseIf ReportFilters(12) = "Alternate" Then
                            MyRow(13) = FormatValue(dtMaster.Fields("altqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = FormatValue(Throw_Total_Footer(13) + CDbl(dtMaster.Fields("altqty").Value), 2)
                            count1 += dtMaster.Fields("altqty").Value
                        ElseIf ReportFilters(12) = "Sub" Then
                            MyRow(13) = FormatValue(dtMaster.Fields("subqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = FormatValue(Throw_Total_Footer(13) + CDbl(dtMaster.Fields("subqty").Value), 2)
                            count1 += dtMaster.Fields("subqty").Value
                        End If
                    End If
                End If

                ' The totals are rewritten on every record with the item's running figures, so the
                ' item's last record leaves the full totals in MyRow. With prices they go to 38
                ' and 39, with amounts only to 26 and 27, and with quantities only to 14.
                If ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                    MyRow(38) = FormatValue(count1, 2)
                    If Len(Trim(Throw_Total_Footer(38))) = 0 Then Throw_Total_Footer(38) = 0
                    ' Adds only this record's increment. Example: an item with 10 in one month and
                    ' 5 in another. On the first record count0 is 0 and count1 is 10, so the
                    ' footer gains 10. On the second, count0 is 10 and count1 is 15, so it gains
                    ' 5. The footer ends at 15, matching the row.
                    Throw_Total_Footer(38) = FormatValue(Throw_Total_Footer(38) + count1 - count0, 2)

                    ' The item's amount total goes into the last column.
                    MyRow(39) = FormatValue(amtcount1, 2)
                    If Len(Trim(Throw_Total_Footer(39))) = 0 Then Throw_Total_Footer(39) = 0
                    ' Same increment rule for the amount total, so an item spread over several
                    ' records is counted once in the footer.
                    Throw_Total_Footer(39) = FormatValue(Throw_Total_Footer(39) + amtcount1 - amtcount0, 2)
                ElseIf ReportFilters(13) = "Y" Then
                    ' Amounts only: Total Qty at 26 and Total Amt at 27, with the same increment
                    ' rule for the footers.
                    MyRow(26) = FormatValue(count1, 2)
                    If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                    Throw_Total_Footer(26) = FormatValue(Throw_Total_Footer(26) + count1 - count0, 2)

                    MyRow(27) = FormatValue(amtcount1, 2)
                    If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                    Throw_Total_Footer(27) = FormatValue(Throw_Total_Footer(27) + amtcount1 - amtcount0, 2)
                ElseIf ReportFilters(13) = "N" Then
                    ' Quantities only: total quantity at 14 and no amount total, because amtcount1
                    ' is never added to in this layout.
                    MyRow(14) = FormatValue(count1, 2)
                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                    Throw_Total_Footer(14) = FormatValue(Throw_Total_Footer(14) + count1 - count0, 2)
                End If


                ' A new ListViewItem is built from the current MyRow on every record. The object
                ' left when the item changes therefore already holds all of that item's months and
                ' totals, and earlier objects for the same item are simply replaced.
                ItemListView = New ListViewItem(MyRow)
                ' The tag is a semicolon-separated string: the fixed word ItemPurchaseTrans, then
                ' the item's name looked up from mastercode1, then each filter from index 3 to the
                ' end, each followed by a semicolon. Anything that reads it relies on these
                ' positions.
                ItemListView.Tag = "ItemPurchaseTrans;" & MasterData.MasterCode2Name(dtMaster.Fields("mastercode1").Value) & ";"

                ' Filters 0 to 2 (the item scope and names) are left out. From index 3 on, the
                ' account, MC, date, unit and amount settings are carried along in their original
                ' order.
                For j As Integer = 3 To ReportFilters.Count - 1
                    ItemListView.Tag = ItemListView.Tag & ReportFilters(j) & ";"
                Next
                ' Remembers this record's item so the next record can detect an item boundary.
                ItemCode = dtMaster.Fields("mastercode1").Value
                If ItemCode = 999999999999999999 Or ItemCode <> dtMaster.Fields("mastercode1").Value Then
                    MastList.Items.Add(ItemListView)
                End If
                ' Moves the cursor forward. Without this call the loop would never reach EOF.
                dtMaster.MoveNext()
            End While
            ' After the last record there is no further boundary, so the final item's row, built
            ' on its last record, is added here.
            MastList.Items.Add(ItemListView)
        End If
        ' Closing flags. reportAbort is left True, so a caller must reset it before the next
        ' build. tmpentercnt is set as in the early return.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' Hides the progress bar and lets the window repaint before control returns to the caller.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
