' Builds a ListView report of open sales quotation adjustments for one party, item, MC, bin and
' reference, taking its choices from positional entries of ReportFilters. The method first lays
' out columns and header labels. It then composes a two-part UNION ALL query over vchitemref and
' walks the recordset, filling one list row per record and keeping per-column running totals in
' Throw_Total_Footer. Progress and cancellation go through the shared fields reccnt and
' reportAbort, which the loop reads and the method sets on exit. The method field of each row
' decides whether it fills the order quantity cells or the adjustment cells.
Imports SYDERIO.AccountingForm
Imports ADODB
Imports System.Math
Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 item name, 2 MC name, 3 bin name, 4 a
    ''' reference code placed into the SQL as is, 5 and 6 the from and to dates, 7 a column
    ''' expression selected from master1 as the party name, 8 the unit mode ("All", "Main",
    ''' "Alternate" or "Sub"), and 9 "Y" to add an Amount column. Throw_Total_Footer is indexed by
    ''' column number and collects running totals. ReportReload is set True on a full build, so a
    ''' later call with RefreshReport checked skips the rebuild.
    ''' </summary>
    Public Sub loadOpenSalesQuotationdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim strQuery As String
        Dim MastItem As ListViewItem
        Dim Index As Integer
        Dim amount As Double
        Dim StockAmt As Double
        Dim Rs As ADODB.Recordset
        ' ------ Check For Refresh Report
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            amount = 0
            StockAmt = 0
            LableHading.Text = "Open Sale Quotation Adjustments Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            LoadHeaderFooterLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            LoadHeaderFooterLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column order here must match the order in which the loop below fills itemdet,
            ' because Throw_Total_Footer totals use the same positions. The layout is three fixed
            ' text columns, then six quantity columns for "All" or two otherwise, then the
            ' optional Amount column, then Remarks.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno./Type", 100, HorizontalAlignment.Center)
            ' With unit "All" and amount "Y" the list has 3 + 6 + 1 + 1 = 11 columns; with "Main"
            ' and no amount it has 3 + 2 + 1 = 6.
            If ReportFilters(8) = "All" Then
                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If
            ' The Amount column is added only when filter 9 is exactly "Y"; the loop tests the
            ' same condition, which keeps columns and cells in step.
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            Lbl_Header2.Text = "Unit : " & ReportFilters(8)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ' Dates are shown through ToDateString when Comp_CompanyDateType equals CNV and as
            ' dd-MM-yyyy otherwise; each row's date in the loop makes the same choice.
            If Comp_CompanyDateType = CNV Then
                Lbl_Header5.Text = "From : " & ToDateString(CType(ReportFilters(5), Date)) & " To : " & ToDateString(CType(ReportFilters(6), Date))
            Else
                Lbl_Header5.Text = "From : " & Format(CType(ReportFilters(5), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(6), Date), "dd-MM-yyyy")
            End If
            ' Only the header text depends on EnableBin; the query below filters by bin code in
            ' every case.
            If EnableBin = True Then Lbl_Header3.Text = "MC Name : " & ReportFilters(2) & " , Bin Name : " & ReportFilters(3) Else Lbl_Header3.Text = "MC Name : " & ReportFilters(2)
            ' tmpfromdate is appended to every total subquery, so those sums cover only entries
            ' whose dated value falls in the selected period, not their due date.
            Dim tmpfromdate As String = " and ip.dated>=" & PlainSQLDate(CDate(ReportFilters(5)), 0, False) & "  and ip.dated<=" & PlainSQLDate(CDate(ReportFilters(6)), 0, False) & ""
            Dim itemdet(40) As String
            Dim LastRateField As Long = -1
            Dim LastAmountField As Long = -1
            Dim LastNameField As Long = -1
            ' The first SELECT of the union returns method 1 rows of vchitemref dated within the
            ' period. Their own quantity columns are constant zero, and the quantities they show
            ' come from the t-prefixed totals. Both SELECTs must produce the same columns in the
            ' same order, so every unit branch here has a matching branch in the second half.
            strQuery = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,partycode,method,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            If ReportFilters(8) = "All" Then
                strQuery += " 0 as mqty1,"
                strQuery += " 0 as aqty1,"
                strQuery += " 0 as sqty1,"
                ' The t-prefixed subqueries are not tied to the outer row. Each one sums all
                ' method 1 entries with vchtype 26 for the chosen party, item, MC, bin and
                ' reference in the period, so every result row carries the same totals.
                strQuery += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tmqty1,"
                strQuery += " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as taqty1,"
                strQuery += " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tsqty1"
            ElseIf ReportFilters(8) = "Main" Then
                strQuery += " 0 as qty1,"
                strQuery += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                strQuery += " 0 as qty1,"
                strQuery += " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                strQuery += " 0 as qty1,"
                strQuery += " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tqty1"
            End If
            ' amt sums the amount of that same set of entries. The loop later spreads it over
            ' adjustment rows in proportion to quantity.
            strQuery += ",(select sum(amount) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as amt"
            ' Each name filter becomes a code through MasterName2Code with the same arguments as
            ' in the subqueries, so the outer rows and the totals share one filter set.
            strQuery += "  from vchitemref where method=1 and refcode=" & ReportFilters(4) & " and rectype = " & 2 & " and dated>=" & PlainSQLDate(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & PlainSQLDate(CDate(ReportFilters(6)), 0, False) & " and itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & ""
            ' Grouping on all the plain selected columns makes identical vchitemref rows produce a
            ' single report row.
            strQuery += " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode"
            strQuery += " union all"

            ' The second SELECT returns rows whose vchtype is not 26. Its quantity columns are
            ' correlated to the outer row's vchcode and sum the method 2 entries of that voucher,
            ' while its totals repeat the first half's definitions.
            strQuery += " select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,partycode,method,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            If ReportFilters(8) = "All" Then
                strQuery += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & tmpfromdate & ") as mqty1,"
                strQuery += " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & tmpfromdate & ") as aqty1,"
                strQuery += " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & tmpfromdate & ") as sqty1,"

                strQuery += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tmqty1,"
                strQuery += " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as taqty1,"
                strQuery += " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tsqty1"

            ElseIf ReportFilters(8) = "Main" Then
                strQuery += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & tmpfromdate & ") as qty1,"
                strQuery += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                strQuery += " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & tmpfromdate & ") as qty1,"
                strQuery += " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                strQuery += " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype<>26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=2 " & tmpfromdate & ") as qty1,"
                strQuery += " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as tqty1"
            End If
            strQuery += ",(select sum(amount) from vchitemref as ip where ip.rectype = " & 2 & "  and ip.bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchtype=26   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.method=1 " & tmpfromdate & ") as amt"
            ' This WHERE clause has no method condition and limits the period by duedate, not
            ' dated; each row's method value then decides in the loop which cells it fills.
            strQuery = strQuery & "  from vchitemref where vchtype<>26 and refcode=" & ReportFilters(4) & " and rectype = " & 2 & ""
            strQuery = strQuery + "  and duedate>=" & PlainSQLDate(CDate(ReportFilters(5)), 0, False) & "" + "  and duedate<=" & PlainSQLDate(CDate(ReportFilters(6)), 0, False) & "" + "  and itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and mccode=" & MasterService.MasterName2Code(ReportFilters(2), 11, 0) & " and bincode=" & MasterService.MasterName2Code(ReportFilters(3), 130, 0) & ""
            ' The final ORDER BY applies to the whole union, so order rows and adjustment rows are
            ' interleaved by date, then by voucher code, number and reference.
            strQuery += " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"


            Rs = New ADODB.Recordset
            ' The progress computation below divides by Rs.RecordCount, so it relies on a
            ' recordset that reports its count; the returned recordset replaces the one created on
            ' the previous line.
            Rs = ExecuteQuery.RunSqlQueryReturn(strQuery, 1)
            ' reccnt is the 1-based number of the row being drawn; for 4 records the bar reads 25,
            ' 50, 75 and 100.
            reccnt = 1
            While Rs.EOF = False
                ' The loop ends early once reportAbort is True. Because this method leaves
                ' reportAbort True on exit, the flag must be set False before a rebuild, or no
                ' rows are read.
                If reportAbort = True Then Exit While
                PrgressBar.Value = (reccnt / Rs.RecordCount) * 100
                reccnt = reccnt + 1
                ' Only the first 16 entries are cleared, which covers the widest layout of 11
                ' columns; the whole 41-entry array is passed to the ListViewItem.
                itemdet(0) = ""
                itemdet(1) = ""
                itemdet(2) = ""
                itemdet(3) = ""
                itemdet(4) = ""
                itemdet(5) = ""
                itemdet(6) = ""
                itemdet(7) = ""
                itemdet(8) = ""
                itemdet(9) = ""
                itemdet(10) = ""
                itemdet(11) = ""
                itemdet(12) = ""
                itemdet(13) = ""
                itemdet(14) = ""
                itemdet(15) = ""
                ' Index tracks the column being filled and doubles as the Throw_Total_Footer slot,
                ' so each total lines up with its column.
                Index = 0
                If Comp_CompanyDateType = CNV Then
                    itemdet(Index) = ToDateString(CType(Rs.Fields("dated").Value, Date))
                Else
                    itemdet(Index) = Format(Rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Index = Index + 1
                itemdet(Index) = Rs.Fields("pname").Value
                Index = Index + 1
                ' The voucher cell joins the trimmed number and the short name of its type; for
                ' example, number 15 with short name SQ gives "15/SQ".
                itemdet(Index) = Trim(Rs.Fields("vchno").Value) & "/" & MasterService.Vchtype2ShortName(CLng(Rs.Fields("vchtype").Value))
                Index = Index + 1
                ' Method 1 rows fill the order quantity cells with the period totals; other rows
                ' leave those cells blank.
                If Rs.Fields("method").Value = 1 Then
                    If ReportFilters(8) = "All" Then
                        itemdet(Index) = Round(Rs.Fields("tmqty1").Value, 2)
                        ' A blank footer slot is seeded with "0" before the addition. The total is
                        ' rounded to two places after every row, so a stored 10.5 plus a quantity
                        ' of 2.346 becomes 12.85.
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(Rs.Fields("tmqty1").Value), 2)
                        Index = Index + 1
                        itemdet(Index) = Round(Rs.Fields("taqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(Rs.Fields("taqty1").Value), 2)
                        Index = Index + 1
                        itemdet(Index) = Round(Rs.Fields("tsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(Rs.Fields("tsqty1").Value), 2)

                        Index = Index + 1
                        amount = Rs.Fields("amt").Value
                    Else
                        ' In single-unit mode the one order cell holds tqty1 for the unit chosen
                        ' in the query.
                        itemdet(Index) = Round(Rs.Fields("tqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(Rs.Fields("tqty1").Value), 2)
                        Index = Index + 1
                        amount = Rs.Fields("amt").Value

                    End If
                Else
                    ' The blank branches advance Index by the same number of columns as the filled
                    ' branches, so the cells that follow stay aligned.
                    If ReportFilters(8) = "All" Then
                        itemdet(Index) = ""
                        Index = Index + 1
                        itemdet(Index) = ""
                        Index = Index + 1
                        itemdet(Index) = ""
                        Index = Index + 1
                        amount = 0
                    Else
                        itemdet(Index) = ""
                        Index = Index + 1
                        amount = 0
                    End If
                End If
                ' Rows not of method 1 fill the adjustment cells with the sign-flipped per-voucher
                ' sums, so a stored -10 shows as 10. Method 1 rows get blank adjustment cells, and
                ' amount is set to zero for them.
                If Rs.Fields("method").Value <> 1 Then
                    If ReportFilters(8) = "All" Then
                        itemdet(Index) = Round(Rs.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(Rs.Fields("mqty1").Value * -1), 2)

                        Index = Index + 1
                        itemdet(Index) = Round(Rs.Fields("aqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(Rs.Fields("aqty1").Value * -1), 2)

                        Index = Index + 1
                        itemdet(Index) = Round(Rs.Fields("sqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(Rs.Fields("sqty1").Value * -1), 2)

                        Index = Index + 1
                        ' The adjustment's amount is its share of the total order amount, scaled
                        ' by main quantity. For example, amt 1000 over tmqty1 50 gives a rate of
                        ' 20, and mqty1 -10 gives -200. A null amount, a null total or a zero
                        ' total yields zero instead of a division.
                        If IsDBNull(Rs.Fields("amt").Value) OrElse IsDBNull(Rs.Fields("tmqty1").Value) OrElse Rs.Fields("tmqty1").Value = 0 Then amount = 0 Else amount = ((Rs.Fields("amt").Value / Rs.Fields("tmqty1").Value) * Rs.Fields("mqty1").Value)
                    Else
                        itemdet(Index) = Round(Rs.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(Rs.Fields("qty1").Value * -1), 2)

                        Index = Index + 1
                        ' This is the same proration in single-unit mode, using qty1 over tqty1
                        ' times amt.
                        If IsDBNull(Rs.Fields("amt").Value) OrElse IsDBNull(Rs.Fields("tqty1").Value) OrElse Rs.Fields("tqty1").Value = 0 Then amount = 0 Else amount = ((Rs.Fields("amt").Value / Rs.Fields("tqty1").Value) * Rs.Fields("qty1").Value)

                    End If
                Else
                    If ReportFilters(8) = "All" Then
                        itemdet(Index) = ""
                        Index = Index + 1
                        itemdet(Index) = ""
                        Index = Index + 1
                        itemdet(Index) = ""
                        Index = Index + 1
                        amount = 0
                    Else
                        itemdet(Index) = ""
                        Index = Index + 1
                        amount = 0
                    End If
                End If

                ' The Amount cell and its footer total use the absolute value of amount, so a -200
                ' adjustment shows 200 and adds 200 to the total.
                If ReportFilters(9) = "Y" Then
                    If amount < 0 Then
                        itemdet(Index) = Round(amount * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(amount * -1), 2)

                        Index = Index + 1
                    Else
                        itemdet(Index) = Round(amount, 2)
                        If Len(Trim(Throw_Total_Footer(Index))) = 0 Then Throw_Total_Footer(Index) = CStr(0)
                        Throw_Total_Footer(Index) = Round(Throw_Total_Footer(Index) + CDbl(amount), 2)
                        Index = Index + 1
                    End If
                End If
                ' The Remarks cell is left empty on every row but still advances Index, keeping
                ' the row length equal to the column count.
                itemdet(Index) = ""
                Index = Index + 1
                MastItem = New ListViewItem(itemdet)
                ' The tag packs voucher code, series code and voucher type separated by
                ' semicolons, with a trailing semicolon, for example "101;3;7;".
                MastItem.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("series").Value & ";" & Rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(MastItem)
                Rs.MoveNext()
            End While
            ' The recordset is closed only on the full build path, because the refresh path never
            ' opens one.
            Rs.Close()
        End If
        ' These display settings and the progress cleanup run on both paths, including the refresh
        ' path that kept the existing rows.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True on both paths, which is why it has to be reset before the loop
        ' can read rows again.
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub

    End Sub

End Class
