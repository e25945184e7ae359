' Fills a ListView with one sale quotation reference for a single party, item, MC and bin.
' Original rows show their quantity, and each adjusting voucher shows its adjusted quantity beside
' a running pending balance. One UNION ALL query supplies the rows: its first half returns
' method=1 rows of voucher type 26, its second half returns method=2 rows, and sorting by date,
' reference number and method places originals ahead of adjustments that share a date and
' reference. Each row is laid out in a string array whose indices match the columns built
' beforehand, and numeric cells are also totalled into Throw_Total_Footer at the same index. The
' ByRef ReportReload flag and the AppGlobals flags tmpentercnt and reportAbort together decide
' whether a call reloads and whether the row loop keeps running.
Imports ADODB
Partial Public Class MixReport3

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the from and to dates, 5 the date basis ("Due" or not), 6 the unit mode ("ALL", "Main",
    ''' "Alternate" or "Sub"), 7 "Y" for Price and Amount columns, 8 the reference code, 9 the
    ''' record type, 10 the MC name and 11 the bin name. Throw_Total_Footer must have a slot for
    ''' every column index written, because totals are stored at the column's own index.
    ''' </summary>
    Sub loadSaleQuotationPartyWiseOpenDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tRec As Integer
        ' Holds one row's cell texts and is reused for every row. The widest layout, five fixed
        ' columns plus three unit groups of six, uses indices 0 to 22, so the 41 slots are enough.
        Dim ItmStr(40) As String
        Dim lv As ListViewItem
        Dim Rsrpt As ADODB.Recordset
        Dim queryStr As String
        Dim cnt As Long
        ' Each unit family has four values: a running pending value (SumQty, SumMqty, SumAQty,
        ' SumSQty), a first-row flag that moves from 0 to 1 (SumTlqty, Sumtlmqty, SumTlaqty,
        ' SumTlsqty), a scratch sum (TlQy2, TlMy2, TlAy2, TlSy2), and the reference's method=1
        ' total read from the current row (Tlqty, Tlmqty, Tlaqty, Tlsqty).
        Dim SumQty As Double
        Dim SumTlqty As Double
        Dim TlQy2 As Double
        Dim Tlqty As Double
        Dim SumMqty As Double
        Dim Sumtlmqty As Double
        Dim TlMy2 As Double
        Dim Tlmqty As Double
        Dim SumAQty As Double
        Dim SumTlaqty As Double
        Dim TlAy2 As Double
        Dim Tlaqty As Double
        Dim SumSQty As Double
        Dim SumTlsqty As Double
        Dim TlSy2 As Double
        Dim Tlsqty As Double
        ' Suppose RefreshReport is ticked and an earlier load has already set ReportReload. The
        ' call then only raises the shared flags, hides the progress bar and returns, leaving the
        ' list untouched. Otherwise ReportReload is set here, so a later call with the box ticked
        ' takes that early return.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents processes pending window messages, such as hiding the progress bar, before
            ' the early return hands control back.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        Dim Margin As Integer
        LableHading.Text = "Pending Open Sale Quotation Details(Party - Wise)"
        ' Items and columns are both cleared, so the columns added below fully define the layout
        ' that each row's array fills by index.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        SetReportHeaderLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        SetReportHeaderLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The five fixed columns take indices 0 to 4. Every row, original or adjustment, writes
        ' these cells first and in this order.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        ' In ALL mode three groups follow: Main, Alt and Sub. Each group is unit, quantity,
        ' adjusted quantity and pending quantity, followed by Price and Amount when filter 7 is
        ' "Y". With prices the columns reach index 22; without them they stop at index 16.
        If ReportFilters(6) = "ALL" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        Else
            ' Any other unit mode gets a single group. That group ends at index 8, or at index 10
            ' when the Price and Amount pair is added.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If
        ' The period header depends on the company's date setting. DMY companies get the text from
        ' dateconversion; all others get a fixed dd-MM-yyyy pattern.
        If AppGlobals.Comp_CompanyDateType = DMY Then
            Lbl_Header2.Text = "From : " & dateconversion(CDate(ReportFilters(3))) & " To : " & dateconversion(CDate(ReportFilters(4)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The Bin, Party and MC headers repeat the filter text as given. The query, by contrast,
        ' uses the codes that MasterName2Code returns for these names.
        Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
        Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
        cnt = -1
        ' CLng forces the reference code and the record type to whole numbers, and invariant
        ' formatting keeps their text to plain digits, so both can be concatenated straight into
        ' the SQL. A filter value CLng cannot convert throws here, before any query runs.
        Dim RefCodeStr As String = CLng(ReportFilters(8)).ToString(Globalization.CultureInfo.InvariantCulture)
        Dim RecTypeStr As String = CLng(ReportFilters(9)).ToString(Globalization.CultureInfo.InvariantCulture)

        ' The first SELECT returns the original rows. Its scalar subqueries look up the voucher's
        ' series from tran1 and the item and party names from master1.
        queryStr = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        queryStr = queryStr & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "ALL" Then
            ' In this half, mqty1, aqty1 and sqty1 each total method=1 quantities of voucher type
            ' 26 for the whole item, MC, bin, reference code and record type, not just this
            ' voucher. The tl and p columns are literal zeros that keep both halves of the UNION
            ' ALL on the same column list and order.
            queryStr = queryStr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' The unit names come from master1 in two steps: the item's own master1 row supplies
            ' the codes v1, v4 and v8, and the names of those codes become the Main, Alt and Sub
            ' unit texts.
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            queryStr = queryStr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            queryStr = queryStr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' Single-unit modes alias the chosen family to qty1, tlqty1, pqty1 and unit. The loop
            ' can then read the same field names whichever of Main, Alternate or Sub was picked.
            queryStr = queryStr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            queryStr = queryStr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            queryStr = queryStr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt sums the method=1 amounts under the same conditions as the quantities. tlamt is a
        ' zero here, mirroring the column that the second half fills.
        queryStr = queryStr & " (select sum(amount) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as amt,0 as tlamt"
        ' Filter 5 equal to "Due" applies the date range to duedate; any other value applies it to
        ' dated. Both bounds are inclusive.
        If ReportFilters(5) = "Due" Then
            queryStr = queryStr & "  from vchitemref where  method=1 and rectype = " & RecTypeStr & "  and vchtype in(26)  and duedate>=" & cmd1filterdatestr(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & cmd1filterdatestr(CDate(ReportFilters(4)), 0, False) & ""
        Else
            queryStr = queryStr & "  from vchitemref where  method=1 and rectype = " & RecTypeStr & "  and vchtype in(26)  and dated>=" & cmd1filterdatestr(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & cmd1filterdatestr(CDate(ReportFilters(4)), 0, False) & ""
        End If

        ' Filter names become codes through MasterName2Code, each call with its own type argument.
        ' Every row is then pinned to one item, MC, bin, party, reference number, reference code
        ' and record type.
        queryStr = queryStr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        queryStr = queryStr & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
        ' The reference number goes in as a quoted literal with each single quote doubled. For
        ' example, AB'1 becomes 'AB''1' in the SQL text.
        queryStr = queryStr & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & RefCodeStr & "  and rectype = " & RecTypeStr & ""
        ' Grouping by every key column gives one output row per distinct combination of them, so
        ' repeated lines of one voucher for this item come out once.
        queryStr = queryStr & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
        queryStr = queryStr & " union all "
        ' The second SELECT returns the adjusting rows (method=2), and its outer WHERE places no
        ' limit on voucher type. Its quantity and amount subqueries are tied to the current
        ' voucher through vchcode.
        queryStr = queryStr & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        queryStr = queryStr & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "ALL" Then
            ' For each family there are three columns here. The first (mqty1, aqty1 or sqty1) is
            ' this voucher's method=2 quantity multiplied by -1. The second (tlmqty1 and its
            ' siblings) is the reference's whole method=1 total, without the type-26 limit used in
            ' the first half. The third (pmqty1 and its siblings) sums this voucher's quantity
            ' whatever its method.
            queryStr = queryStr & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as mqty1,"
            queryStr = queryStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as tlmqty1,"
            queryStr = queryStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.vchcode=vchitemref.vchcode) as pmqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            queryStr = queryStr & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as aqty1,"
            queryStr = queryStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as tlaqty1,"
            queryStr = queryStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.vchcode=vchitemref.vchcode) as paqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            queryStr = queryStr & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as sqty1,"
            queryStr = queryStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as tlsqty1,"
            queryStr = queryStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.vchcode=vchitemref.vchcode) as psqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            queryStr = queryStr & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
            queryStr = queryStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as tlqty1,"
            queryStr = queryStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            queryStr = queryStr & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
            queryStr = queryStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as tlqty1,"
            queryStr = queryStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            queryStr = queryStr & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
            queryStr = queryStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as tlqty1,"
            queryStr = queryStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            queryStr = queryStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt is this voucher's method=2 amount times -1, and tlamt is the reference's whole
        ' method=1 amount. For adjustment rows, the loop divides tlamt by the tl quantity to get
        ' the rate it prices with.
        queryStr = queryStr & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as amt,"
        queryStr = queryStr & " (select sum(amount) from vchitemref as ip where ip.rectype = " & RecTypeStr & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeStr & "  and ip.method=1) as tlamt"
        If ReportFilters(5) = "Due" Then
            ' The adjustment half applies the same date-basis choice as the first half, so both
            ' halves filter on the same date column.
            queryStr = queryStr & "  from vchitemref where method=2 and rectype = " & RecTypeStr & "  and duedate>=" & cmd1filterdatestr(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & cmd1filterdatestr(CDate(ReportFilters(4)), 0, False) & ""
        Else
            queryStr = queryStr & "  from vchitemref where method=2 and rectype = " & RecTypeStr & " and dated>=" & cmd1filterdatestr(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & cmd1filterdatestr(CDate(ReportFilters(4)), 0, False) & ""
        End If
        queryStr = queryStr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        queryStr = queryStr & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
        ' These are the same pins as in the first half, so originals and adjustments both come
        ' from the one reference that the filters name.
        queryStr = queryStr & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & RefCodeStr & "  and rectype = " & RecTypeStr & ""

        ' Sorting by dated, refno and method puts each original row (method 1) ahead of the
        ' adjustments with the same date and reference. The running pending values in the loop are
        ' built in this row order.
        queryStr = queryStr & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

        ' All running values and first-row flags start at zero here and are not reset inside the
        ' loop. Each family's pending balance therefore carries across every adjustment row
        ' returned by this call.
        SumQty = 0
        SumTlqty = 0
        TlQy2 = 0
        Tlqty = 0
        SumMqty = 0
        Sumtlmqty = 0
        TlMy2 = 0
        Tlmqty = 0
        SumAQty = 0
        SumTlaqty = 0
        TlAy2 = 0
        Tlaqty = 0
        SumSQty = 0
        SumTlsqty = 0
        TlSy2 = 0
        Tlsqty = 0

        Rsrpt = New ADODB.Recordset
        ' The Recordset created on the line above is replaced by the one that
        ' QueryExecutor.RunSqlQueryReturn returns. The loop then reads it forward, one row at a
        ' time, with MoveNext.
        Rsrpt = QueryExecutor.RunSqlQueryReturn(queryStr, 1)
        ' tRec starts at 1 so that the progress value reaches 100 on the last row. With a
        ' RecordCount of 4 it goes 25, 50, 75, 100; with 3 it goes 33, 67, 100, because the
        ' quotient is rounded when assigned to the Integer Value.
        tRec = 1

        Do While Not Rsrpt.EOF
            ' The loop stops once AppGlobals.reportAbort is True. Both normal exits of this method
            ' set that flag to True, so it must be cleared before a load, or the loop ends before
            ' the first row is added.
            If AppGlobals.reportAbort = True Then Exit Do
            PrgressBar.Value = tRec / Rsrpt.RecordCount * 100
            tRec = tRec + 1
            ' The array is shared by all rows, so slots 0 to 37 are blanked each time. Cells that
            ' the current layout does not write then stay empty instead of keeping the previous
            ' row's text.
            ItmStr(0) = ""
            ItmStr(1) = ""
            ItmStr(2) = ""
            ItmStr(3) = ""
            ItmStr(4) = ""
            ItmStr(5) = ""
            ItmStr(6) = ""
            ItmStr(7) = ""
            ItmStr(8) = ""
            ItmStr(9) = ""
            ItmStr(10) = ""
            ItmStr(11) = ""
            ItmStr(12) = ""
            ItmStr(13) = ""
            ItmStr(14) = ""
            ItmStr(15) = ""
            ItmStr(16) = ""
            ItmStr(17) = ""
            ItmStr(18) = ""
            ItmStr(19) = ""
            ItmStr(20) = ""
            ItmStr(21) = ""
            ItmStr(22) = ""
            ItmStr(23) = ""
            ItmStr(24) = ""
            ItmStr(25) = ""
            ItmStr(26) = ""
            ItmStr(27) = ""
            ItmStr(28) = ""
            ItmStr(29) = ""
            ItmStr(30) = ""
            ItmStr(31) = ""
            ItmStr(32) = ""
            ItmStr(33) = ""
            ItmStr(34) = ""
            ItmStr(35) = ""
            ItmStr(36) = ""
            ItmStr(37) = ""
            ' Margin is the running column index: every cell written advances it by one. This
            ' keeps each cell and its footer slot aligned with the columns added above, including
            ' the optional Price and Amount pair.
            Margin = 0
            ' method=1 rows fill the Qty column and leave Adj. Qty and Pending Qty blank. Every
            ' other row goes to the adjustment branch.
            If Rsrpt.Fields("method").Value = 1 Then
                ItmStr(Margin) = Rsrpt.Fields("refno").Value
                Margin = Margin + 1
                ItmStr(Margin) = Format(Rsrpt.Fields("dated").Value, "dd-MM-yyyy")
                Margin = Margin + 1
                ItmStr(Margin) = Trim(Rsrpt.Fields("vchno").Value)
                Margin = Margin + 1
                ItmStr(Margin) = MasterData.Vchtype2ShortName(Rsrpt.Fields("vchtype").Value)
                Margin = Margin + 1
                ItmStr(Margin) = Rsrpt.Fields("Iname").Value
                Margin = Margin + 1
                If ReportFilters(6) = "ALL" Then
                    ItmStr(Margin) = Rsrpt.Fields("munit").Value
                    Margin = Margin + 1
                    ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("mqty1").Value, 2)
                    ' The footer total is stored as text. An empty slot is seeded with 0; then
                    ' CDbl reads back the previous ConvDecimalString result, the row value is
                    ' added, and the sum is formatted again. For example, a slot holding "12.50"
                    ' plus a row value of 3 becomes ConvDecimalString(15.5, 2).
                    If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                    Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("mqty1").Value), 2)
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    If ReportFilters(7) = "Y" Then
                        ' Price is amt divided by the row's quantity; with amt 500 and mqty1 10
                        ' the cell gets ConvDecimalString(50, 2). The same amt is written as the
                        ' Amount of each unit group and is added to each group's own footer slot.
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("amt").Value / Rsrpt.Fields("mqty1").Value, 2)
                        Margin = Margin + 1
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("amt").Value), 2)
                        Margin = Margin + 1
                    End If

                    ' The Alt group repeats the Main pattern using aunit and aqty1. It starts
                    ' where Margin stopped: index 11 with prices, index 9 without.
                    ItmStr(Margin) = Rsrpt.Fields("aunit").Value
                    Margin = Margin + 1
                    ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("aqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                    Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("aqty1").Value), 2)
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    If ReportFilters(7) = "Y" Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("amt").Value / Rsrpt.Fields("aqty1").Value, 2)
                        Margin = Margin + 1
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("amt").Value), 2)
                        Margin = Margin + 1
                    End If

                    ' The Sub group repeats the pattern once more using sunit and sqty1. It starts
                    ' at index 17 with prices, or at index 13 without.
                    ItmStr(Margin) = Rsrpt.Fields("sunit").Value
                    Margin = Margin + 1
                    ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("sqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                    Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("sqty1").Value), 2)
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    If ReportFilters(7) = "Y" Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("amt").Value / Rsrpt.Fields("sqty1").Value, 2)
                        Margin = Margin + 1
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("amt").Value), 2)
                        Margin = Margin + 1
                    End If
                Else
                    ' Single-unit original layout: unit at index 5, Qty at 6, blanks at 7 and 8,
                    ' then Price and Amount at 9 and 10 when filter 7 is "Y".
                    ItmStr(Margin) = Rsrpt.Fields("unit").Value
                    Margin = Margin + 1
                    ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                    Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("qty1").Value), 2)
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    If ReportFilters(7) = "Y" Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("amt").Value / Rsrpt.Fields("qty1").Value, 2)
                        Margin = Margin + 1
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("amt").Value), 2)
                        Margin = Margin + 1
                    End If
                End If
                lv = New ListViewItem(ItmStr)
                ' The Tag joins vchcode, series and vchtype with semicolons and ends with a
                ' trailing semicolon, giving text like "1042;3;26;".
                lv.Tag = Rsrpt.Fields("vchcode").Value & ";" & Rsrpt.Fields("series").Value & ";" & Rsrpt.Fields("vchtype").Value & ";"
                MastList.Items.Add(lv)
            Else
                ' Adjustment rows leave Qty blank. They show the adjusted quantity under Adj. Qty
                ' and the running pending value under Pending Qty.
                ItmStr(Margin) = Rsrpt.Fields("refno").Value
                Margin = Margin + 1
                ItmStr(Margin) = Format(Rsrpt.Fields("dated").Value, "dd-MM-yyyy")
                Margin = Margin + 1
                ItmStr(Margin) = Trim(Rsrpt.Fields("vchno").Value)
                Margin = Margin + 1
                ItmStr(Margin) = MasterData.Vchtype2ShortName(Rsrpt.Fields("vchtype").Value)
                Margin = Margin + 1
                ItmStr(Margin) = Rsrpt.Fields("Iname").Value
                Margin = Margin + 1
                If ReportFilters(6) = "ALL" Then
                    ItmStr(Margin) = Rsrpt.Fields("munit").Value
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    ' mqty1 arrives as the voucher's method=2 quantity times -1. Whatever its
                    ' sign, the Adj. Qty cell and its footer total receive the absolute value.
                    If Rsrpt.Fields("mqty1").Value < 0 Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("mqty1").Value * -1), 2)
                        Margin = Margin + 1
                    Else
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("mqty1").Value), 2)
                        Margin = Margin + 1
                    End If
                    ' If the reference has no method=1 quantity, the subquery returns NULL, and
                    ' the reference total is taken as 0.
                    If IsDBNull(Rsrpt.Fields("tlmqty1").Value) Then Tlmqty = 0 Else Tlmqty = Rsrpt.Fields("tlmqty1").Value
                    ' This assignment writes back into the recordset field, turning mqty1 into the
                    ' voucher's method=2 quantity with its stored sign. The running balance and
                    ' the price lines below both read this flipped value.
                    Rsrpt.Fields("mqty1").Value = Rsrpt.Fields("mqty1").Value * -1
                    ' On the first adjustment row, the balance starts at the reference total plus
                    ' this quantity, and the flag is set to 1. Later rows only add their own
                    ' quantity, so Tlmqty is used once per call. If adjustments are stored as
                    ' negative quantities, a total of 10 followed by adjustments of -3 and -2
                    ' gives pending values of 7 and then 5.
                    If Sumtlmqty = 0 Then SumMqty = Tlmqty + Rsrpt.Fields("mqty1").Value : Sumtlmqty = 1 Else TlMy2 = SumMqty + Rsrpt.Fields("mqty1").Value : SumMqty = TlMy2
                    ' Pending is shown as an absolute value, so a balance of -4 displays as 4.
                    If SumMqty < 0 Then
                        ItmStr(Margin) = ConvDecimalString(SumMqty * -1, 2)
                        Margin = Margin + 1
                    Else
                        ItmStr(Margin) = ConvDecimalString(SumMqty, 2)
                        Margin = Margin + 1
                    End If

                    ' Adjustment rows are priced at the reference's average rate, tlamt divided by
                    ' tlmqty1. The Amount multiplies that rate by the flipped quantity negated
                    ' again, which is the query's original mqty1. With tlamt 500, tlmqty1 10 and a
                    ' stored adjustment of -3, the rate is 50 and the amount is 150.
                    If ReportFilters(7) = "Y" Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlmqty1").Value, 2)
                        Margin = Margin + 1
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlmqty1").Value * (Rsrpt.Fields("mqty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlmqty1").Value * (Rsrpt.Fields("mqty1").Value * -1)), 2)
                        Margin = Margin + 1
                    End If


                    ' The Alt group repeats the Main adjustment steps, but with its own flag
                    ' (SumTlaqty) and running value (SumAQty). The Alt pending balance is
                    ' therefore tracked separately from Main.
                    ItmStr(Margin) = Rsrpt.Fields("aunit").Value
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    If Rsrpt.Fields("aqty1").Value < 0 Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("aqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("aqty1").Value * -1), 2)
                        Margin = Margin + 1
                    Else
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("aqty1").Value), 2)
                        Margin = Margin + 1
                    End If
                    If IsDBNull(Rsrpt.Fields("tlaqty1").Value) Then Tlaqty = 0 Else Tlaqty = Rsrpt.Fields("tlaqty1").Value

                    ' Same flip as in Main: aqty1 becomes the stored method=2 quantity before it
                    ' is added to the Alt balance.
                    Rsrpt.Fields("aqty1").Value = Rsrpt.Fields("aqty1").Value * -1
                    If SumTlaqty = 0 Then SumAQty = Tlaqty + Rsrpt.Fields("aqty1").Value : SumTlaqty = 1 Else TlAy2 = SumAQty + Rsrpt.Fields("aqty1").Value : SumAQty = TlAy2
                    If SumAQty < 0 Then
                        ItmStr(Margin) = ConvDecimalString(SumAQty * -1, 2)
                        Margin = Margin + 1
                    Else
                        ItmStr(Margin) = ConvDecimalString(SumAQty, 2)
                        Margin = Margin + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ' Alt pricing divides the same reference amount, tlamt, by the Alt total
                        ' tlaqty1, so the rate is per Alt unit.
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlaqty1").Value, 2)
                        Margin = Margin + 1
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlaqty1").Value * (Rsrpt.Fields("aqty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlaqty1").Value * (Rsrpt.Fields("aqty1").Value * -1)), 2)
                        Margin = Margin + 1
                    End If


                    ' The Sub group uses SumSQty, SumTlsqty and tlsqty1 in the same way, giving a
                    ' third independent balance.
                    ItmStr(Margin) = Rsrpt.Fields("sunit").Value
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    If Rsrpt.Fields("sqty1").Value < 0 Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("sqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("sqty1").Value * -1), 2)
                        Margin = Margin + 1
                    Else
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("sqty1").Value), 2)
                        Margin = Margin + 1
                    End If

                    If IsDBNull(Rsrpt.Fields("tlsqty1").Value) Then Tlsqty = 0 Else Tlsqty = Rsrpt.Fields("tlsqty1").Value
                    Rsrpt.Fields("sqty1").Value = Rsrpt.Fields("sqty1").Value * -1
                    If SumTlsqty = 0 Then SumSQty = Tlsqty + Rsrpt.Fields("sqty1").Value : SumTlsqty = 1 Else TlSy2 = SumSQty + Rsrpt.Fields("sqty1").Value : SumSQty = TlSy2
                    If SumSQty < 0 Then
                        ItmStr(Margin) = ConvDecimalString(SumSQty * -1, 2)
                        Margin = Margin + 1
                    Else
                        ItmStr(Margin) = ConvDecimalString(SumSQty, 2)
                        Margin = Margin + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlsqty1").Value, 2)
                        Margin = Margin + 1
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlsqty1").Value * (Rsrpt.Fields("sqty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlsqty1").Value * (Rsrpt.Fields("sqty1").Value * -1)), 2)
                        Margin = Margin + 1
                    End If
                Else
                    ' Single-unit adjustment layout: unit at index 5, blank Qty at 6, Adj. Qty at
                    ' 7, Pending Qty at 8, then Price and Amount at 9 and 10 when filter 7 is "Y".
                    ItmStr(Margin) = Rsrpt.Fields("unit").Value
                    Margin = Margin + 1
                    ItmStr(Margin) = ""
                    Margin = Margin + 1
                    If Rsrpt.Fields("qty1").Value < 0 Then
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("qty1").Value * -1), 2)
                        Margin = Margin + 1
                    Else
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("qty1").Value), 2)
                        Margin = Margin + 1
                    End If

                    ' SumQty and SumTlqty serve whichever family was chosen, because the query
                    ' aliases that family to qty1 and tlqty1.
                    If IsDBNull(Rsrpt.Fields("tlqty1").Value) Then Tlqty = 0 Else Tlqty = Rsrpt.Fields("tlqty1").Value
                    Rsrpt.Fields("qty1").Value = Rsrpt.Fields("qty1").Value * -1
                    If SumTlqty = 0 Then SumQty = Tlqty + Rsrpt.Fields("qty1").Value : SumTlqty = 1 Else TlQy2 = SumQty + Rsrpt.Fields("qty1").Value : SumQty = TlQy2
                    If SumQty < 0 Then
                        ItmStr(Margin) = ConvDecimalString(SumQty * -1, 2)
                        Margin = Margin + 1
                    Else
                        ItmStr(Margin) = ConvDecimalString(SumQty, 2)
                        Margin = Margin + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ' The rate is again the reference amount over the reference quantity in
                        ' the chosen unit, and the Amount scales it by the query's original qty1.
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlqty1").Value, 2)
                        Margin = Margin + 1
                        ItmStr(Margin) = ConvDecimalString(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlqty1").Value * (Rsrpt.Fields("qty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Margin))) = 0 Then Throw_Total_Footer(Margin) = 0
                        Throw_Total_Footer(Margin) = ConvDecimalString(CDbl(Throw_Total_Footer(Margin)) + CDbl(Rsrpt.Fields("tlamt").Value / Rsrpt.Fields("tlqty1").Value * (Rsrpt.Fields("qty1").Value * -1)), 2)
                        Margin = Margin + 1
                    End If
                End If
                lv = New ListViewItem(ItmStr)
                ' Adjustment rows carry the same Tag format as original rows, so both kinds name
                ' their voucher in the same way.
                lv.Tag = Rsrpt.Fields("vchcode").Value & ";" & Rsrpt.Fields("series").Value & ";" & Rsrpt.Fields("vchtype").Value & ";"
                MastList.Items.Add(lv)
            End If


            ' The row has already been added before the cursor moves. If the abort check at the
            ' top of the next pass ends the loop, the rows added so far stay in the list.
            Rsrpt.MoveNext()
        Loop

        ' Details view, grid lines and full-row selection are set after the loop, whether it ran
        ' through every row or was stopped by reportAbort.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' On completion, tmpentercnt and reportAbort are both left True, the same state the
        ' early-return path sets. The progress bar is then hidden, and a final DoEvents lets the
        ' UI repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
