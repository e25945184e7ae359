' Builds an item-wise pending report for one reference number into a ListView: pending indent
' details or pending purchase quotation details, chosen by the record type in the filters. One
' UNION ALL query returns the originating (method 1) rows and the adjusting (method 2) rows for
' the same item, MC, bin, party and reference, ordered by date and voucher. A single pass over the
' rows shows originals with their full quantity and adjustments with their adjusted quantity and a
' running pending balance, and adds every numeric column into the caller's footer-total array.
' AppGlobals.reportAbort and tmpentercnt, plus the caller's ReportReload flag, are shared with the
' rest of the form and decide whether a call builds the report or only stops one.
Partial Public Class MixReport3
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the from and to dates, 5 "Due" to filter on due date instead of voucher date, 6 the unit
    ''' mode ("All", "Main", "Alternate" or "Sub"), 7 "Y" to add price and amount columns, 8
    ''' reference code, 9 record type, 10 MC name and 11 bin name. Throw_Total_Footer is indexed by
    ''' list column and keeps adding across rows, so it must be at least as long as the widest
    ''' column layout below.
    ''' </summary>
    Sub loadPurcQuotationsItemWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' vchtype and partycode are set only for record types 10 and 16; for any other record type
        ' both keep their default of zero and go into the query as zero.
        Dim vchtype As Long, partycode As Long
        Dim SelectedItemsArray() As String, LVItem As ListViewItem, SetCounter As Integer, RowIndex As Long
        Dim DateCond As String, Query1 As String
        ' Each numbered group keeps its own running balance: group 1 serves the single-unit modes,
        ' groups 2, 3 and 4 the main, alternate and sub units in "All" mode. Qty18 holds the
        ' positive amount of an original row and Qty12 the positive total original amount read on
        ' an adjustment row.
        Dim PendingQty1 As Double, PendingFlag1 As Double, MixedPendQty1 As Double, TotalMixedPendQty1 As Double, Qty12 As Double, Qty18 As Double
        Dim PendingQty2 As Double, PendingFlag2 As Double, MixedPendQty2 As Double, TotalMixedPendQty2 As Double
        Dim PendingQty3 As Double, PendingFlag3 As Double, MixedPendQty3 As Double, TotalMixedPendQty3 As Double
        Dim PendingQty4 As Double, PendingFlag4 As Double, MixedPendQty4 As Double, TotalMixedPendQty4 As Double
        ' With the refresh box ticked, a call made after a build has started only stops it: the
        ' abort flag is raised, which the row loop reads after each DoEvents, and the progress bar
        ' is hidden.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint and lets a running row loop pick up the raised abort
            ' flag.
            Application.DoEvents()
        Else
            ' Marks that a build has started, so the next call made with the refresh box ticked
            ' takes the stop branch instead of building again.
            ReportReload = True
            Dim ResultSet As ADODB.Recordset
            ' The reference code and record type are converted once and written as plain numbers
            ' into the outer query and every subquery.
            Dim RefCodeValue As Long = CLng(ReportFilters(8))
            Dim RecTypeValue As Long = CLng(ReportFilters(9))
            ' Record type 10 reports against vouchers of type 31 and record type 16 against type
            ' 27; the party code is looked up by name with a different master type for each case.
            If ReportFilters(9) = 10 Then
                LableHading.Text = "Pending Indent Details"
                vchtype = 31 : partycode = MasterData.MasterName2Code(ReportFilters(0), 11, 0)
            ElseIf ReportFilters(9) = 16 Then
                LableHading.Text = "Pending Purchase Quotation Details"
                vchtype = 27 : partycode = MasterData.MasterName2Code(ReportFilters(0), 2, 0)
            End If
            ' Both items and columns are cleared, so a change of unit mode or price option always
            ' gets a fresh column layout.
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            FormatReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            FormatReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' These five leading columns are common to every layout and are filled in this same
            ' order by both row branches in the loop.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' "All" gives 17 columns (5 plus three unit groups of 4), or 21 with prices on: one
            ' price per unit group and one amount at the end. The other modes give 9, or 11 with
            ' price and amount. The fill order in the loop must match this layout, because footer
            ' totals are stored by column index.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            Else
                ' Single-unit modes share these four generic headings; the unit actually shown is
                ' chosen by the query through the common qty1 and unit fields.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' The period line uses the shared DateToText formatter when the company works with
            ' English dates, otherwise a fixed day-month-year format.
            If AppGlobals.Comp_CompanyDateType = compDateEng Then
                Lbl_Header2.Text = "From : " & DateToText(CDate(ReportFilters(3))) & " To : " & DateToText(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' The bin, item and MC names go into the headers as the raw filter text, not the
            ' looked-up codes.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
            ' Gives 41 slots, more than the widest 21-column layout; the loop blanks slots 0 to 37
            ' on every row.
            ReDim SelectedItemsArray(40)
            RowIndex = -1
            ' DateCond limits the correlated subqueries (alias ip) to the same period as the outer
            ' rows, on due date or voucher date according to filter 5.
            If ReportFilters(5) = "Due" Then
                DateCond = " and ip.duedate>=" & CDateFilter(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & CDateFilter(CDate(ReportFilters(4)), 0, False) & ""
            Else
                DateCond = " and ip.dated>=" & CDateFilter(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & CDateFilter(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' First half of the UNION ALL: the originating rows. The series is read from tran1 by
            ' voucher code, and the item and party names from master1 by code.
            Query1 = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Query1 = Query1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' For original rows each quantity is the sum over all method 1 rows of the report's
            ' voucher type for this item, MC, bin, reference code and period, not only this
            ' voucher. The tl and p columns are returned as zero so both halves of the union have
            ' the same column list.
            If ReportFilters(6) = "All" Then
                Query1 = Query1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the master whose code is stored in the item's v1 field; the
                ' alternate and sub units below read v4 and v8 the same way.
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                Query1 = Query1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                Query1 = Query1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                Query1 = Query1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as qty1,0 as tlqty1,0 as pqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                Query1 = Query1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as qty1,0 as tlqty1,0 as pqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Query1 = Query1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as qty1,0 as tlqty1,0 as pqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' The amount uses the same filters as the quantity sums, so the loop's
            ' amount-over-quantity gives a price per unit for the whole reference.
            Query1 = Query1 & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as amt,0 as tlamt"
            ' The outer filter keeps method 1 rows of the report's voucher type inside the period;
            ' the lines below narrow it to one item, MC, bin, party and reference.
            If ReportFilters(5) = "Due" Then
                Query1 = Query1 & "  from vchitemref where  method=1 and rectype = " & RecTypeValue & "  and vchtype in(" & vchtype & ") and  duedate>=" & CDateFilter(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CDateFilter(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Query1 = Query1 & "  from vchitemref where  method=1 and rectype = " & RecTypeValue & "  and vchtype in(" & vchtype & ") and  dated>=" & CDateFilter(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CDateFilter(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Item, MC and bin names are turned into codes through MasterName2Code and written
            ' into the query as numbers.
            Query1 = Query1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            Query1 = Query1 & " and partycode = " & partycode & ""
            ' The reference number is the only free text placed in the query; doubling its single
            ' quotes keeps the SQL string literal closed around it.
            Query1 = Query1 & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & RefCodeValue & "  and rectype = " & RecTypeValue & ""
            ' Grouping on every selected key column merges rows that share all of these keys into
            ' one result row.
            Query1 = Query1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
            Query1 = Query1 & " union all "
            ' Second half of the UNION ALL: the adjusting (method 2) rows, selecting the same
            ' leading key and name columns as the first half.
            Query1 = Query1 & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Query1 = Query1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' For each unit three values come back: the negated method 2 sum for this voucher (the
            ' adjusted quantity), the method 1 total for the whole reference (tl, the starting
            ' balance) and the sum across all methods for this voucher (p).
            If ReportFilters(6) = "All" Then
                ' The vchcode correlation ties this sum to the current adjusting voucher, while
                ' the tl total has no vchcode condition and is the same on every adjustment row.
                Query1 = Query1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & DateCond & ") as mqty1,"
                Query1 = Query1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as tlmqty1,"
                Query1 = Query1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "" & DateCond & ") as pmqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                Query1 = Query1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & DateCond & ") as aqty1,"
                Query1 = Query1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as tlaqty1,"
                Query1 = Query1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "" & DateCond & ") as paqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                Query1 = Query1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & DateCond & ") as sqty1,"
                Query1 = Query1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as tlsqty1,"
                Query1 = Query1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "" & DateCond & ") as psqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                Query1 = Query1 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & DateCond & ") as qty1,"
                Query1 = Query1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as tlqty1,"
                Query1 = Query1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "" & DateCond & ") as pqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                Query1 = Query1 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & DateCond & ") as qty1,"
                Query1 = Query1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as tlqty1,"
                Query1 = Query1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "" & DateCond & ") as pqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Query1 = Query1 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & DateCond & ") as qty1,"
                Query1 = Query1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as tlqty1,"
                Query1 = Query1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "" & DateCond & ") as pqty1,"
                Query1 = Query1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated method 2 amount of this voucher and tlamt the total original
            ' amount, which the loop divides by the total quantity to price the pending balance.
            Query1 = Query1 & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & DateCond & ") as amt,"
            Query1 = Query1 & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & RecTypeValue & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & DateCond & ") as tlamt"
            If ReportFilters(5) = "Due" Then
                ' Unlike the first half there is no voucher type condition here, so method 2 rows
                ' of any voucher type against this reference are listed.
                Query1 = Query1 & "  from vchitemref where method=2 and rectype = " & RecTypeValue & " and  duedate>=" & CDateFilter(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CDateFilter(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Query1 = Query1 & "  from vchitemref where method=2 and rectype = " & RecTypeValue & " and dated>=" & CDateFilter(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CDateFilter(CDate(ReportFilters(4)), 0, False) & ""
            End If
            Query1 = Query1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            Query1 = Query1 & " and partycode = " & partycode & ""
            ' The reference, item, MC, bin and party filters match the first half, so both halves
            ' describe the same reference.
            Query1 = Query1 & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & RefCodeValue & "  and rectype = " & RecTypeValue & ""
            ' Ordering by date and then voucher code fixes the order in which adjustments reduce
            ' the running pending balance; changing it changes every pending figure after the
            ' first adjustment.
            Query1 = Query1 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"
            ' All running balances and first-row flags start from zero for each build: the first
            ' adjustment row seeds a balance from the total, later rows add to it.
            PendingQty1 = 0 : PendingFlag1 = 0 : MixedPendQty1 = 0 : TotalMixedPendQty1 = 0 : Qty12 = 0 : Qty18 = 0
            PendingQty2 = 0 : PendingFlag2 = 0 : MixedPendQty2 = 0 : TotalMixedPendQty2 = 0
            PendingQty3 = 0 : PendingFlag3 = 0 : MixedPendQty3 = 0 : TotalMixedPendQty3 = 0
            PendingQty4 = 0 : PendingFlag4 = 0 : MixedPendQty4 = 0 : TotalMixedPendQty4 = 0
            ' The new Recordset is replaced by the one RunSqlQueryReturn returns on the next line.
            ResultSet = New ADODB.Recordset
            ResultSet = AppGlobals.RunSqlQueryReturn(Query1, 1)
            ' reccnt is not a local; it is reset to 1 here and counts rows for the progress bar.
            reccnt = 1
            Do While Not ResultSet.EOF
                ' DoEvents keeps the form responsive and lets the stop branch raise the abort flag
                ' before the check below.
                Application.DoEvents()
                ' Rows are processed only while AppGlobals.reportAbort is False. This method
                ' only ever sets it True, at the end and in the stop branch, so it has to be
                ' False before a build starts.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' With 4 rows the bar shows 25, 50, 75 and 100, because reccnt is raised only
                ' after the update.
                PrgressBar.Value = (reccnt / ResultSet.RecordCount) * 100
                reccnt = reccnt + 1
                ' Every slot is blanked before filling, so values from the previous row never show
                ' in columns this row leaves empty.
                SelectedItemsArray(0) = "" : SelectedItemsArray(1) = "" : SelectedItemsArray(2) = "" : SelectedItemsArray(3) = "" : SelectedItemsArray(4) = "" : SelectedItemsArray(5) = "" : SelectedItemsArray(6) = "" : SelectedItemsArray(7) = ""
                SelectedItemsArray(8) = "" : SelectedItemsArray(9) = "" : SelectedItemsArray(10) = "" : SelectedItemsArray(11) = "" : SelectedItemsArray(12) = "" : SelectedItemsArray(13) = "" : SelectedItemsArray(14) = ""
                SelectedItemsArray(15) = "" : SelectedItemsArray(16) = "" : SelectedItemsArray(17) = "" : SelectedItemsArray(18) = "" : SelectedItemsArray(19) = "" : SelectedItemsArray(20) = "" : SelectedItemsArray(21) = ""
                SelectedItemsArray(22) = "" : SelectedItemsArray(23) = "" : SelectedItemsArray(24) = "" : SelectedItemsArray(25) = "" : SelectedItemsArray(26) = "" : SelectedItemsArray(27) = "" : SelectedItemsArray(28) = ""
                SelectedItemsArray(29) = "" : SelectedItemsArray(30) = "" : SelectedItemsArray(31) = "" : SelectedItemsArray(32) = "" : SelectedItemsArray(33) = "" : SelectedItemsArray(34) = "" : SelectedItemsArray(35) = ""
                SelectedItemsArray(36) = "" : SelectedItemsArray(37) = ""
                ' SetCounter is both the index into the row array and the list column index, which
                ' is why footer totals are kept in Throw_Total_Footer(SetCounter).
                SetCounter = 0
                ' Method 1 rows are originals: their quantity fills the Qty column and the
                ' adjusted and pending columns stay blank.
                If ResultSet.Fields("method").Value = 1 Then
                    ' Qty18 is the row's amount made positive, or 0 when the amount subquery found
                    ' nothing.
                    If IsDBNull(ResultSet.Fields("amt").Value) Then Qty18 = 0 Else If ResultSet.Fields("amt").Value < 0 Then Qty18 = ResultSet.Fields("amt").Value * -1 Else Qty18 = ResultSet.Fields("amt").Value
                    SelectedItemsArray(SetCounter) = ResultSet.Fields("refno").Value : SetCounter = SetCounter + 1 '1
                    SelectedItemsArray(SetCounter) = Format(ResultSet.Fields("dated").Value, "dd-MM-yyyy") : SetCounter = SetCounter + 1 '2
                    ' A negative voucher code shows the reference number in the voucher number
                    ' column instead of a voucher number.
                    If ResultSet.Fields("vchcode").Value < 0 Then
                        SelectedItemsArray(SetCounter) = Trim(ResultSet.Fields("refno").Value) : SetCounter = SetCounter + 1 'Due No
                    Else
                        SelectedItemsArray(SetCounter) = Trim(ResultSet.Fields("vchno").Value) : SetCounter = SetCounter + 1
                    End If
                    ' Vchtype2ShortName turns the numeric voucher type into the short text shown
                    ' under Type.
                    SelectedItemsArray(SetCounter) = MasterData.Vchtype2ShortName(ResultSet.Fields("vchtype").Value) : SetCounter = SetCounter + 1 'Type
                    SelectedItemsArray(SetCounter) = ResultSet.Fields("pname").Value : SetCounter = SetCounter + 1
                    If ReportFilters(6) = "All" Then
                        SelectedItemsArray(SetCounter) = ResultSet.Fields("munit").Value : SetCounter = SetCounter + 1 'MainUnit
                        ' A blank footer slot is first set to 0 so CDbl can read it; each row then
                        ' adds its value and stores the sum back through FormatDecimal with two
                        ' places, e.g. 12.5 plus 7.5 stores 20.
                        SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("mqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                        Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("mqty1").Value), 2) : SetCounter = SetCounter + 1
                        ' Adjusted and pending quantity are left blank for original rows, keeping
                        ' the same column positions as adjustment rows.
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        ' Price per main unit is amount over main quantity, e.g. 5000 over 100
                        ' gives 50.00; the next counter step happens only when the price column
                        ' exists.
                        If ReportFilters(7) = "Y" Then SelectedItemsArray(SetCounter) = FormatDecimal(Qty18 / ResultSet.Fields("mqty1").Value, 2) : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = ResultSet.Fields("aunit").Value : SetCounter = SetCounter + 1 'AltUnit
                        ' The alternate group repeats the main group's steps with aqty1, its own
                        ' footer slot and its own price.
                        SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("aqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                        Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("aqty1").Value), 2) : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        If ReportFilters(7) = "Y" Then SelectedItemsArray(SetCounter) = FormatDecimal(Qty18 / ResultSet.Fields("aqty1").Value, 2) : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = ResultSet.Fields("sunit").Value : SetCounter = SetCounter + 1 'SubUnit
                        ' The sub group does the same with sqty1; its price is followed by the
                        ' single amount column when prices are on.
                        SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("sqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                        Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("sqty1").Value), 2) : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        If ReportFilters(7) = "Y" Then
                            SelectedItemsArray(SetCounter) = FormatDecimal(Qty18 / ResultSet.Fields("sqty1").Value, 2) : SetCounter = SetCounter + 1 'Amount Per Sub Qty
                            ' The amount column gets the full positive original amount and is
                            ' totalled in the footer.
                            SelectedItemsArray(SetCounter) = FormatDecimal(Qty18, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + Qty18, 2) : SetCounter = SetCounter + 1
                        End If
                    Else
                        ' Single-unit modes fill one unit group from the common unit and qty1
                        ' fields.
                        SelectedItemsArray(SetCounter) = ResultSet.Fields("unit").Value : SetCounter = SetCounter + 1 'Unit
                        SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                        Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("qty1").Value), 2) : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is this row's amount over its quantity, then the full amount
                            ' follows in the last column.
                            SelectedItemsArray(SetCounter) = FormatDecimal(Qty18 / ResultSet.Fields("qty1").Value, 2) : SetCounter = SetCounter + 1
                            SelectedItemsArray(SetCounter) = FormatDecimal(Qty18, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + Qty18, 2) : SetCounter = SetCounter + 1
                        End If
                    End If
                    ' Tag holds the voucher code, series and voucher type, each followed by a
                    ' semicolon. The item is built from the whole 41-slot array, so it carries
                    ' blank subitems past the visible columns.
                    LVItem = New ListViewItem(SelectedItemsArray) : LVItem.Tag = ResultSet.Fields("vchcode").Value & ";" & ResultSet.Fields("series").Value & ";" & ResultSet.Fields("vchtype").Value & ";" : MastList.Items.Add(LVItem)
                Else
                    ' Qty12 is the total original amount (tlamt) made positive, used for price and
                    ' pending amount; a null total gives 0.
                    If IsDBNull(ResultSet.Fields("tlamt").Value) Then Qty12 = 0 Else If ResultSet.Fields("tlamt").Value < 0 Then Qty12 = ResultSet.Fields("tlamt").Value * -1 Else Qty12 = ResultSet.Fields("tlamt").Value
                    SelectedItemsArray(SetCounter) = ResultSet.Fields("refno").Value : SetCounter = SetCounter + 1 '1
                    SelectedItemsArray(SetCounter) = Format(ResultSet.Fields("dated").Value, "dd-MM-yyyy") : SetCounter = SetCounter + 1 '2
                    If ResultSet.Fields("vchcode").Value < 0 Then
                        SelectedItemsArray(SetCounter) = Trim(ResultSet.Fields("refno").Value) : SetCounter = SetCounter + 1 'Due No
                    Else
                        SelectedItemsArray(SetCounter) = Trim(ResultSet.Fields("vchno").Value) : SetCounter = SetCounter + 1
                    End If
                    SelectedItemsArray(SetCounter) = MasterData.Vchtype2ShortName(ResultSet.Fields("vchtype").Value) : SetCounter = SetCounter + 1 'Type
                    SelectedItemsArray(SetCounter) = ResultSet.Fields("pname").Value : SetCounter = SetCounter + 1
                    If ReportFilters(6) = "All" Then
                        SelectedItemsArray(SetCounter) = ResultSet.Fields("munit").Value : SetCounter = SetCounter + 1 'MainUnit
                        ' The original quantity column is blank for adjustment rows; the adjusted
                        ' quantity goes in the next column.
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        ' mqty1 holds the negated method 2 sum, so its absolute value is shown and
                        ' totalled whichever sign it has.
                        If ResultSet.Fields("mqty1").Value < 0 Then
                            SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("mqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("mqty1").Value * -1), 2) : SetCounter = SetCounter + 1
                        Else
                            SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("mqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("mqty1").Value), 2) : SetCounter = SetCounter + 1
                        End If
                        ' tlmqty1 is the total original main quantity for the reference; a null
                        ' total counts as zero.
                        If IsDBNull(ResultSet.Fields("tlmqty1").Value) Then TotalMixedPendQty2 = 0 Else TotalMixedPendQty2 = ResultSet.Fields("tlmqty1").Value
                        ' Negating the field restores the raw method 2 sum, which is what gets
                        ' added to the balance; the value is written into the open Recordset's
                        ' field.
                        ResultSet.Fields("mqty1").Value = ResultSet.Fields("mqty1").Value * -1
                        ' On the first adjustment row the balance is the total plus this row's raw
                        ' sum; later rows add onto the carried balance. If adjustments are stored
                        ' as negative quantities, a total of 100 with sums of -30 and then -20
                        ' gives pending 70 and then 50.
                        If PendingFlag2 = 0 Then PendingQty2 = TotalMixedPendQty2 + ResultSet.Fields("mqty1").Value : PendingFlag2 = 1 Else MixedPendQty2 = PendingQty2 + ResultSet.Fields("mqty1").Value : PendingQty2 = MixedPendQty2
                        ' Only the shown value is made positive; PendingQty2 keeps its sign for
                        ' the next row and for the amount at the end of the row.
                        If PendingQty2 < 0 Then
                            SelectedItemsArray(SetCounter) = FormatDecimal(PendingQty2 * -1, 2) : SetCounter = SetCounter + 1 'PendingQty2
                        Else
                            SelectedItemsArray(SetCounter) = FormatDecimal(PendingQty2, 2) : SetCounter = SetCounter + 1 'PendingQty2
                        End If
                        ' Price comes from the reference totals, total amount over total main
                        ' quantity, not from this row's values.
                        If ReportFilters(7) = "Y" Then SelectedItemsArray(SetCounter) = FormatDecimal(Qty12 / ResultSet.Fields("tlmqty1").Value, 2) : SetCounter = SetCounter + 1 'Price
                        SelectedItemsArray(SetCounter) = ResultSet.Fields("aunit").Value : SetCounter = SetCounter + 1 'AltUnit
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        ' The alternate group repeats the main group's steps with aqty1, tlaqty1
                        ' and balance group 3.
                        If ResultSet.Fields("aqty1").Value < 0 Then
                            SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("aqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("aqty1").Value * -1), 2) : SetCounter = SetCounter + 1
                        Else
                            SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("aqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("aqty1").Value), 2) : SetCounter = SetCounter + 1
                        End If
                        If IsDBNull(ResultSet.Fields("tlaqty1").Value) Then TotalMixedPendQty3 = 0 Else TotalMixedPendQty3 = ResultSet.Fields("tlaqty1").Value
                        ResultSet.Fields("aqty1").Value = ResultSet.Fields("aqty1").Value * -1
                        If PendingFlag3 = 0 Then PendingQty3 = TotalMixedPendQty3 + ResultSet.Fields("aqty1").Value : PendingFlag3 = 1 Else MixedPendQty3 = PendingQty3 + ResultSet.Fields("aqty1").Value : PendingQty3 = MixedPendQty3
                        If PendingQty3 < 0 Then
                            ' Unlike the main group, a negative alternate balance is stored back
                            ' as positive, so the next row carries on from its absolute value.
                            PendingQty3 = PendingQty3 * -1
                            SelectedItemsArray(SetCounter) = FormatDecimal(PendingQty3, 2) : SetCounter = SetCounter + 1 'PendingQty3
                        Else
                            SelectedItemsArray(SetCounter) = FormatDecimal(PendingQty3, 2) : SetCounter = SetCounter + 1 'PendingQty3
                        End If
                        ' Alternate price divides the same total amount by the total alternate
                        ' quantity.
                        If ReportFilters(7) = "Y" Then SelectedItemsArray(SetCounter) = FormatDecimal(Qty12 / ResultSet.Fields("tlaqty1").Value, 2) : SetCounter = SetCounter + 1 'Price
                        SelectedItemsArray(SetCounter) = ResultSet.Fields("sunit").Value : SetCounter = SetCounter + 1 'SubUnit
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        ' The sub group repeats the same steps with sqty1, tlsqty1 and balance
                        ' group 4.
                        If ResultSet.Fields("sqty1").Value < 0 Then
                            SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("sqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("sqty1").Value * -1), 2) : SetCounter = SetCounter + 1
                        Else
                            SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("sqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("sqty1").Value), 2) : SetCounter = SetCounter + 1
                        End If
                        If IsDBNull(ResultSet.Fields("tlsqty1").Value) Then TotalMixedPendQty4 = 0 Else TotalMixedPendQty4 = ResultSet.Fields("tlsqty1").Value
                        ResultSet.Fields("sqty1").Value = ResultSet.Fields("sqty1").Value * -1
                        If PendingFlag4 = 0 Then PendingQty4 = TotalMixedPendQty4 + ResultSet.Fields("sqty1").Value : PendingFlag4 = 1 Else MixedPendQty4 = PendingQty4 + ResultSet.Fields("sqty1").Value : PendingQty4 = MixedPendQty4
                        If PendingQty4 < 0 Then
                            ' As with the alternate group, a negative sub balance is stored back
                            ' as positive before it is shown.
                            PendingQty4 = PendingQty4 * -1
                            SelectedItemsArray(SetCounter) = FormatDecimal(PendingQty4, 2) : SetCounter = SetCounter + 1 'PendingQty4
                        Else
                            SelectedItemsArray(SetCounter) = FormatDecimal(PendingQty4, 2) : SetCounter = SetCounter + 1 'PendingQty4
                        End If
                        If ReportFilters(7) = "Y" Then SelectedItemsArray(SetCounter) = FormatDecimal(Qty12 / ResultSet.Fields("tlsqty1").Value, 2) : SetCounter = SetCounter + 1 'Price
                        ' The "All" amount is valued on the main group only: total amount over
                        ' total main quantity times the main pending balance, e.g. 5000 / 100 × 70
                        ' gives 3500.00. It is written and totalled whether or not the price
                        ' filter is on.
                        SelectedItemsArray(SetCounter) = FormatDecimal(Qty12 / ResultSet.Fields("tlmqty1").Value * PendingQty2, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                        Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(Qty12 / ResultSet.Fields("tlmqty1").Value * PendingQty2), 2) : SetCounter = SetCounter + 1 'Amount 2 * PendingQty
                    Else
                        ' Single-unit adjustment rows follow the same steps as one "All" group,
                        ' using qty1, tlqty1 and balance group 1.
                        SelectedItemsArray(SetCounter) = ResultSet.Fields("unit").Value : SetCounter = SetCounter + 1 'Unit
                        SelectedItemsArray(SetCounter) = "" : SetCounter = SetCounter + 1
                        If ResultSet.Fields("qty1").Value < 0 Then
                            SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("qty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("qty1").Value * -1), 2) : SetCounter = SetCounter + 1
                        Else
                            SelectedItemsArray(SetCounter) = FormatDecimal(ResultSet.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(ResultSet.Fields("qty1").Value), 2) : SetCounter = SetCounter + 1
                        End If
                        ' tlqty1 is the total original quantity in the chosen unit; a null total
                        ' counts as zero.
                        If IsDBNull(ResultSet.Fields("tlqty1").Value) Then TotalMixedPendQty1 = 0 Else TotalMixedPendQty1 = ResultSet.Fields("tlqty1").Value
                        ResultSet.Fields("qty1").Value = ResultSet.Fields("qty1").Value * -1
                        ' Same running-balance rule as the "All" groups: seeded from the total on
                        ' the first adjustment row, then carried forward row by row.
                        If PendingFlag1 = 0 Then PendingQty1 = TotalMixedPendQty1 + ResultSet.Fields("qty1").Value : PendingFlag1 = 1 Else MixedPendQty1 = PendingQty1 + ResultSet.Fields("qty1").Value : PendingQty1 = MixedPendQty1
                        If PendingQty1 < 0 Then
                            ' The negative balance is stored back as positive here too, so later
                            ' rows continue from its absolute value.
                            PendingQty1 = PendingQty1 * -1
                            SelectedItemsArray(SetCounter) = FormatDecimal(PendingQty1, 2) : SetCounter = SetCounter + 1 'PendingQty1
                        Else
                            SelectedItemsArray(SetCounter) = FormatDecimal(PendingQty1, 2) : SetCounter = SetCounter + 1 'PendingQty1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price and pending amount use the reference totals, e.g. tlamt 2400
                            ' over tlqty1 120 gives 20.00, and a pending balance of 45 gives
                            ' 900.00.
                            SelectedItemsArray(SetCounter) = FormatDecimal(Qty12 / ResultSet.Fields("tlqty1").Value, 2) : SetCounter = SetCounter + 1 'Price
                            SelectedItemsArray(SetCounter) = FormatDecimal(Qty12 / ResultSet.Fields("tlqty1").Value * PendingQty1, 2) : If Len(Trim(Throw_Total_Footer(SetCounter))) = 0 Then Throw_Total_Footer(SetCounter) = 0
                            Throw_Total_Footer(SetCounter) = FormatDecimal(CDbl(Throw_Total_Footer(SetCounter)) + CDbl(Qty12 / ResultSet.Fields("tlqty1").Value * PendingQty1), 2) : SetCounter = SetCounter + 1 'Amount 1 * PendingQty
                        End If
                    End If
                    ' Same tag format as original rows, so either kind of row can be traced back
                    ' to its voucher code, series and type.
                    LVItem = New ListViewItem(SelectedItemsArray) : LVItem.Tag = ResultSet.Fields("vchcode").Value & ";" & ResultSet.Fields("series").Value & ";" & ResultSet.Fields("vchtype").Value & ";" : MastList.Items.Add(LVItem)
                End If
                ' The abort check's Exit Do skips this step and goes straight to closing the
                ' Recordset.
                ResultSet.MoveNext()
            Loop
            ' The Recordset is closed both after the last row and after an abort.
            ResultSet.Close()
            ' Details view with grid lines and full-row selection is set only after the rows are
            ' in.
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            ' The build ends with the same flag values and hidden progress bar as the stop branch.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
