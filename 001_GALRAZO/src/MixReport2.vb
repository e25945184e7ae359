' Builds a ListView report for one reference: the order or indent lines (method 1) for one item,
' party, MC and bin, and the adjustment lines (method 2) made against them. A single SQL UNION ALL
' returns both kinds of row, ordered by date. The loop then lays out each row by a running column
' index and keeps a running pending quantity per unit. Each numeric cell is also added into
' Throw_Total_Footer at its column index. The session flags reportAbort and tmpentercnt and the
' ByRef ReportReload decide whether a call rebuilds or leaves the list as it is. The region at the
' end holds private names that forward unchanged to ClearReportLabels or LoadColumnWidths, plus
' constants that all equal CompanyDateTypeAD.
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Drawing.Text

Partial Public Class MixReport2

    ''' <summary>
    ''' Fills MastList with pending orders or indents for one item, party, reference, MC and bin.
    ''' ReportFilters is read by index: 0 party, 1 ref no, 2 item, 3 and 4 from and to date, 5 "Due"
    ''' to filter on due date, 6 unit mode (All, Main, Alternate or Sub), 7 "Y" for price and amount
    ''' columns, 8 refcode, 9 rectype, 10 MC, 11 bin. Throw_Total_Footer receives one running total
    ''' per column index.
    ''' </summary>
    Public Sub loadSaleOrdersItemWiseOpendet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' rowno counts the rows read so far, starting at 1, and drives the progress bar.
        ' Old_VchType and PartyCode are set only by the rectype branch below. They stay 0 when
        ' neither branch matches.
        Dim rowno As Integer
        Dim Old_VchType As Long
        Dim PartyCode As Long
        ' When the refresh box is checked and ReportReload is already True, no query runs: the
        ' flags are set, the bar is hidden and the existing rows stay. Any other call rebuilds and
        ' sets ReportReload to True, so a later call with the box still checked skips the rebuild
        ' until the caller clears ReportReload.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.Session.tmpentercnt = True
            AppGlobals.Session.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' Filters 8 and 9 go into the SQL unquoted and are compared with numbers below, so
            ' they are first rewritten as whole-number text. CLng rounds, so "3.0" becomes "3".
            ' Non-numeric text throws here, after ReportReload is already True but before any
            ' control has been cleared.
            ReportFilters(8) = CStr(CLng(ReportFilters(8)))
            ReportFilters(9) = CStr(CLng(ReportFilters(9)))
            ' Filter 9 chooses three things: the heading, the single voucher type the order side
            ' is limited to, and the master type argument used to resolve the party name. Any
            ' value other than 10 or 3 leaves the heading as it was and leaves Old_VchType and
            ' PartyCode at 0. Those zeros then go into every vchtype and partycode condition of
            ' the query.
            If ReportFilters(9) = 10 Then : LableHading.Text = "Pending Indent Details"
                Old_VchType = 31 : PartyCode = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 11, 0)
            ElseIf ReportFilters(9) = 3 Then : LableHading.Text = "Pending Sale Open Orders - Item Wise Details"
                Old_VchType = 12 : PartyCode = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)
            End If
            ' Rows and columns are removed before the new columns are added, because each row's
            ' strings are positional and must line up with the column set built here.
            ' ClearReportLabels receives the labels and Throw_Total_Footer before any row adds to
            ' the totals.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            AppGlobals.ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first six columns are common to every mode. Each row fills them at Str indices 0
            ' to 5: reference, date, due date, voucher number, voucher type short name and party
            ' name.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In All mode each unit gets its own block of unit, ordered, adjusted and pending
            ' columns, plus price and amount when filter 7 is "Y". That gives 6 + 3 × 6 = 24
            ' columns with price and 6 + 3 × 4 = 18 without. The other modes use one block, for 10
            ' or 12 columns.
            If ReportFilters(6) = "All" Then
                ' With prices on, the main block takes indices 6 to 11, the alternate block 12 to
                ' 17 and the sub block 18 to 23. With prices off they take 6 to 9, 10 to 13 and 14
                ' to 17. The loop fills Str and Throw_Total_Footer at exactly these indices,
                ' because it advances j in the same order the columns are added here.
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Filter 7 must equal "Y" for price and amount to appear. The loop checks the same
                ' value at each block, so the headings and the row cells always agree on whether
                ' those two columns exist.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' In a single-unit mode the block sits at indices 6 to 9, plus 10 and 11 for price
                ' and amount. These headings do not name a unit; which unit quantity fills them is
                ' chosen by the query from filter 6.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The bounds come from filters 3 and 4. When the company date type equals RealDateType
            ' they go through FormatCompanyDate. Otherwise CDate must be able to parse them, and
            ' they are shown as dd-MM-yyyy. The same choice is made again for every row's dates in
            ' the loop.
            If AppGlobals.Session.Comp_CompanyDateType = AppGlobals.RealDateType Then : Lbl_Header2.Text = "From : " + FormatCompanyDate(ReportFilters(3)) + " To : " + FormatCompanyDate(ReportFilters(4))
            Else : Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy") : End If
            ' These headers show the filter names as entered. The query uses the codes
            ' MasterName2Code returns for the same names.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
            ' Str holds one row's cell texts. New String(40) makes 41 slots, 0 to 40, which is
            ' more than the 24 the widest layout fills. Each ListViewItem builds its subitems from
            ' these strings when it is constructed, so reusing and reassigning the array for the
            ' next row leaves rows already added unchanged.
            Dim Str() As String = New String(40) {}
            Dim rowindex As Long = -1
            ' The query is one UNION ALL. The first half returns order-side rows (method 1) and
            ' the second half returns adjustment rows (method 2). Both halves must produce the
            ' same columns in the same order, because UNION ALL pairs columns by position and
            ' takes their names from the first half. That is why the first half selects 0 for the
            ' tl and p columns that only the second half fills. series is read from tran1 and ends
            ' up in each row's Tag.
            Dim Qry As String = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Qry = Qry & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' Filter 6 must be All, Main, Alternate or Sub, because the loop reads the field names
            ' these branches add (mqty1, aqty1 and sqty1, or qty1 and unit).
            If ReportFilters(6) = "All" Then
                ' Each order-side quantity subquery is correlated only on itemcode. Voucher type,
                ' rectype, MC, bin and refcode come from the filters, and method is fixed at 1.
                ' There is no voucher, party, refno or date condition. Every order row therefore
                ' shows the total over all matching method-1 lines of that item. Example: two
                ' order vouchers of 60 and 40 under the same refcode each show 100.
                Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is a two-step lookup. The item's own master row with mastertype 6
                ' supplies a code in v1, and the name of the master row with that code is
                ' returned. The alternate and sub blocks do the same through v4 and v8.
                Qry = Qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " _
                    & " and m.mastertype=6))as munit, "
                Qry = Qry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" _
                    & "vchitemref.itemcode " _
                    & " and m.mastertype=6))as aunit, "
                Qry = Qry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " _
                    & " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The Main, Alternate and Sub branches differ only in the column summed (Mainqty,
                ' AltQty or SubQty) and in which of v1, v4 or v8 names the unit. All three alias
                ' their results to qty1 and unit, so one loop branch serves them all.
                Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" _
                    & "vchitemref.itemcode " _
                    & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                Qry = Qry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " _
                    & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Qry = Qry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " _
                    & " and m.mastertype=6))as unit, "
            End If
            ' amt is the order-side amount total under the same conditions as the quantity
            ' subqueries, and tlamt is a 0 placeholder here. The loop reads amt on order rows and
            ' tlamt on adjustment rows.
            Qry = Qry & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                & "  and ip.itemcode=vchitemref.itemcode " _
                & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                & "  and ip.vchtype<>0 " _
                & "    and ip.refcode=" & ReportFilters(8) & " " _
                & " and ip.method=1) as amt,0 as tlamt"
            ' Setting filter 5 to "Due" bounds duedate instead of dated, and both bounds are
            ' inclusive. Only the outer rows are date-filtered; the total subqueries above take in
            ' lines from any date.
            If ReportFilters(5) = "Due" Then
                Qry = Qry & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "" _
                    & "  and vchtype in(" & Old_VchType & ")  and duedate>=" & SqlFormatter.DateSeperator(CDate(ReportFilters(3)), 0, False) & "" _
                    & "  and duedate<=" & SqlFormatter.DateSeperator(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Qry = Qry & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "" _
                    & "  and vchtype in(" & Old_VchType & ")  and dated>=" & SqlFormatter.DateSeperator(CDate(ReportFilters(3)), 0, False) & "" _
                    & "  and dated<=" & SqlFormatter.DateSeperator(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Outer rows must match the item, MC and bin from the filters. The MC and bin codes
            ' are the same ones the subqueries use, so each row and the totals it carries refer to
            ' the same MC and bin.
            Qry = Qry & " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "" _
                    & " and mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " _
                    & ""
            Qry = Qry & " and partycode = " & PartyCode & ""
            ' Single quotes in the reference number are doubled so the value stays one SQL string
            ' literal; for example, AB'7 is sent as 'AB''7'. Filters 8 and 9 are inserted
            ' unquoted, which relies on the whole-number text produced at the top.
            Qry = Qry & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & ReportFilters(8) & " " _
                & " and rectype = " & ReportFilters(9) & "" _
                & ""
            ' The group by lists every outer column that is selected or used to correlate a
            ' subquery (itemcode and vchcode among them). Each group becomes one report row per
            ' distinct date, reference, voucher and location combination.
            Qry = Qry & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
            Qry = Qry & " union all "
            ' The second half repeats the first half's outer filters except the voucher type. Its
            ' outer rows are method-2 lines of any vchtype that match the item, MC, bin, party,
            ' refno, refcode and rectype.
            Qry = Qry & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Qry = Qry & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' For an adjustment row, mqty1 is minus the method-2 Mainqty sum of this row's own
                ' voucher, correlated on itemcode and vchcode. Example: a voucher whose method-2
                ' lines sum to -30 gives mqty1 = 30.
                Qry = Qry & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=2) as mqty1,"
                ' tlmqty1 repeats the first half's order-side total under the same conditions.
                ' Every adjustment row therefore carries the ordered quantity its pending figure
                ' starts from.
                Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as tlmqty1,"
                ' pmqty1 sums this voucher's Mainqty over every method, because this subquery has
                ' no method condition.
                Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & ") as pmqty1,"
                ' The alternate and sub blocks below build the same three measures (aqty1,
                ' tlaqty1, paqty1 and sqty1, tlsqty1, psqty1) from AltQty and SubQty, in the same
                ' order as the first half's All-mode columns.
                Qry = Qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " _
                    & " and m.mastertype=6))as munit, "
                Qry = Qry & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=2) as aqty1,"
                Qry = Qry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as tlaqty1,"
                Qry = Qry & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & ") as paqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" _
                    & "vchitemref.itemcode " _
                    & " and m.mastertype=6))as aunit, "
                Qry = Qry & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=2) as sqty1,"
                Qry = Qry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as tlsqty1,"
                Qry = Qry & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & ") as psqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" _
                    & "vchitemref.itemcode " _
                    & " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes carry the same three measures, aliased qty1, tlqty1 and
                ' pqty1. They are computed on the Mainqty, AltQty or SubQty column chosen by
                ' filter 6.
                Qry = Qry & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=2) as qty1,"
                Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as tlqty1,"
                Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" _
                    & "vchitemref.itemcode " _
                    & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                Qry = Qry & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=2) as qty1,"
                Qry = Qry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as tlqty1,"
                Qry = Qry & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" _
                    & "vchitemref.itemcode " _
                    & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Qry = Qry & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=2) as qty1,"
                Qry = Qry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & " " _
                    & " and ip.method=1) as tlqty1,"
                Qry = Qry & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                    & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                    & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                    & "  and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                Qry = Qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " _
                    & " and m.mastertype=6))as unit, "
            End If
            ' On adjustment rows, amt is minus this voucher's method-2 amount sum and tlamt is the
            ' order-side amount total. The loop prices adjustments from tlamt and does not read
            ' amt on these rows.
            Qry = Qry & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "" _
                & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " _
                & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                & "  and ip.vchtype<>0 " _
                & "    and ip.refcode=" & ReportFilters(8) & " " _
                & " and ip.method=2) as amt,"
            Qry = Qry & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & Old_VchType & ")  and ip.rectype = " & ReportFilters(9) & "" _
                & "  and ip.itemcode=vchitemref.itemcode " _
                & " and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "" _
                & "  and ip.vchtype<>0 " _
                & "    and ip.refcode=" & ReportFilters(8) & " " _
                & " and ip.method=1) as tlamt"
            ' The adjustment half is filtered on the same date field and bounds as the order half.
            ' An adjustment dated outside the range is left out even when the order it belongs to
            ' is inside the range.
            If ReportFilters(5) = "Due" Then
                Qry = Qry & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "  " _
                    & " and duedate>=" & SqlFormatter.DateSeperator(CDate(ReportFilters(3)), 0, False) & "" _
                    & "  and duedate<=" & SqlFormatter.DateSeperator(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Qry = Qry & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " " _
                    & "  and dated>=" & SqlFormatter.DateSeperator(CDate(ReportFilters(3)), 0, False) & "" _
                    & "  and dated<=" & SqlFormatter.DateSeperator(CDate(ReportFilters(4)), 0, False) & ""
            End If
            Qry = Qry & " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "" _
                    & " and mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & "" _
                    & " and bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " _
                    & ""
            Qry = Qry & " and partycode = " & PartyCode & ""
            Qry = Qry & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & ReportFilters(8) & " " _
                & " and rectype = " & ReportFilters(9) & "" _
                & ""
            ' This order by applies to the whole union: date, then refno, then method. On the same
            ' date, order rows (method 1) therefore come before adjustment rows (method 2). The
            ' running pending figures in the loop depend on this order.
            Qry = Qry & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"
            ' OrderTotal is the running pending figure for single-unit modes, and subtotal is its
            ' flag: 0 until the first adjustment row, 1 afterwards. In All mode, MainAdjQty,
            ' AltAdjQty and SubAdjQty play the same role, flagged by MQty_TotalOutstanding,
            ' AQty_TotalOutstanding and SQty_TotalOutstanding. None of them is reset inside the
            ' loop, so each running figure spans every adjustment row the query returns.
            Dim OrderTotal As Double = 0.0
            Dim subtotal As Double = 0.0
            Dim parsubtotal As Double = 0.0
            Dim QtyTotal As Double = 0.0
            Dim MainAdjQty As Double = 0.0
            Dim MQty_TotalOutstanding As Double = 0.0
            Dim parsubtotalm As Double = 0.0
            ' MainMainOrderQty, AltMainOrderQty, SubMainOrderQty and QtyTotal take the current
            ' adjustment row's tl total, or 0 when it is NULL. Only the first adjustment uses
            ' them, as the starting point of the running figure.
            Dim MainMainOrderQty As Double = 0.0
            Dim AltAdjQty As Double = 0.0
            Dim AQty_TotalOutstanding As Double = 0.0
            Dim parsubtotala As Double = 0.0
            Dim AltMainOrderQty As Double = 0.0
            Dim SubAdjQty As Double = 0.0
            Dim SQty_TotalOutstanding As Double = 0.0
            Dim parsubtotals As Double = 0.0
            Dim SubMainOrderQty As Double = 0.0
            Dim rs As New ADODB.Recordset
            ' The loop divides by rs.RecordCount for the progress bar, so the recordset must
            ' report a real count. The loop also writes back into rs fields during the sign flips
            ' below.
            rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(Qry, 1)
            rowno = 1
            ' DoEvents lets the form handle input between rows, and reportAbort is checked right
            ' after it, so setting the flag stops the loop before the next row. This method leaves
            ' reportAbort True on every exit. The caller must set it back to False before a
            ' rebuild, or the loop ends before the first row.
            Do While Not rs.EOF
                Application.DoEvents()
                If AppGlobals.Session.reportAbort = True Then Exit Do
                ' The bar shows rowno as a percentage of the record count, read before rowno moves
                ' on. With 4 rows it reads 25, 50, 75 and 100.
                PrgressBar.Value = rowno / rs.RecordCount * 100
                rowno = rowno + 1
                ' Slots 0 to 37 are blanked so that no text from the previous row shows in a
                ' column this row leaves empty. j then restarts at 0, and every cell write moves
                ' it one column to the right.
                Str(0) = "" : Str(1) = "" : Str(2) = "" : Str(3) = "" : Str(4) = "" : Str(5) = "" : Str(6) = "" : Str(7) = "" : Str(8) = "" : Str(9) = "" : Str(10) = "" : Str(11) = "" : Str(12) = "" : Str(13) = "" : Str(14) = ""
                Str(15) = "" : Str(16) = "" : Str(17) = "" : Str(18) = "" : Str(19) = "" : Str(20) = "" : Str(21) = "" : Str(22) = "" : Str(23) = "" : Str(24) = "" : Str(25) = "" : Str(26) = "" : Str(27) = ""
                Str(28) = "" : Str(29) = "" : Str(30) = "" : Str(31) = "" : Str(32) = "" : Str(33) = "" : Str(34) = "" : Str(35) = "" : Str(36) = "" : Str(37) = ""
                Dim Itm As ListViewItem
                Dim j As Integer = 0
                ' Order rows (method 1) show the ordered quantity and, with prices on, a price and
                ' an amount; their Adj. and Pending cells stay blank. Each filled numeric cell is
                ' also added into Throw_Total_Footer at the same index j. A blank entry counts as
                ' 0, and the sum is stored back as text with two decimals.
                If rs.Fields("method").Value = 1 Then
                    Str(j) = rs.Fields("refno").Value : j = j + 1
                    If AppGlobals.Session.Comp_CompanyDateType = AppGlobals.RealDateType Then : Str(j) = FormatCompanyDate(rs.Fields("dated").Value) : Else : Str(j) = Format(rs.Fields("dated").Value, "dd-MM-yyyy") : End If
                    j = j + 1
                    If AppGlobals.Session.Comp_CompanyDateType = AppGlobals.RealDateType Then : Str(j) = FormatCompanyDate(rs.Fields("duedate").Value) : Else : Str(j) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy") : End If
                    j = j + 1
                    Str(j) = Trim(rs.Fields("vchno").Value) : j = j + 1
                    Str(j) = AppGlobals.MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value) : j = j + 1
                    Str(j) = rs.Fields("pname").Value : j = j + 1
                    If ReportFilters(6) = "All" Then
                        Str(j) = rs.Fields("munit").Value : j = j + 1
                        Str(j) = NumberToWords.FormatDecimal(rs.Fields("mqty1").Value, 2)
                        ' Example: footer entry 7 blank and mqty1 of 100 stores 100 with two
                        ' decimals; a second order row of 100 makes it 200. The same blank-to-zero
                        ' step precedes every footer addition below.
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mqty1").Value), 2) : j = j + 1
                        'Adj. qty
                        Str(j) = "" : j = j + 1
                        'Pend. qty
                        Str(j) = "" : j = j + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is this row's amount total divided by its quantity total, both
                            ' from the order-side subqueries; 5000 over 100 gives 50. In All mode
                            ' the same amt is divided by mqty1, aqty1 and sqty1 in turn. Each unit
                            ' block therefore shows its own price next to the same amount.
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("amt").Value / rs.Fields("mqty1").Value, 2) : j = j + 1
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2) : j = j + 1
                        End If
                        ' The alternate and sub blocks repeat the main block's steps with their
                        ' own unit, quantity and footer indices. Their positions come from j, not
                        ' from fixed numbers, so the price switch shifts every later cell along
                        ' with the columns.
                        Str(j) = rs.Fields("aunit").Value : j = j + 1
                        Str(j) = NumberToWords.FormatDecimal(rs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("aqty1").Value), 2) : j = j + 1
                        'Adj. qty
                        Str(j) = "" : j = j + 1
                        'Pend. qty
                        Str(j) = "" : j = j + 1
                        If ReportFilters(7) = "Y" Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("amt").Value / rs.Fields("aqty1").Value, 2) : j = j + 1
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2) : j = j + 1
                        End If
                        Str(j) = rs.Fields("sunit").Value : j = j + 1
                        Str(j) = NumberToWords.FormatDecimal(rs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("sqty1").Value), 2) : j = j + 1
                        'Adj. qty
                        Str(j) = "" : j = j + 1
                        'Pend. qty
                        Str(j) = "" : j = j + 1
                        If ReportFilters(7) = "Y" Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("amt").Value / rs.Fields("sqty1").Value, 2) : j = j + 1
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("amt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2) : j = j + 1
                        End If
                    Else
                        Str(j) = rs.Fields("unit").Value : j = j + 1
                        Str(j) = NumberToWords.FormatDecimal(rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value), 2) : j = j + 1
                        'Adj. qty
                        Str(j) = "" : j = j + 1
                        'Pend. qty
                        Str(j) = "" : j = j + 1
                        If ReportFilters(7) = "Y" Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("amt").Value / rs.Fields("qty1").Value, 2) : j = j + 1
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("amt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2) : j = j + 1
                        End If
                    End If

                    ' The Tag joins vchcode, series and vchtype, each followed by a semicolon. For
                    ' example, codes 120, 4 and 9 give "120;4;9;".
                    Itm = New ListViewItem(Str)
                    Itm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Itm)
                Else
                    ' Adjustment rows (method 2) leave Ord. Qty blank. They show the adjusted
                    ' quantity, the running pending quantity and, with prices on, the order's
                    ' average price and this adjustment's value.
                    Str(j) = rs.Fields("refno").Value : j = j + 1
                    If AppGlobals.Session.Comp_CompanyDateType = AppGlobals.RealDateType Then : Str(j) = FormatCompanyDate(rs.Fields("dated").Value) : Else : Str(j) = Format(rs.Fields("dated").Value, "dd-MM-yyyy") : End If
                    j = j + 1
                    If AppGlobals.Session.Comp_CompanyDateType = AppGlobals.RealDateType Then : Str(j) = FormatCompanyDate(rs.Fields("duedate").Value) : Else : Str(j) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy") : End If
                    j = j + 1
                    Str(j) = Trim(rs.Fields("vchno").Value) : j = j + 1
                    Str(j) = AppGlobals.MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value) : j = j + 1
                    Str(j) = rs.Fields("pname").Value : j = j + 1
                    If ReportFilters(6) = "All" Then
                        Str(j) = rs.Fields("munit").Value : j = j + 1
                        Str(j) = ""
                        j = j + 1

                        ' Adj. Qty shows mqty1 without its sign and adds that unsigned figure to
                        ' the footer at the same index, so the column total is the sum of the
                        ' unsigned adjustments.
                        If rs.Fields("mqty1").Value < 0 Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mqty1").Value * -1), 2) : j = j + 1
                        Else
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mqty1").Value), 2) : j = j + 1
                        End If
                        'Adj. Qty

                        If IsDBNull(rs.Fields("tlmqty1").Value) = True Then MainMainOrderQty = 0 Else MainMainOrderQty = rs.Fields("tlmqty1").Value
                        ' The flip is written into the recordset field itself, so every later read
                        ' of mqty1 for this row sees the flipped value. The price lines below
                        ' multiply by -1 again to get back the value the query returned.
                        rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1

                        ' The first adjustment starts the running figure from the order total, and
                        ' each later adjustment adds to the previous figure. Example: an order
                        ' total of 100 and query values 30 and then 20 give Adj. 30 with Pending
                        ' 70, then Adj. 20 with Pending 50.
                        If MQty_TotalOutstanding = 0 Then
                            MainAdjQty = MainMainOrderQty + rs.Fields("mqty1").Value
                            MQty_TotalOutstanding = 1
                        Else
                            parsubtotalm = MainAdjQty + rs.Fields("mqty1").Value
                            MainAdjQty = parsubtotalm
                        End If
                        'Pend. qty
                        If MainAdjQty < 0 Then
                            Str(j) = NumberToWords.FormatDecimal(MainAdjQty * -1, 2) : j = j + 1
                        Else
                            Str(j) = NumberToWords.FormatDecimal(MainAdjQty, 2) : j = j + 1
                        End If
                        ' Price is the order's amount total divided by its quantity total (tlamt
                        ' over tlmqty1). Amount is that price times mqty1 * -1, which is the
                        ' query's signed value rather than the unsigned figure shown in Adj. Qty.
                        ' Example: tlamt 5000, tlmqty1 100 and a query value of 30 give a price of
                        ' 50 and an amount of 1500. Pending has no footer total; only Adj. Qty and
                        ' Amount do.
                        If ReportFilters(7) = "Y" Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value, 2) : j = j + 1
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value * (rs.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value * (rs.Fields("mqty1").Value * -1)), 2) : j = j + 1
                        End If
                        ' The alternate block repeats these steps with aqty1, tlaqty1 and
                        ' AltAdjQty. Its running figure and flag are separate, so the alternate
                        ' unit's pending total does not depend on the main unit's.
                        Str(j) = rs.Fields("aunit").Value : j = j + 1
                        Str(j) = ""
                        j = j + 1

                        If rs.Fields("aqty1").Value < 0 Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("aqty1").Value * -1), 2) : j = j + 1
                        Else
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("aqty1").Value), 2) : j = j + 1
                        End If
                        'Adj. qty
                        If IsDBNull(rs.Fields("tlaqty1").Value) = True Then AltMainOrderQty = 0 Else AltMainOrderQty = rs.Fields("tlaqty1").Value
                        rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1

                        If AQty_TotalOutstanding = 0 Then
                            AltAdjQty = AltMainOrderQty + rs.Fields("aqty1").Value
                            AQty_TotalOutstanding = 1
                        Else
                            parsubtotala = AltAdjQty + rs.Fields("aqty1").Value
                            AltAdjQty = parsubtotala
                        End If
                        'Pend. qty
                        If AltAdjQty < 0 Then
                            Str(j) = NumberToWords.FormatDecimal(AltAdjQty * -1, 2) : j = j + 1
                        Else
                            Str(j) = NumberToWords.FormatDecimal(AltAdjQty, 2) : j = j + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value, 2) : j = j + 1
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value * (rs.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value * (rs.Fields("aqty1").Value * -1)), 2) : j = j + 1
                        End If
                        ' The sub block is the third copy of these steps, with sqty1, tlsqty1,
                        ' SubAdjQty and SQty_TotalOutstanding.
                        Str(j) = rs.Fields("sunit").Value : j = j + 1
                        Str(j) = ""
                        j = j + 1

                        If rs.Fields("sqty1").Value < 0 Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("sqty1").Value * -1), 2) : j = j + 1
                        Else
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("sqty1").Value), 2) : j = j + 1
                        End If
                        'Adj. qty
                        If IsDBNull(rs.Fields("tlsqty1").Value) = True Then SubMainOrderQty = 0 Else SubMainOrderQty = rs.Fields("tlsqty1").Value
                        rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1

                        If SQty_TotalOutstanding = 0 Then
                            SubAdjQty = SubMainOrderQty + rs.Fields("sqty1").Value
                            SQty_TotalOutstanding = 1
                        Else
                            parsubtotals = SubAdjQty + rs.Fields("sqty1").Value
                            SubAdjQty = parsubtotals
                        End If
                        'Pend. qty
                        If SubAdjQty < 0 Then
                            Str(j) = NumberToWords.FormatDecimal(SubAdjQty * -1, 2) : j = j + 1
                        Else
                            Str(j) = NumberToWords.FormatDecimal(SubAdjQty, 2) : j = j + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value, 2) : j = j + 1
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value * (rs.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value * (rs.Fields("sqty1").Value * -1)), 2) : j = j + 1
                        End If
                    Else
                        ' The single-unit modes run the same adjustment steps on qty1, tlqty1 and
                        ' unit, with OrderTotal as the running figure and subtotal as its
                        ' first-row flag.
                        Str(j) = rs.Fields("unit").Value : j = j + 1
                        Str(j) = ""
                        j = j + 1

                        If rs.Fields("qty1").Value < 0 Then
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value * -1), 2) : j = j + 1
                        Else
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value), 2) : j = j + 1
                        End If
                        'Adj. qty
                        If IsDBNull(rs.Fields("tlqty1").Value) = True Then QtyTotal = 0 Else QtyTotal = rs.Fields("tlqty1").Value
                        rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1

                        ' Example: tlqty1 of 50 and query values 10 and 15 on two adjustment rows
                        ' give Pending 40 and then 25.
                        If subtotal = 0 Then
                            OrderTotal = QtyTotal + rs.Fields("qty1").Value
                            subtotal = 1
                        Else
                            parsubtotal = OrderTotal + rs.Fields("qty1").Value
                            OrderTotal = parsubtotal
                        End If
                        'Pend. qty

                        If OrderTotal < 0 Then
                            Str(j) = NumberToWords.FormatDecimal(OrderTotal * -1, 2) : j = j + 1
                        Else
                            Str(j) = NumberToWords.FormatDecimal(OrderTotal, 2) : j = j + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' As in All mode, the amount multiplies the order's average price by
                            ' the query's signed qty1, undoing the sign flip written above.
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value, 2) : j = j + 1
                            Str(j) = NumberToWords.FormatDecimal(rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value * (rs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value * (rs.Fields("qty1").Value * -1)), 2) : j = j + 1
                        End If
                    End If

                    ' Adjustment rows get the same Tag layout as order rows, built from their own
                    ' voucher's code, series and type.
                    Itm = New ListViewItem(Str)
                    Itm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Itm)
                End If
                ' MoveNext is skipped only when the abort check leaves the loop. After an abort,
                ' the rows already added stay in the list and the totals already summed stay in
                ' Throw_Total_Footer.
                rs.MoveNext()
            Loop
            rs.Close()
        End If
        ' These view settings, the flag resets and the hidden bar apply on both paths, including
        ' the skipped refresh. After any call the list is shown as a detail grid with grid lines
        ' and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both session flags end True whichever path ran. The last DoEvents lets the form repaint
        ' with the bar hidden before control returns.
        AppGlobals.Session.tmpentercnt = True
        AppGlobals.Session.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

#Region "Names this class calls shared helpers by"
    ' The names the pending order, challan and job work reports (MixReport2) call ClearReportLabels by.
    Private Sub setupheader(ByVal ParamArray Args() As Object)
        ' Each of these Subs hands its whole ParamArray on unchanged as Args, with nothing added,
        ' dropped or reordered. All the names in this group therefore behave alike, and a call
        ' with no arguments passes an empty array.
        ClearReportLabels(Args)
    End Sub
    Private Sub add_column_header(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadLblHeadFootDetail(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Report_Footer_Array_Blank(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Rep_Calc_Position(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub GodownHeadingDetail(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LblToMasterSet(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reportheaderSetup(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clear_Labels_Headers(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Cleardetails(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub blankallfotterandheader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub CreateReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub cleartotalArray(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub funReset(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearLblTextSub(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reset_Label_FirstHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub format3(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub TermfrmReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Blank_Lb_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadReportHeadersText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReshMastHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Report_Footer_Settings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub msubRefreshReportsWithFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub HideHeader_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub blank_Label(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetReportHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub generatemasHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub EmptyHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeadFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setPrintingHedding(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadHeader_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Throw_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub dispClear(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeaderTotal(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub All_Controls_Vouchers(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clear_headerfooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClrLblLine(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LableReportFormat(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadLstHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub assignHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadReportHeadersInous(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ' The names the pending order, challan and job work reports (MixReport2) call LoadColumnWidths by.
    Private Sub ExcelRowSetup(ByVal ReportName As String, ByVal MastList As ListView)
        ' These six Subs forward ReportName and MastList to LoadColumnWidths unchanged. MastList
        ' is passed ByVal, which copies only the reference, so LoadColumnWidths works on the
        ' caller's own ListView.
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetColumnSetup(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ColumnToFit(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CustomSizeColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setLVWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GridViewColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ' The names the pending order, challan and job work reports (MixReport2) compare
    ' Comp_CompanyDateType with.
    Private Const CompanyDateType_FROMTO As String = CompanyDateTypeAD
    Private Const mDateAsPerAcYear As String = CompanyDateTypeAD
    Private Const CompDate_BS As String = CompanyDateTypeAD
    Private Const CompDateType_CHRISTIAN As String = CompanyDateTypeAD
    Private Const EngFinDateType As String = CompanyDateTypeAD
    Private Const Comp_CompanyDateType_Financial As String = CompanyDateTypeAD
    Private Const DDMMYYYY As String = CompanyDateTypeAD
    Private Const DateTypeMDY As String = CompanyDateTypeAD
    Private Const bActiveYear As String = CompanyDateTypeAD
    Private Const ServerDateFormatType As String = CompanyDateTypeAD
    Private Const adCompDateBS As String = CompanyDateTypeAD
    Private Const CalendarAD As String = CompanyDateTypeAD
    Private Const DateTypedd_MM_yyyy As String = CompanyDateTypeAD
    Private Const gCnst_CompanyDateType_FY As String = CompanyDateTypeAD
    Private Const Cas As String = CompanyDateTypeAD
    Private Const CalenderType_Nepali As String = CompanyDateTypeAD
    Private Const CompDateType_ADBS As String = CompanyDateTypeAD
    Private Const sad_Date As String = CompanyDateTypeAD
    Private Const DateTypeBAD As String = CompanyDateTypeAD
    Private Const MIS_DateType As String = CompanyDateTypeAD
    Private Const DayDateType As String = CompanyDateTypeAD
#End Region

End Class
