' Builds a pending purchase-challan report for one party, item and reference number in a ListView,
' listing order rows (method 1) and the adjustment rows (method 2) that draw them down. The column
' layout comes from the unit and price filters, and the filter values are written into the header
' labels. A single UNION ALL query then returns order rows in its first half and adjustment rows
' in its second, sorted by date, reference and method. Each record becomes one ListView line.
' Quantities and amounts add into Throw_Total_Footer at their column index, and a running pending
' balance carries across adjustment rows. Abort and reload state passes through AppGlobals and the
' ByRef ReportReload flag.
Imports GALRAZO.CommonLib
Imports ADODB
Imports System.Data.SQLite
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters slots read here: 0 party name, 1 reference number, 2 item name, 3 and 4 from
    ''' and to dates, 5 date basis ("Due" filters on due date), 6 unit choice ("ALL", "Main",
    ''' "Alternate", "Sub"), 7 "Y" to add price and amount columns, 8 refcode, 9 rectype, 10 MC
    ''' name, 11 bin name. Throw_Total_Footer is filled by column index, so its slots must line up
    ''' with the columns this method builds.
    ''' </summary>
    Public Sub loadPurcChallanPartywisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Every date display below compares the company date type against this constant. On a
        ' match, dates go through DateMitiSetup; otherwise they are formatted as dd-MM-yyyy.
        Const DateMiti As String = CompanyDateTypeAD
        Dim bki As Integer
        ' When the refresh box is ticked after a load has already run, no query is built. The
        ' shared abort flag that the record loop checks before each row is raised, the progress
        ' bar is hidden, and control drops to the common list settings at the end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the ByRef flag tells the caller a load has happened, so a later call with
            ' the refresh box ticked takes the abort branch above instead of reloading.
            ReportReload = True
            LableHading.Text = "Pending Purchase Challan (Party Wise) Details"
            ' Both the items and the columns are cleared because the column set depends on filters
            ' 6 and 7. Leftover columns from an earlier layout would no longer match the EXTRAITEM
            ' positions filled below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            setupheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            setupheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The first six columns (reference, date, due date, voucher number, type, item) sit at
            ' indices 0 to 5 in every layout. Both record branches fill those indices in the same
            ' order.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' With "ALL" there are three unit groups of Unit, Ord, Adj and Pending, each followed
            ' by Price and Amount when filter 7 is "Y". That gives 6 + 3×6 = 24 columns with
            ' prices or 18 without. A single unit gives 12 or 10. The fill code advances J through
            ' exactly this sequence, so any column added or moved here must be mirrored there.
            If ReportFilters(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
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
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The header shows the raw from and to filter dates, rendered the same way as the row
            ' dates.
            If AppGlobals.Comp_CompanyDateType = DateMiti Then
                Lbl_Header2.Text = "From : " & DateMitiSetup(ReportFilters(3)) & " To : " & DateMitiSetup(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' Header lines echo the bin, party and MC names exactly as the filters hold them.
            ' These same names are turned into codes for the query below.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

            Dim lsvitem As ListViewItem
            ' Forty-one slots is more than the widest layout of 24 columns, so J never runs past
            ' the array in any layout built above.
            Dim EXTRAITEM(40) As String
            Dim J As Integer
            Dim SQLQuery As String = ""
            Dim rs As ADODB.Recordset

            Dim LTstockqty, CRRqty, qq1, tlmq1 As Double
            Dim LTstock, CRR, mq1, Ttotal As Double
            Dim LTstockalt, CRRalt, aq1, Ttotalalt As Double
            Dim LTstocksub, CRRsub, sq1, Ttotalsub As Double


            ' First half: order rows. Every selected plain column also appears in the GROUP BY, so
            ' several vchitemref lines of one voucher collapse into one row. Series comes from
            ' tran1 by vchcode, and item and party names come from master1 by code.
            SQLQuery = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SQLQuery = SQLQuery & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                ' In the order (method=1) half, the quantity subqueries are tied to vchcode.
                ' Each order row therefore shows the sum over the method-1 rows of its own voucher
                ' with the same item, reference, rectype, cost centre and bin.
                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the master1 name whose code equals v1 of the item's master1 row
                ' (mastertype 6). The alternate and sub units below read v4 and v8 the same way.
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                SQLQuery = SQLQuery & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as aqty1,0 as tlaqty1,0 as paqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                SQLQuery = SQLQuery & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as sqty1,0 as tlsqty1,0 as psqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit modes use the aliases qty1, tlqty1, pqty1 and unit whichever unit is
                ' chosen, so the fill loop reads the same field names for Main, Alternate and Sub.
                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as qty1,0 as tlqty1,0 as pqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SQLQuery = SQLQuery & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as qty1,0 as tlqty1,0 as pqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SQLQuery = SQLQuery & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as qty1,0 as tlqty1,0 as pqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the summed amount of this voucher's order lines. tlamt is a constant 0 here
            ' so that both halves of the UNION ALL have the same column count and order; the
            ' second half puts the real order total in that position.
            SQLQuery = SQLQuery & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1  and ip.vchcode=vchitemref.vchcode) as amt,0 as tlamt"
            ' Filter 5 decides whether the date range applies to duedate or to dated. The dates
            ' pass through toLongDate before being compared with the stored column.
            If ReportFilters(5) = "Due" Then
                SQLQuery = SQLQuery & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(4)  " & " and duedate>=" & toLongDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & toLongDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SQLQuery = SQLQuery & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(4)  " & " and dated>=" & toLongDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & toLongDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Item, MC, bin and party are matched by equality on codes that
            ' MasterData.MasterName2Code derives from the filter names (kind 6, 11, 130 and 2).
            ' The result therefore covers one item, MC, bin and party combination.
            SQLQuery = SQLQuery & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            SQLQuery = SQLQuery & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' The reference number is single-quoted with apostrophes doubled. refcode and rectype
            ' are inserted unquoted, so filters 8 and 9 must hold numeric text for the SQL to
            ' parse.
            SQLQuery = SQLQuery & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            SQLQuery = SQLQuery & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
            ' UNION ALL keeps every row from both halves. The method column (1 or 2) tells the
            ' loop which half a row came from.
            SQLQuery = SQLQuery & " union all "

            ' Second half: adjustment rows. Its outer WHERE has no vchtype restriction, unlike the
            ' first half, so method-2 lines of any voucher type appear, while the subqueries still
            ' exclude vchtype 0.
            SQLQuery = SQLQuery & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SQLQuery = SQLQuery & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                ' In this half, mqty1 is the negated sum of this voucher's method-2 quantity.
                ' tlmqty1 is the method-1 quantity summed over all vouchers of this reference and
                ' is not tied to vchcode. For example, order vouchers of 60 and 40 give tlmqty1 =
                ' 100 on every adjustment row.
                SQLQuery = SQLQuery & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as mqty1,"
                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlmqty1,"
                ' pmqty1 has no method filter, so it sums every line of this voucher for the item
                ' and reference. The fill loop does not read it.
                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pmqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                SQLQuery = SQLQuery & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as aqty1,"
                SQLQuery = SQLQuery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlaqty1,"
                SQLQuery = SQLQuery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as paqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                SQLQuery = SQLQuery & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as sqty1,"
                SQLQuery = SQLQuery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlsqty1,"
                SQLQuery = SQLQuery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as psqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                SQLQuery = SQLQuery & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SQLQuery = SQLQuery & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                SQLQuery = SQLQuery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                SQLQuery = SQLQuery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SQLQuery = SQLQuery & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                SQLQuery = SQLQuery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                SQLQuery = SQLQuery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated method-2 amount of this voucher. tlamt is the total order amount
            ' across all vouchers, which the loop divides by the order quantity total to get an
            ' average order price.
            SQLQuery = SQLQuery & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as amt,"
            SQLQuery = SQLQuery & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlamt"
            If ReportFilters(5) = "Due" Then
                SQLQuery = SQLQuery & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "  " & " and duedate>=" & toLongDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & toLongDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SQLQuery = SQLQuery & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "" & " and dated>=" & toLongDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & toLongDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            SQLQuery = SQLQuery & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            SQLQuery = SQLQuery & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            SQLQuery = SQLQuery & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Sorting by dated, refno and then method puts a date's order rows before its
            ' adjustment rows. The running pending balance is built in this row sequence.
            SQLQuery = SQLQuery & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            ' All balances and flags start at zero on each load, so the first adjustment row of
            ' this report seeds the balance from its own order total.
            LTstockqty = 0
            CRRqty = 0
            qq1 = 0
            tlmq1 = 0
            LTstock = 0
            CRR = 0
            mq1 = 0
            Ttotal = 0
            LTstockalt = 0
            CRRalt = 0
            aq1 = 0
            Ttotalalt = 0
            LTstocksub = 0
            CRRsub = 0
            sq1 = 0
            Ttotalsub = 0
            rs = New ADODB.Recordset

            ' The recordset from QueryExecutor replaces the empty one created just above; the loop
            ' reads it front to back with MoveNext.
            rs = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)

            ' bki counts from 1, so the first record already shows progress and the last record
            ' reaches 100.
            bki = 1


            While Not (rs.EOF = True)
                ' The shared flag lets another path stop the fill between records. Rows already
                ' added stay in the list, and the footer totals cover only those rows.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' The ratio is scaled to a percentage and converted to the bar's integer Value.
                ' For 3 records the bar reads 33, 67 and 100.
                PrgressBar.Value = (bki / rs.RecordCount) * 100

                bki = bki + 1


                ' All slots used by any layout are blanked at the start of each record, so no text
                ' from the previous record can appear under a column this one leaves empty.
                EXTRAITEM(0) = ""
                EXTRAITEM(1) = ""
                EXTRAITEM(2) = ""
                EXTRAITEM(3) = ""
                EXTRAITEM(4) = ""
                EXTRAITEM(5) = ""
                EXTRAITEM(6) = ""
                EXTRAITEM(7) = ""
                EXTRAITEM(8) = ""
                EXTRAITEM(9) = ""
                EXTRAITEM(10) = ""
                EXTRAITEM(11) = ""
                EXTRAITEM(12) = ""
                EXTRAITEM(13) = ""
                EXTRAITEM(14) = ""
                EXTRAITEM(15) = ""
                EXTRAITEM(16) = ""
                EXTRAITEM(17) = ""
                EXTRAITEM(18) = ""
                EXTRAITEM(19) = ""
                EXTRAITEM(20) = ""
                EXTRAITEM(21) = ""
                EXTRAITEM(22) = ""
                EXTRAITEM(23) = ""
                EXTRAITEM(24) = ""
                EXTRAITEM(25) = ""
                EXTRAITEM(26) = ""
                EXTRAITEM(27) = ""
                EXTRAITEM(28) = ""
                EXTRAITEM(29) = ""
                EXTRAITEM(30) = ""
                EXTRAITEM(31) = ""
                EXTRAITEM(32) = ""
                EXTRAITEM(33) = ""
                EXTRAITEM(34) = ""
                EXTRAITEM(35) = ""
                EXTRAITEM(36) = ""
                EXTRAITEM(37) = ""
                J = 0
                ' Method 1 marks an order row, which fills Ord Qty and leaves Adj and Pending
                ' blank. Any other method value is handled as an adjustment row.
                If rs.Fields("method").Value = 1 Then
                    ' The six leading columns are filled identically in both branches, with J
                    ' stepping 0 to 5.
                    EXTRAITEM(J) = rs.Fields("refno").Value
                    J = J + 1
                    If AppGlobals.Comp_CompanyDateType = DateMiti Then
                        EXTRAITEM(J) = DateMitiSetup(rs.Fields("dated").Value)
                    Else
                        EXTRAITEM(J) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    If AppGlobals.Comp_CompanyDateType = DateMiti Then
                        EXTRAITEM(J) = DateMitiSetup(rs.Fields("duedate").Value)
                    Else
                        EXTRAITEM(J) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    EXTRAITEM(J) = Trim(rs.Fields("vchno").Value)
                    J = J + 1
                    ' The numeric voucher type is shown through MasterData.Vchtype2ShortName in
                    ' the Type column.
                    EXTRAITEM(J) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    J = J + 1
                    EXTRAITEM(J) = rs.Fields("Iname").Value
                    J = J + 1
                    ' In "ALL" mode one order row fills all three unit groups, each with its own
                    ' quantity field but the same amt.
                    If ReportFilters(6) = "ALL" Then
                        EXTRAITEM(J) = rs.Fields("munit").Value
                        J = J + 1
                        EXTRAITEM(J) = moneyFormat(rs.Fields("mqty1").Value, 2)
                        ' Footer totals use the same J as the column, so each total sits under its
                        ' column. A blank slot is seeded with 0 before adding, and the sum is
                        ' stored back as a two-decimal moneyFormat string that the next row adds
                        ' to.
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("mqty1").Value), 2)
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        If ReportFilters(7) = "Y" Then
                            ' The price is derived as amount over quantity; for example, amt 5000
                            ' with mqty1 100 gives 50.00. Because the one amt is divided by each
                            ' unit's own quantity, the three groups can show different prices, and
                            ' the same amt is added to all three Amount footers.
                            EXTRAITEM(J) = moneyFormat(rs.Fields("amt").Value / rs.Fields("mqty1").Value, 2)
                            J = J + 1
                            EXTRAITEM(J) = moneyFormat(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("amt").Value), 2)
                            J = J + 1
                        End If
                        ' The alternate group repeats the main-group pattern using aqty1 and
                        ' aunit.
                        EXTRAITEM(J) = rs.Fields("aunit").Value
                        J = J + 1
                        EXTRAITEM(J) = moneyFormat(rs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("aqty1").Value), 2)
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        If ReportFilters(7) = "Y" Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("amt").Value / rs.Fields("aqty1").Value, 2)
                            J = J + 1
                            EXTRAITEM(J) = moneyFormat(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("amt").Value), 2)
                            J = J + 1
                        End If
                        ' The sub group repeats the pattern using sqty1 and sunit.
                        EXTRAITEM(J) = rs.Fields("sunit").Value
                        J = J + 1
                        EXTRAITEM(J) = moneyFormat(rs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("sqty1").Value), 2)
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        If ReportFilters(7) = "Y" Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("amt").Value / rs.Fields("sqty1").Value, 2)
                            J = J + 1
                            EXTRAITEM(J) = moneyFormat(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("amt").Value), 2)
                            J = J + 1
                        End If

                    Else
                        ' Single-unit mode fills one group from the generic qty1 and unit aliases.
                        EXTRAITEM(J) = rs.Fields("unit").Value
                        J = J + 1
                        EXTRAITEM(J) = moneyFormat(rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("qty1").Value), 2)
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        If ReportFilters(7) = "Y" Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("amt").Value / rs.Fields("qty1").Value, 2)
                            J = J + 1
                            EXTRAITEM(J) = moneyFormat(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("amt").Value), 2)
                            J = J + 1
                        End If

                    End If

                    ' The row gets the whole array; the ListView shows as many entries as there
                    ' are columns. The Tag packs vchcode, series and vchtype separated by
                    ' semicolons, with a trailing semicolon, for code that acts on the selected
                    ' row.
                    lsvitem = New ListViewItem(EXTRAITEM)
                    lsvitem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lsvitem)
                Else
                    ' J is still 0 from the reset before the branch, so adjustment rows fill the
                    ' same leading columns as order rows.
                    EXTRAITEM(J) = rs.Fields("refno").Value
                    J = J + 1
                    If AppGlobals.Comp_CompanyDateType = DateMiti Then
                        EXTRAITEM(J) = DateMitiSetup(rs.Fields("dated").Value)
                    Else
                        EXTRAITEM(J) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    If AppGlobals.Comp_CompanyDateType = DateMiti Then
                        EXTRAITEM(J) = DateMitiSetup(rs.Fields("duedate").Value)
                    Else
                        EXTRAITEM(J) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    EXTRAITEM(J) = Trim(rs.Fields("vchno").Value)
                    J = J + 1
                    EXTRAITEM(J) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    J = J + 1
                    EXTRAITEM(J) = rs.Fields("Iname").Value
                    J = J + 1
                    If ReportFilters(6) = "ALL" Then
                        EXTRAITEM(J) = rs.Fields("munit").Value
                        J = J + 1
                        ' Adjustment rows leave Ord Qty blank; their quantity goes into Adj Qty
                        ' instead.
                        EXTRAITEM(J) = ""
                        J = J + 1
                        ' Adj Qty and its footer use the magnitude of mqty1, so the Adj total is a
                        ' sum of absolute values whatever sign the stored lines carry.
                        If rs.Fields("mqty1").Value < 0 Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("mqty1").Value * -1), 2)
                            J = J + 1
                        Else
                            EXTRAITEM(J) = moneyFormat(rs.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("mqty1").Value), 2)
                            J = J + 1
                        End If
                        ' Ttotal takes the order total for this reference. A NULL, which arises
                        ' when no method-1 lines match, counts as 0.
                        If IsDBNull(rs.Fields("tlmqty1").Value) Then
                            Ttotal = 0
                        Else
                            Ttotal = rs.Fields("tlmqty1").Value
                        End If
                        ' The negated value is written back into the recordset field. Later reads
                        ' of mqty1 in this row therefore see the plain method-2 sum, and the
                        ' amount formula multiplies by -1 again to return to the displayed
                        ' quantity.
                        rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1
                        ' Only the first adjustment row in the report seeds the balance from the
                        ' order total; later rows subtract from the carried balance and ignore
                        ' their own Ttotal. If adjustment lines are stored negative: order total
                        ' 100, first adjustment -30 gives 100 + (-30) = 70, and a next adjustment
                        ' of -20 gives 50.
                        If CRR = 0 Then
                            LTstock = Ttotal + rs.Fields("mqty1").Value
                            CRR = 1
                        Else
                            mq1 = LTstock + rs.Fields("mqty1").Value
                            LTstock = mq1
                        End If
                        ' Pending shows the balance's magnitude. Unlike Adj Qty and Amount, it
                        ' adds nothing to the footer.
                        If LTstock < 0 Then
                            EXTRAITEM(J) = moneyFormat(LTstock * -1, 2)
                            J = J + 1
                        Else
                            EXTRAITEM(J) = moneyFormat(LTstock, 2)
                            J = J + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price here is the average order price, tlamt over tlmqty1, and
                            ' Amount is that price times the adjusted quantity. For example, 5000
                            ' / 100 = 50.00, and an adjustment of 30 gives 1500.00.
                            EXTRAITEM(J) = moneyFormat(rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value, 2)
                            J = J + 1
                            EXTRAITEM(J) = moneyFormat((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value) * (rs.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value) * (rs.Fields("mqty1").Value * -1)), 2)
                            J = J + 1
                        End If
                        ' The alternate group repeats the adjustment logic with its own flag
                        ' CRRalt and balance LTstockalt, so each unit keeps an independent running
                        ' balance.
                        EXTRAITEM(J) = rs.Fields("aunit").Value
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        If rs.Fields("aqty1").Value < 0 Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("aqty1").Value * -1), 2)
                            J = J + 1
                        Else
                            EXTRAITEM(J) = moneyFormat(rs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("aqty1").Value), 2)
                            J = J + 1
                        End If
                        ' The alternate order total is read afresh on every row but used only
                        ' while CRRalt is still 0, that is, to seed the balance on the first
                        ' adjustment row.
                        If IsDBNull(rs.Fields("tlaqty1").Value) Then
                            Ttotalalt = 0
                        Else
                            Ttotalalt = rs.Fields("tlaqty1").Value
                        End If

                        rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1
                        If CRRalt = 0 Then
                            LTstockalt = Ttotalalt + rs.Fields("aqty1").Value
                            CRRalt = 1
                        Else
                            aq1 = LTstockalt + rs.Fields("aqty1").Value
                            LTstockalt = aq1
                        End If
                        If LTstockalt < 0 Then
                            EXTRAITEM(J) = moneyFormat(LTstockalt * -1, 2)
                            J = J + 1
                        Else
                            EXTRAITEM(J) = moneyFormat(LTstockalt, 2)
                            J = J + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value, 2)
                            J = J + 1
                            EXTRAITEM(J) = moneyFormat((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value) * (rs.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value) * (rs.Fields("aqty1").Value * -1)), 2)

                            J = J + 1
                        End If
                        ' The sub group applies the same steps using sqty1, tlsqty1, CRRsub and
                        ' LTstocksub.
                        EXTRAITEM(J) = rs.Fields("sunit").Value
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        If rs.Fields("sqty1").Value < 0 Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("sqty1").Value * -1), 2)

                            J = J + 1
                        Else
                            EXTRAITEM(J) = moneyFormat(rs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("sqty1").Value), 2)
                            J = J + 1
                        End If
                        If IsDBNull(rs.Fields("tlsqty1").Value) Then
                            Ttotalsub = 0
                        Else
                            Ttotalsub = rs.Fields("tlsqty1").Value
                        End If
                        rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1
                        If CRRsub = 0 Then
                            LTstocksub = Ttotalsub + rs.Fields("sqty1").Value
                            CRRsub = 1
                        Else
                            sq1 = LTstocksub + rs.Fields("sqty1").Value
                            LTstocksub = sq1
                        End If
                        If LTstocksub < 0 Then
                            EXTRAITEM(J) = moneyFormat(LTstocksub * -1, 2)
                            J = J + 1
                        Else
                            EXTRAITEM(J) = moneyFormat(LTstocksub, 2)
                            J = J + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value, 2)
                            J = J + 1
                            EXTRAITEM(J) = moneyFormat((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value) * (rs.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value) * (rs.Fields("sqty1").Value * -1)), 2)
                            J = J + 1
                        End If
                    Else
                        ' Single-unit mode runs the same adjustment steps on the generic qty1 and
                        ' tlqty1 fields, with LTstockqty and CRRqty holding its balance.
                        EXTRAITEM(J) = rs.Fields("unit").Value
                        J = J + 1
                        EXTRAITEM(J) = ""
                        J = J + 1
                        If rs.Fields("qty1").Value < 0 Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("qty1").Value * -1), 2)
                            J = J + 1
                        Else
                            EXTRAITEM(J) = moneyFormat(rs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl(rs.Fields("qty1").Value), 2)
                            J = J + 1
                        End If
                        If IsDBNull(rs.Fields("tlqty1").Value) Then
                            tlmq1 = 0
                        Else
                            tlmq1 = rs.Fields("tlqty1").Value
                        End If
                        ' As in "ALL" mode, negating in place lets the balance add the stored
                        ' method-2 sum, while the amount below multiplies by -1 to get back the
                        ' displayed quantity.
                        rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1
                        If CRRqty = 0 Then
                            LTstockqty = tlmq1 + rs.Fields("qty1").Value
                            CRRqty = 1
                        Else
                            qq1 = LTstockqty + rs.Fields("qty1").Value
                            LTstockqty = qq1
                        End If
                        If LTstockqty < 0 Then
                            EXTRAITEM(J) = moneyFormat(LTstockqty * -1, 2)
                            J = J + 1
                        Else
                            EXTRAITEM(J) = moneyFormat(LTstockqty, 2)
                            J = J + 1
                        End If
                        ' The single-unit price is tlamt over tlqty1, the average order price, and
                        ' the amount scales it by the adjusted quantity; only the Amount column
                        ' adds into the footer.
                        If ReportFilters(7) = "Y" Then
                            EXTRAITEM(J) = moneyFormat(rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value, 2)
                            J = J + 1
                            EXTRAITEM(J) = moneyFormat((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value) * (rs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = moneyFormat(Throw_Total_Footer(J) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value) * (rs.Fields("qty1").Value * -1)), 2)
                            J = J + 1
                        End If
                    End If
                    ' Adjustment rows carry the same vchcode;series;vchtype; Tag as order rows.
                    lsvitem = New ListViewItem(EXTRAITEM)
                    lsvitem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lsvitem)
                End If


                ' Advancing here is the loop's only exit besides the abort check, so every path
                ' through the body must reach it.
                rs.MoveNext()
            End While
            ' The recordset is closed only after a load; the abort branch never opened one.
            rs.Close()


        End If

        ' These settings run after both branches. Details view is what shows the columns and
        ' subitems built above.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both flags are set and the bar is hidden after a finished load as well as after the
        ' abort path, and DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
