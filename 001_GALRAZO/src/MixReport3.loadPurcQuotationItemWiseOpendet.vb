' Fills a ListView with the pending detail of one purchase quotation reference for a single party,
' item, MC and bin. Each row is either the reference entry itself or an adjustment against it, and
' adjustments carry a running pending quantity. loadPurcQuotationItemWiseOpendet first builds
' columns from the unit-mode and price filters and writes the header labels. It then composes one
' UNION ALL query over vchitemref and walks the result in order, filling a row array and column
' totals as it goes. The totals live in the caller's Throw_Total_Footer array at the same index as
' the list column, and the caller's ReportReload flag together with the AppGlobals abort flags
' keep a repeated call from reloading.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Public Class MixReport3
	
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' from and to dates, 5 date basis ("Due" or anything else), 6 unit mode ("ALL", "Main",
    ''' "Alternate", "Sub"), 7 price switch ("Y"), 8 and 9 numeric refcode and rectype, 10 MC name,
    ''' 11 bin name. The labels, list, progress bar and footer array passed in are all updated in
    ''' place for the caller.
    ''' </summary>
    Public Sub loadPurcQuotationItemWiseOpendet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rsMemoreport As ADODB.Recordset
        Dim mitem As ListViewItem
        Dim acno As Long
        Dim cnt As Integer
        Dim reccnt As Long
        ' Four running-balance sets follow. The unprefixed set serves the single-unit modes, and
        ' the m, a and s sets serve the Main, Alt and Sub groups of ALL mode. In each set
        ' tl*balqty is the pending balance, tl*balflag records whether it has been seeded yet,
        ' *balqty is a scratch sum, and tl*balamt receives the reference's total quantity despite
        ' its name.
        Dim tlbalqty As Double
        Dim tlbalflag As Double
        Dim balqty As Double
        Dim tlbalamt As Double
        Dim tlmbalqty As Double
        Dim tlmbalflag As Double
        Dim mbalqty As Double
        Dim tlmbalamt As Double
        Dim tlabalqty As Double
        Dim tlabalflag As Double
        Dim abalqty As Double
        Dim tlabalamt As Double
        Dim tlsbalqty As Double
        Dim tlsbalflag As Double
        Dim sbalqty As Double
        Dim tlsbalamt As Double
        Dim qry As String
        Dim refCode As Long
        Dim recType As Long
        ' When RefreshReport is checked and ReportReload is already True, the call does no work:
        ' it raises both AppGlobals flags, hides the bar and returns. Otherwise ReportReload is
        ' set True through the ByRef argument, so of repeated calls made while the box stays
        ' checked only the first builds the report.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Pumps pending window messages so the hidden progress bar is repainted before the
            ' early return.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Pending Open Purchase Quotation Details"
        Dim buyerschallan As Long
        ' This value is placed in every "vchtype in(...)" list below, so it decides which entries
        ' count as reference entries and which feed the reference totals.
        buyerschallan = 27
        ' Party code resolved from the party name in filter 0; both halves of the query match
        ' partycode against it.
        acno = AppGlobals.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0)
        ' Rows and columns are both cleared because columns are rebuilt on every load; without
        ' this a reload would append a second column set.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Runs before anything is added to Throw_Total_Footer, since the loop only ever adds to
        ' the values already there.
        reset_Totals_Footers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        reset_Totals_Footers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' These five columns are shared by both row kinds and correspond to t_v indices 0 to 4.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        ' ALL mode adds three groups of unit, qty, adjusted qty and pending qty, each followed by
        ' Price and Amount when filter 7 is "Y". With price on that gives 5 + 3×6 = 23 columns,
        ' and 5 + 3×4 = 17 without. The row loop must fill cells in exactly this order, because a
        ' cell's t_v index is also its column index and its footer index.
        If ReportFilters.Item(6) = "ALL" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        Else
            ' Single-unit layout, used for any mode other than "ALL": 5 + 4 = 9 columns, or 11
            ' with price. The query itself only adds unit columns for "Main", "Alternate" or
            ' "Sub".
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If
        ' The header range uses GetDBCrDate when the company date type is DBFY, and a plain
        ' dd-MM-yyyy format otherwise.
        If AppGlobals.Comp_CompanyDateType = DBFY Then
            Lbl_Header2.Text = "From : " & GetDBCrDate(CDate(ReportFilters.Item(3))) & " To : " & GetDBCrDate(CDate(ReportFilters.Item(4)))
        Else
            Lbl_Header2.Text = "From : " & VB.Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If

        Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11)
        Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
        Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)
        ' Row buffer for one ListViewItem; 41 slots cover the widest layout of 23 cells. Slots
        ' past the column count are still passed to the item but do not show as columns.
        Dim t_v(40) As String
        reccnt = -1
        ' Both values are converted with CLng, which throws if the filter text is not numeric.
        ' They are concatenated into every subquery and into both outer WHERE clauses.
        refCode = CLng(ReportFilters.Item(8))
        recType = CLng(ReportFilters.Item(9))
        ' First half of the UNION ALL selects reference entries (method 1) of the voucher type
        ' above. Its quantity and amount subqueries sum every method-1 entry of that type for the
        ' same item, MC, bin, refcode and rectype. The result is therefore the whole reference's
        ' total, not only this voucher's share, while series comes from tran1 and the item and
        ' party names come from master1.
        qry = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        qry = qry + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        ' In ALL mode each unit gets its own summed quantity plus literal 0 placeholders for the
        ' tl and p columns. Every column the second half returns must also exist here, or the
        ' UNION ALL would not line up. Unit names come through the v1, v4 and v8 fields of the
        ' item's master1 record of mastertype 6.
        If ReportFilters.Item(6) = "ALL" Then
            qry = qry + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            qry = qry + " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            qry = qry + " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters.Item(6) = "Main" Then
            qry = qry + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters.Item(6) = "Alternate" Then
            qry = qry + " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters.Item(6) = "Sub" Then
            qry = qry + " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' The reference's total amount; tlamt is only a placeholder here.
        qry = qry + " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as amt,0 as tlamt"
        ' "Due" filters the date range on duedate and any other value filters on dated, with both
        ' bounds produced by GetDBDate.
        If ReportFilters.Item(5) = "Due" Then
            qry = qry & "  from vchitemref where  method=1 and rectype = " & recType & "  and vchtype in(" & buyerschallan & ")  and duedate>=" & GetDBDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & GetDBDate(CDate(ReportFilters.Item(4)), 0, False) & ""
        Else
            qry = qry & "  from vchitemref where  method=1 and rectype = " & recType & "  and vchtype in(" & buyerschallan & ")  and dated>=" & GetDBDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & GetDBDate(CDate(ReportFilters.Item(4)), 0, False) & ""
        End If
        ' These are the same item, MC and bin codes used inside the subqueries, each resolved by
        ' MasterName2Code with its own master-type argument.
        qry = qry & " and itemcode = " & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & " and mccode = " & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & " "
        qry = qry & " and partycode = " & acno & "" & ""
        ' Single quotes inside the reference number are doubled so that they stay inside the SQL
        ' string literal.
        qry = qry & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode =" & refCode & "  and rectype = " & recType & ""
        ' Grouping collapses several lines of one voucher into a single result row. Every value
        ' besides the group keys comes from a subquery, so the duplicate lines add nothing.
        qry = qry & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"

        ' Second half selects adjustment entries (method 2) against the same reference. Unlike the
        ' first half, its outer WHERE has no voucher-type list.
        qry = qry & " union all "
        qry = qry & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        qry = qry + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters.Item(6) = "ALL" Then
            ' Here mqty1 is the negated sum of this voucher's own method-2 quantities, matched on
            ' vchcode. tlmqty1 repeats the reference total from the first half, and the loop later
            ' uses it to seed the pending balance.
            qry = qry + " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2) as mqty1,"
            qry = qry + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as tlmqty1,"
            qry = qry + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as pmqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            qry = qry + " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2) as aqty1,"
            qry = qry + " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as tlaqty1,"
            qry = qry + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as paqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            qry = qry + " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2) as sqty1,"
            qry = qry + " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as tlsqty1,"
            qry = qry + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as psqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters.Item(6) = "Main" Then
            qry = qry + " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2) as qty1,"
            qry = qry + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as tlqty1,"
            qry = qry + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as pqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters.Item(6) = "Alternate" Then
            qry = qry + " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2) as qty1,"
            qry = qry + " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as tlqty1,"
            qry = qry + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as pqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters.Item(6) = "Sub" Then
            qry = qry + " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2) as qty1,"
            qry = qry + " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as tlqty1,"
            qry = qry + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as pqty1,"
            qry = qry + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt is the negated sum of this voucher's method-2 amounts, and tlamt is the reference's
        ' total amount. The loop divides tlamt by the reference total quantity to get the price
        ' for adjustment rows.
        qry = qry + " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2) as amt,"
        qry = qry + " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & buyerschallan & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and ip.bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1) as tlamt"
        If ReportFilters.Item(5) = "Due" Then
            qry = qry & "  from vchitemref where method=2 and rectype = " & recType & "  and duedate>=" & GetDBDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & GetDBDate(CDate(ReportFilters.Item(4)), 0, False) & ""
        Else
            qry = qry & "  from vchitemref where method=2 and rectype = " & recType & " and dated>=" & GetDBDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & GetDBDate(CDate(ReportFilters.Item(4)), 0, False) & ""
        End If
        qry = qry & " and itemcode = " & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & " and mccode = " & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " and bincode=" & AppGlobals.MasterName2Code(CStr(ReportFilters.Item(11)), 130, 0) & " "
        qry = qry & " and partycode = " & acno & "" & ""
        qry = qry & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode =" & refCode & "  and rectype = " & recType & ""
        ' Ordering by dated, then refno, then method puts a reference entry ahead of adjustments
        ' with the same date and number. The running balance below depends on this order, because
        ' each row is visited only once.
        qry = qry & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"
        ' Each balance starts at zero, and each flag at zero means the next adjustment row is
        ' seeded from the reference total.
        tlbalqty = 0
        tlbalflag = 0
        balqty = 0
        tlbalamt = 0
        tlmbalqty = 0
        tlmbalflag = 0
        mbalqty = 0
        tlmbalamt = 0
        tlabalqty = 0
        tlabalflag = 0
        abalqty = 0
        tlabalamt = 0
        tlsbalqty = 0
        tlsbalflag = 0
        sbalqty = 0
        tlsbalamt = 0
        rsMemoreport = New ADODB.Recordset
        ' The result is read forward with MoveNext, and the progress calculation below also reads
        ' RecordCount.
        rsMemoreport = AppGlobals.RunSqlQueryReturn(qry, 1)
        ' Local row counter for the progress bar; it is separate from AppGlobals.tmpentercnt.
        Dim tmpentercnt As Long = 1
        While rsMemoreport.EOF = False
            ' The abort flag is checked before every row. Leaving the loop skips the remaining
            ' rows, but the list setup and flag handling after the loop still run.
            If AppGlobals.reportAbort = True Then
                Exit While
            End If
            ' Percentage of rows reached so far; with 4 rows the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = CInt((tmpentercnt / rsMemoreport.RecordCount) * 100)
            tmpentercnt = tmpentercnt + 1
            ' The buffer is cleared per row because a single-unit row writes only its first 9 or
            ' 11 cells. Without clearing, leftover text from an earlier row would show.
            t_v(0) = ""
            t_v(1) = ""
            t_v(2) = ""
            t_v(3) = ""
            t_v(4) = ""
            t_v(5) = ""
            t_v(6) = ""
            t_v(7) = ""
            t_v(8) = ""
            t_v(9) = ""
            t_v(10) = ""
            t_v(11) = ""
            t_v(12) = ""
            t_v(13) = ""
            t_v(14) = ""
            t_v(15) = ""
            t_v(16) = ""
            t_v(17) = ""
            t_v(18) = ""
            t_v(19) = ""
            t_v(20) = ""
            t_v(21) = ""
            t_v(22) = ""
            t_v(23) = ""
            t_v(24) = ""
            t_v(25) = ""
            t_v(26) = ""
            t_v(27) = ""
            t_v(28) = ""
            t_v(29) = ""
            t_v(30) = ""
            t_v(31) = ""
            t_v(32) = ""
            t_v(33) = ""
            t_v(34) = ""
            t_v(35) = ""
            t_v(36) = ""
            t_v(37) = ""
            ' cnt advances once per cell, so it is at once the t_v index, the column index and the
            ' Throw_Total_Footer index.
            cnt = 0
            ' Reference entry: the Qty column shows the reference total, and the adjusted and
            ' pending cells stay blank.
            If rsMemoreport.Fields("method").Value = 1 Then
                t_v(cnt) = rsMemoreport.Fields("refno").Value
                cnt = cnt + 1
                t_v(cnt) = VB.Format(rsMemoreport.Fields("dated").Value, "dd-MM-yyyy")
                cnt = cnt + 1
                t_v(cnt) = Trim(rsMemoreport.Fields("vchno").Value)
                cnt = cnt + 1
                t_v(cnt) = AppGlobals.Vchtype2ShortName(rsMemoreport.Fields("vchtype").Value)
                cnt = cnt + 1
                t_v(cnt) = rsMemoreport.Fields("pname").Value
                cnt = cnt + 1
                If ReportFilters.Item(6) = "ALL" Then
                    t_v(cnt) = rsMemoreport.Fields("munit").Value
                    cnt = cnt + 1
                    t_v(cnt) = FormatAmount(rsMemoreport.Fields("mqty1").Value, 2)
                    ' Footer cells hold formatted text. A blank cell is seeded with 0, the text is
                    ' converted back with CDbl, the row value is added, and the sum is reformatted
                    ' through FormatAmount. For example, a stored 10 plus 2.5 becomes 12.5.
                    If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("mqty1").Value), 2)
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters.Item(7) = "Y" Then
                        ' Price is amt divided by this unit's quantity. In ALL mode the same amt
                        ' is divided by each unit's quantity in turn: amt 600 with mqty1 10 gives
                        ' 60, and with aqty1 2 gives 300. Each group's Amount cell repeats 600 and
                        ' adds it to that column's footer.
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("amt").Value / rsMemoreport.Fields("mqty1").Value), 2)
                        cnt = cnt + 1
                        t_v(cnt) = FormatAmount(rsMemoreport.Fields("amt").Value, 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("amt").Value), 2)
                        cnt = cnt + 1
                    End If

                    ' The Alt group follows the same steps with aqty1, placed at the next column
                    ' indices.
                    t_v(cnt) = rsMemoreport.Fields("aunit").Value
                    cnt = cnt + 1
                    t_v(cnt) = FormatAmount(rsMemoreport.Fields("aqty1").Value, 2)
                    If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("aqty1").Value), 2)
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters.Item(7) = "Y" Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("amt").Value / rsMemoreport.Fields("aqty1").Value), 2)
                        cnt = cnt + 1
                        t_v(cnt) = FormatAmount(rsMemoreport.Fields("amt").Value, 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("amt").Value), 2)
                        cnt = cnt + 1
                    End If

                    ' The Sub group follows the same steps with sqty1.
                    t_v(cnt) = rsMemoreport.Fields("sunit").Value
                    cnt = cnt + 1
                    t_v(cnt) = FormatAmount(rsMemoreport.Fields("sqty1").Value, 2)
                    If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("sqty1").Value), 2)
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters.Item(7) = "Y" Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("amt").Value / rsMemoreport.Fields("sqty1").Value), 2)
                        cnt = cnt + 1
                        t_v(cnt) = FormatAmount(rsMemoreport.Fields("amt").Value, 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("amt").Value), 2)
                        cnt = cnt + 1
                    End If

                Else
                    ' The single-unit modes read the aliased unit and qty1 fields that the query
                    ' produced for the chosen unit.
                    t_v(cnt) = rsMemoreport.Fields("unit").Value
                    cnt = cnt + 1
                    t_v(cnt) = FormatAmount(rsMemoreport.Fields("qty1").Value, 2)
                    If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("qty1").Value), 2)
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters.Item(7) = "Y" Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("amt").Value / rsMemoreport.Fields("qty1").Value), 2)
                        cnt = cnt + 1
                        t_v(cnt) = FormatAmount(rsMemoreport.Fields("amt").Value, 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("amt").Value), 2)
                        cnt = cnt + 1
                    End If

                End If
                ' The item takes the whole buffer. Its Tag packs voucher code, series and voucher
                ' type, each followed by a semicolon, so voucher 15, series 3, type 5 gives
                ' "15;3;5;".
                mitem = New ListViewItem(t_v)
                mitem.Tag = rsMemoreport.Fields("vchcode").Value & ";" & rsMemoreport.Fields("series").Value & ";" & rsMemoreport.Fields("vchtype").Value & ";"
                MastList.Items.Add(mitem)

            Else
                ' Adjustment entry: the Qty column is blank, the adjusted column shows this
                ' voucher's quantity, and the pending column shows the running balance.
                t_v(cnt) = rsMemoreport.Fields("refno").Value
                cnt = cnt + 1
                t_v(cnt) = VB.Format(rsMemoreport.Fields("dated").Value, "dd-MM-yyyy")
                cnt = cnt + 1
                t_v(cnt) = Trim(rsMemoreport.Fields("vchno").Value)
                cnt = cnt + 1
                t_v(cnt) = AppGlobals.Vchtype2ShortName(rsMemoreport.Fields("vchtype").Value)
                cnt = cnt + 1
                t_v(cnt) = rsMemoreport.Fields("pname").Value
                cnt = cnt + 1
                If ReportFilters.Item(6) = "ALL" Then
                    t_v(cnt) = rsMemoreport.Fields("munit").Value
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    ' Both branches display and total the adjustment as a non-negative number
                    ' whatever sign the query returned.
                    If rsMemoreport.Fields("mqty1").Value < 0 Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("mqty1").Value * (-1)), 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("mqty1").Value * (-1)), 2)
                        cnt = cnt + 1
                    Else
                        t_v(cnt) = FormatAmount(rsMemoreport.Fields("mqty1").Value, 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("mqty1").Value), 2)
                        cnt = cnt + 1
                    End If

                    ' The reference total quantity seeds the balance; a NULL, meaning no matching
                    ' reference entries, counts as 0.
                    If IsDBNull(rsMemoreport.Fields("tlmqty1").Value) Then
                        tlmbalamt = 0
                    Else
                        tlmbalamt = rsMemoreport.Fields("tlmqty1").Value
                    End If
                    ' The negated value is written back into the recordset field, so every later
                    ' read of mqty1 for this row, in the balance and in the amount, sees the
                    ' flipped sign.
                    rsMemoreport.Fields("mqty1").Value = rsMemoreport.Fields("mqty1").Value * (-1)
                    ' The first adjustment row seeds the balance from the reference total, and
                    ' later rows add onto it; the flag is never cleared inside the loop. For
                    ' example, with tlmqty1 10 and mqty1 read as 3, the cell shows 3, the field
                    ' becomes -3 and the balance is 7. A next row read as 2 leaves 5.
                    If tlmbalflag = 0 Then
                        tlmbalqty = tlmbalamt + rsMemoreport.Fields("mqty1").Value
                        tlmbalflag = 1
                    Else
                        mbalqty = tlmbalqty + rsMemoreport.Fields("mqty1").Value
                        tlmbalqty = mbalqty
                    End If
                    ' The pending cell shows the balance's absolute value, and the stored balance
                    ' keeps its sign for later rows.
                    If tlmbalqty < 0 Then
                        t_v(cnt) = FormatAmount((tlmbalqty) * -1, 2)
                        cnt = cnt + 1
                    Else
                        t_v(cnt) = FormatAmount(tlmbalqty, 2)
                        cnt = cnt + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        ' Price is the reference's total amount over its total quantity, and
                        ' multiplying the flipped field by -1 restores the value as read from the
                        ' query. For example, tlamt 500 and tlmqty1 10 give a price of 50, and
                        ' mqty1 read as 3 gives an amount of 150, which is added to that column's
                        ' footer.
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlmqty1").Value), 2)
                        cnt = cnt + 1
                        t_v(cnt) = FormatAmount(((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlmqty1").Value) * (rsMemoreport.Fields("mqty1").Value * (-1))), 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlmqty1").Value) * (rsMemoreport.Fields("mqty1").Value * (-1))), 2)
                        cnt = cnt + 1
                    End If
                    ' The Alt group repeats the Main steps with aqty1, tlaqty1 and the tla balance
                    ' set, so the Main, Alt and Sub balances run independently of each other.
                    t_v(cnt) = rsMemoreport.Fields("aunit").Value
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    If rsMemoreport.Fields("aqty1").Value < 0 Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("aqty1").Value * (-1)), 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("aqty1").Value * (-1)), 2)
                        cnt = cnt + 1
                    Else
                        t_v(cnt) = FormatAmount(rsMemoreport.Fields("aqty1").Value, 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("aqty1").Value), 2)
                        cnt = cnt + 1
                    End If

                    If IsDBNull(rsMemoreport.Fields("tlaqty1").Value) Then
                        tlabalamt = 0
                    Else
                        tlabalamt = rsMemoreport.Fields("tlaqty1").Value
                    End If
                    ' Same write-back as for Main; the balance and the amount below both read the
                    ' flipped aqty1.
                    rsMemoreport.Fields("aqty1").Value = rsMemoreport.Fields("aqty1").Value * (-1)
                    If tlabalflag = 0 Then
                        tlabalqty = tlabalamt + rsMemoreport.Fields("aqty1").Value
                        tlabalflag = 1
                    Else
                        abalqty = tlabalqty + rsMemoreport.Fields("aqty1").Value
                        tlabalqty = abalqty
                    End If

                    If tlabalqty < 0 Then
                        t_v(cnt) = FormatAmount((tlabalqty) * -1, 2)
                        cnt = cnt + 1

                    Else
                        t_v(cnt) = FormatAmount(tlabalqty, 2)
                        cnt = cnt + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlaqty1").Value), 2)
                        cnt = cnt + 1
                        t_v(cnt) = FormatAmount(((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlaqty1").Value) * (rsMemoreport.Fields("aqty1").Value * (-1))), 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlaqty1").Value) * (rsMemoreport.Fields("aqty1").Value * (-1))), 2)
                        cnt = cnt + 1
                    End If

                    ' The Sub group repeats the same steps with sqty1, tlsqty1 and the tls balance
                    ' set.
                    t_v(cnt) = rsMemoreport.Fields("sunit").Value
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1

                    If rsMemoreport.Fields("sqty1").Value < 0 Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("sqty1").Value * (-1)), 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("sqty1").Value * (-1)), 2)
                        cnt = cnt + 1
                    Else
                        t_v(cnt) = FormatAmount(rsMemoreport.Fields("sqty1").Value, 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("sqty1").Value), 2)
                        cnt = cnt + 1
                    End If


                    If IsDBNull(rsMemoreport.Fields("tlsqty1").Value) Then
                        tlsbalamt = 0
                    Else
                        tlsbalamt = rsMemoreport.Fields("tlsqty1").Value
                    End If
                    ' Same write-back as for Main; the balance and the amount below both read the
                    ' flipped sqty1.
                    rsMemoreport.Fields("sqty1").Value = rsMemoreport.Fields("sqty1").Value * (-1)
                    If tlsbalflag = 0 Then
                        tlsbalqty = tlsbalamt + rsMemoreport.Fields("sqty1").Value
                        tlsbalflag = 1
                    Else
                        sbalqty = tlsbalqty + rsMemoreport.Fields("sqty1").Value
                        tlsbalqty = sbalqty
                    End If
                    If tlsbalqty < 0 Then
                        t_v(cnt) = FormatAmount((tlsbalqty) * -1, 2)
                        cnt = cnt + 1
                    Else
                        t_v(cnt) = FormatAmount(tlsbalqty, 2)
                        cnt = cnt + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlsqty1").Value), 2)
                        cnt = cnt + 1
                        t_v(cnt) = FormatAmount(((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlsqty1").Value) * (rsMemoreport.Fields("sqty1").Value * (-1))), 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlsqty1").Value) * (rsMemoreport.Fields("sqty1").Value * (-1))), 2)
                        cnt = cnt + 1
                    End If

                Else
                    ' The single-unit modes use the qty1 and tlqty1 aliases with the unprefixed
                    ' balance set, following the steps traced for Main.
                    t_v(cnt) = rsMemoreport.Fields("unit").Value
                    cnt = cnt + 1
                    t_v(cnt) = ""
                    cnt = cnt + 1
                    If rsMemoreport.Fields("qty1").Value < 0 Then
                        t_v(cnt) = FormatAmount(((rsMemoreport.Fields("qty1").Value) * (-1)), 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl((rsMemoreport.Fields("qty1").Value) * (-1)), 2)
                        cnt = cnt + 1
                    Else
                        t_v(cnt) = FormatAmount(rsMemoreport.Fields("qty1").Value, 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsMemoreport.Fields("qty1").Value), 2)
                        cnt = cnt + 1
                    End If

                    If IsDBNull(rsMemoreport.Fields("tlqty1").Value) Then
                        tlbalamt = 0
                    Else
                        tlbalamt = rsMemoreport.Fields("tlqty1").Value
                    End If
                    ' Same write-back as for Main; the balance and the amount below both read the
                    ' flipped qty1.
                    rsMemoreport.Fields("qty1").Value = rsMemoreport.Fields("qty1").Value * (-1)
                    If tlbalflag = 0 Then
                        tlbalqty = tlbalamt + rsMemoreport.Fields("qty1").Value
                        tlbalflag = 1
                    Else
                        balqty = tlbalqty + rsMemoreport.Fields("qty1").Value
                        tlbalqty = balqty
                    End If
                    If tlbalqty < 0 Then
                        t_v(cnt) = FormatAmount(((tlbalqty) * -1), 2)
                        cnt = cnt + 1
                    Else
                        t_v(cnt) = FormatAmount(tlbalqty, 2)
                        cnt = cnt + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        t_v(cnt) = FormatAmount((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlqty1").Value), 2)
                        cnt = cnt + 1
                        t_v(cnt) = FormatAmount(((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlqty1").Value) * (rsMemoreport.Fields("qty1").Value * (-1))), 2)
                        If VB.Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                        Throw_Total_Footer(cnt) = FormatAmount(CDbl(Throw_Total_Footer(cnt)) + CDbl((rsMemoreport.Fields("tlamt").Value / rsMemoreport.Fields("tlqty1").Value) * (rsMemoreport.Fields("qty1").Value * (-1))), 2)
                        cnt = cnt + 1
                    End If

                End If
                mitem = New ListViewItem(t_v)
                ' Same Tag layout as reference rows, so both row kinds carry their voucher code,
                ' series and type in one format.
                mitem.Tag = rsMemoreport.Fields("vchcode").Value & ";" & rsMemoreport.Fields("series").Value & ";" & rsMemoreport.Fields("vchtype").Value & ";"
                MastList.Items.Add(mitem)
            End If
            ' Advancing the recordset is the loop's only exit apart from the abort check.
            rsMemoreport.MoveNext()
        End While
        ' The display settings are applied once, after all rows have been added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' After a finished or aborted load, both AppGlobals flags are set True and the bar is
        ' hidden, matching the early-exit path at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
