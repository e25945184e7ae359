' Fills a ListView with the adjustment lines booked against one reference code, one row per
' voucher line, and keeps running quantity and optional amount totals in a footer array. A first
' query groups the rectype 3 lines of voucher type 12 by item, voucher, bin, mc code and party
' inside the filter date range. It sums quantities in the unit the unit filter picks. For each
' grouped row a second query fetches the matching rectype 5 lines, and those become the list rows.
' AppGlobals.reportAbort, AppGlobals.tmpentercnt, the ByRef ReportReload flag and the refresh
' checkbox together decide whether a call reloads or only closes the progress display.
Imports System.Data.OleDb
Imports ADODB

Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: item 0 is concatenated into the SQL as the refcode value,
    ''' items 2 and 3 bound the date range, item 4 chooses the quantity unit ("All", "Main",
    ''' "Alternate" or "Sub"), and item 5 equal to "Y" adds the amount column.
    ''' </summary>
    Sub loadOpenSalesOrderdet(ByRef LableHading As Windows.Forms.Label, _
                                ByRef PrgressBar As Windows.Forms.ProgressBar, _
                                ByRef MastList As Windows.Forms.ListView, _
                                ByRef ReportFilters As ArrayList, _
                                ByRef Throw_Total_Footer() As String, _
                                ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                                ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                                ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                                ByRef SelectedMaster() As String, _
                                ByRef RefreshReport As Windows.Forms.CheckBox, _
                                ByRef ReportReload As Boolean)
        ' Local row counter for the progress bar, separate from the Boolean AppGlobals.tmpentercnt
        ' set further down.
        Dim tmpentercnt As Integer
        ' Compared with AppGlobals.Comp_CompanyDateType on each row to choose which date formatter
        ' fills the Date column.
        Const GR_BS As String = CompanyDateTypeAD
        ' When the refresh box is checked and a report has already been loaded, the method reloads
        ' nothing and only runs the close-out steps. The load branch sets ReportReload to True, so
        ' the first call always loads and later calls with the box checked take this branch.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form handle pending messages so the hidden progress bar is repainted before
            ' the method continues.
            Application.DoEvents()
        Else
            ' Because ReportReload is ByRef, the caller's flag is set here, which routes the next
            ' checked-refresh call to the branch above.
            ReportReload = True
            LableHading.Text = "Open Sale Order Adjustments Details"
            ' Clears columns as well as items so that columns from a report shown earlier in the
            ' same ListView do not stay ahead of the new ones.
            MastList.Items.Clear() : MastList.Columns.Clear()
            MastList.Refresh()

            ' The header and footer labels and the footer total array go to GodownHeadingDetail
            ' before any column is built. Lbl_Header2 is overwritten with the unit text after
            ' these calls.
            Call GodownHeadingDetail(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call GodownHeadingDetail(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Column positions must match the arr indexes filled per row: 0 Date, 1 Party, 2 Item,
            ' 3 Adj. By, 4 Adj. Qty, then the optional amount, then Remarks.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Details", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            ' This test must stay in step with the identical test in the row fill, or amounts
            ' would land under Remarks.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(4) & ""
            ' arr is reused for every row. The ListViewItem built from it takes all 41 entries,
            ' but only entries that have a column are displayed.
            Dim arr(40) As String, lvitem As ListViewItem, i, tot As Integer

            Dim opbalstr, partypartstr, PartyPayment, PartySales, OpSale As String
            Dim openbal, qty1, partyadv, advadj, recqty1 As System.Double, partybal1, lessadd2 As Long
            Dim mpartycode As Long, subtot As Long, grandtotamt As Long
            subtot = -1 : mpartycode = -1

            Dim opbalrs_itemcode, oppartypaystr, itemcategorygroupstr, itemstr, voucherstr As String
            Dim mastername, kname As String
            Dim rsopbal1 As New ADODB.Recordset

            ' The grouped query is wrapped as derived table v so that the final ORDER BY can use
            ' the computed alias Iname. Series, party name and item name come from correlated
            ' lookups into tran1 and master1.
            opbalstr = "select * from(select dated,vchno,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ' The unit filter picks the quantity field the sub-selects sum: Mainqty, AltQty or
            ' SubQty. "All" computes all three under m, a and s prefixes, while the single-unit
            ' modes use the plain aliases opqty, qty1, recqty1 and clqty.
            If ReportFilters.Item(4) = "All" Then
                opbalstr = opbalstr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as mopqty,"
                opbalstr = opbalstr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & ReportFilters.Item(0) & " and ip.method=1) as mqty1,"
                opbalstr = opbalstr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 5) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters.Item(0) & ")as recmqty1,"
                opbalstr = opbalstr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode) as mclqty,"
                ' The unit name comes in two steps: the item's master1 row with mastertype 6 gives
                ' field v1, which is then looked up as a master1 code for its name. Alternate uses
                ' v4 and Sub uses v8 the same way.
                opbalstr = opbalstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                opbalstr = opbalstr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as aopqty,"
                opbalstr = opbalstr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & ReportFilters.Item(0) & " and ip.method=1) as aqty1,"
                opbalstr = opbalstr & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 5) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters.Item(0) & " )as recaqty1,"
                opbalstr = opbalstr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode) as aclqty,"
                opbalstr = opbalstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                opbalstr = opbalstr & "(select sum(SubQty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as sopqty,"
                opbalstr = opbalstr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & ReportFilters.Item(0) & " and ip.method=1) as sqty1,"
                opbalstr = opbalstr & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 5) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters.Item(0) & ")as recsqty1,"
                opbalstr = opbalstr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode) as sclqty,"
                opbalstr = opbalstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters.Item(4) = "Main" Then
                ' In each single-unit branch qty1 sums method=1 lines of voucher type 12 for the
                ' filtered refcode, recqty1 sums method=2 lines of any nonzero voucher type, and
                ' clqty sums all rectype 5 lines of the refcode for the same item, mc code and
                ' bin.
                opbalstr = opbalstr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as opqty,"
                opbalstr = opbalstr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & ReportFilters.Item(0) & " and ip.method=1) as qty1,"
                opbalstr = opbalstr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 5) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters.Item(0) & ")as recqty1,"
                opbalstr = opbalstr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  and ip.refcode=" & ReportFilters.Item(0) & ") as clqty,"
                opbalstr = opbalstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(4) = "Alternate" Then
                opbalstr = opbalstr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as opqty,"
                opbalstr = opbalstr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & ReportFilters.Item(0) & " and ip.method=1) as qty1,"
                opbalstr = opbalstr & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 5) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters.Item(0) & ")as recqty1,"
                opbalstr = opbalstr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  and ip.refcode=" & ReportFilters.Item(0) & ") as clqty,"
                opbalstr = opbalstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(4) = "Sub" Then
                opbalstr = opbalstr & "(select sum(SubQty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as opqty,"
                opbalstr = opbalstr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & ReportFilters.Item(0) & " and ip.method=1) as qty1,"
                opbalstr = opbalstr & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 5) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters.Item(0) & ")as recqty1,"
                opbalstr = opbalstr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  and ip.refcode=" & ReportFilters.Item(0) & ") as clqty,"
                opbalstr = opbalstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            ' The amount sums follow the same pattern and do not depend on the unit mode. amt, the
            ' method=1 amount, is the one used later to derive a rate.
            opbalstr = opbalstr & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  ) as opamt "
            opbalstr = opbalstr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(12) and ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & ReportFilters.Item(0) & " and ip.method=1) as amt"
            opbalstr = opbalstr & ",(select sum(amount) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 5) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters.Item(0) & ")as recamt"
            opbalstr = opbalstr & ",(select sum(amount)  from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.refcode=" & ReportFilters.Item(0) & ") as clamt"
            ' Only rectype 3 lines of voucher type 12 for the filtered refcode are grouped, so
            ' each outer row is one item, voucher, bin, mc code and party combination of that
            ' reference.
            opbalstr = opbalstr & "  from vchitemref where vchtype in(12) and refcode=" & ReportFilters(0) & " and rectype = 3 and itemcode=vchitemref.itemcode and mccode=vchitemref.mccode and bincode=vchitemref.bincode "
            ' Both bounds use >= and <=, so lines dated on the first and last filter days are
            ' included. The dates are inserted by FormatDateTime with the general date format.
            opbalstr = opbalstr & "  and dated>=" & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & ""
            opbalstr = opbalstr & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated"
            rsopbal1 = QueryExecutor.RunSqlQueryReturn(opbalstr, 1)
            ' Starting at 1 makes the progress value for the last record equal (RecordCount /
            ' RecordCount) * 100, which is 100.
            tmpentercnt = 1
            lessadd2 = -1

            ' Outer loop: one pass per grouped item line, each running its own detail query and
            ' adding its rows to the list.
            While rsopbal1.EOF = False 'opening balance loop
                ' The flag is checked once per outer record, so stopping takes effect only between
                ' grouped lines, never inside the inner row loop.
                If AppGlobals.reportAbort = True Then Exit While
                ' The value is a percentage of records reached. For example, with 8 records the
                ' second pass sets (2 / 8) * 100 = 25.
                PrgressBar.Value = (tmpentercnt / rsopbal1.RecordCount) * 100
                tmpentercnt = tmpentercnt + 1

                ' The detail query is two halves joined by UNION ALL. The first sums method=1
                ' lines on voucher type 12 and the second sums method=2 lines on other voucher
                ' types, both limited to the current outer row's refcode and itemcode and to the
                ' same date range. Each half groups per voucher, so every voucher line yields its
                ' own row.
                opbalrs_itemcode = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                ' The aliases here follow the outer query: "All" yields mqty1, aqty1 and sqty1,
                ' and the single-unit modes yield qty1.
                If ReportFilters.Item(4) = "All" Then
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=1) as mqty1,"
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=1) as aqty1,"
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=1) as sqty1"
                ElseIf ReportFilters.Item(4) = "Main" Then
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=1) as qty1"
                ElseIf ReportFilters.Item(4) = "Alternate" Then
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=1) as qty1"

                ElseIf ReportFilters.Item(4) = "Sub" Then
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=1) as qty1"

                End If

                opbalrs_itemcode = opbalrs_itemcode & ",(select sum(amount) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=1) as amt"
                opbalrs_itemcode = opbalrs_itemcode & "  from vchitemref where vchtype=12 and refcode=" & rsopbal1.Fields("refcode").Value & " and rectype in( 5) "
                opbalrs_itemcode = opbalrs_itemcode & "  and dated>=" & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & ""
                opbalrs_itemcode = opbalrs_itemcode & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode order by dated,vchno,refcode"
                ' UNION ALL keeps every row of both halves, including identical ones, so two
                ' matching voucher lines are not merged into one.
                opbalrs_itemcode = opbalrs_itemcode & " union all "
                opbalrs_itemcode = opbalrs_itemcode & " select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters.Item(4) = "All" Then
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=2) as mqty1,"
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=2) as aqty1,"
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=2) as sqty1"
                ElseIf ReportFilters.Item(4) = "Main" Then
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=2) as qty1"
                ElseIf ReportFilters.Item(4) = "Alternate" Then
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=2) as qty1"
                ElseIf ReportFilters.Item(4) = "Sub" Then
                    opbalrs_itemcode = opbalrs_itemcode & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=2) as qty1"
                End If
                opbalrs_itemcode = opbalrs_itemcode & ",(select sum(amount) from vchitemref as ip where ip.rectype in( 5) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>12   and ip.refcode=" & rsopbal1.Fields("refcode").Value & " and ip.itemcode=" & rsopbal1.Fields("itemcode").Value & " and ip.method=2) as amt"
                opbalrs_itemcode = opbalrs_itemcode & "  from vchitemref where vchtype<>12 and refcode=" & rsopbal1.Fields("refcode").Value & " and rectype in( 5) "
                opbalrs_itemcode = opbalrs_itemcode & "  and dated>=" & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & ""
                opbalrs_itemcode = opbalrs_itemcode & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode order by dated,vchno,refcode"
                ' A fresh recordset is created for each outer record and read to its end before
                ' the outer cursor moves on.
                Dim rsopbal1_item As New ADODB.Recordset
                rsopbal1_item = QueryExecutor.RunSqlQueryReturn(opbalrs_itemcode, 1)
                While rsopbal1_item.EOF = False

                    ' arr is shared across rows, so its first 16 slots are reset here. Without
                    ' this, a blank-voucher row would show the previous row's values.
                    arr(0) = ""
                    arr(1) = ""
                    arr(2) = ""
                    arr(3) = ""
                    arr(4) = ""
                    arr(5) = ""
                    arr(6) = ""
                    arr(7) = ""
                    arr(8) = ""
                    arr(9) = ""
                    arr(10) = ""
                    arr(11) = ""
                    arr(12) = ""
                    arr(13) = ""
                    arr(14) = ""
                    arr(15) = ""
                    ' i is the column index being filled. It advances after each value, so the
                    ' optional amount shifts nothing before it.
                    i = 0
                    ' A row whose vchcode is null gets only empty strings, which keeps the column
                    ' count while showing nothing.
                    If IsDBNull(rsopbal1_item.Fields("vchcode").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = GR_BS Then
                            arr(i) = as_bs(rsopbal1_item.Fields("dated").Value)
                        Else
                            ' Dates not converted by as_bs appear with a two-digit day and month
                            ' and a four-digit year, separated by dashes.
                            arr(i) = Format(rsopbal1_item.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        i = i + 1
                        arr(i) = MasterData.MasterCode2Name(rsopbal1_item.Fields("partycode").Value)
                        i = i + 1
                        arr(i) = MasterData.MasterCode2Name(rsopbal1_item.Fields("itemcode").Value)
                        i = i + 1
                        ' The Adj. By column joins the trimmed voucher number, a slash and the
                        ' short name that MasterData.Vchtype2ShortName returns for the voucher
                        ' type.
                        arr(i) = Trim(rsopbal1_item.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(rsopbal1_item.Fields("vchtype").Value)
                        i = i + 1
                        ' The stored quantity has its sign flipped for display. A stored -5
                        ' appears as 5 and a stored 5 as -5.
                        arr(i) = FormatNum(rsopbal1_item.Fields("qty1").Value * -1, 2)
                        ' A blank footer slot is set to 0 first, because adding a Double to an
                        ' empty String would fail the String-to-Double conversion in VB.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        ' The running quantity total is kept as formatted text in slot 4 and
                        ' converted back on the next addition. For example, a slot holding 12.5
                        ' plus a row with stored qty1 of -3 becomes 12.5 + 3 = 15.5.
                        Throw_Total_Footer(i) = FormatNum(Throw_Total_Footer(i) + CDbl(rsopbal1_item.Fields("qty1").Value * -1), 2)
                        i = i + 1
                        If ReportFilters.Item(5) = "Y" Then
                            ' The amount applies the grouped line's rate (outer amt divided by
                            ' outer qty1) to this row's quantity. For example, amt 900 over qty1
                            ' 12 gives 75 per unit, and a row qty1 of -4 shows -300. Unlike the
                            ' quantity column, the amount keeps the stored sign.
                            arr(i) = FormatNum(rsopbal1.Fields("amt").Value / rsopbal1.Fields("qty1").Value * rsopbal1_item.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            ' The same derived amount is added to the amount footer slot, using
                            ' the blank-to-0 rule applied to the quantity slot above.
                            Throw_Total_Footer(i) = FormatNum(Throw_Total_Footer(i) + CDbl(rsopbal1.Fields("amt").Value / rsopbal1.Fields("qty1").Value * rsopbal1_item.Fields("qty1").Value), 2)
                            i = i + 1
                        End If
                    Else
                        ' Blank branch: slots are written only up to the optional amount. Every
                        ' other slot is already empty from the reset above.
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        If ReportFilters.Item(5) = "Y" Then
                            arr(i) = ""
                            i = i + 1
                        End If

                    End If
                    ' The first array entry becomes the item text under Date, and the remaining
                    ' entries become subitems in column order.
                    lvitem = New ListViewItem(arr)
                    ' The voucher keys are packed into the row as semicolon-separated text with a
                    ' trailing separator. For example, vchcode 1045, series 3 and vchtype 12 give
                    ' "1045;3;12;".
                    lvitem.Tag = rsopbal1_item.Fields("vchcode").Value & ";" & _
                                    rsopbal1_item.Fields("series").Value & ";" & _
                                    rsopbal1_item.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitem)
                    rsopbal1_item.MoveNext()
                End While
                ' The outer cursor advances only after all detail rows for the current grouped
                ' line have been added, so the list follows the outer order (item name, refcode,
                ' date).
                rsopbal1.MoveNext()

            End While
        End If

        ' These display settings run after both branches, so a skipped reload still leaves the
        ' list in details view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both globals are left True on every exit. Because this method never sets reportAbort to
        ' False, a later load relies on something else clearing it, or its outer loop stops on the
        ' first record.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form process pending messages so the hidden progress bar and the filled list
        ' are repainted before control returns.
        Application.DoEvents()
    End Sub
End Class
