' Fills a ListView with an item-wise report of purchase order lines and the method 2 entries
' adjusted against them, with per-column footer totals and a running pending balance. One SQL
' string is built from the ReportFilters list, joining method 1 rows of voucher type 13 and method
' 2 rows with UNION ALL, and run through QueryExecutor into an ADODB recordset. Each recordset row
' becomes one ListView item whose cells are written in step with the columns added earlier, so the
' column layout and the colindex walk must change together. Totals are added into the caller's
' Throw_Total_Footer array by column index, and the pending balance is carried from row to row in
' local variables, so the query's row order matters. The shared flags ReportReload, tmpentercnt
' and reportAbort decide whether a call rebuilds the report and when the row loop stops.
Imports System.Management
Imports GALRAZO.CommonFunctions
Imports BasicFunctions

Partial Public Class MixReport2

    ''' <summary>
    ''' Builds the report into MastList from the filter values in ReportFilters: 0 party name, 1
    ''' reference number, 2 item name, 3 and 4 the date range, 5 "Due" to filter on due date instead
    ''' of voucher date, 6 the unit mode ("All", "Main", "Alternate" or "Sub"), 7 "Y" to add price
    ''' and amount columns, 8 refcode, 9 rectype, 10 MC name, 11 bin name. Among the ByRef
    ''' parameters only ReportReload is reassigned; the controls and Throw_Total_Footer are changed
    ''' through their members and elements.
    ''' </summary>
    Sub loadPurcOrdersItemWiseOpendet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim colindex As Integer
        Dim lvwItem As ListViewItem
        Dim tmp As String
        ' Running-balance state for the single-unit modes: pbalqty1 holds the pending balance
        ' carried from row to row, balqty1 is a 0/1 flag telling whether the first method 2 row
        ' has seeded that balance, qty1 is scratch space for the new balance and tlqty1 holds the
        ' current row's total ordered quantity.
        Dim pbalqty1 As Double, balqty1 As Double, qty1 As Double, tlqty1 As Double
        ' The same four roles for the main unit in "All" mode: mbalmqty1 is the balance, balmqty1
        ' the seed flag, totalmqty the scratch value and mtlqty1 the total ordered.
        Dim mbalmqty1 As Double, balmqty1 As Double, totalmqty As Double, mtlqty1 As Double
        ' The same roles for the alternate unit: abalaqty1 balance, balaqty1 flag, aqty1 scratch,
        ' atlqty1 total ordered. These locals share names with query columns but are separate
        ' values.
        Dim abalaqty1 As Double, balaqty1 As Double, aqty1 As Double, atlqty1 As Double
        ' The same roles for the sub unit: sbalsqty1 balance, balsqty1 flag, sqty1 scratch,
        ' stlqty1 total ordered.
        Dim sbalsqty1 As Double, balsqty1 As Double, sqty1 As Double, stlqty1 As Double
        Dim dt As ADODB.Recordset
        Dim tlvchcode As Long

        ' With the refresh box checked and the report already loaded by an earlier call, nothing
        ' is queried: the stop flags are set, the bar is hidden and the method falls through to
        ' the shared tail that only sets ListView display options, so the existing rows stay as
        ' they are.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marked as loaded before any work, so a later call with RefreshReport checked takes
            ' the first branch and keeps this output.
            ReportReload = True

            LableHading.Text = "Pending Purchase Open Orders - Item Wise Details"

            ' Items and columns are both cleared because the column set depends on the unit mode
            ' and the price filter and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' ReportHeading gets the header and footer labels and Throw_Total_Footer before any
            ' row is read, ahead of the totals this method adds into that array.
            ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The first six columns are the same in every layout and occupy indexes 0 to 5; the
            ' row loop fills them in this order before moving on to the unit blocks.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' Each unit block is Unit, Ord. Qty, Adj. Qty and Pending Qty, plus Price and Amount
            ' when ReportFilters(7) is "Y". So "All" gives 6 + 3 × 6 = 24 columns with prices or
            ' 18 without, and a single unit gives 12 or 10. The row loop advances colindex through
            ' exactly this sequence, so any column added here needs a matching cell write below.
            If ReportFilters(6) = "All" Then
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
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The company date type decides the date text both here and in every row's Date and
            ' Due Date cells: FinancialDate for the financial setting, otherwise dd-MM-yyyy.
            If Comp_CompanyDateType = CompanyDateType_Financial Then
                Lbl_Header2.Text = "From : " & FinancialDate(CType(ReportFilters(3), Date)) & " To : " & FinancialDate(CType(ReportFilters(4), Date))
            Else
                Lbl_Header2.Text = "From : " & Format(CType(ReportFilters(3), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(4), Date), "dd-MM-yyyy")
            End If

            ' The bin, item and MC names are shown as given; the same names are turned into codes
            ' for the SQL filters further down.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

            ' Forty-one slots, more than the widest 24-column layout, so every colindex write
            ' fits. ListViewItem receives the whole array, and entries past the last column are
            ' not displayed.
            Dim Records(40) As String
            Dim PrevVchtype As Long = -1

            ' The first half of the UNION ALL picks method 1 rows of voucher type 13. Series comes
            ' from tran1 by voucher code, and the item and party names from master1 by code; these
            ' subqueries only look up text and do not limit which rows appear.
            tmp = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            tmp = tmp & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' Order-half quantities: each SUM covers every method 1, type 13 row with the same
            ' item, MC, bin, refcode and rectype, with no filter on voucher, reference number or
            ' party, so each order line carries the total ordered for the item under those
            ' filters. The constant zero columns tlmqty1 and pmqty1 give both halves of the UNION
            ' ALL the same column list.
            If ReportFilters(6) = "All" Then
                'Purchase Pending Orders
                tmp = tmp & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Unit name: the item's master row (mastertype 6) holds a code in v1, which is
                ' looked up again in master1 for its name; the alternate and sub units use v4 and
                ' v8 the same way.
                tmp = tmp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                tmp = tmp & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                tmp = tmp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                tmp = tmp & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                tmp = tmp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes alias their columns as qty1, tlqty1, pqty1 and unit, so
                ' the row loop reads the same names whichever unit was picked. Only these four
                ' values of ReportFilters(6) add quantity and unit columns.
                tmp = tmp & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                tmp = tmp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then
                tmp = tmp & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                tmp = tmp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then
                tmp = tmp & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                tmp = tmp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the total order amount under the same filters as the order quantities; tlamt
            ' is a constant zero column that the second half fills with a real sum.
            tmp = tmp & " (select sum(amount) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as amt,0 as tlamt"

            ' "Due" filters on duedate, anything else on the voucher date; both ends of the range
            ' are inclusive. Codes for item, MC, bin and party come from
            ' MasterData.MasterName2Code applied to the names held in the filter list.
            If ReportFilters(5) = "Due" Then
                tmp = tmp & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(13)  and duedate>=" & SqlFormatter.ConvDateValue(CType(ReportFilters(3), Date), 0, False) & "  and duedate<=" & SqlFormatter.ConvDateValue(CType(ReportFilters(4), Date), 0, False) & ""
                tmp = tmp & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
                ' Single quotes in the reference number are doubled so the value stays inside its
                ' SQL string literal; refcode and rectype are concatenated as they are.
                tmp = tmp & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "" & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""

            Else
                tmp = tmp & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(13)  and dated>=" & SqlFormatter.ConvDateValue(CType(ReportFilters(3), Date), 0, False) & "  and dated<=" & SqlFormatter.ConvDateValue(CType(ReportFilters(4), Date), 0, False) & ""
                tmp = tmp & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
                tmp = tmp & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "" & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            End If
            ' Grouping collapses several rows of one voucher for the same item, bin, MC and
            ' reference into one line, and the correlated subqueries then return one value per
            ' group.
            tmp = tmp & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"

            ' UNION ALL keeps every row from both halves; an order row and a method 2 row with
            ' otherwise equal keys still differ in method, so neither is dropped.
            tmp = tmp & " union all "

            tmp = tmp & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            tmp = tmp & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            ' Second half, one row per method 2 voucher: mqty1 is minus the sum of that voucher's
            ' method 2 quantities, tlmqty1 is the total ordered (the same sum the first half shows
            ' as mqty1), and pmqty1 sums that voucher's rows of any method. Example: a voucher
            ' whose method 2 Mainqty rows add up to -30 returns mqty1 = 30.
            If ReportFilters(6) = "All" Then
                'Purchase Fully Received Orders
                tmp = tmp & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as mqty1,"

                ' tlmqty1 seeds the running pending balance in the row loop and is the divisor for
                ' the price of adjustments.
                tmp = tmp & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlmqty1,"

                ' pmqty1 has no method condition, so it includes both method 1 and method 2 rows
                ' of the same voucher.
                tmp = tmp & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pmqty1,"

                tmp = tmp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                tmp = tmp & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as aqty1,"

                tmp = tmp & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlaqty1,"

                tmp = tmp & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as paqty1,"

                tmp = tmp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                tmp = tmp & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as sqty1,"

                tmp = tmp & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlsqty1,"

                tmp = tmp & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as psqty1,"

                tmp = tmp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit versions of the same three sums, aliased qty1, tlqty1 and pqty1 to
                ' match the names read in the loop.
                tmp = tmp & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"

                tmp = tmp & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"

                tmp = tmp & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"

                tmp = tmp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then
                tmp = tmp & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"

                tmp = tmp & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"

                tmp = tmp & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"

                tmp = tmp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then
                tmp = tmp & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"

                tmp = tmp & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"

                tmp = tmp & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                  "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"

                tmp = tmp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            End If
            ' amt here is minus this voucher's method 2 amounts, and tlamt is the total order
            ' amount, from which the loop derives an average order rate for each adjustment.
            tmp = tmp & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as amt,"

            tmp = tmp & " (select sum(amount) from vchitemref as ip where ip.vchtype in(13)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & _
                "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlamt"

            ' Unlike the first half, this WHERE clause has no voucher type condition; any method 2
            ' row that matches the date, item, MC, bin, party, reference, refcode and rectype
            ' filters is listed.
            If ReportFilters(5) = "Due" Then
                tmp = tmp & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "  and duedate>=" & SqlFormatter.ConvDateValue(CType(ReportFilters(3), Date), 0, False) & "  and duedate<=" & SqlFormatter.ConvDateValue(CType(ReportFilters(4), Date), 0, False) & ""
                tmp = tmp & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
                tmp = tmp & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "" & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            Else
                tmp = tmp & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & SqlFormatter.ConvDateValue(CType(ReportFilters(3), Date), 0, False) & "  and dated<=" & SqlFormatter.ConvDateValue(CType(ReportFilters(4), Date), 0, False) & ""
                tmp = tmp & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
                tmp = tmp & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "" & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            End If
            ' The ORDER BY applies to the whole union: by date, then reference number, then
            ' method, so on the same date and reference the method 1 line comes before the method
            ' 2 lines. The running balances in the loop depend on this row order.
            tmp = tmp & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            ' Balances and seed flags start at zero on every rebuild; nothing in the loop resets
            ' them afterwards.
            pbalqty1 = 0 : balqty1 = 0 : qty1 = 0 : tlqty1 = 0 : mbalmqty1 = 0 : balmqty1 = 0 : totalmqty = 0 : mtlqty1 = 0
            abalaqty1 = 0 : balaqty1 = 0 : aqty1 = 0 : atlqty1 = 0 : sbalsqty1 = 0 : balsqty1 = 0 : sqty1 = 0 : stlqty1 = 0

            dt = New ADODB.Recordset
            ' The recordset returned by QueryExecutor.RunSqlQueryReturn replaces the one just
            ' created.
            dt = QueryExecutor.RunSqlQueryReturn(tmp, 1)

            ' reccnt counts rows for the progress bar, starting at 1.
            reccnt = 1
            Do Until dt.EOF
                ' The shared reportAbort flag is checked before each row, and the loop stops as
                ' soon as it is True.
                If reportAbort Then Exit Do

                'Update the progressbar
                PrgressBar.Value = (reccnt / dt.RecordCount) * 100
                ' Incremented after the bar is set, so with 4 records the bar shows 25, 50, 75 and
                ' 100 in turn.
                reccnt += 1

                ' Slots 0 to 37 are blanked for each row, which covers all 24 columns of the
                ' widest layout, so cells a row does not write never carry values from the
                ' previous row.
                For ix As Integer = 0 To 37
                    Records(ix) = ""
                Next
                colindex = 0
                ' Method 1 rows fill Ord. Qty and leave Adj. Qty and Pending Qty blank; other rows
                ' leave Ord. Qty blank, fill Adj. Qty and update the running Pending balance.
                If dt.Fields("method").Value = 1 Then
                    'purchase order
                    Records(colindex) = dt.Fields("refno").Value
                    colindex += 1
                    ' Date and Due Date follow the same date type rule as the header label, so the
                    ' report reads consistently.
                    If Comp_CompanyDateType = CompanyDateType_Financial Then
                        Records(colindex) = FinancialDate(CType(dt.Fields("dated").Value, Date))
                    Else
                        Records(colindex) = Format(dt.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    colindex = colindex + 1
                    If Comp_CompanyDateType = CompanyDateType_Financial Then
                        Records(colindex) = FinancialDate(CType(dt.Fields("duedate").Value, Date))
                    Else
                        Records(colindex) = Format(dt.Fields("duedate").Value, "dd-MM-yyyy")
                    End If

                    colindex += 1
                    ' The voucher number is trimmed; the Type cell shows the short name
                    ' MasterData.Vchtype2ShortName gives for the voucher type code.
                    Records(colindex) = Trim(dt.Fields("vchno").Value)
                    colindex += 1
                    Records(colindex) = MasterData.Vchtype2ShortName(CType(dt.Fields("vchtype").Value, Long))
                    colindex += 1
                    Records(colindex) = dt.Fields("pname").Value
                    colindex += 1
                    ' Three blocks in column order: main, alternate, sub. colindex must land on
                    ' each block's first column, which shifts by two when the price columns are
                    ' on.
                    If ReportFilters(6) = "All" Then

                        Records(colindex) = dt.Fields("munit").Value
                        colindex += 1
                        Records(colindex) = Format_Number(dt.Fields("mqty1").Value, 2)
                        ' Footer cells are strings indexed like the columns; an empty one is set
                        ' to 0 before its first addition so CDbl can parse it.
                        If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0

                        ' The total is kept as formatted text, so each row converts it back with
                        ' CDbl, adds this row's value and stores the formatted sum.
                        Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("mqty1").Value), 2)
                        colindex += 1
                        ' Adj. Qty and Pending Qty stay blank on order lines, and no balance
                        ' variable is touched here.
                        Records(colindex) = ""
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1

                        If ReportFilters(7) = "Y" Then
                            ' Price is the order amount divided by the order quantity, e.g. amt
                            ' 5000 over mqty1 100 gives 50.00; the Amount cell and its footer
                            ' total take amt unchanged.
                            Records(colindex) = Format_Number(dt.Fields("amt").Value / dt.Fields("mqty1").Value, 2)
                            colindex += 1
                            Records(colindex) = Format_Number(dt.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("amt").Value), 2)
                            colindex += 1
                        End If
                        Records(colindex) = dt.Fields("aunit").Value
                        colindex += 1
                        Records(colindex) = Format_Number(dt.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                        Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("aqty1").Value), 2)
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1
                        If ReportFilters(7) = "Y" Then
                            ' Every unit block on an order line shows the same amt, but each
                            ' divides it by its own quantity: with amt 5000 and aqty1 10 the
                            ' alternate price is 500.00, against 50.00 per main unit. The Amount
                            ' footers therefore each add amt once per block.
                            Records(colindex) = Format_Number(dt.Fields("amt").Value / dt.Fields("aqty1").Value, 2)
                            colindex += 1
                            Records(colindex) = Format_Number(dt.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("amt").Value), 2)
                            colindex += 1
                        End If
                        Records(colindex) = dt.Fields("sunit").Value
                        colindex += 1
                        Records(colindex) = Format_Number(dt.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                        Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("sqty1").Value), 2)
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1

                        If ReportFilters(7) = "Y" Then
                            Records(colindex) = Format_Number(dt.Fields("amt").Value / dt.Fields("sqty1").Value, 2)
                            colindex += 1
                            Records(colindex) = Format_Number(dt.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("amt").Value), 2)
                            colindex += 1
                        End If
                    Else
                        ' Single-unit order line: one block read from the aliased unit, qty1 and
                        ' amt columns.
                        Records(colindex) = dt.Fields("unit").Value
                        colindex += 1

                        Records(colindex) = Format_Number(dt.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                        Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("qty1").Value), 2)
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1
                        If ReportFilters(7) = "Y" Then
                            Records(colindex) = Format_Number(dt.Fields("amt").Value / dt.Fields("qty1").Value, 2)
                            colindex += 1
                            Records(colindex) = Format_Number(dt.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("amt").Value), 2)
                            colindex += 1
                        End If
                    End If


                    lvwItem = New ListViewItem(Records)
                    ' The tag joins voucher code, series and voucher type, each followed by a
                    ' semicolon; the method 2 branch builds it the same way.
                    lvwItem.Tag = dt.Fields("vchcode").Value & ";" & dt.Fields("series").Value & ";" & dt.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvwItem)


                Else
                    'purchase
                    Records(colindex) = dt.Fields("refno").Value
                    colindex += 1
                    If Comp_CompanyDateType = CompanyDateType_Financial Then
                        Records(colindex) = FinancialDate(CType(dt.Fields("dated").Value, Date))
                    Else
                        Records(colindex) = Format(dt.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    colindex = colindex + 1
                    If Comp_CompanyDateType = CompanyDateType_Financial Then
                        Records(colindex) = FinancialDate(CType(dt.Fields("duedate").Value, Date))
                    Else
                        Records(colindex) = Format(dt.Fields("duedate").Value, "dd-MM-yyyy")
                    End If

                    colindex += 1
                    Records(colindex) = Trim(dt.Fields("vchno").Value)
                    colindex += 1
                    Records(colindex) = MasterData.Vchtype2ShortName(CType(dt.Fields("vchtype").Value, Long))
                    colindex += 1
                    Records(colindex) = dt.Fields("pname").Value
                    colindex += 1
                    ' Method 2 line in "All" mode: for each unit the Ord. Qty cell is blank, Adj.
                    ' Qty shows the size of this voucher's quantity and Pending Qty shows the
                    ' running balance.
                    If ReportFilters(6) = "All" Then
                        Records(colindex) = dt.Fields("munit").Value
                        colindex += 1
                        ' Blank Ord. Qty keeps the column order identical to order lines.
                        Records(colindex) = ""
                        colindex += 1
                        ' Adj. Qty always shows a non-negative number: a query value of -30 is
                        ' shown as 30, and the footer adds 30.
                        If dt.Fields("mqty1").Value < 0 Then
                            Records(colindex) = Format_Number(dt.Fields("mqty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("mqty1").Value * -1), 2)
                            colindex += 1
                        Else
                            Records(colindex) = Format_Number(dt.Fields("mqty1").Value, 2)

                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("mqty1").Value), 2)
                            colindex += 1
                        End If

                        ' A SUM over no matching order rows comes back as NULL, which is read as
                        ' zero for the balance seed.
                        If IsDBNull(dt.Fields("tlmqty1").Value) Then
                            mtlqty1 = 0
                        Else
                            mtlqty1 = CDbl(dt.Fields("tlmqty1").Value)
                        End If

                        ' The sign flip is written into the recordset field itself, so every later
                        ' read of mqty1 for this row sees the flipped value; the price cells
                        ' multiply by -1 again to get back the query's value.
                        dt.Fields("mqty1").Value = dt.Fields("mqty1").Value * -1

                        ' Seeded once with the total ordered, then carried: total 100 with a query
                        ' mqty1 of 30 (flipped to -30) gives 70; a next row of 20 gives 50.
                        ' balmqty1 stays 1 for the rest of the call, so later rows of any
                        ' reference continue from the carried balance.
                        If balmqty1 = 0 Then
                            mbalmqty1 = mtlqty1 + dt.Fields("mqty1").Value
                            balmqty1 = 1
                        Else
                            totalmqty = mbalmqty1 + dt.Fields("mqty1").Value
                            mbalmqty1 = totalmqty
                        End If

                        ' Pending Qty shows the size of the balance, so a balance of -5 is shown
                        ' as 5.
                        If mbalmqty1 < 0 Then
                            Records(colindex) = Format_Number(mbalmqty1 * -1, 2)
                            colindex += 1
                        Else
                            Records(colindex) = Format_Number(mbalmqty1, 2)
                            colindex += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Rate is the total order amount over the total ordered quantity, and
                            ' the amount is that rate times the adjusted quantity: tlamt 5000 over
                            ' tlmqty1 100 gives 50.00, and 30 adjusted gives 1500.00, which is
                            ' also added to the footer.
                            Records(colindex) = Format_Number(dt.Fields("tlamt").Value / dt.Fields("tlmqty1").Value, 2)
                            colindex += 1
                            Records(colindex) = Format_Number((dt.Fields("tlamt").Value / dt.Fields("tlmqty1").Value) * (dt.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl((dt.Fields("tlamt").Value / dt.Fields("tlmqty1").Value) * (dt.Fields("mqty1").Value * -1)), 2)
                            colindex += 1
                        End If

                        Records(colindex) = dt.Fields("aunit").Value
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1
                        ' The alternate block repeats the main-unit logic with aqty1, tlaqty1 and
                        ' its own balance abalaqty1 and flag balaqty1.
                        If dt.Fields("aqty1").Value < 0 Then
                            Records(colindex) = Format_Number(dt.Fields("aqty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("aqty1").Value * -1), 2)
                            colindex += 1
                        Else
                            Records(colindex) = Format_Number(dt.Fields("aqty1").Value, 2)

                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("aqty1").Value), 2)
                            colindex += 1
                        End If

                        ' NULL total means no matching order rows, read as zero.
                        If IsDBNull(dt.Fields("tlaqty1").Value) Then
                            atlqty1 = 0
                        Else
                            atlqty1 = CDbl(dt.Fields("tlaqty1").Value)
                        End If

                        ' Flipped in place, as for the main unit; the amount below multiplies by
                        ' -1 again.
                        dt.Fields("aqty1").Value = dt.Fields("aqty1").Value * -1
                        ' Seeded once from the alternate total ordered; later rows add to the
                        ' carried balance, e.g. total 10 with query values 3 and 2 gives 7 then 5.
                        If balaqty1 = 0 Then
                            abalaqty1 = atlqty1 + dt.Fields("aqty1").Value
                            balaqty1 = 1
                        Else
                            aqty1 = abalaqty1 + dt.Fields("aqty1").Value
                            abalaqty1 = aqty1
                        End If
                        ' Shown as a size, so a negative balance appears without its sign.
                        If abalaqty1 < 0 Then
                            Records(colindex) = Format_Number(abalaqty1 * -1, 2)
                            colindex += 1
                        Else
                            Records(colindex) = Format_Number(abalaqty1, 2)
                            colindex += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Alternate rate is the total order amount over the total alternate
                            ' quantity; the amount is that rate times the adjusted quantity,
                            ' recovered from the flipped field.
                            Records(colindex) = Format_Number(dt.Fields("tlamt").Value / dt.Fields("tlaqty1").Value, 2)

                            colindex += 1
                            Records(colindex) = Format_Number(dt.Fields("tlamt").Value / dt.Fields("tlaqty1").Value * (dt.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("tlamt").Value / dt.Fields("tlaqty1").Value * (dt.Fields("aqty1").Value * -1)), 2)
                            colindex += 1
                        End If

                        ' The sub block repeats the same logic with sqty1, tlsqty1, sbalsqty1 and
                        ' balsqty1.
                        Records(colindex) = dt.Fields("sunit").Value
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1
                        ' Query values below zero are shown and totalled as their size.
                        If dt.Fields("sqty1").Value < 0 Then
                            Records(colindex) = Format_Number(dt.Fields("sqty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("sqty1").Value * -1), 2)
                            colindex += 1
                        Else
                            Records(colindex) = Format_Number(dt.Fields("sqty1").Value, 2)

                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("sqty1").Value), 2)
                            colindex += 1
                        End If

                        ' NULL total is read as zero.
                        If IsDBNull(dt.Fields("tlsqty1").Value) Then
                            stlqty1 = 0
                        Else
                            stlqty1 = CDbl(dt.Fields("tlsqty1").Value)
                        End If



                        ' Flipped in place; later reads of sqty1 for this row see the flipped
                        ' value.
                        dt.Fields("sqty1").Value = dt.Fields("sqty1").Value * -1

                        ' First method 2 row seeds the sub balance from the total ordered; every
                        ' later one adds to it.
                        If balsqty1 = 0 Then
                            sbalsqty1 = stlqty1 + dt.Fields("sqty1").Value
                            balsqty1 = 1
                        Else
                            sqty1 = sbalsqty1 + dt.Fields("sqty1").Value
                            sbalsqty1 = sqty1
                        End If
                        ' Balance shown without sign.
                        If sbalsqty1 < 0 Then
                            Records(colindex) = Format_Number(sbalsqty1 * -1, 2)
                            colindex += 1
                        Else
                            Records(colindex) = Format_Number(sbalsqty1, 2)
                            colindex += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Rate from total order amount over total sub quantity, applied to the
                            ' adjusted quantity.
                            Records(colindex) = Format_Number(dt.Fields("tlamt").Value / dt.Fields("tlsqty1").Value, 2)
                            colindex += 1
                            Records(colindex) = Format_Number(dt.Fields("tlamt").Value / dt.Fields("tlsqty1").Value * (dt.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("tlamt").Value / dt.Fields("tlsqty1").Value * (dt.Fields("sqty1").Value * -1)), 2)
                            colindex += 1
                        End If
                    Else
                        ' Single-unit method 2 line, read from the aliased unit, qty1, tlqty1 and
                        ' tlamt columns.
                        Records(colindex) = dt.Fields("unit").Value
                        colindex += 1
                        Records(colindex) = ""
                        colindex += 1
                        ' As in the unit blocks above, Adj. Qty and its footer take the size of
                        ' qty1.
                        If dt.Fields("qty1").Value < 0 Then
                            Records(colindex) = Format_Number(dt.Fields("qty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("qty1").Value * -1), 2)
                            colindex += 1
                        Else
                            Records(colindex) = Format_Number(dt.Fields("qty1").Value, 2)

                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("qty1").Value), 2)
                            colindex += 1
                        End If

                        ' NULL total ordered is read as zero.
                        If IsDBNull(dt.Fields("tlqty1").Value) Then
                            tlqty1 = 0
                        Else
                            tlqty1 = CDbl(dt.Fields("tlqty1").Value)
                        End If

                        ' Flipped in place, so qty1 * -1 below gives back the query's value.
                        dt.Fields("qty1").Value = dt.Fields("qty1").Value * -1

                        ' balqty1 is set to 1 on the first method 2 row and never cleared in the
                        ' loop, so tlqty1 enters the balance only once per run; every later method
                        ' 2 row, whatever its reference, adds to the balance carried from the row
                        ' before.
                        If balqty1 = 0 Then
                            pbalqty1 = tlqty1 + dt.Fields("qty1").Value
                            balqty1 = 1
                        Else
                            qty1 = pbalqty1 + dt.Fields("qty1").Value
                            pbalqty1 = qty1
                        End If

                        ' Pending Qty shows the balance without its sign.
                        If pbalqty1 < 0 Then
                            Records(colindex) = Format_Number(pbalqty1 * -1, 2)
                            colindex += 1
                        Else
                            Records(colindex) = Format_Number(pbalqty1, 2)
                            colindex += 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' Rate is tlamt / tlqty1, e.g. 5000 / 100 = 50.00, and Amount is that
                            ' rate times the adjusted quantity, added to its footer column.
                            Records(colindex) = Format_Number(dt.Fields("tlamt").Value / dt.Fields("tlqty1").Value, 2)
                            colindex += 1
                            Records(colindex) = Format_Number(dt.Fields("tlamt").Value / dt.Fields("tlqty1").Value * (dt.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                            Throw_Total_Footer(colindex) = Format_Number(CDbl(Throw_Total_Footer(colindex)) + CDbl(dt.Fields("tlamt").Value / dt.Fields("tlqty1").Value * (dt.Fields("qty1").Value * -1)), 2)
                            colindex += 1
                        End If
                    End If

                    ' Both branches add exactly one item per recordset row, tagged the same way.
                    lvwItem = New ListViewItem(Records)
                    lvwItem.Tag = dt.Fields("vchcode").Value & ";" & dt.Fields("series").Value & ";" & dt.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvwItem)
                End If

                ' Advancing here, after both branches, keeps one ListView item per recordset row.
                dt.MoveNext()
            Loop
        End If

        ' Runs after either branch: detail view with grid lines and whole-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both flags are left True and the bar hidden whether the report was rebuilt, skipped or
        ' stopped early; DoEvents lets the form repaint.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
