' Fills a ListView with a detail report of purchase-order item lines for one machine, bin and item
' over a date range, optionally limited to one voucher series. loadPendingIndentReportPrdOrddet
' first resets the list and lays out columns from the unit mode in ReportFilters(7) and the price
' flag in ReportFilters(8). It then builds one UNION ALL query over vchitemref (type-31 method 1
' lines, then method 2 lines), runs it, and turns each result record into a ListViewItem whose
' cells follow that same column order. Column totals build up in the caller's Throw_Total_Footer
' array by cell position, and per-unit rates carry from record to record in local variables.
' QuoteNameColumn bracket-quotes the name column chosen in ReportFilters(6) before it is spliced
' into the query, and a call made while RefreshReport is checked and ReportReload is already True
' only raises the stop flag instead of rebuilding.
Option Strict Off
Option Explicit On

Imports System.Math
Imports BITS.V22.DataAccessLayer
Imports ADODB
Partial Public Class MixReport2
#Region "MixReportsPart2 Codes"
    ''' <summary>
    ''' ReportFilters is read by position: 0 machine name, 1 item name, 2 bin name, 3 series name or
    ''' "--All Series--", 4 and 5 the from and to dates passed through CDate, 6 the master1 column
    ''' used for party and item names, 7 the unit mode ("All", "Main", "Alternate" or "Sub") and 8
    ''' "Y" to add price and amount columns. The labels, list and footer array are filled in place,
    ''' and because ReportReload is ByRef the caller's flag turns True once a build starts.
    ''' </summary>
    Public Sub loadPendingIndentReportPrdOrddet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A call that finds the refresh box checked after an earlier build has set ReportReload
        ' acts as a stop request: it raises AppGlobals.reportAbort, which the row loop checks
        ' before each record, and hides the progress bar without touching the list. Both branches
        ' then fall through to the list settings at the end of the method.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work, so that a later call with the refresh box checked takes the
            ' stop branch above instead of starting a second build.
            ReportReload = True
            LableHading.Text = "Pending Indent Report(Purchase Ord.) - Details"
            ' Items and columns are both cleared because the column set depends on this call's
            ' unit mode and price flag, and an earlier report may have left a different layout.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' namefooter is handed every header and footer label plus the totals array before any
            ' column is added or any record is read.
            namefooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            namefooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first five columns are fixed and the rest depend on the filters. A single unit
            ' without prices gives 8 columns, a single unit with prices 11, "All" without prices
            ' 14 and "All" with prices 21. Cell positions written in the row loop must follow this
            ' order exactly, because the footer totals are also kept by position.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)

            ' Only the exact text "All" selects the three-unit layout. Any other value, including
            ' "Main", "Alternate" or "Sub", gets one Unit and Ord. Qty. pair.
            If ReportFilters(7) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                ' Each quantity column gets its own Price column only when ReportFilters(8) is
                ' exactly "Y". Any other text, including a lower-case y, leaves out all Price and
                ' Amount columns.
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 150, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If

            ' Adjustment columns hold quantities whose summed value is negative, shown as positive
            ' figures. They have no unit column because the unit name already sits in the order
            ' block to their left.
            If ReportFilters(7) = "All" Then
                MastList.Columns.Add("Adj Main Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj Alt. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj Sub. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If
            ' One Amount column closes the layout in every unit mode, so with prices on it is
            ' always the last column and the last footer slot used.
            If ReportFilters(8) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            ' Header labels echo the raw filter text, so they show names as the user chose them
            ' rather than the codes the query compares against.
            Lbl_Header2.Text = "Unit : " & ReportFilters(7) & ""
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(0)
            ' The bin label is set only when bins are enabled; otherwise this method leaves
            ' Lbl_Header3 as it was.
            If InventorySettings.EnableBin = True Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(2)
            End If

            ' Cell buffer reused for every record. Its 41 slots cover the 21 cells of the widest
            ' layout; the whole array is handed to each new ListViewItem, and the list displays
            ' only as many cells as it has columns.
            Dim tmpdata(40) As String
            Dim itml As ListViewItem
            Dim fldindex As Integer
            ' nm and vchPrevious start at -1, so the first shown record's comparisons find a
            ' difference unless a code is itself -1. Both are updated only after a record has
            ' actually been added to the list.
            Dim nm As Long = -1
            Dim vchPrevious As Long = -1

            Dim vchData As ADODB.Recordset
            Dim sql2 As String
            ' Select list shared by both halves of the UNION ALL: voucher fields, bin and machine
            ' names looked up in master1 by mastertype 130 and 11, the series from tran1, and
            ' party and item names read from the column named by ReportFilters(6). Both halves
            ' must return the same columns in the same order, which is why this text appears again
            ' further down.
            sql2 = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & QuoteNameColumn(ReportFilters(6)) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteNameColumn(ReportFilters(6)) & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ' The unit mode decides which quantity columns the query returns. "All" yields
            ' mqty1/munit, aqty1/aunit and sqty1/sunit, while the other modes yield a single
            ' qty1/unit pair. The row loop reads these aliases by name, so they must match
            ' exactly.
            If ReportFilters(7) = "All" Then
                '''For Main
                sql2 = sql2 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                ' Each quantity subquery sums one quantity field over every purchase-order line
                ' sharing this record's refcode and itemcode, limited by the same machine, bin,
                ' item and inclusive date range as the outer query. The sum therefore covers the
                ' whole reference rather than the current voucher alone, and its sign later
                ' decides whether it appears as ordered or as adjusted.
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as mqty1,"
                ' Unit names come from the item's master row (mastertype 6): v1 gives the Main
                ' unit here, v4 the Alternate unit and v8 the Sub unit below.
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                '''For Alt
                sql2 = sql2 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as aqty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

                ''For Sub
                sql2 = sql2 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as sqty1,"
                ' No trailing comma after the last unit column, because the amount column that
                ' follows is added with a leading comma.
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(7) = "Main" Then
                sql2 = sql2 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as qty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Alternate" Then
                sql2 = sql2 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as qty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Sub" Then
                sql2 = sql2 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as qty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If

            ' amt sums the amount field with the same correlation and filters as the quantity
            ' sums, so it is the money value for the whole reference. The loop divides it by a
            ' quantity to get a unit rate.
            sql2 = sql2 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & " and ip.refcode=vchitemref.refcode and ip.method=1 "
            sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
            sql2 = sql2 & "  ) as amt"
            ' Outer rows of the first half are type-31, method 1, purchase-order lines with exact
            ' matches on the bin, machine and item codes resolved from the filter names. The
            ' resolved codes are concatenated into the SQL text without quotes.
            sql2 = sql2 & "  from vchitemref where vchtype in(31) and method=1 and Bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & "  and mccode = " & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & " and rectype = " & VchItemRectype._AgainstPurchaseOrder & ""
            ' Both date bounds are inclusive. Each filter string goes through CDate and then
            ' dateDBformat, so a filter text that CDate cannot read raises an error before the
            ' query runs.
            sql2 = sql2 & "  and dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "

            ' The literal "--All Series--" adds no condition, so every series is included.
            If ReportFilters(3) = "--All Series--" Then
                sql2 = sql2 & ""
            Else
                ' Any other series text is resolved through MasterSeriesName2Code and limits the
                ' rows to vouchers whose tran1 series code matches.
                sql2 = sql2 & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), ENTITYTYPE_CODE.ENTITY_VOUCHER) & ")  "
            End If
            ' Grouping on every non-aggregate column of the outer select collapses repeated
            ' vchitemref lines for the same item, reference and voucher into one record, so each
            ' such combination is listed once with its reference-wide sums.
            sql2 = sql2 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode"
            ' UNION ALL keeps duplicates, so a combination present in both halves comes back
            ' twice, once for each method.
            sql2 = sql2 & " union all "

            ' Second half: same select list as the first. Its quantity subqueries sum method 2
            ' lines of any nonzero voucher type instead of type-31 method 1 lines.
            sql2 = sql2 & " select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & QuoteNameColumn(ReportFilters(6)) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteNameColumn(ReportFilters(6)) & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ' Same unit-mode branching and aliases as the first half, so both halves return
            ' matching columns.
            If ReportFilters(7) = "All" Then
                '''For Main
                sql2 = sql2 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as mqty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                ''''For Alt
                sql2 = sql2 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as aqty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

                ''''For Sub
                sql2 = sql2 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as sqty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(7) = "Main" Then
                sql2 = sql2 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as qty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Alternate" Then
                sql2 = sql2 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as qty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Sub" Then
                sql2 = sql2 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
                sql2 = sql2 & "  ) as qty1,"
                sql2 = sql2 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If

            sql2 = sql2 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & VchItemRectype._AgainstPurchaseOrder & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & " and ip.refcode=vchitemref.refcode and ip.method=1 "
            sql2 = sql2 & "  and ip.dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
            sql2 = sql2 & "  ) as amt"

            ' Outer rows of the second half are method 2 purchase-order lines with no voucher-type
            ' restriction, under the same bin, machine, item and date filters.
            sql2 = sql2 & "  from vchitemref where method=2 and Bincode = " & MasterData.MasterName2Code(ReportFilters(2), ENTITYTYPE_CODE.ENTITY_BIN, 0) & "  and mccode = " & MasterData.MasterName2Code(ReportFilters(0), ENTITYTYPE_CODE.ENTITY_MACHINE, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), ENTITYTYPE_CODE.ENTITY_ITEM_TYPE, 0) & " and rectype = " & VchItemRectype._AgainstPurchaseOrder & " "
            sql2 = sql2 & "  and dated>=" & dateDBformat(CDate(ReportFilters(4)), 0, False) & " and dated<=" & dateDBformat(CDate(ReportFilters(5)), 0, False) & "  "
            ' Series filter applied the same way as in the first half.
            If ReportFilters(3) = "--All Series--" Then
                sql2 = sql2 & ""
            Else
                sql2 = sql2 & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), ENTITYTYPE_CODE.ENTITY_VOUCHER) & ")  "
            End If
            ' Same grouping as the first half, so the two halves line up column for column. No
            ' ORDER BY is applied, so records arrive in whatever order the database returns them,
            ' and the blank-repeat test on vchPrevious in the loop depends on that order.
            sql2 = sql2 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode"
            vchData = New ADODB.Recordset
            ' The query runs once, and the loop then reads its records strictly forward with
            ' MoveNext.
            vchData = QueryExecutor.RunSqlQueryReturn(sql2, 1)
            ' rowcounter counts every record visited, whether it is shown or skipped, and drives
            ' the progress bar.
            Dim rowcounter As Integer
            rowcounter = 1

            ' Per-unit rates (amount divided by quantity) kept across records. They are set only
            ' when a record shows a non-negative quantity with prices on, and they are reused as
            ' the price of later negative, adjustment records. They start at 0, so an adjustment
            ' met before any rate has been set gets a price and an amount of 0.
            Dim Throw_Main_Amount, Throw_Alt_Amount, Throw_Sub_Amount As Double
            Throw_Main_Amount = 0
            Throw_Alt_Amount = 0
            Throw_Sub_Amount = 0
            ' The loop ends at EOF or as soon as AppGlobals.reportAbort is True. Nothing in this
            ' method clears that flag, so it must be False when a build starts for any records to
            ' load.
            While (vchData.EOF = False)
                If AppGlobals.reportAbort = True Then Exit While
                ' Example: with RecordCount 12, the first record gives CInt(1 / 12 * 100) = 8 and
                ' the twelfth gives 100.
                PrgressBar.Value = CInt(rowcounter / vchData.RecordCount * 100)
                rowcounter = rowcounter + 1
                For fldindex = 0 To 15
                    tmpdata(fldindex) = ""
                Next fldindex
                ' dispPendingQty decides whether the record produces a list row at all.
                Dim dispPendingQty As Boolean
                dispPendingQty = True
                ' In "All" mode a record is dropped when any one of the three sums equals 0; for
                ' example mqty1 10, aqty1 0 and sqty1 5 produce no row. The other modes drop a
                ' record only when qty1 is 0.
                If ReportFilters(7) = "All" Then
                    If vchData.Fields("mqty1").value = 0 Or vchData.Fields("aqty1").value = 0 Or vchData.Fields("sqty1").value = 0 Then dispPendingQty = False
                Else
                    If vchData.Fields("qty1").value = 0 Then dispPendingQty = False
                End If
                fldindex = 0
                ' Skipped records leave vchPrevious, nm, the carried rates and the footer totals
                ' unchanged.
                If dispPendingQty = True Then
                    ' A record whose vchcode differs from vchPrevious starts a new voucher group
                    ' and prints its date, due date, voucher number and type. Otherwise the Else
                    ' branch below blanks those four cells and fills only the item part.
                    If vchPrevious <> vchData.Fields("vchcode").Value Then
                        ' The company date style chooses the format: FININGdate for the financial
                        ' date type, otherwise day-month-year with dashes. The same choice is
                        ' repeated for the due date.
                        If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                            tmpdata(fldindex) = FININGdate(vchData.Fields("dated").Value)
                        Else
                            tmpdata(fldindex) = Format(vchData.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        fldindex = fldindex + 1
                        If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                            tmpdata(fldindex) = FININGdate(vchData.Fields("duedate").Value)
                        Else
                            tmpdata(fldindex) = Format(vchData.Fields("duedate").Value, "dd-MM-yyyy")
                        End If
                        fldindex = fldindex + 1
                        ' The voucher number is trimmed, and the type code is shown as the short
                        ' name returned by Vchtype2ShortName.
                        tmpdata(fldindex) = Trim(vchData.Fields("vchno").Value)
                        fldindex = fldindex + 1
                        tmpdata(fldindex) = MasterData.Vchtype2ShortName(vchData.Fields("vchtype").Value)
                        fldindex = fldindex + 1
                        ' Item and quantity cells are written only when nm differs from the
                        ' record's itemcode. When they are equal, the row keeps only the voucher
                        ' cells and the rest stay blank.
                        If nm <> vchData.Fields("itemcode").Value Then
                            tmpdata(fldindex) = vchData.Fields("Iname").Value
                            fldindex = fldindex + 1
                            ' The branches below must emit exactly the cells the header created,
                            ' in order, because fldindex is both the cell position and the
                            ' footer-total index. Each unit block writes a unit, a quantity and,
                            ' with prices, a price: three cells, or two without prices.
                            If ReportFilters(7) = "All" Then
                                ''For Main
                                If vchData.Fields("mqty1").value >= 0 Then
                                    ' The sign of mqty1 alone routes all three units. When it is
                                    ' zero or more, each unit with a non-null sum shows its
                                    ' quantity in the order columns. A null sum writes blank cells
                                    ' for that unit but still advances fldindex, so the later
                                    ' cells stay aligned.
                                    If Not (IsDBNull(vchData.Fields("mqty1").value)) Then

                                        tmpdata(fldindex) = vchData.Fields("munit").Value
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("mqty1").value, 2)
                                        ' Footer totals are kept as strings in the caller's array,
                                        ' one per column position, and a blank slot is first set
                                        ' to 0 so CDbl can read it. Example: in "All" mode the
                                        ' Main quantity lands in slot 6; if that slot is blank,
                                        ' records of 12.5 and 3.25 leave it at 15.75.
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("mqty1").Value), 2)
                                        fldindex = fldindex + 1

                                        ' With prices on, the rate for each unit is computed from
                                        ' this record's own amt and quantity.
                                        If ReportFilters(8) = "Y" Then
                                            ' Rate for the Main unit: an amt of 1250 over an mqty1
                                            ' of 25 gives 50. The result passes through
                                            ' RoundAmount for display and is kept unrounded in
                                            ' Throw_Main_Amount for later adjustment records.
                                            Throw_Main_Amount = vchData.Fields("amt").Value / vchData.Fields("mqty1").Value
                                            tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").Value / vchData.Fields("mqty1").Value, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If

                                    ''For Alt
                                    If Not (IsDBNull(vchData.Fields("aqty1").value)) Then

                                        ' The Alternate and Sub blocks repeat the Main pattern
                                        ' with aqty1/aunit and sqty1/sunit, each setting its own
                                        ' carried rate.
                                        tmpdata(fldindex) = vchData.Fields("aunit").Value
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("aqty1").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("aqty1").Value), 2)
                                        fldindex = fldindex + 1

                                        If ReportFilters(8) = "Y" Then
                                            Throw_Alt_Amount = vchData.Fields("amt").Value / vchData.Fields("aqty1").Value
                                            tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").Value / vchData.Fields("aqty1").Value, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If

                                    ''For Sub
                                    If Not (IsDBNull(vchData.Fields("sqty1").value)) Then

                                        tmpdata(fldindex) = vchData.Fields("sunit").Value
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("sqty1").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("sqty1").Value), 2)
                                        fldindex = fldindex + 1

                                        If ReportFilters(8) = "Y" Then
                                            Throw_Sub_Amount = vchData.Fields("amt").Value / vchData.Fields("sqty1").Value
                                            tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").Value / vchData.Fields("sqty1").Value, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If
                                Else

                                    ' When mqty1 is negative, the order block shows only the three
                                    ' unit names with blank quantity and price cells, because the
                                    ' quantities go to the adjustment columns further right.
                                    tmpdata(fldindex) = vchData.Fields("munit").Value
                                    fldindex = fldindex + 1
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                    tmpdata(fldindex) = vchData.Fields("aunit").Value
                                    fldindex = fldindex + 1
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                    tmpdata(fldindex) = vchData.Fields("sunit").Value
                                    fldindex = fldindex + 1
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                End If

                            Else
                                ' Single-unit mode follows the same rule with qty1 and unit. A
                                ' zero or positive sum fills Unit, Ord. Qty. and, with prices,
                                ' Price, and sets Throw_Main_Amount as the carried rate whichever
                                ' unit the mode selects.
                                If vchData.Fields("qty1").value >= 0 Then
                                    If Not (IsDBNull(vchData.Fields("qty1").value)) Then
                                        tmpdata(fldindex) = vchData.Fields("unit").Value
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("qty1").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("qty1").Value), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            Throw_Main_Amount = vchData.Fields("amt").Value / vchData.Fields("qty1").Value
                                            tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").Value / vchData.Fields("qty1").Value, 2)
                                            fldindex = fldindex + 1
                                        End If
                                    End If
                                Else
                                    ' When qty1 is negative, only the unit name is shown here and
                                    ' the quantity moves to the adjustment column.
                                    tmpdata(fldindex) = vchData.Fields("unit").Value
                                    fldindex = fldindex + 1
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                End If
                            End If
                            ' Adjustment block: only a negative sum is shown here, negated to a
                            ' positive figure and added to that column's footer total. Example: an
                            ' mqty1 of -4 shows 4 under Adj Main Qty and, with prices, the carried
                            ' Throw_Main_Amount as its price.
                            If ReportFilters(7) = "All" Then
                                If vchData.Fields("mqty1").value < 0 Then

                                    If Not (IsDBNull(vchData.Fields("mqty1").value)) Then

                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("mqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("mqty1").Value * -1), 2)
                                        fldindex = fldindex + 1
                                        ' The price of an adjustment is not computed from this
                                        ' record's amt. It is the rate carried from the last
                                        ' record that set it.
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = RoundAmount(Throw_Main_Amount, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else

                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If

                                    End If

                                    ' The Alternate and Sub adjustments follow the same negation
                                    ' and use their own carried rates.
                                    If Not (IsDBNull(vchData.Fields("aqty1").value)) Then

                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("aqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("aqty1").Value * -1), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = RoundAmount(Throw_Alt_Amount, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else

                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If

                                    End If

                                    If Not (IsDBNull(vchData.Fields("sqty1").value)) Then

                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("sqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("sqty1").Value * -1), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = RoundAmount(Throw_Sub_Amount, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else

                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If

                                    End If

                                Else

                                    ' A non-negative mqty1 leaves all three adjustment quantities
                                    ' blank, along with blank price cells when prices are on.
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                End If
                            Else
                                ' A single-unit adjustment uses qty1 the same way, with
                                ' Throw_Main_Amount as its price regardless of which unit the mode
                                ' selects.
                                If vchData.Fields("qty1").value < 0 Then
                                    If Not (IsDBNull(vchData.Fields("qty1").value)) Then
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("qty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("qty1").Value * -1), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = RoundAmount(Throw_Main_Amount, 2)
                                            fldindex = fldindex + 1
                                        End If
                                    End If
                                Else
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If
                                End If
                            End If
                            ' Amount column: for a negative sum it is the carried rate times the
                            ' negated quantity, so a rate of 50 and an mqty1 of -4 give 200.
                            ' Otherwise it is the record's own amt. In "All" mode only mqty1 and
                            ' the Main rate take part.
                            If ReportFilters(8) = "Y" Then
                                If ReportFilters(7) = "All" Then
                                    If vchData.Fields("mqty1").value < 0 Then
                                        tmpdata(fldindex) = RoundAmount(Throw_Main_Amount * (vchData.Fields("mqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(Throw_Main_Amount * (vchData.Fields("mqty1").Value * -1)), 2)
                                        fldindex = fldindex + 1
                                    Else
                                        ' For a non-negative sum, the record's amt goes straight
                                        ' into the Amount cell and is added to that column's
                                        ' footer total.
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("amt").value), 2)
                                        fldindex = fldindex + 1
                                    End If
                                Else
                                    ' Single-unit modes pick the amount the same way, from qty1
                                    ' and Throw_Main_Amount.
                                    If vchData.Fields("qty1").value < 0 Then
                                        tmpdata(fldindex) = RoundAmount(Throw_Main_Amount * (vchData.Fields("qty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(Throw_Main_Amount * (vchData.Fields("qty1").Value * -1)), 2)
                                    Else
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("amt").value), 2)
                                        fldindex = fldindex + 1
                                    End If
                                End If

                            End If
                        End If
                    Else
                        ' Record of the same voucher as the previous row: the four voucher cells
                        ' stay blank so each voucher shows once at the top of its group. The item
                        ' part that follows mirrors the branch above cell for cell.
                        tmpdata(fldindex) = ""
                        fldindex = fldindex + 1
                        tmpdata(fldindex) = ""
                        fldindex = fldindex + 1
                        tmpdata(fldindex) = ""
                        fldindex = fldindex + 1
                        tmpdata(fldindex) = ""
                        fldindex = fldindex + 1
                        ' Same item test as above. Any change to the cell layout must be made in
                        ' both branches, because each branch builds the full row on its own.
                        If nm <> vchData.Fields("itemcode").Value Then
                            tmpdata(fldindex) = vchData.Fields("iname").Value
                            fldindex = fldindex + 1
                            If ReportFilters(7) = "All" Then
                                If vchData.Fields("mqty1").value >= 0 Then
                                    If Not (IsDBNull(vchData.Fields("mqty1").value)) Then

                                        tmpdata(fldindex) = vchData.Fields("munit").Value
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("mqty1").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("mqty1").Value), 2)
                                        fldindex = fldindex + 1

                                        ' Rates set here also carry into later records, exactly as
                                        ' in the first branch.
                                        If ReportFilters(8) = "Y" Then
                                            Throw_Main_Amount = vchData.Fields("amt").Value / vchData.Fields("mqty1").Value
                                            tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").Value / vchData.Fields("mqty1").Value, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If

                                    If Not (IsDBNull(vchData.Fields("aqty1").value)) Then

                                        tmpdata(fldindex) = vchData.Fields("aunit").Value
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("aqty1").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("aqty1").Value), 2)
                                        fldindex = fldindex + 1

                                        If ReportFilters(8) = "Y" Then
                                            Throw_Alt_Amount = vchData.Fields("amt").Value / vchData.Fields("aqty1").Value
                                            tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").Value / vchData.Fields("aqty1").Value, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If

                                    If Not (IsDBNull(vchData.Fields("sqty1").value)) Then

                                        tmpdata(fldindex) = vchData.Fields("sunit").Value
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("sqty1").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("sqty1").Value), 2)
                                        fldindex = fldindex + 1

                                        If ReportFilters(8) = "Y" Then
                                            Throw_Sub_Amount = vchData.Fields("amt").Value / vchData.Fields("sqty1").Value
                                            tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").Value / vchData.Fields("sqty1").Value, 2)
                                            fldindex = fldindex + 1
                                        End If

                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If

                                Else

                                    ' Negative mqty1 on a continuation row: unit names only, with
                                    ' the quantities moved to the adjustment block.
                                    tmpdata(fldindex) = vchData.Fields("munit").Value
                                    fldindex = fldindex + 1
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                    tmpdata(fldindex) = vchData.Fields("aunit").Value
                                    fldindex = fldindex + 1
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                    tmpdata(fldindex) = vchData.Fields("sunit").Value
                                    fldindex = fldindex + 1
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                End If
                            Else
                                If vchData.Fields("qty1").value >= 0 Then
                                    If Not (IsDBNull(vchData.Fields("qty1").value)) Then
                                        tmpdata(fldindex) = vchData.Fields("unit").Value
                                        fldindex = fldindex + 1
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("qty1").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("qty1").Value), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            Throw_Main_Amount = vchData.Fields("amt").Value / vchData.Fields("qty1").Value
                                            tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").Value / vchData.Fields("qty1").Value, 2)
                                            fldindex = fldindex + 1
                                        End If
                                    End If
                                Else
                                    tmpdata(fldindex) = vchData.Fields("unit").Value
                                    fldindex = fldindex + 1
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If
                                End If
                            End If
                            ' The adjustment block for continuation rows follows the same rules
                            ' and rate carry-over as the first branch.
                            If ReportFilters(7) = "All" Then
                                If vchData.Fields("mqty1").value < 0 Then
                                    If Not (IsDBNull(vchData.Fields("mqty1").value)) Then
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("mqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("mqty1").Value * -1), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = RoundAmount(Throw_Main_Amount, 2)
                                            fldindex = fldindex + 1
                                        End If
                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If

                                    If Not (IsDBNull(vchData.Fields("aqty1").value)) Then
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("aqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("aqty1").Value * -1), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = RoundAmount(Throw_Alt_Amount, 2)
                                            fldindex = fldindex + 1
                                        End If
                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If

                                    If Not (IsDBNull(vchData.Fields("sqty1").value)) Then
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("sqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("sqty1").Value * -1), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = RoundAmount(Throw_Sub_Amount, 2)
                                            fldindex = fldindex + 1
                                        End If
                                    Else
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = ""
                                            fldindex = fldindex + 1
                                        End If
                                    End If

                                Else
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If

                                End If
                            Else
                                If vchData.Fields("qty1").value < 0 Then
                                    If Not (IsDBNull(vchData.Fields("qty1").value)) Then
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("qty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("qty1").Value * -1), 2)
                                        fldindex = fldindex + 1
                                        If ReportFilters(8) = "Y" Then
                                            tmpdata(fldindex) = RoundAmount(Throw_Main_Amount, 2)
                                            fldindex = fldindex + 1
                                        End If
                                    End If
                                Else
                                    tmpdata(fldindex) = ""
                                    fldindex = fldindex + 1
                                    If ReportFilters(8) = "Y" Then
                                        tmpdata(fldindex) = ""
                                        fldindex = fldindex + 1
                                    End If
                                End If
                            End If
                            ' The Amount cell for continuation rows is computed the same way as
                            ' for the first row of a voucher.
                            If ReportFilters(8) = "Y" Then
                                If ReportFilters(7) = "All" Then
                                    If vchData.Fields("mqty1").value < 0 Then
                                        tmpdata(fldindex) = RoundAmount(Throw_Main_Amount * (vchData.Fields("mqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(Throw_Main_Amount * (vchData.Fields("mqty1").Value * -1)), 2)
                                        fldindex = fldindex + 1
                                    Else
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("amt").value), 2)
                                        fldindex = fldindex + 1
                                    End If
                                Else
                                    If vchData.Fields("qty1").value < 0 Then
                                        tmpdata(fldindex) = RoundAmount(Throw_Main_Amount * (vchData.Fields("qty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(Throw_Main_Amount * (vchData.Fields("qty1").Value * -1)), 2)
                                    Else
                                        tmpdata(fldindex) = RoundAmount(vchData.Fields("amt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(fldindex))) = 0 Then Throw_Total_Footer(fldindex) = 0
                                        Throw_Total_Footer(fldindex) = RoundAmount(CDbl(Throw_Total_Footer(fldindex)) + CDbl(vchData.Fields("amt").value), 2)
                                        fldindex = fldindex + 1
                                    End If
                                End If

                            End If

                        End If
                    End If
                    vchPrevious = vchData.Fields("refcode").Value
                    nm = vchData.Fields("partycode").Value
                    ' Each tmpdata string becomes one cell of the new item; cells past the last
                    ' column are not displayed.
                    itml = New ListViewItem(tmpdata)
                    ' The tag holds vchcode, series code and voucher type, each followed by a
                    ' semicolon, for example "1042;7;31;".
                    itml.Tag = vchData.Fields("vchcode").Value & ";" & vchData.Fields("series").Value & ";" & vchData.Fields("vchtype").Value & ";"
                    MastList.Items.Add(itml)
                End If
                ' MoveNext runs for shown and skipped records alike, so every record advances the
                ' loop.
                vchData.MoveNext()
            End While
        End If
        ' Runs after either branch, so the details view with grid lines and whole-row selection is
        ' applied even on the stop path, where the list is not rebuilt.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True when a build finishes, the same state the stop branch sets.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets and doubles any ']' inside it, so the whole text is
    ''' read as one bracket-delimited identifier; for example Print]Name becomes [Print]]Name].
    ''' </summary>
    Private Function QuoteNameColumn(ByVal columnName As Object) As String
        Return "[" & Replace(CStr(columnName), "]", "]]") & "]"
    End Function

#End Region
End Class
