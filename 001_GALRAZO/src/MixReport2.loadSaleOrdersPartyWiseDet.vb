' Builds the "Pending Sale Orders - Party Wise Details" list for one party, item, reference
' number, MC and bin. It first lays out ListView columns by the unit-mode and price filters and
' writes the filter values into the header labels. It then runs one UNION ALL query whose first
' half returns the order lines (method=1) and whose second half returns the adjustment lines
' (method=2). Each record becomes one ListView row: order rows show ordered quantities, and
' adjustment rows show the adjusted quantity plus a running pending balance that starts from the
' total ordered quantity. Quantities are also summed per column index into Throw_Total_Footer. The
' loop can be stopped through AppGlobals.reportAbort, and both branches end by saving the list and
' setting reportAbort and tmpentercnt to True.
Imports ADODB

Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position. 0 is the party name, 1 the reference number, 2 the item
    ''' name, and 3 and 4 the from and to dates. 5 is the date basis ("Due" or anything else), 6 the
    ''' unit mode ("All", "Main", "Alternate", "Sub"), and 7 the price flag ("Y"). 8 is refcode, 9
    ''' rectype, 10 the MC name and 11 the bin name. Items 8 and 9 go into the SQL text as they are.
    ''' The name items are turned into codes with MasterData.MasterName2Code.
    ''' </summary>
    Sub loadSaleOrdersPartyWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the company date type equals this constant, dates are shown through getDateVal;
        ' otherwise they are shown with Format as dd-MM-yyyy. The same test is repeated for the
        ' header range and for every row's date and due date.
        Const EngDate As String = CompanyDateTypeAD
        ' With the refresh box checked and ReportReload already True, the list is not rebuilt.
        ' Only the abort and enter flags are raised and the progress bar hidden. The common tail
        ' below still reapplies the view settings and passes the existing list to SaveListView.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is set before the build starts, so a later call with RefreshReport
            ' checked takes the short branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Pending Sale Orders - Party Wise Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' The header and footer labels and Throw_Total_Footer are handed to clearheadfootval
            ' before any row is added. The totals below add onto whatever the array holds after
            ' that, and they seed a blank slot with 0 first.
            clearheadfootval(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clearheadfootval(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Column order here must match the order in which tmpArr is filled for each row: six
            ' fixed columns (reference, date, due date, voucher number, type, item), then the unit
            ' groups. Throw_Total_Footer is indexed by the same positions. Adding or removing a
            ' column therefore shifts both the row cells and the footer totals.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' In "All" mode there are three groups (main, alternate, sub). Each group has Unit,
            ' Ord. Qty, Adj. Qty and Pending Qty, plus Price and Amount when filter 7 is "Y".
            ' Example: with prices the list has 6 + 3 × 6 = 24 columns; without them, 6 + 3 × 4 =
            ' 18.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any other unit mode gets a single group whose headers do not name the unit.
                ' Which quantity fills it is decided by what the query returns under the qty1 and
                ' unit aliases.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The header shows the filter dates 3 and 4 in the company's date style. The query
            ' uses the same two dates through CreateDateString.
            If AppGlobals.Comp_CompanyDateType = EngDate Then
                Lbl_Header2.Text = "From : " & getDateVal(ReportFilters.Item(3)) & " To : " & getDateVal(ReportFilters.Item(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' Headers 3 to 5 show the bin, party and MC names as given in the filters, not the
            ' codes the query compares against.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11)
            Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)


            Dim DueStr As String
            ' DueStr is the date-range condition for the correlated subqueries only. It is written
            ' against the alias ip, so it can only be appended inside a subquery that aliases
            ' vchitemref as ip. Filter 5 = "Due" ranges on ip.duedate and anything else ranges on
            ' ip.dated, with both ends inclusive.
            If ReportFilters.Item(5) = "Due" Then
                DueStr = " and ip.duedate >= " & CreateDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedate <= " & CreateDateString(CDate(ReportFilters.Item(4)), 0, False) & " "
            Else
                DueStr = " and ip.dated >= " & CreateDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated <= " & CreateDateString(CDate(ReportFilters.Item(4)), 0, False) & " "
            End If

            ' tmpArr holds one row's cells and is reused for every record. irow walks it from 0,
            ' so cell index equals column index.
            Dim tmpArr(40) As String
            Dim tmpVch As Long = -1
            Dim str As String
            ' First half of the UNION ALL, holding the order lines themselves. UNION ALL matches
            ' columns by position, and the loop reads them by alias. Every column added to one
            ' half therefore needs a column in the same place, and in the same unit-mode branch,
            ' in the other half. series comes from tran1 for the voucher, and Iname and pname come
            ' from master1 by code.
            str = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            str = str & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            'Current Order Qty
            If ReportFilters.Item(6) = "All" Then
                ' The ordered quantity is summed over all order lines of this item, party, MC,
                ' bin, refcode and rectype in the date range. It is not limited to this row's
                ' refno or voucher.
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is found in two steps. The item's own master1 row (mastertype=6)
                ' supplies a code in v1, and the master1 row with that code supplies the name. v4
                ' and v8 are used the same way for the alternate and sub units.
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' The constant 0 columns after each ordered sum fill the positions that the
                ' adjustment half uses for its totals, so both halves have the same column count.
                ' Order rows never read those positions.
                str = str & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' In a single-unit mode, the chosen quantity column (Mainqty, AltQty or SubQty)
                ' and its matching unit (v1, v4 or v8) are returned under the shared aliases qty1
                ' and unit. The loop then needs only one code path for all three modes.
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                str = str & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' On order rows, amt is the summed amount over the same scope as the ordered
            ' quantities: item, party, MC, bin, refcode, rectype, method=1 and the date range. amt
            ' divided by a quantity is therefore an average price over that scope. tlamt is padded
            ' with 0 to line up with the second half.
            str = str & " (select sum(amount) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode   and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as amt,0 as tlamt"
            If ReportFilters.Item(5) = "Due" Then
                ' The outer filter keeps method=1 lines with vchtype 12 and the given rectype in
                ' the date range. The date column follows filter 5 just as DueStr does, but
                ' without the ip alias because this is the outer table.
                str = str & "  from vchitemref where  method=1 and rectype = " & ReportFilters.Item(9) & "  and vchtype in(12)"
                str = str & " and duedate >= " & CreateDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate <= " & CreateDateString(CDate(ReportFilters.Item(4)), 0, False) & " "
            Else
                str = str & "  from vchitemref where  method=1 and rectype = " & ReportFilters.Item(9) & "  and vchtype in(12) "
                str = str & " and dated >= " & CreateDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and dated <= " & CreateDateString(CDate(ReportFilters.Item(4)), 0, False) & " "
            End If
            ' Item, MC, bin and party names are turned into codes here. Together with refno and
            ' refcode on the next line, they narrow the order half to one reference of one item
            ' for one party in one MC and bin.
            str = str & " and itemcode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & " and mccode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & " "
            str = str & " and partycode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ""
            ' The reference number is quoted with each single quote doubled, so AB'1 becomes
            ' 'AB''1'. Concatenating with an empty string first turns a Nothing filter into an
            ' empty string.
            str = str & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode =" & ReportFilters.Item(8) & "  and rectype = " & ReportFilters.Item(9) & ""
            ' Grouping by every selected base column merges lines that match on all of them into
            ' one result row, and the correlated subqueries are evaluated per group.
            str = str & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype "
            str = str & " union all "
            ' Second half: the adjustment lines (method=2). It returns the same aliases in the
            ' same positions as the first half, so the loop can read both kinds of row with one
            ' set of names.
            str = str & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            str = str & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' On adjustment rows, qty1-style columns are the method=2 quantity summed over
                ' this row's voucher line (same vchcode, itemsrno and srno).
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & DueStr & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as mqty1,"
                ' tl...1 is the total ordered quantity over item, MC, bin, refcode, rectype, the
                ' date range, method=1 and vchtype<>0. This sum carries no partycode condition.
                ' The loop uses it as the opening balance of the pending running total.
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as tlmqty1,"
                str = str & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "" & DueStr & " and ip.vchcode=vchitemref.vchcode ) as pmqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                str = str & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & DueStr & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as aqty1,"
                str = str & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as tlaqty1,"
                str = str & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "" & DueStr & "  and ip.vchcode=vchitemref.vchcode) as paqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & DueStr & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as sqty1,"
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as tlsqty1,"
                str = str & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "" & DueStr & "  and ip.vchcode=vchitemref.vchcode) as psqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & DueStr & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as qty1,"
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as tlqty1,"
                str = str & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " and ip.refcode=" & ReportFilters.Item(8) & "" & DueStr & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                str = str & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & DueStr & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                str = str & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as tlqty1,"
                str = str & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "" & DueStr & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & DueStr & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as tlqty1,"
                str = str & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "" & DueStr & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            str = str & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 " & DueStr & "  and ip.vchcode=vchitemref.vchcode) as amt,"
            ' tlamt is the summed amount over the same scope as tl...1. tlamt divided by tl...1 is
            ' therefore the average ordered price used for the Price and Amount cells of
            ' adjustment rows.
            str = str & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1" & DueStr & ") as tlamt"
            If ReportFilters.Item(5) = "Due" Then
                ' The adjustment half filters by method, rectype, refcode, item, party and the
                ' date range. It has no refno condition.
                str = str & "  from vchitemref where method=2 and rectype = " & ReportFilters.Item(9) & ""
                str = str & " and duedate >= " & CreateDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate <= " & CreateDateString(CDate(ReportFilters.Item(4)), 0, False) & " "
            Else
                str = str & "  from vchitemref where method=2 and rectype = " & ReportFilters.Item(9) & " "
                str = str & " and dated >= " & CreateDateString(CDate(ReportFilters.Item(3)), 0, False) & "  and dated <= " & CreateDateString(CDate(ReportFilters.Item(4)), 0, False) & " "
            End If
            ' refcode and rectype tie the adjustment lines to the same reference type as the order
            ' lines. With item and party on the next line, this half picks up every adjustment for
            ' that item and party in the range, whatever its MC, bin or reference number.
            str = str & " and refcode =" & ReportFilters.Item(8) & "  and rectype = " & ReportFilters.Item(9) & ""
            str = str & " and itemcode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & " and partycode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ""
            ' The ORDER BY applies to the whole union, so order rows and adjustment rows come
            ' interleaved by date, then voucher, item line and sub-line. The pending balance below
            ' is accumulated in this order, so changing the sort changes the pending figure
            ' printed on each row.
            str = str & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"

            ' There is one set of running-balance state per unit. tp...qty is the pending balance
            ' carried from row to row. ttl...qty is a first-row flag: 0 until the first adjustment
            ' row seeds the balance, then 1. p...qty is a scratch sum, and tl...qty is the current
            ' row's total ordered quantity. The unprefixed set serves Main, Alternate and Sub; the
            ' m, a and s sets serve the three groups of All mode.
            Dim tpqty As Double = 0
            Dim ttlqty As Double = 0
            Dim pqty As Double = 0
            Dim tlqty As Double = 0

            Dim tpmqty As Double = 0
            Dim ttlmqty As Double = 0
            Dim pmqty As Double = 0
            Dim tlmqty As Double = 0

            Dim tpaqty As Double = 0
            Dim ttlaqty As Double = 0
            Dim paqty As Double = 0
            Dim tlaqty As Double = 0

            Dim tpsqty As Double = 0
            Dim ttlsqty As Double = 0
            Dim psqty As Double = 0
            Dim tlsqty As Double = 0

            Dim RSet As New ADODB.Recordset
            ' The loop below reads every field by the aliases built above and divides by
            ' RecordCount for the progress bar.
            RSet = QueryExecutor.RunSqlQueryReturn(str, 1)
            Dim irow As Integer
            Dim itm As ListViewItem
            Dim pcnt As Integer
            ' pcnt counts rows from 1, so the bar reaches 100 on the last row. Example: with 4
            ' records it shows 25, 50, 75 and 100. With 3 records, 1/3 × 100 = 33.33 is stored as
            ' 33.
            pcnt = 1

            If RSet.EOF = False Then
                While RSet.EOF = False
                    ' The loop stops at the first row where reportAbort is True, and rows already
                    ' added stay in the list. The method sets reportAbort to True at its end, so
                    ' the caller has to clear it before the next build for any rows to load.
                    If AppGlobals.reportAbort = True Then Exit While
                    PrgressBar.Value = pcnt / RSet.RecordCount * 100
                    pcnt = pcnt + 1

                    ' Indexes 0 to 37 are blanked at the start of each record so that no cell
                    ' carries a value over from the previous row.
                    tmpArr(0) = ""
                    tmpArr(1) = ""
                    tmpArr(2) = ""
                    tmpArr(3) = ""
                    tmpArr(4) = ""
                    tmpArr(5) = ""
                    tmpArr(6) = ""
                    tmpArr(7) = ""
                    tmpArr(8) = ""
                    tmpArr(9) = ""
                    tmpArr(10) = ""
                    tmpArr(11) = ""
                    tmpArr(12) = ""
                    tmpArr(13) = ""
                    tmpArr(14) = ""
                    tmpArr(15) = ""
                    tmpArr(16) = ""
                    tmpArr(17) = ""
                    tmpArr(18) = ""
                    tmpArr(19) = ""
                    tmpArr(20) = ""
                    tmpArr(21) = ""
                    tmpArr(22) = ""
                    tmpArr(23) = ""
                    tmpArr(24) = ""
                    tmpArr(25) = ""
                    tmpArr(26) = ""
                    tmpArr(27) = ""
                    tmpArr(28) = ""
                    tmpArr(29) = ""
                    tmpArr(30) = ""
                    tmpArr(31) = ""
                    tmpArr(32) = ""
                    tmpArr(33) = ""
                    tmpArr(34) = ""
                    tmpArr(35) = ""
                    tmpArr(36) = ""
                    tmpArr(37) = ""
                    ' Each value written advances irow by one. The footer totals use the same
                    ' index, so each quantity's total lands under its own column.
                    irow = 0
                    ' Rows from the first half have method 1 and show ordered quantities. All
                    ' other rows come from the adjustment half and show the adjusted quantity and
                    ' the running pending balance.
                    If RSet.Fields("method").Value = 1 Then
                        If RSet.Fields("amt").Value < 0 Then
                            ' A negative summed amount is made positive and stored back in the
                            ' field. The Price and Amount cells below then read its magnitude.
                            RSet.Fields("amt").Value = RSet.Fields("amt").Value * -1
                        End If
                        tmpArr(irow) = RSet.Fields("refno").Value
                        irow = irow + 1
                        If AppGlobals.Comp_CompanyDateType = EngDate Then
                            tmpArr(irow) = getDateVal(RSet.Fields("dated").Value)
                        Else
                            tmpArr(irow) = Format(CDate(RSet.Fields("dated").Value), "dd-MM-yyyy")
                        End If
                        irow = irow + 1
                        If AppGlobals.Comp_CompanyDateType = EngDate Then
                            tmpArr(irow) = getDateVal(RSet.Fields("duedate").Value)
                        Else
                            tmpArr(irow) = Format(CDate(RSet.Fields("duedate").Value), "dd-MM-yyyy")
                        End If
                        irow = irow + 1
                        ' When vchcode is negative, the Vch. No. cell shows the trimmed refno
                        ' instead of vchno. The row's Tag still carries the negative vchcode.
                        If RSet.Fields("vchcode").Value < 0 Then
                            tmpArr(irow) = Trim(RSet.Fields("refno").Value)
                            irow = irow + 1
                        Else
                            tmpArr(irow) = Trim(RSet.Fields("vchno").Value)
                            irow = irow + 1
                        End If
                        ' MasterData.Vchtype2ShortName turns the numeric vchtype into the text
                        ' shown under Type.
                        tmpArr(irow) = MasterData.Vchtype2ShortName(RSet.Fields("vchtype").Value)
                        irow = irow + 1
                        tmpArr(irow) = RSet.Fields("Iname").Value
                        irow = irow + 1
                        If ReportFilters.Item(6) = "All" Then
                            tmpArr(irow) = RSet.Fields("munit").Value
                            irow = irow + 1
                            ' The ordered quantity goes into Ord. Qty and is added into the footer
                            ' slot of the same index. Each slot is kept as a formatted string, so
                            ' it is read back with CDbl, summed and re-formatted to 2 decimals.
                            ' Example: slot "12.50" plus mqty1 7.5 gives "20.00".
                            tmpArr(irow) = FormatNum(RSet.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                Throw_Total_Footer(irow) = 0
                            End If
                            Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("mqty1").Value), 2)
                            irow = irow + 1

                            ' Order rows leave Adj. Qty and Pending Qty empty, so only adjustment
                            ' rows contribute to those columns and their totals.
                            tmpArr(irow) = ""
                            irow = irow + 1
                            tmpArr(irow) = ""
                            irow = irow + 1
                            If ReportFilters.Item(7) = "Y" Then
                                ' Price is amt divided by this group's ordered quantity. The same
                                ' amt is used in all three groups, so the three Amount cells match
                                ' and only Price differs. Example: amt 600 over mqty1 12 gives
                                ' 50.00, and over aqty1 2 gives 300.00.
                                tmpArr(irow) = FormatNum(RSet.Fields("amt").Value / RSet.Fields("mqty1").Value, 2)
                                irow = irow + 1
                                tmpArr(irow) = FormatNum(RSet.Fields("amt").Value, 2)
                                irow = irow + 1
                            End If

                            ' The alternate and sub groups repeat the main-group steps with
                            ' aqty1/aunit and sqty1/sunit. Each group adds into its own footer
                            ' slot because irow has moved on.
                            tmpArr(irow) = RSet.Fields("aunit").Value
                            irow = irow + 1
                            tmpArr(irow) = FormatNum(RSet.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                Throw_Total_Footer(irow) = 0
                            End If
                            Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("aqty1").Value), 2)
                            irow = irow + 1

                            tmpArr(irow) = ""
                            irow = irow + 1
                            tmpArr(irow) = ""
                            irow = irow + 1
                            If ReportFilters.Item(7) = "Y" Then
                                tmpArr(irow) = FormatNum(RSet.Fields("amt").Value / RSet.Fields("aqty1").Value, 2)
                                irow = irow + 1
                                tmpArr(irow) = FormatNum(RSet.Fields("amt").Value, 2)
                                irow = irow + 1
                            End If

                            tmpArr(irow) = RSet.Fields("sunit").Value
                            irow = irow + 1
                            tmpArr(irow) = FormatNum(RSet.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                Throw_Total_Footer(irow) = 0
                            End If
                            Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("sqty1").Value), 2)
                            irow = irow + 1

                            tmpArr(irow) = ""
                            irow = irow + 1
                            tmpArr(irow) = ""
                            irow = irow + 1
                            If ReportFilters.Item(7) = "Y" Then
                                tmpArr(irow) = FormatNum(RSet.Fields("amt").Value / RSet.Fields("sqty1").Value, 2)
                                irow = irow + 1
                                tmpArr(irow) = FormatNum(RSet.Fields("amt").Value, 2)
                                irow = irow + 1
                            End If
                        Else
                            ' Single-unit mode writes one group from qty1 and unit. Its Ord. Qty
                            ' slot sits at the same index that the main group occupies in All
                            ' mode.
                            tmpArr(irow) = RSet.Fields("unit").Value
                            irow = irow + 1
                            tmpArr(irow) = FormatNum(RSet.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                Throw_Total_Footer(irow) = 0
                            End If
                            Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("qty1").Value), 2)
                            irow = irow + 1

                            tmpArr(irow) = ""
                            irow = irow + 1
                            tmpArr(irow) = ""
                            irow = irow + 1
                            If ReportFilters.Item(7) = "Y" Then
                                tmpArr(irow) = FormatNum(RSet.Fields("amt").Value / RSet.Fields("qty1").Value, 2)
                                irow = irow + 1
                                tmpArr(irow) = FormatNum(RSet.Fields("amt").Value, 2)
                                irow = irow + 1
                            End If
                        End If
                        ' The filled cells become the list row. The Tag joins vchcode, series and
                        ' vchtype as "vchcode;series;vchtype;" with a trailing semicolon.
                        itm = New ListViewItem(tmpArr)

                        itm.Tag = RSet.Fields("vchcode").Value & ";" & RSet.Fields("series").Value & ";" & RSet.Fields("vchtype").Value & ";"
                        MastList.Items.Add(itm)
                    Else
                        ' Adjustment rows take their price from tlamt. A negative tlamt is made
                        ' positive in the field, and a null one is left as it is so the IsDBNull
                        ' guards on the quantity totals decide whether Price and Amount are
                        ' filled.
                        If Not IsDBNull(RSet.Fields("tlamt").Value) AndAlso RSet.Fields("tlamt").Value < 0 Then
                            RSet.Fields("tlamt").Value = RSet.Fields("tlamt").Value * -1
                        End If
                        tmpArr(irow) = RSet.Fields("refno").Value
                        irow = irow + 1
                        If AppGlobals.Comp_CompanyDateType = EngDate Then
                            tmpArr(irow) = getDateVal(RSet.Fields("dated").Value)
                        Else
                            tmpArr(irow) = Format(CDate(RSet.Fields("dated").Value), "dd-MM-yyyy")
                        End If
                        irow = irow + 1
                        If AppGlobals.Comp_CompanyDateType = EngDate Then
                            tmpArr(irow) = getDateVal(RSet.Fields("duedate").Value)
                        Else
                            tmpArr(irow) = Format(CDate(RSet.Fields("duedate").Value), "dd-MM-yyyy")
                        End If
                        irow = irow + 1

                        If RSet.Fields("vchcode").Value < 0 Then
                            tmpArr(irow) = Trim(RSet.Fields("refno").Value)
                            irow = irow + 1
                        Else
                            tmpArr(irow) = Trim(RSet.Fields("vchno").Value)
                            irow = irow + 1
                        End If
                        tmpArr(irow) = MasterData.Vchtype2ShortName(RSet.Fields("vchtype").Value)
                        irow = irow + 1
                        tmpArr(irow) = RSet.Fields("Iname").Value
                        irow = irow + 1
                        If ReportFilters.Item(6) = "All" Then
                            tmpArr(irow) = RSet.Fields("munit").Value
                            irow = irow + 1
                            ' The Ord. Qty cell stays empty on adjustment rows. The adjusted
                            ' quantity is shown as a positive number, and its magnitude is what
                            ' the footer adds. Example: mqty1 -30 shows 30.00 and adds 30 to the
                            ' Adj. Qty total.
                            tmpArr(irow) = ""
                            irow = irow + 1
                            If RSet.Fields("mqty1").Value < 0 Then
                                tmpArr(irow) = FormatNum(RSet.Fields("mqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                    Throw_Total_Footer(irow) = 0
                                End If
                                Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("mqty1").Value * -1), 2)
                                irow = irow + 1
                            Else
                                tmpArr(irow) = FormatNum(RSet.Fields("mqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                    Throw_Total_Footer(irow) = 0
                                End If
                                Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("mqty1").Value), 2)
                                irow = irow + 1
                            End If
                            ' A null total ordered quantity counts as 0 for the balance. Only the
                            ' first adjustment row uses it; later rows read it again but continue
                            ' from the carried tpmqty.
                            If IsDBNull(RSet.Fields("tlmqty1").Value) = True Then
                                tlmqty = 0
                            Else
                                tlmqty = RSet.Fields("tlmqty1").Value
                            End If
                            ' The first adjustment row seeds the pending balance as the total
                            ' ordered plus this row's signed adjustment. Each later adjustment row
                            ' adds its signed quantity onto the carried balance. Example: tlmqty1
                            ' 100 and a first mqty1 of -30 give 70; a next mqty1 of -20 gives 50.
                            ' The seed happens once per call, so the balance runs across every
                            ' adjustment row of the sorted result.
                            If ttlmqty = 0 Then
                                tpmqty = tlmqty + RSet.Fields("mqty1").Value
                                ttlmqty = 1
                            Else
                                pmqty = tpmqty + RSet.Fields("mqty1").Value
                                tpmqty = pmqty
                            End If
                            ' Pending Qty shows the balance's magnitude. tpmqty keeps its sign for
                            ' the next row and for the Amount cell.
                            If tpmqty < 0 Then
                                tmpArr(irow) = FormatNum(tpmqty * -1, 2)
                                irow = irow + 1
                            Else
                                tmpArr(irow) = FormatNum(tpmqty, 2)
                                irow = irow + 1
                            End If
                            If ReportFilters.Item(7) = "Y" Then
                                ' Price on an adjustment row is the average ordered price tlamt /
                                ' tlmqty1, and Amount is that price times the signed pending
                                ' balance. Example: tlamt 5000, tlmqty1 100 and tpmqty 70 give
                                ' Price 50.00 and Amount 3500.00. When tlmqty1 is null both cells
                                ' stay blank, but irow still moves on so the later cells keep
                                ' their columns.
                                If Not IsDBNull(RSet.Fields("tlmqty1").Value) Then tmpArr(irow) = FormatNum(RSet.Fields("tlamt").Value / RSet.Fields("tlmqty1").Value, 2)
                                irow = irow + 1

                                If Not IsDBNull(RSet.Fields("tlmqty1").Value) Then tmpArr(irow) = FormatNum((RSet.Fields("tlamt").Value / RSet.Fields("tlmqty1").Value) * tpmqty, 2)
                                irow = irow + 1
                            End If

                            ' The alternate group repeats the main-group steps with aqty1, tlaqty1
                            ' and the tpaqty/ttlaqty state, so its pending balance runs
                            ' independently of the main one.
                            tmpArr(irow) = RSet.Fields("aunit").Value
                            irow = irow + 1
                            tmpArr(irow) = ""
                            irow = irow + 1
                            If RSet.Fields("aqty1").Value < 0 Then
                                tmpArr(irow) = FormatNum(RSet.Fields("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                    Throw_Total_Footer(irow) = 0
                                End If
                                Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("aqty1").Value * -1), 2)
                                irow = irow + 1
                            Else
                                tmpArr(irow) = FormatNum(RSet.Fields("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                    Throw_Total_Footer(irow) = 0
                                End If
                                Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("aqty1").Value), 2)
                                irow = irow + 1
                            End If
                            If IsDBNull(RSet.Fields("tlaqty1").Value) = True Then
                                tlaqty = 0
                            Else
                                tlaqty = RSet.Fields("tlaqty1").Value
                            End If
                            ' Same seeding rule as the main group. Example: tlaqty1 20 and a first
                            ' aqty1 of -5 give 15; a later aqty1 of -5 leaves 10.
                            If ttlaqty = 0 Then
                                tpaqty = tlaqty + RSet.Fields("aqty1").Value
                                ttlaqty = 1
                            Else
                                paqty = tpaqty + RSet.Fields("aqty1").Value
                                tpaqty = paqty
                            End If
                            If tpaqty < 0 Then
                                tmpArr(irow) = FormatNum(tpaqty * -1, 2)
                                irow = irow + 1
                            Else
                                tmpArr(irow) = FormatNum(tpaqty, 2)
                                irow = irow + 1
                            End If
                            If ReportFilters.Item(7) = "Y" Then
                                ' Price and Amount for the alternate group use tlamt, the same
                                ' amount as the main group, divided by the alternate total. Amount
                                ' is therefore that price times tpaqty.
                                If Not IsDBNull(RSet.Fields("tlaqty1").Value) Then tmpArr(irow) = FormatNum(RSet.Fields("tlamt").Value / RSet.Fields("tlaqty1").Value, 2)
                                irow = irow + 1

                                If Not IsDBNull(RSet.Fields("tlaqty1").Value) Then tmpArr(irow) = FormatNum((RSet.Fields("tlamt").Value / RSet.Fields("tlaqty1").Value) * tpaqty, 2)
                                irow = irow + 1
                            End If

                            ' The sub group follows the same steps with sqty1, tlsqty1 and the
                            ' tpsqty/ttlsqty state, and has its own footer slots.
                            tmpArr(irow) = RSet.Fields("sunit").Value
                            irow = irow + 1
                            tmpArr(irow) = ""
                            irow = irow + 1

                            If RSet.Fields("sqty1").Value < 0 Then
                                tmpArr(irow) = FormatNum(RSet.Fields("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                    Throw_Total_Footer(irow) = 0
                                End If
                                Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("sqty1").Value * -1), 2)
                                irow = irow + 1
                            Else
                                tmpArr(irow) = FormatNum(RSet.Fields("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                    Throw_Total_Footer(irow) = 0
                                End If
                                Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("sqty1").Value), 2)
                                irow = irow + 1
                            End If

                            If IsDBNull(RSet.Fields("tlsqty1").Value) = True Then
                                tlsqty = 0
                            Else
                                tlsqty = RSet.Fields("tlsqty1").Value
                            End If
                            ' The sub balance is seeded from tlsqty1 on its first adjustment row,
                            ' then grows by each later signed sqty1.
                            If ttlsqty = 0 Then
                                tpsqty = tlsqty + RSet.Fields("sqty1").Value
                                ttlsqty = 1
                            Else
                                psqty = tpsqty + RSet.Fields("sqty1").Value
                                tpsqty = psqty
                            End If
                            If tpsqty < 0 Then
                                tmpArr(irow) = FormatNum(tpsqty * -1, 2)
                                irow = irow + 1
                            Else
                                tmpArr(irow) = FormatNum(tpsqty, 2)
                                irow = irow + 1
                            End If
                            If ReportFilters.Item(7) = "Y" Then
                                If Not IsDBNull(RSet.Fields("tlsqty1").Value) Then tmpArr(irow) = FormatNum(RSet.Fields("tlamt").Value / RSet.Fields("tlsqty1").Value, 2)
                                irow = irow + 1

                                If Not IsDBNull(RSet.Fields("tlsqty1").Value) Then tmpArr(irow) = FormatNum((RSet.Fields("tlamt").Value / RSet.Fields("tlsqty1").Value) * tpsqty, 2)
                                irow = irow + 1
                            End If
                        Else
                            ' Single-unit mode follows the same steps with qty1, tlqty1 and the
                            ' tpqty/ttlqty state, so the one pending column tracks whichever unit
                            ' the query returned as qty1.
                            tmpArr(irow) = RSet.Fields("unit").Value
                            irow = irow + 1
                            tmpArr(irow) = ""
                            irow = irow + 1
                            If RSet.Fields("qty1").Value < 0 Then
                                tmpArr(irow) = FormatNum(RSet.Fields("qty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                    Throw_Total_Footer(irow) = 0
                                End If
                                Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("qty1").Value * -1), 2)
                                irow = irow + 1
                            Else
                                tmpArr(irow) = FormatNum(RSet.Fields("qty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(irow))) = 0 Then
                                    Throw_Total_Footer(irow) = 0
                                End If
                                Throw_Total_Footer(irow) = FormatNum(CDbl(Throw_Total_Footer(irow)) + CDbl(RSet.Fields("qty1").Value), 2)
                                irow = irow + 1
                            End If
                            If IsDBNull(RSet.Fields("tlqty1").Value) = True Then
                                tlqty = 0
                            Else
                                tlqty = RSet.Fields("tlqty1").Value
                            End If
                            ' Example: tlqty1 50 and a first qty1 of -10 give a pending of 40; a
                            ' later qty1 of -15 gives 25, shown as 25.00.
                            If ttlqty = 0 Then
                                tpqty = tlqty + RSet.Fields("qty1").Value
                                ttlqty = 1
                            Else
                                pqty = tpqty + RSet.Fields("qty1").Value
                                tpqty = pqty
                            End If
                            If tpqty < 0 Then
                                tmpArr(irow) = FormatNum(tpqty * -1, 2)
                                irow = irow + 1
                            Else
                                tmpArr(irow) = FormatNum(tpqty, 2)
                                irow = irow + 1
                            End If
                            If ReportFilters.Item(7) = "Y" Then
                                ' tlamt / tlqty1 is the average ordered price in the chosen unit,
                                ' and the Amount cell multiplies it by the signed tpqty.
                                If Not IsDBNull(RSet.Fields("tlqty1").Value) Then tmpArr(irow) = FormatNum(RSet.Fields("tlamt").Value / RSet.Fields("tlqty1").Value, 2)
                                irow = irow + 1

                                If Not IsDBNull(RSet.Fields("tlqty1").Value) Then tmpArr(irow) = FormatNum((RSet.Fields("tlamt").Value / RSet.Fields("tlqty1").Value) * tpqty, 2)
                                irow = irow + 1
                            End If
                        End If
                        itm = New ListViewItem(tmpArr)
                        itm.Tag = RSet.Fields("vchcode").Value & ";" & RSet.Fields("series").Value & ";" & RSet.Fields("vchtype").Value & ";"
                        MastList.Items.Add(itm)
                    End If

                    ' MoveNext runs for every processed row. Only an abort ends the loop before
                    ' EOF.
                    RSet.MoveNext()
                End While
            End If
            ' The recordset is closed whether the loop ended at EOF or by abort. An empty result
            ' skips the loop and leaves the list with headers only.
            RSet.Close()
        End If

        ' These settings and the SaveListView call run on both branches. A skipped refresh
        ' therefore still saves the current list under "SaleOrdersPartyWisedet".
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        SaveListView("SaleOrdersPartyWisedet", MastList)

        ' Both flags end True and the bar is hidden. DoEvents lets the form process pending
        ' messages, such as repainting, before control returns to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
