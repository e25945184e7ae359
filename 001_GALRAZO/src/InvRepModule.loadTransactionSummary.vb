' Builds a stock movement report with one row per item in a ListView. A single SQL query over the
' item masters returns, for each item, an opening figure and summed quantities per voucher type
' for the chosen date range. The row loop turns those sums into signed display columns, a closing
' balance and running footer totals. ReportFilters is read by position: 0 is the scope, 1 the
' group, 2 the item or category name, 3 the MC flag, 4 the MC name, 5 and 6 the date range, and 7
' the movement filter. These values shape both the header labels and the WHERE clauses.
' AppGlobals.reportAbort is checked on every row, and it is set True, together with tmpentercnt,
' on each exit through the label at the end.
Imports VB = Microsoft.VisualBasic

Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms.ListView

Partial Public Class InvRepModule

    ''' <summary>
    ''' Fills MastList, the header and footer labels and Throw_Total_Footer for the caller, all of
    ''' them passed by reference. It also sets ReportReload so the caller can tell that a load has
    ''' already run.
    ''' </summary>
    Public Sub loadTransactionSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based counter of rows read, used only to drive the progress bar.
        Dim RowCnt As Long

        ' When Refresh is ticked and a load has already been flagged, the method skips the rebuild
        ' entirely. It jumps to the shared exit at label 1, leaving the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Setting reportAbort True here also stops any row loop that is still pumping messages
            ' through DoEvents.
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo 1
        End If

        ' Marks that a load has begun. Because ReportReload is ByRef, a later call with Refresh
        ' ticked takes the early exit above.
        ReportReload = True

        LableHading.Text = "Transaction Summary"
        ' Items and columns are cleared before the new columns are added. Otherwise the 18 columns
        ' below would be appended after the columns of the previous report.
        MastList.Items.Clear()
        MastList.Columns.Clear() : MastList.Refresh()
        ' Resets the heading and footer labels and the footer-total array before any totals are
        ' added to it.
        Clear_Report_Headings_Footings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The column order fixes the MasterDetails index used for each value: 0 is the name, 1 the
        ' unit, 2 the opening balance and 17 the closing balance. Changing the order here requires
        ' the same change to the index assignments in the row loop.
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Bal.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Sale", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Sale Rt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Purchase", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Purc. Rt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Mat. Iss.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Mat. Rt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Stk. Trs.(In)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Stk. Trs.(Out)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Journal (In)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Journal (Out)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Production (In)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Production (Out)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unassemble (In)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unassemble (Out)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing", 100, HorizontalAlignment.Right)

        ' Styling and the saved column settings are applied only after all columns exist, under
        ' the key "TransactionSummary".
        StockValuationReport.SetListViewStyle(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Has 26 slots, but only indexes 0 to 17 are filled, matching the 18 columns. The array is
        ' reused for every row.
        Dim MasterDetails(25) As String
        StockValuationReport.getColumnSettings("TransactionSummary", MastList)
        Dim Lst As ListViewItem
        Dim JobWorkInQty As String
        ' Builds a vchtype exclusion that is used only by the CATEGORY filter on mastercategory.
        ' The two lists differ only in 39, which is excluded when the job-work setting is off and
        ' allowed when it is on.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
            JobWorkInQty = " vchtype not in(12,13,26,27,30,31,32,2,9,36)"
        Else
            JobWorkInQty = " vchtype not in(12,13,26,27,30,31,32,39,2,9,36) "
        End If
        ' Header text follows the scope in ReportFilters(0). GROUP shows the group name from index
        ' 1, while ONE and CATEGORY both show the name from index 2.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Items"
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item Selected : " & AppGlobals.TempSelectedItem
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
        End If

        ' Financial-year companies use funcDateasperFormat for the range; all others get a fixed
        ' dd-MM-yyyy format.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeFinancial Then
            Lbl_Header4.Text = "From : " & funcDateasperFormat(CDate(ReportFilters(5))) & " To : " & funcDateasperFormat(CDate(ReportFilters(6)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If

        Dim WhereClauseMC As String = ""
        ' With the MC flag "Y", the MC name is turned into a code and added as a mastercode2
        ' condition. This clause is appended to every subquery, including the opening-stock one,
        ' so all figures are narrowed to that MC.
        If ReportFilters(3) = "Y" Then
            Lbl_Header5.Text = "MC Name : " & ReportFilters(4)
            WhereClauseMC = " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
        Else
            Lbl_Header5.Text = "All MCs"
            WhereClauseMC = " "
        End If

        ' Suspends ListView repainting while rows are added. The matching EndUpdate sits after
        ' label 1, so it runs on normal completion and on abort alike.
        MastList.BeginUpdate()

        ' Produces one result row per item with the unit name looked up from master1 through v1.
        ' An item whose v1 matches no master gets a NULL unit.
        Dim sqlstring As String = " select code,name,v1,(select m.name from master1 as m where m.code=master1.v1   ) as unit"
        ' The opening quantity from masteropnitem has no date condition. It is the base that
        ' pre-period movements are added to.
        sqlstring += ",(select sum(v1) from masteropnitem where mastercode1=master1.code " & WhereClauseMC & "  ) as opqty"
        ' Each period subquery sums v145 for one vchtype within the inclusive from–to range and
        ' skips rectype 16. In the vchcode exclusion, AND binds tighter than OR. A voucher is
        ' therefore dropped if it has adjrectype 25 or 8 with vchtype 9 or 2, or if it belongs to
        ' any listed SeriesCode.
        sqlstring += ",(select sum(v145) from tran2 where vchtype=9  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as SaleQty"

        sqlstring += ",(select sum(v145) from tran2 where vchtype=3  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as SaleRtnQty"

        sqlstring += ",(select sum(v145) from tran2 where vchtype=2  and rectype <>16 and mastercode1=master1.code  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as PurchaseQty"

        sqlstring += ",(select sum(v145) from tran2 where vchtype=10 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as PurchaseRtnQty"

        sqlstring += ",(select sum(v145) from tran2 where vchtype=11 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as DeliveyNoteQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=4  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as MaterialReceiptQty"
        ' For vchtypes 5, 8, 6 and 7, srno below 1000 is summed as the inward side and srno above
        ' 1000 as the outward side. A line with srno exactly 1000 falls into neither column.
        sqlstring += ",(select sum(v145) from tran2 where vchtype=5 and srno<1000 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as StlTfrInQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=5 and srno>1000 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as StlTfrOutQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=8 and srno<1000 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as StkJrnInQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=8 and srno>1000 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as StkJrnOutQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=6 and srno<1000 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as ProdInQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=6 and srno>1000 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as ProdOutQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=7 and srno<1000 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as UnAssInQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=7 and srno>1000 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated >= " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " and dated <= " & funcDateForQuery(CDate(ReportFilters(6)), 0, False) & " " & WhereClauseMC & ") as UnAssOutQty"

        ' The opening subqueries repeat the same exclusions for dates strictly before the from
        ' date, with no in/out split by srno. Their sums are later added onto opqty to give the
        ' opening balance at the start of the range.
        sqlstring += ",(select sum(v145) from tran2 where vchtype=9  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as SaleOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=3  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as SaleRtnOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=2  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as PurchaseOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=10 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as PurchaseRtnOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=11 and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as DeliveyNoteOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=4  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as MaterialReceiptOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=5  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as StlTfrOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=8  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as StkJrnOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=6  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as ProdOpnQty"
        sqlstring += ",(select sum(v145) from tran2 where vchtype=7  and rectype <>16 and mastercode1=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated < " & funcDateForQuery(CDate(ReportFilters(5)), 0, False) & " " & WhereClauseMC & ") as UnAssOpnQty"

        ' Restricts the rows to item masters, mastertype 6. The scope filter below narrows them
        ' further.
        sqlstring += " from master1 where mastertype=6 "

        If ReportFilters(0) = "ONE" Then
            ' A single item is matched by converting its name to a code with master type 6.
            sqlstring += " and code = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The text from funcGetGroup is followed directly by -1 to close the parentgrp
            ' in-list.
            sqlstring += " and parentgrp in (" & funcGetGroup(ReportFilters(1)) & "-1) "
        ElseIf ReportFilters(0) = "ALL" Then
            ' ALL adds no condition, so every item master is listed.
            sqlstring += ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedItem is inserted as raw text into the in-list. The same text appears in
            ' the header, so it must already be a list of codes.
            sqlstring += " and code in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' Category membership is resolved through mastercategory, with the category name
            ' converted to a code with master type 121. The vchtype exclusion chosen above is
            ' applied to that lookup.
            sqlstring += " and code in (select mastercode from mastercategory where  " & JobWorkInQty & " and catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If

        ' Rows arrive sorted by item name, so the list is built in that order.
        sqlstring += " order by name"
        Dim Rssqlstring As New ADODB.Recordset
        ' Runs the query through QueryExecutor with mode 1 and returns an ADO recordset that the
        ' loop walks forward with MoveNext.
        Rssqlstring = QueryExecutor.RunSqlQueryReturn(sqlstring, 1)

        RowCnt = 1

        ' Holds the full opening balance, base stock plus pre-period movements, despite its name.
        Dim SaleOpnQty As Double = 0

        Dim SaleQty As Double = 0
        Dim SaleRtnQty As Double = 0
        Dim PurchaseQty As Double = 0
        Dim PurchaseRtnQty As Double = 0
        Dim DeliveyNoteQty As Double = 0
        Dim MaterialReceiptQty As Double = 0
        Dim StlTfrInQty As Double = 0
        Dim StlTfrOutQty As Double = 0
        Dim StkJrnInQty As Double = 0
        Dim StkJrnOutQty As Double = 0
        Dim ProdInQty As Double = 0
        Dim ProdOutQty As Double = 0
        Dim UnAssInQty As Double = 0
        Dim UnAssOutQty As Double = 0
        Dim ClosingQty As Double = 0
        Dim TotMovedQty As Double = 0
        Dim Moved As Boolean = False

        ' Rows are handled one at a time. Every quantity is reset at the top so that figures from
        ' the previous item cannot carry over.
        Do While Not Rssqlstring.EOF
            ' Checked once per row, so an abort raised elsewhere stops the loop at the next row
            ' and still passes through EndUpdate. Because reportAbort is left True on every exit,
            ' it has to be cleared before the next run or the loop stops at its first row.
            If AppGlobals.reportAbort = True Then GoTo 1
            ' The percentage is rounded when stored in the integer Value. For example, with 3
            ' records the bar shows 33, then 67, then 100.
            PrgressBar.Value = (RowCnt / Rssqlstring.RecordCount) * 100
            RowCnt = RowCnt + 1

            ' Zero quantities are never written into MasterDetails, so a cell left over from the
            ' previous item would otherwise appear in this row.
            MasterDetails(0) = "" : MasterDetails(1) = "" : MasterDetails(2) = "" : MasterDetails(3) = ""
            MasterDetails(4) = "" : MasterDetails(5) = "" : MasterDetails(6) = "" : MasterDetails(7) = ""
            MasterDetails(8) = "" : MasterDetails(9) = "" : MasterDetails(10) = "" : MasterDetails(11) = ""
            MasterDetails(12) = "" : MasterDetails(13) = "" : MasterDetails(14) = "" : MasterDetails(15) = ""
            MasterDetails(16) = "" : MasterDetails(17) = "" : MasterDetails(18) = "" : MasterDetails(19) = "" : MasterDetails(20) = ""

            SaleOpnQty = 0

            SaleQty = 0 : SaleRtnQty = 0 : PurchaseQty = 0 : PurchaseRtnQty = 0 : DeliveyNoteQty = 0
            MaterialReceiptQty = 0 : StlTfrInQty = 0 : StlTfrOutQty = 0 : StkJrnInQty = 0 : StkJrnOutQty = 0
            ProdInQty = 0 : ProdOutQty = 0 : UnAssInQty = 0 : UnAssOutQty = 0
            ClosingQty = 0 : TotMovedQty = 0

            ' The formatted opening stock is the base. Each pre-period sum is then added raw,
            ' without formatting, and a NULL sum simply contributes nothing.
            If IsDBNull(Rssqlstring.Fields("opqty").Value) = False Then SaleOpnQty = funcStockQtyFormat(Rssqlstring.Fields("opqty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("SaleOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("SaleOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("SaleRtnOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("SaleRtnOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("PurchaseOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("PurchaseOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("PurchaseRtnOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("PurchaseRtnOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("DeliveyNoteOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("DeliveyNoteOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("MaterialReceiptOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("MaterialReceiptOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("StlTfrOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("StlTfrOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("StkJrnOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("StkJrnOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("ProdOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("ProdOpnQty").Value
            If IsDBNull(Rssqlstring.Fields("UnAssOpnQty").Value) = False Then SaleOpnQty = SaleOpnQty + Rssqlstring.Fields("UnAssOpnQty").Value

            ' A NULL period sum, meaning no matching vouchers, leaves the quantity at 0.
            If IsDBNull(Rssqlstring.Fields("SaleQty").Value) = False Then SaleQty = funcStockQtyFormat(Rssqlstring.Fields("SaleQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("SaleRtnQty").Value) = False Then SaleRtnQty = funcStockQtyFormat(Rssqlstring.Fields("SaleRtnQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("PurchaseQty").Value) = False Then PurchaseQty = funcStockQtyFormat(Rssqlstring.Fields("PurchaseQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("PurchaseRtnQty").Value) = False Then PurchaseRtnQty = funcStockQtyFormat(Rssqlstring.Fields("PurchaseRtnQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("DeliveyNoteQty").Value) = False Then DeliveyNoteQty = funcStockQtyFormat(Rssqlstring.Fields("DeliveyNoteQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("MaterialReceiptQty").Value) = False Then MaterialReceiptQty = funcStockQtyFormat(Rssqlstring.Fields("MaterialReceiptQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("StlTfrInQty").Value) = False Then StlTfrInQty = funcStockQtyFormat(Rssqlstring.Fields("StlTfrInQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("StlTfrOutQty").Value) = False Then StlTfrOutQty = funcStockQtyFormat(Rssqlstring.Fields("StlTfrOutQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("StkJrnInQty").Value) = False Then StkJrnInQty = funcStockQtyFormat(Rssqlstring.Fields("StkJrnInQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("StkJrnOutQty").Value) = False Then StkJrnOutQty = funcStockQtyFormat(Rssqlstring.Fields("StkJrnOutQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("ProdInQty").Value) = False Then ProdInQty = funcStockQtyFormat(Rssqlstring.Fields("ProdInQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("ProdOutQty").Value) = False Then ProdOutQty = funcStockQtyFormat(Rssqlstring.Fields("ProdOutQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("UnAssInQty").Value) = False Then UnAssInQty = funcStockQtyFormat(Rssqlstring.Fields("UnAssInQty").Value, InventorySettings.QtyDecimal)
            If IsDBNull(Rssqlstring.Fields("UnAssOutQty").Value) = False Then UnAssOutQty = funcStockQtyFormat(Rssqlstring.Fields("UnAssOutQty").Value, InventorySettings.QtyDecimal)

            ' The closing balance adds the raw signed sums, while outward columns are only negated
            ' for display. For example, opening 10, purchase 8 and sale sum -3 give a closing of
            ' 15, with the sale shown as 3.
            ClosingQty = SaleOpnQty + SaleQty + SaleRtnQty + PurchaseQty + PurchaseRtnQty + DeliveyNoteQty + MaterialReceiptQty + StlTfrInQty + StlTfrOutQty + StkJrnInQty + StkJrnOutQty + ProdInQty + ProdOutQty + UnAssInQty + UnAssOutQty
            ' Net movement in the period, used by the MOVED ONLY filter. Moves that cancel out,
            ' such as purchase 5 and sale -5, give 0.
            TotMovedQty = SaleQty + SaleRtnQty + PurchaseQty + PurchaseRtnQty + DeliveyNoteQty + MaterialReceiptQty + StlTfrInQty + StlTfrOutQty + StkJrnInQty + StkJrnOutQty + ProdInQty + ProdOutQty + UnAssInQty + UnAssOutQty

            Moved = False
            ' The movement filter decides whether the item gets a row. Any value other than the
            ' three listed leaves Moved False, so no rows appear at all.
            If ReportFilters(7) = "ALL" Then
                Moved = True
            ElseIf ReportFilters(7) = "MOVED ONLY" Then
                ' Uses the net sum, so an item whose in and out movements cancel is hidden even
                ' though it moved.
                If TotMovedQty <> 0 Then Moved = True
            ElseIf ReportFilters(7) = "MOVED/CLOSING BAL" Then
                ' Keeps only items whose closing balance is not zero, whether or not they moved in
                ' the period.
                If ClosingQty <> 0 Then Moved = True
            End If

            If Moved = True Then
                ' The item name is copied only for items that pass the filter. Items that fail it
                ' add nothing to the list or to the footer totals.
                MasterDetails(0) = Rssqlstring.Fields("name").Value
                ' The unit is copied only when present, so an item without a matching unit master
                ' keeps a blank unit here.
                If IsDBNull(Rssqlstring.Fields("unit").Value) = False Then MasterDetails(1) = Rssqlstring.Fields("unit").Value

                ' Zero values are left blank rather than shown as 0. The footer total is still
                ' updated for every shown item.
                If SaleOpnQty <> 0 Then MasterDetails(2) = funcStockQtyFormat(SaleOpnQty, InventorySettings.QtyDecimal)
                ' A blank footer slot is seeded with 0 before the first addition so the running
                ' sum starts from a number. The total is re-rounded to QtyDecimal after each item.
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                Throw_Total_Footer(2) = funcRoundDb((Throw_Total_Footer(2) + (SaleOpnQty)), InventorySettings.QtyDecimal)

                ' Sales are shown negated, so the raw sale sum is displayed as a positive
                ' quantity. The footer total uses the same sign as the cell.
                If SaleQty <> 0 Then MasterDetails(3) = funcStockQtyFormat(SaleQty * -1, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                Throw_Total_Footer(3) = funcRoundDb((Throw_Total_Footer(3) + (SaleQty * -1)), InventorySettings.QtyDecimal)

                If SaleRtnQty <> 0 Then MasterDetails(4) = funcStockQtyFormat(SaleRtnQty, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = funcRoundDb((Throw_Total_Footer(4) + (SaleRtnQty)), InventorySettings.QtyDecimal)

                If PurchaseQty <> 0 Then MasterDetails(5) = funcStockQtyFormat(PurchaseQty, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = funcRoundDb((Throw_Total_Footer(5) + (PurchaseQty)), InventorySettings.QtyDecimal)

                ' The purchase return sum is negated for display and for its footer total.
                If PurchaseRtnQty <> 0 Then MasterDetails(6) = funcStockQtyFormat(PurchaseRtnQty * -1, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = funcRoundDb((Throw_Total_Footer(6) + (PurchaseRtnQty * -1)), InventorySettings.QtyDecimal)

                ' The "Mat. Iss." column shows the vchtype 11 sum negated. "Mat. Rt." below shows
                ' the vchtype 4 sum as stored.
                If DeliveyNoteQty <> 0 Then MasterDetails(7) = funcStockQtyFormat(DeliveyNoteQty * -1, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                Throw_Total_Footer(7) = funcRoundDb((Throw_Total_Footer(7) + (DeliveyNoteQty * -1)), InventorySettings.QtyDecimal)

                If MaterialReceiptQty <> 0 Then MasterDetails(8) = funcStockQtyFormat(MaterialReceiptQty, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                Throw_Total_Footer(8) = funcRoundDb((Throw_Total_Footer(8) + (MaterialReceiptQty)), InventorySettings.QtyDecimal)

                If StlTfrInQty <> 0 Then MasterDetails(9) = funcStockQtyFormat(StlTfrInQty, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                Throw_Total_Footer(9) = funcRoundDb((Throw_Total_Footer(9) + (StlTfrInQty)), InventorySettings.QtyDecimal)

                ' Outward stock transfer, stock journal, production and unassemble sums are all
                ' negated for display and for their footer totals, as sales are.
                If StlTfrOutQty <> 0 Then MasterDetails(10) = funcStockQtyFormat(StlTfrOutQty * -1, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                Throw_Total_Footer(10) = funcRoundDb((Throw_Total_Footer(10) + (StlTfrOutQty * -1)), InventorySettings.QtyDecimal)

                If StkJrnInQty <> 0 Then MasterDetails(11) = funcStockQtyFormat(StkJrnInQty, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                Throw_Total_Footer(11) = funcRoundDb((Throw_Total_Footer(11) + (StkJrnInQty)), InventorySettings.QtyDecimal)

                If StkJrnOutQty <> 0 Then MasterDetails(12) = funcStockQtyFormat(StkJrnOutQty * -1, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                Throw_Total_Footer(12) = funcRoundDb((Throw_Total_Footer(12) + (StkJrnOutQty * -1)), InventorySettings.QtyDecimal)

                If ProdInQty <> 0 Then MasterDetails(13) = funcStockQtyFormat(ProdInQty, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                Throw_Total_Footer(13) = funcRoundDb((Throw_Total_Footer(13) + (ProdInQty)), InventorySettings.QtyDecimal)

                If ProdOutQty <> 0 Then MasterDetails(14) = funcStockQtyFormat(ProdOutQty * -1, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                Throw_Total_Footer(14) = funcRoundDb((Throw_Total_Footer(14) + (ProdOutQty * -1)), InventorySettings.QtyDecimal)

                If UnAssInQty <> 0 Then MasterDetails(15) = funcStockQtyFormat(UnAssInQty, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                Throw_Total_Footer(15) = funcRoundDb((Throw_Total_Footer(15) + (UnAssInQty)), InventorySettings.QtyDecimal)

                If UnAssOutQty <> 0 Then MasterDetails(16) = funcStockQtyFormat(UnAssOutQty * -1, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                Throw_Total_Footer(16) = funcRoundDb((Throw_Total_Footer(16) + (UnAssOutQty * -1)), InventorySettings.QtyDecimal)

                ' The closing column and its footer total use the signed closing balance without
                ' negation.
                If ClosingQty <> 0 Then MasterDetails(17) = funcStockQtyFormat(ClosingQty, InventorySettings.QtyDecimal)

                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                Throw_Total_Footer(17) = funcRoundDb((Throw_Total_Footer(17) + (ClosingQty)), InventorySettings.QtyDecimal)

                ' Passes the item's code along with the filled MasterDetails row and fixed
                ' arguments 0, 1, 1, 1.
                funcAddMastRowByCode(MastList, MasterDetails, 0, 1, 1, 1, CLng(Rssqlstring.Fields("code").Value))
                ' The ListViewItem is built from the whole array, so the first element becomes the
                ' item text and the rest become subitems.
                Lst = New ListViewItem(MasterDetails)
                ' The tag joins a fixed marker, the item name and filters 3 to 7 with ';' and ends
                ' with a trailing ';'. Any code that reads the tag splits it by that order.
                Lst.Tag = "transsummry" & ";" & Rssqlstring.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"

                MastList.Items.Add(Lst)
            End If
            Rssqlstring.MoveNext()
        Loop
        ' The footer array returned by funcUpdateListByTotal replaces the caller's array through
        ' the ByRef parameter.
        Throw_Total_Footer = funcUpdateListByTotal(MastList, Throw_Total_Footer)
1:
        ' Reached after the last row, on abort and on the early Refresh exit. In every case
        ' repainting is resumed, abort state is set and the progress bar is hidden.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form repaint and process pending messages before control returns to the caller.
        Application.DoEvents()
    End Sub

End Class
