' Builds the detailed pending-indent listing for purchase requisitions in a ListView. It lays out
' columns from the unit-mode and price flags in ReportFilters, then composes one SQL text of two
' UNION ALL halves: method 1 rows limited to voucher type 31, and method 2 rows. It runs that text
' through QueryExecutor and turns each returned row into one list item. Per-column totals are
' added into the caller's Throw_Total_Footer array by column index, so the column layout, the cell
' order of each row and the footer slots must stay in step. ReportReload and
' AppGlobals.reportAbort carry state between successive calls, and NameColumnIdentifier screens
' the caller-chosen name column before it is spliced into the SQL.
Imports System.Data.SQLite
Imports System.Management
Imports ADODB
Imports System.Math
Partial Public Class MixReport2
    ''' <summary>
    ''' Fills MastList and the header labels from ReportFilters. Its slots are read as follows: 0 is
    ''' the MC name (resolved with master type 11), 1 the item name (type 6), 2 the bin name (type
    ''' 130), 3 the series name or "--All Series--", 4 and 5 the inclusive from and to dates, 6 the
    ''' name column used for party and item names, 7 the unit mode ("All", "Main", "Alternate" or
    ''' "Sub") and 8 "Y" to add price and amount columns. ReportReload is ByRef so the caller sees
    ''' the flag this call sets.
    ''' </summary>
    Public Sub loadPendingIndentReportPurReqdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar _
                                         , ByRef MastList As ListView, ByRef ReportFilters As ArrayList _
                                         , ByRef Throw_Total_Footer() As String _
                                         , ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label _
                                         , ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label _
                                         , ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String _
                                         , ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A checked refresh box on a call made after a previous load (ReportReload already True)
        ' runs no query. It only raises the shared abort flag that the row loop checks before each
        ' row, then falls through to the closing lines that set the list view style.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' Hides the progress bar and lets pending UI messages run so the change shows at once;
            ' tmpentercnt is set True here and nowhere else in this method.
            AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()

        Else
            ' Marking the report as loaded means the next call with the refresh box checked takes
            ' the abort branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Pending Indent Report(Purchase Req.) - Details"

            ' Both items and columns are removed because the column set depends on the unit mode
            ' and price flag, which can differ from the previous load.
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            ' The row loop adds onto whatever Throw_Total_Footer holds and treats a blank slot as
            ' zero, so this reset runs before any row is read.
            clearheader_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1 _
                               , Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clearheader_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1 _
                               , Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first five columns (slots 0 to 4) are fixed: date, due date, voucher number,
            ' voucher type and item name. Every row writes its cells in this same order.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            ' All mode shows main, alternate and sub units side by side, each as unit, ordered
            ' quantity and, with prices on, price. Totals: All with prices gives 21 columns, All
            ' without gives 14, a single unit with prices gives 11 and without gives 8.
            If ReportFilters.Item(7) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                ' Each Price column sits directly after the quantity it prices, so the row loop
                ' writes a price cell right after each quantity cell only when slot 8 is "Y".
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 150, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            Else
                ' Outside All mode only one unit triple is shown, whichever of Main, Alternate or
                ' Sub was chosen; the query emits the matching qty1 and unit columns.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If

            ' Adjusted columns receive quantities only from rows whose sum is negative; there is
            ' one per unit in All mode, each optionally followed by a carried price.
            If ReportFilters.Item(7) = "All" Then
                MastList.Columns.Add("Adj Main Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj Alt. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj Sub. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If
            ' Amount is always the last column and exists only with prices on, so it is the last
            ' cell each row writes.
            If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            ' Header labels echo the chosen unit mode, item and MC names straight from the filter
            ' slots, without resolving them to codes.
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(7) & ""
            Lbl_Header4.Text = "Item Name : " & "" & ReportFilters.Item(1)
            Lbl_Header5.Text = "MC Name : " & "" & ReportFilters.Item(0)
            ' The bin name header is shown only when bin tracking is enabled, although the query
            ' below filters on the bin code in either case.
            If CompBinMngTrac.EnableBin = True Then

                Lbl_Header3.Text = "Bin Name : " & "" & ReportFilters.Item(2)
            End If

            ' Row buffer reused for every list item; it has 41 slots, and the widest layout (All
            ' mode with prices) writes slots 0 to 20.
            Dim itmArr(40) As String
            Dim lvitm As ListViewItem
            Dim j As Integer
            ' These hold the previous listed row's keys for the repeat-suppression checks.
            ' Starting at -1 makes the first row's comparisons differ unless a code is -1, so the
            ' first row shows its voucher and item cells.
            Dim itmcd As Long = -1
            Dim acccd As Long = -1
            Dim sqa As String
            ' The name column comes from the caller and is spliced into the SQL as an identifier.
            ' NameColumnIdentifier throws ArgumentException before any query is built if the value
            ' is empty, starts with a digit or holds anything but letters, digits and underscores.
            Dim nameColumn As String = NameColumnIdentifier(CStr(ReportFilters.Item(6)))


            ' First half of the UNION ALL: the base columns common to both halves, plus bin, MC,
            ' series, party and item names looked up per row. The aliases here (series, pname,
            ' Iname) are the names the row loop reads.
            sqa = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & nameColumn & " from master1 as m where m.code=vchitemref.partycode) as pname,(select " & nameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ' The unit mode decides which quantity and unit columns follow. All mode adds six
            ' (mqty1, munit, aqty1, aunit, sqty1, sunit); the other modes add two (qty1, unit),
            ' and the second half must repeat the same choice.
            If ReportFilters.Item(7) = "All" Then
                ' Each quantity subquery is correlated on the current row's itemcode and refcode
                ' and repeats the MC, bin and item filters. The sum therefore covers every method
                ' 1, voucher type 31, record type 38 line sharing that reference within the date
                ' range, not only the grouped row. The unqualified itemcode inside resolves to ip,
                ' the nearest table in scope.
                sqa = sqa & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                ' Both bounds are inclusive, and subqueries always convert the filter dates with
                ' CDate, unlike the outer filter of this half, which depends on the company date
                ' type.
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "   ) as mqty1,"
                ' Unit names come from the item's master row: v1 holds the code used for the main
                ' unit, v4 the alternate and v8 the sub unit, and each code is resolved to a name
                ' in master1.
                sqa = sqa & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                ' The alternate sum uses the same correlation and filters as the main sum above,
                ' only over AltQty; the row loop reads it as aqty1.
                sqa = sqa & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as aqty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

                ' The sub sum uses the same correlation and filters over SubQty and is read as
                ' sqty1.
                sqa = sqa & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as sqty1,"
                ' There is no trailing comma here: the amt column appended next starts with its
                ' own comma, so every unit-mode branch must end without one.
                sqa = sqa & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

            ElseIf ReportFilters.Item(7) = "Main" Then
                ' The single-unit modes emit the pair qty1 and unit, choosing Mainqty with v1,
                ' AltQty with v4 or SubQty with v8. The query text is well formed only when slot 7
                ' holds one of the four modes tested here.
                sqa = sqa & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as qty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

            ElseIf ReportFilters.Item(7) = "Alternate" Then
                ' Alternate mode maps AltQty to qty1 and the v4 unit to unit, so the row loop
                ' handles it exactly like Main.
                sqa = sqa & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as qty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

            ElseIf ReportFilters.Item(7) = "Sub" Then
                ' Sub mode maps SubQty to qty1 and the v8 unit to unit.
                sqa = sqa & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as qty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            ' amt sums amount over the same method 1, voucher type 31, record type 38 lines for
            ' this item and reference. It is the numerator of every price the row loop computes
            ' and the value shown in the Amount cell for non-negative rows.
            sqa = sqa & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.refcode=vchitemref.refcode and ip.method=1 "
            sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
            sqa = sqa & "  ) as amt"
            ' Outer filter of the first half: only method 1, voucher type 31, record type 38 lines
            ' for the chosen bin, MC and item. Each name is turned into a code by MasterName2Code
            ' with the same type numbers used in the lookups above.
            sqa = sqa & "  from vchitemref where vchtype in(31) and method=1 and Bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & "  and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and rectype = " & 38 & " "
            ' Only this outer date filter changes with the company date type: under
            ' compdatetypeprev the bounds go through ADDate before DateForSql, while every
            ' subquery and the whole second half use CDate.
            If AppGlobals.Comp_CompanyDateType = compdatetypeprev Then
                sqa = sqa & "  and dated>=" & DateForSql(ADDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & DateForSql(ADDate(ReportFilters.Item(5)), 0, False) & "  "
            Else
                sqa = sqa & "  and dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
            End If

            ' Appending an empty string leaves the query unchanged for all series. Any other value
            ' limits rows to vouchers whose tran1 series code matches the name resolved with type
            ' 12.
            If ReportFilters.Item(3) = "--All Series--" Then
                sqa = sqa & ""
            Else
                sqa = sqa & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(3), 12) & ")  "
            End If
            ' Grouping collapses outer lines that share item, reference, voucher, dates, bin, MC
            ' and party into one row. The quantities come from correlated subqueries, so grouping
            ' changes only the row count, not the sums.
            sqa = sqa & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode"
            ' UNION ALL keeps duplicate rows. It also needs both halves to produce the same number
            ' of columns in the same order, which holds only because the same unit-mode branch is
            ' chosen in each half.
            sqa = sqa & " union all "
            ' Second half: the same base columns for method 2 lines, so both halves line up column
            ' for column.
            sqa = sqa & " select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & nameColumn & " from master1 as m where m.code=vchitemref.partycode) as pname,(select " & nameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            If ReportFilters.Item(7) = "All" Then
                ' Method 2 quantity sums drop the vchtype in(31) test and keep only ip.vchtype<>0,
                ' so they cover any non-zero voucher type for the same item and reference.
                sqa = sqa & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as mqty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                sqa = sqa & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as aqty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                ' The clause appended next begins with spaces, so the missing space after method=2
                ' still yields valid SQL text.
                sqa = sqa & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2"
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as sqty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

            ElseIf ReportFilters.Item(7) = "Main" Then
                ' The single-unit branches of this half mirror the first half's, differing only in
                ' method=2 and the missing voucher type limit.
                sqa = sqa & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as qty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

            ElseIf ReportFilters.Item(7) = "Alternate" Then
                sqa = sqa & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as qty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(7) = "Sub" Then
                sqa = sqa & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
                sqa = sqa & "  ) as qty1,"
                sqa = sqa & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            ' In this method 2 half, amt still sums method 1, voucher type 31 lines for the same
            ' item and reference, so prices for these rows are derived from method 1 amounts.
            sqa = sqa & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.refcode=vchitemref.refcode and ip.method=1 "
            sqa = sqa & "  and ip.dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
            sqa = sqa & "  ) as amt"
            ' Outer rows of this half are method 2 lines with no voucher type limit, and the date
            ' bounds appended next use CDate whatever the company date type.
            sqa = sqa & "  from vchitemref where method=2 and Bincode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & "  and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and rectype = " & 38 & " "
            sqa = sqa & "  and dated>=" & DateForSql(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & DateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "

            If ReportFilters.Item(3) = "--All Series--" Then
                sqa = sqa & ""
            Else
                ' The series filter is applied to this half as well; a change to one half's
                ' filtering usually needs the same change in the other.
                sqa = sqa & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(3), 12) & ")  "
            End If
            ' The grouping list matches the first half so both halves return rows at the same
            ' grain.
            sqa = sqa & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode"
            Dim rs As New ADODB.Recordset
            ' The loop reads the recordset's columns by the aliases set above and uses its
            ' RecordCount for progress, so renaming an alias must be matched in the loop.
            rs = QueryExecutor.RunSqlQueryReturn(sqa, 1)
            Dim rcnt As Integer
            ' Starts at 1 so the first row already shows progress. With 3 records the bar reads
            ' 33, 67 and 100 once the Double result is converted to the bar's integer Value.
            rcnt = 1
            ' Per-unit prices (amt divided by the unit's quantity) that live across rows. They are
            ' set only when a non-negative row is listed with prices on and are reused as the
            ' price of later negative rows, whatever item those rows belong to. Outside All mode
            ' only m_Mtotal is used.
            Dim m_Mtotal As Double = 0
            Dim m_Atotal As Double = 0
            Dim m_Stotal As Double = 0
            While Not rs.EOF
                ' Checked before each row, so raising AppGlobals.reportAbort elsewhere stops the
                ' load after the current row. The flag must be False on entry, because the closing
                ' lines of this method leave it True.
                If AppGlobals.reportAbort = True Then Exit While
                ' Progress is the share of rows reached: with 4 records it moves 25, 50, 75, 100.
                PrgressBar.Value = ((rcnt / rs.RecordCount) * 100)
                rcnt = rcnt + 1

                ' Slots 0 to 15 are blanked so cells a row does not write, such as the item cells
                ' when the item check suppresses them, do not show the previous row's text.
                itmArr(0) = ""
                itmArr(1) = ""
                itmArr(2) = ""
                itmArr(3) = ""
                itmArr(4) = ""
                itmArr(5) = ""
                itmArr(6) = ""
                itmArr(7) = ""
                itmArr(8) = ""
                itmArr(9) = ""
                itmArr(10) = ""
                itmArr(11) = ""
                itmArr(12) = ""
                itmArr(13) = ""
                itmArr(14) = ""
                itmArr(15) = ""
                ' varqty stays -1 unless a quantity sum shown by the current unit mode is zero. A
                ' zero row is neither listed nor allowed to change acccd and itmcd.
                Dim varqty As Long = -1
                If ReportFilters.Item(7) = "All" Then
                    ' In All mode a zero in any one of the three sums drops the whole row, even
                    ' when the other two are not zero. For example, mqty1 10, aqty1 0 and sqty1 2
                    ' is not listed. This keeps every later division by aqty1 or sqty1 off zero.
                    If rs.Fields("mqty1").Value = 0 Or rs.Fields("aqty1").Value = 0 Or rs.Fields("sqty1").Value = 0 Then
                        varqty = 0
                    End If
                Else
                    If rs.Fields("qty1").Value = 0 Then
                        varqty = 0
                    End If
                End If
                ' j is the column cursor: each cell written advances it by one. Each blank branch
                ' writes the same number of cells as its filled counterpart, so later cells stay
                ' under their headers and footer slots.
                j = 0
                If varqty <> 0 Then
                    ' Voucher cells are filled only when this row's vchcode differs from acccd,
                    ' which holds the previous listed row's refcode. Otherwise the other branch
                    ' writes four blanks, so the item cells still start at slot 4.
                    If acccd <> rs.Fields("vchcode").Value Then
                        ' Under compdatetypeprev the stored date is shown through BSDate;
                        ' otherwise it is formatted as day-month-year with dashes. The due date
                        ' below follows the same rule.
                        If AppGlobals.Comp_CompanyDateType = compdatetypeprev Then
                            itmArr(j) = BSDate(rs.Fields("dated").Value)
                        Else
                            itmArr(j) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        j = j + 1
                        If AppGlobals.Comp_CompanyDateType = compdatetypeprev Then
                            itmArr(j) = BSDate(rs.Fields("duedate").Value)
                        Else
                            itmArr(j) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                        End If

                        j = j + 1
                        ' Voucher numbers are trimmed, so padded values from the database do not
                        ' affect the cell text.
                        itmArr(j) = Trim(rs.Fields("vchno").Value)
                        j = j + 1
                        ' The numeric voucher type is shown as the short name
                        ' MasterData.Vchtype2ShortName returns for it.
                        itmArr(j) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                        j = j + 1

                        ' Item and all quantity, price and amount cells are written only when
                        ' itmcd, which holds the previous listed row's partycode, differs from
                        ' this row's itemcode. When they match, the row shows only its voucher
                        ' cells.
                        If itmcd <> rs.Fields("itemcode").Value Then
                            itmArr(j) = rs.Fields("Iname").Value
                            j = j + 1
                            If ReportFilters.Item(7) = "All" Then
                                ' In All mode the sign of mqty1 alone picks the path for all three
                                ' units. A non-negative mqty1 puts all three sums in the ordered
                                ' columns; a negative one puts all three, negated, in the adjusted
                                ' columns, whatever the signs of aqty1 and sqty1.
                                If rs.Fields("mqty1").Value >= 0 Then
                                    If Not IsDBNull(rs.Fields("mqty1").Value) Then
                                        itmArr(j) = rs.Fields("munit").Value
                                        j = j + 1
                                        itmArr(j) = GetDecimalString(rs.Fields("mqty1").Value, 2)
                                        ' Footer totals are kept as text in the slot matching this
                                        ' cell's column, and a blank slot starts at 0. For
                                        ' example, 10 from one row and 4.5 from the next leave the
                                        ' main quantity slot (6) holding the text for 14.5. Each
                                        ' step parses the stored text back with CDbl.
                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mqty1").Value), 2)
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            ' Price is amt divided by the quantity, and it is
                                            ' remembered for later negative rows. For example, amt
                                            ' 250 over mqty1 10 gives 25. The zero-row skip above
                                            ' ensures the divisor is not zero here.
                                            m_Mtotal = rs.Fields("amt").Value / rs.Fields("mqty1").Value
                                            itmArr(j) = GetDecimalString(rs.Fields("amt").Value / rs.Fields("mqty1").Value, 2)
                                            j = j + 1
                                        End If

                                    Else
                                        ' A null main sum still writes unit, quantity and, with
                                        ' prices, price blanks, so the alternate and sub cells
                                        ' stay in their columns.
                                        itmArr(j) = ""
                                        j = j + 1
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If

                                    End If

                                    ' The alternate block repeats the main pattern with aunit,
                                    ' aqty1 and m_Atotal. With prices on, its quantity lands in
                                    ' slot 9 and adds into footer slot 9.
                                    If Not IsDBNull(rs.Fields("aqty1").Value) Then
                                        itmArr(j) = rs.Fields("aunit").Value
                                        j = j + 1
                                        itmArr(j) = GetDecimalString(rs.Fields("aqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("aqty1").Value), 2)
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            ' For example, amt 250 over aqty1 5 gives an alternate
                                            ' price of 50, which is kept for later negative rows.
                                            m_Atotal = rs.Fields("amt").Value / rs.Fields("aqty1").Value
                                            itmArr(j) = GetDecimalString(rs.Fields("amt").Value / rs.Fields("aqty1").Value, 2)
                                            j = j + 1
                                        End If
                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If

                                    End If

                                    ' The sub block repeats the pattern with sunit, sqty1 and
                                    ' m_Stotal. With prices on, its quantity is slot 12.
                                    If Not IsDBNull(rs.Fields("sqty1").Value) Then
                                        itmArr(j) = rs.Fields("sunit").Value
                                        j = j + 1
                                        itmArr(j) = GetDecimalString(rs.Fields("sqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("sqty1").Value), 2)
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            m_Stotal = rs.Fields("amt").Value / rs.Fields("sqty1").Value
                                            itmArr(j) = GetDecimalString(rs.Fields("amt").Value / rs.Fields("sqty1").Value, 2)
                                            j = j + 1
                                        End If
                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If
                                Else
                                    ' A negative mqty1 keeps the three unit names but leaves the
                                    ' ordered quantity and price cells blank; the quantities
                                    ' appear in the adjusted columns instead.
                                    itmArr(j) = rs.Fields("munit").Value
                                    j = j + 1
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                    itmArr(j) = rs.Fields("aunit").Value
                                    j = j + 1
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                    itmArr(j) = rs.Fields("sunit").Value
                                    j = j + 1
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                End If

                            Else
                                ' Single-unit mode follows the same split on the sign of qty1,
                                ' writing one unit, quantity and optional price triple to slots 5,
                                ' 6 and 7.
                                If rs.Fields("qty1").Value >= 0 Then
                                    If Not IsDBNull(rs.Fields("qty1").Value) Then
                                        itmArr(j) = rs.Fields("unit").Value
                                        j = j + 1
                                        itmArr(j) = GetDecimalString(rs.Fields("qty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value), 2)

                                        j = j + 1
                                        ' In single-unit mode the price always goes to m_Mtotal,
                                        ' whichever unit is chosen, and that is the value later
                                        ' negative rows reuse.
                                        If ReportFilters.Item(8) = "Y" Then
                                            m_Mtotal = rs.Fields("amt").Value / rs.Fields("qty1").Value
                                            itmArr(j) = GetDecimalString(rs.Fields("amt").Value / rs.Fields("qty1").Value, 2)
                                            j = j + 1
                                        End If
                                    End If

                                Else
                                    ' A negative qty1 shows the unit name with blank ordered
                                    ' quantity and price; its negated value goes to the adjusted
                                    ' cell next.
                                    itmArr(j) = rs.Fields("unit").Value
                                    j = j + 1
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                End If
                            End If
                            ' Adjusted cells are filled only for a negative main sum, and the
                            ' value shown and totalled is that sum negated. A sum of -4 shows 4
                            ' and adds 4 to its footer slot (slot 14 in All mode with prices).
                            If ReportFilters.Item(7) = "All" Then
                                If rs.Fields("mqty1").Value < 0 Then
                                    If Not IsDBNull(rs.Fields("mqty1").Value) Then
                                        itmArr(j) = GetDecimalString(rs.Fields("mqty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mqty1").Value * -1), 2)

                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            ' The adjusted price is not computed from this row: it
                                            ' is the latest m_Mtotal set by an earlier
                                            ' non-negative row, or 0 if none has been listed yet.
                                            itmArr(j) = GetDecimalString(m_Mtotal, 2)
                                            j = j + 1
                                        End If
                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If

                                    ' Alternate and sub adjusted cells follow the main one, each
                                    ' negated and totalled into its own slot, each followed by its
                                    ' carried price when prices are on.
                                    If Not IsDBNull(rs.Fields("aqty1").Value) Then
                                        itmArr(j) = GetDecimalString(rs.Fields("aqty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("aqty1").Value * -1), 2)

                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = GetDecimalString(m_Atotal, 2)
                                            j = j + 1
                                        End If
                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If

                                    If Not IsDBNull(rs.Fields("sqty1").Value) Then
                                        itmArr(j) = GetDecimalString(rs.Fields("sqty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("sqty1").Value * -1), 2)

                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = GetDecimalString(m_Stotal, 2)
                                            j = j + 1
                                        End If
                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If
                                Else
                                    ' A non-negative main sum leaves all adjusted cells blank,
                                    ' still writing one cell per column so the Amount cell lands
                                    ' in the last slot.
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                End If
                            Else
                                ' In single-unit mode the adjusted cell shows qty1 negated,
                                ' followed by the carried m_Mtotal when prices are on.
                                If rs.Fields("qty1").Value < 0 Then

                                    If Not IsDBNull(rs.Fields("qty1").Value) Then
                                        itmArr(j) = GetDecimalString(rs.Fields("qty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value * -1), 2)

                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = GetDecimalString(m_Mtotal, 2)
                                            j = j + 1
                                        End If
                                    End If

                                Else
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                End If
                            End If
                            ' The Amount cell is the last one written and exists only with prices
                            ' on. Its value depends on the same sign test as the quantity cells.
                            If ReportFilters.Item(8) = "Y" Then
                                If ReportFilters.Item(7) = "All" Then
                                    If rs.Fields("mqty1").Value < 0 Then
                                        ' For a negative sum the amount is the carried price times
                                        ' the negated quantity. For example, m_Mtotal 25 and mqty1
                                        ' -4 give 100, and 100 is added to the Amount footer slot
                                        ' (slot 20 in All mode).
                                        itmArr(j) = GetDecimalString(m_Mtotal * (rs.Fields("mqty1").Value * -1), 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(m_Mtotal * (rs.Fields("mqty1").Value * -1)), 2)

                                        j = j + 1
                                    Else
                                        ' For a non-negative sum the Amount cell shows amt as
                                        ' returned by the query and adds it to the footer.
                                        itmArr(j) = GetDecimalString(rs.Fields("amt").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2)
                                        j = j + 1
                                    End If

                                Else
                                    ' Single-unit mode applies the same rule using qty1 and
                                    ' m_Mtotal; the amount lands in slot 10.
                                    If rs.Fields("qty1").Value < 0 Then
                                        itmArr(j) = GetDecimalString(m_Mtotal * (rs.Fields("qty1").Value * -1), 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(m_Mtotal * (rs.Fields("qty1").Value * -1)), 2)
                                    Else
                                        itmArr(j) = GetDecimalString(rs.Fields("amt").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2)
                                        j = j + 1
                                    End If
                                End If

                            End If
                        End If

                    Else
                        ' Same voucher as the previous listed row: four blank cells replace date,
                        ' due date, number and type. The rest of the row follows the same item,
                        ' quantity, adjusted and amount rules as the branch above.
                        itmArr(j) = ""
                        j = j + 1
                        itmArr(j) = ""
                        j = j + 1
                        itmArr(j) = ""
                        j = j + 1
                        itmArr(j) = ""
                        j = j + 1

                        ' From here to the Amount cell the logic mirrors the branch that fills the
                        ' voucher cells, so any change to the cell order or footer handling must
                        ' be made in both branches.
                        If itmcd <> rs.Fields("itemcode").Value Then
                            itmArr(j) = rs.Fields("iname").Value


                            j = j + 1
                            If ReportFilters.Item(7) = "All" Then
                                If rs.Fields("mqty1").Value >= 0 Then
                                    If Not IsDBNull(rs.Fields("mqty1").Value) Then
                                        itmArr(j) = rs.Fields("munit").Value
                                        j = j + 1
                                        itmArr(j) = GetDecimalString(rs.Fields("mqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mqty1").Value), 2)
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            ' Prices set in this branch also update the shared m_
                                            ' values that later negative rows reuse.
                                            m_Mtotal = rs.Fields("amt").Value / rs.Fields("mqty1").Value
                                            itmArr(j) = GetDecimalString(rs.Fields("amt").Value / rs.Fields("mqty1").Value, 2)
                                            j = j + 1
                                        End If
                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("aqty1").Value) Then
                                        itmArr(j) = rs.Fields("aunit").Value
                                        j = j + 1
                                        itmArr(j) = GetDecimalString(rs.Fields("aqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("aqty1").Value), 2)
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            m_Atotal = rs.Fields("amt").Value / rs.Fields("aqty1").Value
                                            itmArr(j) = GetDecimalString(rs.Fields("amt").Value / rs.Fields("aqty1").Value, 2)
                                            j = j + 1
                                        End If

                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If

                                    End If
                                    If Not IsDBNull(rs.Fields("sqty1").Value) Then
                                        itmArr(j) = rs.Fields("sunit").Value
                                        j = j + 1
                                        itmArr(j) = GetDecimalString(rs.Fields("sqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("sqty1").Value), 2)
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            m_Stotal = rs.Fields("amt").Value / rs.Fields("sqty1").Value
                                            itmArr(j) = GetDecimalString(rs.Fields("amt").Value / rs.Fields("sqty1").Value, 2)
                                            j = j + 1
                                        End If

                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If
                                Else
                                    ' As above, a negative main sum keeps the unit names and
                                    ' blanks the ordered cells.
                                    itmArr(j) = rs.Fields("munit").Value
                                    j = j + 1
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                    itmArr(j) = rs.Fields("aunit").Value
                                    j = j + 1
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                    itmArr(j) = rs.Fields("sunit").Value
                                    j = j + 1
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                End If
                            Else
                                If rs.Fields("qty1").Value >= 0 Then
                                    If Not IsDBNull(rs.Fields("qty1").Value) Then
                                        itmArr(j) = rs.Fields("unit").Value
                                        j = j + 1
                                        itmArr(j) = GetDecimalString(rs.Fields("qty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value), 2)
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            m_Mtotal = rs.Fields("amt").Value / rs.Fields("qty1").Value
                                            itmArr(j) = GetDecimalString(rs.Fields("amt").Value / rs.Fields("qty1").Value, 2)
                                            j = j + 1
                                        End If
                                    End If

                                Else
                                    itmArr(j) = rs.Fields("unit").Value
                                    j = j + 1
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                End If
                            End If
                            If ReportFilters.Item(7) = "All" Then
                                ' The adjusted cells again depend only on the sign of mqty1 and
                                ' reuse the carried per-unit prices.
                                If rs.Fields("mqty1").Value < 0 Then
                                    If Not IsDBNull(rs.Fields("mqty1").Value) Then
                                        itmArr(j) = GetDecimalString(rs.Fields("mqty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mqty1").Value * -1), 2)

                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = GetDecimalString(m_Mtotal, 2)
                                            j = j + 1
                                        End If
                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("aqty1").Value) Then
                                        itmArr(j) = GetDecimalString(rs.Fields("aqty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("aqty1").Value * -1), 2)

                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = GetDecimalString(m_Atotal, 2)
                                            j = j + 1
                                        End If

                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If
                                    If Not IsDBNull(rs.Fields("sqty1").Value) Then
                                        itmArr(j) = GetDecimalString(rs.Fields("sqty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("sqty1").Value * -1), 2)

                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = GetDecimalString(m_Stotal, 2)
                                            j = j + 1
                                        End If

                                    Else
                                        itmArr(j) = ""
                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = ""
                                            j = j + 1
                                        End If
                                    End If

                                Else
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                End If
                            Else
                                If rs.Fields("qty1").Value < 0 Then
                                    If Not IsDBNull(rs.Fields("qty1").Value) Then
                                        itmArr(j) = GetDecimalString(rs.Fields("qty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value * -1), 2)

                                        j = j + 1
                                        If ReportFilters.Item(8) = "Y" Then
                                            itmArr(j) = GetDecimalString(m_Mtotal, 2)
                                            j = j + 1
                                        End If
                                    End If

                                Else
                                    itmArr(j) = ""
                                    j = j + 1
                                    If ReportFilters.Item(8) = "Y" Then
                                        itmArr(j) = ""
                                        j = j + 1
                                    End If
                                End If
                            End If
                            ' The amount rule matches the first branch: the carried price times
                            ' the negated quantity for negative sums, amt otherwise.
                            If ReportFilters.Item(8) = "Y" Then
                                If ReportFilters.Item(7) = "All" Then
                                    If rs.Fields("mqty1").Value < 0 Then
                                        itmArr(j) = GetDecimalString(m_Mtotal * (rs.Fields("mqty1").Value * -1), 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(m_Mtotal * (rs.Fields("mqty1").Value * -1)), 2)

                                        j = j + 1
                                    Else
                                        itmArr(j) = GetDecimalString(rs.Fields("amt").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2)
                                        j = j + 1
                                    End If

                                Else
                                    If rs.Fields("qty1").Value < 0 Then
                                        itmArr(j) = GetDecimalString(m_Mtotal * (rs.Fields("qty1").Value * -1), 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(m_Mtotal * (rs.Fields("qty1").Value * -1)), 2)

                                    Else
                                        itmArr(j) = GetDecimalString(rs.Fields("amt").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                        Throw_Total_Footer(j) = GetDecimalString(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2)
                                        j = j + 1
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' After a row is listed, acccd takes the row's refcode and itmcd its
                    ' partycode. The next row compares them with its own vchcode and itemcode to
                    ' decide whether to repeat the voucher cells and the item cells.
                    acccd = rs.Fields("refcode").Value
                    itmcd = rs.Fields("partycode").Value
                    ' The whole 41-slot array goes into the item: slot 0 becomes its text and the
                    ' rest subitems, so the item carries more subitems than there are columns.
                    lvitm = New ListViewItem(itmArr)
                    ' The tag packs the voucher code, series code and voucher type, each followed
                    ' by a semicolon, for code that later splits it on that character.
                    lvitm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitm)
                End If
                ' MoveNext runs for skipped zero rows too, so every record is visited exactly
                ' once.
                rs.MoveNext()
            End While
        End If
        ' These view settings run on both the abort path and the load path.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' The abort flag is left True when the method returns, so the caller must clear it before
        ' the next load or the loop will stop at its first row.
        AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Validates a column name before it is concatenated into SQL, because an identifier cannot be
    ''' passed as a query parameter.
    ''' </summary>
    Private Shared Function NameColumnIdentifier(ByVal value As String) As String
        Dim col As String = Trim(value)
        ' Empty or whitespace-only input, or a name starting with a digit, throws
        ' ArgumentException; callers see an exception rather than a fallback column.
        If col.Length = 0 OrElse Char.IsDigit(col(0)) Then Throw New ArgumentException("Invalid column name.")
        For Each ch As Char In col
            ' Char.IsLetterOrDigit accepts Unicode letters and digits as well as ASCII ones; any
            ' other character, including spaces inside the name, quotes, dots and brackets,
            ' throws.
            If Not (Char.IsLetterOrDigit(ch) OrElse ch = "_"c) Then Throw New ArgumentException("Invalid column name.")
        Next
        ' The trimmed text is returned, so surrounding spaces in the filter value do not reach the
        ' query.
        Return col
    End Function
End Class
