' Fills a ListView with issue rows (vchtype 4, method 1) and adjustment rows (method 2) for one
' reference code, item and party. It builds one SQL text whose two UNION ALL halves pick their
' quantity, unit-name and amount columns by the unit mode in ReportFilters slot 9 and the
' InventorySettings AltUnit and SubUnit switches. It runs that text through QueryExecutor and
' turns each returned row into a list item. While doing so it adds each column's figures into the
' caller's Throw_Total_Footer array. AppGlobals.reportAbort stops the row loop between rows, and
' the RefreshReport and ReportReload pair lets a repeat call skip the rebuild.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by fixed slot. Slot 0 is the party name and slot 1 the item name, both
    ''' turned into codes with MasterName2Code. Slot 2 "ALL" drops the mccode condition, and slot 4
    ''' holds the name used for that condition. Slots 5 and 6 are the date range bounds, slot 7 "Y"
    ''' asks for price and amount cells, slot 8 is the refcode read with Val, and slot 9 is the unit
    ''' mode. ReportReload is ByRef so the caller sees it set to True.
    ''' </summary>
    Public Sub loadPendingMaterialReceiptNoteRepdet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Only AltUnit and SubUnit are read from this setting, and only when the unit mode is
        ' "Both"; they decide which column sets appear in the headers, in the SQL and in the row
        ' loop, so those three places must stay in step.
        Dim UnitConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = InventorySettings
        Dim aconn As GALRAZO.ExecuteQuery = QueryExecutor
        ' Comp_CompanyDateType is compared with this constant to choose between ChangeDateFormat
        ' and a plain day-month-year Format for the date cells.
        Const CompanyDateENG As String = CompanyDateTypeAD
        Dim tmpi As Integer

        ' With the refresh box ticked, the second call finds ReportReload already True from the
        ' first, so it leaves the list as it is and only runs the closing steps. With the box
        ' unticked, every call rebuilds.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These are the same flag values FinishList sets, so both exits leave the shared
            ' globals in one state.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before the jump.
            Application.DoEvents()
            ' The jump lands on FinishList, past the clearing of MastList, so the earlier rows and
            ' columns stay on screen.
            GoTo FinishList
        Else
            ' This is ByRef, so the caller keeps True, and a later call with RefreshReport checked
            ' takes the early exit above.
            ReportReload = True
        End If

        LableHading.Text = "Pending RGP (Item Wise)-Details "
        ' Columns are rebuilt from scratch because their number depends on slots 7 and 9 and the
        ' unit switches, which can differ between calls.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        Dim tItems As ListViewItem
        ' The list repaints empty before the query runs, which can take a while.
        MastList.Refresh()
        ' Throw_Total_Footer is handed over here before any row adds to it. The loop seeds only
        ' blank entries with 0, so whatever this leaves in an entry becomes that column's starting
        ' total.
        Cleardetails(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Cleardetails(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' These five headers match tmpData slots 0 to 4 (date, due date, number, type, party),
        ' which the loop fills before the unit cells.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' In mode "All", main, alternate and sub sets are shown together, each with ordered and
        ' adjusted quantity and, when slot 7 is "Y", a price column.
        If ReportFilters.Item(9) = "All" Then
            MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
            ' The per-unit price column exists only when slot 7 is "Y"; the loop writes a price
            ' cell under the same condition.
            If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt. Ord. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Ord. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Adj. Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(9) = "Both" Then
            ' In mode "Both", each enabled unit switch adds its own main set ahead of its
            ' alternate or sub set. With both switches on, the main headers appear twice, matching
            ' the loop, which also writes main cells once per enabled switch.
            If UnitConfig.AltUnit = True Then
                MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
            End If
            If UnitConfig.SubUnit = True Then
                MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
            End If
        Else
            ' Modes "Main", "Alternate" and "Sub" all use one generic set of columns, because
            ' their SQL returns the shared names qty1, opqty, unit and amt.
            MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        ' The two amount headers are added once, after all unit sets, and only when slot 7 is "Y".
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Amount", 100, HorizontalAlignment.Right)
        End If
        ' This buffer has 41 slots. Each row is copied into one ListViewItem, so every slot
        ' becomes a cell of that row.
        Dim tmpData(40) As String
        ' fld is the running column index. Each branch of the loop advances it as it writes, so
        ' the footer total for a cell uses the same index as the cell.
        Dim fld As Integer
        ' Both start at -1 so the first row counts as a new voucher, unless its vchcode and
        ' refcode are both -1. After that they hold the previous row's keys.
        Dim lVchcode As Long = -1
        Dim lRefcode As Long = -1
        Dim lId As Long = -1
        ' This is the start of the issue half. Its select list sets the column names for the whole
        ' UNION ALL, and the adjustment half below must list the same number of columns in the
        ' same order. The correlated lookups take the mc name with mastertype 11, the party and
        ' item names from master1, and the series from tran1 by vchcode.
        Dim lsql As String = "select * from(select dated,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        Dim rs As Recordset
        ' Each mode and filter branch appends a quantity column, a zero opening column, a
        ' unit-name column and an amount column. Every fragment except the last one of a mode ends
        ' with a comma.
        If ReportFilters.Item(9) = "All" Then

            If ReportFilters.Item(2) = "ALL" Then
                ' These sums compare ip columns only with literal values taken from the filters,
                ' not with the outer row, so every row of this half gets the same total for the
                ' reference. With slot 2 "ALL" there is no mccode condition. The opening quantity
                ' is the constant 0 in this half.
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype  in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mqty1, 0 as mopqty,"
                ' The unit name is the master1 name whose code appears in the v1 field of the
                ' item's mastertype 6 record. Rows with no such record get NULL here.
                lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                ' mamt sums amount over the same vchtype 4, method 1 rows as mqty1, and is later
                ' divided by mqty1 or mopqty to give a price.
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
            Else
                ' When slot 2 is not "ALL", each subquery adds an mccode condition, using the code
                ' of the name in slot 4 looked up with master type 11.
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mqty1, 0 as mopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
            End If


            If ReportFilters.Item(2) = "ALL" Then
                ' The alternate set sums altqty and takes its unit name from the item's v4 field;
                ' otherwise it has the same shape as the main set.
                lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aqty1, 0 as aopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                ' aamt repeats the main amount sum under a second name, so the alternate price is
                ' this amount divided by the alternate quantity.
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aamt,"
            Else
                lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aqty1, 0 as aopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aamt,"
            End If


            If ReportFilters.Item(2) = "ALL" Then
                ' The sub set takes its unit name from the item's v8 field and is the last
                ' fragment in mode "All", so it ends without a comma before the FROM clause.
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as sqty1, 0 as sopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as samt"
            Else
                ' This is the mccode-filtered version of the sub set. samt on the next line closes
                ' the select list.
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as sqty1, 0 as sopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as samt"
            End If

        ElseIf ReportFilters.Item(9) = "Both" Then

            ' Mode "Both" appends the main and alternate sets only when AltUnit is on. Its aamt
            ' fragment ends without a comma.
            If UnitConfig.AltUnit = True Then

                If ReportFilters.Item(2) = "ALL" Then
                    ' These fragments are the same text as the mode "All" main set, so the loop
                    ' can read mqty1, mopqty and mamt by name whichever of the two modes built the
                    ' query.
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mqty1, 0 as mopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
                Else
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mqty1, 0 as mopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
                End If


                If ReportFilters.Item(2) = "ALL" Then
                    ' This is the alternate set for mode "Both", ending the list with aamt.
                    lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aqty1, 0 as aopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aamt"
                Else
                    lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aqty1, 0 as aopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aamt"
                End If
            End If

            ' With SubUnit on, the main set is appended again followed by the sub set, mirroring
            ' the duplicated main headers added earlier.
            If UnitConfig.SubUnit = True Then
                If ReportFilters.Item(2) = "ALL" Then
                    ' This repeats the main-set fragment so that a SubUnit-only configuration
                    ' still returns mqty1, mopqty and mamt for the loop.
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mqty1, 0 as mopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
                Else
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mqty1, 0 as mopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
                End If


                If ReportFilters.Item(2) = "ALL" Then
                    ' This sub set closes the mode "Both" list with samt.
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as sqty1, 0 as sopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as samt"
                Else
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as sqty1, 0 as sopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as samt"
                End If
            End If


        ElseIf ReportFilters.Item(9) = "Main" Then
            ' The single-unit modes give their columns the generic names qty1, opqty, unit and
            ' amt. The row loop's final Else branch reads only these names.
            If ReportFilters.Item(2) = "ALL" Then
                ' Mode "Main" sums Mainqty and names the unit from v1.
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as qty1, 0 as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            Else
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as qty1, 0 as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            End If

        ElseIf ReportFilters.Item(9) = "Alternate" Then
            If ReportFilters.Item(2) = "ALL" Then
                ' Mode "Alternate" sums altqty and names the unit from v4.
                lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as qty1, 0 as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            Else
                lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as qty1, 0 as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            End If

        ElseIf ReportFilters.Item(9) = "Sub" Then
            If ReportFilters.Item(2) = "ALL" Then
                ' Mode "Sub" names the unit from v8.
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as qty1, 0 as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            Else
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as qty1, 0 as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"

            End If
        End If
        ' This WHERE clause picks the issue rows. SqlDateText turns the CDate values of slots 5
        ' and 6 into date literals, and both bounds are inclusive. Slot 8 goes through Val, so
        ' text such as "45x" gives 45.
        lsql = lsql & "  from vchitemref where vchtype in(4) and method=1 and refcode=" & Val(ReportFilters.Item(8)) & " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and dated>=" & SqlDateText(CDate(ReportFilters.Item(5)), 0, False) & " and dated<=" & SqlDateText(CDate(ReportFilters.Item(6)), 0, False) & ""
        ' The empty Then branch means that with slot 2 "ALL" no mccode condition is added at all.
        If ReportFilters.Item(2) = "ALL" Then
        Else
            lsql = lsql & " and mccode =" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & " "
        End If
        ' The grouping folds rows that agree on every listed key into one, and alias v closes the
        ' first derived table.
        lsql = lsql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v"

        ' UNION ALL keeps duplicate rows and matches columns by position. The adjustment half's
        ' own aliases, such as adjdated or mrecqty1, are therefore read in the loop under the
        ' first half's names, such as dated and mqty1.
        lsql = lsql & " union all "

        ' This is the start of the adjustment half. It takes date, number, vchcode and vchtype
        ' from a correlated method 2 row with the same refcode and itemcode, so these rows show
        ' the adjusting voucher's details. Its series comes from tran1 through that voucher's
        ' vchtype and vchcode.
        lsql = lsql & "select * from(select (select dated from vchitemref as v where v.refcode=vchitemref.refcode  and v.method=2 and v.refcode=vchitemref.refcode and v.itemcode=vchitemref.itemcode) as adjdated,(select vchno from vchitemref as v where v.refcode=vchitemref.refcode  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchno,(select vchcode from vchitemref as v where v.refcode=vchitemref.refcode  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchcode,(select vchtype from vchitemref as v where v.refcode=vchitemref.refcode  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where  t.vchtype in(select vchtype from vchitemref as v where v.refcode=vchitemref.refcode  and v.method=2 and v.refcode=vchitemref.refcode and v.itemcode=vchitemref.itemcode) and t.vchcode in(select vchcode from vchitemref as v where v.refcode=vchitemref.refcode  and v.method=2 and v.refcode=vchitemref.refcode and v.itemcode=vchitemref.itemcode)) as adjseries,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        ' Here the quantity column is the method 2 total (mrecqty1) and the opening column is the
        ' method 1, rectype 7 total (mopqty). The loop uses that opening total as the divisor when
        ' an adjusted quantity is negative.
        If ReportFilters.Item(9) = "All" Then
            If ReportFilters.Item(2) = "ALL" Then
                ' Example: method 1 rectype 7 rows totalling 10 give mopqty 10, and method 2 rows
                ' totalling -4 give mrecqty1 -4. The loop then shows 4 as the adjusted quantity.
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mrecqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                ' The amount is still taken from the vchtype 4, method 1 rows, so the price for an
                ' adjusted row is the issue amount divided by mopqty.
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
            Else
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mrecqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
            End If

            If ReportFilters.Item(2) = "ALL" Then
                ' The alternate set pairs a method 2 altqty total with a method 1 rectype 7 altqty
                ' total, aliased arecqty1 and aopqty.
                lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as arecqty1,(select sum(altqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as aopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aamt,"
            Else
                lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as arecqty1,(select sum(altqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as aopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aamt,"
            End If

            If ReportFilters.Item(2) = "ALL" Then
                ' In this half the sub set sums subqty for both the adjusted and the opening
                ' totals, and it ends the mode "All" list with samt.
                lsql = lsql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as srecqty1,(select sum(subqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as sopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as samt"
            Else
                lsql = lsql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as srecqty1,(select sum(subqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as sopqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as samt"
            End If
        ElseIf ReportFilters.Item(9) = "Both" Then
            ' Mode "Both" in this half appends sets under the same AltUnit and SubUnit conditions
            ' as in the first half, so both halves return the same number of columns.
            If UnitConfig.AltUnit = True Then
                If ReportFilters.Item(2) = "ALL" Then
                    ' The main-set fragment for mode "Both" is written identically to the mode
                    ' "All" version here.
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mrecqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
                Else
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mrecqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
                End If

                If ReportFilters.Item(2) = "ALL" Then
                    ' The alternate set ends with aamt and no comma, the same as its first-half
                    ' counterpart.
                    lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as arecqty1,(select sum(altqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as aopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aamt"
                Else
                    lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as arecqty1,(select sum(altqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as aopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as aamt"
                End If

            End If

            If UnitConfig.SubUnit = True Then

                If ReportFilters.Item(2) = "ALL" Then
                    ' With SubUnit on, the main set appears again before the sub set, matching the
                    ' repeat in the first half and in the headers.
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mrecqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
                Else
                    lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mrecqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as mopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as mamt,"
                End If

                If ReportFilters.Item(2) = "ALL" Then
                    ' This sub set for mode "Both" closes the select list with samt.
                    lsql = lsql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as srecqty1,(select sum(subqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as sopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as samt"
                Else
                    lsql = lsql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as srecqty1,(select sum(subqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as sopqty,"
                    lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as samt"
                End If
            End If

        ElseIf ReportFilters.Item(9) = "Main" Then
            If ReportFilters.Item(2) = "ALL" Then
                ' Mode "Main" uses the generic names recqty1 and opqty. Through the union these
                ' arrive in the loop as qty1 and opqty.
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            Else
                lsql = lsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4,11) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & "and  ip.Vchcode=Vchcode) as amt"
            End If
        ElseIf ReportFilters.Item(9) = "Alternate" Then
            If ReportFilters.Item(2) = "ALL" Then
                ' Mode "Alternate" in this half pairs altqty totals for method 2 and for method 1
                ' rectype 7, with v4 as the unit source.
                lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as recqty1,(select sum(altqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            Else
                lsql = lsql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as recqty1,(select sum(altqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            End If
        ElseIf ReportFilters.Item(9) = "Sub" Then
            If ReportFilters.Item(2) = "ALL" Then
                ' Mode "Sub" in this half sums subqty for both totals and takes the unit name from
                ' v8.
                lsql = lsql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as recqty1,(select sum(subqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            Else
                lsql = lsql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as recqty1,(select sum(subqty) from vchitemref as ip where ip.rectype = 7 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters.Item(8)) & ")as opqty,"
                lsql = lsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                lsql = lsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in (7,23) and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters.Item(8)) & " and ip.method=1) as amt"
            End If
        End If

        ' The adjustment half filters on method 2, refcode, item, party and the same inclusive
        ' date range, with no vchtype restriction.
        lsql = lsql & "  from vchitemref where method=2 and refcode=" & Val(ReportFilters.Item(8)) & " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and dated>=" & SqlDateText(CDate(ReportFilters.Item(5)), 0, False) & " and dated<=" & SqlDateText(CDate(ReportFilters.Item(6)), 0, False) & ""
        ' As in the first half, the mccode condition is added only when slot 2 is not "ALL".
        If ReportFilters.Item(2) = "ALL" Then
        Else
            lsql = lsql & " and mccode =" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & " "
        End If
        ' This ORDER BY sorts the whole union by item name, refcode, date and vchcode. Every row
        ' shares the refcode taken from slot 8, so rows of one vchcode end up next to each other,
        ' which the header-blanking comparison in the loop depends on.
        lsql = lsql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated,vchcode"

        rs = New Recordset
        ' The Recordset created on the line above is replaced here by the one RunSqlQueryReturn
        ' returns for the finished text.
        rs = aconn.RunSqlQueryReturn(lsql, 1)
        ' tmpi counts rows from 1 and drives only the progress bar.
        tmpi = 1
        ' An empty result skips the loop and goes straight to the closing steps, leaving the list
        ' with headers only.
        Do While Not rs.EOF
            ' If reportAbort is already True when the loop starts, no rows are added. This method
            ' only ever sets the flag to True.
            If AppGlobals.reportAbort = True Then Exit Do
            ' The bar shows the share of rows reached. With 3 rows it moves through 33.3, 66.7 and
            ' 100, which VB rounds to 33, 67 and 100 when assigning to the integer Value.
            PrgressBar.Value = tmpi / rs.RecordCount * 100
            tmpi = tmpi + 1

            ' Slots 0 to 15 are blanked so that a row which writes fewer cells does not show
            ' values left from the previous row in those slots.
            tmpData(0) = ""
            tmpData(1) = ""
            tmpData(2) = ""
            tmpData(3) = ""
            tmpData(4) = ""
            tmpData(5) = ""
            tmpData(6) = ""
            tmpData(7) = ""
            tmpData(8) = ""
            tmpData(9) = ""
            tmpData(10) = ""
            tmpData(11) = ""
            tmpData(12) = ""
            tmpData(13) = ""
            tmpData(14) = ""
            tmpData(15) = ""

            fld = 0

            ' A change in vchcode or refcode starts a new voucher group, which gets the date, due
            ' date, number and type cells. Later rows of the same group leave these cells empty.
            If lVchcode <> rs.Fields("vchcode").value Or lRefcode <> rs.Fields("refcode").value Then


                ' The same date-type test is made separately for the date and the due date, so
                ' both always use one format.
                If AppGlobals.Comp_CompanyDateType = CompanyDateENG Then
                    tmpData(fld) = ChangeDateFormat(rs.Fields("dated").value)
                Else
                    ' Outside the company date type, the date is shown as two-digit day, two-digit
                    ' month and four-digit year, separated by hyphens.
                    tmpData(fld) = Format(rs.Fields("dated").value, "dd-MM-yyyy")
                End If
                fld = fld + 1
                If AppGlobals.Comp_CompanyDateType = CompanyDateENG Then
                    tmpData(fld) = ChangeDateFormat(rs.Fields("duedate").value)
                Else
                    tmpData(fld) = Format(rs.Fields("duedate").value, "dd-MM-yyyy")
                End If
                fld = fld + 1
                ' A negative vchcode shows the row's refno as the number, otherwise its vchno.
                ' Trim removes the padding around either.
                If rs.Fields("vchcode").value < 0 Then
                    tmpData(fld) = Trim(rs.Fields("refno").value)
                    fld = fld + 1
                Else
                    tmpData(fld) = Trim(rs.Fields("vchno").value)
                    fld = fld + 1
                End If
                ' Vchtype2ShortName turns the numeric vchtype into the short text shown in the
                ' Type column.
                tmpData(fld) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").value)
                fld = fld + 1
            Else
                ' A repeated voucher gets empty leading cells, so only the first row of each group
                ' shows its date and number.
                tmpData(fld) = ""
                fld = fld + 1
                tmpData(fld) = ""
                fld = fld + 1
                tmpData(fld) = ""
                fld = fld + 1
            End If
            ' The keys are saved after the comparison, so the next row is compared with this one.
            lVchcode = rs.Fields("vchcode").value
            lRefcode = rs.Fields("refcode").value
            ' The party name is written for every row, including repeated voucher rows.
            tmpData(fld) = rs.Fields("pname").value
            fld = fld + 1

            ' The loop tests slot 9 with the same strings as the SQL builder, so each branch reads
            ' only the aliases its query produced.
            If ReportFilters.Item(9) = "All" Then

                ' When the main total is NULL, no main cells are written and fld does not move, so
                ' the later unit cells move left by that many columns.
                If IsDBNull(rs.Fields("mqty1").value) = False Then

                    ' The sign of the total decides where it goes: a positive total goes to the
                    ' ordered column, a negative one negated to the adjusted column. A zero total
                    ' leaves both cells blank.
                    If rs.Fields("mqty1").value > 0 Then
                        tmpData(fld) = NumFormat(rs.Fields("mqty1").value, 2)
                        ' A blank footer entry is seeded with 0 so the addition below has a number
                        ' to add to. Entries that already hold a total keep it.
                        If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                        ' The footer keeps its total as NumFormat text. On the next row the +
                        ' converts that text back to a number before adding, so the running total
                        ' is re-formatted after every row.
                        Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mqty1").value), 2)
                        fld = fld + 1
                    Else
                        tmpData(fld) = ""
                        fld = fld + 1
                    End If

                    ' Example: mqty1 -4 shows 4 in the adjusted column and adds 4, not -4, to that
                    ' column's total.
                    If rs.Fields("mqty1").value < 0 Then
                        tmpData(fld) = NumFormat(rs.Fields("mqty1").value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                        Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mqty1").value * -1), 2)
                        fld = fld + 1
                    Else
                        tmpData(fld) = ""
                        fld = fld + 1
                    End If

                    ' With slot 7 "Y", each set writes a price cell followed by an amount cell,
                    ' and only the amount is added to the footer.
                    If ReportFilters.Item(7) = "Y" Then
                        If rs.Fields("mqty1").value < 0 Then
                            ' For a negative total the price is amount divided by the opening
                            ' quantity. Example: mamt 500 and mopqty 10 give 50, and with mqty1 -4
                            ' the amount cell is 50 × 4 = 200.
                            tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mopqty").value, 2)
                            fld = fld + 1
                            tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mopqty").value * (rs.Fields("mqty1").value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mamt").value / rs.Fields("mopqty").value * (rs.Fields("mqty1").value * -1)), 2)
                            fld = fld + 1
                        Else
                            ' For a non-negative total the price is amount divided by the
                            ' quantity, and the amount cell is mamt itself. Example: mamt 500 and
                            ' mqty1 10 give price 50 and amount 500.
                            tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mqty1").value, 2)
                            fld = fld + 1
                            tmpData(fld) = NumFormat(rs.Fields("mamt").value, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mamt").value), 2)
                            fld = fld + 1
                        End If
                    End If

                End If

                ' The alternate set starts by writing the aunit name into a cell of its own,
                ' before its quantity cells.
                If IsDBNull(rs.Fields("aqty1").value) = False Then
                    tmpData(fld) = rs.Fields("aunit").value
                    fld = fld + 1
                    ' The alternate quantity follows the same sign split as the main set: positive
                    ' to the ordered cell, negative negated to the adjusted cell.
                    If rs.Fields("aqty1").value > 0 Then
                        tmpData(fld) = NumFormat(rs.Fields("aqty1").value, 2)
                        If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                        Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("aqty1").value), 2)
                        fld = fld + 1
                    Else
                        tmpData(fld) = ""
                        fld = fld + 1
                    End If

                    If rs.Fields("aqty1").value < 0 Then
                        tmpData(fld) = NumFormat(rs.Fields("aqty1").value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                        Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("aqty1").value * -1), 2)
                        fld = fld + 1
                    Else
                        tmpData(fld) = ""
                        fld = fld + 1
                    End If

                    ' The alternate price divides aamt by aopqty for a negative quantity, or by
                    ' aqty1 otherwise.
                    If ReportFilters.Item(7) = "Y" Then
                        If rs.Fields("aqty1").value < 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("aamt").value / rs.Fields("aopqty").value, 2)
                            fld = fld + 1
                            tmpData(fld) = NumFormat(rs.Fields("aamt").value / rs.Fields("aopqty").value * (rs.Fields("aqty1").value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("aamt").value / rs.Fields("aopqty").value * (rs.Fields("aqty1").value * -1)), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = NumFormat(rs.Fields("aamt").value / rs.Fields("aqty1").value, 2)
                            fld = fld + 1
                            tmpData(fld) = NumFormat(rs.Fields("aamt").value, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("aamt").value), 2)
                            fld = fld + 1
                        End If
                    End If

                End If

                ' The sub set also writes its sunit name first, then its quantities using the same
                ' sign split.
                If IsDBNull(rs.Fields("sqty1").value) = False Then
                    tmpData(fld) = rs.Fields("sunit").value
                    fld = fld + 1
                    If rs.Fields("sqty1").value > 0 Then
                        tmpData(fld) = NumFormat(rs.Fields("sqty1").value, 2)
                        If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                        Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("sqty1").value), 2)
                        fld = fld + 1
                    Else
                        tmpData(fld) = ""
                        fld = fld + 1
                    End If
                    If rs.Fields("sqty1").value < 0 Then
                        tmpData(fld) = NumFormat(rs.Fields("sqty1").value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                        Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("sqty1").value * -1), 2)
                        fld = fld + 1
                    Else
                        tmpData(fld) = ""
                        fld = fld + 1
                    End If

                    ' The sub price and amount follow the main formulas, using samt, sopqty and
                    ' sqty1.
                    If ReportFilters.Item(7) = "Y" Then
                        If rs.Fields("sqty1").value < 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("samt").value / rs.Fields("sopqty").value, 2)
                            fld = fld + 1
                            tmpData(fld) = NumFormat(rs.Fields("samt").value / rs.Fields("sopqty").value * (rs.Fields("sqty1").value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("samt").value / rs.Fields("sopqty").value * (rs.Fields("sqty1").value * -1)), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = NumFormat(rs.Fields("samt").value / rs.Fields("sqty1").value, 2)
                            fld = fld + 1
                            tmpData(fld) = NumFormat(rs.Fields("samt").value, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("samt").value), 2)
                            fld = fld + 1
                        End If
                    End If
                End If


            ElseIf ReportFilters.Item(9) = "Both" Then

                ' In mode "Both", the AltUnit block writes a main set and then an alternate set,
                ' with no unit-name cells, in the same order as the headers.
                If UnitConfig.AltUnit = True Then

                    If IsDBNull(rs.Fields("mqty1").value) = False Then


                        If rs.Fields("mqty1").value > 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("mqty1").value, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mqty1").value), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = ""
                            fld = fld + 1
                        End If

                        If rs.Fields("mqty1").value < 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("mqty1").value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mqty1").value * -1), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = ""
                            fld = fld + 1
                        End If

                        ' The main price and amount logic here is the same as in mode "All", with
                        ' the same divisor chosen by sign.
                        If ReportFilters.Item(7) = "Y" Then
                            If rs.Fields("mqty1").value < 0 Then
                                tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mopqty").value, 2)
                                fld = fld + 1
                                tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mopqty").value * (rs.Fields("mqty1").value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                                Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mamt").value / rs.Fields("mopqty").value * (rs.Fields("mqty1").value * -1)), 2)
                                fld = fld + 1
                            Else
                                tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mqty1").value, 2)
                                fld = fld + 1
                                tmpData(fld) = NumFormat(rs.Fields("mamt").value, 2)
                                If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                                Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mamt").value), 2)
                                fld = fld + 1
                            End If
                        End If
                    End If

                    ' The alternate cells here skip the unit-name cell that mode "All" writes.
                    If IsDBNull(rs.Fields("aqty1").value) = False Then
                        If rs.Fields("aqty1").value > 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("aqty1").value, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("aqty1").value), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = ""
                            fld = fld + 1
                        End If

                        If rs.Fields("aqty1").value < 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("aqty1").value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("aqty1").value * -1), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = ""
                            fld = fld + 1
                        End If
                        ' The alternate price uses aopqty as divisor for negative totals, the same
                        ' as mode "All".
                        If ReportFilters.Item(7) = "Y" Then
                            If rs.Fields("aqty1").value < 0 Then
                                tmpData(fld) = NumFormat(rs.Fields("aamt").value / rs.Fields("aopqty").value, 2)
                                fld = fld + 1
                                tmpData(fld) = NumFormat(rs.Fields("aamt").value / rs.Fields("aopqty").value * (rs.Fields("aqty1").value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                                Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("aamt").value / rs.Fields("aopqty").value * (rs.Fields("aqty1").value * -1)), 2)
                                fld = fld + 1
                            Else
                                tmpData(fld) = NumFormat(rs.Fields("aamt").value / rs.Fields("aqty1").value, 2)
                                fld = fld + 1
                                tmpData(fld) = NumFormat(rs.Fields("aamt").value, 2)
                                If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                                Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("aamt").value), 2)
                                fld = fld + 1
                            End If
                        End If
                    End If

                End If

                ' The SubUnit block reads mqty1 again, so when both switches are on, the main
                ' figures are written and totalled a second time in later columns.
                If UnitConfig.SubUnit = True Then
                    If IsDBNull(rs.Fields("mqty1").value) = False Then

                        If rs.Fields("mqty1").value > 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("mqty1").value, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mqty1").value), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = ""
                            fld = fld + 1
                        End If

                        If rs.Fields("mqty1").value < 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("mqty1").value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mqty1").value * -1), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = ""
                            fld = fld + 1
                        End If
                        ' Because of that repeat, the footer entries for these later columns build
                        ' up their own copy of the main totals.
                        If ReportFilters.Item(7) = "Y" Then
                            If rs.Fields("mqty1").value < 0 Then
                                tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mopqty").value, 2)
                                fld = fld + 1
                                tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mopqty").value * (rs.Fields("mqty1").value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                                Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mamt").value / rs.Fields("mopqty").value * (rs.Fields("mqty1").value * -1)), 2)
                                fld = fld + 1
                            Else
                                tmpData(fld) = NumFormat(rs.Fields("mamt").value / rs.Fields("mqty1").value, 2)
                                fld = fld + 1
                                tmpData(fld) = NumFormat(rs.Fields("mamt").value, 2)
                                If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                                Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("mamt").value), 2)
                                fld = fld + 1
                            End If
                        End If
                    End If

                    ' The sub cells follow, with sqty1 split by sign like the others.
                    If IsDBNull(rs.Fields("sqty1").value) = False Then
                        If rs.Fields("sqty1").value > 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("sqty1").value, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("sqty1").value), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = ""
                            fld = fld + 1
                        End If

                        If rs.Fields("sqty1").value < 0 Then
                            tmpData(fld) = NumFormat(rs.Fields("sqty1").value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("sqty1").value * -1), 2)
                            fld = fld + 1
                        Else
                            tmpData(fld) = ""
                            fld = fld + 1
                        End If

                        ' The sub price and amount use samt with sopqty or sqty1 as divisor,
                        ' chosen by the sign of sqty1.
                        If ReportFilters.Item(7) = "Y" Then
                            If rs.Fields("sqty1").value < 0 Then
                                tmpData(fld) = NumFormat(rs.Fields("samt").value / rs.Fields("sopqty").value, 2)
                                fld = fld + 1
                                tmpData(fld) = NumFormat(rs.Fields("samt").value / rs.Fields("sopqty").value * (rs.Fields("sqty1").value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                                Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("samt").value / rs.Fields("sopqty").value * (rs.Fields("sqty1").value * -1)), 2)
                                fld = fld + 1
                            Else
                                tmpData(fld) = NumFormat(rs.Fields("samt").value / rs.Fields("sqty1").value, 2)
                                fld = fld + 1
                                tmpData(fld) = NumFormat(rs.Fields("samt").value, 2)
                                If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                                Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("samt").value), 2)
                                fld = fld + 1
                            End If
                        End If
                    End If
                End If

            Else
                ' The single-unit modes read the generic qty1, opqty and amt aliases, which both
                ' halves of the union provide.
                If IsDBNull(rs.Fields("qty1").value) = False Then
                    If rs.Fields("qty1").value > 0 Then
                        tmpData(fld) = NumFormat(rs.Fields("qty1").value, 2)
                        If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                        Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("qty1").value), 2)
                        fld = fld + 1
                    Else
                        tmpData(fld) = ""
                        fld = fld + 1
                    End If

                    If rs.Fields("qty1").value < 0 Then
                        tmpData(fld) = NumFormat(rs.Fields("qty1").value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                        Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("qty1").value * -1), 2)
                        fld = fld + 1
                    Else
                        tmpData(fld) = ""
                        fld = fld + 1
                    End If

                    ' For this branch the price and amount cells depend only on slot 7, not on any
                    ' unit switch.
                    If ReportFilters.Item(7) = "Y" Then
                        If rs.Fields("qty1").value < 0 Then
                            ' Example: amt 300 and opqty 6 give price 50. With qty1 -2 the amount
                            ' cell below becomes 100.
                            tmpData(fld) = NumFormat(rs.Fields("amt").value / rs.Fields("opqty").value, 2)
                            fld = fld + 1
                            ' A negative quantity writes an empty cell between the price and the
                            ' amount.
                            tmpData(fld) = ""
                            fld = fld + 1
                            tmpData(fld) = NumFormat(rs.Fields("amt").value / rs.Fields("opqty").value * (rs.Fields("qty1").value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            ' Here the amount is formatted before it is added. Example: 100 / 3 ×
                            ' 1 is added as its two-decimal text rather than the full fraction.
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(NumFormat(rs.Fields("amt").value / rs.Fields("opqty").value * (rs.Fields("qty1").value * -1), 2)), 2)
                            fld = fld + 1
                        Else
                            ' For a positive quantity the price is amt divided by qty1, and amt
                            ' itself is both the amount cell and the footer addition.
                            tmpData(fld) = NumFormat(rs.Fields("amt").value / rs.Fields("qty1").value, 2)
                            fld = fld + 1
                            tmpData(fld) = NumFormat(rs.Fields("amt").value, 2)
                            If Len(Trim(Throw_Total_Footer(fld))) = 0 Then Throw_Total_Footer(fld) = 0
                            Throw_Total_Footer(fld) = NumFormat(Throw_Total_Footer(fld) + CDbl(rs.Fields("amt").value), 2)
                            fld = fld + 1
                        End If
                    End If

                End If
            End If


            ' The first slot becomes the item text (the date) and the remaining slots become its
            ' subitems, in column order.
            tItems = New ListViewItem(tmpData)
            ' The tag joins vchcode, series and vchtype with ";" and ends with a trailing ";". For
            ' adjustment rows these are the adjusting voucher's values, delivered through the
            ' union under the first half's names.
            tItems.Tag = rs.Fields("vchcode").value & ";" & rs.Fields("series").value & ";" & rs.Fields("vchtype").value & ";"
            MastList.Items.Add(tItems)
            ' The next row is fetched last, so an abort check at the top of the loop never leaves
            ' a half-built item.
            rs.MoveNext()

        Loop
' Both the normal path and the early-exit jump end here, so the view settings and flag resets run
' on either path.
FinishList:
        ' Details view, grid lines and full-row selection are set again on every call, including
        ' calls that skipped the rebuild.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' reportAbort is left True after every run, so a later loop reads rows only if the flag is
        ' cleared first.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The progress bar is hidden whether the rows finished, were aborted or were never read.
        PrgressBar.Visible = False
        ' DoEvents lets the hidden bar and the filled list repaint before control returns to the
        ' caller.
        Application.DoEvents()

    End Sub

End Class
