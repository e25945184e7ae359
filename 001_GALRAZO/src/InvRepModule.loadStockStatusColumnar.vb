' Fills a ListView with a stock grid as of a chosen date: one row per item and one quantity column
' per location, with an optional value column after each. Headers are built first from the
' location masters. A single SQL query then takes each item's latest ledger balance per location
' on or before the as-on date, optionally unioned with items that have no location stock. Rows
' arrive sorted by item name and location name, and a control-break loop fills SetList for one
' item at a time. When the item code changes, it formats the cells, adds them into the string
' totals in Throw_Total_Footer, and adds a ListViewItem whose Tag holds a semicolon-delimited
' drill-down request. The last item is flushed after the loop, AutoFooter builds the footer, and
' every exit path ends at the shared cleanup label Aba.
Imports ADODB
Imports Microsoft.VisualBasic.ControlChars
Partial Public Class InvRepModule


    ''' <summary>
    ''' Builds the location-wise columnar stock report into MastList. Columns are, in order: item,
    ''' unit, one quantity column per location (followed by an "Amt." column when ReportFilters(7)
    ''' is "Y"), "Total Stock", and "Total Amount" when values are on. Nothing here sets
    ''' AppGlobals.reportAbort to False, so the caller must clear it first, or the loop stops at the
    ''' first record.
    ''' </summary>
    Public Sub loadStockStatusColumnar(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts records handled so far, starting at 1, and drives the progress bar percentage.
        Dim tmpCount As Long

        ' Starts as Nothing, which VB string concatenation treats as empty. It collects the
        ' item-scope clauses that are appended to the ledger WHERE clause.
        Dim dateCondition As String

        ' When the refresh box is ticked and an earlier call has already loaded the report,
        ' nothing is rebuilt. The existing grid stays as it is, and control jumps straight to the
        ' shared cleanup at Aba.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo Aba
        End If
        ' Set before building, so the next call made with refresh ticked takes the skip path
        ' above. The caller holds this flag through ByRef.
        ReportReload = True
        LableHading.Text = "Stock Status (Location Wise Columnar)"
        ' Both items and columns are cleared, because the column set depends on the current
        ' locations and on the value option.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call IniTlead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Dim Qrylocation As String = Nothing
        Dim RsItem As New ADODB.Recordset
        Dim loccnt As Integer

        ' loccnt is the stride between location quantity columns. It is 1 when each location has a
        ' single column and 2 when an amount column follows each one. Every later loop over
        ' location columns steps by it.
        loccnt = 1
        If ReportFilters(7) = "Y" Then
            loccnt = 2
        End If
        Call IniTlead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Column 0 is always the item text and column 1 the unit. Location columns therefore start
        ' at index 2, which is why every location loop begins at 2.
        MastList.Columns.Add("Item Detail", 330, HorizontalAlignment.Left)
        ' Any value other than "Main" or "Alternate" gets sub-unit handling, here as well as in
        ' the query and in decimal formatting.
        If ReportFilters(6) = "Main" Then
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(6) = "Alternate" Then
            MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If


        ' Location columns come from master1 rows of mastertype 11, ordered by name and then code.
        ' Their header text is the location name, which the fill loop later matches against each
        ' row's mcname.
        Qrylocation = " select  code,name as mc from master1 where mastertype = 11 order by name,code"
        RsItem = AppGlobals.RunSqlQueryReturn(Qrylocation, 1)
        ' With no locations the grid has only the item, unit and total columns, so no record can
        ' land in a location cell.
        If RsItem.RecordCount > 0 Then
            For ictr As Integer = 0 To RsItem.RecordCount - 1
                ' Example with values on and locations A and B: columns become Item(0), Unit(1),
                ' A(2), A Amt.(3), B(4), B Amt.(5), Total Stock(6), Total Amount(7), so Count is
                ' 8.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add(RsItem.Fields("mc").Value, 150, HorizontalAlignment.Right)
                    MastList.Columns.Add(RsItem.Fields("mc").Value & " Amt.", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(RsItem.Fields("mc").Value, 150, HorizontalAlignment.Right)
                End If
                ' The loop is driven by RecordCount, so MoveNext must run once per pass to keep
                ' the field reads in step with the counter.
                RsItem.MoveNext()
            Next
        End If
        ' Total Stock is the last column when values are off and sits at Count - 2 when they are
        ' on. The flush code writes to exactly these positions.
        MastList.Columns.Add("Total Stock", 150, HorizontalAlignment.Right)

        ' When present, Total Amount is always the last column, at Count - 1.
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Total Amount", 150, HorizontalAlignment.Right)
        End If

        Call AutoWidth("ClosingStockAlphabeticalColumnar", MastList)
        Call SetListViewWidth(MastList)

        ' Details view is what makes the column headers and subitems visible.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The as-on date in ReportFilters(3) goes through AsOnDatePickers when the company date
        ' type equals ShortCode. Otherwise it is shown as dd-MM-yyyy, which requires
        ' ReportFilters(3) to convert with CDate.
        If AppGlobals.Comp_CompanyDateType = ShortCode Then
            Lbl_Header5.Text = "Report as on : " & AsOnDatePickers(ReportFilters(3))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        ' ReportFilters(0) selects the item scope, and the same five values drive the SQL filter
        ' below. An unrecognised value leaves this header unchanged and the query without an item
        ' filter.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Items "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Items"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If
        ' The header names the unit kind chosen in ReportFilters(6).
        Lbl_Header3.Text = ReportFilters(6) & " Unit "

        ' VB arrays take an upper bound, so SetList has Columns.Count + 1 slots. Indices 0 to
        ' Count - 1 mirror the columns one to one, and the extra last slot is never filled. The
        ' array is reused for every item and blanked after each flush.
        Dim SetList(MastList.Columns.Count) As String
        Dim lstitm As New ListViewItem
        Dim SqlItem As String

        ' Curstock sums the current item's value across locations and QtyStock its quantity. Both
        ' feed the total cells and reset to 0 after each flush.
        Dim Curstock As Double = 0
        Dim QtyStock As Double = 0
        Dim lastcode As Long = 999999999999999999
        Dim Locset As Boolean = False
        Dim ItemSet As Boolean = False

        ' The 3 is only a default that the inventory setting replaces at once. Method 3 takes
        ' values straight from the ledger balance amount; any other value calls the costing
        ' routine for each cell.
        Dim StkValueMethod As Integer = 3
        StkValueMethod = InventorySettings.StkValueMethod

        If ReportFilters(0) = "ALL" Then
            ' For ALL, dateCondition becomes a single space, so the WHERE clause gets no extra
            ' item test.
            dateCondition = dateCondition & " "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' Group scope puts the text from R8 in front of -1 inside the IN list, so the list
            ' always holds at least the -1 entry.
            dateCondition = dateCondition & " and   parentcode in (" & R8(ReportFilters(1)) & "-1)"
        ElseIf ReportFilters(0) = "ONE" Then
            ' Single-item scope matches Mastercode1 against the value MS.MasterName2Code gives for
            ' the name in ReportFilters(2) and type 6.
            dateCondition = dateCondition & " and Mastercode1 = " & MS.MasterName2Code(ReportFilters(2), 6, 0) & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' AppGlobals.TempSelectedItem must hold a non-empty, comma-separated list of codes, or
            ' the IN clause is empty.
            dateCondition = dateCondition & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' Category scope keeps items whose mastercode appears in mastercategory under the
            ' category code obtained the same way, with type 121.
            dateCondition = dateCondition & " and Mastercode1 in (select mastercode from mastercategory where catecode = " & MS.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If

        ' Starting at 1 makes the first record already show progress. With 4 records the bar reads
        ' 25, 50, 75 and then 100 on the last.
        tmpCount = 1

        ' The outer select wraps everything, including the optional union, in the derived table
        ' vvk. This lets one ORDER BY sort the combined rows.
        Sqlitem = " select * from   ( "
        ' ReportFilters(5) is inserted as a master1 column name, and its value becomes itemname2,
        ' the text shown in the item column. itemname (m1.name) is read separately for the
        ' drill-down Tag.
        Sqlitem = Sqlitem & "   Select   m1.name as itemname,m1." & ReportFilters(5) & " as itemname2,m2.name as mcname,t3.BalAmt as amt,rpt.* "
        ' qty comes from whichever of the three balance columns matches the chosen unit; amt is
        ' always BalAmt.
        If ReportFilters(6) = "Main" Then
            Sqlitem = Sqlitem & ",t3.Balqty as qty"
        ElseIf ReportFilters(6) = "Alternate" Then
            Sqlitem = Sqlitem & " ,t3.BalqtyAlt  as qty"
        Else
            Sqlitem = Sqlitem & " ,t3.BalqtySub  as qty"
        End If
        Sqlitem = Sqlitem & " , Unt.name as Unit "
        ' One of these five parentheses opens the RPt subquery, and each of the other four closes
        ' after a join clause below. Adding or removing a join must keep the count matched.
        Sqlitem = Sqlitem & " From (((((" 'Record Sort   
        ' RPt holds, for each pair of item (MasterCode1) and location (MasterCode2), the latest
        ' ledger date on or before the as-on date.
        Sqlitem = Sqlitem & " SELECT T2.MasterCode1,T2.MasterCode2,Max(t2.Date) as MD"
        Sqlitem = Sqlitem & "   FROM TB_StockLedger AS t2  "
        ' Only master1 rows with b18 = -1 and mastertype 6 count as items, and ledger rows with
        ' location code 0 are excluded. The item-scope clause from dateCondition is appended here.
        Sqlitem = Sqlitem & " WHERE t2.Mastercode1 in ( select code from master1 where b18 = -1 and mastertype = 6) And t2.Mastercode2 <> 0 " & dateCondition
        ' The as-on date is inlined as the literal Datesave produces, so the cut-off includes
        ' ledger rows dated on that day.
        Sqlitem = Sqlitem & " and t2.date <=  " & Datesave(CDate(ReportFilters(3)), 0, False) & "  Group By T2.MasterCode1,T2.MasterCode2) as RPt"
        ' Joining back on item, location and that latest date fetches the balance columns as they
        ' stood on the as-on date. The result is the row for that date, not a sum over a period.
        Sqlitem = Sqlitem & " Left Join   TB_StockLedger  as T3  on T3.MasterCode1=Rpt.MasterCode1 and T3.Date=Rpt.MD "
        Sqlitem = Sqlitem & " and T3.MasterCode2=Rpt.MasterCode2 )"
        Sqlitem = Sqlitem & " left join master1 as m1 on  m1.code = rpt.mastercode1)"

        ' The unit name comes from the master referenced by m1.v1, v4 or v8, matching the unit
        ' chosen for qty.
        If ReportFilters(6) = "Main" Then
            Sqlitem = Sqlitem & " left join master1 as Unt on  Unt.code = m1.v1)"
        ElseIf ReportFilters(6) = "Alternate" Then
            Sqlitem = Sqlitem & " left join master1 as Unt on  Unt.code = m1.v4)"
        Else
            Sqlitem = Sqlitem & " left join master1 as Unt on  Unt.code = m1.v8)"
        End If

        ' m2 supplies mcname, the location name that the fill loop compares with the column
        ' headers.
        Sqlitem = Sqlitem & " left join master1 as m2 on  m2.code = rpt.mastercode2)"

        ' Only when zero-stock items are wanted and the scope is ALL, a union adds one row per
        ' item that has no ledger entry with a non-zero location. That row carries master 201's
        ' name with qty and amt 0, and it lands in a cell only if that name matches a location
        ' header.
        If ReportFilters(4) = "Y" And ReportFilters(0) = "ALL" Then
            Sqlitem = Sqlitem & "     union all "
            Sqlitem = Sqlitem & "select m1.name as itemname," & ReportFilters(5) & " as itemname2 "
            Sqlitem = Sqlitem & ",(select name from master1 where code = 201) as mcname,0 as amt "
            ' mastercode2 is 201 and md is a fixed literal. This keeps the union's column list in
            ' the same order as the first select's rpt.* fields.
            Sqlitem = Sqlitem & ",code as mastercode1,201 as mastercode2, " & Datesave(CDate("01-Nov-1900"), 0, False) & " as md,0 as qty "
            If ReportFilters(6) = "Main" Then
                Sqlitem = Sqlitem & ",(select name from master1 where code = m1.v1)  as unit "
            ElseIf ReportFilters(6) = "Alternate" Then
                Sqlitem = Sqlitem & ",(select name from master1 where code = m1.v4)  as unit "
            Else
                Sqlitem = Sqlitem & ",(select name from master1 where code = m1.v8)  as unit "
            End If
            Sqlitem = Sqlitem & " from master1 as m1 "
            Sqlitem = Sqlitem & " where code not in (select mastercode1 from TB_StockLedger where MasterCode2 <> 0 group by mastercode1) "
            Sqlitem = Sqlitem & " and MasterType  = 6 and b18 = -1"
        Else
            ' Without the union, rows whose main-unit balance (balqty) is zero are dropped,
            ' whichever unit is displayed.
            Sqlitem = Sqlitem & " where t3.balqty <> 0  "
        End If
        ' Sorting by item name and then location name keeps each item's rows together, which the
        ' control-break loop below depends on.
        Sqlitem = Sqlitem & " ) as  vvk order by  itemname,mcname"

        RsItem = AppGlobals.RunSqlQueryReturn(Sqlitem, 1)


        Dim litmcnt As Integer = 0
        ' itemgrandtot holds the item code of the previous record. The negative start value keeps
        ' the first record from triggering a flush, and the > 0 test assumes item codes are
        ' positive.
        Dim itemgrandtot As Double = -9999999

        ' tmpitem keeps the previous record's item name for the Tag. By flush time the recordset
        ' already points at the next item.
        Dim tmpitem As String = ""
        ' Painting is suspended while rows are added; the matching EndUpdate runs at Aba on every
        ' exit path.
        MastList.BeginUpdate()

        ' An empty result adds no rows but still reaches the footer at Endprocess.
        If RsItem.RecordCount > 0 Then
            Do While Not RsItem.EOF
                ' An abort jumps straight to Aba. The pending item row and AutoFooter are both
                ' skipped, so the grid keeps the rows added so far with no footer rebuilt.
                If AppGlobals.reportAbort Then GoTo Aba
                PrgressBar.Value = CInt(tmpCount / RsItem.RecordCount * 100)
                tmpCount = tmpCount + 1

                ' Control break: the current record belongs to a new item. The accumulated cells
                ' of the previous item are finished and added before this record is read.
                If itemgrandtot > 0 And (itemgrandtot <> RsItem.Fields("mastercode1").Value) Then

                    ' Unless zero-stock items were asked for, an item whose location quantities
                    ' sum to 0 is dropped. Its cells are cleared at Labelnext and nothing is added
                    ' to the footer totals.
                    If ReportFilters(4) <> "Y" And QtyStock = 0 Then
                        GoTo Labelnext
                    End If

                    If ReportFilters(7) = "Y" Then
                        ' Worked with two locations, Count is 8 and lcntr runs 2 and 4. Each pass
                        ' formats the quantity at lcntr and the amount at lcntr + 1. The bound
                        ' Count - 3 stops before the two total columns.
                        For lcntr = 2 To MastList.Columns.Count - 3 Step loccnt
                            ' A blank cell is a location where the item had no row. It stays blank
                            ' and adds nothing to the footer.
                            If Trim(SetList(lcntr)) <> "" Then
                                If ReportFilters(6) = "Main" Then
                                    SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.QtyDecimal)
                                    ' Footer entries are strings. A blank one is seeded with 0 so
                                    ' CDbl can add to it, and the sum is stored back formatted
                                    ' with the unit's decimals.
                                    If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                                    Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.QtyDecimal)
                                ElseIf ReportFilters(6) = "Alternate" Then
                                    SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.AltQtyDecimal)
                                    If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                                    Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.AltQtyDecimal)
                                Else
                                    SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.SubUnitDecimal)
                                    If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                                    Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.SubUnitDecimal)
                                End If
                            End If
                            If Trim(SetList(lcntr + 1)) <> "" Then
                                ' Amount cells and their footers use the currency decimal places,
                                ' not the quantity decimals.
                                SetList(lcntr + 1) = Showpricedecimal(SetList(lcntr + 1), DefaultInfoSettings.CurrencyDecimalPlace)
                                If Trim(Throw_Total_Footer(lcntr + 1)) = "" Then : Throw_Total_Footer(lcntr + 1) = 0 : End If
                                Throw_Total_Footer(lcntr + 1) = Showpricedecimal(CDbl(Throw_Total_Footer(lcntr + 1)) + CDbl(SetList(lcntr + 1)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        Next
                        If ReportFilters(6) = "Main" Then
                            ' The item's summed quantity goes into Total Stock at Count - 2, and
                            ' its footer grows by the same amount.
                            SetList(MastList.Columns.Count - 2) = Showqty(QtyStock, InventorySettings.QtyDecimal)
                            If Trim(Throw_Total_Footer(MastList.Columns.Count - 2)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 2) = 0 : End If
                            ' Adding a string footer to the Double QtyStock relies on VB's
                            ' implicit conversion, so the result is numeric addition.
                            Throw_Total_Footer(MastList.Columns.Count - 2) = Showqty(Throw_Total_Footer(MastList.Columns.Count - 2) + QtyStock, InventorySettings.QtyDecimal)
                        ElseIf ReportFilters(6) = "Alternate" Then
                            SetList(MastList.Columns.Count - 2) = Showqty(QtyStock, InventorySettings.AltQtyDecimal)
                            If Trim(Throw_Total_Footer(MastList.Columns.Count - 2)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 2) = 0 : End If
                            Throw_Total_Footer(MastList.Columns.Count - 2) = Showqty(Throw_Total_Footer(MastList.Columns.Count - 2) + QtyStock, InventorySettings.AltQtyDecimal)
                        Else
                            SetList(MastList.Columns.Count - 2) = Showqty(QtyStock, InventorySettings.SubUnitDecimal)
                            If Trim(Throw_Total_Footer(MastList.Columns.Count - 2)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 2) = 0 : End If
                            Throw_Total_Footer(MastList.Columns.Count - 2) = Showqty(Throw_Total_Footer(MastList.Columns.Count - 2) + QtyStock, InventorySettings.SubUnitDecimal)
                        End If
                        ' Total Amount, at Count - 1, takes the item's summed value from Curstock.
                        SetList(MastList.Columns.Count - 1) = Showpricedecimal(Curstock, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Trim(Throw_Total_Footer(MastList.Columns.Count - 1)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 1) = 0 : End If
                        Throw_Total_Footer(MastList.Columns.Count - 1) = Showpricedecimal(Throw_Total_Footer(MastList.Columns.Count - 1) + Curstock, DefaultInfoSettings.CurrencyDecimalPlace)
                    Else

                        ' Without values each location has one column, so lcntr steps by 1 from 2
                        ' to Count - 2, leaving the last column for Total Stock. With three
                        ' locations Count is 6 and lcntr runs 2, 3, 4.
                        For lcntr = 2 To MastList.Columns.Count - 2 Step loccnt
                            If Trim(SetList(lcntr)) <> "" Then
                                If ReportFilters(6) = "Main" Then
                                    SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.QtyDecimal)
                                    If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                                    Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.QtyDecimal)
                                ElseIf ReportFilters(6) = "Alternate" Then
                                    SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.AltQtyDecimal)
                                    If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                                    Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.AltQtyDecimal)
                                Else
                                    SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.SubUnitDecimal)
                                    If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                                    Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.SubUnitDecimal)
                                End If
                            End If
                        Next
                        If ReportFilters(6) = "Main" Then
                            ' Total Stock is the last column here. Its footer adds the freshly
                            ' formatted cell back through CDbl.
                            SetList(MastList.Columns.Count - 1) = Showqty(QtyStock, InventorySettings.QtyDecimal)
                            If Trim(Throw_Total_Footer(MastList.Columns.Count - 1)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 1) = 0 : End If
                            Throw_Total_Footer(MastList.Columns.Count - 1) = Showqty(CDbl(Throw_Total_Footer(MastList.Columns.Count - 1)) + CDbl(SetList(MastList.Columns.Count - 1)), InventorySettings.QtyDecimal)

                        ElseIf ReportFilters(6) = "Alternate" Then
                            SetList(MastList.Columns.Count - 1) = Showqty(QtyStock, InventorySettings.AltQtyDecimal)
                            If Trim(Throw_Total_Footer(MastList.Columns.Count - 1)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 1) = 0 : End If
                            Throw_Total_Footer(MastList.Columns.Count - 1) = Showqty(CDbl(Throw_Total_Footer(MastList.Columns.Count - 1)) + CDbl(SetList(MastList.Columns.Count - 1)), InventorySettings.AltQtyDecimal)
                        Else
                            SetList(MastList.Columns.Count - 1) = Showqty(QtyStock, InventorySettings.SubUnitDecimal)
                            If Trim(Throw_Total_Footer(MastList.Columns.Count - 1)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 1) = 0 : End If
                            Throw_Total_Footer(MastList.Columns.Count - 1) = Showqty(Throw_Total_Footer(MastList.Columns.Count - 1) + QtyStock, InventorySettings.SubUnitDecimal)
                        End If
                    End If

                    ' The row is built from the whole SetList array, so slot order in SetList must
                    ' match the headers exactly.
                    lstitm = New ListViewItem(SetList)
                    ' The Tag is a semicolon-separated drill-down request: report name, item name,
                    ' scope ALL, two empty fields, R14 of an empty string, the as-on date and the
                    ' display column. Then come three Y/N flags marking Main, Alternate or Sub,
                    ' the value flag, ReportFilters(8), and flags that differ by detail setting.
                    If InventorySettings.SerialNoWiseDetails = True Then
                        ' Unlike the column and decimal branches, which send any other value to
                        ' sub-unit handling, these Tag branches need ReportFilters(6) to be
                        ' exactly "Main", "Alternate" or "Sub".
                        If ReportFilters(6) = "Main" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                        ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"

                        ElseIf ReportFilters(6) = "Alternate" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"


                        ElseIf ReportFilters(6) = "Sub" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"


                        End If
                    End If

                    ' The detail-setting blocks run in sequence and each one overwrites Tag. When
                    ' several settings are on, the last true one wins: MRP over batch over
                    ' parameter over serial number.
                    If InventorySettings.ParameterDetails = True Then
                        If ReportFilters(6) = "Main" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                        ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                        ElseIf ReportFilters(6) = "Alternate" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                        ElseIf ReportFilters(6) = "Sub" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"


                        End If

                    End If

                    ' The batch variant sets the third of the four detail flags that follow
                    ' ReportFilters(8).
                    If InventorySettings.EnableBatch = True Then
                        If ReportFilters(6) = "Main" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                        ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                        ElseIf ReportFilters(6) = "Alternate" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                        ElseIf ReportFilters(6) = "Sub" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"


                        End If

                    End If
                    ' The MRP variant sets the fourth detail flag, and it is checked last, so its
                    ' Tag survives when other settings are also on.
                    If InventorySettings.MRPWiseDetails = True Then
                        If ReportFilters(6) = "Main" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                        ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                        ElseIf ReportFilters(6) = "Alternate" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                        ElseIf ReportFilters(6) = "Sub" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"


                        End If
                    End If
                    ' With no detail setting on, the Tag carries the same flags as the
                    ' serial-number case.
                    If InventorySettings.SerialNoWiseDetails = False And InventorySettings.ParameterDetails = False And InventorySettings.EnableBatch = False And InventorySettings.MRPWiseDetails = False Then
                        If ReportFilters(6) = "Main" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                        ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                        ElseIf ReportFilters(6) = "Alternate" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                        ElseIf ReportFilters(6) = "Sub" Then
                            lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                        ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                        End If
                    End If

                    ' The row is added only on this path; the zero-quantity skip jumps past it.
                    MastList.Items.Add(lstitm)

' Reached both after a row is added and when an empty item is skipped. It resets the accumulators
' and blanks every column slot before the new item's record is read.
Labelnext:
                    QtyStock = 0
                    Curstock = 0
                    For lcntr = 0 To MastList.Columns.Count - 1
                        SetList(lcntr) = ""
                    Next

                End If

                ' Item text and unit repeat on each location row of the same item, and they come
                ' from the same m1 row, so rewriting them does not change the result.
                SetList(0) = RsItem.Fields("itemname2").Value
                If IsDBNull(RsItem.Fields("Unit").Value) Then
                    SetList(1) = ""
                Else
                    SetList(1) = RsItem.Fields("Unit").Value
                End If

                ' Steps by loccnt, so only quantity columns are compared, never the Amt. columns.
                ' The first header equal to the row's location name receives the quantity and,
                ' with values on, the amount cell beside it.
                For lcntr = 2 To MastList.Columns.Count - 1 Step loccnt
                    If MastList.Columns(lcntr).Text = RsItem.Fields("mcname").Value Then
                        ' A null qty leaves the cell blank and the item total unchanged.
                        If IsDBNull(RsItem.Fields("qty").Value) = False Then
                            SetList(lcntr) = RsItem.Fields("qty").Value
                            QtyStock = QtyStock + RsItem.Fields("qty").Value
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Method 3 uses the ledger's balance amount for the cell and the
                            ' running value.
                            If StkValueMethod = 3 Then
                                If IsDBNull(RsItem.Fields("amt").Value) = False Then
                                    SetList(lcntr + 1) = RsItem.Fields("amt").Value
                                    Curstock = Curstock + RsItem.Fields("amt").Value
                                End If
                            Else
                                ' The costing value for item, location and as-on date is requested
                                ' once for the cell and again for Curstock.
                                SetList(lcntr + 1) = MS.ItemCostingValue(RsItem.Fields("Mastercode1").Value, RsItem.Fields("Mastercode2").Value, ReportFilters(3))
                                Curstock = Curstock + MS.ItemCostingValue(RsItem.Fields("Mastercode1").Value, RsItem.Fields("Mastercode2").Value, ReportFilters(3))
                            End If
                        End If
                        ' Once the matching column is found, the search stops, so each record
                        ' fills at most one location.
                        Exit For
                    End If

                Next
                ' The item code and name are remembered so the next record can detect the item
                ' change and the flush can build the Tag.
                itemgrandtot = RsItem.Fields("mastercode1").Value
                tmpitem = RsItem.Fields("itemname").Value

                RsItem.MoveNext()
            Loop

            ' After the loop the last item is still pending. The same zero-quantity rule applies,
            ' and a skip jumps past its row to Endprocess, where the footer is still built.
            If ReportFilters(4) <> "Y" And QtyStock = 0 Then
                GoTo Endprocess
            End If

            ' Same formatting and footer accumulation as the in-loop flush, applied to the final
            ' item.
            If ReportFilters(7) = "Y" Then
                For lcntr = 2 To MastList.Columns.Count - 3 Step loccnt
                    If Trim(SetList(lcntr)) <> "" Then
                        If ReportFilters(6) = "Main" Then
                            SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.QtyDecimal)
                            If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                            Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.QtyDecimal)
                        ElseIf ReportFilters(6) = "Alternate" Then
                            SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.AltQtyDecimal)
                            If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                            Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.AltQtyDecimal)
                        Else
                            SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.SubUnitDecimal)
                            If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                            Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.SubUnitDecimal)
                        End If
                    End If
                    If Trim(SetList(lcntr + 1)) <> "" Then
                        SetList(lcntr + 1) = Showpricedecimal(SetList(lcntr + 1), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Trim(Throw_Total_Footer(lcntr + 1)) = "" Then : Throw_Total_Footer(lcntr + 1) = 0 : End If
                        Throw_Total_Footer(lcntr + 1) = Showpricedecimal(CDbl(Throw_Total_Footer(lcntr + 1)) + CDbl(SetList(lcntr + 1)), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                Next
                If ReportFilters(6) = "Main" Then
                    SetList(MastList.Columns.Count - 2) = Showqty(QtyStock, InventorySettings.QtyDecimal)
                    If Trim(Throw_Total_Footer(MastList.Columns.Count - 2)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 2) = 0 : End If
                    Throw_Total_Footer(MastList.Columns.Count - 2) = Showqty(Throw_Total_Footer(MastList.Columns.Count - 2) + QtyStock, InventorySettings.QtyDecimal)
                ElseIf ReportFilters(6) = "Alternate" Then
                    SetList(MastList.Columns.Count - 2) = Showqty(QtyStock, InventorySettings.AltQtyDecimal)
                    If Trim(Throw_Total_Footer(MastList.Columns.Count - 2)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 2) = 0 : End If
                    Throw_Total_Footer(MastList.Columns.Count - 2) = Showqty(Throw_Total_Footer(MastList.Columns.Count - 2) + QtyStock, InventorySettings.AltQtyDecimal)
                Else
                    SetList(MastList.Columns.Count - 2) = Showqty(QtyStock, InventorySettings.SubUnitDecimal)
                    If Trim(Throw_Total_Footer(MastList.Columns.Count - 2)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 2) = 0 : End If
                    Throw_Total_Footer(MastList.Columns.Count - 2) = Showqty(Throw_Total_Footer(MastList.Columns.Count - 2) + QtyStock, InventorySettings.SubUnitDecimal)
                End If
                SetList(MastList.Columns.Count - 1) = Showpricedecimal(Curstock, DefaultInfoSettings.CurrencyDecimalPlace)
                If Trim(Throw_Total_Footer(MastList.Columns.Count - 1)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 1) = 0 : End If
                Throw_Total_Footer(MastList.Columns.Count - 1) = Showpricedecimal(Throw_Total_Footer(MastList.Columns.Count - 1) + Curstock, DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                For lcntr = 2 To MastList.Columns.Count - 2 Step loccnt
                    If Trim(SetList(lcntr)) <> "" Then
                        If ReportFilters(6) = "Main" Then
                            SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.QtyDecimal)
                            If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                            Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.QtyDecimal)
                        ElseIf ReportFilters(6) = "Alternate" Then
                            SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.AltQtyDecimal)
                            If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                            Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.AltQtyDecimal)
                        Else
                            SetList(lcntr) = Showqty(SetList(lcntr), InventorySettings.SubUnitDecimal)
                            If Trim(Throw_Total_Footer(lcntr)) = "" Then : Throw_Total_Footer(lcntr) = 0 : End If
                            Throw_Total_Footer(lcntr) = Showqty(CDbl(Throw_Total_Footer(lcntr)) + CDbl(SetList(lcntr)), InventorySettings.SubUnitDecimal)
                        End If
                    End If
                Next
                If ReportFilters(6) = "Main" Then
                    SetList(MastList.Columns.Count - 1) = Showqty(QtyStock, InventorySettings.QtyDecimal)
                    If Trim(Throw_Total_Footer(MastList.Columns.Count - 1)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 1) = 0 : End If
                    Throw_Total_Footer(MastList.Columns.Count - 1) = Showqty(CDbl(Throw_Total_Footer(MastList.Columns.Count - 1)) + CDbl(SetList(MastList.Columns.Count - 1)), InventorySettings.QtyDecimal)
                ElseIf ReportFilters(6) = "Alternate" Then
                    SetList(MastList.Columns.Count - 1) = Showqty(QtyStock, InventorySettings.AltQtyDecimal)
                    If Trim(Throw_Total_Footer(MastList.Columns.Count - 1)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 1) = 0 : End If
                    Throw_Total_Footer(MastList.Columns.Count - 1) = Showqty(CDbl(Throw_Total_Footer(MastList.Columns.Count - 1)) + CDbl(SetList(MastList.Columns.Count - 1)), InventorySettings.AltQtyDecimal)
                Else
                    SetList(MastList.Columns.Count - 1) = Showqty(QtyStock, InventorySettings.SubUnitDecimal)
                    If Trim(Throw_Total_Footer(MastList.Columns.Count - 1)) = "" Then : Throw_Total_Footer(MastList.Columns.Count - 1) = 0 : End If
                    Throw_Total_Footer(MastList.Columns.Count - 1) = Showqty(Throw_Total_Footer(MastList.Columns.Count - 1) + QtyStock, InventorySettings.SubUnitDecimal)
                End If

            End If
            ' Final row; its Tag follows the same precedence of detail settings as inside the
            ' loop.
            lstitm = New ListViewItem(SetList)
            If InventorySettings.SerialNoWiseDetails = True Then
                If ReportFilters(6) = "Main" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Alternate" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Sub" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If
            End If
            If InventorySettings.ParameterDetails = True Then
                If ReportFilters(6) = "Main" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Alternate" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Sub" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If
            End If
            If InventorySettings.EnableBatch = True Then
                If ReportFilters(6) = "Main" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Alternate" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Sub" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If
            End If
            If InventorySettings.MRPWiseDetails = True Then
                If ReportFilters(6) = "Main" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Alternate" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Sub" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                End If
            End If
            If InventorySettings.SerialNoWiseDetails = False And InventorySettings.ParameterDetails = False And InventorySettings.EnableBatch = False And InventorySettings.MRPWiseDetails = False Then
                If ReportFilters(6) = "Main" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & _
                                ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Alternate" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "Y" & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                ElseIf ReportFilters(6) = "Sub" Then
                    lstitm.Tag = "StockLedgerItemWise" & ";" & tmpitem & ";" & "ALL" & ";" & "" & ";" & "" & ";" & R14("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "N" & _
                                ";" & "N" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If
            End If
            ' Adds the last item, which the loop itself never flushes.
            MastList.Items.Add(lstitm)
        End If

Endprocess:
        ' AutoFooter receives the accumulated string totals, and its result replaces the caller's
        ' array through ByRef.
        Throw_Total_Footer = AutoFooter(MastList, Throw_Total_Footer)
' Shared exit for normal completion, abort and the refresh skip. EndUpdate resumes painting, both
' global flags are set True, the progress bar is hidden, and DoEvents lets the form repaint before
' returning.
Aba:
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
 End Class
