' Builds a closing-stock report for one item group as on a chosen date and fills a ListView with
' it. When the refresh box is ticked and ReportReload is already set, a call only stops the loaded
' report. Otherwise it lays out columns and headers, adds one green row per child group from
' GroupStockSummary, then runs one large SQL query for the items filed directly under the group.
' Each item's quantity is opening stock plus movements, and its amount is revalued by the
' StkValueMethod branch unless items carry their own method. Item rows add to footer totals, and
' every path ends at ReportEnd, which sets the AppGlobals.reportAbort flag both loops check.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by index: 0 is the as-on date, 1 the group name, 2 is "N" or another
    ''' value that chooses whether masterbundle rows are merged in, 3 is "ALL" or "ONE", 4 is a name
    ''' resolved through MasterName2Code with 11 when 3 is "ONE", 5 is "N" to hide zero-quantity
    ''' rows, and 6 is "Y" to add the Amount column. Throw_Total_Footer needs at least five slots,
    ''' because indexes 2 and 4 hold running totals. Of the arguments, the method itself reassigns
    ''' only ReportReload.
    ''' </summary>
    Public Sub loadGroupClsstk(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' One-based row counter that drives the progress bar; it is set back to 1 before each of
        ' the two record loops.
        Dim ReportRowCounter As Long
        ' Declared at method scope, so it keeps its value from one item to the next. The
        ' StkValueMethod 3 branch resets it on the first costing code of each item, because
        ' prevItemCode starts at -1 for every item.
        Dim ItemCostRate As Double
        ' With the box ticked, a second call after a load stops the report instead of rebuilding
        ' it. With the box clear, or on the first ticked call while ReportReload is still False,
        ' the Else branch rebuilds the whole list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' The stop path raises the abort flag that the record loops test, hides the bar and
            ' lets pending window messages run. It then falls through to ReportEnd, which repeats
            ' the same four steps.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded through the ByRef argument, so that the caller's next
            ' call with the refresh box ticked takes the stop path above.
            ReportReload = True
            LableHading.Text = "Group Closing Stock"
            ' Items and columns are both cleared, so that nothing from a previously shown report,
            ' including its column layout, stays in the shared ListView before the columns below
            ' are added.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before the header labels are set below, so the Group and Report Date text
            ' written afterwards replaces whatever this call leaves in Lbl_Header4 and
            ' Lbl_Header5.
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim varr() As String
            ' The four fixed columns take MasterValues slots 0 to 3 in order: name, row type,
            ' quantity and unit. Slot 4 belongs to the optional Amount column added next.
            MastList.Columns.Add("Group/Item", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)

            ' Option Strict Off lets the Object held in the ArrayList be compared with a String at
            ' run time. When the filter is not "Y", slot 4 of each row is still filled, but no
            ' column exists to show it.
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called only after every column, including the optional Amount column, has been
            ' added, so the saved settings under the GroupClsstk key find the full column set.
            LoadColumnSettings("GroupClsstk", MastList)


            ' The group name is shown exactly as it came in the filter, while the queries below
            ' use the codes that MasterName2Code returns for the same name.
            Lbl_Header4.Text = "Group : - " & ReportFilters(1)

            ' The as-on date comes from ReportFilters(0) as text. It is converted with CDate and
            ' shown either through the local-date helper or in the fixed day-month-year pattern,
            ' depending on the company's date type setting.
            If AppGlobals.Comp_CompanyDateType = LocalDateType Then
                Lbl_Header5.Text = "Report Date As On : " & ToLocalDateString(CDate(ReportFilters(0)))
            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy")
            End If
            ' Sixteen slots are allocated, but only 0 to 4 are written. The same array is passed
            ' to every new ListViewItem, so each row takes the slot values current at that moment.
            Dim MasterValues(15) As String
            Dim vamt As Long
            Dim VQuery As String
            Dim Rs As Recordset
            Dim oItm As ListViewItem
            VQuery = "Select v10 from config where mastercode=1"
            Rs = New Recordset
            Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(VQuery, 1)
            If Rs.RecordCount > 0 Then vamt = Rs.Fields("v10").Value
            Dim vItemCostValue As Integer = 0
            ' The stored valuation method chooses one of the revaluation branches (0, 1, 2, 3 or
            ' 5) for each item below. The same value is passed to GroupStockSummary, so the
            ' subgroup rows are valued by the same method.
            vItemCostValue = AppGlobals.InventorySettings.StkValueMethod
            Dim strpq As String, strtran As String = ""
            Dim aQuery As String = ""
            ' strpq is a bare condition that starts with the column name. It is spliced after an
            ' alias and a dot (main., alt., Amt.), and without any prefix in the valuation
            ' queries. When the job-work setting is on, vchtype 39 is left out of the excluded
            ' list, so rows of that type count toward stock.
            If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                strpq = "vchtype not in(12,13,26,27,28,29,30,31,32,36)"
            Else
                strpq = "vchtype not in(12,13,26,27,28,29,30,31,32,39,36)"
            End If
            ' Restricts every summed tran2 and masterbundle subquery in the item query to vouchers
            ' whose tran1 header has v40 not equal to zero. The per-item valuation queries further
            ' down do not include this condition.
            strtran = " and vchcode in (select vchcode from tran1 where v40 <> 0) "
            ' Child groups are master1 rows of mastertype 5 whose parentgrp is among the codes
            ' that MasterName2Code returns for the selected group name. These rows come out as the
            ' green arrow rows above the items.
            aQuery = "select code,name from master1 where  parentgrp in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") and mastertype=5 "
            Dim oRs1 As Recordset
            oRs1 = New Recordset
            oRs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(aQuery, 1)
            ' Progress restarts at 1 for the group loop and again, at 235, for the item loop, so
            ' the bar fills twice during one build.
            ReportRowCounter = 1
            While Not oRs1.EOF
                ' An abort during the group loop jumps straight to ReportEnd, so the item query is
                ' never run. The method never clears reportAbort itself, so the flag must be False
                ' on entry or nothing is listed.
                If AppGlobals.reportAbort = True Then GoTo ReportEnd
                ' Progress is the share of records read so far. For the 3rd of 8 groups, 3 / 8 *
                ' 100 = 37.5, which the implicit conversion to the Integer Value rounds to 38. The
                ' 8th group gives 100.
                PrgressBar.Value = (ReportRowCounter / oRs1.RecordCount) * 100
                ReportRowCounter = ReportRowCounter + 1
                ' Slots 0 to 3 are blanked for each group, and slot 4 is always rewritten before a
                ' row is added, so values from the previous group never leak into a row.
                MasterValues(0) = ""
                MasterValues(1) = ""
                MasterValues(2) = ""
                MasterValues(3) = ""
                ' GroupStockSummary must return at least three comma-separated parts: part 0 is
                ' read as the quantity and part 2 as the amount. Fewer parts make the varr(2)
                ' index fail.
                varr = Split(GroupStockSummary(oRs1.Fields("code").Value, vItemCostValue, 1, ReportFilters), ",")
                If ReportFilters(5) = "N" Then
                    ' The text part is compared with the number 0 after a run-time conversion to
                    ' Double, so "0" and "0.00" both count as zero, and the group is then left
                    ' out.
                    If varr(0) <> 0 Then
                        ' Group rows get a "-> " prefix and green text, and they show "Units" in
                        ' both the Type and the Unit columns, which sets them apart from the item
                        ' rows added later.
                        MasterValues(0) = "-> " & oRs1.Fields("name").Value
                        MasterValues(1) = "Units"
                        MasterValues(2) = FormatValue(varr(0), 2)
                        MasterValues(3) = "Units"
                        MasterValues(4) = FormatValue(varr(2), 2)
                        oItm = New ListViewItem(MasterValues)
                        oItm.ForeColor = Color.Green
                        ' The Tag is a semicolon-separated record: the key GroupClsstk, the as-on
                        ' date, this subgroup's own name in place of the selected group, then
                        ' filters 2 to 6 in order, ending with a trailing semicolon.
                        oItm.Tag = "GroupClsstk;" & ReportFilters(0) & ";" & oRs1.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";"
                        MastList.Items.Add(oItm)
                    End If
                Else
                    ' When zero rows are not hidden, every child group gets a row, including
                    ' groups whose summed quantity is zero. The row is built the same way as
                    ' above.
                    MasterValues(0) = "-> " & oRs1.Fields("name").Value
                    MasterValues(1) = "Units"
                    MasterValues(2) = FormatValue(varr(0), 2)
                    MasterValues(3) = "Units"
                    MasterValues(4) = FormatValue(varr(2), 2)
                    oItm = New ListViewItem(MasterValues)
                    oItm.ForeColor = Color.Green
                    oItm.Tag = "GroupClsstk;" & ReportFilters(0) & ";" & oRs1.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";"
                    MastList.Items.Add(oItm)
                End If
                oRs1.MoveNext()
            End While
            ' "N" builds a single query over tran2 only. Any other value wraps a tran2 half and a
            ' masterbundle half in one derived table and sums them per item. Both shapes return
            ' the same column names, so the loop below reads either one.
            If ReportFilters(2) = "N" Then
                VQuery = "select name as ItemName ,code,"
                ' Opening stock comes from masteropnitem: v1, v2 and v3 are summed as the three
                ' quantities and v4 as the opening value. With "ALL" every row of the item counts.
                ' The "ONE" branch below keeps only the rows whose mastercode2 matches the code of
                ' ReportFilters(4).
                If ReportFilters(3) = "ALL" Then
                    VQuery = VQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    VQuery = VQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    VQuery = VQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    VQuery = VQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf ReportFilters(3) = "ONE" Then
                    VQuery = VQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as MainOpeningStock ,"
                    VQuery = VQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as AltOpeningStock ,"
                    VQuery = VQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as SubOpeningStock ,"
                    VQuery = VQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as OpeningValue ,"
                End If
                VQuery = VQuery & " v25 as MRP ,  "
                VQuery = VQuery & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                If ReportFilters(3) = "ALL" Then
                    ' Each movement column is a correlated SUM over tran2 for this item, up to and
                    ' including the as-on date. It leaves out rows matched by strpq, type 4,
                    ' rectype 16 and the listed vchcode and SeriesCode sets. Because mastercode1
                    ' is fixed, the GROUP BY yields at most one row, and NULL when nothing
                    ' matches.
                    VQuery = VQuery & "(select sum(main.v145) from tran2 as main where main." & strpq & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  main.mastercode1=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   " & strtran & " and main.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "
                    VQuery = VQuery & "group by main.mastercode1)  as mainqty, "
                    VQuery = VQuery & "(select sum(alt.v146) from tran2 as alt where alt." & strpq & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  alt.mastercode1=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   " & strtran & " and alt.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "
                    VQuery = VQuery & " group by alt.mastercode1)  as altqty, "
                    VQuery = VQuery & "(select sum(sub.v147) from tran2 as sub where sub." & strpq & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  sub.mastercode1=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and sub.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "
                    VQuery = VQuery & " group by sub.mastercode1)  as subqty,"
                    VQuery = VQuery & "(select sum(Amt.v151) from tran2 as Amt where Amt." & strpq & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  Amt.mastercode1=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and Amt.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by Amt.mastercode1)  as tAmt,"
                ElseIf ReportFilters(3) = "ONE" Then
                    ' The "ONE" variants add main.mastercode2 = the code of ReportFilters(4), so
                    ' only movements tagged with that single code are summed. Their tran1
                    ' exclusion lists more adjrectype and vchtype values than the "ALL" branch
                    ' above.
                    VQuery = VQuery & " (select sum(main.v145) from tran2 as main where main." & strpq & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  main.mastercode1=master1.code and main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and main.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    VQuery = VQuery & " group by main.mastercode1) as mainqty, "
                    VQuery = VQuery & " (select sum(alt.v146) from tran2 as alt where alt." & strpq & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  alt.mastercode1=master1.code and alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and alt.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by alt.mastercode1) as altqty, "
                    VQuery = VQuery & " (select sum(sub.v147) from tran2 as sub where sub." & strpq & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  sub.mastercode1=master1.code and sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and sub.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    VQuery = VQuery & " group by sub.mastercode1) as subqty, "
                    VQuery = VQuery & " (select sum(Amt.v151) from tran2 as Amt where Amt." & strpq & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  Amt.mastercode1=master1.code and Amt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and Amt.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by Amt.mastercode1) as tAmt, "
                End If
                ' Unit names are looked up through the codes that master1 stores in v1, v4 and v8.
                ' Only mainUnit is shown, in the Unit column of each item row.
                VQuery = VQuery & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                VQuery = VQuery & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                VQuery = VQuery & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                VQuery = VQuery & " from master1  "
                ' Only master1 rows of mastertype 6 with b18 = -1 whose parentgrp is in the
                ' selected group are listed, so items that sit in subgroups appear only inside
                ' their subgroup's arrow row. Unlike the merged query, this shape has no v45
                ' condition.
                VQuery = VQuery & " where mastertype=6 and b18=-1"
                VQuery = VQuery & " and parentgrp in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") "
                VQuery = VQuery & " order by name"
            Else
                ' The outer SELECT sums mainqty1, altqty1, subqty1 and tamt1 into mainqty, altqty,
                ' subqty and tamt. This gives the merged shape the same column names the loop
                ' reads from the tran2-only shape.
                VQuery = "select ItemName,code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp,mainunit,altunit,subunit,sum(mainqty1) as mainqty,sum(altqty1) as altqty, sum(subqty1) as subqty,sum(tamt1) as tamt from(select name as ItemName ,code,"
                If ReportFilters(3) = "ALL" Then
                    VQuery = VQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    VQuery = VQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    VQuery = VQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    VQuery = VQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf ReportFilters(3) = "ONE" Then
                    VQuery = VQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as MainOpeningStock ,"
                    VQuery = VQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as AltOpeningStock ,"
                    VQuery = VQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as SubOpeningStock ,"
                    VQuery = VQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as OpeningValue ,"
                End If
                VQuery = VQuery & " v25 as MRP ,  "
                VQuery = VQuery & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                If ReportFilters(3) = "ALL" Then
                    ' In the merged shape the tran2 sums are aliased with a 1 suffix, so the outer
                    ' query can total them together with the masterbundle half.
                    VQuery = VQuery & "(select sum(main.v145) from tran2 as main where main." & strpq & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  main.mastercode1=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and main.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by main.mastercode1)  as mainqty1, "
                    VQuery = VQuery & "(select sum(alt.v146) from tran2 as alt where alt." & strpq & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  alt.mastercode1=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & "  and alt.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by alt.mastercode1)  as altqty1, "
                    VQuery = VQuery & "(select sum(sub.v147) from tran2 as sub where sub." & strpq & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  sub.mastercode1=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and sub.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by sub.mastercode1)  as subqty1,"
                    VQuery = VQuery & "(select sum(Amt.v151) from tran2 as Amt where Amt." & strpq & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)) and  Amt.mastercode1=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   " & strtran & " and Amt.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "
                    VQuery = VQuery & " group by Amt.mastercode1)  as tAmt1,"
                ElseIf ReportFilters(3) = "ONE" Then
                    VQuery = VQuery & " (select sum(main.v145) from tran2 as main where main." & strpq & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2)) and  main.mastercode1=master1.code and main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   " & strtran & " and main.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    VQuery = VQuery & " group by main.mastercode1) as mainqty1, "
                    VQuery = VQuery & " (select sum(alt.v146) from tran2 as alt where alt." & strpq & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2)) and  alt.mastercode1=master1.code and alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and alt.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by alt.mastercode1) as altqty1, "
                    VQuery = VQuery & " (select sum(sub.v147) from tran2 as sub where sub." & strpq & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2)) and  sub.mastercode1=master1.code and sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and sub.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by sub.mastercode1) as subqty1, "
                    VQuery = VQuery & " (select sum(Amt.v151) from tran2 as Amt where Amt." & strpq & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2)) and  Amt.mastercode1=master1.code and Amt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and Amt.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by Amt.mastercode1) as tAmt1, "
                End If
                VQuery = VQuery & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                VQuery = VQuery & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                VQuery = VQuery & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                VQuery = VQuery & " from master1  "
                ' Both halves of the union add v45 <> 4 to the item filter. They must select the
                ' same items, because the outer GROUP BY merges the two rows of each item.
                VQuery = VQuery & " where mastertype=6 and b18=-1 and v45<>4 "
                VQuery = VQuery & " and parentgrp in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") "
                VQuery = VQuery & " "
                ' The second half repeats the item columns, including identical opening-stock
                ' subqueries, so the grouping columns match the first half row for row.
                VQuery = VQuery & " union all "
                VQuery = VQuery & "select name as ItemName ,code,"
                If ReportFilters(3) = "ALL" Then
                    VQuery = VQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    VQuery = VQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    VQuery = VQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    VQuery = VQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf ReportFilters(3) = "ONE" Then
                    VQuery = VQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as MainOpeningStock ,"
                    VQuery = VQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as AltOpeningStock ,"
                    VQuery = VQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as SubOpeningStock ,"
                    VQuery = VQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as OpeningValue ,"
                End If
                VQuery = VQuery & " v25 as MRP ,  "
                VQuery = VQuery & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                If ReportFilters(3) = "ALL" Then
                    ' masterbundle rows are matched to the item through griditemcode rather than
                    ' mastercode1. They count only when their vchcode also appears in tran2 with
                    ' rectype other than 16 and trantype 1. Their quantity and amount columns are
                    ' mainqty, altqty, subqty and GrdTag_GrdAmount.
                    VQuery = VQuery & "(select sum(main.mainqty) from masterbundle as main where main." & strpq & " and main.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  main." & strpq & " and main.griditemcode=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and main.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "
                    VQuery = VQuery & "group by main.griditemcode)  as mainqty1, "
                    VQuery = VQuery & "(select sum(alt.altqty) from masterbundle as alt where alt." & strpq & " and alt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  alt." & strpq & " and alt.griditemcode=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and alt.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "
                    VQuery = VQuery & " group by alt.griditemcode)  as altqty1, "
                    VQuery = VQuery & "(select sum(sub.subqty) from masterbundle as sub where sub." & strpq & " and sub.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  sub." & strpq & " and sub.griditemcode=master1.code  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & "and sub.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "
                    VQuery = VQuery & "group by sub.griditemcode)  as subqty1,"
                    VQuery = VQuery & "(select sum(Amt.GrdTag_GrdAmount) from masterbundle as Amt  where Amt." & strpq & " and Amt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  Amt." & strpq & " and Amt.griditemcode=master1.code and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   " & strtran & " and Amt.dated <=   " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "
                    VQuery = VQuery & " group by Amt.griditemcode)  as tAmt1,"
                ElseIf ReportFilters(3) = "ONE" Then
                    ' For "ONE", the masterbundle half filters on mccode, while the tran2 half
                    ' filters on mastercode2. Both are compared with the same code of
                    ' ReportFilters(4).
                    VQuery = VQuery & " (select sum(main.mainqty) from masterbundle as main where main." & strpq & " and main.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  main." & strpq & " and main.griditemcode=master1.code and main.mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   " & strtran & " and main.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by main.griditemcode) as mainqty1, "
                    VQuery = VQuery & " (select sum(alt.altqty) from masterbundle as alt where alt." & strpq & " and alt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  alt." & strpq & " and alt.griditemcode=master1.code and alt.mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and alt.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & "group by alt.griditemcode) as altqty1, "
                    VQuery = VQuery & " (select sum(sub.subqty) from masterbundle as sub where sub." & strpq & " and sub.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  sub." & strpq & " and sub.griditemcode=master1.code and sub.mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and sub.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & " group by sub.griditemcode) as subqty1, "
                    VQuery = VQuery & " (select sum(Amt.GrdTag_GrdAmount) from masterbundle as Amt  where Amt." & strpq & " and Amt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  Amt." & strpq & " and Amt.griditemcode=master1.code and Amt.mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & strtran & " and Amt.dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    VQuery = VQuery & "group by Amt.griditemcode) as tAmt1, "
                End If
                VQuery = VQuery & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                VQuery = VQuery & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                VQuery = VQuery & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                VQuery = VQuery & " from master1  "
                VQuery = VQuery & " where mastertype=6 and b18=-1 and v45<>4 "
                VQuery = VQuery & " and parentgrp in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") "
                ' GROUP BY treats NULLs as one group, so an item with no opening rows still
                ' collapses to one row, and SUM skips NULL halves. For example, tran2 quantity 12
                ' and masterbundle quantity 5 give mainqty 17. NULL and 5 give 5. Both NULL stay
                ' NULL, which the loop reads as 0.
                VQuery = VQuery & ")as v group by ItemName,code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp,mainunit,altunit,subunit"
            End If

            '''Mixtran Values
            Dim rs1 As Recordset
            rs1 = New Recordset
            ' Runs whichever of the two shapes was built. Each returned row is one item, read
            ' through the field names mainqty, MainOpeningStock, OpeningValue, tAmt, code,
            ' ItemName and mainUnit.
            rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(VQuery, 1)
            ReportRowCounter = 1

            While Not rs1.EOF
                ' Unlike the group loop, an abort here only leaves the item loop. Control still
                ' reaches ReportEnd after it.
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = (ReportRowCounter / rs1.RecordCount) * 100
                ReportRowCounter = ReportRowCounter + 1
                Dim unitRate As Double
                unitRate = 0
                Dim MainQty As Double
                ' Each of the four summed fields can be NULL when no row matched its subquery, so
                ' each one is read as 0 in that case before any arithmetic.
                If Not IsDBNull(rs1.Fields("mainqty").Value) Then
                    MainQty = rs1.Fields("mainqty").Value
                Else
                    MainQty = 0
                End If
                Dim OpmainQty As Double
                If Not IsDBNull(rs1.Fields("MainOpeningStock").Value) Then
                    OpmainQty = rs1.Fields("MainOpeningStock").Value
                Else
                    OpmainQty = 0
                End If
                Dim OpeningValue As Double
                If Not IsDBNull(rs1.Fields("OpeningValue").Value) Then
                    OpeningValue = rs1.Fields("OpeningValue").Value
                Else
                    OpeningValue = 0
                End If
                Dim tAmt As Double
                If Not IsDBNull(rs1.Fields("tAmt").Value) Then
                    tAmt = rs1.Fields("tAmt").Value
                Else
                    tAmt = 0
                End If
                ' Closing quantity is opening plus movements. The starting amount is movement
                ' value plus opening value. For example, opening 10 and movements 30 give startqty
                ' 40, and OpeningValue 1000 plus tAmt 2200 give startAmt 3200.
                Dim startqty As Double = OpmainQty + MainQty
                Dim startAmt As Double = tAmt + OpeningValue
                ' The average rate is 3200 / 40 = 80 in the example above, and its sign is
                ' dropped, so -80 becomes 80. A startqty of zero gives NaN or Infinity in Double
                ' arithmetic; the method 1 and 2 branches check for both before they use the rate.
                unitRate = startAmt / startqty
                If unitRate < 0 Then
                    unitRate = unitRate * -1
                End If
                ' When items have their own valuation methods, none of the branches below runs,
                ' and the amount stays at the summed startAmt computed above.
                If AppGlobals.InventorySettings.SeparateStkValuationMethodForItems = False Then
                    Dim [cStr] As String = ""

                    ' Method 1 takes the per-unit rate of the newest vchtype 2 row dated on or
                    ' before the as-on date and applies it to the whole closing quantity.
                    If vItemCostValue = 1 Then
                        If ReportFilters(2) = "N" Then
                            ' TOP 1 with ORDER BY dated DESC returns only the newest matching row.
                            ' For "ONE" it must also carry the mastercode2 of ReportFilters(4).
                            [cStr] = "select top 1 v145,v146,v147,v151 from tran2 where " & strpq & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & rs1.Fields("code").Value & " and vchtype=2  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & " order by dated desc "
                        Else
                            ' With masterbundle merged in, each half is its own TOP 1 derived
                            ' table. In a UNION the column names come from the first SELECT, so
                            ' the masterbundle row is also read through v145 and v151.
                            [cStr] = "select * from (select top 1 v145,v146,v147,v151 from tran2 where " & strpq & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & rs1.Fields("code").Value & " and vchtype=2  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & " order by dated desc ) as a "

                            [cStr] = [cStr] & " union all "
                            [cStr] = [cStr] & "  select * from (select top 1 mainqty,altqty,subqty,GrdTag_GrdAmount from masterbundle where " & strpq & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  griditemcode=" & rs1.Fields("code").Value & " and vchtype=2  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & " ) as b "
                        End If
                        Dim rsPurch As Recordset
                        rsPurch = New Recordset
                        rsPurch = AppGlobals.QueryExecutor.RunSqlQueryReturn([cStr], 1)
                        ' The rate is v151 divided by v145. For example, 500 / 10 gives 50. When
                        ' both halves return a row, the later row read overwrites the first. Rows
                        ' whose v145 is NULL leave the earlier rate unchanged.
                        If rsPurch.RecordCount > 0 Then
                            While Not rsPurch.EOF
                                If Not IsDBNull(rsPurch.Fields("v145").Value) Then
                                    unitRate = rsPurch.Fields("v151").Value / rsPurch.Fields("v145").Value
                                End If
                                rsPurch.MoveNext()
                            End While
                        End If

                        ' unitRate is not reset before the lookup. When no voucher is found, it
                        ' still holds the average rate from above, so the item is valued at that
                        ' average. OpeningValue is used when that rate is zero or not finite.
                        If unitRate <> 0 And Not Double.IsNaN(unitRate) And Not Double.IsInfinity(unitRate) Then
                            ' A usable rate is applied to the whole closing quantity, so rate 50
                            ' times startqty 40 gives startAmt 2000. Dividing again at 326 returns
                            ' the same 50, unless the OpeningValue fallback was taken.
                            startAmt = startqty * unitRate
                        Else
                            ' In the fallback, the amount becomes the opening value alone. For
                            ' example, OpeningValue 1000 with startqty 40 gives unit rate 25 at
                            ' the next step.
                            startAmt = OpeningValue
                        End If
                        unitRate = startAmt / startqty
                        If unitRate < 0 Then
                            unitRate = unitRate * -1
                        End If

                    ElseIf vItemCostValue = 5 Then
                        ' Method 5 multiplies the item's master1 v31 value by the closing
                        ' quantity. For example, v31 12.5 and quantity 40 give 500. If no master
                        ' row is returned, startAmt keeps its summed value.
                        [cStr] = "select v31 from master1 where code=" & rs1.Fields("code").Value & " "
                        Dim rsstk As Recordset
                        rsstk = New Recordset
                        rsstk = AppGlobals.QueryExecutor.RunSqlQueryReturn([cStr], 1)
                        If rsstk.RecordCount > 0 Then
                            While Not rsstk.EOF
                                startAmt = rsstk.Fields("v31").Value * startqty
                                rsstk.MoveNext()
                            End While
                        End If
                        unitRate = startAmt / startqty
                        If unitRate < 0 Then
                            unitRate = unitRate * -1
                        End If
                    ElseIf vItemCostValue = 2 Then
                        ' Method 2 mirrors method 1 but takes the newest vchtype 9 row instead of
                        ' vchtype 2. It uses the same TOP 1 by date, the same union with
                        ' masterbundle, and the same fallback to OpeningValue.
                        If ReportFilters(2) = "N" Then
                            [cStr] = "select top 1 v145,v146,v147,v151 from tran2 where " & strpq & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & rs1.Fields("code").Value & " and vchtype=9 and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "

                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & " order by dated desc "
                        Else
                            [cStr] = "select * from (select top 1 v145,v146,v147,v151 from tran2 where " & strpq & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & rs1.Fields("code").Value & " and vchtype=9 and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & "  "

                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & " order by dated desc ) as a "

                            [cStr] = [cStr] & " union all "
                            [cStr] = [cStr] & "  select * from (select top 1 mainqty,altqty,subqty,GrdTag_GrdAmount from masterbundle where " & strpq & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  griditemcode=" & rs1.Fields("code").Value & " and vchtype=9  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & " ) as b "
                        End If
                        Dim rsPurch As Recordset
                        rsPurch = New Recordset
                        rsPurch = AppGlobals.QueryExecutor.RunSqlQueryReturn([cStr], 1)
                        If rsPurch.RecordCount > 0 Then
                            While Not rsPurch.EOF
                                If Not IsDBNull(rsPurch.Fields("v145").Value) Then
                                    ' v145 is negated before dividing, so a row with v145 = -10
                                    ' and v151 = 500 gives a rate of 500 / 10 = 50 rather than
                                    ' -50.
                                    unitRate = rsPurch.Fields("v151").Value / (rsPurch.Fields("v145").Value * -1)
                                End If
                                rsPurch.MoveNext()
                            End While
                        End If

                        If unitRate <> 0 And Not Double.IsNaN(unitRate) And Not Double.IsInfinity(unitRate) Then
                            startAmt = startqty * unitRate
                        Else
                            startAmt = OpeningValue
                        End If
                        unitRate = startAmt / startqty
                        If unitRate < 0 Then
                            unitRate = unitRate * -1
                        End If
                    ElseIf vItemCostValue = 0 Then
                        If ReportFilters(2) = "N" Then
                            ' Method 0 lists the opening rows, tagged with vchcode 0, together
                            ' with every vchtype 2 row up to the as-on date, sorted by vchcode
                            ' descending. Positive voucher codes therefore come newest first, and
                            ' opening rows come last. Union columns are read as v1 for quantity
                            ' and v4 for value.
                            [cStr] = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & rs1.Fields("code").Value & ""
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & "   union all"
                            [cStr] = [cStr] & " select  v145,v151,vchcode from tran2 where " & strpq & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & rs1.Fields("code").Value & " and vchtype=2  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & ""
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & "   ) as v order by vchcode desc"
                        Else
                            [cStr] = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & rs1.Fields("code").Value & ""
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & "   union all"
                            [cStr] = [cStr] & " select  v145,v151,vchcode from tran2 where " & strpq & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & rs1.Fields("code").Value & " and vchtype=2 and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & ""
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & " union all "
                            [cStr] = [cStr] & "  select mainqty,GrdTag_GrdAmount,vchcode from masterbundle where " & strpq & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  griditemcode=" & rs1.Fields("code").Value & " and vchtype=2 and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                            [cStr] = [cStr] & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                            If ReportFilters(3) = "ONE" Then
                                [cStr] = [cStr] & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters(3) = "ALL" Then
                                [cStr] = [cStr] & " "
                            End If
                            [cStr] = [cStr] & " ) as v order by vchcode desc"
                        End If

                        Dim rsPurch As Recordset = New Recordset
                        rsPurch = AppGlobals.QueryExecutor.RunSqlQueryReturn([cStr], 1)

                        ' tStk collects value, and compStk is the closing quantity still left to
                        ' cover, starting at startqty. Rows are used from the newest backward
                        ' until the closing quantity is fully covered.
                        Dim tStk As Double
                        tStk = 0
                        Dim compStk As Double
                        compStk = startqty
                        If rsPurch.RecordCount > 0 Then
                            While Not rsPurch.EOF
                                ' For example, with startqty 40 and rows (25 units, 2500) then
                                ' (30, 2400): the first row leaves 15 and takes 2500. The second
                                ' cannot be used whole, so 2400 / 30 * 15 = 1200 is added, which
                                ' gives 3700 and a rate of 92.5.
                                If (compStk - rsPurch.Fields("v1").Value) > 0 Then
                                    compStk = compStk - rsPurch.Fields("v1").Value
                                    tStk = tStk + rsPurch.Fields("v4").Value
                                Else
                                    ' The partial row is valued at its own unit rate times the
                                    ' quantity still uncovered. When startqty is zero or negative,
                                    ' the first row lands here at once. For example, -10 against
                                    ' (5, 500) gives -1000, whose rate becomes 100 after the sign
                                    ' is dropped.
                                    tStk = tStk + ((rsPurch.Fields("v4").Value / rsPurch.Fields("v1").Value) * compStk)
                                    compStk = 0
                                    Exit While
                                End If
                                rsPurch.MoveNext()
                            End While
                        End If
                        ' If the rows run out before compStk reaches zero, only the covered part
                        ' is valued, and with no rows at all the amount becomes 0.
                        startAmt = CDbl(tStk)
                        unitRate = startAmt / startqty
                        If unitRate < 0 Then
                            unitRate = unitRate * -1
                        End If

                    ElseIf vItemCostValue = 3 Then
                        '''' For Item Costing Method is "Item Costing Method"
                        [cStr] = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                        ' With "ONE", only the single code of ReportFilters(4) is costed. With
                        ' "ALL", each master1 row of mastertype 11 whose b1 is -1 is costed in
                        ' turn.
                        If ReportFilters(3) = "ONE" Then
                            [cStr] = [cStr] & " and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                        ElseIf ReportFilters(3) = "ALL" Then
                            [cStr] = [cStr] & " "
                        End If
                        Dim rsmc As Recordset
                        rsmc = New Recordset
                        rsmc = AppGlobals.QueryExecutor.RunSqlQueryReturn([cStr], 1)
                        Dim ItemLoc As Double = 0
                        Dim ItemTRate As Double = 0
                        Dim ItemStk As Double = 0
                        Dim prevItemCode As Long = -1
                        ' When no costing code is returned, startAmt keeps the summed value from
                        ' before the branch, and the rate is taken from that value.
                        If rsmc.RecordCount > 0 Then
                            While Not rsmc.EOF
                                Dim cStr1 As String
                                If ReportFilters(2) = "N" Then
                                    cStr1 = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated from masteropnitem where mastercode2 = " & rsmc.Fields("code").Value & " and mastercode1=" & rs1.Fields("code").Value & " "
                                    cStr1 = cStr1 & " union all "
                                    cStr1 = cStr1 & "  select  v145,v151,vchcode,vchtype,dated from tran2 where type<>4 and mastercode2 = " & rsmc.Fields("code").Value & " and " & strpq & " and mastercode1=" & rs1.Fields("code").Value & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   "
                                    cStr1 = cStr1 & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                                    cStr1 = cStr1 & "  order by dated,vchtype,vchcode  "
                                Else
                                    cStr1 = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated from masteropnitem where mastercode2 = " & rsmc.Fields("code").Value & " and mastercode1=" & rs1.Fields("code").Value & " "

                                    cStr1 = cStr1 & " union all "
                                    cStr1 = cStr1 & "  select  v145,v151,vchcode,vchtype,dated from tran2 where type<>4 and mastercode2 = " & rsmc.Fields("code").Value & " and " & strpq & " and mastercode1=" & rs1.Fields("code").Value & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   "
                                    cStr1 = cStr1 & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                                    cStr1 = cStr1 & "  "
                                    cStr1 = cStr1 & " union all "
                                    cStr1 = cStr1 & "  select mainqty,GrdTag_GrdAmount,vchcode,vchtype,dated from masterbundle where mccode = " & rsmc.Fields("code").Value & " and " & strpq & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and griditemcode=" & rs1.Fields("code").Value & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   "
                                    cStr1 = cStr1 & " and dated <= " & gRepDateFormat(CDate(ReportFilters(0)), 0, False) & " "
                                End If
                                Dim rsipc As Recordset
                                rsipc = New Recordset
                                rsipc = AppGlobals.QueryExecutor.RunSqlQueryReturn(cStr1, 1)
                                ItemTRate = 0
                                ItemStk = 0
                                While Not rsipc.EOF
                                    If rsipc.Fields("v1").Value < 0 Then
                                        If rsipc.Fields("vchtype").Value = 9 Or rsipc.Fields("vchtype").Value = 10 Or rsipc.Fields("vchtype").Value = 11 Or rsipc.Fields("vchtype").Value = 5 Then
                                            ItemStk = ItemTRate + rsipc.Fields("v1").Value
                                            ItemTRate = ItemTRate + rsipc.Fields("v1").Value
                                        Else
                                            ItemTRate = ItemTRate + rsipc.Fields("v1").Value
                                        End If
                                    Else
                                        If rsipc.Fields("vchtype").Value = 9 Or rsipc.Fields("vchtype").Value = 10 Or rsipc.Fields("vchtype").Value = 11 Then
                                            ItemStk = ItemTRate + rsipc.Fields("v1").Value
                                            ItemTRate = ItemTRate + rsipc.Fields("v1").Value
                                        Else
                                            ItemTRate = ItemTRate + rsipc.Fields("v1").Value
                                            ItemLoc = ItemLoc + rsipc.Fields("v4").Value
                                        End If

                                    End If
                                    rsipc.MoveNext()
                                End While

                                ' The as-on date is passed on as a String: it is converted from
                                ' the local form when the company uses local dates, and otherwise
                                ' the CDate result is implicitly turned into text.
                                Dim tempLocrate As String
                                If AppGlobals.Comp_CompanyDateType = LocalDateType Then
                                    tempLocrate = FromLocalDateString(CStr(ReportFilters(0)))
                                Else
                                    tempLocrate = CDate(ReportFilters(0))
                                End If
                                ' ItemCostingValue is evaluated for this item, this costing code
                                ' and the as-on date. Its result replaces whatever ItemLoc held
                                ' before.
                                ItemLoc = AppGlobals.MasterData.ItemCostingValue(rs1.Fields("code").Value, rsmc.Fields("code").Value, tempLocrate)
                                ' The values are summed over the costing codes. For example,
                                ' results of 300 and 200 give ItemCostRate 300, then 500, so
                                ' startAmt becomes 500. Since prevItemCode is reset for every
                                ' item, each item's first code starts a fresh sum.
                                If prevItemCode <> rs1.Fields("code").Value Then
                                    ItemCostRate = ItemLoc
                                Else
                                    ItemCostRate = ItemCostRate + ItemLoc
                                End If
                                startAmt = ItemCostRate
                                prevItemCode = rs1.Fields("code").Value
                                rsmc.MoveNext()
                            End While
                        End If
                        ' The rate is the total cost divided by the closing quantity, with the
                        ' sign dropped. For example, 500 over 40 gives 12.5.
                        unitRate = startAmt / startqty
                        If unitRate < 0 Then
                            unitRate = unitRate * -1
                        End If
                    End If
                End If
                ' With "N", items whose closing quantity is exactly zero are left out. Otherwise
                ' every item returned by the query gets a row.
                If ReportFilters(5) = "N" Then
                    If startqty <> 0 Then
                        MasterValues(0) = rs1.Fields("ItemName").Value
                        MasterValues(1) = "Item"
                        MasterValues(2) = FormatValue(startqty, 2)
                        ' The footer totals are kept as formatted strings and parsed back with
                        ' CDbl on each item. A blank slot is seeded with "0" first. Only item rows
                        ' add to them, so the subgroup arrow rows are not included in the footer
                        ' totals.
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = "0"
                        Throw_Total_Footer(2) = FormatValue(CDbl(Throw_Total_Footer(2)) + CDbl(startqty), 2)
                        ' Only the main unit name is shown, and the quantity in slot 2 is the main
                        ' quantity. The alternate and sub quantities are selected by the query but
                        ' are not displayed in this report.
                        MasterValues(3) = rs1.Fields("mainUnit").Value
                        MasterValues(4) = FormatValue(startAmt, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = "0"
                        Throw_Total_Footer(4) = FormatValue(CDbl(Throw_Total_Footer(4)) + CDbl(startAmt), 2)
                        oItm = New ListViewItem(MasterValues)
                        ' The item Tag starts with the key StockLedgerItemWise, then the item
                        ' name, "ALL" or "ONE", an empty field, and either an empty field or
                        ' ReportFilters(4). After those come the books-from value, the as-on date,
                        ' "Name" and fixed Y/N flags, with ReportFilters(6) at index 11 and
                        ' ReportFilters(2) at index 13, counting the key as 0.
                        If ReportFilters(3) = "ALL" Then
                            oItm.Tag = "StockLedgerItemWise;" & rs1.Fields("ItemName").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(0) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(6) & ";" & "N" & ";" & ReportFilters(2) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        Else
                            oItm.Tag = "StockLedgerItemWise;" & rs1.Fields("ItemName").Value & ";" & "ONE" & ";" & "" & ";" & ReportFilters(4) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(0) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(6) & ";" & "N" & ";" & ReportFilters(2) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        End If
                        MastList.Items.Add(oItm)
                    End If
                Else
                    ' When zero rows are not hidden, every item is listed and added to the footer
                    ' totals. The row and Tag are built the same way as in the filtered branch
                    ' above.
                    MasterValues(0) = rs1.Fields("ItemName").Value
                    MasterValues(1) = "Item"
                    MasterValues(2) = FormatValue(startqty, 2)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = "0"
                    Throw_Total_Footer(2) = FormatValue(CDbl(Throw_Total_Footer(2)) + CDbl(startqty), 2)
                    MasterValues(3) = rs1.Fields("mainUnit").Value
                    MasterValues(4) = FormatValue(startAmt, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = "0"
                    Throw_Total_Footer(4) = FormatValue(CDbl(Throw_Total_Footer(4)) + CDbl(startAmt), 2)
                    oItm = New ListViewItem(MasterValues)
                    If ReportFilters(3) = "ALL" Then
                        oItm.Tag = "StockLedgerItemWise;" & rs1.Fields("ItemName").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(0) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(6) & ";" & "N" & ";" & ReportFilters(2) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    Else
                        oItm.Tag = "StockLedgerItemWise;" & rs1.Fields("ItemName").Value & ";" & "ONE" & ";" & "" & ";" & ReportFilters(4) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(0) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(6) & ";" & "N" & ";" & ReportFilters(2) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    End If
                    MastList.Items.Add(oItm)
                End If

                rs1.MoveNext()
            End While

        End If
' Reached on normal completion, on an abort in the group loop and from the stop path. It leaves
' reportAbort True and hides the progress bar, so the caller must clear the flag before the next
' build.
ReportEnd:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
