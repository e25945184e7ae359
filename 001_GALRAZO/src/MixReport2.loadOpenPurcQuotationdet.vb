' Fills a ListView with a report of open purchase quotation adjustments for one item, party, MC,
' bin and reference over a date range. When called again with the refresh box ticked, it only
' raises the abort flags. The filter values in ReportFilters decide the columns, the header labels
' and a two-part UNION ALL query over vchitemref. Each result row becomes one ListView line, and
' its quantity and amount cells are also added into the caller's Throw_Total_Footer array, indexed
' by column. ReportReload, AppGlobals.reportAbort and the progress bar are state shared with the
' caller across calls, and the closing block at the end runs after either branch.
Imports ADODB

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party, 1 item, 2 MC and 3 bin names, each turned into a
    ''' code by MasterName2Code; 4 the reference code, put into the SQL text as is; 5 and 6 the from
    ''' and to dates; 7 the master1 column shown as party name; 8 the unit mode ("All", "Main",
    ''' "Alternate" or "Sub"); 9 the amount flag "Y". Throw_Total_Footer is handed to
    ''' ClearReportLabels before rows are summed into it as formatted strings.
    ''' </summary>
    Public Sub loadOpenPurcQuotationdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With the refresh box ticked and a load already done (ReportReload True), this call only
        ' stops. It sets the flags the row loop checks and hides the progress bar, and leaves the
        ' list untouched. ReportReload stays True, so every later call with the box ticked lands
        ' here again until the caller clears it.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Processes pending window messages so the hidden bar and any waiting UI work are
            ' handled before the closing block runs.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Records that a load has happened, which sends the next call made with RefreshReport
            ' ticked into the stop branch above.
            ReportReload = True
            ' GrandAmount holds the amount for the current row only; it is reassigned on every
            ' row, never accumulated across rows.
            Dim GrandAmount As Double = 0
            Dim GrandNetAmount As Double = 0
            LableHading.Text = "Open Purchase Quotation Adjustments Details"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column order here must match the order the loop writes cells into LItem, because
            ' each cell index is also the index into Throw_Total_Footer. In "All" mode the layout
            ' is date 0, party 1, voucher 2, order quantities 3-5, adjustment quantities 6-8, then
            ' amount 9 when shown, and remarks last. In a single-unit mode it is order 3,
            ' adjustment 4, amount 5 when shown, and then remarks.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno./Type", 100, HorizontalAlignment.Center)
            If ReportFilters.Item(8) = "All" Then
                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                ' A single-unit mode shows one order column and one adjustment column, filled from
                ' qty1 and tqty1 in the query.
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If

            ' Amount is the only optional column. When it is absent, remarks moves one place left
            ' and the loop writes no amount cell, so cell and footer indices stay in step with the
            ' columns.
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(8)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
            ' The period header follows the company date setting: CompDate for the accounting
            ' type, otherwise the filter strings are parsed with CDate and shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_Accounting Then
                Lbl_Header5.Text = "From : " + CompDate(ReportFilters.Item(5)) + " To : " + CompDate(ReportFilters.Item(6))
            Else
                Lbl_Header5.Text = "From : " + Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If
            ' The bin name is shown only when bins are enabled, but the query below filters on
            ' bincode either way.
            If InventorySettings.EnableBin Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(2) & " , Bin Name : " & ReportFilters.Item(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(2)
            End If
            ' Has 41 slots, of which the loop clears 0-15 on each row; the widest layout ("All"
            ' with amount) uses 0-10.
            Dim LItem(40) As String
            Dim LvItem As ListViewItem
            Dim LineItems As Integer
            Dim lastItem As Long = -1
            Dim lastBatch As Long = -1
            Dim StockQueryCondition As String

            ' This date window is appended to every correlated subquery through the ip alias, so
            ' the totals cover the same period as the outer rows.
            StockQueryCondition = " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & "  and ip.dated<=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
            Dim lastSno As Long = -1
            ' First half of the UNION ALL, built from method 1 entries. pname comes from the
            ' master1 column named by ReportFilters(7) for the row's party, and series from tran1
            ' for its voucher. Both halves must yield the same columns in the same order, which is
            ' why the per-voucher quantity columns are literal zeros here.
            Dim CmdStr As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,partycode,method,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            If ReportFilters.Item(8) = "All" Then
                CmdStr = CmdStr + " 0 as mqty1,"
                CmdStr = CmdStr + " 0 as aqty1,"
                CmdStr = CmdStr + " 0 as sqty1,"
                ' tmqty1, taqty1 and tsqty1 sum the main, alternate and sub quantities over every
                ' method 1, vchtype 27 row with the same item, party, MC, bin, reference and
                ' dates. These subqueries are not tied to the outer row, so every result row
                ' carries the same totals.
                CmdStr = CmdStr + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tmqty1,"
                CmdStr = CmdStr + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as taqty1,"
                CmdStr = CmdStr + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tsqty1"
            ElseIf ReportFilters.Item(8) = "Main" Then
                ' A single-unit mode keeps just the placeholder qty1 and one total, tqty1, summed
                ' from the column that the mode selects (Mainqty, AltQty or SubQty).
                CmdStr = CmdStr + " 0 as qty1,"
                CmdStr = CmdStr + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tqty1"
            ElseIf ReportFilters.Item(8) = "Alternate" Then
                CmdStr = CmdStr + " 0 as qty1,"
                CmdStr = CmdStr + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tqty1"
            ElseIf ReportFilters.Item(8) = "Sub" Then
                CmdStr = CmdStr + " 0 as qty1,"
                CmdStr = CmdStr + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tqty1"
            End If
            ' amt is the total amount of those same method 1, vchtype 27 rows. The loop uses it to
            ' price adjustment rows in proportion to their quantity.
            CmdStr = CmdStr + ",(select sum(amount) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as amt"
            ' The outer filter of the first half: method 1, the chosen reference, rectype 17, the
            ' date window, and the four master codes. The GROUP BY merges lines that share
            ' voucher, reference, item, dates and the other listed columns into one row.
            CmdStr = CmdStr + "  from vchitemref where method=1 and refcode=" & ReportFilters.Item(4) & " and rectype = " & 17 & ""
            CmdStr = CmdStr + " and dated>=" + FormatDateTime(CDate(ReportFilters.Item(5)), 0, False) + "  and dated<=" + FormatDateTime(CDate(ReportFilters.Item(6)), 0, False) + ""
            CmdStr = CmdStr + " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and mccode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 130, 0) & ""
            CmdStr = CmdStr + " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode"
            CmdStr = CmdStr + " union all"
            ' Second half of the union: grouped rows of every voucher type other than 27, with no
            ' method filter on the outer rows. Its quantity columns are correlated on ip.vchcode =
            ' vchitemref.vchcode, so each holds that voucher's method 2 quantity against the
            ' reference, while the t-columns repeat the order totals of the first half.
            CmdStr = CmdStr + " select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,partycode,method,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            If ReportFilters.Item(8) = "All" Then
                CmdStr = CmdStr + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & StockQueryCondition & ") as mqty1,"
                CmdStr = CmdStr + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & StockQueryCondition & ") as aqty1,"
                CmdStr = CmdStr + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & StockQueryCondition & ") as sqty1,"
                CmdStr = CmdStr + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tmqty1,"
                CmdStr = CmdStr + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as taqty1,"
                CmdStr = CmdStr + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tsqty1"
            ElseIf ReportFilters.Item(8) = "Main" Then
                ' In Main mode, qty1 is the voucher's method 2 Mainqty against the reference and
                ' tqty1 is the order total. The Alternate and Sub branches differ only in which
                ' column they sum.
                CmdStr = CmdStr + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & StockQueryCondition & ") as qty1,"
                CmdStr = CmdStr + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tqty1"
            ElseIf ReportFilters.Item(8) = "Alternate" Then
                CmdStr = CmdStr + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & StockQueryCondition & ") as qty1,"
                CmdStr = CmdStr + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tqty1"
            ElseIf ReportFilters.Item(8) = "Sub" Then
                CmdStr = CmdStr + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & StockQueryCondition & ") as qty1,"
                CmdStr = CmdStr + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as tqty1"
            End If
            CmdStr = CmdStr + ",(select sum(amount) from vchitemref as ip where ip.rectype = " & 17 & "  and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=27   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & StockQueryCondition & ") as amt"
            ' Uses the same filters as the first half, except that it selects on vchtype<>27
            ' instead of method=1.
            CmdStr = CmdStr + "  from vchitemref where vchtype<>27 and refcode=" & ReportFilters.Item(4) & " and rectype = " & 17 & ""
            CmdStr = CmdStr + " and dated>=" + FormatDateTime(CDate(ReportFilters.Item(5)), 0, False) + "  and dated<=" + FormatDateTime(CDate(ReportFilters.Item(6)), 0, False) + ""
            CmdStr = CmdStr + "  and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and mccode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 130, 0) & ""
            ' The ORDER BY applies to the whole union, so order and adjustment rows interleave by
            ' date, then voucher code and number.
            CmdStr = CmdStr + " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"
            Dim Mrs As New Recordset
            Mrs = QueryExecutor.RunSqlQueryReturn(CmdStr, 1)

            Dim sb As Integer
            sb = 1

            ' With an empty result the loop never runs, so RecordCount is never used as a divisor
            ' and the list keeps only its columns.
            While Not Mrs.EOF


                ' Checked before each row. Because the method itself leaves reportAbort True on
                ' exit, rows only appear if something sets it False before this call.
                If AppGlobals.reportAbort = True Then Exit While
                ' sb counts rows from 1, so with 4 records the bar reads 25, 50, 75 and 100. The
                ' Double result is rounded when it is stored into the integer Value.
                PrgressBar.Value = sb / Mrs.RecordCount * 100
                sb = sb + 1

                ' Clears the cells so a row never shows values left over from the previous row in
                ' slots the current layout path does not write.
                LItem(0) = "" : LItem(1) = "" : LItem(2) = ""
                LItem(3) = "" : LItem(4) = "" : LItem(5) = ""
                LItem(6) = "" : LItem(7) = "" : LItem(8) = ""
                LItem(9) = "" : LItem(10) = "" : LItem(11) = ""
                LItem(12) = "" : LItem(13) = "" : LItem(14) = "" : LItem(15) = ""
                LineItems = 0
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_Accounting Then
                    LItem(LineItems) = CompDate(Mrs.Fields!dated.Value)
                Else
                    LItem(LineItems) = Format(Mrs.Fields!dated.Value, "dd-MM-yyyy")
                End If
                LineItems = LineItems + 1
                LItem(LineItems) = Mrs.Fields!pname.Value
                LineItems = LineItems + 1
                ' The voucher cell is the trimmed voucher number, a slash, and the short name that
                ' Vchtype2ShortName returns for the row's vchtype.
                LItem(LineItems) = Trim(Mrs.Fields!vchno.Value) + "/" + MasterData.Vchtype2ShortName(Mrs.Fields!vchtype.Value)
                LineItems = LineItems + 1
                ' Order columns: a method 1 row shows the order totals from the t-columns, and
                ' each value is also added into the footer cell of the same column.
                If Mrs.Fields!method.Value = 1 Then
                    If ReportFilters.Item(8) = "All" Then

                        LItem(LineItems) = FormatDecimal(Mrs.Fields!tmqty1.Value, 2)
                        ' Footer cells are strings; an empty cell is seeded with 0 so CDbl can add
                        ' to it. For example, a footer of 12.5 plus a tmqty1 of 7.5 gives 20,
                        ' which is stored back through FormatDecimal with 2 as its second
                        ' argument.
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(Mrs.Fields!tmqty1.Value), 2)
                        LineItems = LineItems + 1

                        LItem(LineItems) = FormatDecimal(Mrs.Fields!taqty1.Value, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(Mrs.Fields!taqty1.Value), 2)
                        LineItems = LineItems + 1

                        LItem(LineItems) = FormatDecimal(Mrs.Fields!tsqty1.Value, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(Mrs.Fields!tsqty1.Value), 2)
                        LineItems = LineItems + 1


                        GrandAmount = Mrs.Fields!amt.Value

                    Else
                        LItem(LineItems) = FormatDecimal(Mrs.Fields!tqty1.Value, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(Mrs.Fields!tqty1.Value), 2)
                        LineItems = LineItems + 1
                        GrandAmount = Mrs.Fields!amt.Value
                    End If
                Else
                    ' Rows of any other method leave the order columns blank but still advance
                    ' LineItems once per cell, so later cells land in their own columns.
                    If ReportFilters.Item(8) = "All" Then
                        LItem(LineItems) = ""
                        LineItems = LineItems + 1

                        LItem(LineItems) = ""
                        LineItems = LineItems + 1

                        LItem(LineItems) = ""
                        LineItems = LineItems + 1
                        GrandAmount = 0
                    Else
                        LItem(LineItems) = ""
                        LineItems = LineItems + 1
                        GrandAmount = 0
                    End If

                End If

                ' Adjustment columns: a row of any method other than 1 shows its voucher's
                ' quantity with the sign flipped, so a qty of 20 shows as -20, and the footer sums
                ' these flipped values.
                If Mrs.Fields!method.Value <> 1 Then
                    If ReportFilters.Item(8) = "All" Then

                        LItem(LineItems) = FormatDecimal(Mrs.Fields!mqty1.Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(Mrs.Fields!mqty1.Value * -1), 2)
                        LineItems = LineItems + 1

                        LItem(LineItems) = FormatDecimal(Mrs.Fields!aqty1.Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(Mrs.Fields!aqty1.Value * -1), 2)
                        LineItems = LineItems + 1

                        LItem(LineItems) = FormatDecimal(Mrs.Fields!sqty1.Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(Mrs.Fields!sqty1.Value * -1), 2)
                        LineItems = LineItems + 1
                        ' The row's amount is its share of amt by main quantity: amt 1000, tmqty1
                        ' 50 and mqty1 20 give 1000 / 50 * 20 = 400. A null or zero total gives 0
                        ' instead of dividing by it.
                        If IsDBNull(Mrs.Fields!tmqty1.Value) OrElse CDbl(Mrs.Fields!tmqty1.Value) = 0 Then
                            GrandAmount = 0
                        Else
                            GrandAmount = (Mrs.Fields!amt.Value / Mrs.Fields!tmqty1.Value * Mrs.Fields!mqty1.Value)
                        End If

                    Else
                        ' The single-unit path writes one flipped cell, then prices the row the
                        ' same way from tqty1 and qty1.
                        LItem(LineItems) = FormatDecimal(Mrs.Fields!qty1.Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(Mrs.Fields!qty1.Value * -1), 2)
                        LineItems = LineItems + 1
                        If IsDBNull(Mrs.Fields!tqty1.Value) OrElse CDbl(Mrs.Fields!tqty1.Value) = 0 Then
                            GrandAmount = 0
                        Else
                            GrandAmount = (Mrs.Fields!amt.Value / Mrs.Fields!tqty1.Value * Mrs.Fields!qty1.Value)
                        End If
                    End If
                Else
                    ' Method 1 rows leave the adjustment columns blank, again advancing LineItems
                    ' once per cell.
                    If ReportFilters.Item(8) = "All" Then
                        LItem(LineItems) = ""
                        LineItems = LineItems + 1

                        LItem(LineItems) = ""
                        LineItems = LineItems + 1

                        LItem(LineItems) = ""
                        LineItems = LineItems + 1
                        GrandAmount = 0
                    Else
                        LItem(LineItems) = ""
                        LineItems = LineItems + 1
                        GrandAmount = 0
                    End If

                End If
                ' Amounts are shown and totalled as absolute values: a GrandAmount of -400 shows
                ' as 400 and adds 400 to the footer cell.
                If ReportFilters.Item(9) = "Y" Then
                    If GrandAmount < 0 Then
                        LItem(LineItems) = FormatDecimal(GrandAmount * -1, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(GrandAmount * -1), 2)
                        LineItems = LineItems + 1
                    Else
                        LItem(LineItems) = FormatDecimal(GrandAmount, 2)
                        If Len(Trim(Throw_Total_Footer(LineItems))) = 0 Then Throw_Total_Footer(LineItems) = 0
                        Throw_Total_Footer(LineItems) = FormatDecimal(CDbl(Throw_Total_Footer(LineItems)) + CDbl(GrandAmount), 2)
                        LineItems = LineItems + 1
                    End If

                End If
                ' The remarks cell is always written empty and is the final column in every
                ' layout.
                LItem(LineItems) = ""
                LineItems = LineItems + 1
                LvItem = New ListViewItem(LItem)
                ' The Tag packs vchcode, series and vchtype as semicolon-separated text with a
                ' trailing semicolon. Anything that splits it relies on this order.
                LvItem.Tag = Mrs.Fields!vchcode.Value & ";" & Mrs.Fields!series.Value & ";" & Mrs.Fields!vchtype.Value & ";"

                MastList.Items.Add(LvItem)

                Mrs.MoveNext()
            End While
            ' Reached both after the last row and after an abort exit from the loop, so the
            ' recordset is closed either way.
            Mrs.Close()


        End If

        ' Runs after both branches, so even a stop call leaves the list in details view with grid
        ' lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True after every call, whether the load finished, was aborted, or
        ' this was a stop call.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub

End Class
