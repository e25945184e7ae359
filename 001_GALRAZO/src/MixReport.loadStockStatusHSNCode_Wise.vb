' Builds a stock status report in which item quantities and amounts are summed per HSN code and
' shown in a details-view ListView with running footer totals. The work runs in two passes. The
' first pass runs one query over the selected item masters, using correlated subqueries for
' opening, inward, outward and movement figures. It turns each item row into numbers and inserts
' them into the temporary ReportLoadData table. The second pass groups that table by HSN code and
' writes one list row per code, keeping the cells in the same order as the columns added earlier.
' ReportFilters is read by position (0 scope, 1 group, 2 item or category name, 3 from date, 4 to
' date, 5 amount flag, 6 unit mode), and AppGlobals.reportAbort, AppGlobals.tmpentercnt and the
' ByRef ReportReload flag carry state between calls.
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class MixReport

    ''' <summary>
    ''' Every argument is ByRef, so the caller's labels, list, footer array and ReportReload flag
    ''' are changed in place. Throw_Total_Footer collects the column totals by the same index used
    ''' for the list cells, so it must have at least as many slots as the widest column layout,
    ''' which is 17 with all units and amounts shown.
    ''' </summary>
    Public Sub loadStockStatusHSNCode_Wise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the current item row, used only to drive the progress bar in the
        ' first pass.
        Dim EntryNo As Long

        ' A second call made while the refresh box is ticked and ReportReload is already True does
        ' not rebuild the report. It jumps to EndPoint, which sets the flags and hides the
        ' progress bar, so the list keeps its current contents.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo EndPoint
        End If

        ' These three flags decide which unit figures go into each row. showAll means the main
        ' unit in the fill loop, not every unit.
        Dim showAll As Boolean = False
        Dim showAlt As Boolean = False
        Dim showSub As Boolean = False

        ' With "All", the main unit is always shown, and the alternate and sub units are shown
        ' only when the inventory settings enable them. "Main", "Alternate" and "Sub" each switch
        ' on a single unit. Any other value leaves all three False, so only the HSN code and any
        ' amount cells are filled.
        If ReportFilters.Item(6) = "All" Then
            showAll = True
            If AppGlobals.InventorySettings.AltUnit Then showAlt = True
            If AppGlobals.InventorySettings.SubUnit Then showSub = True
        ElseIf ReportFilters.Item(6) = "Main" Then
            showAll = True
        ElseIf ReportFilters.Item(6) = "Alternate" Then
            showAlt = True
        ElseIf ReportFilters.Item(6) = "Sub" Then
            showSub = True
        End If

        ' Set before the report is built, so the guard at the top turns the next call into a no-op
        ' while the refresh box stays ticked.
        ReportReload = True
        LableHading.Text = "Stock Status(HSN Code Wise)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Receives the header and footer labels and the footer total array before any column or
        ' row is added. The totals below add into whatever Throw_Total_Footer holds when this call
        ' returns.
        loadReportParameter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim EntryCount As Double = 0
        ' The order of columns added here must match the order in which the second loop fills
        ' ItemArray: HSN code, then an opening group, an inward group, an outward group and a
        ' closing group. Each group holds main, alt and sub quantities, followed by an amount
        ' column when filter 5 is "Y".
        MastList.Columns.Add("HSN Code", 100, HorizontalAlignment.Left)
        ' Only the "All" mode gets unit-specific headings. In the single-unit modes, the generic
        ' Opn., In, Out and Cl. headings carry whichever unit was picked. For example, with
        ' "Alternate" the Opn. Qty. column shows the altopnqty sums.
        If ReportFilters.Item(6) = "All" Then
            MastList.Columns.Add("Opn. Qty.", 90, HorizontalAlignment.Right)
            If showAlt Then MastList.Columns.Add("Alt Opn. Qty.", 90, HorizontalAlignment.Right)
            If showSub Then MastList.Columns.Add("Sub Opn. Qty.", 90, HorizontalAlignment.Right)
            ' Filter 5 equal to "Y" adds the amount columns, one after each quantity group, and
            ' also turns on the costing lookup in the first pass.
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Opn. Amt", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. In", 70, HorizontalAlignment.Right)
            If showAlt Then MastList.Columns.Add("Alt Qty. In", 70, HorizontalAlignment.Right)
            If showSub Then MastList.Columns.Add("Sub Qty. In", 70, HorizontalAlignment.Right)
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Amt. In", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. Out", 90, HorizontalAlignment.Right)
            If showAlt Then MastList.Columns.Add("Alt Qty. Out", 70, HorizontalAlignment.Right)
            If showSub Then MastList.Columns.Add("Sub Qty. Out", 70, HorizontalAlignment.Right)
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Amt. Out", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Cl. Qty.", 90, HorizontalAlignment.Right)
            If showAlt Then MastList.Columns.Add("Alt Cl. Qty.", 90, HorizontalAlignment.Right)
            If showSub Then MastList.Columns.Add("Sub Cl. Qty.", 90, HorizontalAlignment.Right)
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Cl. Amt.", 130, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Opn. Qty.", 90, HorizontalAlignment.Right)
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Opn. Amt", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. In", 70, HorizontalAlignment.Right)
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Amt. In", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. Out", 90, HorizontalAlignment.Right)
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Amt. Out", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Cl. Qty.", 90, HorizontalAlignment.Right)
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Cl. Amt.", 130, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AddColumnHeading("StockStatusHSNCode_Wise", MastList)
        ' Holds the cell texts for one list row. With every unit and amount shown, the fill loop
        ' uses indexes 0 to 16.
        Dim ItemArray(100) As String
        Dim LvItem As ListViewItem
        ' rsEntry is reused: first for the item query, then for the grouped read of
        ' ReportLoadData. rsTemp holds the costing master list per item.
        Dim rsEntry, rsTemp As Recordset

        Dim Openingqty As Double = 0
        Dim ClosingQty As Double = 0
        Dim OpeningValue As Double = 0
        Dim SclosingQty As Double = 0
        Dim MTranStockqty As Double = 0
        Dim ATranStockqty As Double = 0
        Dim STranStockqty As Double = 0
        Dim AOpeningqty As Double = 0
        Dim AClosingQty As Double = 0
        Dim Sopeningqty As Double = 0
        Dim purchaseqty As Double = 0
        Dim saleqty As Double = 0
        Dim altpurchaseqty As Double = 0
        Dim altsaleqty As Double = 0
        Dim Subpurchaseqty As Double = 0
        Dim Subsaleqty As Double = 0
        Dim inamt As Double = 0
        Dim outamt As Double = 0
        Dim costingvalue As Double = 0
        Dim Acostingvalue As Double = 0
        Dim Scostingvalue As Double = 0
        Dim Mstocktogo As String = ""
        Dim Invalue As Double
        Dim Returnvalue As Double
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        'Label Headings

        If AppGlobals.Comp_CompanyDateType = BSDateType Then
            Lbl_Header2.Text = "From : " & as_BS(CDate(ReportFilters.Item(3))) & " To : " & as_BS(CDate(ReportFilters.Item(4)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If

        ' Filter 0 picks the scope, and the same value later picks the matching WHERE clause. ONE
        ' and CATEGORY read the name from slot 2, while GROUP reads slot 1.
        If ReportFilters.Item(0) = "ONE" Then Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
        If ReportFilters.Item(0) = "ALL" Then Lbl_Header4.Text = "All Items"
        If ReportFilters.Item(0) = "SELECTED" Then Lbl_Header4.Text = "Selected Items"
        If ReportFilters.Item(0) = "GROUP" Then Lbl_Header4.Text = "Item Group : " & ReportFilters.Item(1)
        If ReportFilters.Item(0) = "CATEGORY" Then Lbl_Header4.Text = "Item Category : " & ReportFilters.Item(2)
        ' The report's end date is the as-of date passed to ItemCostingValue for every item.
        Dim enddate As Date = ReportFilters.Item(4)
        ' Each master1 row selected yields one result row, with its HSN code in t5. Each figure
        ' comes from its own correlated subquery keyed on mastercode1 = master1.code.
        Dim SqlString As String = "   select t5 as hsncode,code,name as itemname,(select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
        ' Opening figures come from masteropnitem: v1, v2 and v3 are the main, alt and sub
        ' quantities, and v4 is the opening value. SUM returns NULL when an item has no rows, and
        ' the loop later treats that as zero.
        SqlString &= " (select sum(v1) from masteropnitem where mastercode1 = master1.code  ) as MainOpeningStock ,"
        SqlString &= " (select sum(v2) from masteropnitem where mastercode1 = master1.code  ) as AltOpeningStock ,"
        SqlString &= " (select sum(v3) from masteropnitem where mastercode1 = master1.code  ) as SubOpeningStock ,"
        SqlString &= " (select sum(v4) from masteropnitem where mastercode1 = master1.code  ) as OpeningValue ,"
        ' In the tran2 subqueries, v145, v146 and v147 are the main, alt and sub quantities. All
        ' dated ones use an inclusive range from filter 3 to filter 4, with the dates spliced in
        ' as text by FormatDateTime.
        SqlString &= "  (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(2,4)  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & " ) as purchaseqty, "
        ' Rows of vchtype 5 or 8 are split by the sign of the quantity. Positive amounts go with
        ' the inward "1" columns, and negative amounts go with the outward ones. The loop adds
        ' each pair together.
        SqlString &= "  (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v145>0  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & " ) as purchaseqty1,"
        SqlString &= " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(9,11) and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "   ) as saleqty, "
        SqlString &= " (select sum(v145) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v145<0   and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & " ) as saleqty1, "
        SqlString &= "  (select sum(v146) from tran2 where  mastercode1=master1.code and vchtype in(2,4)  and dated >=    " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "    ) as altpurchaseqty"
        SqlString &= " , (select sum(v146) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v146>0  and dated >=    " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "   ) as altpurchaseqty1"
        SqlString &= " , (select sum(v146) from tran2 where  mastercode1=master1.code and vchtype in(9,11) and dated >=   " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     ) as altsaleqty"
        SqlString &= " , (select sum(v146) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v146<0   and dated >=    " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "    ) as altsaleqty1"
        SqlString &= " , (select sum(v147) from tran2 where  mastercode1=master1.code and vchtype in(2,4)  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "   ) as Subpurchaseqty"
        SqlString &= " , (select sum(v147) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v147>0  and dated >=    " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "   ) as Subpurchaseqty1"
        SqlString &= " , (select sum(v147) from tran2 where  mastercode1=master1.code and vchtype in(9,11) and dated >=   " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "    ) as Subsaleqty"
        SqlString &= " , (select sum(v147) from tran2 where  mastercode1=master1.code and vchtype in(5,8) and v147<0   and dated >=   " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "   ) as Subsaleqty1"
        ' The TranStock columns sum signed trantype=1 quantities over two sets of voucher types.
        ' The loop adds each set to its "1" partner, and the result is the net movement added to
        ' opening stock.
        SqlString &= " ,(select sum(v145) from tran2 where mastercode1 = master1.code and trantype=1   and "
        ' The first movement set also excludes AdjRecType 25 and 8. The second set, below, has no
        ' AdjRecType condition.
        SqlString &= " vchtype  in (2,10,9,3) and AdjRecType not in (25,8)  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "  ) as MainTranStock ,"
        SqlString &= " (select sum(v146) from tran2 where mastercode1 = master1.code and trantype=1   and "
        SqlString &= " vchtype  in (2,10,9,3) and AdjRecType not in (25,8)  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "  ) as AltTranStock ,"
        SqlString &= " (select sum(v147) from tran2 where mastercode1 = master1.code and trantype=1   and  "
        SqlString &= " vchtype  in (2,10,9,3) and AdjRecType not in (25,8) and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "  ) as SubTranStock ,"
        SqlString &= " (select sum(v145) from tran2 where mastercode1 = master1.code and trantype=1   "
        SqlString &= " and  vchtype  in (11,4,8,5,6,7,40,41,35)   and  dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "  ) as MainTranStock1 ,"
        SqlString &= " (select sum(v146) from tran2 where mastercode1 = master1.code and trantype=1   and "
        SqlString &= " vchtype  in (11,4,8,5,6,7,40,41,35)  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "  ) as AltTranStock1 ,"
        SqlString &= " (select sum(v147) from tran2 where mastercode1 = master1.code and trantype=1   and  "
        SqlString &= " vchtype  in (11,4,8,5,6,7,40,41,35) and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & " ) as SubTranStock1, "
        ' Amounts come from v151. Inward amounts take positive-quantity rows and outward amounts
        ' take negative-quantity rows. The main set excludes the listed voucher types and [type]
        ' 4, and the second set covers vchtype 2 and 9 without AdjRecType 25 and 8.
        SqlString &= "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and [type]<>4  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "  ) as inamt,"
        SqlString &= " (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4 and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "   ) as inamt1,"
        SqlString &= " (select sum(v151) from tran2 where v145<0 and mastercode1=master1.code  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and   SeriesCode not in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  and [type]<>4  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "  ) as outamt,"
        SqlString &= "  (select sum(v151) from tran2 where v145<0 and mastercode1=master1.code  and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4  and dated >=  " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "     and dated <=  " & FormatDateTime(CDate(ReportFilters.Item(4)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "  ) as outamt1,"
        SqlString &= "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and  SeriesCode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  and [type]<>4  and dated < " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "    ) as Opninamt,"
        SqlString &= "  (select sum(v151) from tran2 where v145>0 and mastercode1=master1.code  and vchtype in (2,9) and adjrectype not in (25,8)  and [type]<>4  and dated < " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "   ) as Opninamt1,"
        SqlString &= " (select sum(v151*-1) from tran2 where v145<0 and mastercode1=master1.code  and  vchtype not in(12,13,26,27,28,29,30,31,32,39,2,9,36)  and   SeriesCode not in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and [type]<>4  and dated < " & FormatDateTime(CDate(ReportFilters.Item(3)), Microsoft.VisualBasic.DateFormat.GeneralDate) & "   ) as Opnoutamt"
        ' Only master1 rows with mastertype 6 and b18 = -1 are reported.
        SqlString &= " from master1  where mastertype=6 and  b18=-1 "
        ' For ONE, the item name is turned into its code through MasterName2Code with master type
        ' 6.
        If ReportFilters.Item(0) = "ONE" Then SqlString &= " and code =  " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6) & ""
        If ReportFilters.Item(0) = "ALL" Then SqlString &= " "
        ' The qx output is placed directly before "-1)", so -1 becomes the last list entry. An
        ' empty result gives "in (-1)".
        If ReportFilters.Item(0) = "GROUP" Then SqlString &= " and parentgrp in (" & qx(ReportFilters.Item(1)) & "-1) "
        ' TempSelectedItem is inserted as is, so it must already be a comma-separated list of
        ' codes.
        If ReportFilters.Item(0) = "SELECTED" Then SqlString &= " and code in ( " & AppGlobals.TempSelectedItem & ") "
        ' For CATEGORY, the category name is turned into its code with master type 121, and items
        ' are matched through mastercategory.
        If ReportFilters.Item(0) = "CATEGORY" Then SqlString &= " and code in (select mastercode from mastercategory where  catecode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 121) & ")"
        SqlString &= " order by t5"

        rsEntry = New Recordset
        rsEntry = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlString)
        EntryNo = 1

        ' ReportLoadData is cleared in the temporary database before the first pass. Otherwise
        ' rows from an earlier run would be added into this run's HSN sums.
        SqlString = "delete from ReportLoadData"
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(SqlString)
        Do Until rsEntry.EOF
            ' Checked once per item. An abort leaves the rows inserted so far in ReportLoadData
            ' and skips the grouping pass.
            If AppGlobals.reportAbort Then
                GoTo EndPoint
            End If
            ' EntryNo starts at 1, so with 4 items the bar reads 25, 50, 75 and 100.
            PrgressBar.Value = (EntryNo / rsEntry.RecordCount) * 100
            EntryNo = EntryNo + 1
            ' The accumulators are declared outside the loop and several are built with +=, so
            ' they must be reset for each item. Otherwise one item's figures would carry into the
            ' next.
            EntryCount = 0
            Openingqty = 0
            ClosingQty = 0
            OpeningValue = 0
            SclosingQty = 0
            MTranStockqty = 0
            ATranStockqty = 0
            STranStockqty = 0
            AOpeningqty = 0
            AClosingQty = 0
            Sopeningqty = 0
            purchaseqty = 0
            saleqty = 0
            altpurchaseqty = 0
            altsaleqty = 0
            Subpurchaseqty = 0
            Subsaleqty = 0
            inamt = 0
            outamt = 0
            costingvalue = 0
            Acostingvalue = 0
            Scostingvalue = 0
            Invalue = 0
            Returnvalue = 0
            Mstocktogo = ""
            ' A NULL here means no matching rows for the item, so the zero from the reset stays.
            If IsDBNull(rsEntry.Fields("MainOpeningStock").Value) = False Then Openingqty = rsEntry.Fields("MainOpeningStock").Value
            If IsDBNull(rsEntry.Fields("AltOpeningStock").Value) = False Then AOpeningqty = rsEntry.Fields("AltOpeningStock").Value
            If IsDBNull(rsEntry.Fields("SubOpeningStock").Value) = False Then Sopeningqty = rsEntry.Fields("SubOpeningStock").Value
            If IsDBNull(rsEntry.Fields("MainTranStock").Value) = False Then MTranStockqty = rsEntry.Fields("MainTranStock").Value
            If IsDBNull(rsEntry.Fields("AltTranStock").Value) = False Then ATranStockqty = rsEntry.Fields("AltTranStock").Value
            If IsDBNull(rsEntry.Fields("SubTranStock").Value) = False Then STranStockqty = rsEntry.Fields("SubTranStock").Value

            ' The two movement sets are added into one net figure for each unit.
            If IsDBNull(rsEntry.Fields("MainTranStock1").Value) = False Then MTranStockqty = MTranStockqty + rsEntry.Fields("MainTranStock1").Value
            If IsDBNull(rsEntry.Fields("AltTranStock1").Value) = False Then ATranStockqty = ATranStockqty + rsEntry.Fields("AltTranStock1").Value
            If IsDBNull(rsEntry.Fields("SubTranStock1").Value) = False Then STranStockqty = STranStockqty + rsEntry.Fields("SubTranStock1").Value
            If IsDBNull(rsEntry.Fields("purchaseqty").Value) = False Then purchaseqty = purchaseqty + rsEntry.Fields("purchaseqty").Value
            If IsDBNull(rsEntry.Fields("purchaseqty1").Value) = False Then purchaseqty = purchaseqty + rsEntry.Fields("purchaseqty1").Value
            ' Outward quantities come back negative and are flipped to a positive count. For
            ' example, saleqty -12 and saleqty1 -3 give 15.
            If IsDBNull(rsEntry.Fields("saleqty").Value) = False Then saleqty = saleqty + rsEntry.Fields("saleqty").Value * -1
            If IsDBNull(rsEntry.Fields("saleqty1").Value) = False Then saleqty = saleqty + rsEntry.Fields("saleqty1").Value * -1
            If IsDBNull(rsEntry.Fields("altpurchaseqty").Value) = False Then altpurchaseqty = altpurchaseqty + rsEntry.Fields("altpurchaseqty").Value
            If IsDBNull(rsEntry.Fields("altpurchaseqty1").Value) = False Then altpurchaseqty = altpurchaseqty + rsEntry.Fields("altpurchaseqty1").Value
            If IsDBNull(rsEntry.Fields("altsaleqty").Value) = False Then altsaleqty = altsaleqty + rsEntry.Fields("altsaleqty").Value * -1
            If IsDBNull(rsEntry.Fields("altsaleqty1").Value) = False Then altsaleqty = altsaleqty + rsEntry.Fields("altsaleqty1").Value * -1
            If IsDBNull(rsEntry.Fields("Subpurchaseqty").Value) = False Then Subpurchaseqty = Subpurchaseqty + rsEntry.Fields("Subpurchaseqty").Value
            If IsDBNull(rsEntry.Fields("Subpurchaseqty1").Value) = False Then Subpurchaseqty = Subpurchaseqty + rsEntry.Fields("Subpurchaseqty1").Value
            If IsDBNull(rsEntry.Fields("Subsaleqty").Value) = False Then Subsaleqty = Subsaleqty + rsEntry.Fields("Subsaleqty").Value * -1
            If IsDBNull(rsEntry.Fields("Subsaleqty1").Value) = False Then Subsaleqty = Subsaleqty + rsEntry.Fields("Subsaleqty1").Value * -1
            If IsDBNull(rsEntry.Fields("inamt").Value) = False Then inamt = inamt + rsEntry.Fields("inamt").Value
            If IsDBNull(rsEntry.Fields("inamt1").Value) = False Then inamt = inamt + rsEntry.Fields("inamt1").Value
            If IsDBNull(rsEntry.Fields("outamt").Value) = False Then outamt = outamt + rsEntry.Fields("outamt").Value
            If IsDBNull(rsEntry.Fields("outamt1").Value) = False Then outamt = outamt + rsEntry.Fields("outamt1").Value
            If IsDBNull(rsEntry.Fields("OpeningValue").Value) = False Then OpeningValue = rsEntry.Fields("OpeningValue").Value
            ' Closing equals opening plus net movement. For example, opening 10 with MainTranStock
            ' 5 and MainTranStock1 -3 gives 12. Only the movement, not this closing figure, is
            ' written to ReportLoadData as V4.
            ClosingQty = Openingqty + MTranStockqty
            AClosingQty = AOpeningqty + ATranStockqty
            SclosingQty = Sopeningqty + STranStockqty
            Returnvalue = 0
            Invalue = 0
            ' In amount mode, the costing value is the sum of ItemCostingValue over every master1
            ' row with mastertype 11 and b1 = -1, as of the end date. This list is queried again
            ' for each item.
            If ReportFilters.Item(5) = "Y" Then
                SqlString = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                rsTemp = New Recordset
                rsTemp = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlString)
                Returnvalue = 0
                Invalue = 0
                If rsTemp.RecordCount > 0 Then
                    Do While rsTemp.EOF = False
                        Returnvalue = Returnvalue + AppGlobals.MasterData.ItemCostingValue(rsEntry.Fields("code").Value, rsTemp.Fields("code").Value, enddate)
                        rsTemp.MoveNext()
                    Loop
                End If
                ' Each per-unit rate is computed only when its closing quantity is nonzero.
                ' Otherwise the rate stays at the zero set by the reset, which avoids dividing by
                ' zero.
                If ClosingQty <> 0 Then
                    costingvalue = Returnvalue / ClosingQty
                End If
                If AClosingQty <> 0 Then
                    Acostingvalue = Returnvalue / AClosingQty
                End If
                If SclosingQty <> 0 Then
                    Scostingvalue = Returnvalue / SclosingQty
                End If
                ' A negative rate is made positive and rounded to the item price decimal setting.
                If costingvalue < 0 Then costingvalue = dFormat((costingvalue * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                If Acostingvalue < 0 Then Acostingvalue = dFormat((Acostingvalue * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                If Scostingvalue < 0 Then Scostingvalue = dFormat((Scostingvalue * -1), AppGlobals.InventorySettings.ItemPriceDecimal)

            End If
            ' in String
            Dim stringAry As List(Of kvp)
            stringAry = New List(Of kvp)
            stringAry.Add(New kvp("V1", CStr(Openingqty)))
            stringAry.Add(New kvp("V2", CStr(AOpeningqty)))
            stringAry.Add(New kvp("V3", CStr(Sopeningqty)))
            ' V4 to V6 hold the net movement only. The grouping pass adds them back to V1 to V3 to
            ' get closing stock.
            stringAry.Add(New kvp("V4", CStr(MTranStockqty)))
            stringAry.Add(New kvp("V5", CStr(ATranStockqty)))
            stringAry.Add(New kvp("V6", CStr(STranStockqty)))
            stringAry.Add(New kvp("V7", CStr(purchaseqty)))
            stringAry.Add(New kvp("V8", CStr(saleqty)))
            stringAry.Add(New kvp("V9", CStr(inamt)))
            stringAry.Add(New kvp("V10", CStr(outamt)))
            stringAry.Add(New kvp("V11", CStr(OpeningValue)))
            ' V12 carries the summed costing value, which becomes the closing amount column.
            stringAry.Add(New kvp("V12", CStr(Returnvalue)))
            stringAry.Add(New kvp("V13", CStr(altpurchaseqty)))
            stringAry.Add(New kvp("V14", CStr(altsaleqty)))
            stringAry.Add(New kvp("V15", CStr(Subpurchaseqty)))
            stringAry.Add(New kvp("V16", CStr(Subsaleqty)))

            ' T1 is the grouping key for the second pass. Items that share an HSN code are merged
            ' into one list row.
            stringAry.Add(New kvp("T1", f50(rsEntry.Fields("hsncode").Value)))
            stringAry.Add(New kvp("T2", f50(rsEntry.Fields("itemname").Value)))
            SqlString = ""
            ' The column list and the values list are built from the same pairs in the same order,
            ' so each value lines up with its column name.
            SqlString = " INSERT INTO ReportLoadData ("
            For Ctr As Integer = 0 To stringAry.Count - 1
                Dim curObj As kvp
                curObj = stringAry.Item(Ctr)
                If Ctr > 0 Then SqlString = SqlString & ","
                SqlString = SqlString & curObj.FieldName
                curObj = Nothing
            Next
            SqlString = SqlString & ") values ( "
            For Ctr As Integer = 0 To stringAry.Count - 1
                Dim curObj As kvp
                curObj = stringAry.Item(Ctr)
                If Ctr > 0 Then SqlString = SqlString & ","
                SqlString = SqlString & curObj.FieldValue
                curObj = Nothing
            Next
            SqlString = SqlString & " )"
            AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(SqlString)

            rsEntry.MoveNext()
        Loop

        ' Sums each ReportLoadData column per HSN code and renames them for the fill loop. clqty
        ' is the summed movement, not the closing stock.
        SqlString = "select t1 as hsncode, sum(v1 ) as opnqty, sum(v2 ) as altopnqty, sum(v3 ) as subopnqty, sum(v11) as opnamt, sum(v7) as qtyin , sum(v13)as altqtyin , sum(v15)as subqtyin , sum(v9 )as amtin, sum(v8) as qtyout , sum(v14)as altqtyout , sum(v16)as subqtyout,"
        SqlString &= "sum(v10) as amtout, sum(v4) as clqty, sum(v5) as altclqty, sum(v6) as subclqty,sum(v12) as costingamt from reportloaddata group by t1 "
        rsEntry = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(SqlString)
        ' For each HSN row, EntryCount is the cell index. It moves forward in the same order as
        ' the columns were added, and each figure is also added into Throw_Total_Footer at the
        ' same index.
        Do While rsEntry.EOF = False
            ' Cells 0 to 13 are blanked so that a skipped NULL figure does not show the previous
            ' row's text.
            ItemArray(0) = ""
            ItemArray(1) = ""
            ItemArray(2) = ""
            ItemArray(3) = ""
            ItemArray(4) = ""
            ItemArray(5) = ""
            ItemArray(6) = ""
            ItemArray(7) = ""
            ItemArray(8) = ""
            ItemArray(9) = ""
            ItemArray(10) = ""
            ItemArray(11) = ""
            ItemArray(12) = ""
            ItemArray(13) = ""
            EntryCount = 0
            ' A NULL HSN code leaves the first cell blank, but the row is still added.
            If IsDBNull(rsEntry.Fields("hsncode").Value) = False Then ItemArray(EntryCount) = rsEntry.Fields("hsncode").Value
            EntryCount = EntryCount + 1
            If showAll = True Then
                ItemArray(EntryCount) = dFormat(rsEntry.Fields("opnqty").Value, 2)
                ' An empty footer slot is set to 0 before the first addition, so CDbl does not
                ' fail on blank text.
                If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("opnqty").Value), 2)
                EntryCount = EntryCount + 1
            End If
            If showAlt = True Then
                ItemArray(EntryCount) = dFormat(rsEntry.Fields("altopnqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("altopnqty").Value), 2)
                EntryCount = EntryCount + 1
            End If
            If showSub = True Then
                ItemArray(EntryCount) = dFormat(rsEntry.Fields("subopnqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("subopnqty").Value), 2)
                EntryCount = EntryCount + 1
            End If

            ' The index moves forward even when the amount is NULL. This keeps later cells under
            ' their own columns.
            If ReportFilters.Item(5) = "Y" Then
                If IsDBNull(rsEntry.Fields("opnamt").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("opnamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("opnamt").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If

            If showAll = True Then
                If IsDBNull(rsEntry.Fields("qtyin").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("qtyin").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("qtyin").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If
            If showAlt = True Then
                If IsDBNull(rsEntry.Fields("altqtyin").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("altqtyin").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("altqtyin").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If
            If showSub = True Then
                If IsDBNull(rsEntry.Fields("subqtyin").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("subqtyin").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("subqtyin").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If
            If ReportFilters.Item(5) = "Y" Then
                If IsDBNull(rsEntry.Fields("amtin").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("amtin").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("amtin").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If

            If showAll = True Then
                If IsDBNull(rsEntry.Fields("qtyout").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("qtyout").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("qtyout").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If
            If showAlt = True Then
                If IsDBNull(rsEntry.Fields("altqtyout").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("altqtyout").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("altqtyout").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If
            If showSub = True Then
                If IsDBNull(rsEntry.Fields("subqtyout").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("subqtyout").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("subqtyout").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If
            If ReportFilters.Item(5) = "Y" Then
                If IsDBNull(rsEntry.Fields("amtout").Value) = False Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("amtout").Value, 2)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("amtout").Value), 2)
                End If
                EntryCount = EntryCount + 1
            End If
            If showAll = True Then
                ' Closing quantity is opening plus summed movement. For example, opnqty 10 and
                ' clqty 2 show 12.00, and the same value is added to the footer.
                ItemArray(EntryCount) = dFormat(rsEntry.Fields("opnqty").Value + rsEntry.Fields("clqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("opnqty").Value + rsEntry.Fields("clqty").Value), 2)
                EntryCount = EntryCount + 1
            End If
            If showAlt = True Then
                ItemArray(EntryCount) = dFormat(rsEntry.Fields("altopnqty").Value + rsEntry.Fields("altclqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("altopnqty").Value + rsEntry.Fields("altclqty").Value), 2)
                EntryCount = EntryCount + 1
            End If
            If showSub = True Then
                ItemArray(EntryCount) = dFormat(rsEntry.Fields("subopnqty").Value + rsEntry.Fields("subclqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(rsEntry.Fields("subopnqty").Value + rsEntry.Fields("subclqty").Value), 2)
                EntryCount = EntryCount + 1
            End If
            ' The closing amount uses the currency decimal setting rather than 2 places. The
            ' footer adds the cell text that was already rounded, so the total agrees with the
            ' displayed cells.
            If ReportFilters.Item(5) = "Y" Then
                ' When ClosingQty is negative, the costing amount is flipped in sign before it is
                ' shown.
                If ClosingQty < 0 Then
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("costingamt").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(ItemArray(EntryCount)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    ItemArray(EntryCount) = dFormat(rsEntry.Fields("costingamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(EntryCount))) = 0 Then Throw_Total_Footer(EntryCount) = 0
                    Throw_Total_Footer(EntryCount) = dFormat(CDbl(Throw_Total_Footer(EntryCount)) + CDbl(ItemArray(EntryCount)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                End If
                EntryCount = EntryCount + 1
            End If

            LvItem = New ListViewItem(ItemArray)
            ' The Tag stores a ';'-separated key: the report name with suffix 1, the from and to
            ' dates, the amount flag and the HSN code, ending with a trailing ';'.
            LvItem.Tag = "StockStatusHSNCode_Wise1;" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & rsEntry.Fields("hsncode").Value & ";"
            MastList.Items.Add(LvItem)
            rsEntry.MoveNext()
        Loop


' This point is reached after a normal finish, an abort or the early refresh exit. Each path sets
' both global flags to True and hides the progress bar. DoEvents lets the form repaint before
' control returns.
EndPoint:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
