' Fills a ListView with the report titled "Purchase w/o Orders", driven by positional entries in
' the caller's ReportFilters list. The method first picks column headers and header-label texts.
' It then concatenates one SQL statement whose inner select groups matching vchitemref rows and
' adds correlated quantity and amount sums. Finally it walks the returned recordset and writes one
' list item per record until AppGlobals.reportAbort is raised. The column layout, the select-list
' aliases and the order of each row's cells must stay in step, because one counter indexes both
' the row's cells and the caller's footer-total array.
Partial Public Class MixReport2

#Region "purchase w/o orders"
    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the itemcode scope (ALL, GROUP, ONE, SELECTED,
    ''' CATEGORY), with 1 and 2 as its names. Index 3 is the partycode scope, with 4 and 5. Index 6
    ''' is the MC scope, with 7 and 8. Index 9 is the bin scope (ALL, Under MC, ONE), with 10 and
    ''' 11. Indices 12 and 13 are the from and to dates, and 14 is the master1 column read as the
    ''' item name. Index 15 is the unit mode (All, Main, Alternate, Sub), 16 is "Y" for price and
    ''' amount, and 17 is "Due" for due-date filtering. A shorter list throws
    ''' ArgumentOutOfRangeException at the first missing index.
    ''' </summary>
    Public Sub loadPurcOrderWO(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' This check works as a toggle with the caller's ByRef ReportReload. When the refresh box
        ' is ticked and ReportReload is already True, nothing is built: the stop flags are raised
        ' and the progress bar hidden. Otherwise ReportReload is set to True and the report is
        ' built. Example: a first call with ReportReload False builds and leaves it True, so a
        ' second call with the box ticked takes this stop branch. Both operands of And are
        ' evaluated, which is harmless here because both are plain reads.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages, including the repaint of the now hidden
            ' progress bar, run before the method returns.
            Application.DoEvents()
        Else
            ' From here to the End If just before the list styling is the whole build. Setting
            ' ReportReload first means the caller sees True even if the build later throws.
            ReportReload = True
        LableHading.Text = "Purchase w/o Orders"
        ' Items and columns are both cleared so that a rebuild starts from an empty grid rather
        ' than appending to the previous run's rows and headers.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Throw_Total_Footer is handed to clr together with the header and footer labels before
        ' the row loop begins adding running totals into it.
        clr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        clr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' There are two column layouts. Scopes ALL, GROUP, SELECTED and CATEGORY include a Party
        ' Name column, while ONE and any unlisted value omit it. The row loop tests the same four
        ' values to decide whether it writes a party cell. If one test changes without the other,
        ' every later cell lands one column off.
        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            ' With unit mode All, the main, alternate and sub groups each get a quantity and a
            ' unit column, and also price and amount when index 16 is "Y". Worked count for the
            ' party layout with prices on: 4 leading columns plus 3 groups of 4 gives 16 columns,
            ' indices 0 to 15. That matches the sixteen ArrMain slots cleared per record.
            If ReportFilters(15) = "All" Then
                MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(16) = "Y" Then
                    ' Price and Amount are inserted directly after their quantity and unit pair,
                    ' not at the end. Toggling index 16 therefore shifts every later column by
                    ' two, and the row loop inserts or skips the same two cells at the same point.
                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("ALt. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(16) = "Y" Then
                    MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(16) = "Y" Then
                    MastList.Columns.Add("Sub. Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Every unit mode other than All lands here, including Main, Alternate and Sub.
                ' The query then supplies one quantity aliased qty1 and its unit aliased unit,
                ' which is what the loop's single-group branch reads.
                MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(16) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
        Else
            ' This layout has no party column: Date, Vch. No. and Item Details are followed by the
            ' same quantity groups. With mode All and prices on that makes 15 columns, indices 0
            ' to 14, and each quantity column sits one index lower than in the party layout.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            If ReportFilters(15) = "All" Then
                MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(16) = "Y" Then
                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("ALt. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(16) = "Y" Then
                    MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(16) = "Y" Then
                    MastList.Columns.Add("Sub. Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                If ReportFilters(16) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
        End If
        ' Header 2 shows index 0's scope together with the raw date strings from indices 12 and
        ' 13. ONE and CATEGORY both print the name held in index 2, and SELECTED matches no
        ' branch, so nothing is written to header 2 for it.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Accounts , From : " & ReportFilters(12) & " To : " & ReportFilters(13)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters(1) & " , From : " & ReportFilters(12) & " To : " & ReportFilters(13)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2) & " , From : " & ReportFilters(12) & " To : " & ReportFilters(13)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2) & " , From : " & ReportFilters(12) & " To : " & ReportFilters(13)
        End If
        ' Header 4 is built from index 3, which the query uses to filter partycode. Every branch
        ' appends the unit mode from index 15. ONE and CATEGORY both print index 5, and SELECTED
        ' writes nothing here.
        If ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "All Item , Unit : " & ReportFilters(15)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(4) & " , Unit : " & ReportFilters(15)
        ElseIf ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5) & " , Unit : " & ReportFilters(15)
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(5) & " , Unit : " & ReportFilters(15)
        End If
        ' Header 5 reflects the MC scope. Any value other than ALL or GROUP, SELECTED included,
        ' falls to the else branch and prints the MC name from index 8.
        If ReportFilters(6) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header5.Text = "MC Group Name : " & ReportFilters(7)
        Else
            Lbl_Header5.Text = "MC Name : " & ReportFilters(8)
        End If
        ' Header 3 reflects the bin scope and is written even when InventorySettings.EnableBin is
        ' False. The bin conditions in the query, by contrast, are added only when that setting is
        ' True.
        If ReportFilters(9) = "ALL" Then
            Lbl_Header3.Text = "All Bin"
        ElseIf ReportFilters(9) = "Under MC" Then
            Lbl_Header3.Text = "Under MC Name : " & ReportFilters(10)
        Else
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
        End If
        ' ArrMain holds one row's cell texts and is reused for every record. It has 41 slots, at
        ' most 16 are filled by the row code, and the whole array is given to the ListViewItem
        ' constructor.
        Dim ArrMain(40) As String
        Dim Lvi As ListViewItem
        ' Arr_Cnt is the running cell index for the current row. It is reset to 0 for each record
        ' and advanced once for every cell written, blank or not. It also indexes
        ' Throw_Total_Footer, so each footer total sits under the same column as the values it
        ' sums.
        Dim Arr_Cnt As Integer
        ' prevVchCode holds the previous record's vchcode so that consecutive rows of one voucher
        ' show date, voucher number and party only once. Starting at -1 makes the first record
        ' print them, as long as no vchcode equals -1.
        Dim prevVchCode As Long = -1
        ' main2qty is the SQL text assembled piece by piece. It is an outer select * over a
        ' derived table, and the inner select starts here with the grouped vchitemref columns plus
        ' three lookups: series from tran1 by vchcode, party name from master1 by partycode, and
        ' the item name. The item name comes from whichever master1 column index 14 names; that
        ' value is pasted in as a column name, so it must be a valid master1 column.
        Dim main2qty As String = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(14) & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        Dim Rs As ADODB.Recordset
        ' The block below appends the quantity, unit and amount subqueries. It branches on MC
        ' scope (index 6: ONE, GROUP, SELECTED, anything else), then on
        ' InventorySettings.EnableBin and the bin scope, then on unit mode. Mode All produces
        ' mqty1/munit, aqty1/aunit and sqty1/sunit, and the other modes produce qty1/unit. Each
        ' bin-scope branch then adds an amount subquery aliased amt.
        If ReportFilters(6) = "ONE" Then
            ' With bins enabled, the subqueries also apply the bin scope from index 9. With bins
            ' disabled (the Else further down), only the MC condition is applied. This matches the
            ' outer filter, which likewise adds bin conditions only when EnableBin is True.
            If InventorySettings.EnableBin = True Then
                If ReportFilters(9) = "ALL" Then
                    If ReportFilters(15) = "All" Then
                        ' Each quantity subquery is correlated only on itemcode. It sums Mainqty
                        ' over vchitemref rows with vchtype 13, rectype 18 and method 1 for the
                        ' same item, in the MC whose code MasterName2Code returns for index 8 with
                        ' type argument 11. It is not tied to the outer row's voucher or date
                        ' range, so every outer row of one item within this scope shows the same
                        ' sum.
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & " and  ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as mqty1,"
                        ' The unit name is a two-step lookup. The item's master1 row with
                        ' mastertype 6 supplies a code in column v1, and the name of the master1
                        ' row carrying that code is returned. Main units read v1, alternate units
                        ' v4 and sub units v8 throughout this method.
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    ' The amount subquery begins with a comma because the unit column before it
                    ' ends without one. It sums amount for the same item and MC but has no
                    ' method=1 condition, so it can include rows that the quantity sums leave out.
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0  ) as amt "
                ElseIf ReportFilters(9) = "Under MC" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & ") as amt "
                ElseIf ReportFilters(9) = "ONE" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where  ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & ") as clqty,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & ") as amt "
                End If
            Else
                If ReportFilters(15) = "All" Then
                    main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as mqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit ,"
                    main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as aqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                    main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as sqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                ElseIf ReportFilters(15) = "Main" Then
                    main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ElseIf ReportFilters(15) = "Alternate" Then
                    main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ElseIf ReportFilters(15) = "Sub" Then
                    main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                End If
                main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(8)), 11, 0) & " and ip.vchtype<>0  ) as amt "
            End If
        ElseIf ReportFilters(6) = "GROUP" Then
            If InventorySettings.EnableBin = True Then
                If ReportFilters(9) = "ALL" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit ,"
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0  ) as amt "
                ElseIf ReportFilters(9) = "Under MC" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit ,"
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & ") as amt "
                ElseIf ReportFilters(9) = "ONE" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & ") as amt "
                End If
            Else
                If ReportFilters(15) = "All" Then
                    main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as mqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as aqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                    main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as sqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                ElseIf ReportFilters(15) = "Main" Then
                    main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ElseIf ReportFilters(15) = "Alternate" Then
                    main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ElseIf ReportFilters(15) = "Sub" Then
                    main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                End If
                main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1)) and ip.vchtype<>0  ) as amt "
            End If
        ElseIf ReportFilters(6) = "SELECTED" Then
            If InventorySettings.EnableBin = True Then
                If ReportFilters(9) = "ALL" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0  ) as amt "
                ElseIf ReportFilters(9) = "Under MC" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit ,"
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & ") as amt "
                ElseIf ReportFilters(9) = "ONE" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & ") as amt "
                End If
            Else
                If ReportFilters(15) = "All" Then
                    main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as mqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit ,"
                    main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as aqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit ,"
                    main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as sqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                ElseIf ReportFilters(15) = "Main" Then
                    main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ElseIf ReportFilters(15) = "Alternate" Then
                    main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ElseIf ReportFilters(15) = "Sub" Then
                    main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                End If
                main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode in (" & AppGlobals.TempSelectedMC & ") and ip.vchtype<>0  ) as amt "
            End If
        Else
            If InventorySettings.EnableBin = True Then
                If ReportFilters(9) = "ALL" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit ,"
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit ,"
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0  ) as amt "
                ElseIf ReportFilters(9) = "Under MC" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & ") as amt "
                ElseIf ReportFilters(9) = "ONE" Then
                    If ReportFilters(15) = "All" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as mqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as aqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as sqty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                    ElseIf ReportFilters(15) = "Main" Then
                        main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Alternate" Then
                        main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ElseIf ReportFilters(15) = "Sub" Then
                        main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & "    and ip.method=1)as qty1,"
                        main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    End If
                    main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & ") as amt "
                End If
            Else
                ' With bins disabled and an MC scope other than ONE, GROUP or SELECTED, the sums
                ' have no MC condition at all. They then cover the item across every MC, unlike
                ' the bins-enabled ALL case, which is per row's MC.
                If ReportFilters(15) = "All" Then
                    main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as mqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as aqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                    main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as sqty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                ElseIf ReportFilters(15) = "Main" Then
                    main2qty = main2qty & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ElseIf ReportFilters(15) = "Alternate" Then
                    main2qty = main2qty & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ElseIf ReportFilters(15) = "Sub" Then
                    main2qty = main2qty & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.method=1)as qty1,"
                    main2qty = main2qty & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                End If
                main2qty = main2qty & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( " & 18 & ") " & "and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  ) as amt "
            End If
        End If
        ' The inner FROM clause limits source rows to rectype 18 and vchtype 13 within the
        ' inclusive range from indices 12 and 13. "Due" compares duedate, and any other value
        ' compares dated. CDate throws InvalidCastException if either index is not a readable
        ' date, and the CDateFmt result is concatenated as the SQL literal.
        If ReportFilters(17) = "Due" Then
            main2qty = main2qty & "  from vchitemref where rectype in( " & 18 & ") and vchtype in(13) and duedate>=" & CDateFmt(CDate(ReportFilters(12)), 0, False) & " and duedate<=" & CDateFmt(CDate(ReportFilters(13)), 0, False) & ""
        Else
            main2qty = main2qty & "  from vchitemref where rectype in( " & 18 & ") and vchtype in(13) and dated>=" & CDateFmt(CDate(ReportFilters(12)), 0, False) & " and dated<=" & CDateFmt(CDate(ReportFilters(13)), 0, False) & ""
        End If
        ' Index 0 filters the listed rows by itemcode. ALL adds nothing. GROUP uses bk's output
        ' followed by -1 as a parentgrp list. ONE compares with the MasterName2Code result for
        ' index 2 with type argument 6. SELECTED pastes AppGlobals.TempSelectedItem. CATEGORY
        ' matches mastercategory rows whose catecode is the type-121 code for index 2.
        If ReportFilters(0) = "ALL" Then
            main2qty = main2qty & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            main2qty = main2qty & " and  itemcode in (select code from master1 where parentgrp in (" & bk(CStr(ReportFilters(1))) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            main2qty = main2qty & " and itemcode = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            main2qty = main2qty & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            main2qty = main2qty & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 121, 0) & "))"
        End If
        ' Index 3 filters by partycode over master1 rows of mastertype 2. ONE matches index 5
        ' against either name or alias, doubling single quotes so a name containing an apostrophe
        ' stays inside its string literal. SELECTED pastes AppGlobals.TempSelectedAccount, and any
        ' other value, CATEGORY included, adds no party condition.
        If ReportFilters(3) = "ALL" Then
            main2qty = main2qty & ""
        ElseIf ReportFilters(3) = "GROUP" Then
            main2qty = main2qty & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & bc3(CStr(ReportFilters(4)), False) & "-1))"
        ElseIf ReportFilters(3) = "ONE" Then
            main2qty = main2qty & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )"
        ElseIf ReportFilters(3) = "SELECTED" Then
            main2qty = main2qty & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
        End If
        ' Bin conditions on the listed rows apply only when InventorySettings.EnableBin is True,
        ' mirroring the subquery branches. Under MC restricts mccode to the index-10 code, and ONE
        ' restricts Bincode to the index-11 code found with type argument 130.
        If InventorySettings.EnableBin = True Then
            If ReportFilters(9) = "ALL" Then
                main2qty = main2qty & ""
            ElseIf ReportFilters(9) = "Under MC" Then
                main2qty = main2qty & " and mccode = " & MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0) & " "
            ElseIf ReportFilters(9) = "ONE" Then
                main2qty = main2qty & " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0) & " "
            End If
        End If
        ' The outer MC filter repeats the subqueries' MC scope, so the listed rows and their sums
        ' come from the same MCs. ONE matches index 8 against name or alias with quotes doubled,
        ' as in the party filter.
        If ReportFilters(6) = "ALL" Then
            main2qty = main2qty & ""
        ElseIf ReportFilters(6) = "GROUP" Then
            main2qty = main2qty & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & bc(CStr(ReportFilters(7))) & "-1))"
        ElseIf ReportFilters(6) = "ONE" Then
            main2qty = main2qty & " and mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') )"
        ElseIf ReportFilters(6) = "SELECTED" Then
            main2qty = main2qty & " and mccode in (" & AppGlobals.TempSelectedMC & ")"
        End If
        ' Grouping by these ten columns merges rows that agree on item, reference, voucher, both
        ' dates, bin, MC and party into one outer row. Wrapping the inner select as derived table
        ' v lets ORDER BY use the computed alias Iname. Rows come out by item name, then refcode,
        ' then date, so rows of one voucher need not be adjacent, and the blanking of repeated
        ' voucher details applies only to neighbouring rows.
        main2qty = main2qty & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated"
        Rs = New ADODB.Recordset
        ' The recordset returned by RsQry.RunSqlQueryReturn replaces the one just created. From
        ' here Rs is read by field name, so every alias used below must exist in the select list
        ' built above: vchcode, dated, vchno, pname, Iname, series, amt and the unit-mode quantity
        ' and unit aliases.
        Rs = RsQry.RunSqlQueryReturn(main2qty, 1)
        Dim bki As Integer
        ' bki drives the progress bar. Example: with RecordCount 4, the first record sets the bar
        ' to 1/4 × 100 = 25 and the fourth to 100. bki is incremented only after the value is set,
        ' so the last record reaches exactly 100.
        bki = 1
        Do While Not Rs.EOF
            ' reportAbort is polled before each record. This method only ever sets it to True,
            ' both on the early stop and at the end, so the caller must clear it before a run or
            ' the loop exits before adding a row.
            If AppGlobals.reportAbort Then Exit Do
            PrgressBar.Value = ((bki / Rs.RecordCount) * 100)
            bki = bki + 1
            ' The sixteen slots of the widest layout are blanked for each record because ArrMain
            ' is reused across records and is passed whole to the list item.
            ArrMain(0) = ""
            ArrMain(1) = ""
            ArrMain(2) = ""
            ArrMain(3) = ""
            ArrMain(4) = ""
            ArrMain(5) = ""
            ArrMain(6) = ""
            ArrMain(7) = ""
            ArrMain(8) = ""
            ArrMain(9) = ""
            ArrMain(10) = ""
            ArrMain(11) = ""
            ArrMain(12) = ""
            ArrMain(13) = ""
            ArrMain(14) = ""
            ArrMain(15) = ""
            Arr_Cnt = 0
            ' Each row is written cell by cell in exactly the header order set at the top. This
            ' four-scope test must match the one that chose the layout, otherwise every cell after
            ' the voucher details shifts by one column.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                ' Date, voucher number and party are written only when vchcode differs from the
                ' previous record. Otherwise three blanks keep the item and quantity cells under
                ' their headers. Example: consecutive records with vchcode 7, 7, 9 show voucher
                ' details on the first and third rows only.
                If prevVchCode <> Rs.Fields("vchcode").Value Then
                    ' When AppGlobals.Comp_CompanyDateType equals chkAD, the date cell uses
                    ' ConvertDatetoString. Otherwise it uses the day-month-four-digit-year pattern
                    ' with hyphens.
                    If AppGlobals.Comp_CompanyDateType = chkAD Then
                        ArrMain(Arr_Cnt) = ConvertDatetoString(Rs.Fields("dated").Value)
                    Else
                        ArrMain(Arr_Cnt) = Format((Rs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    Arr_Cnt = Arr_Cnt + 1
                    ArrMain(Arr_Cnt) = Trim(Rs.Fields("vchno").Value)
                    Arr_Cnt = Arr_Cnt + 1
                    ArrMain(Arr_Cnt) = Rs.Fields("pname").Value
                    Arr_Cnt = Arr_Cnt + 1
                Else
                    ArrMain(Arr_Cnt) = ""
                    Arr_Cnt = Arr_Cnt + 1
                    ArrMain(Arr_Cnt) = ""
                    Arr_Cnt = Arr_Cnt + 1
                    ArrMain(Arr_Cnt) = ""
                    Arr_Cnt = Arr_Cnt + 1
                End If
                ' prevVchCode is updated after the comparison so that the next record is compared
                ' with this one, whichever branch was taken.
                prevVchCode = Rs.Fields("vchcode").Value
                ArrMain(Arr_Cnt) = Rs.Fields("Iname").Value
                Arr_Cnt = Arr_Cnt + 1
                If ReportFilters(15) = "All" Then
                    ' SUM over no matching rows yields NULL. The quantity, unit and, with prices
                    ' on, price and amount cells are then left blank and the footer is not
                    ' touched. Arr_Cnt still advances by the same 2 or 4 cells, so the following
                    ' groups stay under their headers.
                    If Not IsDBNull(Rs.Fields("mqty1").Value) Then
                        ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("mqty1").Value), 2)
                        ' An empty footer slot is set to 0 first so that CDbl has a number to
                        ' parse. The running total is then stored back as the text FormatDec
                        ' returns for 2 decimals. Example: a slot holding 10.50 plus a quantity of
                        ' 4.25 becomes 14.75.
                        If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                        Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("mqty1").Value), 2)
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = Rs.Fields("munit").Value
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ' The price cell is derived, not read: amt divided by this group's
                            ' quantity. Example: amt 500 and mqty1 4 give 125, formatted to 2
                            ' decimals. Each group divides the same amt by its own quantity, so
                            ' the main, alternate and sub prices differ while their amount cells
                            ' repeat one value.
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value / Rs.Fields("mqty1").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                            ' The same amt is added into the footer slot under each group's Amount
                            ' column. With mode All and prices on, footer slots 7, 11 and 15 each
                            ' accumulate amt on their own.
                            Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("amt").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    Else
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    End If
                    ' The alternate group repeats the pattern with aqty1 and aunit. In the party
                    ' layout with prices on it fills indices 8 to 11, and its quantity and amount
                    ' totals go to footer slots 8 and 11.
                    If Not IsDBNull(Rs.Fields("aqty1").Value) Then
                        ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                        Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("aqty1").Value), 2)
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = Rs.Fields("aunit").Value
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value / Rs.Fields("aqty1").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                            Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("amt").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    Else
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    End If
                    ' The sub group reads sqty1 and sunit and, with prices on, fills indices 12 to
                    ' 15. That is the last slot cleared at the start of each record.
                    If Not IsDBNull(Rs.Fields("sqty1").Value) Then
                        ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                        Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("sqty1").Value), 2)
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = Rs.Fields("sunit").Value
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value / Rs.Fields("sqty1").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                            Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("amt").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    Else
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    End If
                Else
                    ' Modes Main, Alternate and Sub all read qty1 and unit. In the party layout
                    ' with prices on they fill indices 4 to 7, so the footer totals sit at slots 4
                    ' and 7.
                    If Not IsDBNull(Rs.Fields("qty1").Value) Then
                        ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                        Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("qty1").Value), 2)
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = Rs.Fields("unit").Value
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value / Rs.Fields("qty1").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                            Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("amt").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    Else
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    End If
                End If
            Else
                If prevVchCode <> Rs.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = chkAD Then
                        ArrMain(Arr_Cnt) = ConvertDatetoString(Rs.Fields("dated").Value)
                    Else
                        ArrMain(Arr_Cnt) = Format((Rs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    Arr_Cnt = Arr_Cnt + 1
                    ArrMain(Arr_Cnt) = Trim(Rs.Fields("vchno").Value)
                    Arr_Cnt = Arr_Cnt + 1
                Else
                    ArrMain(Arr_Cnt) = ""
                    Arr_Cnt = Arr_Cnt + 1
                    ArrMain(Arr_Cnt) = ""
                    Arr_Cnt = Arr_Cnt + 1
                End If
                prevVchCode = Rs.Fields("vchcode").Value
                ArrMain(Arr_Cnt) = Rs.Fields("Iname").Value
                Arr_Cnt = Arr_Cnt + 1
                ' Mode All without the party column places main at indices 3 to 6, alternate at 7
                ' to 10 and sub at 11 to 14 when prices are on. Without prices each group takes
                ' two cells: 3 to 4, 5 to 6 and 7 to 8.
                If ReportFilters(15) = "All" Then
                    If Not IsDBNull(Rs.Fields("mqty1").Value) Then
                        ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("mqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                        Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("mqty1").Value), 2)
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = Rs.Fields("munit").Value
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value / Rs.Fields("mqty1").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                            Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("amt").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    Else
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    End If
                    If Not IsDBNull(Rs.Fields("aqty1").Value) Then
                        ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                        Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("aqty1").Value), 2)
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = Rs.Fields("aunit").Value
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value / Rs.Fields("aqty1").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                            Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("amt").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    Else
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    End If
                    If Not IsDBNull(Rs.Fields("sqty1").Value) Then
                        ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                        Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("sqty1").Value), 2)
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = Rs.Fields("sunit").Value
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value / Rs.Fields("sqty1").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                            Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("amt").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    Else
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    End If
                Else
                    ' In the single-group case without the party column, quantity, unit, price and
                    ' amount take indices 3 to 6, so the footer totals land in slots 3 and 6.
                    If Not IsDBNull(Rs.Fields("qty1").Value) Then
                        ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                        Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("qty1").Value), 2)
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = Rs.Fields("unit").Value
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value / Rs.Fields("qty1").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = FormatDec(CDbl(Rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(Arr_Cnt))) = 0 Then Throw_Total_Footer(Arr_Cnt) = 0
                            Throw_Total_Footer(Arr_Cnt) = FormatDec(CDbl(Throw_Total_Footer(Arr_Cnt)) + CDbl(Rs.Fields("amt").Value), 2)
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    Else
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        ArrMain(Arr_Cnt) = ""
                        Arr_Cnt = Arr_Cnt + 1
                        If ReportFilters(16) = "Y" Then
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                            ArrMain(Arr_Cnt) = ""
                            Arr_Cnt = Arr_Cnt + 1
                        End If
                    End If
                End If
            End If
            ' The ListViewItem takes ArrMain's entries in order: the first becomes the item text
            ' and the rest become subitems under the following columns.
            Lvi = New ListViewItem(ArrMain)
            ' The tag is a semicolon-joined string of vchcode, the tran1 series and the literal
            ' 13, with a trailing semicolon. Anything that splits it relies on that field order.
            Lvi.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("series").Value & ";" & "13" & ";"
            MastList.Items.Add(Lvi)
            ' MoveNext must stay the last step of the loop body. Without it the loop would repeat
            ' the same record forever.
            Rs.MoveNext()
        Loop
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' AlternateListColor is called with the key "PurcOrderWO" only after all rows are added,
        ' so it sees the complete list.
        AlternateListColor("PurcOrderWO", MastList)
        ' Both flags are raised at the end of every path through this method.
        ' AppGlobals.reportAbort is therefore True when it returns, and the next run's loop
        ' depends on the caller clearing it.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' Hiding the bar and calling DoEvents lets the form repaint the finished list and the
        ' hidden bar before control returns to the caller.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
#End Region


End Class
