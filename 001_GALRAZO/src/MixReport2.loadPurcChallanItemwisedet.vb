' Builds an item-wise listing for one reference number from a single UNION ALL query. Rows from
' method=1 entries show the ordered quantity, price and amount. Rows from method=2 entries show an
' adjusted quantity and a running pending balance. ReportFilters supplies the party, reference,
' item, date range, date basis, unit mode, price switch, reference and record codes, MC and bin,
' which feed both the header labels and the query. Per-column totals build up in the caller's
' Throw_Total_Footer array, which clear_headerfooter resets first. The shared AppGlobals flags
' reportAbort and tmpentercnt, and the progress bar, are set again when the method finishes.
Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Public Class MixReport2

    ''' <summary>
    ''' Every argument is ByRef, but only ReportReload is reassigned; the controls, label texts and
    ''' Throw_Total_Footer entries are changed in place. ReportFilters must hold entries 0 to 11.
    ''' Throw_Total_Footer must reach the highest column index the chosen layout totals, which is 23
    ''' in ALL mode with prices on.
    ''' </summary>
    Public Sub loadPurcChallanItemwisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowNo As Integer


        ' When the refresh box is ticked and the report is already loaded, nothing is queried. The
        ' abort flag is raised, the progress bar is hidden and control drops to the common tail
        ' after the End If.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

        Dim str(), sql As String
        ' -1 converts to True for the Boolean. Because the argument is ByRef, the caller now sees
        ' the report as loaded, so a later call with the refresh box ticked takes the short path
        ' above.
        ReportReload = -1
        ' Both items and columns are removed because the column set depends on the unit mode and
        ' the price switch, so a previous layout must not survive into this one.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        '============= HEADER AND FOOTER PART INITIALISATION =================
        Call clear_headerfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        '============= HEADER AND FOOTER PART INITIALISATION Over =================

        '================ FIELD FORMATTING ============================
        Call clear_headerfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        '============= HEADER AND FOOTER PART INITIALISATION =================
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        ' Together with Ref. No., these six columns (indices 0 to 5) are shared by every layout
        ' and match the six cells each row fills before its unit block.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        ' ALL mode lays out three unit blocks, Main, Alt and Sub. Each has unit, ordered, adjusted
        ' and pending columns, plus Price and Amount when ReportFilters(7) is "Y". The row code
        ' writes cells in exactly this order, so this column order and the str index sequence
        ' below must change together. With prices on, Main takes indices 6 to 11, Alt 12 to 17 and
        ' Sub 18 to 23.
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
            ' Main, Alternate and Sub modes share one block with generic headings, because the
            ' query aliases the chosen quantity as qty1 and its unit as unit in each of those
            ' modes.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If

        ' The date-range header follows the company date setting: FormatCompanyDate when
        ' Comp_CompanyDateType equals Cas, otherwise a fixed dd-MM-yyyy pattern. The same choice
        ' is repeated for every date cell in the row loop.
        If AppGlobals.Comp_CompanyDateType = Cas Then
            Lbl_Header2.Text = "From : " & FormatCompanyDate(CType(ReportFilters(3), Date)) & " To : " & FormatCompanyDate(CType(ReportFilters(4), Date))
        Else
            Lbl_Header2.Text = "From : " & Format(CType(ReportFilters(3), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(4), Date), "dd-MM-yyyy")

        End If
        ' The bin, item and MC names shown here are the same filter values that the query converts
        ' to codes, so the header states exactly what was filtered.
        Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
        Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

        '================ FIELD FORMATTING ============================
        ReDim str(40)
        ' rs receives the query result. The str buffer, sized 0 to 40 by the ReDim above, holds
        ' one row's cells and has room beyond the 24 cells the widest layout needs.
        Dim rs As Recordset
        Dim ii As Long
        ii = -1

        '============== Inserting the data in the list ================
        sql = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        sql = sql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "ALL" Then

            ' This quantity subquery correlates only on itemcode, not on vchcode. Each method=1
            ' row therefore gets the sum over all matching vchtype 4 method=1 rows for that item,
            ' MC, bin, refcode and rectype. The tl and p columns are constant 0 here, so this half
            ' has the same columns in the same order as the second half, which UNION ALL requires.
            sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' The unit name takes two lookups. The item's master1 row (mastertype 6) holds a unit
            ' code in v1, and the master1 name for that code is returned. The Alt and Sub blocks
            ' read v4 and v8 the same way.
            sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

            sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

            sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

        ElseIf ReportFilters(6) = "Main" Then

            ' In a single-unit mode the chosen quantity is aliased qty1, tlqty1 and pqty1, and its
            ' unit is aliased unit, so the row loop reads the same field names for Main, Alternate
            ' or Sub. The three branches differ only in Mainqty, AltQty or SubQty and in v1, v4 or
            ' v8.
            sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Alternate" Then
            sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Sub" Then
            sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        End If

        ' amt sums amount over the same method=1 rows. tlamt is 0 here to match the second half's
        ' columns, and no comma follows it because the FROM clause comes next.
        sql = sql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as amt,0 as tlamt"

        ' ReportFilters(5) picks the date the range applies to: duedate when it is "Due",
        ' otherwise the voucher date. The range is inclusive at both ends.
        If ReportFilters(5) = "Due" Then
            sql = sql & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(4)  " & " and duedate>=" & SqlDate(CType(ReportFilters(3), Date), 0, False) & "  and duedate<=" & SqlDate(CType(ReportFilters(4), Date), 0, False) & ""
        Else
            sql = sql & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(4)  " & " and dated>=" & SqlDate(CType(ReportFilters(3), Date), 0, False) & "  and dated<=" & SqlDate(CType(ReportFilters(4), Date), 0, False) & ""
        End If

        ' Item, MC, bin and party names from the filters are turned into codes by
        ' MasterData.MasterName2Code. The same MC and bin codes appear in every subquery, so all
        ' figures stay within one item, MC and bin.
        sql = sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        sql = sql & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""

        ' Single quotes in the reference number are doubled so the value stays one SQL string
        ' literal. refcode and rectype are concatenated without quotes, so they must hold numeric
        ' text.
        sql = sql & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
        ' Grouping on every selected base column collapses repeated lines of the same voucher into
        ' one output row, and the scalar subqueries are evaluated once per group.
        sql = sql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
        ' UNION ALL keeps every row from both halves without removing duplicates.
        sql = sql & " union all "
        sql = sql & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        sql = sql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

        If ReportFilters(6) = "ALL" Then
            ' Second half covers method=2 rows. mqty1 is the negated sum of this voucher's
            ' method=2 Mainqty, correlated on vchcode as well as itemcode. tlmqty1 is the same
            ' reference-wide method=1 total as the first half's mqty1, and the loop uses it to
            ' seed the pending balance. pmqty1 is the voucher's sum with no method filter.
            sql = sql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2) as mqty1,"
            sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as tlmqty1,"
            sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pmqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

            sql = sql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2) as aqty1,"
            sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as tlaqty1,"
            sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as paqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

            sql = sql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2) as sqty1,"
            sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as tlsqty1,"
            sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as psqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

        ElseIf ReportFilters(6) = "Main" Then
            sql = sql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2) as qty1,"
            sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as tlqty1,"
            sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Alternate" Then
            sql = sql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2) as qty1,"
            sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as tlqty1,"
            sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Sub" Then
            sql = sql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2) as qty1,"
            sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as tlqty1,"
            sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
            sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "


        End If

        ' amt is the negated method=2 amount for this voucher, and tlamt is the method=1 amount
        ' total. The loop divides tlamt by the method=1 quantity total to get an average price for
        ' valuing adjustments.
        sql = sql & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2) as amt,"
        sql = sql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1) as tlamt"

        ' The outer filter of this half has no vchtype condition, unlike the first half's vchtype
        ' in(4). The date basis follows the same "Due" switch.
        If ReportFilters(5) = "Due" Then
            sql = sql & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " " & " and duedate>=" & SqlDate(CType(ReportFilters(3), Date), 0, False) & "  and duedate<=" & SqlDate(CType(ReportFilters(4), Date), 0, False) & ""
        Else
            sql = sql & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " " & " and dated>=" & SqlDate(CType(ReportFilters(3), Date), 0, False) & "  and dated<=" & SqlDate(CType(ReportFilters(4), Date), 0, False) & ""
        End If

        sql = sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        sql = sql & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""

        sql = sql & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
        ' Sorting by date, then reference, then method puts a day's method=1 rows before its
        ' method=2 rows. The pending balance in the loop builds row by row, so it depends on this
        ' order.
        sql = sql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"
        ' tlqty1, tlaqty1 and tlsqty1 hold the running pending balance for Main (or the single
        ' chosen unit), Alt and Sub. The matching ...2 variable is a 0/1 flag recording whether
        ' that balance has been seeded yet from the method=1 total.
        Dim tlqty1, tlqty2 As Double
        tlqty1 = 0
        tlqty2 = 0
        Dim tlaqty1, tlaqty2 As Double
        tlaqty1 = 0
        tlaqty2 = 0
        Dim tlsqty1, tlsqty2 As Double
        tlsqty1 = 0
        tlsqty2 = 0


        rs = New Recordset
        ' The recordset is read forward once with MoveNext and closed after the loop.
        rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
        Dim i1 As Integer
        i1 = 0
        ReportRowNo = 1
        ' These take each method=2 row's method=1 total from the tl...qty1 fields, with DBNull
        ' read as 0, before that total seeds a running balance.
        Dim tlstokqty, tlastokqty, tlsstokqty As Double
        tlstokqty = 0
        tlastokqty = 0
        tlsstokqty = 0
        Do While Not (rs.EOF)
            ' The shared abort flag is checked before each row, so it must be False on entry for
            ' any row to be listed. Once it is set, the loop stops and the rows already added stay
            ' in the list.
            If AppGlobals.reportAbort Then Exit Do
            '================ PROGRESS BAR MVALUE =========================
            PrgressBar.Value = ReportRowNo / rs.RecordCount * 100
            ReportRowNo = ReportRowNo + 1
            '================ PROGRESS BAR MVALUE =========================
            str(0) = ""
            str(1) = ""
            str(2) = ""
            str(3) = ""
            str(4) = ""
            str(5) = ""
            str(6) = ""
            str(7) = ""
            str(8) = ""
            str(9) = ""
            str(10) = ""
            str(11) = ""
            str(12) = ""
            str(13) = ""
            str(14) = ""
            str(15) = ""
            str(16) = ""
            str(17) = ""
            str(18) = ""
            str(19) = ""
            str(20) = ""
            str(21) = ""
            str(22) = ""
            str(23) = ""
            str(24) = ""
            str(25) = ""
            str(26) = ""
            str(27) = ""
            str(28) = ""
            str(29) = ""
            str(30) = ""
            str(31) = ""
            str(32) = ""
            str(33) = ""
            str(34) = ""
            str(35) = ""
            str(36) = ""
            str(37) = ""
            ' i1 is the write position in str and moves up by one per cell, so it is also the
            ' column index used for Throw_Total_Footer.
            i1 = 0
            ' method=1 rows fill the ordered-quantity column, leave adjusted and pending blank,
            ' and show price and amount. Every other row, which in this query means method=2,
            ' takes the Else branch.
            If rs.Fields("method").Value = 1 Then
                str(i1) = rs.Fields("refno").Value
                i1 = i1 + 1
                If AppGlobals.Comp_CompanyDateType = Cas Then
                    str(i1) = FormatCompanyDate(rs.Fields("dated").Value)
                Else
                    str(i1) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If


                i1 = i1 + 1
                If AppGlobals.Comp_CompanyDateType = Cas Then
                    str(i1) = FormatCompanyDate(rs.Fields("duedate").Value)
                Else
                    str(i1) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")

                End If
                i1 = i1 + 1
                ' Voucher numbers are trimmed, and Vchtype2ShortName turns the numeric voucher
                ' type into the text shown in the Type column.
                str(i1) = VB.Trim(rs.Fields("vchno").Value)
                i1 = i1 + 1
                str(i1) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                i1 = i1 + 1
                str(i1) = rs.Fields("pname").Value
                i1 = i1 + 1


                If ReportFilters(6) = "ALL" Then

                    str(i1) = rs.Fields("munit").Value
                    i1 = i1 + 1
                    str(i1) = ToStringQty(CDbl(rs.Fields("mqty1").Value), 2)
                    ' Footer totals are strings indexed by column. A blank entry is first set to
                    ' 0, then the row value is added and the sum is reformatted with ToStringQty
                    ' to 2 places, so the total is rounded again after each row. For example, a
                    ' footer of "10.50" plus 2.25 becomes "12.75".
                    If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                        Throw_Total_Footer(i1) = 0
                    End If
                    Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("mqty1").Value), 2)

                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1

                    If ReportFilters(7) = "Y" Then
                        ' Price is this row's amount divided by its quantity; amt 5000 and mqty1
                        ' 100 show as 50.00. Price is not totalled, only amount is.
                        str(i1) = ToStringQty((rs.Fields("amt").Value / rs.Fields("mqty1").Value), 2)
                        i1 = i1 + 1

                        str(i1) = ToStringQty(CDbl(rs.Fields("amt").Value), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("amt").Value), 2)

                        i1 = i1 + 1
                    End If

                    ' The Alt block mirrors the Main block: unit, ordered quantity added to the
                    ' footer, two blank cells for adjusted and pending, then price and amount when
                    ' prices are on. The same amt is divided by the Alt quantity.
                    str(i1) = rs.Fields("aunit").Value
                    i1 = i1 + 1
                    str(i1) = ToStringQty(CDbl(rs.Fields("aqty1").Value), 2)
                    If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                        Throw_Total_Footer(i1) = 0
                    End If
                    Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("aqty1").Value), 2)

                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1

                    If ReportFilters(7) = "Y" Then
                        str(i1) = ToStringQty((rs.Fields("amt").Value / rs.Fields("aqty1").Value), 2)
                        i1 = i1 + 1
                        str(i1) = ToStringQty(CDbl(rs.Fields("amt").Value), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("amt").Value), 2)
                        i1 = i1 + 1
                    End If

                    ' The Sub block repeats the pattern with sunit, sqty1 and the same amt. With
                    ' prices on it ends at index 23.
                    str(i1) = rs.Fields("sunit").Value
                    i1 = i1 + 1
                    str(i1) = ToStringQty(CDbl(rs.Fields("sqty1").Value), 2)
                    If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                        Throw_Total_Footer(i1) = 0
                    End If
                    Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("sqty1").Value), 2)
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1

                    If ReportFilters(7) = "Y" Then
                        str(i1) = ToStringQty((rs.Fields("amt").Value / rs.Fields("sqty1").Value), 2)
                        i1 = i1 + 1
                        str(i1) = ToStringQty(CDbl(rs.Fields("amt").Value), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("amt").Value), 2)
                        i1 = i1 + 1
                    End If

                Else

                    ' Single-unit modes write one block from the generic unit, qty1 and amt
                    ' fields, matching the Units, Ord. Qty, Adj. Qty and Pending Qty columns.
                    str(i1) = rs.Fields("unit").Value
                    i1 = i1 + 1
                    str(i1) = ToStringQty(CDbl(rs.Fields("qty1").Value), 2)
                    If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                        Throw_Total_Footer(i1) = 0
                    End If
                    Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("qty1").Value), 2)
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1

                    If ReportFilters(7) = "Y" Then
                        str(i1) = ToStringQty((rs.Fields("amt").Value / rs.Fields("qty1").Value), 2)
                        i1 = i1 + 1
                        str(i1) = ToStringQty(CDbl(rs.Fields("amt").Value), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("amt").Value), 2)
                        i1 = i1 + 1
                    End If

                End If
                Dim lstitm As New ListViewItem(str)
                ' The Tag carries voucher code, series and voucher type, each followed by a
                ' semicolon, so code acting on a selected row can split it back apart.
                lstitm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(lstitm)

            Else
                ' For method=2 rows the six shared cells are filled exactly as for method=1 rows.
                str(i1) = rs.Fields("refno").Value
                i1 = i1 + 1
                If AppGlobals.Comp_CompanyDateType = Cas Then
                    str(i1) = FormatCompanyDate(rs.Fields("dated").Value)
                Else
                    str(i1) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")

                End If
                i1 = i1 + 1
                If AppGlobals.Comp_CompanyDateType = Cas Then
                    str(i1) = FormatCompanyDate(rs.Fields("duedate").Value)
                Else
                    str(i1) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")

                End If
                i1 = i1 + 1
                str(i1) = VB.Trim(rs.Fields("vchno").Value)
                i1 = i1 + 1
                str(i1) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                i1 = i1 + 1
                str(i1) = rs.Fields("pname").Value
                i1 = i1 + 1
                If ReportFilters(6) = "ALL" Then

                    str(i1) = rs.Fields("munit").Value
                    i1 = i1 + 1
                    ' The ordered-quantity cell stays blank here, and the adjusted quantity goes
                    ' in the next cell.
                    str(i1) = ""
                    i1 = i1 + 1

                    ' Adjusted quantity is shown and totalled as a positive figure: a negative
                    ' mqty1 is flipped and a non-negative one is used as is.
                    If (rs.Fields("mqty1").Value) < 0 Then
                        str(i1) = ToStringQty((rs.Fields("mqty1").Value * -1), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl((rs.Fields("mqty1").Value * -1)), 2)
                        i1 = i1 + 1
                    Else
                        str(i1) = ToStringQty(CDbl(rs.Fields("mqty1").Value), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("mqty1").Value), 2)
                        i1 = i1 + 1
                    End If

                    ' A NULL method=1 total, meaning no matching method=1 rows, is read as 0 so
                    ' the balance starts from zero.
                    If IsDBNull(rs.Fields("tlmqty1").Value) Then
                        tlstokqty = 0
                    Else
                        tlstokqty = CType(rs.Fields("tlmqty1").Value, Double)
                    End If

                    ' The query negated the method=2 sum, and this line writes the un-negated sum
                    ' back into the current row's field, which the balance and amount lines below
                    ' read. Because the field now has the opposite sign, the amount lines multiply
                    ' it by -1 again to recover the adjusted figure.
                    rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1
                    ' The first method=2 row seeds the balance from the method=1 total, and later
                    ' rows add to the carried balance. With tlmqty1 100 and a first row whose
                    ' Mainqty sum is -30 (shown as 30), the balance is 70; a next row of -20
                    ' leaves 50.
                    If tlqty2 = 0 Then
                        tlqty1 = tlstokqty + rs.Fields("mqty1").Value
                        tlqty2 = 1
                    Else
                        tlqty1 = tlqty1 + rs.Fields("mqty1").Value
                    End If

                    ' The pending balance is shown without a sign, so a negative balance prints as
                    ' its absolute value. It is not added to the footer because it is a running
                    ' figure.
                    If tlqty1 < 0 Then
                        str(i1) = ToStringQty(tlqty1 * -1, 2)
                        i1 = i1 + 1
                    Else
                        str(i1) = ToStringQty(tlqty1, 2)
                        i1 = i1 + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        ' Adjustments are valued at the average method=1 price, tlamt divided by
                        ' tlmqty1, times the adjusted quantity. For example, tlamt 5000 over 100
                        ' gives a price of 50.00, and an adjustment of 30 gives an amount of
                        ' 1500.00, which goes into the footer.
                        str(i1) = ToStringQty((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value), 2)
                        i1 = i1 + 1

                        str(i1) = ToStringQty(((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value) * (rs.Fields("mqty1").Value * -1)), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value) * (rs.Fields("mqty1").Value * -1))), 2)
                        i1 = i1 + 1

                    End If

                    ' The Alt block follows the same steps with aqty1, the tlaqty1 field and its
                    ' own running balance in the tlaqty1/tlaqty2 locals. The Alt price divides the
                    ' same tlamt by the Alt total.
                    str(i1) = rs.Fields("aunit").Value
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1
                    If (rs.Fields("aqty1").Value) < 0 Then
                        str(i1) = ToStringQty((rs.Fields("aqty1").Value * -1), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl((rs.Fields("aqty1").Value * -1)), 2)
                        i1 = i1 + 1
                    Else
                        str(i1) = ToStringQty(CDbl(rs.Fields("aqty1").Value), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("aqty1").Value), 2)
                        i1 = i1 + 1
                    End If
                    If IsDBNull(rs.Fields("tlaqty1").Value) Then
                        tlastokqty = 0
                    Else
                        tlastokqty = CType(rs.Fields("tlaqty1").Value, Double)
                    End If

                    rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1
                    If tlaqty2 = 0 Then
                        tlaqty1 = tlastokqty + rs.Fields("aqty1").Value
                        tlaqty2 = 1
                    Else
                        tlaqty1 = tlaqty1 + rs.Fields("aqty1").Value
                    End If

                    If tlaqty1 < 0 Then
                        str(i1) = ToStringQty(tlaqty1 * -1, 2)
                        i1 = i1 + 1
                    Else
                        str(i1) = ToStringQty(tlaqty1, 2)
                        i1 = i1 + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        str(i1) = ToStringQty((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value), 2)
                        i1 = i1 + 1

                        str(i1) = ToStringQty(((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value) * (rs.Fields("aqty1").Value * -1)), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value) * (rs.Fields("aqty1").Value * -1))), 2)
                        i1 = i1 + 1
                    End If

                    ' The Sub block repeats the pattern with sqty1, tlsqty1 and its own running
                    ' balance in the tlsqty1/tlsqty2 locals.
                    str(i1) = rs.Fields("sunit").Value
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1
                    If (rs.Fields("sqty1").Value) < 0 Then
                        str(i1) = ToStringQty((rs.Fields("sqty1").Value * -1), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl((rs.Fields("sqty1").Value * -1)), 2)
                        i1 = i1 + 1
                    Else
                        str(i1) = ToStringQty(CDbl(rs.Fields("sqty1").Value), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("sqty1").Value), 2)
                        i1 = i1 + 1
                    End If

                    If IsDBNull(rs.Fields("tlsqty1").Value) Then
                        tlsstokqty = 0
                    Else
                        tlsstokqty = CType(rs.Fields("tlsqty1").Value, Double)
                    End If

                    rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1
                    If tlsqty2 = 0 Then
                        tlsqty1 = tlsstokqty + rs.Fields("sqty1").Value
                        tlsqty2 = 1
                    Else
                        tlsqty1 = tlsqty1 + rs.Fields("sqty1").Value
                    End If

                    If tlsqty1 < 0 Then
                        str(i1) = ToStringQty(tlsqty1 * -1, 2)
                        i1 = i1 + 1
                    Else
                        str(i1) = ToStringQty(tlsqty1, 2)
                        i1 = i1 + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        str(i1) = ToStringQty((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value), 2)
                        i1 = i1 + 1

                        str(i1) = ToStringQty(((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value) * (rs.Fields("sqty1").Value * -1)), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0

                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value) * (rs.Fields("sqty1").Value * -1))), 2)
                        i1 = i1 + 1
                    End If
                Else
                    ' Single-unit modes use qty1 and tlqty1 and share the tlqty1/tlqty2 running
                    ' balance with the Main block of ALL mode. Only one of the two is used in a
                    ' call, because the unit mode is fixed for the whole loop.
                    str(i1) = rs.Fields("unit").Value
                    i1 = i1 + 1
                    str(i1) = ""
                    i1 = i1 + 1
                    If (rs.Fields("qty1").Value) < 0 Then
                        str(i1) = ToStringQty((rs.Fields("qty1").Value * -1), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl((rs.Fields("qty1").Value * -1)), 2)
                        i1 = i1 + 1
                    Else
                        str(i1) = ToStringQty(CDbl(rs.Fields("qty1").Value), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(rs.Fields("qty1").Value), 2)
                        i1 = i1 + 1
                    End If
                    If IsDBNull(rs.Fields("tlqty1").Value) Then
                        tlstokqty = 0
                    Else
                        tlstokqty = CType(rs.Fields("tlqty1").Value, Double)
                    End If

                    ' This is the same sign write-back as in the ALL branch; the amount line below
                    ' multiplies by -1 to recover the adjusted quantity.
                    rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1
                    If tlqty2 = 0 Then
                        tlqty1 = tlstokqty + rs.Fields("qty1").Value
                        tlqty2 = 1
                    Else
                        tlqty1 = tlqty1 + rs.Fields("qty1").Value
                    End If

                    If tlqty1 < 0 Then
                        str(i1) = ToStringQty(tlqty1 * -1, 2)
                        i1 = i1 + 1
                    Else
                        str(i1) = ToStringQty(tlqty1, 2)
                        i1 = i1 + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        str(i1) = ToStringQty((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value), 2)
                        i1 = i1 + 1

                        str(i1) = ToStringQty(((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value) * (rs.Fields("qty1").Value * -1)), 2)
                        If Len(VB.Trim(Throw_Total_Footer(i1))) = 0 Then
                            Throw_Total_Footer(i1) = 0
                        End If
                        Throw_Total_Footer(i1) = ToStringQty(CDbl(Throw_Total_Footer(i1)) + CDbl(((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value) * (rs.Fields("qty1").Value * -1))), 2)
                        i1 = i1 + 1
                    End If

                End If

                ' Rows are added in query order, so the list appears sorted by date, reference and
                ' method.
                Dim lstitm As New ListViewItem(str)
                lstitm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(lstitm)
            End If
            rs.MoveNext()
        Loop
        ' The recordset is closed after the last row or after an abort.
        rs.Close()
        End If
        ' This runs on both paths and sets the details view with grid lines and full-row
        ' selection.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' Both shared flags are set to True at the end of every call, whether or not rows were
        ' listed, and the progress bar is hidden. DoEvents lets the form repaint before control
        ' returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
