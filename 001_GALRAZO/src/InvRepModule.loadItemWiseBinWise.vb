' Builds a stock report into a ListView, listing each item against each location, with an optional
' breakdown by bin under every row. Positional filter strings in ReportFilters decide the columns,
' the header label text and the WHERE clauses of one SQL query. That query returns summed
' quantities and amount for each (mastercode1, mastercode) pair. Each returned row becomes a list
' item, and its quantity cells also add into the caller's footer totals array. When bin breakdown
' is on, a second query runs for each listed row and adds coloured child rows beneath it.
' AppGlobals flags carry abort and completion state, and ReportReload together with the refresh
' checkbox decides whether the report is rebuilt at all.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class InvRepModule

    ''' <summary>
    ''' Every argument is ByRef, and the method fills MastList in place, so the caller sees changes
    ''' to the labels, the footer totals and ReportReload. ReportFilters is read by position: 0 is
    ''' the as-on date; 1 is the item scope, with 2 and 3 holding its group or item/category name; 4
    ''' is the bin scope, with 5 and 6 holding its location or bin name; 7 is a Y flag that lists
    ''' rows whatever their quantity; 8, 9 and 10 are Y flags for the main, alternate and sub unit
    ''' columns; 11 is a Y flag for price and value; 12 is a Y flag for per-bin child rows.
    ''' </summary>
    Public Sub loadItemWiseBinWise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCounter As Long
        ' With the refresh box ticked, a call made after a completed load skips the rebuild: it
        ' only raises the completion flags and hides the progress bar, and the existing rows stay
        ' untouched. Example: box ticked and ReportReload False builds the report and sets
        ' ReportReload True, so the next call with the box still ticked lands here. With the box
        ' unticked, every call rebuilds.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' The caller's flag is marked as loaded before the query and the row loop run, so the
            ' next call with the refresh box ticked takes the skip branch above.
            ReportReload = True
            LableHading.Text = "Item Wise Bin Wise Stock"
            ' Columns are cleared as well as items because the column set depends on flags 8 to 12
            ' and can change from one run to the next.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer totals array go to ResetReportLabels
            ' before any new text is written. The accumulation further down treats a blank footer
            ' entry as 0, so it also works on entries left empty.
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' With bin breakdown on, column 0 holds the item name on summary rows and the bin name
            ' on child rows, which is why it carries the combined title at the narrower width of
            ' 200.
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Item Name/Bin Name", 200, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If
            ' The column order set up here must match the order in which the loop writes cells
            ' into ReportFilters2. Index 0 is the item and index 1 the location; then each enabled
            ' unit set adds a unit name, a quantity and, when 11 is Y, a price; Value comes last.
            ' Example with 8, 9 and 11 set: 2 Unit, 3 Total Item Qty., 4 Main Price, 5 Unit, 6
            ' Alt. Qty, 7 Alt. Price, 8 Value.
            MastList.Columns.Add("Location", 200, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Total Item Qty.", 150, HorizontalAlignment.Right)
            End If
            ' A price column appears only when both its unit flag and flag 11 are Y. The
            ' cell-filling code below tests the same pairs of flags, so the header and the cells
            ' stay aligned.
            If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Main Price", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Qty", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Alt. Price", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Qty", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Sub Price", 150, HorizontalAlignment.Right)
            End If
            ' Value is the last column. Only the per-bin child rows write into it, because parent
            ' rows stop after the last price cell, so on parent rows it stays blank.
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Value", 150, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' This sets the item-scope header. An unrecognised value in ReportFilters(1) leaves
            ' Lbl_Header2 unchanged here, and the SQL below then adds no item condition for it,
            ' which behaves like ALL.
            If ReportFilters(1) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            ElseIf ReportFilters(1) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(3)
            End If
            ' Only three bin scopes are recognised, both here and in the SQL. The child query
            ' further down appends its FROM clause only for these same three values, so when flag
            ' 12 is Y, ReportFilters(4) must hold one of them.
            If ReportFilters(4) = "ALL" Then
                Lbl_Header4.Text = "All Bin"
            ElseIf ReportFilters(4) = "Under Location" Then
                Lbl_Header4.Text = "Under MC : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ONE" Then
                Lbl_Header4.Text = "Bin Name : " & ReportFilters(6)
            End If
            ' The as-on date is shown in the company calendar format when AltCalendarType is
            ' configured, and as dd-MM-yyyy otherwise. In either case CDate needs ReportFilters(0)
            ' to parse as a date; if it does not, an InvalidCastException is thrown before any
            ' query runs.
            If AppGlobals.Comp_CompanyDateType = AltCalendarType Then
                Lbl_Header5.Text = "Report as on : " & FormatCompanyDate(CDate(ReportFilters(0)))
            Else
                Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy")
            End If
            ' Row buffer reused for every list item. Indexes 0 to 14 give 15 slots, more than the
            ' widest layout needs: the child Value cell sits at index 11 when every flag is on.
            ' Each row clears slots 0 to 13 before filling, so cells a row does not write come out
            ' blank.
            Dim ReportFilters2(14) As String
            setRepTabs("ItemWiseBinWise", MastList)
            Dim lv As ListViewItem
            Dim mycmd As String
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                mycmd = "vchtype not in(12,13,26,27,28,29,30,31,32,36)"
            Else
                mycmd = "vchtype not in(12,13,26,27,28,29,30,31,32,39,36)"
            End If
            Dim sql As String
            ' The outer SELECT returns every inner column, ordered by the two computed names. The
            ' alias BinName holds the master1 name for mastercode, the column the item filters
            ' test, and it goes into column 0. MCName holds the name for mastercode1, the column
            ' the location filter tests, and it goes into the Location column.
            sql = "select * from (select mastercode1,mastercode"
            sql &= ",(select name from master1 as m3 where m3.code=masterbinitem.mastercode) as BinName"
            sql &= ",(select name from master1 as m2 where m2.code=masterbinitem.mastercode1) as MCName"
            ' ReportFilters(8) controls more than the main-unit columns. It also
            ' decides whether the sums below are per (mastercode1, mastercode) pair or per
            ' mastercode alone.
            If ReportFilters(8) = "Y" Then
                ' Mqty, Aqty, Sqty and Amt are correlated sums of v1, v2, v3 and v6 over the
                ' masterbinitem rows of the same pair. They apply the same voucher test as the
                ' outer WHERE: vchcode is 0, or it appears in tran2 with trantype = 1 and v65 <>
                ' 0. They also apply the same date cut-off, so each one is a running total up to
                ' the as-on date.
                sql = sql & ",(select sum(v1) from masterbinitem as m4 where    m4.mastercode=masterbinitem.mastercode and m4.mastercode1=masterbinitem.mastercode1 and (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0  group by vchcode ) or vchcode = 0 )   "
                ' For a single bin, every sum is narrowed to that bin's mastercode2, matching the
                ' outer WHERE. Without this condition, each quantity would add up every bin the
                ' pair has rows in.
                If ReportFilters(4) = "ONE" Then
                    sql = sql & " and m4.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
                ' FormatDateTimeSerial turns the as-on date into literal SQL text. The same
                ' expression is repeated in each subquery and in the outer WHERE, so every part of
                ' the query uses one cut-off.
                sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & ""
                sql = sql & "  ) as Mqty"
                sql = sql & " ,(select sum(v2) from masterbinitem as m5 where   m5.mastercode=masterbinitem.mastercode and m5.mastercode1=masterbinitem.mastercode1 and (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0  group by vchcode ) or vchcode = 0 )   "
                If ReportFilters(4) = "ONE" Then
                    sql = sql & " and m5.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
                sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & ""
                sql = sql & "   ) as Aqty"
                sql = sql & ",(select sum(v3) from masterbinitem as m6 where   m6.mastercode=masterbinitem.mastercode and m6.mastercode1=masterbinitem.mastercode1 and (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0  group by vchcode ) or vchcode = 0 )    "
                If ReportFilters(4) = "ONE" Then
                    sql = sql & " and m6.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
                sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & ""
                sql = sql & " ) as Sqty"
                ' Unit names are found through the item's own master1 row: its v1, v4 and v8 hold
                ' the codes of the main, alternate and sub unit rows, whose names are returned. If
                ' no master1 row with mastertype = 6 exists for the mastercode, the unit name
                ' comes back NULL.
                sql = sql & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                sql = sql & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                sql = sql & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                sql = sql & ",(select sum(v6) from masterbinitem as m7 where  m7.mastercode=masterbinitem.mastercode and m7.mastercode1=masterbinitem.mastercode1 and (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0  group by vchcode ) or vchcode = 0 )     "
                If ReportFilters(4) = "ONE" Then
                    sql = sql & " and m7.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
                sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & ""
                sql = sql & "  ) as Amt"
            Else
                ' In this branch the sums match on mastercode only, so every location row of an
                ' item shows the item's total across all locations, still limited to the chosen
                ' bin when scope 4 is ONE. The Under Location condition added to the outer WHERE
                ' below narrows which rows appear, but not what these subqueries add up.
                sql = sql & ",(select sum(v1) from masterbinitem as m4 where   m4.mastercode=masterbinitem.mastercode and (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode ) or vchcode = 0 )    "
                If ReportFilters(4) = "ONE" Then
                    sql = sql & " and m4.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
                sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & ""
                sql = sql & " ) as Mqty"
                sql = sql & ",(select sum(v2) from masterbinitem as m5 where   m5.mastercode=masterbinitem.mastercode and (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 )       "
                If ReportFilters(4) = "ONE" Then
                    sql = sql & " and m5.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
                sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                sql = sql & " ) as Aqty"
                sql = sql & ",(select sum(v3) from masterbinitem as m6 where  m6.mastercode=masterbinitem.mastercode and (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 )       "
                If ReportFilters(4) = "ONE" Then
                    sql = sql & " and m6.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
                sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                sql = sql & "  ) as Sqty"
                sql = sql & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                sql = sql & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                sql = sql & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                sql = sql & ",(select sum(v6) from masterbinitem as m7 where  m7.mastercode=masterbinitem.mastercode and (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 )       "
                If ReportFilters(4) = "ONE" Then
                    sql = sql & " and m7.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
                End If
                sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                sql = sql & " ) as Amt"
            End If
            ' The outer row set: only masterbinitem rows that pass the voucher test and are dated
            ' on or before the as-on date form the (mastercode1, mastercode) groups. A pair with
            ' no such row produces no line in the report, even when flag 7 is set.
            sql = sql & " from masterbinitem where  (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0  ) or vchcode = 0 )     "
            sql = sql & " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
            If ReportFilters(1) = "ALL" Then
                sql = sql & ""
            ElseIf ReportFilters(1) = "GROUP" Then
                ' The code list returned by GetGroupCodeList is followed directly by -1 inside the
                ' IN list, so an empty list still yields the valid clause parentgrp in (-1).
                sql = sql & " and  mastercode in (select code from master1 where parentgrp in (" & GetGroupCodeList(ReportFilters(2)) & "-1))"
            ElseIf ReportFilters(1) = "ONE" Then
                sql = sql & " and mastercode = " & MasterData.MasterName2Code(ReportFilters(3), 6, 0) & " "
            ElseIf ReportFilters(1) = "SELECTED" Then
                ' TempSelectedItem is placed into the IN list as it stands, so it must already
                ' hold comma-separated codes. An empty string produces in ( ), which SQL rejects.
                sql = sql & " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                ' The category name in ReportFilters(3) is resolved to a code, and the items are
                ' taken from the mastercategory rows that carry that catecode.
                sql = sql & " and mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(3), 121, 0) & ")"
            End If
            If ReportFilters(4) = "ALL" Then
                sql = sql & ""
            ElseIf ReportFilters(4) = "Under Location" Then
                ' Under Location filters on mastercode1, the same column that supplies MCName. ONE
                ' filters on mastercode2, which this query never selects, so the bin only narrows
                ' which rows are summed.
                sql = sql & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
            ElseIf ReportFilters(4) = "ONE" Then
                sql = sql & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
            End If
            ' The query yields one row per location/item pair. Ordering by BinName then MCName
            ' keeps together the rows that share an item name, and the A2 check in the loop
            ' depends on this to print each item name once.
            sql = sql & " group by mastercode1,mastercode"
            sql = sql & " ) as v order by BinName,MCName"
            Dim RS1 As ADODB.Recordset
            RS1 = New ADODB.Recordset
            ' The progress calculation divides by RS1.RecordCount, so the returned recordset must
            ' report a real row count. ADO returns -1 for some cursor types, and that would make
            ' the computed progress value negative.
            RS1 = QueryExecutor.RunSqlQueryReturn(sql, 1)
            ' The counter is 1-based and is read before it is incremented. With RecordCount 4,
            ' rows 1 to 4 set the bar to 25, 50, 75 and 100. The Double result is converted to the
            ' Integer Value under Option Strict Off.
            ReportRowCounter = 1
            Dim j As Integer = 0
            Dim A1 As Long = -1
            Dim A As Long = -1
            ' A2 holds the mastercode of the last row written to the list. Its starting value of
            ' -1 means no row yet, so the first row always starts a new item and shows its name.
            Dim A2 As Long = -1
            While (RS1.EOF = False)
                ' This method only reads reportAbort and never sets it to False. Both of its exits
                ' leave the flag True, so the caller must reset it before calling; otherwise the
                ' loop stops before the first row. The check runs only between parent rows, not
                ' inside the child loop.
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = ReportRowCounter / RS1.RecordCount * 100
                ReportRowCounter = ReportRowCounter + 1
                ' The buffer is cleared for every row. Cells that a row deliberately leaves
                ' unwritten, such as a NULL location name on a first row, rely on this clearing to
                ' show as blank.
                ReportFilters2(0) = ""
                ReportFilters2(1) = ""
                ReportFilters2(2) = ""
                ReportFilters2(3) = ""
                ReportFilters2(4) = ""
                ReportFilters2(5) = ""
                ReportFilters2(6) = ""
                ReportFilters2(7) = ""
                ReportFilters2(8) = ""
                ReportFilters2(9) = ""
                ReportFilters2(10) = ""
                ReportFilters2(11) = ""
                ReportFilters2(12) = ""
                ReportFilters2(13) = ""
                ' j is the write cursor, and cells fill left to right. It starts at 1 because
                ' column 0 is set directly. Each enabled block moves j forward by exactly the
                ' number of columns its header section added.
                j = 1
                ' With flag 7 set, every pair from RS1 is listed, even when its quantities are
                ' NULL or zero. Otherwise the Else branch much further down lists only pairs that
                ' have a non-zero quantity.
                If ReportFilters(7) = "Y" Then
                    ' The first row of a new mastercode shows the item name in column 0. Later
                    ' rows of the same item take the Else branch and leave column 0 blank, so the
                    ' item reads as a heading over its locations.
                    If A2 <> RS1.Fields("mastercode").Value Then
                        ReportFilters2(0) = CStr(RS1.Fields("BinName").Value)
                        ' A NULL location name leaves column 1 as the blank set by the clearing
                        ' above. j still moves forward, so the later cells keep their column
                        ' positions.
                        If Not IsDBNull(RS1.Fields("MCName").Value) Then
                            ReportFilters2(j) = CStr(RS1.Fields("MCName").Value)
                        End If
                        j = j + 1
                        If ReportFilters(8) = "Y" Then
                            ReportFilters2(j) = CStr(RS1.Fields("Munit").Value) : j = j + 1
                            ' A NULL main quantity shows as 0.00 through FormatAmount and adds
                            ' nothing to the footer.
                            If IsDBNull(RS1.Fields("Mqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else
                                ' Quantities are shown without sign: a positive value as it is, a
                                ' zero or negative value multiplied by -1. Example: Mqty -12.5
                                ' displays as 12.5, to QtyDecimal places, and adds 12.5 to the
                                ' footer, exactly as +12.5 would.
                                If RS1.Fields("Mqty").Value > 0 Then

                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Mqty").Value, InventorySettings.QtyDecimal)
                                    ' The footer slot shares the cell's index j, so each total
                                    ' lines up under its own column. A blank slot is seeded with 0
                                    ' before CDbl reads it. The total is stored back as 2-decimal
                                    ' text and parsed again for the next row. Example: slot 3
                                    ' holding 10.00 plus Mqty 2.5 becomes 12.50.
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Mqty").Value), 2)
                                    j = j + 1
                                Else
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Mqty").Value * -1, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Mqty").Value * -1), 2)
                                    j = j + 1
                                End If
                            End If
                        End If
                        If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                            If IsDBNull(RS1.Fields("Mqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else
                                ' Main price is Amt divided by the signed Mqty, even though the
                                ' quantity cell shows the absolute value. Example: Amt 1500 and
                                ' Mqty 12 give 125.00. The NULL test checks only the quantity.
                                ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Mqty").Value, 2)
                                j = j + 1
                            End If
                        End If
                        ' The alternate-unit block follows the main-unit pattern, using Aqty and
                        ' AltQtyDecimal. With flags 8 and 11 also on, its unit lands at index 5
                        ' and its quantity total goes into footer slot 6.
                        If ReportFilters(9) = "Y" Then
                            ReportFilters2(j) = CStr(RS1.Fields("Aunit").Value) : j = j + 1
                            If IsDBNull(RS1.Fields("Aqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else

                                If RS1.Fields("Aqty").Value > 0 Then

                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Aqty").Value, InventorySettings.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Aqty").Value), 2)
                                    j = j + 1
                                Else
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Aqty").Value * -1, InventorySettings.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Aqty").Value * -1), 2)
                                    j = j + 1
                                End If

                            End If
                        End If
                        ' Alt. Price divides the same Amt by Aqty, so every price column spreads
                        ' the one amount over a different unit's quantity. Example: Amt 1500 with
                        ' Aqty 3 gives 500.00.
                        If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                            If IsDBNull(RS1.Fields("Aqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else

                                ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Aqty").Value, 2)

                                j = j + 1
                            End If
                        End If
                        ' Sub-unit cells use SubUnitDecimal. With all three unit flags and flag 11
                        ' on, the sub quantity sits at index 9, the highest footer slot this
                        ' method writes, so Throw_Total_Footer needs at least ten entries.
                        If ReportFilters(10) = "Y" Then
                            ReportFilters2(j) = CStr(RS1.Fields("Sunit").Value) : j = j + 1
                            If IsDBNull(RS1.Fields("Sqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else

                                If RS1.Fields("Sqty").Value > 0 Then
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Sqty").Value, InventorySettings.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Sqty").Value), 2)
                                    j = j + 1
                                Else
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Sqty").Value * -1, InventorySettings.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Sqty").Value * -1), 2)
                                    j = j + 1
                                End If

                            End If
                        End If
                        ' Sub Price is again Amt divided by the signed quantity, this time Sqty.
                        ' Example: Amt 1500 with Sqty 60 gives 25.00.
                        If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                            If IsDBNull(RS1.Fields("Sqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else
                                ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Sqty").Value, 2)
                                j = j + 1
                            End If
                        End If
                    Else
                        ' This is a continuation row for the same item: column 0 is blank and the
                        ' location goes to index 1. The remaining cells, footer additions and
                        ' price arithmetic copy the first-row block above, so any change there has
                        ' to be repeated here.
                        ReportFilters2(0) = ""
                        ReportFilters2(j) = If(IsDBNull(RS1.Fields("MCName").Value), "", CStr(RS1.Fields("MCName").Value)) : j = j + 1
                        If ReportFilters(8) = "Y" Then
                            ReportFilters2(j) = CStr(RS1.Fields("Munit").Value) : j = j + 1
                            If IsDBNull(RS1.Fields("Mqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else
                                If RS1.Fields("Mqty").Value > 0 Then

                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Mqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Mqty").Value), 2)
                                    j = j + 1
                                Else
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Mqty").Value * -1, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Mqty").Value * -1), 2)
                                    j = j + 1
                                End If

                            End If
                        End If
                        If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                            If IsDBNull(RS1.Fields("Mqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else

                                ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Mqty").Value, 2)

                                j = j + 1
                            End If
                        End If
                        If ReportFilters(9) = "Y" Then
                            ReportFilters2(j) = CStr(RS1.Fields("Aunit").Value) : j = j + 1
                            If IsDBNull(RS1.Fields("Aqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else

                                If RS1.Fields("Aqty").Value > 0 Then
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Aqty").Value, InventorySettings.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Aqty").Value), 2)
                                    j = j + 1
                                Else
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Aqty").Value * -1, InventorySettings.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Aqty").Value * -1), 2)
                                    j = j + 1
                                End If

                            End If
                        End If
                        If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                            If IsDBNull(RS1.Fields("Aqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else
                                ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Aqty").Value, 2)
                                j = j + 1
                            End If
                        End If
                        If ReportFilters(10) = "Y" Then
                            ReportFilters2(j) = CStr(RS1.Fields("Sunit").Value) : j = j + 1
                            If IsDBNull(RS1.Fields("Sqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else

                                If RS1.Fields("Sqty").Value > 0 Then
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Sqty").Value, InventorySettings.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Sqty").Value), 2)
                                    j = j + 1
                                Else
                                    ReportFilters2(j) = FormatQuantity(RS1.Fields("Sqty").Value * -1, InventorySettings.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Sqty").Value * -1), 2)
                                    j = j + 1
                                End If

                            End If
                        End If
                        If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                            If IsDBNull(RS1.Fields("Sqty").Value) Then
                                ReportFilters2(j) = FormatAmount(0, 2)
                                j = j + 1
                            Else

                                ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Sqty").Value, 2)
                                j = j + 1
                            End If
                        End If
                    End If
                    ' A2 is updated after every row listed in this branch, so the next row can
                    ' tell whether it continues the same item.
                    A2 = RS1.Fields("mastercode").Value
                    ' These timestamps, printed around the add, go only to the debug output and do
                    ' not affect the list.
                    Debug.Print(CStr(Now))
                    lv = New ListViewItem(ReportFilters2)
                    ' The tag is a semicolon-separated string that starts with ItemWiseBinWise2.
                    ' Its fields follow ReportFilters' own positions 0 to 12, with slot 1 forced
                    ' to ONE, slot 2 set to a single space and slot 3 set to this row's BinName.
                    ' Continuation rows carry the item name here as well, even though their column
                    ' 0 is blank.
                    lv.Tag = "ItemWiseBinWise2;" & ReportFilters(0) & ";" & "ONE" & ";" & " " & ";" & RS1.Fields("BinName").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";"
                    MastList.Items.Add(lv)
                    Debug.Print(CStr(Now))
                    ' Per-bin breakdown: a second query for the current pair, grouped by
                    ' mastercode2, sums v1, v2, v3 and v6 for each bin and takes each bin's name
                    ' (IName) from master1. Unit names come from the item, as in the main query.
                    ' The query runs once for every listed parent row.
                    If ReportFilters(12) = "Y" Then
                        sql = "select * from (select mastercode2"
                        sql &= ",(select name from master1 as m1 where m1.code=masterbinitem.mastercode2) as IName"
                        sql &= ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IMunit"
                        sql &= ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IAunit"
                        sql &= ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as ISunit"
                        sql &= ",sum(v1) as IMqty,sum(v2) as IAqty,sum(v3) as ISqty,"
                        sql &= "sum(v6) as IVqty"
                        ' ALL and Under Location build the same WHERE, because the pair's
                        ' mastercode1 already fixes the location; ONE adds the chosen bin. Only
                        ' these three values append the FROM clause at all.
                        If ReportFilters(4) = "ALL" Then
                            sql &= " from masterbinitem where   (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 ) "
                            sql &= " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                            ' The pair's codes are read from RS1's current row and placed into the
                            ' SQL text as numbers. This ties the child rows to the parent row that
                            ' was just added.
                            sql = sql & "and mastercode1=" & RS1.Fields("mastercode1").Value & " and mastercode=" & RS1.Fields("mastercode").Value & " "
                        ElseIf ReportFilters(4) = "Under Location" Then
                            sql &= " from masterbinitem where    (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 )"
                            sql &= " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                            sql = sql & "and mastercode1=" & RS1.Fields("mastercode1").Value & " and mastercode=" & RS1.Fields("mastercode").Value & " "
                        ElseIf ReportFilters(4) = "ONE" Then
                            sql &= " from masterbinitem where    (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 )"
                            sql &= " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                            sql = sql & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mastercode1=" & RS1.Fields("mastercode1").Value & " and mastercode=" & RS1.Fields("mastercode").Value & " "
                        End If
                        ' mastercode is fixed by the WHERE, so the grouping gives one row per bin,
                        ' sorted by bin name.
                        sql = sql & " group by mastercode,mastercode2"
                        sql = sql & " ) as v order by Iname"
                        Dim RS2 As ADODB.Recordset
                        RS2 = New ADODB.Recordset
                        RS2 = QueryExecutor.RunSqlQueryReturn(sql, 1)
                        ' Child rows are written straight after their parent row, so each parent's
                        ' bins appear directly beneath it in the list.
                        While (RS2.EOF = False)
                            ReportFilters2(0) = ""
                            ReportFilters2(1) = ""
                            ReportFilters2(2) = ""
                            ReportFilters2(3) = ""
                            ReportFilters2(4) = ""
                            ReportFilters2(5) = ""
                            ReportFilters2(6) = ""
                            ReportFilters2(7) = ""
                            ReportFilters2(8) = ""
                            ReportFilters2(9) = ""
                            ReportFilters2(10) = ""
                            ReportFilters2(11) = ""
                            ReportFilters2(12) = ""
                            ReportFilters2(13) = ""
                            ' j restarts at 0 because child rows put the bin name in column 0 and
                            ' leave the location column blank.
                            j = 0
                            ' Only bins whose summed main quantity is above zero get a row,
                            ' whatever flags 7 and 8 say. Bins with a zero or negative main
                            ' balance are left out of the breakdown.
                            If RS2.Fields("IMqty").Value > 0 Then
                                ReportFilters2(j) = CStr(RS2.Fields("IName").Value) : j = j + 1
                                ReportFilters2(j) = "" : j = j + 1
                                ' Child cells follow the parent layout column for column but add
                                ' nothing to Throw_Total_Footer, so the footer totals reflect
                                ' parent rows only.
                                If ReportFilters(8) = "Y" Then
                                    ReportFilters2(j) = CStr(RS2.Fields("IMunit").Value) : j = j + 1
                                    If IsDBNull(RS2.Fields("IMqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        If RS2.Fields("IMqty").Value > 0 Then
                                            ReportFilters2(j) = FormatQuantity(RS2.Fields("IMqty").Value, InventorySettings.QtyDecimal)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS2.Fields("IMqty").Value * -1, InventorySettings.QtyDecimal)
                                            j = j + 1
                                        End If
                                    End If
                                End If
                                If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS2.Fields("IMqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        ' A child price is this bin's summed value divided by its
                                        ' own main quantity. Example: IVqty 600 with IMqty 4 gives
                                        ' 150.00.
                                        ReportFilters2(j) = FormatAmount(RS2.Fields("IVqty").Value / RS2.Fields("IMqty").Value, 2)
                                        j = j + 1
                                    End If
                                End If
                                If ReportFilters(9) = "Y" Then
                                    ReportFilters2(j) = CStr(RS2.Fields("IAunit").Value) : j = j + 1
                                    If IsDBNull(RS2.Fields("IAqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        If RS2.Fields("IAqty").Value > 0 Then
                                            ReportFilters2(j) = FormatQuantity(RS2.Fields("IAqty").Value, InventorySettings.AltQtyDecimal)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS2.Fields("IAqty").Value * -1, InventorySettings.AltQtyDecimal)
                                            j = j + 1
                                        End If
                                    End If
                                End If
                                If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS2.Fields("IAqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        ReportFilters2(j) = FormatAmount(RS2.Fields("IVqty").Value / RS2.Fields("IAqty").Value, 2)
                                        j = j + 1
                                    End If
                                End If
                                If ReportFilters(10) = "Y" Then
                                    ReportFilters2(j) = CStr(RS2.Fields("ISunit").Value) : j = j + 1
                                    If IsDBNull(RS2.Fields("ISqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        If RS2.Fields("ISqty").Value > 0 Then
                                            ReportFilters2(j) = FormatQuantity(RS2.Fields("ISqty").Value, InventorySettings.SubUnitDecimal)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS2.Fields("ISqty").Value * -1, InventorySettings.SubUnitDecimal)
                                            j = j + 1
                                        End If
                                    End If
                                End If
                                If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS2.Fields("ISqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        ReportFilters2(j) = FormatAmount(RS2.Fields("IVqty").Value / RS2.Fields("ISqty").Value, 2)
                                        j = j + 1
                                    End If
                                End If
                                ' Only child rows fill the Value column, using the bin's summed v6
                                ' to two decimals. At most this reaches index 11.
                                If ReportFilters(11) = "Y" Then
                                    ReportFilters2(j) = FormatAmount(RS2.Fields("IVqty").Value, 2)
                                    j = j + 1
                                End If
                                lv = New ListViewItem(ReportFilters2)
                                ' The Chocolate fore colour sets bin rows apart from the
                                ' default-coloured item rows around them.
                                lv.ForeColor = System.Drawing.Color.Chocolate
                                ' The child tag starts with StockLedgerItemWiseBin. It continues
                                ' with BuildFilterText's result, the as-on date, this bin's name,
                                ' item-scope fields 1 to 3, a literal Y, and flags 8 to 11.
                                lv.Tag = "StockLedgerItemWiseBin;" & BuildFilterText("") & ";" & ReportFilters(0) & ";" & RS2.Fields("IName").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Y" & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";"
                                MastList.Items.Add(lv)
                            End If
                            RS2.MoveNext()
                        End While
                        ' Each child recordset is closed before the loop moves to the next parent
                        ' row.
                        RS2.Close()
                    End If
                Else
                    ' Without flag 7, a pair is listed only when at least one of Mqty, Aqty or
                    ' Sqty is not NULL and, in the next test, at least one is non-zero. Amt alone
                    ' never qualifies a row.
                    If Not IsDBNull(RS1.Fields("Mqty").Value) Or Not IsDBNull(RS1.Fields("Aqty").Value) Or Not IsDBNull(RS1.Fields("Sqty").Value) Then
                        If RS1.Fields("Mqty").Value <> 0 Or RS1.Fields("Aqty").Value <> 0 Or RS1.Fields("Sqty").Value <> 0 Then
                            ' From here on, the first-row/continuation split, the footer
                            ' accumulation and the child query repeat the flag-7 branch. Only the
                            ' row filter differs, so a change in one branch must be copied to the
                            ' other.
                            If A2 <> RS1.Fields("mastercode").Value Then
                                ReportFilters2(0) = CStr(RS1.Fields("BinName").Value)
                                If Not IsDBNull(RS1.Fields("MCName").Value) Then
                                    ReportFilters2(j) = CStr(RS1.Fields("MCName").Value)
                                End If
                                j = j + 1
                                If ReportFilters(8) = "Y" Then
                                    ReportFilters2(j) = CStr(RS1.Fields("Munit").Value) : j = j + 1
                                    If IsDBNull(RS1.Fields("Mqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        If RS1.Fields("Mqty").Value > 0 Then

                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Mqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            ' Example: two listed rows with Mqty 5 and -3 leave
                                            ' footer slot 3 at 8.00, because both add their
                                            ' absolute values.
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Mqty").Value), 2)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Mqty").Value * -1, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Mqty").Value * -1), 2)
                                            j = j + 1
                                        End If
                                    End If
                                End If
                                If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS1.Fields("Mqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Mqty").Value, 2)
                                        j = j + 1
                                    End If
                                End If
                                If ReportFilters(9) = "Y" Then
                                    ReportFilters2(j) = CStr(RS1.Fields("Aunit").Value) : j = j + 1
                                    If IsDBNull(RS1.Fields("Aqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else

                                        If RS1.Fields("Aqty").Value > 0 Then

                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Aqty").Value, InventorySettings.AltQtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Aqty").Value), 2)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Aqty").Value * -1, InventorySettings.AltQtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Aqty").Value * -1), 2)
                                            j = j + 1
                                        End If

                                    End If
                                End If
                                If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS1.Fields("Aqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else

                                        ' As in the other branch, Amt is spread over the signed
                                        ' alternate quantity. Example: Amt 900 and Aqty -3 give
                                        ' -300.00.
                                        ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Aqty").Value, 2)

                                        j = j + 1
                                    End If
                                End If
                                If ReportFilters(10) = "Y" Then
                                    ReportFilters2(j) = CStr(RS1.Fields("Sunit").Value) : j = j + 1
                                    If IsDBNull(RS1.Fields("Sqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else

                                        If RS1.Fields("Sqty").Value > 0 Then
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Sqty").Value, InventorySettings.SubUnitDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Sqty").Value), 2)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Sqty").Value * -1, InventorySettings.SubUnitDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Sqty").Value * -1), 2)
                                            j = j + 1
                                        End If

                                    End If
                                End If
                                If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS1.Fields("Sqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Sqty").Value, 2)
                                        j = j + 1
                                    End If
                                End If
                            Else
                                ' A continuation row in the filtered branch. Because skipped rows
                                ' never update A2, this case arises only when an earlier row of
                                ' the same item was actually listed.
                                ReportFilters2(0) = ""
                                ReportFilters2(j) = If(IsDBNull(RS1.Fields("MCName").Value), "", CStr(RS1.Fields("MCName").Value)) : j = j + 1
                                If ReportFilters(8) = "Y" Then
                                    ReportFilters2(j) = CStr(RS1.Fields("Munit").Value) : j = j + 1
                                    If IsDBNull(RS1.Fields("Mqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        If RS1.Fields("Mqty").Value > 0 Then

                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Mqty").Value, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Mqty").Value), 2)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Mqty").Value * -1, InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Mqty").Value * -1), 2)
                                            j = j + 1
                                        End If

                                    End If
                                End If
                                If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS1.Fields("Mqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else

                                        ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Mqty").Value, 2)

                                        j = j + 1
                                    End If
                                End If
                                If ReportFilters(9) = "Y" Then
                                    ReportFilters2(j) = CStr(RS1.Fields("Aunit").Value) : j = j + 1
                                    If IsDBNull(RS1.Fields("Aqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else

                                        If RS1.Fields("Aqty").Value > 0 Then
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Aqty").Value, InventorySettings.AltQtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Aqty").Value), 2)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Aqty").Value * -1, InventorySettings.AltQtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Aqty").Value * -1), 2)
                                            j = j + 1
                                        End If

                                    End If
                                End If
                                If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS1.Fields("Aqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else

                                        ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Aqty").Value, 2)

                                        j = j + 1
                                    End If
                                End If
                                If ReportFilters(10) = "Y" Then
                                    ReportFilters2(j) = CStr(RS1.Fields("Sunit").Value) : j = j + 1
                                    If IsDBNull(RS1.Fields("Sqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else

                                        If RS1.Fields("Sqty").Value > 0 Then
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Sqty").Value, InventorySettings.SubUnitDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Sqty").Value), 2)
                                            j = j + 1
                                        Else
                                            ReportFilters2(j) = FormatQuantity(RS1.Fields("Sqty").Value * -1, InventorySettings.SubUnitDecimal)
                                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                            Throw_Total_Footer(j) = FormatAmount(CDbl(Throw_Total_Footer(j)) + CDbl(RS1.Fields("Sqty").Value * -1), 2)
                                            j = j + 1
                                        End If

                                    End If
                                End If
                                If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                                    If IsDBNull(RS1.Fields("Sqty").Value) Then
                                        ReportFilters2(j) = FormatAmount(0, 2)
                                        j = j + 1
                                    Else
                                        ReportFilters2(j) = FormatAmount(RS1.Fields("Amt").Value / RS1.Fields("Sqty").Value, 2)
                                        j = j + 1
                                    End If
                                End If
                            End If
                            ' Only listed rows update A2, so a skipped zero-quantity row does not
                            ' count as the item's first row. The next listed row of that item
                            ' still shows the item name.
                            A2 = RS1.Fields("mastercode").Value
                            lv = New ListViewItem(ReportFilters2)
                            Debug.Print(CStr(Now))
                            lv.Tag = "ItemWiseBinWise2;" & ReportFilters(0) & ";" & "ONE" & ";" & " " & ";" & RS1.Fields("BinName").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";"
                            MastList.Items.Add(lv)
                            Debug.Print(CStr(Now))
                            ' The breakdown here matches the flag-7 branch and likewise drops bins
                            ' whose main quantity is not above zero, even though the parent row
                            ' has already passed its own non-zero test.
                            If ReportFilters(12) = "Y" Then
                                sql = "select * from (select mastercode2"
                                sql &= ",(select name from master1 as m1 where m1.code=masterbinitem.mastercode2) as IName"
                                sql &= ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IMunit"
                                sql &= ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IAunit"
                                sql &= ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as ISunit"
                                sql &= ",sum(v1) as IMqty,sum(v2) as IAqty,sum(v3) as ISqty,"
                                sql &= "sum(v6) as IVqty"
                                ' The three recognised bin scopes each append the full FROM and
                                ' WHERE. Under Location filters on the pair exactly as ALL does.
                                If ReportFilters(4) = "ALL" Then
                                    sql &= " from masterbinitem where   (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 ) "
                                    sql &= " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                                    sql = sql & "and mastercode1=" & RS1.Fields("mastercode1").Value & " and mastercode=" & RS1.Fields("mastercode").Value & " "
                                ElseIf ReportFilters(4) = "Under Location" Then
                                    sql &= " from masterbinitem where   (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 ) "
                                    sql &= " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                                    sql = sql & " and mastercode1=" & RS1.Fields("mastercode1").Value & " and mastercode=" & RS1.Fields("mastercode").Value & " "
                                ElseIf ReportFilters(4) = "ONE" Then
                                    sql &= " from masterbinitem where   (vchcode in (select vchcode from tran2 where trantype = 1 and v65 <> 0 group by vchcode  ) or vchcode = 0 ) "
                                    sql &= " and dated <=" & FormatDateTimeSerial(CDate(ReportFilters(0)), 0, False) & " "
                                    sql = sql & "and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & "  and mastercode1=" & RS1.Fields("mastercode1").Value & " and mastercode=" & RS1.Fields("mastercode").Value & " "
                                End If
                                sql = sql & " group by mastercode,mastercode2"
                                sql = sql & " ) as v order by Iname"
                                Dim RS2 As ADODB.Recordset
                                RS2 = New ADODB.Recordset
                                RS2 = QueryExecutor.RunSqlQueryReturn(sql, 1)
                                While (RS2.EOF = False)
                                    ReportFilters2(0) = ""
                                    ReportFilters2(1) = ""
                                    ReportFilters2(2) = ""
                                    ReportFilters2(3) = ""
                                    ReportFilters2(4) = ""
                                    ReportFilters2(5) = ""
                                    ReportFilters2(6) = ""
                                    ReportFilters2(7) = ""
                                    ReportFilters2(8) = ""
                                    ReportFilters2(9) = ""
                                    ReportFilters2(10) = ""
                                    ReportFilters2(11) = ""
                                    ReportFilters2(12) = ""
                                    ReportFilters2(13) = ""
                                    j = 0
                                    ' The same positive main-quantity guard as in the flag-7
                                    ' branch decides which bins appear.
                                    If RS2.Fields("IMqty").Value > 0 Then
                                        ReportFilters2(j) = CStr(RS2.Fields("IName").Value) : j = j + 1
                                        ReportFilters2(j) = "" : j = j + 1
                                        If ReportFilters(8) = "Y" Then
                                            ReportFilters2(j) = CStr(RS2.Fields("IMunit").Value) : j = j + 1
                                            If IsDBNull(RS2.Fields("IMqty").Value) Then
                                                ReportFilters2(j) = FormatAmount(0, 2)
                                                j = j + 1
                                            Else
                                                If RS2.Fields("IMqty").Value > 0 Then
                                                    ReportFilters2(j) = FormatQuantity(RS2.Fields("IMqty").Value, InventorySettings.QtyDecimal)
                                                    j = j + 1
                                                Else
                                                    ReportFilters2(j) = FormatQuantity(RS2.Fields("IMqty").Value * -1, InventorySettings.QtyDecimal)
                                                    j = j + 1
                                                End If
                                            End If
                                        End If
                                        If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                                            If IsDBNull(RS2.Fields("IMqty").Value) Then
                                                ReportFilters2(j) = FormatAmount(0, 2)
                                                j = j + 1
                                            Else
                                                ' Example: a bin with IVqty 250 and IMqty 10 shows a
                                                ' main price of 25.00.
                                                ReportFilters2(j) = FormatAmount(RS2.Fields("IVqty").Value / RS2.Fields("IMqty").Value, 2)
                                                j = j + 1
                                            End If
                                        End If
                                        If ReportFilters(9) = "Y" Then
                                            ReportFilters2(j) = CStr(RS2.Fields("IAunit").Value) : j = j + 1
                                            If IsDBNull(RS2.Fields("IAqty").Value) Then
                                                ReportFilters2(j) = FormatAmount(0, 2)
                                                j = j + 1
                                            Else
                                                If RS2.Fields("IAqty").Value > 0 Then
                                                    ReportFilters2(j) = FormatQuantity(RS2.Fields("IAqty").Value, InventorySettings.AltQtyDecimal)
                                                    j = j + 1
                                                Else
                                                    ReportFilters2(j) = FormatQuantity(RS2.Fields("IAqty").Value * -1, InventorySettings.AltQtyDecimal)
                                                    j = j + 1
                                                End If
                                            End If
                                        End If
                                        If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                                            If IsDBNull(RS2.Fields("IAqty").Value) Then
                                                ReportFilters2(j) = FormatAmount(0, 2)
                                                j = j + 1
                                            Else
                                                ReportFilters2(j) = FormatAmount(RS2.Fields("IVqty").Value / RS2.Fields("IAqty").Value, 2)
                                                j = j + 1
                                            End If
                                        End If
                                        If ReportFilters(10) = "Y" Then
                                            ReportFilters2(j) = CStr(RS2.Fields("ISunit").Value) : j = j + 1
                                            If IsDBNull(RS2.Fields("ISqty").Value) Then
                                                ReportFilters2(j) = FormatAmount(0, 2)
                                                j = j + 1
                                            Else
                                                If RS2.Fields("ISqty").Value > 0 Then
                                                    ReportFilters2(j) = FormatQuantity(RS2.Fields("ISqty").Value, InventorySettings.SubUnitDecimal)
                                                    j = j + 1
                                                Else
                                                    ReportFilters2(j) = FormatQuantity(RS2.Fields("ISqty").Value * -1, InventorySettings.SubUnitDecimal)
                                                    j = j + 1
                                                End If
                                            End If
                                        End If
                                        If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                                            If IsDBNull(RS2.Fields("ISqty").Value) Then
                                                ReportFilters2(j) = FormatAmount(0, 2)
                                                j = j + 1
                                            Else
                                                ReportFilters2(j) = FormatAmount(RS2.Fields("IVqty").Value / RS2.Fields("ISqty").Value, 2)
                                                j = j + 1
                                            End If
                                        End If
                                        If ReportFilters(11) = "Y" Then
                                            ' The bin's total value lands in the last enabled
                                            ' column, matching the Value header.
                                            ReportFilters2(j) = FormatAmount(RS2.Fields("IVqty").Value, 2)
                                            j = j + 1
                                        End If
                                        lv = New ListViewItem(ReportFilters2)
                                        lv.ForeColor = System.Drawing.Color.Chocolate
                                        ' This tag is built exactly like the flag-7 branch's child
                                        ' tag, so both branches hand the same fields to anything
                                        ' reading Tag.
                                        lv.Tag = "StockLedgerItemWiseBin;" & BuildFilterText("") & ";" & ReportFilters(0) & ";" & RS2.Fields("IName").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Y" & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";"
                                        MastList.Items.Add(lv)
                                    End If
                                    RS2.MoveNext()
                                End While
                                ' The child recordset for this parent is closed here, before the
                                ' outer loop advances.
                                RS2.Close()
                            End If
                        End If
                    End If
                End If
                ' Moving forward here covers both listed and skipped rows, so every row counts
                ' toward the progress bar.
                RS1.MoveNext()
            End While
            ' Reached when the loop ends, whether at EOF or through the abort exit.
            RS1.Close()
        End If
        ' Runs after both branches: it raises tmpentercnt and reportAbort, hides the progress bar,
        ' and lets pending UI messages run through DoEvents so the finished list is drawn.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
