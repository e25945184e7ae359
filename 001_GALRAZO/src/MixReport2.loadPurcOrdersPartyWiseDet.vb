' Builds the "Pending Purchase Orders - Party Wise Details" report in a ListView. It lays out
' columns from the unit and price filters, then composes one SQL statement whose two UNION ALL
' halves return order lines (method 1) and adjustment lines (method 2). It walks the resulting
' ADODB recordset and adds one row per record. Order rows show ordered quantity, rate and amount,
' while adjustment rows show adjusted quantity and a running pending balance seeded from the
' item's ordered total. Footer totals build up in Throw_Total_Footer at each column's index, and
' the shared AppGlobals flags reportAbort and tmpentercnt stop the row loop and are both set True
' on exit.
Partial Public Class MixReport2


    Public Sub loadPurcOrdersPartyWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A call made while RefreshReport is checked and ReportReload is still True from the
        ' previous build does not rebuild. It only raises the shared abort flag that the row loop
        ' checks and hides the progress bar, and DoEvents lets pending UI messages run before the
        ' common tail below.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is set True at the start of a build so that the next call with
            ' RefreshReport checked takes the abort branch above. Both items and columns are
            ' cleared because the column set depends on the unit and price filters and can differ
            ' from the last run.
            ReportReload = True : LableHading.Text = "Pending Purchase Orders - Party Wise Details" : MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            makeHeaderEmpty(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            makeHeaderEmpty(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' These six leading columns are the same in every layout. The row loop writes cells 0
            ' to 5 in this order (reference, date, due date, voucher number, type, item name)
            ' before the unit blocks start at index 6.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left) : MastList.Columns.Add("Date", 100, HorizontalAlignment.Left) : MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left) : MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left) : MastList.Columns.Add("Type", 80, HorizontalAlignment.Left) : MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' The layout depends on the unit filter. "All" gives three blocks (main, alternate,
            ' sub) of unit, ordered, adjusted and pending, and each block gets Price and Amount
            ' only when ReportFilters(7) is "Y". The loop below fills cells in exactly this order.
            If ReportFilters(6) = "All" Then
                ' With prices on, the All layout has 6 + 3 × (4 + 2) = 24 columns, indices 0 to
                ' 23. Without prices it has 6 + 3 × 4 = 18.
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left) : MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left) : MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left) : MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            Else
                ' Any unit filter other than All gets one block of four columns, or six with
                ' prices, so the widest single-unit layout has 12 columns.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left) : MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Header dates follow the same rule as the row cells: FormatDateVAT when the company
            ' date type equals VATDateType, otherwise a dd-MM-yyyy pattern.
            If AppGlobals.Comp_CompanyDateType = VATDateType Then
                Lbl_Header2.Text = "From : " & FormatDateVAT(CDate(ReportFilters(3))) & " To : " & FormatDateVAT(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' These headers echo the filter text at positions 11, 0 and 10 as given, not the codes
            ' that the query derives from them through MasterData.MasterName2Code.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) : Lbl_Header4.Text = "Party Name : " & ReportFilters(0) : Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
            Dim tmpcriteria As String
            ' tmpcriteria is spliced into the correlated subqueries so their totals respect the
            ' same date window as the outer rows. Filter 5 equal to "Due" picks duedate and any
            ' other value picks dated, and both bounds are inclusive.
            If ReportFilters(5) = "Due" Then
                tmpcriteria = " and ip.duedate>=" & ConvertDateToString(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & ConvertDateToString(CDate(ReportFilters(4)), 0, False) & ""
            Else
                tmpcriteria = " and ip.dated>=" & ConvertDateToString(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & ConvertDateToString(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' tmparr has 41 slots (0 to 40), more than the 24 the widest layout fills. It is
            ' reused for every row and passed whole to the ListViewItem constructor.
            Dim tmprow As ListViewItem : Dim tmparr(40) As String : Dim tCnt As Long = -1 : Dim SqlStr1 As String : Dim I As Integer
            ' Each of these four lines serves one quantity block (single, main, alternate, sub).
            ' The p-prefixed variable holds the running pending balance, Q1, M1, A1 or S1 flags
            ' that the first adjustment row has been seen, the plain name is a scratch sum, and
            ' the tl variable holds the ordered total read from the current row.
            Dim pqty, Q1, qty, tlqty As Double
            Dim pmqty, M1, mqty, tlM1 As Double
            Dim paqty, A1, aqty, tlA1 As Double
            Dim psqty, S1, sqty, tlS1 As Double
            ' These columns are common to both halves of the union: the grouping key, then series
            ' from tran1 by voucher code, and item and party names from master1. UNION ALL needs
            ' both halves to list the same columns in the same order, which is why placeholders
            ' such as 0 as tlmqty1 appear below.
            SqlStr1 = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' In the order half, mqty1 is not the line's own quantity. It sums Mainqty over
                ' method 1 rows of vchtype 13 for the same item, MC code, bin code, refcode and
                ' rectype in the date window, whatever the party or reference number. The tl and p
                ' columns are constant 0 here because the loop reads them only on method 2 rows.
                SqlStr1 = SqlStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode  " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' munit is the name of the master1 row whose code is the item's v1 value, taken
                ' from the item row with mastertype 6. aunit and sunit below do the same with v4
                ' and v8.
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                SqlStr1 = SqlStr1 & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode  " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                SqlStr1 = SqlStr1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode  " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes alias their sum to qty1 and their unit to unit, so the
                ' loop's non-All branch reads the same field names whichever quantity column was
                ' chosen.
                SqlStr1 = SqlStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode  " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SqlStr1 = SqlStr1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode  " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SqlStr1 = SqlStr1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode  " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt totals amount over the same scope as the ordered quantity. The Price cell of an
            ' order row is therefore an item-level amount divided by an item-level quantity. tlamt
            ' is a 0 placeholder to match the second half.
            SqlStr1 = SqlStr1 & " (select sum(amount) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode  " & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as amt,0 as tlamt"
            If ReportFilters(5) = "Due" Then
                ' The outer filter of the order half is method 1, vchtype 13, the rectype, and the
                ' inclusive date window on the column chosen by filter 5.
                SqlStr1 = SqlStr1 & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(13)  and duedate>=" & ConvertDateToString(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & ConvertDateToString(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SqlStr1 = SqlStr1 & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(13)  and dated>=" & ConvertDateToString(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ConvertDateToString(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' The item, MC and bin filter names go through MasterData.MasterName2Code with second
            ' arguments 6, 11 and 130, and the returned values are compared with the stored codes.
            ' The same lookups recur inside the subqueries.
            SqlStr1 = SqlStr1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & ""
            SqlStr1 = SqlStr1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' Single quotes in the reference number are doubled so the value stays inside its SQL
            ' string literal. refcode and rectype are inserted as written, without quoting.
            SqlStr1 = SqlStr1 & " and refno = '" & Replace(Convert.ToString(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Grouping on the line key collapses rows that share the same voucher line into one
            ' output row, and the correlated subqueries are evaluated once per group.
            SqlStr1 = SqlStr1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
            ' UNION ALL returns both halves in one recordset without removing duplicates. The loop
            ' tells order lines from adjustment lines by the method field.
            SqlStr1 = SqlStr1 & " union all "
            SqlStr1 = SqlStr1 & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' In the adjustment half, qty1-style columns sum method=2 quantities for the same
                ' voucher line (vchcode, itemsrno, srno). The tl columns repeat the ordered total from the first half,
                ' so each adjustment row carries the total it is measured against.
                SqlStr1 = SqlStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as mqty1,"
                SqlStr1 = SqlStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as tlmqty1,"
                SqlStr1 = SqlStr1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & tmpcriteria & " and ip.vchcode=vchitemref.vchcode ) as pmqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                SqlStr1 = SqlStr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & tmpcriteria & "" & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as aqty1,"
                SqlStr1 = SqlStr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as tlaqty1,"
                SqlStr1 = SqlStr1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode) as paqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                SqlStr1 = SqlStr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as sqty1,"
                SqlStr1 = SqlStr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as tlsqty1,"
                SqlStr1 = SqlStr1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode) as psqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                SqlStr1 = SqlStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as qty1,"
                SqlStr1 = SqlStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as tlqty1,"
                SqlStr1 = SqlStr1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.refcode=" & ReportFilters(8) & "" & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SqlStr1 = SqlStr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & tmpcriteria & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                SqlStr1 = SqlStr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as tlqty1,"
                SqlStr1 = SqlStr1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SqlStr1 = SqlStr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & tmpcriteria & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                SqlStr1 = SqlStr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as tlqty1,"
                SqlStr1 = SqlStr1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SqlStr1 = SqlStr1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            SqlStr1 = SqlStr1 & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & tmpcriteria & "  and ip.vchcode=vchitemref.vchcode) as amt,"
            ' tlamt is the item-level ordered amount, with the same scope as the tl quantity
            ' columns. The loop divides it by those totals to get the rate shown on adjustment
            ' rows.
            SqlStr1 = SqlStr1 & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1" & tmpcriteria & ") as tlamt"
            If ReportFilters(5) = "Due" Then
                ' The adjustment half filters on method, rectype, refcode, item, party and the
                ' date window.
                SqlStr1 = SqlStr1 & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "  and duedate>=" & ConvertDateToString(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & ConvertDateToString(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SqlStr1 = SqlStr1 & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "  and dated>=" & ConvertDateToString(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & ConvertDateToString(CDate(ReportFilters(4)), 0, False) & ""
            End If
            SqlStr1 = SqlStr1 & " and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Unlike the order half, no outer condition here restricts mccode or bincode, which
            ' appear only inside the tl subqueries, and refno is not filtered at all.
            SqlStr1 = SqlStr1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' ORDER BY applies to the whole union, so adjustment rows interleave with order rows
            ' by date, voucher code, item line, line and refcode. The running pending balance in
            ' the loop follows this order, so changing it changes the balances shown.
            SqlStr1 = SqlStr1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"
            ' Balances and first-row flags start at zero once per call and are not reset inside
            ' the loop. One pending chain per block therefore runs through all adjustment rows of
            ' the report rather than restarting per voucher.
            pqty = 0 : Q1 = 0 : qty = 0 : tlqty = 0
            pmqty = 0 : M1 = 0 : mqty = 0 : tlM1 = 0
            paqty = 0 : A1 = 0 : aqty = 0 : tlA1 = 0
            psqty = 0 : S1 = 0 : sqty = 0 : tlS1 = 0
            Dim MasterRes As New ADODB.Recordset
            ' The returned ADODB recordset is read forward with MoveNext and closed after the
            ' loop, including after an abort.
            MasterRes = QueryExecutor.RunSqlQueryReturn(SqlStr1, 1)
            Dim tmpSrNo As Integer
            tmpSrNo = 1
            Do While MasterRes.EOF = False
                ' reportAbort is checked before each record. Because this method sets it True on
                ' both exit paths, it must be False when a build starts, or the loop stops before
                ' the first row and only the headers remain.
                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress counts rows from 1, so 4 records give 25, 50, 75 and 100. With 3
                ' records the quotients 33.33 and 66.67 are stored as 33 and 67 in the Integer
                ' Value.
                PrgressBar.Value = tmpSrNo / MasterRes.RecordCount * 100
                tmpSrNo = tmpSrNo + 1
                ' Cells are blanked before each row because tmparr is reused. Price and amount
                ' cells that are skipped when a total is null must not show the previous row's
                ' values.
                tmparr(0) = "" : tmparr(1) = "" : tmparr(2) = "" : tmparr(3) = "" : tmparr(4) = "" : tmparr(5) = "" : tmparr(6) = "" : tmparr(7) = "" : tmparr(8) = "" : tmparr(9) = "" : tmparr(10) = "" : tmparr(11) = "" : tmparr(13) = "" : tmparr(13) = "" : tmparr(14) = "" : tmparr(15) = "" : tmparr(16) = "" : tmparr(17) = "" : tmparr(18) = "" : tmparr(19) = "" : tmparr(20) = "" : tmparr(21) = "" : tmparr(22) = "" : tmparr(23) = "" : tmparr(24) = "" : tmparr(25) = "" : tmparr(26) = "" : tmparr(27) = "" : tmparr(28) = "" : tmparr(29) = "" : tmparr(30) = "" : tmparr(31) = "" : tmparr(32) = "" : tmparr(33) = "" : tmparr(34) = "" : tmparr(35) = "" : tmparr(36) = "" : tmparr(37) = ""
                I = 0
                If MasterRes.Fields("method").Value = 1 Then
                    ' The amount is made non-negative in the recordset field itself, before it is
                    ' shown or divided.
                    If MasterRes.Fields("amt").Value < 0 Then
                        MasterRes.Fields("amt").Value = MasterRes.Fields("amt").Value * -1
                    End If
                    tmparr(I) = MasterRes.Fields("refno").Value : I = I + 1
                    If AppGlobals.Comp_CompanyDateType = VATDateType Then tmparr(I) = FormatDateVAT(CDate(MasterRes.Fields("dated").Value)) Else tmparr(I) = Format(MasterRes.Fields("dated").Value, "dd-MM-yyyy")
                    I = I + 1
                    If AppGlobals.Comp_CompanyDateType = VATDateType Then tmparr(I) = FormatDateVAT(CDate(MasterRes.Fields("duedate").Value)) Else tmparr(I) = Format(MasterRes.Fields("duedate").Value, "dd-MM-yyyy")
                    I = I + 1
                    ' A negative voucher code shows the reference number in the voucher number
                    ' column instead of vchno.
                    If MasterRes.Fields("vchcode").Value < 0 Then
                        tmparr(I) = Trim(MasterRes.Fields("refno").Value) : I = I + 1
                    Else
                        tmparr(I) = Trim(MasterRes.Fields("vchno").Value) : I = I + 1
                    End If
                    tmparr(I) = MasterData.Vchtype2ShortName(MasterRes.Fields("vchtype").Value) : I = I + 1
                    tmparr(I) = MasterRes.Fields("Iname").Value : I = I + 1
                    If ReportFilters(6) = "All" Then
                        tmparr(I) = MasterRes.Fields("munit").Value : I = I + 1
                        ' Order rows add their ordered quantity to the footer total at the same
                        ' column index. A blank footer entry is first set to 0 so that CDbl does
                        ' not fail on an empty string.
                        tmparr(I) = ConvDBL(MasterRes.Fields("mqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("mqty1").Value), 2) : I = I + 1
                        ' Order rows leave the adjusted and pending cells empty; only method 2
                        ' rows fill those.
                        tmparr(I) = "" : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the item-level amount over the item-level ordered quantity,
                            ' so amt 5000 with mqty1 100 gives 50. The Amount cell shows amt
                            ' itself, not the price times this line's quantity.
                            tmparr(I) = ConvDBL(MasterRes.Fields("amt").Value / MasterRes.Fields("mqty1").Value, 2) : I = I + 1
                            tmparr(I) = ConvDBL(MasterRes.Fields("amt").Value, 2) : I = I + 1
                        End If
                        ' The alternate and sub blocks repeat this pattern with aqty1 and sqty1,
                        ' each dividing the same amt by its own quantity.
                        tmparr(I) = MasterRes.Fields("aunit").Value : I = I + 1
                        tmparr(I) = ConvDBL(MasterRes.Fields("aqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("aqty1").Value), 2) : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        If ReportFilters(7) = "Y" Then
                            tmparr(I) = ConvDBL(MasterRes.Fields("amt").Value / MasterRes.Fields("aqty1").Value, 2) : I = I + 1
                            tmparr(I) = ConvDBL(MasterRes.Fields("amt").Value, 2) : I = I + 1
                        End If
                        tmparr(I) = MasterRes.Fields("sunit").Value : I = I + 1
                        tmparr(I) = ConvDBL(MasterRes.Fields("sqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("sqty1").Value), 2) : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        If ReportFilters(7) = "Y" Then
                            tmparr(I) = ConvDBL(MasterRes.Fields("amt").Value / MasterRes.Fields("sqty1").Value, 2) : I = I + 1
                            tmparr(I) = ConvDBL(MasterRes.Fields("amt").Value, 2) : I = I + 1
                        End If
                    Else
                        ' In the single-unit layout, the same four or six cells are read from the
                        ' qty1 and unit aliases.
                        tmparr(I) = MasterRes.Fields("unit").Value : I = I + 1
                        tmparr(I) = ConvDBL(MasterRes.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("qty1").Value), 2) : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        If ReportFilters(7) = "Y" Then
                            tmparr(I) = ConvDBL(MasterRes.Fields("amt").Value / MasterRes.Fields("qty1").Value, 2) : I = I + 1
                            tmparr(I) = ConvDBL(MasterRes.Fields("amt").Value, 2) : I = I + 1
                        End If
                    End If
                    tmprow = New ListViewItem(tmparr)
                    ' The Tag packs vchcode, series and vchtype separated by semicolons, with a
                    ' trailing semicolon, for code that reads a selected row.
                    tmprow.Tag = MasterRes.Fields("vchcode").Value & ";" & MasterRes.Fields("series").Value & ";" & MasterRes.Fields("vchtype").Value & ";"
                    MastList.Items.Add(tmprow)
                Else
                    ' On adjustment rows, tlamt is made non-negative when it is not null, because
                    ' it feeds the rate below. A null tlamt is left unchanged.
                    If Not IsDBNull(MasterRes.Fields("tlamt").Value) AndAlso MasterRes.Fields("tlamt").Value < 0 Then
                        MasterRes.Fields("tlamt").Value = MasterRes.Fields("tlamt").Value * -1
                    End If
                    tmparr(I) = MasterRes.Fields("refno").Value : I = I + 1
                    If AppGlobals.Comp_CompanyDateType = VATDateType Then tmparr(I) = FormatDateVAT(CDate(MasterRes.Fields("dated").Value)) Else tmparr(I) = Format(MasterRes.Fields("dated").Value, "dd-MM-yyyy")
                    I = I + 1
                    If AppGlobals.Comp_CompanyDateType = VATDateType Then tmparr(I) = FormatDateVAT(CDate(MasterRes.Fields("duedate").Value)) Else tmparr(I) = Format(MasterRes.Fields("duedate").Value, "dd-MM-yyyy")
                    I = I + 1
                    If MasterRes.Fields("vchcode").Value < 0 Then
                        tmparr(I) = Trim(MasterRes.Fields("refno").Value) : I = I + 1
                    Else
                        tmparr(I) = Trim(MasterRes.Fields("vchno").Value) : I = I + 1
                    End If
                    tmparr(I) = MasterData.Vchtype2ShortName(MasterRes.Fields("vchtype").Value) : I = I + 1
                    tmparr(I) = MasterRes.Fields("Iname").Value : I = I + 1
                    If ReportFilters(6) = "All" Then
                        tmparr(I) = MasterRes.Fields("munit").Value : I = I + 1
                        ' Ordered quantity is blank on adjustment rows. The adjusted quantity is
                        ' shown and added to the footer as a magnitude whatever its stored sign.
                        tmparr(I) = "" : I = I + 1
                        If MasterRes.Fields("mqty1").Value < 0 Then
                            tmparr(I) = ConvDBL(MasterRes.Fields("mqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("mqty1").Value * -1), 2) : I = I + 1
                        Else
                            tmparr(I) = ConvDBL(MasterRes.Fields("mqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("mqty1").Value), 2) : I = I + 1
                        End If
                        ' A null item total counts as 0, so a chain seeded from such a row starts
                        ' from the adjustment alone. tlM1 is read on every row but only matters on
                        ' the first.
                        If IsDBNull(MasterRes.Fields("tlmqty1").Value) Then tlM1 = 0 Else tlM1 = MasterRes.Fields("tlmqty1").Value
                        ' The first adjustment row seeds the main-unit pending balance with the
                        ' item's ordered total, and later rows add their adjustment to the
                        ' previous balance. For example, with tlmqty1 100 and mqty1 values -30
                        ' then -50, the rows show adjusted 30 and 50 and pending 70 and 20.
                        If M1 = 0 Then
                            pmqty = tlM1 + MasterRes.Fields("mqty1").Value
                            M1 = 1
                        Else
                            mqty = pmqty + MasterRes.Fields("mqty1").Value
                            pmqty = mqty
                        End If
                        ' Pending is displayed without its sign, but pmqty keeps the sign for the
                        ' next row and for the Amount cell.
                        If pmqty < 0 Then
                            tmparr(I) = ConvDBL((pmqty * -1), 2) : I = I + 1
                        Else
                            tmparr(I) = ConvDBL(pmqty, 2) : I = I + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(MasterRes.Fields("tlmqty1").Value) Then tmparr(I) = ConvDBL(MasterRes.Fields("tlamt").Value / MasterRes.Fields("tlmqty1").Value, 2)
                            I = I + 1
                            If Not IsDBNull(MasterRes.Fields("tlmqty1").Value) Then tmparr(I) = ConvDBL((MasterRes.Fields("tlamt").Value / MasterRes.Fields("tlmqty1").Value) * pmqty, 2)
                            I = I + 1
                        End If
                        ' The alternate and sub blocks repeat the main-unit steps with their own
                        ' balance and flag (paqty with A1, psqty with S1), so the three pending
                        ' chains run independently.
                        tmparr(I) = MasterRes.Fields("aunit").Value : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        If MasterRes.Fields("aqty1").Value < 0 Then
                            tmparr(I) = ConvDBL(MasterRes.Fields("aqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("aqty1").Value * -1), 2) : I = I + 1
                        Else
                            tmparr(I) = ConvDBL(MasterRes.Fields("aqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("aqty1").Value), 2) : I = I + 1
                        End If
                        If IsDBNull(MasterRes.Fields("tlaqty1").Value) Then tlA1 = 0 Else tlA1 = MasterRes.Fields("tlaqty1").Value
                        If A1 = 0 Then
                            paqty = tlA1 + MasterRes.Fields("aqty1").Value
                            A1 = 1
                        Else
                            aqty = paqty + MasterRes.Fields("aqty1").Value
                            paqty = aqty
                        End If
                        If paqty < 0 Then
                            tmparr(I) = ConvDBL(paqty * -1, 2) : I = I + 1
                        Else
                            tmparr(I) = ConvDBL(paqty, 2) : I = I + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(MasterRes.Fields("tlaqty1").Value) Then tmparr(I) = ConvDBL(MasterRes.Fields("tlamt").Value / MasterRes.Fields("tlaqty1").Value, 2)
                            I = I + 1
                            If Not IsDBNull(MasterRes.Fields("tlaqty1").Value) Then tmparr(I) = ConvDBL((MasterRes.Fields("tlamt").Value / MasterRes.Fields("tlaqty1").Value) * paqty, 2)
                            I = I + 1
                        End If
                        tmparr(I) = MasterRes.Fields("sunit").Value : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        If MasterRes.Fields("sqty1").Value < 0 Then
                            tmparr(I) = ConvDBL(MasterRes.Fields("sqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("sqty1").Value * -1), 2) : I = I + 1
                        Else
                            tmparr(I) = ConvDBL(MasterRes.Fields("sqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("sqty1").Value), 2) : I = I + 1
                        End If
                        If IsDBNull(MasterRes.Fields("tlsqty1").Value) Then tlS1 = 0 Else tlS1 = MasterRes.Fields("tlsqty1").Value
                        If S1 = 0 Then
                            psqty = tlS1 + MasterRes.Fields("sqty1").Value
                            S1 = 1
                        Else
                            sqty = psqty + MasterRes.Fields("sqty1").Value
                            psqty = sqty
                        End If
                        If psqty < 0 Then
                            tmparr(I) = ConvDBL(psqty * -1, 2) : I = I + 1
                        Else
                            tmparr(I) = ConvDBL(psqty, 2) : I = I + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(MasterRes.Fields("tlsqty1").Value) Then tmparr(I) = ConvDBL(MasterRes.Fields("tlamt").Value / MasterRes.Fields("tlsqty1").Value, 2)
                            I = I + 1
                            If Not IsDBNull(MasterRes.Fields("tlsqty1").Value) Then tmparr(I) = ConvDBL((MasterRes.Fields("tlamt").Value / MasterRes.Fields("tlsqty1").Value) * psqty, 2)
                            I = I + 1
                        End If
                    Else
                        ' Single-unit adjustment rows follow the same steps with qty1, tlqty1,
                        ' pqty and Q1.
                        tmparr(I) = MasterRes.Fields("unit").Value : I = I + 1
                        tmparr(I) = "" : I = I + 1
                        If MasterRes.Fields("qty1").Value < 0 Then
                            tmparr(I) = ConvDBL(MasterRes.Fields("qty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("qty1").Value * -1), 2) : I = I + 1
                        Else
                            tmparr(I) = ConvDBL(MasterRes.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = ConvDBL(CDbl(Throw_Total_Footer(I)) + CDbl(MasterRes.Fields("qty1").Value), 2) : I = I + 1
                        End If
                        If IsDBNull(MasterRes.Fields("tlqty1").Value) Then tlqty = 0 Else tlqty = MasterRes.Fields("tlqty1").Value
                        If Q1 = 0 Then
                            pqty = tlqty + MasterRes.Fields("qty1").Value
                            Q1 = 1
                        Else
                            qty = pqty + MasterRes.Fields("qty1").Value
                            pqty = qty
                        End If
                        If pqty < 0 Then
                            tmparr(I) = ConvDBL(pqty * -1, 2) : I = I + 1
                        Else
                            tmparr(I) = ConvDBL(pqty, 2) : I = I + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(MasterRes.Fields("tlqty1").Value) Then tmparr(I) = ConvDBL(MasterRes.Fields("tlamt").Value / MasterRes.Fields("tlqty1").Value, 2)
                            I = I + 1
                            If Not IsDBNull(MasterRes.Fields("tlqty1").Value) Then tmparr(I) = ConvDBL((MasterRes.Fields("tlamt").Value / MasterRes.Fields("tlqty1").Value) * pqty, 2)
                            I = I + 1
                        End If
                    End If
                    tmprow = New ListViewItem(tmparr)
                    ' Adjustment rows use the same Tag format as order rows, so both kinds of row
                    ' carry their voucher code, series and voucher type in one layout.
                    tmprow.Tag = MasterRes.Fields("vchcode").Value & ";" & MasterRes.Fields("series").Value & ";" & MasterRes.Fields("vchtype").Value & ";"

                    MastList.Items.Add(tmprow)
                End If
                ' MoveNext runs after either branch. An Exit Do from the abort check skips it and
                ' goes straight to Close.
                MasterRes.MoveNext()
            Loop
            MasterRes.Close()
        End If
        ' These view settings and the saved column widths are applied on both branches, including
        ' the refresh branch that builds no columns.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' setSavedLvwColWidth receives the key PurcOrdersPartyWisedet with the list after its
        ' columns have been added.
        setSavedLvwColWidth("PurcOrdersPartyWisedet", MastList)
        ' Both shared flags end True on either path, the progress bar is hidden, and DoEvents lets
        ' the finished list paint before control returns.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
