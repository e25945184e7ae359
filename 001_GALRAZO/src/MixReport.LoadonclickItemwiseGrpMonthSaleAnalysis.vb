' Builds a twelve-month sales grid in a ListView for one item group. Each item of the group gets
' one row, with a quantity column for each month, an optional amount column beside it, and row
' totals at the end. Running column totals are kept in a string array for the footer. The twelve
' month columns start at the month of Comp_BooksFrom. For each item, one grouped query is run, and
' its rows are matched to the month columns by calendar month number. Data flows from the caller's
' filter array into the header labels, then the item query, the per-item month query, the row
' cells and the footer array; the shared flags reportAbort, tmpentercnt and ProgressCount are read
' or written along the way.
Imports GALRAZO.CtlMenuList

Partial Public Class MixReport


    ''' <summary>
    ''' Fills MastList and the header labels from ReportFilters, whose slots are used as follows: 0
    ''' is the item group name, 1 is a flag that narrows transactions by a second master, 2 is that
    ''' master's name, 3 is "Y" to list items with no sales, and 4 is "Y" to add amount columns
    ''' beside quantities. Throw_Total_Footer is indexed by the same number as the ListView column
    ''' it totals. ReportReload is written back by reference, so the caller sees that a build has
    ''' run.
    ''' </summary>
    Public Sub LoadonclickItemwiseGrpMonthSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and ReportReload already says a build has run, nothing is
        ' rebuilt. The stop flags are raised and the progress bar is hidden, so the grid keeps the
        ' rows it already shows. The VB And operator evaluates both operands, but both are plain
        ' values here, so that has no side effect.
        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages run, so the hidden progress bar is repainted.
            ' This path then falls through to the closing statements at the end of the method,
            ' which set the same flags to the same values a second time.
            Application.DoEvents()
        Else
            ' Set before any work is done. Because the flag is passed back by reference, a later
            ' call with the refresh box ticked takes the early branch instead of building again.
            ReportReload = True

            LableHading.Text = "Item wise Sale Analysis"

            ' Both items and columns are cleared because the column set differs between the
            ' quantity-only layout and the quantity-plus-amount layout. Refresh repaints the empty
            ' list before the long query loop starts.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The helper is called with the footer totals array. The accumulation further down
            ' adds onto whatever each slot holds, and treats a blank slot as 0 before adding.
            Call clearReportHeadFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Only indexes 0 to 11 of these two arrays are filled, so index 12 stays Nothing.
            ' tmpmonth holds the short month names used in the headings, and tmpmonthNo holds the
            ' calendar month numbers used to match query rows. Example: with Comp_BooksFrom in
            ' April, tmpmonthNo runs 4, 5, …, 12, 1, 2, 3, because DateAdd carries past December
            ' into the next year.
            Dim tmpmonth(12) As Object
            Dim tmpmonthNo(12) As Object
            For cnt As Integer = 0 To 11
                ' Mid(…, 1, 3) keeps the first three characters of the name returned by MonthName,
                ' which follows the current culture; in an English culture April gives "Apr". The
                ' year of each added date is discarded, so only its month survives in both arrays.
                tmpmonth(cnt) = Mid(MonthName(DateAndTime.Month(DateAdd(DateInterval.Month, cnt, Comp_BooksFrom))), 1, 3)
                tmpmonthNo(cnt) = DateAndTime.Month(DateAdd(DateInterval.Month, cnt, Comp_BooksFrom))
            Next

            ' The order in which columns are added here fixes the cell indexes used later: Item
            ' Name is 0 and Unit is 1. With amounts, month k (counting from 1) puts quantity at 2k
            ' and amount at 2k+1, the totals land at 26 and 27, and there are 28 columns in all.
            ' Without amounts, month k sits at k+1, the total is at 14, and there are 15 columns
            ' in all. The same numbers index Throw_Total_Footer.
            MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 45, HorizontalAlignment.Left)
            ' Each month heading appends " Qty." to the short month name, for instance "Apr Qty.".
            ' The amount column that may follow carries only "Amt.", so its month is known only
            ' from its position next to the quantity.
            MastList.Columns.Add(tmpmonth(0) & " Qty.", 70, HorizontalAlignment.Right)
            ' ReportFilters(4) is compared with "Y" exactly, so any other value, including "y" or
            ' an empty string, gives the quantity-only layout. The same test is repeated after
            ' every month, so either every month gets an amount column or none does.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(1) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(2) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(3) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(4) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(5) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(6) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(7) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(8) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(9) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(10) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add(tmpmonth(11) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            End If
            ' The total columns are added last, so their indexes (26 and 27, or 14) follow
            ' directly after the twelfth month's pair or single column.
            MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
            End If

            ' Details view is what shows the columns as a grid with headings. GridLines draws cell
            ' borders, and FullRowSelect highlights the whole row when a cell is clicked.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Applies a stored column order and width under this report's key. It runs after every
            ' column has been added, so whatever it applies by column sees the full set of columns
            ' for the chosen layout.
            setColumnOrderWidth("onclickItemwiseGrpMonthSaleAnalysis", MastList)

            ' Item1 is one buffer shared by every row. It has 101 slots, of which only 0 to 27 are
            ' ever assigned. The whole array is passed when each row is created, so each row is
            ' built from all 101 slots.
            Dim Item1(100) As String
            Dim lstItem As ListViewItem
            ' The labels and the footer array go through the same helper a second time. This
            ' happens after the columns are laid out and before the header texts below are
            ' written, so those texts are set after the helper has run.
            Call clearReportHeadFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Header 2 shows the group name exactly as passed in; the same text is turned into a
            ' group code for the item query. Header 3 is fixed to "Monthly".
            Lbl_Header2.Text = "Item Group Name : " & ReportFilters(0)
            Lbl_Header3.Text = "Monthly"
            ' Header 4 tests for "Y", while the transaction query further down tests for "N". The
            ' two agree only when ReportFilters(1) holds one of those two values.
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
            End If

            ' netqtySale and netamtSale hold one item's twelve-month totals. Each _monthN pair
            ' holds one month's sums, with N counting from the first books month, so _month1
            ' belongs to tmpmonthNo(0). Doubles are used because the query sums are added together
            ' and compared with zero below.
            Dim netamtSale, netqtySale As Double
            Dim netamtSale_month1, netqtySale_month1 As Double
            Dim netamtSale_month2, netqtySale_month2 As Double
            Dim netamtSale_month3, netqtySale_month3 As Double
            Dim netamtSale_month4, netqtySale_month4 As Double
            Dim netamtSale_month5, netqtySale_month5 As Double
            Dim netamtSale_month6, netqtySale_month6 As Double
            Dim netamtSale_month7, netqtySale_month7 As Double
            Dim netamtSale_month8, netqtySale_month8 As Double
            Dim netamtSale_month9, netqtySale_month9 As Double
            Dim netamtSale_month10, netqtySale_month10 As Double
            Dim netamtSale_month11, netqtySale_month11 As Double
            Dim netamtSale_month12, netqtySale_month12 As Double

            Dim StrSQLQuery As String
            Dim rsPartyAcList As ADODB.Recordset

            ' These first zeros cover only the state before the loop. Each pass of the item loop
            ' zeroes all twenty-six values again before reading that item's months.
            netqtySale = 0
            netamtSale = 0
            netqtySale_month1 = 0
            netqtySale_month2 = 0
            netqtySale_month3 = 0
            netqtySale_month4 = 0
            netqtySale_month5 = 0
            netqtySale_month6 = 0
            netqtySale_month7 = 0
            netqtySale_month8 = 0
            netqtySale_month9 = 0
            netqtySale_month10 = 0
            netqtySale_month11 = 0
            netqtySale_month12 = 0
            netamtSale_month1 = 0
            netamtSale_month2 = 0
            netamtSale_month3 = 0
            netamtSale_month4 = 0
            netamtSale_month5 = 0
            netamtSale_month6 = 0
            netamtSale_month7 = 0
            netamtSale_month8 = 0
            netamtSale_month9 = 0
            netamtSale_month10 = 0
            netamtSale_month11 = 0
            netamtSale_month12 = 0

            Dim lastVoucherID As Long = 999999999999999999

            ' Items come from master1 rows whose parentgrp equals the code for the group name in
            ' ReportFilters(0) and whose mastertype is 6, ordered by name so rows appear
            ' alphabetically. The unit is a correlated subquery that returns the name of the
            ' master whose code is in the item's v1 field. If no such master exists, the unit is
            ' NULL, which Convert.ToString later turns into an empty cell.
            StrSQLQuery = "select code,name,(select m.name from master1 as m where m.code = master1.v1) as unit "
            ' The group code is concatenated straight into the SQL text, so the text
            ' MasterName2Code returns must read as a valid SQL value for the comparison.
            StrSQLQuery += " from master1 where parentgrp = " & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & " and mastertype=6 order by name "
            rsPartyAcList = New ADODB.Recordset
            ' The recordset created on the line above is replaced at once by the one QueryExecutor
            ' returns; only the returned recordset is read.
            rsPartyAcList = QueryExecutor.RunSqlQueryReturn(StrSQLQuery, 1)

            ' ProgressCount is a shared counter, not a local. Starting it at 1 counts the first
            ' item as done when it is shown, so the bar reaches exactly 100 on the last item.
            ' Example: with 40 items, the first gives CInt(2.5), which rounds half to even and
            ' gives 2; the fortieth gives 100.
            ProgressCount = 1
            ' The item loop ends at EOF, or earlier when reportAbort is true. An empty group never
            ' enters the loop, so the progress division below never runs with a zero record count.
            While Not rsPartyAcList.EOF
                ' reportAbort is shared with other code and checked once per item, so a stop takes
                ' effect between items, never partway through one. Rows already added stay in the
                ' list. In this method the flag is only ever set to True, at the end.
                If reportAbort Then
                    Exit While
                End If
                ' RecordCount is read on every pass. The value climbs from roughly 100 divided by
                ' the item count up to 100 on the last item, which fits the bar's default 0 to 100
                ' range.
                PrgressBar.Value = CInt(ProgressCount / rsPartyAcList.RecordCount * 100)
                ProgressCount = ProgressCount + 1

                ' These are the 28 slots the widest layout uses. In the quantity-only layout,
                ' slots 15 to 27 are never written below, so they stay empty strings in every row,
                ' beyond the visible columns.
                Item1(0) = ""
                Item1(1) = ""
                Item1(2) = ""
                Item1(3) = ""
                Item1(4) = ""
                Item1(5) = ""
                Item1(6) = ""
                Item1(7) = ""
                Item1(8) = ""
                Item1(9) = ""
                Item1(10) = ""
                Item1(11) = ""
                Item1(12) = ""
                Item1(13) = ""
                Item1(14) = ""
                Item1(15) = ""
                Item1(16) = ""
                Item1(17) = ""
                Item1(18) = ""
                Item1(19) = ""
                Item1(20) = ""
                Item1(21) = ""
                Item1(22) = ""
                Item1(23) = ""
                Item1(24) = ""
                Item1(25) = ""
                Item1(26) = ""
                Item1(27) = ""

                ' Zeroing per item is needed because a month value is only assigned when the month
                ' query returns a row for that month. Without this, an item with no sales in its
                ' third month would show the previous item's third-month figure, and netqtySale
                ' and netamtSale would keep growing from item to item.
                netqtySale = 0
                netamtSale = 0
                netqtySale_month1 = 0
                netqtySale_month2 = 0
                netqtySale_month3 = 0
                netqtySale_month4 = 0
                netqtySale_month5 = 0
                netqtySale_month6 = 0
                netqtySale_month7 = 0
                netqtySale_month8 = 0
                netqtySale_month9 = 0
                netqtySale_month10 = 0
                netqtySale_month11 = 0
                netqtySale_month12 = 0
                netamtSale_month1 = 0
                netamtSale_month2 = 0
                netamtSale_month3 = 0
                netamtSale_month4 = 0
                netamtSale_month5 = 0
                netamtSale_month6 = 0
                netamtSale_month7 = 0
                netamtSale_month8 = 0
                netamtSale_month9 = 0
                netamtSale_month10 = 0
                netamtSale_month11 = 0
                netamtSale_month12 = 0

                ' The per-item query sums v145 as quantity and v3 as amount from tran2 for this
                ' item's code. It is limited to vchtype 9 or 3 and trantype 1, and grouped by the
                ' month number of dated. The condition holds no date range, so each returned row
                ' sums that calendar month across all dates in tran2, and there are at most twelve
                ' rows.
                Dim StrSubQuery As String
                ' Only a value of exactly "N" leaves out the second-master condition. Any other
                ' value adds a test that mastercode2 equals the code for the name in
                ' ReportFilters(2).
                If ReportFilters(1) = "N" Then
                    StrSubQuery = "select month(dated),sum(v145) as netqty,sum(v3) as netamt  "
                    ' The item code from the current row is placed inside "in (…)" as a single
                    ' value, so the condition amounts to equality on that one code.
                    StrSubQuery = StrSubQuery & " from tran2   where mastercode1 in (" & rsPartyAcList.Fields("code").Value & ") and vchtype in (9,3) and trantype=1 "
                    StrSubQuery += " group by month (dated) "
                Else
                    StrSubQuery = "select month(dated),sum(v145) as netqty,sum(v3) as netamt  "
                    ' The second master's name is turned into a code once per item inside the loop
                    ' and written into the SQL text directly, next to the same item-code condition
                    ' as the unfiltered query.
                    StrSubQuery = StrSubQuery & " from tran2   where mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and mastercode1 in (" & rsPartyAcList.Fields("code").Value & ") and vchtype in (9,3) and trantype=1 "
                    StrSubQuery += " group by month (dated) "
                End If

                ' Each item gets its own month recordset, which is read once from start to end
                ' before the item's row is built.
                Dim rsMonthList As ADODB.Recordset = New ADODB.Recordset
                rsMonthList = QueryExecutor.RunSqlQueryReturn(StrSubQuery, 1)
                ' Each grouped row is checked against all twelve month numbers. tmpmonthNo holds
                ' twelve consecutive months, which are twelve distinct numbers from 1 to 12, so
                ' any row with a month from 1 to 12 matches exactly one block. That block's
                ' _monthN pair receives the row's sums, and the item totals grow by the same
                ' amounts.
                While Not rsMonthList.EOF
                    ' The comparison is between two Object values, resolved at run time. The first
                    ' block adds to the totals before storing the month values, while the others
                    ' store first; the result is the same either way. Example: with books from
                    ' April, a row with month 4, quantity 12 and amount 600 sets _month1 to 12 and
                    ' 600, and raises both totals by those amounts.
                    If rsMonthList.Fields(0).Value = tmpmonthNo(0) Then
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                        netqtySale_month1 = rsMonthList.Fields("netqty").Value
                        netamtSale_month1 = rsMonthList.Fields("netamt").Value
                    End If
                    ' With books from April, tmpmonthNo(1) is 5, so a May row fills _month2. With
                    ' books from January it would be 2 (February); the block is tied to a
                    ' position, not to a fixed month.
                    If rsMonthList.Fields(0).Value = tmpmonthNo(1) Then
                        netqtySale_month2 = rsMonthList.Fields("netqty").Value
                        netamtSale_month2 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(2) Then
                        netqtySale_month3 = rsMonthList.Fields("netqty").Value
                        netamtSale_month3 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(3) Then
                        netqtySale_month4 = rsMonthList.Fields("netqty").Value
                        netamtSale_month4 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(4) Then
                        netqtySale_month5 = rsMonthList.Fields("netqty").Value
                        netamtSale_month5 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(5) Then
                        netqtySale_month6 = rsMonthList.Fields("netqty").Value
                        netamtSale_month6 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(6) Then
                        netqtySale_month7 = rsMonthList.Fields("netqty").Value
                        netamtSale_month7 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(7) Then
                        netqtySale_month8 = rsMonthList.Fields("netqty").Value
                        netamtSale_month8 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(8) Then
                        netqtySale_month9 = rsMonthList.Fields("netqty").Value
                        netamtSale_month9 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(9) Then
                        netqtySale_month10 = rsMonthList.Fields("netqty").Value
                        netamtSale_month10 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(10) Then
                        netqtySale_month11 = rsMonthList.Fields("netqty").Value
                        netamtSale_month11 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    If rsMonthList.Fields(0).Value = tmpmonthNo(11) Then
                        netqtySale_month12 = rsMonthList.Fields("netqty").Value
                        netamtSale_month12 = rsMonthList.Fields("netamt").Value
                        netqtySale = netqtySale + rsMonthList.Fields("netqty").Value
                        netamtSale = netamtSale + rsMonthList.Fields("netamt").Value
                    End If
                    ' Advancing the recordset here is what ends the inner loop. The grouped query
                    ' returns at most twelve rows, so this loop runs at most twelve times per
                    ' item.
                    rsMonthList.MoveNext()
                End While

                ' With "Y", every item of the group becomes a row, including items whose sums are
                ' all zero. Otherwise, in the branch further down, only items with a non-zero
                ' quantity total or amount total are listed. Both branches fill cells and footer
                ' slots the same way.
                If ReportFilters(3) = "Y" Then
                    ' The name goes in as the field value. The unit goes through Convert.ToString,
                    ' so a NULL from the unit subquery becomes an empty cell.
                    Item1(0) = rsPartyAcList.Fields("name").Value
                    Item1(1) = Convert.ToString(rsPartyAcList.Fields("unit").Value)

                    ' With amounts, month 1 fills columns 2 and 3 and footer slots 2 and 3. If
                    ' either the quantity or the amount is negative, both are multiplied by -1 for
                    ' the cell and the footer. Example: quantity -5 with amount -250 shows as 5
                    ' and 250, and quantity 3 with amount -30 shows as -3 and 30.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month1 < 0 Or netamtSale_month1 < 0 Then
                            Item1(2) = FormatDecimal(netqtySale_month1 * -1, 2)
                            ' Each footer slot is a string. A blank slot is first set to 0, then
                            ' the value is read back with CDbl, increased by this item's value and
                            ' stored again through FormatDecimal, so the running total passes
                            ' through text for every item. Example: April quantities of 10 and 5.5
                            ' on two rows leave slot 2 holding 15.5 in the form FormatDecimal
                            ' gives.
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + netqtySale_month1 * -1, 2)
                            Item1(3) = FormatDecimal(netamtSale_month1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + netamtSale_month1 * -1, 2)
                        Else
                            ' Values that are not negative are kept as they are. Zero falls into
                            ' this case too, so an item with no sales in the month still gets a
                            ' formatted zero cell and adds 0 to the footer.
                            Item1(2) = FormatDecimal(netqtySale_month1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + netqtySale_month1, 2)
                            Item1(3) = FormatDecimal(netamtSale_month1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + netamtSale_month1, 2)
                        End If
                    Else
                        ' In the quantity-only layout, the sign test looks at the quantity alone,
                        ' since no amount is shown. A negative quantity such as -4 is shown and
                        ' totalled as 4.
                        If netqtySale_month1 < 0 Then
                            Item1(2) = FormatDecimal(netqtySale_month1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + netqtySale_month1 * -1, 2)
                        Else
                            Item1(2) = FormatDecimal(netqtySale_month1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + netqtySale_month1, 2)
                        End If
                    End If

                    ' Month 2 follows the same pattern with its positions moved. With amounts it
                    ' fills columns and footer slots 4 and 5; without amounts its single quantity
                    ' goes to 3, right after month 1's quantity at 2.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month2 < 0 Or netamtSale_month2 < 0 Then
                            Item1(4) = FormatDecimal(netqtySale_month2 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + netqtySale_month2 * -1, 2)
                            Item1(5) = FormatDecimal(netamtSale_month2 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatDecimal(CDbl(Throw_Total_Footer(5)) + netamtSale_month2 * -1, 2)
                        Else
                            Item1(4) = FormatDecimal(netqtySale_month2, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + netqtySale_month2, 2)
                            Item1(5) = FormatDecimal(netamtSale_month2, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatDecimal(CDbl(Throw_Total_Footer(5)) + netamtSale_month2, 2)
                        End If
                    Else
                        ' In the quantity-only layout, footer slot 3 totals month 2's quantity,
                        ' while in the amount layout the same slot totals month 1's amount. What
                        ' each footer slot means therefore depends on ReportFilters(4) for the
                        ' whole build.
                        If netqtySale_month2 < 0 Then
                            Item1(3) = FormatDecimal(netqtySale_month2 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + netqtySale_month2 * -1, 2)
                        Else
                            Item1(3) = FormatDecimal(netqtySale_month2, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + netqtySale_month2, 2)
                        End If
                    End If

                    ' Month 3 applies the 2k and 2k+1 pattern with k = 3, giving columns and
                    ' footer slots 6 and 7 in the amount layout.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month3 < 0 Or netamtSale_month3 < 0 Then
                            Item1(6) = FormatDecimal(netqtySale_month3 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + netqtySale_month3 * -1, 2)
                            Item1(7) = FormatDecimal(netamtSale_month3 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatDecimal(CDbl(Throw_Total_Footer(7)) + netamtSale_month3 * -1, 2)
                        Else
                            Item1(6) = FormatDecimal(netqtySale_month3, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + netqtySale_month3, 2)
                            Item1(7) = FormatDecimal(netamtSale_month3, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatDecimal(CDbl(Throw_Total_Footer(7)) + netamtSale_month3, 2)
                        End If
                    Else
                        ' The quantity-only position for month 3 is 3 + 1 = 4. In the amount
                        ' layout, slot 4 would hold month 2's quantity instead.
                        If netqtySale_month3 < 0 Then
                            Item1(4) = FormatDecimal(netqtySale_month3 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + netqtySale_month3 * -1, 2)
                        Else
                            Item1(4) = FormatDecimal(netqtySale_month3, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + netqtySale_month3, 2)
                        End If
                    End If

                    ' Month 4 uses columns 8 and 9. With books from April this is July, so
                    ' tmpmonthNo(3) is 7 and a July row from the month query lands here.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month4 < 0 Or netamtSale_month4 < 0 Then
                            Item1(8) = FormatDecimal(netqtySale_month4 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatDecimal(CDbl(Throw_Total_Footer(8)) + netqtySale_month4 * -1, 2)
                            Item1(9) = FormatDecimal(netamtSale_month4 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatDecimal(CDbl(Throw_Total_Footer(9)) + netamtSale_month4 * -1, 2)
                        Else
                            Item1(8) = FormatDecimal(netqtySale_month4, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatDecimal(CDbl(Throw_Total_Footer(8)) + netqtySale_month4, 2)
                            Item1(9) = FormatDecimal(netamtSale_month4, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatDecimal(CDbl(Throw_Total_Footer(9)) + netamtSale_month4, 2)
                        End If
                    Else
                        ' Without amounts, month 4 is column 5, which in the amount layout would
                        ' hold month 2's amount. The same Item1 slot and footer slot serve
                        ' different columns in the two layouts.
                        If netqtySale_month4 < 0 Then
                            Item1(5) = FormatDecimal(netqtySale_month4 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatDecimal(CDbl(Throw_Total_Footer(5)) + netqtySale_month4 * -1, 2)
                        Else
                            Item1(5) = FormatDecimal(netqtySale_month4, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatDecimal(CDbl(Throw_Total_Footer(5)) + netqtySale_month4, 2)
                        End If
                    End If

                    ' Month 5 uses columns 10 and 11. The amount test can flip a positive
                    ' quantity: quantity 2 with amount -100 shows -2 and 100 in these cells, and
                    ' adds -2 and 100 to footer slots 10 and 11.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month5 < 0 Or netamtSale_month5 < 0 Then
                            Item1(10) = FormatDecimal(netqtySale_month5 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatDecimal(CDbl(Throw_Total_Footer(10)) + netqtySale_month5 * -1, 2)
                            Item1(11) = FormatDecimal(netamtSale_month5 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatDecimal(CDbl(Throw_Total_Footer(11)) + netamtSale_month5 * -1, 2)
                        Else
                            Item1(10) = FormatDecimal(netqtySale_month5, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatDecimal(CDbl(Throw_Total_Footer(10)) + netqtySale_month5, 2)
                            Item1(11) = FormatDecimal(netamtSale_month5, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatDecimal(CDbl(Throw_Total_Footer(11)) + netamtSale_month5, 2)
                        End If
                    Else
                        ' Month 5 in the quantity-only layout sits at 5 + 1 = 6, in both the cell
                        ' and the footer slot.
                        If netqtySale_month5 < 0 Then
                            Item1(6) = FormatDecimal(netqtySale_month5 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + netqtySale_month5 * -1, 2)
                        Else
                            Item1(6) = FormatDecimal(netqtySale_month5, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + netqtySale_month5, 2)
                        End If
                    End If

                    ' Month 6 uses columns 12 and 13; with books from April it is September, and
                    ' tmpmonthNo(5) is 9.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month6 < 0 Or netamtSale_month6 < 0 Then
                            Item1(12) = FormatDecimal(netqtySale_month6 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatDecimal(CDbl(Throw_Total_Footer(12)) + netqtySale_month6 * -1, 2)
                            Item1(13) = FormatDecimal(netamtSale_month6 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = FormatDecimal(CDbl(Throw_Total_Footer(13)) + netamtSale_month6 * -1, 2)
                        Else
                            Item1(12) = FormatDecimal(netqtySale_month6, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatDecimal(CDbl(Throw_Total_Footer(12)) + netqtySale_month6, 2)
                            Item1(13) = FormatDecimal(netamtSale_month6, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = FormatDecimal(CDbl(Throw_Total_Footer(13)) + netamtSale_month6, 2)
                        End If
                    Else
                        ' Month 6 in the quantity-only layout is column and footer slot 7.
                        If netqtySale_month6 < 0 Then
                            Item1(7) = FormatDecimal(netqtySale_month6 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatDecimal(CDbl(Throw_Total_Footer(7)) + netqtySale_month6 * -1, 2)
                        Else
                            Item1(7) = FormatDecimal(netqtySale_month6, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatDecimal(CDbl(Throw_Total_Footer(7)) + netqtySale_month6, 2)
                        End If
                    End If

                    ' Month 7 uses columns 14 and 15. In the quantity-only layout, slot 14 is the
                    ' row total instead, so footer slot 14 holds either the seventh month's
                    ' quantities (October, with books from April) or the grand quantity total,
                    ' depending on the layout.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month7 < 0 Or netamtSale_month7 < 0 Then
                            Item1(14) = FormatDecimal(netqtySale_month7 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatDecimal(CDbl(Throw_Total_Footer(14)) + netqtySale_month7 * -1, 2)
                            Item1(15) = FormatDecimal(netamtSale_month7 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                            Throw_Total_Footer(15) = FormatDecimal(CDbl(Throw_Total_Footer(15)) + netamtSale_month7 * -1, 2)
                        Else
                            Item1(14) = FormatDecimal(netqtySale_month7, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatDecimal(CDbl(Throw_Total_Footer(14)) + netqtySale_month7, 2)
                            Item1(15) = FormatDecimal(netamtSale_month7, 2)
                            If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                            Throw_Total_Footer(15) = FormatDecimal(CDbl(Throw_Total_Footer(15)) + netamtSale_month7, 2)
                        End If
                    Else
                        ' Month 7 in the quantity-only layout is column and footer slot 8.
                        If netqtySale_month7 < 0 Then
                            Item1(8) = FormatDecimal(netqtySale_month7 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatDecimal(CDbl(Throw_Total_Footer(8)) + netqtySale_month7 * -1, 2)
                        Else
                            Item1(8) = FormatDecimal(netqtySale_month7, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatDecimal(CDbl(Throw_Total_Footer(8)) + netqtySale_month7, 2)
                        End If
                    End If

                    ' Month 8 uses columns and footer slots 16 and 17, which exist only in the
                    ' amount layout.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month8 < 0 Or netamtSale_month8 < 0 Then
                            Item1(16) = FormatDecimal(netqtySale_month8 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = FormatDecimal(CDbl(Throw_Total_Footer(16)) + netqtySale_month8 * -1, 2)
                            Item1(17) = FormatDecimal(netamtSale_month8 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = FormatDecimal(CDbl(Throw_Total_Footer(17)) + netamtSale_month8 * -1, 2)
                        Else
                            Item1(16) = FormatDecimal(netqtySale_month8, 2)
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = FormatDecimal(CDbl(Throw_Total_Footer(16)) + netqtySale_month8, 2)
                            Item1(17) = FormatDecimal(netamtSale_month8, 2)
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = FormatDecimal(CDbl(Throw_Total_Footer(17)) + netamtSale_month8, 2)
                        End If
                    Else
                        ' Month 8 in the quantity-only layout is column and footer slot 9.
                        If netqtySale_month8 < 0 Then
                            Item1(9) = FormatDecimal(netqtySale_month8 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatDecimal(CDbl(Throw_Total_Footer(9)) + netqtySale_month8 * -1, 2)
                        Else
                            Item1(9) = FormatDecimal(netqtySale_month8, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatDecimal(CDbl(Throw_Total_Footer(9)) + netqtySale_month8, 2)
                        End If
                    End If

                    ' Month 9 uses columns 18 and 19. With books from April this is December, so
                    ' tmpmonthNo(8) is 12.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month9 < 0 Or netamtSale_month9 < 0 Then
                            Item1(18) = FormatDecimal(netqtySale_month9 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = FormatDecimal(CDbl(Throw_Total_Footer(18)) + netqtySale_month9 * -1, 2)
                            Item1(19) = FormatDecimal(netamtSale_month9 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                            Throw_Total_Footer(19) = FormatDecimal(CDbl(Throw_Total_Footer(19)) + netamtSale_month9 * -1, 2)
                        Else
                            Item1(18) = FormatDecimal(netqtySale_month9, 2)
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = FormatDecimal(CDbl(Throw_Total_Footer(18)) + netqtySale_month9, 2)
                            Item1(19) = FormatDecimal(netamtSale_month9, 2)
                            If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                            Throw_Total_Footer(19) = FormatDecimal(CDbl(Throw_Total_Footer(19)) + netamtSale_month9, 2)
                        End If
                    Else
                        ' Month 9 in the quantity-only layout is column and footer slot 10.
                        If netqtySale_month9 < 0 Then
                            Item1(10) = FormatDecimal(netqtySale_month9 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatDecimal(CDbl(Throw_Total_Footer(10)) + netqtySale_month9 * -1, 2)
                        Else
                            Item1(10) = FormatDecimal(netqtySale_month9, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatDecimal(CDbl(Throw_Total_Footer(10)) + netqtySale_month9, 2)
                        End If
                    End If

                    ' Month 10 uses columns 20 and 21. With books from April this is January, so
                    ' tmpmonthNo(9) is 1. The query's row for month 1 lands here whatever order
                    ' the rows come back in, because matching is by value, not by position.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month10 < 0 Or netamtSale_month10 < 0 Then
                            Item1(20) = FormatDecimal(netqtySale_month10 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = FormatDecimal(CDbl(Throw_Total_Footer(20)) + netqtySale_month10 * -1, 2)
                            Item1(21) = FormatDecimal(netamtSale_month10 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                            Throw_Total_Footer(21) = FormatDecimal(CDbl(Throw_Total_Footer(21)) + netamtSale_month10 * -1, 2)
                        Else
                            Item1(20) = FormatDecimal(netqtySale_month10, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = FormatDecimal(CDbl(Throw_Total_Footer(20)) + netqtySale_month10, 2)
                            Item1(21) = FormatDecimal(netamtSale_month10, 2)
                            If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                            Throw_Total_Footer(21) = FormatDecimal(CDbl(Throw_Total_Footer(21)) + netamtSale_month10, 2)
                        End If
                    Else
                        ' Month 10 in the quantity-only layout is column and footer slot 11.
                        If netqtySale_month10 < 0 Then
                            Item1(11) = FormatDecimal(netqtySale_month10 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatDecimal(CDbl(Throw_Total_Footer(11)) + netqtySale_month10 * -1, 2)
                        Else
                            Item1(11) = FormatDecimal(netqtySale_month10, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = FormatDecimal(CDbl(Throw_Total_Footer(11)) + netqtySale_month10, 2)
                        End If
                    End If

                    ' Month 11 uses columns and footer slots 22 and 23.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month11 < 0 Or netamtSale_month11 < 0 Then
                            Item1(22) = FormatDecimal(netqtySale_month11 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = FormatDecimal(CDbl(Throw_Total_Footer(22)) + netqtySale_month11 * -1, 2)
                            Item1(23) = FormatDecimal(netamtSale_month11 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = FormatDecimal(CDbl(Throw_Total_Footer(23)) + netamtSale_month11 * -1, 2)
                        Else
                            Item1(22) = FormatDecimal(netqtySale_month11, 2)
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = FormatDecimal(CDbl(Throw_Total_Footer(22)) + netqtySale_month11, 2)
                            Item1(23) = FormatDecimal(netamtSale_month11, 2)
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = FormatDecimal(CDbl(Throw_Total_Footer(23)) + netamtSale_month11, 2)
                        End If
                    Else
                        ' Month 11 in the quantity-only layout is column and footer slot 12.
                        If netqtySale_month11 < 0 Then
                            Item1(12) = FormatDecimal(netqtySale_month11 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatDecimal(CDbl(Throw_Total_Footer(12)) + netqtySale_month11 * -1, 2)
                        Else
                            Item1(12) = FormatDecimal(netqtySale_month11, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = FormatDecimal(CDbl(Throw_Total_Footer(12)) + netqtySale_month11, 2)
                        End If
                    End If

                    ' Month 12 is the last month pair, at columns 24 and 25. With books from April
                    ' it is March, and tmpmonthNo(11) is 3.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale_month12 < 0 Or netamtSale_month12 < 0 Then
                            Item1(24) = FormatDecimal(netqtySale_month12 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = FormatDecimal(CDbl(Throw_Total_Footer(24)) + netqtySale_month12 * -1, 2)
                            Item1(25) = FormatDecimal(netamtSale_month12 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                            Throw_Total_Footer(25) = FormatDecimal(CDbl(Throw_Total_Footer(25)) + netamtSale_month12 * -1, 2)
                        Else
                            Item1(24) = FormatDecimal(netqtySale_month12, 2)
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = FormatDecimal(CDbl(Throw_Total_Footer(24)) + netqtySale_month12, 2)
                            Item1(25) = FormatDecimal(netamtSale_month12, 2)
                            If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                            Throw_Total_Footer(25) = FormatDecimal(CDbl(Throw_Total_Footer(25)) + netamtSale_month12, 2)
                        End If
                    Else
                        ' Month 12 in the quantity-only layout is column and footer slot 13, the
                        ' last month before the total.
                        If netqtySale_month12 < 0 Then
                            Item1(13) = FormatDecimal(netqtySale_month12 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = FormatDecimal(CDbl(Throw_Total_Footer(13)) + netqtySale_month12 * -1, 2)
                        Else
                            Item1(13) = FormatDecimal(netqtySale_month12, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = FormatDecimal(CDbl(Throw_Total_Footer(13)) + netqtySale_month12, 2)
                        End If
                    End If

                    ' The row totals are sums of the twelve month values as read, before any sign
                    ' flip, so the total cell can differ from the sum of the displayed month
                    ' cells. Example: month 1 quantity -5 and month 2 quantity 8 display as 5 and
                    ' 8, but netqtySale is 3 and is shown as 3.
                    If ReportFilters(4) = "Y" Then
                        If netqtySale < 0 Or netamtSale < 0 Then
                            Item1(26) = FormatDecimal(netqtySale * -1, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = FormatDecimal(CDbl(Throw_Total_Footer(26)) + netqtySale * -1, 2)
                            Item1(27) = FormatDecimal(netamtSale * -1, 2)
                            If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                            Throw_Total_Footer(27) = FormatDecimal(CDbl(Throw_Total_Footer(27)) + netamtSale * -1, 2)
                        Else
                            Item1(26) = FormatDecimal(netqtySale, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = FormatDecimal(CDbl(Throw_Total_Footer(26)) + netqtySale, 2)
                            Item1(27) = FormatDecimal(netamtSale, 2)
                            If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                            Throw_Total_Footer(27) = FormatDecimal(CDbl(Throw_Total_Footer(27)) + netamtSale, 2)
                        End If
                    Else
                        ' The quantity-only total goes to column 14 and footer slot 14, the last
                        ' visible column of that layout. Its sign is tested on the quantity total
                        ' alone.
                        If netqtySale < 0 Then
                            Item1(14) = FormatDecimal(netqtySale * -1, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatDecimal(CDbl(Throw_Total_Footer(14)) + netqtySale * -1, 2)
                        Else
                            Item1(14) = FormatDecimal(netqtySale, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = FormatDecimal(CDbl(Throw_Total_Footer(14)) + netqtySale, 2)
                        End If
                    End If

                    ' Slot 0 becomes the item's main text under Item Name, and each following slot
                    ' becomes a subitem, in column order.
                    lstItem = New ListViewItem(Item1)
                    ' The tag is a semicolon-separated string holding the report key
                    ' onclickItemwiseTransMonthSaleAnalysis, the item name, filter 1, filter 2 and
                    ' filter 4, each followed by a semicolon. The field order must match whatever
                    ' code reads this tag back.
                    lstItem.Tag = "onclickItemwiseTransMonthSaleAnalysis;" & rsPartyAcList.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";"
                    ' Rows are added one per item, in the item query's name order, while the loop
                    ' is still running. Rows already added therefore remain if the loop stops
                    ' early.
                    MastList.Items.Add(lstItem)
                Else
                    ' Items whose totals are both exactly zero are left out; one non-zero total is
                    ' enough to keep the row. Example: quantity +5 in one month and -5 in another
                    ' gives netqtySale 0, so the row is kept only if netamtSale is non-zero.
                    If Not netqtySale = 0 Or Not netamtSale = 0 Then
                        ' From here to the row add, this branch fills cells, footer slots and the
                        ' tag exactly as the list-everything branch above does. A change to the
                        ' layout or the sign rule has to be made in both places.
                        Item1(0) = rsPartyAcList.Fields("name").Value
                        Item1(1) = Convert.ToString(rsPartyAcList.Fields("unit").Value)

                        ' Items left out add nothing to the footer. When every month of such an
                        ' item is zero, this matches the other branch. Months that cancel out,
                        ' such as +5 and -5 in the quantity-only layout, would have added 5 and 5
                        ' there.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month1 < 0 Or netamtSale_month1 < 0 Then
                                Item1(2) = FormatDecimal(netqtySale_month1 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + netqtySale_month1 * -1, 2)
                                Item1(3) = FormatDecimal(netamtSale_month1 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + netamtSale_month1 * -1, 2)
                            Else
                                Item1(2) = FormatDecimal(netqtySale_month1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + netqtySale_month1, 2)
                                Item1(3) = FormatDecimal(netamtSale_month1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + netamtSale_month1, 2)
                            End If
                        Else
                            ' In the quantity-only layout, the kept item's first-month quantity
                            ' goes to column and footer slot 2. Its sign is judged by the quantity
                            ' alone, as in the other branch.
                            If netqtySale_month1 < 0 Then
                                Item1(2) = FormatDecimal(netqtySale_month1 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + netqtySale_month1 * -1, 2)
                            Else
                                Item1(2) = FormatDecimal(netqtySale_month1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + netqtySale_month1, 2)
                            End If
                        End If

                        ' For a kept item, month 2 goes to columns 4 and 5 with amounts, or to
                        ' column 3 without, matching the list-everything branch.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month2 < 0 Or netamtSale_month2 < 0 Then
                                Item1(4) = FormatDecimal(netqtySale_month2 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + netqtySale_month2 * -1, 2)
                                Item1(5) = FormatDecimal(netamtSale_month2 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatDecimal(CDbl(Throw_Total_Footer(5)) + netamtSale_month2 * -1, 2)
                            Else
                                Item1(4) = FormatDecimal(netqtySale_month2, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + netqtySale_month2, 2)
                                Item1(5) = FormatDecimal(netamtSale_month2, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatDecimal(CDbl(Throw_Total_Footer(5)) + netamtSale_month2, 2)
                            End If
                        Else
                            If netqtySale_month2 < 0 Then
                                Item1(3) = FormatDecimal(netqtySale_month2 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + netqtySale_month2 * -1, 2)
                            Else
                                Item1(3) = FormatDecimal(netqtySale_month2, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + netqtySale_month2, 2)
                            End If
                        End If

                        ' For a kept item, month 3 goes to 6 and 7 with amounts, or 4 without.
                        ' Each footer slot keeps accumulating across all kept rows in the loop.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month3 < 0 Or netamtSale_month3 < 0 Then
                                Item1(6) = FormatDecimal(netqtySale_month3 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + netqtySale_month3 * -1, 2)
                                Item1(7) = FormatDecimal(netamtSale_month3 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatDecimal(CDbl(Throw_Total_Footer(7)) + netamtSale_month3 * -1, 2)
                            Else
                                Item1(6) = FormatDecimal(netqtySale_month3, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + netqtySale_month3, 2)
                                Item1(7) = FormatDecimal(netamtSale_month3, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatDecimal(CDbl(Throw_Total_Footer(7)) + netamtSale_month3, 2)
                            End If
                        Else
                            If netqtySale_month3 < 0 Then
                                Item1(4) = FormatDecimal(netqtySale_month3 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + netqtySale_month3 * -1, 2)
                            Else
                                Item1(4) = FormatDecimal(netqtySale_month3, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + netqtySale_month3, 2)
                            End If
                        End If

                        ' For a kept item, month 4 goes to 8 and 9, or 5 without amounts. The sign
                        ' rule and the blank-slot-to-zero step are the same as above.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month4 < 0 Or netamtSale_month4 < 0 Then
                                Item1(8) = FormatDecimal(netqtySale_month4 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatDecimal(CDbl(Throw_Total_Footer(8)) + netqtySale_month4 * -1, 2)
                                Item1(9) = FormatDecimal(netamtSale_month4 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatDecimal(CDbl(Throw_Total_Footer(9)) + netamtSale_month4 * -1, 2)
                            Else
                                Item1(8) = FormatDecimal(netqtySale_month4, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatDecimal(CDbl(Throw_Total_Footer(8)) + netqtySale_month4, 2)
                                Item1(9) = FormatDecimal(netamtSale_month4, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatDecimal(CDbl(Throw_Total_Footer(9)) + netamtSale_month4, 2)
                            End If
                        Else
                            If netqtySale_month4 < 0 Then
                                Item1(5) = FormatDecimal(netqtySale_month4 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatDecimal(CDbl(Throw_Total_Footer(5)) + netqtySale_month4 * -1, 2)
                            Else
                                Item1(5) = FormatDecimal(netqtySale_month4, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatDecimal(CDbl(Throw_Total_Footer(5)) + netqtySale_month4, 2)
                            End If
                        End If

                        ' For a kept item, month 5 goes to 10 and 11, or 6 without amounts.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month5 < 0 Or netamtSale_month5 < 0 Then
                                Item1(10) = FormatDecimal(netqtySale_month5 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatDecimal(CDbl(Throw_Total_Footer(10)) + netqtySale_month5 * -1, 2)
                                Item1(11) = FormatDecimal(netamtSale_month5 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = FormatDecimal(CDbl(Throw_Total_Footer(11)) + netamtSale_month5 * -1, 2)
                            Else
                                Item1(10) = FormatDecimal(netqtySale_month5, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatDecimal(CDbl(Throw_Total_Footer(10)) + netqtySale_month5, 2)
                                Item1(11) = FormatDecimal(netamtSale_month5, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = FormatDecimal(CDbl(Throw_Total_Footer(11)) + netamtSale_month5, 2)
                            End If
                        Else
                            If netqtySale_month5 < 0 Then
                                Item1(6) = FormatDecimal(netqtySale_month5 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + netqtySale_month5 * -1, 2)
                            Else
                                Item1(6) = FormatDecimal(netqtySale_month5, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + netqtySale_month5, 2)
                            End If
                        End If

                        ' For a kept item, month 6 goes to 12 and 13, or 7 without amounts.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month6 < 0 Or netamtSale_month6 < 0 Then
                                Item1(12) = FormatDecimal(netqtySale_month6 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = FormatDecimal(CDbl(Throw_Total_Footer(12)) + netqtySale_month6 * -1, 2)
                                Item1(13) = FormatDecimal(netamtSale_month6 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = FormatDecimal(CDbl(Throw_Total_Footer(13)) + netamtSale_month6 * -1, 2)
                            Else
                                Item1(12) = FormatDecimal(netqtySale_month6, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = FormatDecimal(CDbl(Throw_Total_Footer(12)) + netqtySale_month6, 2)
                                Item1(13) = FormatDecimal(netamtSale_month6, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = FormatDecimal(CDbl(Throw_Total_Footer(13)) + netamtSale_month6, 2)
                            End If
                        Else
                            If netqtySale_month6 < 0 Then
                                Item1(7) = FormatDecimal(netqtySale_month6 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatDecimal(CDbl(Throw_Total_Footer(7)) + netqtySale_month6 * -1, 2)
                            Else
                                Item1(7) = FormatDecimal(netqtySale_month6, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatDecimal(CDbl(Throw_Total_Footer(7)) + netqtySale_month6, 2)
                            End If
                        End If

                        ' For a kept item, month 7 goes to 14 and 15, or 8 without amounts.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month7 < 0 Or netamtSale_month7 < 0 Then
                                Item1(14) = FormatDecimal(netqtySale_month7 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = FormatDecimal(CDbl(Throw_Total_Footer(14)) + netqtySale_month7 * -1, 2)
                                Item1(15) = FormatDecimal(netamtSale_month7 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                Throw_Total_Footer(15) = FormatDecimal(CDbl(Throw_Total_Footer(15)) + netamtSale_month7 * -1, 2)
                            Else
                                Item1(14) = FormatDecimal(netqtySale_month7, 2)
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = FormatDecimal(CDbl(Throw_Total_Footer(14)) + netqtySale_month7, 2)
                                Item1(15) = FormatDecimal(netamtSale_month7, 2)
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                Throw_Total_Footer(15) = FormatDecimal(CDbl(Throw_Total_Footer(15)) + netamtSale_month7, 2)
                            End If
                        Else
                            If netqtySale_month7 < 0 Then
                                Item1(8) = FormatDecimal(netqtySale_month7 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatDecimal(CDbl(Throw_Total_Footer(8)) + netqtySale_month7 * -1, 2)
                            Else
                                Item1(8) = FormatDecimal(netqtySale_month7, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatDecimal(CDbl(Throw_Total_Footer(8)) + netqtySale_month7, 2)
                            End If
                        End If

                        ' For a kept item, month 8 goes to 16 and 17, or 9 without amounts.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month8 < 0 Or netamtSale_month8 < 0 Then
                                Item1(16) = FormatDecimal(netqtySale_month8 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                Throw_Total_Footer(16) = FormatDecimal(CDbl(Throw_Total_Footer(16)) + netqtySale_month8 * -1, 2)
                                Item1(17) = FormatDecimal(netamtSale_month8 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                Throw_Total_Footer(17) = FormatDecimal(CDbl(Throw_Total_Footer(17)) + netamtSale_month8 * -1, 2)
                            Else
                                Item1(16) = FormatDecimal(netqtySale_month8, 2)
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                Throw_Total_Footer(16) = FormatDecimal(CDbl(Throw_Total_Footer(16)) + netqtySale_month8, 2)
                                Item1(17) = FormatDecimal(netamtSale_month8, 2)
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                Throw_Total_Footer(17) = FormatDecimal(CDbl(Throw_Total_Footer(17)) + netamtSale_month8, 2)
                            End If
                        Else
                            If netqtySale_month8 < 0 Then
                                Item1(9) = FormatDecimal(netqtySale_month8 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatDecimal(CDbl(Throw_Total_Footer(9)) + netqtySale_month8 * -1, 2)
                            Else
                                Item1(9) = FormatDecimal(netqtySale_month8, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatDecimal(CDbl(Throw_Total_Footer(9)) + netqtySale_month8, 2)
                            End If
                        End If

                        ' For a kept item, month 9 goes to 18 and 19, or 10 without amounts.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month9 < 0 Or netamtSale_month9 < 0 Then
                                Item1(18) = FormatDecimal(netqtySale_month9 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                Throw_Total_Footer(18) = FormatDecimal(CDbl(Throw_Total_Footer(18)) + netqtySale_month9 * -1, 2)
                                Item1(19) = FormatDecimal(netamtSale_month9 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                Throw_Total_Footer(19) = FormatDecimal(CDbl(Throw_Total_Footer(19)) + netamtSale_month9 * -1, 2)
                            Else
                                Item1(18) = FormatDecimal(netqtySale_month9, 2)
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                Throw_Total_Footer(18) = FormatDecimal(CDbl(Throw_Total_Footer(18)) + netqtySale_month9, 2)
                                Item1(19) = FormatDecimal(netamtSale_month9, 2)
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                Throw_Total_Footer(19) = FormatDecimal(CDbl(Throw_Total_Footer(19)) + netamtSale_month9, 2)
                            End If
                        Else
                            If netqtySale_month9 < 0 Then
                                Item1(10) = FormatDecimal(netqtySale_month9 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatDecimal(CDbl(Throw_Total_Footer(10)) + netqtySale_month9 * -1, 2)
                            Else
                                Item1(10) = FormatDecimal(netqtySale_month9, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatDecimal(CDbl(Throw_Total_Footer(10)) + netqtySale_month9, 2)
                            End If
                        End If

                        ' For a kept item, month 10 goes to 20 and 21, or 11 without amounts.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month10 < 0 Or netamtSale_month10 < 0 Then
                                Item1(20) = FormatDecimal(netqtySale_month10 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                Throw_Total_Footer(20) = FormatDecimal(CDbl(Throw_Total_Footer(20)) + netqtySale_month10 * -1, 2)
                                Item1(21) = FormatDecimal(netamtSale_month10 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                Throw_Total_Footer(21) = FormatDecimal(CDbl(Throw_Total_Footer(21)) + netamtSale_month10 * -1, 2)
                            Else
                                Item1(20) = FormatDecimal(netqtySale_month10, 2)
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                Throw_Total_Footer(20) = FormatDecimal(CDbl(Throw_Total_Footer(20)) + netqtySale_month10, 2)
                                Item1(21) = FormatDecimal(netamtSale_month10, 2)
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                Throw_Total_Footer(21) = FormatDecimal(CDbl(Throw_Total_Footer(21)) + netamtSale_month10, 2)
                            End If
                        Else
                            If netqtySale_month10 < 0 Then
                                Item1(11) = FormatDecimal(netqtySale_month10 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = FormatDecimal(CDbl(Throw_Total_Footer(11)) + netqtySale_month10 * -1, 2)
                            Else
                                Item1(11) = FormatDecimal(netqtySale_month10, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = FormatDecimal(CDbl(Throw_Total_Footer(11)) + netqtySale_month10, 2)
                            End If
                        End If

                        ' For a kept item, month 11 goes to 22 and 23, or 12 without amounts.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month11 < 0 Or netamtSale_month11 < 0 Then
                                Item1(22) = FormatDecimal(netqtySale_month11 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                Throw_Total_Footer(22) = FormatDecimal(CDbl(Throw_Total_Footer(22)) + netqtySale_month11 * -1, 2)
                                Item1(23) = FormatDecimal(netamtSale_month11 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                Throw_Total_Footer(23) = FormatDecimal(CDbl(Throw_Total_Footer(23)) + netamtSale_month11 * -1, 2)
                            Else
                                Item1(22) = FormatDecimal(netqtySale_month11, 2)
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                Throw_Total_Footer(22) = FormatDecimal(CDbl(Throw_Total_Footer(22)) + netqtySale_month11, 2)
                                Item1(23) = FormatDecimal(netamtSale_month11, 2)
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                Throw_Total_Footer(23) = FormatDecimal(CDbl(Throw_Total_Footer(23)) + netamtSale_month11, 2)
                            End If
                        Else
                            If netqtySale_month11 < 0 Then
                                Item1(12) = FormatDecimal(netqtySale_month11 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = FormatDecimal(CDbl(Throw_Total_Footer(12)) + netqtySale_month11 * -1, 2)
                            Else
                                Item1(12) = FormatDecimal(netqtySale_month11, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = FormatDecimal(CDbl(Throw_Total_Footer(12)) + netqtySale_month11, 2)
                            End If
                        End If

                        ' For a kept item, month 12 goes to 24 and 25, or 13 without amounts.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale_month12 < 0 Or netamtSale_month12 < 0 Then
                                Item1(24) = FormatDecimal(netqtySale_month12 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                Throw_Total_Footer(24) = FormatDecimal(CDbl(Throw_Total_Footer(24)) + netqtySale_month12 * -1, 2)
                                Item1(25) = FormatDecimal(netamtSale_month12 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                Throw_Total_Footer(25) = FormatDecimal(CDbl(Throw_Total_Footer(25)) + netamtSale_month12 * -1, 2)
                            Else
                                Item1(24) = FormatDecimal(netqtySale_month12, 2)
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                Throw_Total_Footer(24) = FormatDecimal(CDbl(Throw_Total_Footer(24)) + netqtySale_month12, 2)
                                Item1(25) = FormatDecimal(netamtSale_month12, 2)
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                Throw_Total_Footer(25) = FormatDecimal(CDbl(Throw_Total_Footer(25)) + netamtSale_month12, 2)
                            End If
                        Else
                            If netqtySale_month12 < 0 Then
                                Item1(13) = FormatDecimal(netqtySale_month12 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = FormatDecimal(CDbl(Throw_Total_Footer(13)) + netqtySale_month12 * -1, 2)
                            Else
                                Item1(13) = FormatDecimal(netqtySale_month12, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = FormatDecimal(CDbl(Throw_Total_Footer(13)) + netqtySale_month12, 2)
                            End If
                        End If

                        ' The kept item's totals go to 26 and 27 with amounts. Because this branch
                        ' is only entered when at least one total is non-zero, these cells are
                        ' never both zero.
                        If ReportFilters(4) = "Y" Then
                            If netqtySale < 0 Or netamtSale < 0 Then
                                Item1(26) = FormatDecimal(netqtySale * -1, 2)
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = FormatDecimal(CDbl(Throw_Total_Footer(26)) + netqtySale * -1, 2)
                                Item1(27) = FormatDecimal(netamtSale * -1, 2)
                                If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                                Throw_Total_Footer(27) = FormatDecimal(CDbl(Throw_Total_Footer(27)) + netamtSale * -1, 2)
                            Else
                                Item1(26) = FormatDecimal(netqtySale, 2)
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = FormatDecimal(CDbl(Throw_Total_Footer(26)) + netqtySale, 2)
                                Item1(27) = FormatDecimal(netamtSale, 2)
                                If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                                Throw_Total_Footer(27) = FormatDecimal(CDbl(Throw_Total_Footer(27)) + netamtSale, 2)
                            End If
                        Else
                            ' Without amounts, the kept item's quantity total goes to column and
                            ' footer slot 14. It can be zero here when only the amount total was
                            ' non-zero.
                            If netqtySale < 0 Then
                                Item1(14) = FormatDecimal(netqtySale * -1, 2)
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = FormatDecimal(CDbl(Throw_Total_Footer(14)) + netqtySale * -1, 2)
                            Else
                                Item1(14) = FormatDecimal(netqtySale, 2)
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = FormatDecimal(CDbl(Throw_Total_Footer(14)) + netqtySale, 2)
                            End If
                        End If

                        ' The row is built from the same shared buffer as in the other branch,
                        ' after every visible cell for this item has been written.
                        lstItem = New ListViewItem(Item1)
                        lstItem.Tag = "onclickItemwiseTransMonthSaleAnalysis;" & rsPartyAcList.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";"
                        MastList.Items.Add(lstItem)
                    End If
                End If
                ' Advancing the item recordset sits outside both branches, so listed and skipped
                ' items move the loop on alike.
                rsPartyAcList.MoveNext()
            End While
        End If

        ' These closing steps run on both paths, including the early refresh exit. They leave
        ' reportAbort and tmpentercnt set to True after every call.
        tmpentercnt = True
        reportAbort = True
        ' Hides the progress bar whether the loop finished, stopped early or never ran. DoEvents
        ' then lets the window repaint the final list before control returns to the caller.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
