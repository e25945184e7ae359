' Builds a horizontal monthly stock summary. Each item gets an opening quantity, quantity in and
' out for every month number in the chosen range, and a closing figure, with separate rows for the
' main, alternate and sub units and an optional amount row. One SQL statement is assembled from
' UNION ALL blocks, one per unit kind, whose monthly figures come from correlated subqueries
' aliased qtyin{month} and qtyout{month}. The statement runs once and its rows are walked in item
' order. Each cell is added into Throw_Total_Footer at its column index, while
' AppGlobals.reportAbort and ReportReload control stopping and reloading.
Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is read by position. 0 is the item scope (ONE, GROUP, ALL, SELECTED or
    ''' CATEGORY), with 1 the group name and 2 the item or category name. 3 is the MC scope (ONE,
    ''' GROUP, ALL or SELECTED), with 4 the MC group and 5 the MC name. 6 and 7 are the from and to
    ''' filters, and 8 is the master1 column used as item name. 9 picks All, Main, Alternate or Sub,
    ''' and 10 set to Y adds amount rows. Any other scope value adds neither a SQL filter nor header
    ''' text.
    ''' </summary>
    Sub loadMonthlySummaryHorizontal(ByRef LableHading As System.Windows.Forms.Label, _
                             ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                             ByRef MastList As System.Windows.Forms.ListView, _
                             ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                             ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                             ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                             ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                             ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                             ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                             ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                             ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                             ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                             ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, _
                             ByRef ReportReload As Boolean)
        ' The shared master service is used for the category name-to-code lookup and for turning
        ' each row's item code into a name for its Tag. udtCompany supplies the company currency
        ' decimal places.
        Dim MasterCode2Name As MasterService = AppGlobals.MasterData
        Dim udtCompany As ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        Dim rowentertitle As Long


        Dim SQLQuery As String
        Dim tempFromDate, tempToDate As String
        Dim dsList As ADODB.Recordset
        Dim resultArray() As String
        Dim lvi As ListViewItem
        Dim parentGroup As Long
        Dim qry As String
        Dim stockvaluemethod, i As Integer
        Dim stockblockstatusstr As String

        ' When the Refresh box is ticked and a load has already run, the call only raises the stop
        ' flags and jumps to the shared exit. BeginUpdate is never reached on this path, so no
        ' EndUpdate is owed.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo ExitReport
        End If

        ' After this, a call with the Refresh box ticked takes the stop path above. With the box
        ' clear, every call reloads.
        ReportReload = True


        LableHading.Text = "Monthly Summary Horizontal"

        Dim tmpstring As String = ""

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Gets every header and footer label and the totals array before any header text is
        ' written. The second call further down also comes before the header labels are filled, so
        ' the text set in this method is the last value written.
        StockValuationReport.ReportMatterClear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Dim datecol(12), tmpmonth(12)
        Dim i1 As Integer
        Dim FromDate As Date
        FromDate = (AppGlobals.Comp_BooksFrom)
        For i1 = 0 To 11
            datecol(i1) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i1, FromDate))), 1, 3)
            tmpmonth(i1) = Month(DateAdd(DateInterval.Month, i1, FromDate))
        Next
        Dim dtfilters As String = ""
        dtfilters = get_date(ReportFilters(6), ReportFilters(7))
        tempFromDate = "dated >= #" & FilterFromDateGet(ReportFilters(6)) & "#"
        tempToDate = "dated < #" & FilterToDateGet(ReportFilters(7)) & "#"
        dsList = New ADODB.Recordset

        Dim looper As Integer = 0

        ' The four fixed columns keep list column k aligned with resultArray(k) and
        ' Throw_Total_Footer(k): name 0, type 1, unit 2, opening 3, then month pairs from index 4.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add(" Op. Qty.", 100, HorizontalAlignment.Right)

        ' Adds two columns per month number, from the start filter's month to the end filter's
        ' month. April to June (4 to 6) gives In/Out pairs at 4-5, 6-7 and 8-9, with the closing
        ' column at 10. The loop counts upward, so a start month numbered higher than the end
        ' month adds no month columns. The same bounds drive the SQL aliases and the row loop, so
        ' all three must change together.
        For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
            MastList.Columns.Add(get_month(i, 0) + " Qty. In", 100, HorizontalAlignment.Right)
            MastList.Columns.Add(get_month(i, 0) + " Qty. Out", 100, HorizontalAlignment.Right)
        Next
        MastList.Columns.Add("Closing Qty", 100, HorizontalAlignment.Right)
        ' Both helpers run after the last column is added, so they see the complete column set.
        typeHeadingUpdate(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call modListViewColumnSorter("MonthlySummaryHorizontal", MastList)


        ' One buffer is reused for every row. 101 slots cover the four fixed cells, up to 24 month
        ' cells and the closing cell of a full twelve-month range.
        ReDim resultArray(100)
        lvi = New ListViewItem

        StockValuationReport.ReportMatterClear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Every path past this point ends the update: the abort branch in the row loop calls
        ' EndUpdate before jumping to the exit, and the normal path calls it after the loop.
        MastList.BeginUpdate()

        Dim dss As ADODB.Recordset
        qry = "Select v10 from config where mastercode=1"
        dss = New ADODB.Recordset
        dss = QueryExecutor.RunSqlQueryReturn(qry, 1)
        If dss.RecordCount > 0 Then
            parentGroup = dss("v10").Value
        End If

        stockvaluemethod = 0
        ' The valuation method is only passed through to Bal_ItemQtyFD when an amount row's
        ' closing figure is computed.
        stockvaluemethod = InventorySettings.StkValueMethod

        ' The two exclusion lists differ only in vchtype 39, which is also excluded when the job
        ' work transfer quantity setting is off. The string starts with a column name, so it can
        ' be used bare in the outer WHERE and prefixed with "t." inside the correlated subqueries.
        ' Any new form must keep that shape.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            stockblockstatusstr = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            stockblockstatusstr = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        ' The header shows the item scope with the name or group taken from the matching filter
        ' slot.
        If ReportFilters(0) = "ONE" Then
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

        ' The MC scope is described the same way, using slots 4 and 5.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected"
        End If

        Dim maincolgrp As String = "N"
        Dim alcolgrp As String = "N"
        Dim subcolgrp As String = "N"

        ' These three flags are only written into each row's Tag. All sets all three to Y, and
        ' every other view sets only the main flag, Alternate and Sub included.
        If ReportFilters(9) = "All" Then
            maincolgrp = "Y"
            alcolgrp = "Y"
            subcolgrp = "Y"
        Else
            maincolgrp = "Y"
        End If

        i = get_month(ReportFilters(6))
        ' The date header shows the two filters exactly as received, with no date formatting.
        Lbl_Header5.Text = "From : " & ReportFilters(6) & " To : " & ReportFilters(7)

        '(main                    main
        If ReportFilters(9) = "All" Then
            ' In the All view the statement has three blocks, or four with the amount option,
            ' joined by UNION ALL. Each block is wrapped as "select * from (...) as v" and tags
            ' its rows with a constant a: '1' main, '2' alternate, '3' sub, '4' amount. The row
            ' loop uses that tag for the type label and to choose the closing formula. Every block
            ' must return the same columns in the same order for the union to run.
            SQLQuery = " Select * from ( select month(dated) as mon,mastercode1,'1' as a,"
            ' The opening quantity of the main block is the sum of v2 over master1 rows matching
            ' the item with mastertype 6 and b18 = -1. Items outside that set get NULL, which the
            ' row loop shows as zero.
            SQLQuery = SQLQuery + "(select sum(v2) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
            ' The unit name is looked up from the line's v4 code, and v4 is also grouped on, so
            ' each output row has a single unit.
            SQLQuery = SQLQuery + " , (select name from master1 where code=tran2.v4) as unit "

            ' Adds one pair of correlated columns per month number, aliased qtyin{n} and
            ' qtyout{n}. April to June yields qtyin4, qtyout4, qtyin5, qtyout5, qtyin6, qtyout6,
            ' which the row loop reads back by the same names.
            For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                ' Each figure sums v145 over all tran2 lines t of the same item that pass the same
                ' exclusions as the outer query, that are dated on or after the value
                ' FilterStringGet builds from get_month(i, 0), and whose month number is i. Only
                ' positive v145 lines count as in. In the vchcode exclusion, AND binds tighter
                ' than OR, so a tran1 voucher is excluded when it has both the adjrectype and the
                ' vchtype pair, or when its series code is in the fixed list.
                SQLQuery = SQLQuery & ",(select sum(v145) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                ' The out column takes the negative v145 lines and multiplies the sum by -1, so
                ' lines of -3 and -2 give 5. The closing figure later subtracts this positive
                ' value.
                SQLQuery = SQLQuery & ",(select sum(v145)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
            Next
            ' ReportFilters(8) is inserted as a master1 column name. Its value, aliased itemname,
            ' is both shown in column 0 and used for ordering.
            SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

            SQLQuery = SQLQuery + " from tran2"
            ' The outer rows are tran2 lines dated on or after the start filter whose month number
            ' equals the end month's, so an item is listed only if it has qualifying lines in that
            ' month. The monthly cells come from the subqueries above, not from these rows.
            SQLQuery = SQLQuery & " where " & stockblockstatusstr & "  and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "
            ' ONE matches the given text against either name or alias. Each single quote is
            ' doubled inside the literal, so Baker's is sent as Baker''s.
            If ReportFilters(0) = "ONE" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The group helper's text is placed directly before -1 inside the IN list, so it
                ' must be empty or end with a comma. An empty result gives "in (-1)", and "5,8,"
                ' gives "in (5,8,-1)".
                SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' SELECTED inserts the comma-separated codes held in AppGlobals.TempSelectedItem,
                ' which must contain at least one code for the IN list to parse.
                SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' CATEGORY turns the category name into a code through MasterName2Code and keeps
                ' items listed under that code in mastercategory.
                SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
            End If

            ' The MC scope applies the same four patterns to mastercode2, using master type 11,
            ' getmclist for groups and AppGlobals.TempSelectedMC for a selection.
            If ReportFilters(3) = "ONE" Then
                SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
            ElseIf ReportFilters(3) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
            End If



            ' Grouping on month, item and v4 gives one row per item and unit code, since the month
            ' is fixed by the WHERE. An item whose lines carry two unit codes yields two rows, and
            ' the second shows no name because the row loop sees the same mastercode1 again.
            SQLQuery = SQLQuery + " group by month(dated) ,mastercode1 ,v4 "
            SQLQuery = SQLQuery + " ) as v "
            ' UNION ALL keeps every row, so each block's rows for one item all reach the list.
            SQLQuery = SQLQuery + " union all "
            '((alternate
            SQLQuery = SQLQuery + "select * from ( select month(dated) as mon ,mastercode1,'2' as a,"
            ' The alternate block has the same shape as the main one, but takes its opening from
            ' master1 v7 and its unit name from the line's v7.
            SQLQuery = SQLQuery + "(select sum(v7) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
            SQLQuery = SQLQuery + " , (select name from master1 where code=tran2.v7) as unit "

            For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                ' The sums use v146, but the in/out split still tests v145, so a line is counted
                ' as in or out by the sign of its main quantity.
                SQLQuery = SQLQuery & ",(select sum(v146) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                SQLQuery = SQLQuery & ",(select sum(v146)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
            Next
            SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

            SQLQuery = SQLQuery + " from tran2"
            ' This WHERE matches the main block's, with the same item and MC filters appended,
            ' split across two statements.
            SQLQuery = SQLQuery + " where " & stockblockstatusstr & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
            SQLQuery = SQLQuery & "  and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "

            If ReportFilters(0) = "ONE" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
            End If

            If ReportFilters(3) = "ONE" Then
                SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
            ElseIf ReportFilters(3) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
            End If

            ' This block groups on v7 because its unit name is looked up from v7.
            SQLQuery = SQLQuery + " group by month(dated) ,mastercode1 ,v7 "
            SQLQuery = SQLQuery + " ) as v "
            SQLQuery = SQLQuery + " union all "

            'sub
            SQLQuery = SQLQuery + "select * from ( select month(dated) as mon,mastercode1,'3' as a,"
            ' The sub block takes its opening from master1 v11 and its unit from the line's v10.
            SQLQuery = SQLQuery + "(select sum(v11) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
            SQLQuery = SQLQuery + " , (select name from master1 where code=tran2.v10) as unit "

            For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                ' The monthly figures sum v147, again split by the sign of v145.
                SQLQuery = SQLQuery & ",(select sum(v147) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                SQLQuery = SQLQuery & ",(select sum(v147)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
            Next
            SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

            SQLQuery = SQLQuery + " from tran2"
            SQLQuery = SQLQuery & " where " & stockblockstatusstr & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "
            If ReportFilters(0) = "ONE" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
            End If

            If ReportFilters(3) = "ONE" Then
                SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
            ElseIf ReportFilters(3) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
            End If

            ' This block groups on v10 to match its unit lookup.
            SQLQuery = SQLQuery + " group by month(dated) ,mastercode1 ,v10 "
            SQLQuery = SQLQuery + " ) as v "

            ' A Y in ReportFilters(10) appends a fourth block, tagged '4', for amounts.
            If ReportFilters(10) = "Y" Then

                SQLQuery = SQLQuery + " union all "

                SQLQuery = SQLQuery + "select * from ( select month(dated) as mon,mastercode1,'4' as a,"
                ' Opening comes from master1 v3, and the monthly figures below sum v151, split by
                ' the sign of v145.
                SQLQuery = SQLQuery + "(select sum(v3) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
                ' The unit column is the literal '0' because this block groups without a unit
                ' code. The row loop prints a unit of '0' as an empty cell.
                SQLQuery = SQLQuery + " , '0' as unit "

                For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                    SQLQuery = SQLQuery & ",(select sum(v151) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                    SQLQuery = SQLQuery & ",(select sum(v151)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
                Next
                SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

                SQLQuery = SQLQuery + " from tran2"
                SQLQuery = SQLQuery + " where " & stockblockstatusstr & "  and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
                SQLQuery = SQLQuery & " and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "

                If ReportFilters(0) = "ONE" Then
                    SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
                ElseIf ReportFilters(0) = "ALL" Then
                    SQLQuery = SQLQuery + ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
                End If

                If ReportFilters(3) = "ONE" Then
                    SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
                ElseIf ReportFilters(3) = "GROUP" Then
                    SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
                ElseIf ReportFilters(3) = "ALL" Then
                    SQLQuery = SQLQuery + ""
                ElseIf ReportFilters(3) = "SELECTED" Then
                    SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
                End If

                ' With no unit code in the group, this block gives one row per item, since the
                ' month is fixed by the WHERE.
                SQLQuery = SQLQuery + " group by month(dated) ,mastercode1 "
                ' This ORDER BY comes after the last block and sorts the whole union by item name
                ' and then by a. An item's main, alternate, sub and amount rows therefore come
                ' together in that order, and the row loop relies on this to print the name once.
                SQLQuery = SQLQuery + " ) as v order by itemname,a"

            Else
                ' Without the amount block, the same ordering is appended straight after the sub
                ' block.
                SQLQuery = SQLQuery + " order by itemname,a"
            End If
        ElseIf ReportFilters(9) = "Main" Then

            ' The Main view has one block tagged '1' for the main unit, plus, with the amount
            ' option, a block tagged '2', which the row loop labels Amount in this view.
            SQLQuery = "select * from ( select month(dated) as mon,mastercode1,'1' as a,"
            SQLQuery = SQLQuery + "(select sum(v2) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
            SQLQuery = SQLQuery + " , (select name from master1 where code=tran2.v4) as unit "

            For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))

                SQLQuery = SQLQuery & ",(select sum(v145) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                SQLQuery = SQLQuery & ",(select sum(v145)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""

            Next
            SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

            SQLQuery = SQLQuery + " from tran2"
            SQLQuery = SQLQuery & " where " & stockblockstatusstr & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "


            If ReportFilters(0) = "ONE" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
            End If

            If ReportFilters(3) = "ONE" Then
                SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
            ElseIf ReportFilters(3) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
            End If


            SQLQuery = SQLQuery + " group by month(dated) ,mastercode1 ,v4 "
            SQLQuery = SQLQuery + " ) as v "

            ' The amount block is added only for ReportFilters(10) = Y. Without it, this statement
            ' ends with no ORDER BY.
            If ReportFilters(10) = "Y" Then
                SQLQuery = SQLQuery + " union all "

                ' This block uses the same v3 opening and v151 sums as the amount block of the All
                ' view, but its tag is '2'.
                SQLQuery = SQLQuery + "select * from ( select  month(dated) as mon,mastercode1,'2' as a,"
                SQLQuery = SQLQuery + "(select sum(v3) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
                SQLQuery = SQLQuery + " , '0' as unit "

                For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                    SQLQuery = SQLQuery & ",(select sum(v151) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                    SQLQuery = SQLQuery & ",(select sum(v151)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
                Next
                SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

                SQLQuery = SQLQuery + " from tran2"
                SQLQuery = SQLQuery & " where " & stockblockstatusstr & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "
                If ReportFilters(0) = "ONE" Then
                    SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
                ElseIf ReportFilters(0) = "ALL" Then
                    SQLQuery = SQLQuery + ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
                End If

                If ReportFilters(3) = "ONE" Then
                    SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
                ElseIf ReportFilters(3) = "GROUP" Then
                    SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
                ElseIf ReportFilters(3) = "ALL" Then
                    SQLQuery = SQLQuery + ""
                ElseIf ReportFilters(3) = "SELECTED" Then
                    SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
                End If

                ' Grouping on v4 splits the amount rows by unit code, even though the unit column
                ' is the literal '0'.
                SQLQuery = SQLQuery + " group by  month(dated) ,mastercode1 ,v4 "
                ' With only tags '1' and '2', ordering by item name alone keeps an item's rows
                ' adjacent, but does not fix which of its rows comes first.
                SQLQuery = SQLQuery + " ) as v order by itemname"
            End If
        ElseIf ReportFilters(9) = "Alternate" Then

            ' The Alternate view mirrors the Main view with the alternate columns: master1 v7 for
            ' opening, the line's v7 for unit, and v146 summed by the sign of v145.
            SQLQuery = "select * from ( select  month(dated) as mon,mastercode1,'1' as a,"
            SQLQuery = SQLQuery + "(select sum(v7) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
            SQLQuery = SQLQuery + " , (select name from master1 where code=tran2.v7) as unit "

            For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                SQLQuery = SQLQuery & ",(select sum(v146) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                SQLQuery = SQLQuery & ",(select sum(v146)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
            Next
            SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

            SQLQuery = SQLQuery + " from tran2"
            SQLQuery = SQLQuery & " where " & stockblockstatusstr & "  and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "
            If ReportFilters(0) = "ONE" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
            End If

            If ReportFilters(3) = "ONE" Then
                SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
            ElseIf ReportFilters(3) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
            End If

            SQLQuery = SQLQuery + " group by  month(dated) ,mastercode1 ,v7 "
            SQLQuery = SQLQuery + " ) as v"


            If ReportFilters(10) = "Y" Then

                SQLQuery = SQLQuery + " union all "

                ' The optional amount block here is the same as in the Main view: tag '2', v3
                ' opening, v151 sums.
                SQLQuery = SQLQuery + "select * from ( select  month(dated) as mon,mastercode1,'2' as a,"
                SQLQuery = SQLQuery + "(select sum(v3) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
                SQLQuery = SQLQuery + " , '0' as unit "

                For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                    SQLQuery = SQLQuery & ",(select sum(v151) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                    SQLQuery = SQLQuery & ",(select sum(v151)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
                Next
                SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

                SQLQuery = SQLQuery + " from tran2"
                SQLQuery = SQLQuery + " where " & stockblockstatusstr & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
                SQLQuery = SQLQuery & " and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "

                If ReportFilters(0) = "ONE" Then
                    SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
                ElseIf ReportFilters(0) = "ALL" Then
                    SQLQuery = SQLQuery + ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
                End If

                If ReportFilters(3) = "ONE" Then
                    SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
                ElseIf ReportFilters(3) = "GROUP" Then
                    SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
                ElseIf ReportFilters(3) = "ALL" Then
                    SQLQuery = SQLQuery + ""
                ElseIf ReportFilters(3) = "SELECTED" Then
                    SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
                End If

                ' The amount block groups on v4 here, unlike the unit block above, which groups on
                ' v7.
                SQLQuery = SQLQuery + " group by  month(dated) ,mastercode1 ,v4 "
                SQLQuery = SQLQuery + " ) as v order by itemname"

            End If
        ElseIf ReportFilters(9) = "Sub" Then
            ' The Sub view mirrors the Main view with master1 v11 for opening, the line's v10 for
            ' unit, and v147 sums.
            SQLQuery = "select * from ( select  month(dated) as mon,mastercode1,'1' as a,"
            SQLQuery = SQLQuery + "(select sum(v11) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
            SQLQuery = SQLQuery + " , (select name from master1 where code=tran2.v10) as unit "

            For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                SQLQuery = SQLQuery & ",(select sum(v147) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                SQLQuery = SQLQuery & ",(select sum(v147)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
            Next
            SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

            SQLQuery = SQLQuery + " from tran2"
            SQLQuery = SQLQuery & " where " & stockblockstatusstr & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "
            If ReportFilters(0) = "ONE" Then
                SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
            End If

            If ReportFilters(3) = "ONE" Then
                SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
            ElseIf ReportFilters(3) = "ALL" Then
                SQLQuery = SQLQuery + ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
            End If

            SQLQuery = SQLQuery + " group by  month(dated) ,mastercode1 ,v10 "
            SQLQuery = SQLQuery + " ) as v  "

            If ReportFilters(10) = "Y" Then

                SQLQuery = SQLQuery + " union all "

                ' The optional amount block repeats the Main view's: tag '2', v3 opening, v151
                ' sums, grouped on v4.
                SQLQuery = SQLQuery + "select * from ( select  month(dated) as mon,mastercode1,'2' as a,"
                SQLQuery = SQLQuery + "(select sum(v3) from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6 and b18=-1) as openingstock"
                SQLQuery = SQLQuery + " , '0' as unit "

                For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))
                    SQLQuery = SQLQuery & ",(select sum(v151) from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145>0) as qtyin" & i & ""
                    SQLQuery = SQLQuery & ",(select sum(v151)*-1 from tran2 as t where t.trantype=1 and t." & stockblockstatusstr & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and t.dated>=" & FilterStringGet(get_month(i, 0)) & " and month(t.dated)=" & i & " and t.type<>4 and t.mastercode1=tran2.mastercode1 and t.matissrectype<>13 and t.v145<0) as qtyout" & i & ""
                Next
                SQLQuery = SQLQuery & " , (select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as itemname"

                SQLQuery = SQLQuery + " from tran2"
                SQLQuery = SQLQuery & " where " & stockblockstatusstr & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and type<>4 and matissrectype<>13 and dated>=" & FilterStringGet(ReportFilters(6)) & " and month(dated)=" & get_month(ReportFilters(7)) & " and mastercode1 in(select code from master1 as m where m.mastertype=6 and b18=-1) "
                If ReportFilters(0) = "ONE" Then
                    SQLQuery = SQLQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + getgrouplist(ReportFilters(1)) + "-1)) "
                ElseIf ReportFilters(0) = "ALL" Then
                    SQLQuery = SQLQuery + ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SQLQuery = SQLQuery + " and mastercode1 in (select mastercode from mastercategory where  catecode = " + CStr(MasterCode2Name.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
                End If

                If ReportFilters(3) = "ONE" Then
                    SQLQuery = SQLQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
                ElseIf ReportFilters(3) = "GROUP" Then
                    SQLQuery = SQLQuery + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + getmclist(ReportFilters(4)) + "-1)) "
                ElseIf ReportFilters(3) = "ALL" Then
                    SQLQuery = SQLQuery + ""
                ElseIf ReportFilters(3) = "SELECTED" Then
                    SQLQuery = SQLQuery + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + ") "
                End If

                ' The amount rows group on v4 while the sub rows above group on v10.
                SQLQuery = SQLQuery + " group by  month(dated) ,mastercode1 ,v4 "
                SQLQuery = SQLQuery + " ) as v order by itemname"

            End If
        End If


        ' The statement built above runs once, and the row loop reads every monthly figure from
        ' its columns by alias.
        dsList = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)

        ' Holds the previous row's item code. It starts at 999999999999999999 so the first row
        ' differs from it and prints its item name.
        Dim prvmastercode As Long = 999999999999999999
        rowentertitle = 1
        Dim qtyin As Double
        Dim qtyout As Double
        Dim op_stk As Double


        ' With no rows the loop is skipped, and MasterTotal still runs on the empty list.
        If dsList.RecordCount <> 0 Then
            Do While dsList.EOF = False


                'for cancel the report during running
                If AppGlobals.reportAbort = True Then
                    ' The update begun before the query must be ended here, because the jump to
                    ' the exit bypasses the EndUpdate after the loop.
                    MastList.EndUpdate()
                    GoTo ExitReport
                End If

                ' rowentertitle starts at 1 and grows after each use. With 50 rows the first row
                ' sets 2 and the last sets 100, the Double being converted to the bar's integer
                ' value.
                PrgressBar.Value = (rowentertitle / dsList.RecordCount) * 100
                rowentertitle = rowentertitle + 1

                ' The buffer is shared by all rows, so cells 0 to 40 are blanked before each row
                ' is filled. That covers the 29 cells a twelve-month range uses.
                resultArray(0) = ""
                resultArray(1) = ""
                resultArray(2) = ""
                resultArray(3) = ""
                resultArray(4) = ""
                resultArray(5) = ""
                resultArray(6) = ""
                resultArray(7) = ""
                resultArray(8) = ""
                resultArray(9) = ""
                resultArray(10) = ""
                resultArray(11) = ""
                resultArray(12) = ""
                resultArray(13) = ""
                resultArray(14) = ""
                resultArray(15) = ""
                resultArray(16) = ""
                resultArray(17) = ""
                resultArray(18) = ""
                resultArray(19) = ""
                resultArray(20) = ""
                resultArray(21) = ""
                resultArray(22) = ""
                resultArray(23) = ""
                resultArray(24) = ""
                resultArray(25) = ""
                resultArray(26) = ""
                resultArray(27) = ""
                resultArray(28) = ""
                resultArray(29) = ""
                resultArray(30) = ""
                resultArray(31) = ""
                resultArray(32) = ""
                resultArray(33) = ""
                resultArray(34) = ""
                resultArray(35) = ""
                resultArray(36) = ""
                resultArray(37) = ""
                resultArray(38) = ""
                resultArray(39) = ""

                resultArray(31) = ""
                resultArray(32) = ""
                resultArray(33) = ""
                resultArray(34) = ""
                resultArray(35) = ""
                resultArray(36) = ""
                resultArray(37) = ""
                resultArray(38) = ""
                resultArray(39) = ""
                resultArray(40) = ""
                ' Opening, in and out are totalled per row, so each row's closing uses only that
                ' row's figures.
                qtyin = 0
                qtyout = 0
                op_stk = 0


                i = get_month(ReportFilters(6))

                ' Only the first row of an item carries its name. Later rows of the same item,
                ' such as its alternate or amount rows, are filled in the Else branch with column
                ' 0 left empty.
                If prvmastercode <> dsList("mastercode1").Value Then
                    resultArray(0) = dsList("itemname").Value

                    ' In the All view the four tags map to Main, Alternate, Sub and Amount,
                    ' following the tags set in the SQL blocks.
                    If ReportFilters(9) = "All" Then
                        If dsList("a").Value = "1" Then
                            resultArray(1) = "Main"
                        ElseIf dsList("a").Value = "2" Then
                            resultArray(1) = "Alternate"
                        ElseIf dsList("a").Value = "3" Then
                            resultArray(1) = "Sub"
                        ElseIf dsList("a").Value = "4" Then
                            resultArray(1) = "Amount"
                        End If

                        ' A NULL unit, or the literal '0' of amount rows, leaves the unit cell
                        ' blank.
                        If IsDBNull(dsList("unit").Value) OrElse dsList("unit").Value = "0" Then
                            resultArray(2) = ""
                        Else
                            resultArray(2) = dsList("unit").Value
                        End If

                        ' A NULL opening is shown as zero and adds nothing to op_stk or to footer
                        ' slot 3.
                        If Not IsDBNull(dsList("openingstock").Value) Then
                            resultArray(3) = CurrencyDP(dsList("openingstock").Value, udtCompany.CurrencyDecimalPlace)

                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = CurrencyDP(CDbl(Throw_Total_Footer(3)) + CDbl(resultArray(3)), udtCompany.CurrencyDecimalPlace)

                            op_stk = op_stk + dsList("openingstock").Value

                        Else
                            resultArray(3) = CurrencyDP(0, udtCompany.CurrencyDecimalPlace)
                            op_stk = op_stk + 0
                        End If

                        ' Month cells start at index 4, after name, type, unit and opening. looper
                        ' advances once per cell, so after the loop it points at the closing
                        ' column.
                        looper = 4

                        ' Walks the same month range as the column headers and SQL aliases, so for
                        ' April to June it reads qtyin4, qtyout4, qtyin5 and so on in column
                        ' order.
                        For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))

                            ' A NULL monthly sum means no matching lines that month. It shows as
                            ' zero and leaves qtyin and the footer unchanged.
                            If Not IsDBNull(dsList("qtyin" & i).Value) Then

                                resultArray(looper) = QtyDP(dsList("qtyin" & i).Value, InventorySettings.QtyDecimal)

                                ' Footer slots start blank, so a blank or spaces-only slot is set
                                ' to 0 before CDbl adds the cell's value. The sum is rounded to
                                ' the quantity decimal setting.
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1

                                ' The raw field value, not the rounded cell text, feeds the
                                ' closing calculation.
                                qtyin = qtyin + dsList("qtyin" & i).Value
                            Else
                                resultArray(looper) = CurrencyDP(0, InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyin = qtyin + 0
                            End If

                            ' Out figures arrive already positive from the SQL, so the closing
                            ' subtracts them.
                            If Not IsDBNull(dsList("qtyout" & i).Value) Then
                                resultArray(looper) = QtyDP(dsList("qtyout" & i).Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyout = qtyout + dsList("qtyout" & i).Value
                            Else
                                resultArray(looper) = CurrencyDP(0, InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyout = qtyout + 0
                            End If



                        Next
                        ' Amount rows take their closing from Bal_ItemQtyFD over the full date
                        ' filter, the valuation method, the filters and the item code, instead of
                        ' opening plus in minus out.
                        If dsList("a").Value = "4" Then

                            resultArray(looper) = CurrencyDP(Bal_ItemQtyFD(FilterFromDateGet(ReportFilters(6)), FilterToDateGet(ReportFilters(7)), stockvaluemethod, ReportFilters, dsList("mastercode1").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                            Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                            looper = looper + 1

                        Else
                            ' Closing is opening plus in minus out, shown without sign. Opening
                            ' 10, in 5 and out 20 give -5, which is displayed and totalled as 5. A
                            ' result of exactly 0 takes the second branch and shows 0.
                            If op_stk + qtyin - qtyout > 0 Then
                                resultArray(looper) = CurrencyDP(op_stk + qtyin - qtyout, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                            Else
                                ' The negation turns a negative balance positive, so footer totals
                                ' add magnitudes regardless of sign.
                                resultArray(looper) = CurrencyDP((op_stk + qtyin - qtyout) * -1, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                            End If

                        End If

                    Else
                        ' The single-unit views have only tags '1' and '2', so '1' gets the view's
                        ' own unit label and '2' is always the amount row.
                        If ReportFilters(9) = "Main" Then
                            If dsList("a").Value = "1" Then
                                resultArray(1) = "Main"
                            ElseIf dsList("a").Value = "2" Then
                                resultArray(1) = "Amount"
                            End If
                        ElseIf ReportFilters(9) = "Alternate" Then
                            If dsList("a").Value = "1" Then
                                resultArray(1) = "Alternate"
                            ElseIf dsList("a").Value = "2" Then
                                resultArray(1) = "Amount"
                            End If

                        ElseIf ReportFilters(9) = "Sub" Then
                            If dsList("a").Value = "1" Then
                                resultArray(1) = "Sub"
                            ElseIf dsList("a").Value = "2" Then
                                resultArray(1) = "Amount"
                            End If
                        End If

                        ' As in the All view, NULL or '0' leaves the unit cell blank.
                        If IsDBNull(dsList("unit").Value) OrElse dsList("unit").Value = "0" Then
                            resultArray(2) = ""
                        Else
                            resultArray(2) = dsList("unit").Value
                        End If

                        ' A NULL opening shows as zero and adds nothing to op_stk.
                        If Not IsDBNull(dsList("openingstock").Value) Then
                            resultArray(3) = CurrencyDP(dsList("openingstock").Value, InventorySettings.QtyDecimal)

                            op_stk = op_stk + dsList("openingstock").Value
                        Else
                            resultArray(3) = CurrencyDP(0, InventorySettings.QtyDecimal)
                            op_stk = op_stk + 0
                        End If

                        ' Month cells again start at index 4, so the closing lands at the same
                        ' column as in the All view.
                        looper = 4

                        For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))

                            If Not IsDBNull(dsList("qtyin" & i).Value) Then

                                resultArray(looper) = QtyDP(dsList("qtyin" & i).Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1

                                qtyin = qtyin + dsList("qtyin" & i).Value
                            Else
                                resultArray(looper) = CurrencyDP(0, InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyin = qtyin + 0
                            End If

                            If Not IsDBNull(dsList("qtyout" & i).Value) Then
                                resultArray(looper) = QtyDP(dsList("qtyout" & i).Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1

                                qtyout = qtyout + dsList("qtyout" & i).Value
                            Else
                                resultArray(looper) = CurrencyDP(0, InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyout = qtyout + 0
                            End If

                        Next

                        ' Tag '2' marks the amount row in these views, so it takes the
                        ' Bal_ItemQtyFD closing. The unit row uses opening plus in minus out.
                        If dsList("a").Value = "2" Then
                            resultArray(looper) = CurrencyDP(Bal_ItemQtyFD(FilterFromDateGet(ReportFilters(6)), FilterToDateGet(ReportFilters(7)), stockvaluemethod, ReportFilters, dsList("mastercode1").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                            Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                            looper = looper + 1
                        Else
                            ' Same sign rule as above: a balance of -5 is shown and totalled as 5.
                            If op_stk + qtyin - qtyout > 0 Then
                                resultArray(looper) = CurrencyDP(op_stk + qtyin - qtyout, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                            Else
                                resultArray(looper) = CurrencyDP((op_stk + qtyin - qtyout) * -1, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                            End If

                        End If

                    End If
                Else
                    ' A continuation row of the same item keeps the name cell empty, and the
                    ' remaining cells follow the same rules as the item's first row.
                    resultArray(0) = ""

                    ' In the All view the tag again picks Main, Alternate, Sub or Amount.
                    If ReportFilters(9) = "All" Then
                        If dsList("a").Value = "1" Then
                            resultArray(1) = "Main"
                        ElseIf dsList("a").Value = "2" Then
                            resultArray(1) = "Alternate"
                        ElseIf dsList("a").Value = "3" Then
                            resultArray(1) = "Sub"
                        ElseIf dsList("a").Value = "4" Then
                            resultArray(1) = "Amount"
                        End If

                        If IsDBNull(dsList("unit").Value) OrElse dsList("unit").Value = "0" Then
                            resultArray(2) = ""
                        Else
                            resultArray(2) = dsList("unit").Value
                        End If

                        ' The opening of a continuation row is rounded to the quantity decimal
                        ' setting and added to footer slot 3.
                        If Not IsDBNull(dsList("openingstock").Value) Then
                            resultArray(3) = CurrencyDP(dsList("openingstock").Value, InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = CurrencyDP(CDbl(Throw_Total_Footer(3)) + CDbl(resultArray(3)), InventorySettings.QtyDecimal)

                            op_stk = op_stk + dsList("openingstock").Value
                        Else
                            resultArray(3) = CurrencyDP(0, InventorySettings.QtyDecimal)
                            op_stk = op_stk + 0
                        End If
                        ' Month cells restart at index 4 for every row, so each row's cells line
                        ' up under the same headers.
                        looper = 4

                        For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))

                            If Not IsDBNull(dsList("qtyin" & i).Value) Then

                                resultArray(looper) = QtyDP(dsList("qtyin" & i).Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1

                                qtyin = qtyin + dsList("qtyin" & i).Value
                            Else
                                resultArray(looper) = CurrencyDP(0, InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyin = qtyin + 0
                            End If

                            If Not IsDBNull(dsList("qtyout" & i).Value) Then
                                resultArray(looper) = QtyDP(dsList("qtyout" & i).Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyout = qtyout + dsList("qtyout" & i).Value
                            Else
                                resultArray(looper) = CurrencyDP(0, InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyout = qtyout + 0
                            End If

                        Next
                        ' Tag '4' again selects the Bal_ItemQtyFD closing for the amount row.
                        If dsList("a").Value = "4" Then
                            resultArray(looper) = CurrencyDP(Bal_ItemQtyFD(FilterFromDateGet(ReportFilters(6)), FilterToDateGet(ReportFilters(7)), stockvaluemethod, ReportFilters, dsList("mastercode1").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                            Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                            looper = looper + 1
                        Else
                            ' The closing is shown without sign, as on the first row.
                            If op_stk + qtyin - qtyout > 0 Then
                                resultArray(looper) = CurrencyDP(op_stk + qtyin - qtyout, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)

                                looper = looper + 1
                            Else
                                resultArray(looper) = CurrencyDP((op_stk + qtyin - qtyout) * -1, InventorySettings.QtyDecimal)

                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                            End If

                        End If

                    Else
                        ' In the single-unit views, tag '2' is labelled Amount and tag '1' gets
                        ' the view's unit label.
                        If ReportFilters(9) = "Main" Then
                            If dsList("a").Value = "1" Then
                                resultArray(1) = "Main"
                            ElseIf dsList("a").Value = "2" Then
                                resultArray(1) = "Amount"
                            End If
                        ElseIf ReportFilters(9) = "Alternate" Then
                            If dsList("a").Value = "1" Then
                                resultArray(1) = "Alternate"
                            ElseIf dsList("a").Value = "2" Then
                                resultArray(1) = "Amount"
                            End If
                        ElseIf ReportFilters(9) = "Sub" Then
                            If dsList("a").Value = "1" Then
                                resultArray(1) = "Sub"
                            ElseIf dsList("a").Value = "2" Then
                                resultArray(1) = "Amount"
                            End If

                        End If
                        ' A NULL or '0' unit is left blank here too.
                        If IsDBNull(dsList("unit").Value) OrElse dsList("unit").Value = "0" Then
                            resultArray(2) = ""
                        Else
                            resultArray(2) = dsList("unit").Value
                        End If

                        ' A NULL opening shows as zero. Otherwise the value is added to footer
                        ' slot 3 and to op_stk.
                        If Not IsDBNull(dsList("openingstock").Value) Then
                            resultArray(3) = CurrencyDP(dsList("openingstock").Value, InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = CurrencyDP(CDbl(Throw_Total_Footer(3)) + CDbl(resultArray(3)), InventorySettings.QtyDecimal)


                            op_stk = op_stk + dsList("openingstock").Value
                        Else
                            resultArray(3) = CurrencyDP(0, InventorySettings.QtyDecimal)
                            op_stk = op_stk + 0
                        End If

                        ' Month cells start at index 4 as on every other row.
                        looper = 4

                        For i = get_month(ReportFilters(6)) To get_month(ReportFilters(7))

                            If Not IsDBNull(dsList("qtyin" & i).Value) Then

                                resultArray(looper) = QtyDP(dsList("qtyin" & i).Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1

                                qtyin = qtyin + dsList("qtyin" & i).Value
                            Else
                                resultArray(looper) = CurrencyDP(0, InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyin = qtyin + 0
                            End If

                            If Not IsDBNull(dsList("qtyout" & i).Value) Then
                                resultArray(looper) = QtyDP(dsList("qtyout" & i).Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyout = qtyout + dsList("qtyout" & i).Value
                            Else
                                resultArray(looper) = CurrencyDP(0, InventorySettings.QtyDecimal)
                                looper = looper + 1
                                qtyout = qtyout + 0
                            End If


                        Next
                        ' Tag '2' is the amount row in these views and takes its closing from
                        ' Bal_ItemQtyFD.
                        If dsList("a").Value = "2" Then
                            resultArray(looper) = CurrencyDP(Bal_ItemQtyFD(FilterFromDateGet(ReportFilters(6)), FilterToDateGet(ReportFilters(7)), stockvaluemethod, ReportFilters, dsList("mastercode1").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                            Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                            looper = looper + 1
                        Else
                            ' The closing is opening plus in minus out, shown without sign.
                            If op_stk + qtyin - qtyout > 0 Then
                                resultArray(looper) = CurrencyDP(op_stk + qtyin - qtyout, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                            Else
                                resultArray(looper) = CurrencyDP((op_stk + qtyin - qtyout) * -1, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(looper))) = 0 Then Throw_Total_Footer(looper) = 0
                                Throw_Total_Footer(looper) = CurrencyDP(CDbl(Throw_Total_Footer(looper)) + CDbl(resultArray(looper)), InventorySettings.QtyDecimal)
                                looper = looper + 1
                            End If
                        End If

                    End If
                End If

                ' fieldwithtype gets the list, the row buffer and the item code before the
                ' ListViewItem is built, so anything it writes into the buffer appears in the row.
                fieldwithtype(MastList, resultArray, 0, 1, 1, 1, dsList("mastercode1").Value)

                ' The item is built only after every cell is set, so its subitems follow the
                ' column order added above.
                lvi = New ListViewItem(resultArray)

                ' The Tag is a semicolon-separated string with each field followed by a semicolon.
                ' It holds a fixed report key, the item's name from its code, the MC scope, group
                ' and name filters, the converted from and to dates, and the item name column. Its
                ' fields are fixed by position.
                lvi.Tag = "StockLedgerItemWise" & ";" & MasterCode2Name.MasterCode2Name(CLng(dsList("mastercode1").Value)) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & conDate(ReportFilters(6)) & ";" & conToDate(ReportFilters(7)) & ";" & ReportFilters(8) & ";"
                ' Continues the Tag with the three unit flags, the amount option and a fixed run
                ' of N flags.
                lvi.Tag = lvi.Tag & maincolgrp & ";" & alcolgrp & ";" & subcolgrp & ";" & ReportFilters(10) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"

                ' Updated only after the row is built, so the comparison on the next row sees this
                ' row's item.
                prvmastercode = dsList("mastercode1").Value

                MastList.Items.Add(lvi)

                ' Advancing last keeps every field read above on the current row.
                dsList.MoveNext()

            Loop
        End If

        ' MasterTotal gets the filled list and the accumulated totals, and its result replaces
        ' Throw_Total_Footer. The parameter is ByRef, so the caller sees the returned array.
        Throw_Total_Footer = MasterTotal(MastList, Throw_Total_Footer)

        ' Ends the update begun before the query and lets the list repaint with all rows.
        MastList.EndUpdate()

        Throw_Total_Footer = MasterTotal(MastList, Throw_Total_Footer)

' Shared exit for normal completion, abort and the reload-stop path. It reapplies the detail view
' settings, sets the two global flags, hides the progress bar and lets pending UI messages run.
ExitReport:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        ' reportAbort is left True after every call, so the caller must clear it before the next
        ' load or the row loop stops on its first row.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
