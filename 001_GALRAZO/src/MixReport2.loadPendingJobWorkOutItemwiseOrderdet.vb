' Builds a pending job-work-out order report for one item, one master from filter 0, one job
' reference and one date window, and shows it in a ListView. loadPendingJobWorkOutItemwiseOrderdet
' sets the columns from the unit-mode and price filters. It then runs a single SQL union of
' per-voucher order rows (method 1) and per-voucher adjustment rows (method 2), read from either
' vchjobdetails or vchitemref. Each result row is written into a reused Rowdata array, and column
' totals build up in Throw_Total_Footer at the same positions as the columns. Adjustment rows
' carry running pending balances that start from the total ordered quantity.
Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by position. Slot 0 is a master name looked up with type 2, 1 the job
    ''' or reference number, and 2 the item name looked up with type 6. Slots 3 and 4 are the from
    ''' and to dates. Slot 5 picks due date ("Due") or voucher date, slot 6 the unit mode ("All",
    ''' "Main", "Alternate", "Sub"), and slot 7 "Y" for price and amount columns. Slot 8 is the
    ''' refcode and slot 10 "Raw Material" for the vchjobdetails source. Every parameter is ByRef,
    ''' but ReportReload is the only parameter reassigned; the others change through their members
    ''' or elements.
    ''' </summary>
    Public Sub loadPendingJobWorkOutItemwiseOrderdet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim cnt As Long
        Dim mVchtype As String
        Dim Rowdata() As String
        Dim mItem As ListViewItem
        Dim mQrySql1 As String

        ' mArrPos is the next free slot in Rowdata. Every written value is followed by an
        ' increment, so a slot number is also the ListView column index and the Throw_Total_Footer
        ' index that the value is totalled under.
        Dim mArrPos As Integer
        ' mcnt, msqty2, msqty1 and mpaqty2 act as 0/1 flags. Each one marks whether the main,
        ' alternate, sub or single-unit running balance has been seeded yet. The balances
        ' themselves live in mabal, mmqty2, msbal and mballance.
        Dim mcnt As Double
        ' mdebit holds the absolute tlamt of the current adjustment row, and mmbal the absolute
        ' amt of the current order row. Each feeds the price and amount columns of its own kind of
        ' row.
        Dim mdebit As Double
        Dim mCredit As Double
        Dim mballance As Double
        ' mmqty1, maqty2, mpmqty2 and mpsqty2 receive an adjustment row's total ordered quantity
        ' (tlqty1, tlmqty1, tlaqty1, tlsqty1), or 0 when that total is null. mCredit, maqty1,
        ' mpsqty1 and mpaqty1 only hold a new balance for the moment before it is copied back.
        Dim mmqty1 As Double
        Dim maqty1 As Double
        Dim mpaqty1 As Double
        Dim msqty1 As Double
        Dim mpsqty1 As Double
        Dim mmbal As Double
        Dim mmqty2 As Double
        Dim mpmqty2 As Double
        Dim mabal As Double
        Dim maqty2 As Double
        Dim mpaqty2 As Double
        Dim msbal As Double
        Dim msqty2 As Double
        Dim mpsqty2 As Double

        ' When RefreshReport is ticked and an earlier call has already set ReportReload, nothing
        ' is queried. The flags are set and the bar is hidden as at the end of a full load, and
        ' the list keeps the columns and rows it already holds. Only the view settings after the
        ' If are applied again.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents processes pending window messages, so the hidden bar is repainted before
            ' control returns to the caller.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is ByRef, so this assignment reaches the caller. A later call with
            ' RefreshReport ticked then takes the early branch above instead of reloading.
            ReportReload = True
            ' mVchtype is a comma list placed inside SQL in(...) clauses. It limits which voucher
            ' types are read as order rows. For vchjobdetails it also limits the vouchers counted
            ' in the ordered totals.
            mVchtype = "11,4,13,39"
            LableHading.Text = "Pending Job Work Out Item wise Order details"
            ' Columns are cleared as well as items because the column set depends on filters 6 and
            ' 7 and can differ from the previous load. Clearing also drops rows left by an aborted
            ' run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' setHeaderFooterText receives the header and footer labels and Throw_Total_Footer
            ' before any column is added and before any total is summed. Lbl_Header2 and
            ' Lbl_Header4 are set again further down, after this call.
            setHeaderFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            setHeaderFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The six fixed columns match the six values every row writes first, in this order:
            ' Jobid, voucher date, due date, voucher number, short voucher type and pname.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "All" mode each of the three units gets unit, ordered, adjusted and pending
            ' columns. When filter 7 is "Y", a price follows each group and one Amount comes last,
            ' so the list has 18 or 22 columns. The other modes give 10 or 12. The row code writes
            ' its slots in this same order, so a change here needs the same change below.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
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
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Filters 3 and 4 go through CDate, so text that is not a date throws here before any
            ' query is built. BSDate formatting is used when the company date type is BSDateType;
            ' otherwise the format is dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = BSDateType Then
                Lbl_Header2.Text = "From : " & BSDate(CDate(ReportFilters.Item(3))) & " To : " & BSDate(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If

            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            ' ReDim gives Rowdata 41 slots, 0 to 40. The widest layout fills 22 of them, slots 0
            ' to 21.
            ReDim Rowdata(40)
            cnt = -1


            Dim mqrysql As String
            ' CLng makes the refcode from filter 8 a whole number before it is put unquoted into
            ' the SQL. Text that cannot convert throws here, and a fraction is rounded by CLng.
            Dim mRefCode As String = CLng(ReportFilters.Item(8)).ToString()
            ' mqrysql is the date window for the subqueries on alias ip. Filter 5 decides whether
            ' it uses due date or voucher date, and any value other than "Due" picks voucher date.
            ' The same text is spliced into every per-voucher and total subquery, so all sums use
            ' the window of the outer rows.
            If ReportFilters.Item(5) = "Due" Then
                mqrysql = " and ip.duedated>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedated<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                mqrysql = " and ip.dated>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' Filter 10 picks the source. "Raw Material" reads vchjobdetails, with quantities in
            ' v3, v8 and v13, amount in v15, and record types OrderForm and
            ' StockValuationReport.Option800. Any other value reads vchitemref, with mainqty,
            ' altqty, subqty and amount, and record types OrderForm and 20. Both branches produce
            ' the same column aliases, so the read loop handles either result unchanged.
            If ReportFilters.Item(10) = "Raw Material" Then

                ' The first half of the union lists order vouchers, one row each. Series comes
                ' from tran1 through a correlated lookup. Iname and pname are the master1 names of
                ' mastercode1 and mastercode2, and pname fills the Particulars column.
                mQrySql1 = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' On order rows the quantity and amount sums are limited to the current
                    ' voucher: its method 1 rows for the item, refcode and date window, so each
                    ' order row shows its own quantity. The zero columns exist only
                    ' so this half matches the column count of the adjustment half.
                    mQrySql1 = mQrySql1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                    ' Each unit name takes two lookups. The first reads column v1 (main), v4
                    ' (alternate) or v8 (sub) of the item's own master1 row with mastertype 6. The
                    ' second returns the name of the master1 row whose code matches that value.
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                    mQrySql1 = mQrySql1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                    mQrySql1 = mQrySql1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters.Item(6) = "Main" Then
                    ' In a single-unit mode, the chosen quantity is returned as qty1 with unit,
                    ' tlqty1 and pqty1. The loop therefore reads the same field names whichever
                    ' unit is picked: v3 for "Main", v8 for "Alternate" and v13 for "Sub".
                    mQrySql1 = mQrySql1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    mQrySql1 = mQrySql1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    mQrySql1 = mQrySql1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                End If
                ' amt sums v15 over this voucher's method 1 lines for the item, refcode and
                ' window. The loop uses it for the order row's price and amount.
                mQrySql1 = mQrySql1 & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as amt,0 as tlamt"
                If ReportFilters.Item(5) = "Due" Then
                    ' The outer filter repeats the date window against the table's own columns,
                    ' because mqrysql only applies to the ip alias used in the subqueries.
                    mQrySql1 = mQrySql1 & "  from vchjobdetails where  method=" & 1 & " and rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and vchtype in(" & mVchtype & ")  and duedated>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    mQrySql1 = mQrySql1 & "  from vchjobdetails where  method=" & 1 & " and rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and vchtype in(" & mVchtype & ")  and dated>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                ' Item and master names become codes through FuncObj.MasterName2Code, with type 6
                ' for the item and type 2 for the filter 0 master. The returned code is
                ' concatenated into the SQL without quotes.
                mQrySql1 = mQrySql1 & " and mastercode1 = " & FuncObj.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
                mQrySql1 = mQrySql1 & " and mastercode2 = " & FuncObj.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                ' The job number is placed inside single quotes with each quote doubled, so A'B
                ' becomes 'A''B'. The trailing & "" turns a Nothing filter value into empty text
                ' before Replace runs.
                mQrySql1 = mQrySql1 & " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & mRefCode & "  and rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ")"

                ' Only vouchers whose tran1 row has matissrectype 4 or 3, or matissrectype 12 with
                ' type 11, are listed as orders. The adjustment half below has no such tran1
                ' condition.
                mQrySql1 = mQrySql1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3) or (t.matissrectype=12 and t.type=11))"
                ' Grouping on the voucher's identifying columns collapses its several detail lines
                ' into one report row. The quantities come from the correlated subqueries, not
                ' from aggregates of the group.
                mQrySql1 = mQrySql1 & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype"

                mQrySql1 = mQrySql1 & " union all "
                ' The second half lists vouchers holding method 2 lines for the same refcode,
                ' item, master and job, one row each. mqty1, aqty1, sqty1 and amt are that
                ' voucher's own method 2 sums multiplied by -1. The pm, pa, ps and p totals sum
                ' every method within the voucher and are not read by this method.
                mQrySql1 = mQrySql1 & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    mQrySql1 = mQrySql1 & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as mqty1,"
                    ' tlmqty1 has no ip.vchcode match, so it is the total main quantity ordered
                    ' across the window. It has the same value on every adjustment row and seeds
                    ' the running main balance.
                    mQrySql1 = mQrySql1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlmqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as pmqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                    mQrySql1 = mQrySql1 & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as aqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlaqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as paqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                    mQrySql1 = mQrySql1 & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as sqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlsqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as psqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters.Item(6) = "Main" Then
                    mQrySql1 = mQrySql1 & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as qty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    mQrySql1 = mQrySql1 & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as qty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    mQrySql1 = mQrySql1 & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as qty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                End If
                mQrySql1 = mQrySql1 & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as amt,"
                ' tlamt is the total ordered amount across the window. Divided by the matching
                ' ordered total, it gives the average rate used for adjustment rows.
                mQrySql1 = mQrySql1 & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & mVchtype & ")  and ip.rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and ip.mastercode1=vchjobdetails.mastercode1  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlamt"
                If ReportFilters.Item(5) = "Due" Then
                    ' Adjustment rows are not limited to the mVchtype list or to the tran1 voucher
                    ' kinds. Any method 2 line whose rectype, date, item, master, job and refcode
                    ' match is listed.
                    mQrySql1 = mQrySql1 & "  from vchjobdetails where method=" & 2 & " and rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and duedated>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    mQrySql1 = mQrySql1 & "  from vchjobdetails where method=" & 2 & " and rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ") and dated>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                mQrySql1 = mQrySql1 & " and mastercode1 = " & FuncObj.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
                mQrySql1 = mQrySql1 & " and mastercode2 = " & FuncObj.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                mQrySql1 = mQrySql1 & " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & mRefCode & "  and rectype in(" & VchType.OrderForm & "," & StockValuationReport.Option800 & ")"
                ' The order by sorts the whole union by date, then job number, then method. On the
                ' same date and job, an order row therefore comes before its adjustments. The
                ' running balances in the loop build up in exactly this sequence.
                mQrySql1 = mQrySql1 & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype order by dated,jobid,method"
            Else
                ' vchitemref names its column duedate, so the shared window text is rewritten from
                ' ip.duedated. When filter 5 is not "Due" the text holds ip.dated, and Replace
                ' leaves it unchanged.
                mqrysql = Replace(mqrysql, "ip.duedated", "ip.duedate")
                ' The aliases refno as jobid and duedate as duedated give this source the field
                ' names the loop reads. itemcode and partycode take the places of mastercode1 and
                ' mastercode2.
                mQrySql1 = "select dated,refcode,refno as jobid,duedate as duedated,itemcode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' As with vchjobdetails, each order sum here is tied to the row's own vchcode
                    ' and to method 1, so it holds only that voucher's ordered quantity.
                    mQrySql1 = mQrySql1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                    mQrySql1 = mQrySql1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                    mQrySql1 = mQrySql1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters.Item(6) = "Main" Then
                    mQrySql1 = mQrySql1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    mQrySql1 = mQrySql1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    mQrySql1 = mQrySql1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                mQrySql1 = mQrySql1 & " (select sum(amount) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as amt,0 as tlamt"
                If ReportFilters.Item(5) = "Due" Then
                    mQrySql1 = mQrySql1 & "  from vchitemref where  method=" & 1 & " and rectype in(" & VchType.OrderForm & "," & 20 & ") and vchtype in(" & mVchtype & ")  and duedate>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    mQrySql1 = mQrySql1 & "  from vchitemref where  method=" & 1 & " and rectype in(" & VchType.OrderForm & "," & 20 & ") and vchtype in(" & mVchtype & ")  and dated>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                mQrySql1 = mQrySql1 & " and itemcode = " & FuncObj.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
                mQrySql1 = mQrySql1 & " and partycode = " & FuncObj.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                mQrySql1 = mQrySql1 & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & mRefCode & "  and rectype in(" & VchType.OrderForm & "," & 20 & ")"

                ' The same tran1 voucher-kind condition as the vchjobdetails branch limits which
                ' vouchers count as orders.
                mQrySql1 = mQrySql1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3) or (t.matissrectype=12 and t.type=11))"
                mQrySql1 = mQrySql1 & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype"

                mQrySql1 = mQrySql1 & " union all "
                mQrySql1 = mQrySql1 & " select dated,refcode,refno as jobid,duedate as duedated,itemcode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' This half mirrors the vchjobdetails adjustment half. Each row holds its own
                    ' voucher's method 2 sums multiplied by -1, method 1 totals across the window
                    ' without a vchcode match, and all-method sums per voucher that the loop
                    ' ignores.
                    mQrySql1 = mQrySql1 & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as mqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlmqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as pmqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                    mQrySql1 = mQrySql1 & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as aqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlaqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as paqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                    mQrySql1 = mQrySql1 & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as sqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlsqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as psqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters.Item(6) = "Main" Then
                    mQrySql1 = mQrySql1 & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as qty1,"
                    mQrySql1 = mQrySql1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    mQrySql1 = mQrySql1 & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as qty1,"
                    mQrySql1 = mQrySql1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    mQrySql1 = mQrySql1 & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as qty1,"
                    mQrySql1 = mQrySql1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlqty1,"
                    mQrySql1 = mQrySql1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & ") as pqty1,"
                    mQrySql1 = mQrySql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                mQrySql1 = mQrySql1 & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 2 & ") as amt,"
                mQrySql1 = mQrySql1 & " (select sum(amount) from vchitemref as ip where ip.rectype in(" & VchType.OrderForm & "," & 20 & ") and ip.itemcode=vchitemref.itemcode  " & mqrysql & " and ip.vchtype<>0     and ip.refcode=" & mRefCode & "  and ip.method=" & 1 & ") as tlamt"
                If ReportFilters.Item(5) = "Due" Then
                    mQrySql1 = mQrySql1 & "  from vchitemref where method=" & 2 & " and rectype in(" & VchType.OrderForm & "," & 20 & ") and duedate>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    mQrySql1 = mQrySql1 & "  from vchitemref where method=" & 2 & " and rectype in(" & VchType.OrderForm & "," & 20 & ") and dated>=" & FormatDateTime(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                mQrySql1 = mQrySql1 & " and itemcode = " & FuncObj.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
                mQrySql1 = mQrySql1 & " and partycode = " & FuncObj.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                mQrySql1 = mQrySql1 & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & mRefCode & "  and rectype in(" & VchType.OrderForm & "," & 20 & ")"

                ' Both sources end with the same sort, so the running balances build up in the
                ' same order whichever table was read.
                mQrySql1 = mQrySql1 & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype order by dated,jobid,method"
            End If

            ' All running balances and their seed flags start at 0. The first adjustment row of
            ' each unit then seeds its balance from that unit's total ordered quantity.
            mballance = 0
            mpaqty2 = 0
            mpaqty1 = 0
            mmqty1 = 0
            mdebit = 0
            mmbal = 0
            mabal = 0
            mcnt = 0
            mCredit = 0
            maqty2 = 0
            mmqty2 = 0
            msqty2 = 0
            maqty1 = 0
            mpmqty2 = 0
            msbal = 0
            msqty1 = 0
            mpsqty1 = 0
            mpsqty2 = 0


            Dim mrsTemp As New ADODB.Recordset
            ' The whole union runs as a single query through gconCydarel.RunSqlQueryReturn, and
            ' the loop reads the returned rows in sort order.
            mrsTemp = gconCydarel.RunSqlQueryReturn(mQrySql1, 1)
            Dim ReportProgressCnt As Integer
            ReportProgressCnt = 1
            ' An empty result skips the loop, leaving only the column headings and
            ' Throw_Total_Footer untouched.
            Do While Not mrsTemp.EOF
                ' The loop stops as soon as AppGlobals.reportAbort is True. This method sets it to
                ' True on exit and never back to False, so the caller must clear it before each
                ' load or no rows are added. Rows added before an abort stay in the list.
                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress is the 1-based row number over RecordCount, as a percent: with 4 rows
                ' the bar shows 25, 50, 75 and 100. Setting Value outside the bar's Minimum to
                ' Maximum range throws, so the bar needs a range that reaches 100.
                PrgressBar.Value = CInt(ReportProgressCnt / mrsTemp.RecordCount * 100)
                ReportProgressCnt = ReportProgressCnt + 1

                ' Rowdata is reused for every row, so slots 0 to 37 are blanked first. A null unit
                ' then leaves its slot empty instead of showing the previous row's unit.
                Rowdata(0) = "" : Rowdata(1) = "" : Rowdata(2) = "" : Rowdata(3) = ""
                Rowdata(4) = "" : Rowdata(5) = "" : Rowdata(6) = "" : Rowdata(7) = ""
                Rowdata(8) = "" : Rowdata(9) = "" : Rowdata(10) = "" : Rowdata(11) = ""
                Rowdata(12) = "" : Rowdata(13) = "" : Rowdata(14) = "" : Rowdata(15) = ""
                Rowdata(16) = "" : Rowdata(17) = "" : Rowdata(18) = "" : Rowdata(19) = ""
                Rowdata(20) = "" : Rowdata(21) = "" : Rowdata(22) = "" : Rowdata(23) = ""
                Rowdata(24) = "" : Rowdata(25) = "" : Rowdata(26) = "" : Rowdata(27) = ""
                Rowdata(28) = "" : Rowdata(29) = "" : Rowdata(30) = "" : Rowdata(31) = ""
                Rowdata(32) = "" : Rowdata(33) = "" : Rowdata(34) = "" : Rowdata(35) = ""
                Rowdata(36) = "" : Rowdata(37) = ""


                mArrPos = 0
                ' Method 1 rows are orders. They fill the ordered columns and leave adjusted and
                ' pending blank. Every other method value goes to the Else branch and is shown as
                ' an adjustment.
                If mrsTemp!method = 1 Then

                    ' mmbal is the absolute order amount, or 0 when amt is null. For example, amt
                    ' -500 gives 500. It is the base for every price and for the amount on this
                    ' row.
                    If IsDBNull(mrsTemp!amt.Value) Then
                        mmbal = 0
                    Else
                        If mrsTemp!amt < 0 Then
                            mmbal = mrsTemp!amt * -1
                        Else
                            mmbal = mrsTemp!amt
                        End If
                    End If

                    ' Slots 0 to 5 get job number, date, due date, voucher number, short type and
                    ' pname, in the order of the fixed headings.
                    Rowdata(mArrPos) = mrsTemp!Jobid
                    mArrPos = mArrPos + 1
                    If AppGlobals.Comp_CompanyDateType = BSDateType Then
                        Rowdata(mArrPos) = BSDate(CDate(mrsTemp!dated))
                    Else
                        Rowdata(mArrPos) = Format(mrsTemp!dated, "dd-MM-yyyy")
                    End If
                    mArrPos = mArrPos + 1
                    If AppGlobals.Comp_CompanyDateType = BSDateType Then
                        ' DuedateD reads the duedated alias, because ADO matches field names
                        ' without regard to case.
                        Rowdata(mArrPos) = BSDate(CDate(mrsTemp!DuedateD))
                    Else
                        Rowdata(mArrPos) = Format(mrsTemp!DuedateD, "dd-MM-yyyy")
                    End If
                    mArrPos = mArrPos + 1
                    Rowdata(mArrPos) = Trim(mrsTemp!vchno)

                    mArrPos = mArrPos + 1
                    Rowdata(mArrPos) = FuncObj.Vchtype2ShortName(mrsTemp!vchtype)
                    mArrPos = mArrPos + 1
                    Rowdata(mArrPos) = mrsTemp!pname
                    mArrPos = mArrPos + 1

                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(mrsTemp!munit.Value) Then
                            Rowdata(mArrPos) = mrsTemp!munit
                        End If
                        mArrPos = mArrPos + 1
                        ' The main ordered quantity goes into slot 7, after the unit in slot 6,
                        ' and is added to Throw_Total_Footer(7). An empty footer entry is first
                        ' set to 0, since CDbl cannot convert blank text.
                        Rowdata(mArrPos) = UprRound(CDbl(mrsTemp!mqty1), 2)
                        If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                        Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!mqty1), 2)
                        mArrPos = mArrPos + 1
                        ' Adjusted and pending stay blank on order rows, which keeps later slots
                        ' under their own headings.
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' Price is the amount over this unit's quantity, rounded to 2 places
                            ' through UprRound. amt 500 with mqty1 50 gives 10. The alternate and
                            ' sub prices divide the same mmbal by their own quantities: 500 over
                            ' aqty1 20 gives 25.
                            Rowdata(mArrPos) = UprRound(mmbal / mrsTemp!mqty1, 2)
                            mArrPos = mArrPos + 1
                        End If
                        If Not IsDBNull(mrsTemp!aunit.Value) Then
                            Rowdata(mArrPos) = mrsTemp!aunit
                        End If
                        mArrPos = mArrPos + 1
                        ' The alternate quantity lands in slot 12 when prices are shown and in
                        ' slot 11 when they are not, matching the Alt Ord. Qty heading in both
                        ' layouts.
                        Rowdata(mArrPos) = UprRound(CDbl(mrsTemp!aqty1), 2)
                        If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                        Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!aqty1), 2)

                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Rowdata(mArrPos) = UprRound(mmbal / mrsTemp!aqty1, 2)
                            mArrPos = mArrPos + 1
                        End If
                        If Not IsDBNull(mrsTemp!sunit.Value) Then
                            Rowdata(mArrPos) = mrsTemp!sunit
                        End If
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = UprRound(CDbl(mrsTemp!sqty1), 2)
                        If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                        Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!sqty1), 2)

                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Rowdata(mArrPos) = UprRound(mmbal / mrsTemp!sqty1, 2)
                            mArrPos = mArrPos + 1
                            ' The amount is mmbal itself. It goes into slot 21, the last column of
                            ' the 22-column layout, and is totalled there.
                            Rowdata(mArrPos) = UprRound(mmbal, 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(Throw_Total_Footer(mArrPos) + mmbal, 2)
                            mArrPos = mArrPos + 1

                        End If
                    Else
                        ' In a single-unit mode, slots 6 to 9 hold unit, ordered, adjusted and
                        ' pending. When filter 7 is "Y", price and amount follow in slots 10 and
                        ' 11.
                        If Not IsDBNull(mrsTemp!unit.Value) Then
                            Rowdata(mArrPos) = mrsTemp!unit
                        End If
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = UprRound(CDbl(mrsTemp!qty1), 2)
                        If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                        Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!qty1), 2)
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Rowdata(mArrPos) = UprRound(mmbal / mrsTemp!qty1, 2)
                            mArrPos = mArrPos + 1
                            Rowdata(mArrPos) = UprRound(mmbal, 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(Throw_Total_Footer(mArrPos) + mmbal, 2)
                            mArrPos = mArrPos + 1
                        End If

                    End If
                    mItem = New ListViewItem(Rowdata)
                    ' The Tag joins vchcode, series and vchtype with semicolons, plus a trailing
                    ' one, so the row carries the key of its voucher.
                    mItem.Tag = mrsTemp!vchcode & ";" & mrsTemp!series & ";" & mrsTemp!vchtype & ";"
                    MastList.Items.Add(mItem)

                Else

                    ' On adjustment rows the rate base is the window's total ordered amount, not
                    ' the voucher's own amt. mdebit is therefore the absolute tlamt, or 0 when it
                    ' is null.
                    If IsDBNull(mrsTemp!tlamt.Value) Then
                        mdebit = 0
                    Else
                        If mrsTemp!tlamt < 0 Then
                            mdebit = mrsTemp!tlamt * -1
                        Else
                            mdebit = mrsTemp!tlamt
                        End If
                    End If

                    Rowdata(mArrPos) = mrsTemp!Jobid
                    mArrPos = mArrPos + 1
                    If AppGlobals.Comp_CompanyDateType = BSDateType Then
                        Rowdata(mArrPos) = BSDate(CDate(mrsTemp!dated))
                    Else
                        Rowdata(mArrPos) = Format(mrsTemp!dated, "dd-MM-yyyy")
                    End If
                    mArrPos = mArrPos + 1
                    If AppGlobals.Comp_CompanyDateType = BSDateType Then
                        Rowdata(mArrPos) = BSDate(CDate(mrsTemp!DuedateD))
                    Else
                        Rowdata(mArrPos) = Format(mrsTemp!DuedateD, "dd-MM-yyyy")
                    End If
                    mArrPos = mArrPos + 1
                    Rowdata(mArrPos) = Trim(mrsTemp!vchno)
                    mArrPos = mArrPos + 1
                    Rowdata(mArrPos) = FuncObj.Vchtype2ShortName(mrsTemp!vchtype)
                    mArrPos = mArrPos + 1
                    Rowdata(mArrPos) = mrsTemp!pname
                    mArrPos = mArrPos + 1

                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(mrsTemp!munit.Value) Then
                            Rowdata(mArrPos) = mrsTemp!munit
                        End If
                        mArrPos = mArrPos + 1
                        ' Ordered stays blank here. The voucher's adjusted quantity is shown and
                        ' totalled as a positive number whatever sign the query returned, so -30
                        ' and 30 both show 30.
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        If mrsTemp!mqty1 < 0 Then
                            Rowdata(mArrPos) = UprRound(mrsTemp!mqty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!mqty1 * -1), 2)
                            mArrPos = mArrPos + 1
                        Else
                            Rowdata(mArrPos) = UprRound(CDbl(mrsTemp!mqty1), 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!mqty1), 2)
                            mArrPos = mArrPos + 1
                        End If
                        If IsDBNull(mrsTemp!tlmqty1.Value) Then
                            maqty2 = 0
                        Else
                            maqty2 = mrsTemp!tlmqty1
                        End If
                        ' The returned mqty1 is negated in the recordset field before it is added,
                        ' so a returned 30 counts as -30. The first adjustment row seeds mabal
                        ' from the total: tlmqty1 100 gives 100 + (-30) = 70. Later adjustment
                        ' rows keep adding to mabal whatever voucher they belong to, so a next
                        ' returned 20 gives 50. Order rows never change mabal.
                        mrsTemp!mqty1 = mrsTemp!mqty1 * -1
                        If mcnt = 0 Then
                            mabal = (maqty2 + mrsTemp!mqty1)
                            mcnt = 1
                        Else
                            mCredit = (mabal + mrsTemp!mqty1)
                            mabal = mCredit
                        End If
                        ' The pending column shows the absolute mabal. mabal itself keeps its sign
                        ' for the next row and for the amount at the end of this row.
                        If mabal < 0 Then
                            Rowdata(mArrPos) = UprRound(mabal * -1, 2)
                            mArrPos = mArrPos + 1
                        Else
                            Rowdata(mArrPos) = UprRound(mabal, 2)
                            mArrPos = mArrPos + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' Price on adjustment rows is the average ordered rate mdebit /
                            ' tlmqty1: 1000 over 100 gives 10. It stays blank when the total is
                            ' null.
                            If Not IsDBNull(mrsTemp!tlmqty1.Value) Then Rowdata(mArrPos) = UprRound(mdebit / mrsTemp!tlmqty1, 2)
                            mArrPos = mArrPos + 1
                        End If
                        If Not IsDBNull(mrsTemp!aunit.Value) Then
                            Rowdata(mArrPos) = mrsTemp!aunit
                        End If
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        ' The alternate adjusted quantity is shown and totalled as a positive
                        ' number, as with the main one, at the slot under Alt Adj. Qty.
                        If mrsTemp!aqty1 < 0 Then
                            Rowdata(mArrPos) = UprRound(mrsTemp!aqty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!aqty1 * -1), 2)
                            mArrPos = mArrPos + 1
                        Else
                            Rowdata(mArrPos) = UprRound(CDbl(mrsTemp!aqty1), 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!aqty1), 2)
                            mArrPos = mArrPos + 1
                        End If
                        If IsDBNull(mrsTemp!tlaqty1.Value) Then
                            mpmqty2 = 0
                        Else
                            mpmqty2 = mrsTemp!tlaqty1
                        End If
                        ' The alternate balance follows the main one, with msqty2 as its seed
                        ' flag. mmqty2 starts at tlaqty1 plus the negated aqty1 and then carries
                        ' over to every later adjustment row.
                        mrsTemp!aqty1 = mrsTemp!aqty1 * -1
                        If msqty2 = 0 Then
                            mmqty2 = (mpmqty2 + mrsTemp!aqty1)
                            msqty2 = 1
                        Else
                            maqty1 = (mmqty2 + mrsTemp!aqty1)
                            mmqty2 = maqty1
                        End If
                        ' As with the main balance, only the display is made positive. mmqty2
                        ' keeps its sign for the next row.
                        If mmqty2 < 0 Then
                            Rowdata(mArrPos) = UprRound(mmqty2 * -1, 2)
                            mArrPos = mArrPos + 1
                        Else
                            Rowdata(mArrPos) = UprRound(mmqty2, 2)
                            mArrPos = mArrPos + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' The alternate price divides the same total ordered amount by the
                            ' alternate total: mdebit 1000 over tlaqty1 40 gives 25.
                            If Not IsDBNull(mrsTemp!tlaqty1.Value) Then Rowdata(mArrPos) = UprRound(mdebit / mrsTemp!tlaqty1, 2)
                            mArrPos = mArrPos + 1
                        End If
                        If Not IsDBNull(mrsTemp!sunit.Value) Then
                            Rowdata(mArrPos) = mrsTemp!sunit
                        End If
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        If mrsTemp!sqty1 < 0 Then
                            Rowdata(mArrPos) = UprRound(mrsTemp!sqty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!sqty1 * -1), 2)
                            mArrPos = mArrPos + 1
                        Else
                            Rowdata(mArrPos) = UprRound(CDbl(mrsTemp!sqty1), 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!sqty1), 2)
                            mArrPos = mArrPos + 1
                        End If
                        If IsDBNull(mrsTemp!tlsqty1.Value) Then
                            mpsqty2 = 0
                        Else
                            mpsqty2 = mrsTemp!tlsqty1
                        End If
                        ' The sub balance is seeded with msqty1 as its flag. msbal starts at
                        ' tlsqty1 plus the negated sqty1 and then carries over to every later
                        ' adjustment row.
                        mrsTemp!sqty1 = mrsTemp!sqty1 * -1
                        If msqty1 = 0 Then
                            msbal = (mpsqty2 + mrsTemp!sqty1)
                            msqty1 = 1
                        Else
                            mpsqty1 = (msbal + mrsTemp!sqty1)
                            msbal = mpsqty1
                        End If
                        ' Only the shown msbal is made positive, as with mmqty2.
                        If msbal < 0 Then
                            Rowdata(mArrPos) = UprRound(msbal * -1, 2)
                            mArrPos = mArrPos + 1
                        Else
                            Rowdata(mArrPos) = UprRound(msbal, 2)
                            mArrPos = mArrPos + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(mrsTemp!tlsqty1.Value) Then Rowdata(mArrPos) = UprRound(mdebit / mrsTemp!tlsqty1, 2)
                            mArrPos = mArrPos + 1
                            ' In "All" mode the amount uses the main rate and the signed main
                            ' balance mabal: rate 10 with mabal 70 gives 700. The same value is
                            ' added to the footer at the last slot.
                            If Not IsDBNull(mrsTemp!tlmqty1.Value) Then Rowdata(mArrPos) = UprRound(mdebit / mrsTemp!tlmqty1 * mabal, 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            If Not IsDBNull(mrsTemp!tlmqty1.Value) Then Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mdebit / mrsTemp!tlmqty1 * mabal), 2)
                            mArrPos = mArrPos + 1
                        End If
                    Else
                        If Not IsDBNull(mrsTemp!unit.Value) Then
                            Rowdata(mArrPos) = mrsTemp!unit
                        End If
                        mArrPos = mArrPos + 1
                        Rowdata(mArrPos) = ""
                        mArrPos = mArrPos + 1
                        ' In single-unit mode the adjusted quantity sits in slot 8. It is shown
                        ' and totalled as a positive number whatever sign the query returned.
                        If mrsTemp!qty1 < 0 Then
                            Rowdata(mArrPos) = UprRound(mrsTemp!qty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!qty1 * -1), 2)
                            mArrPos = mArrPos + 1
                        Else
                            Rowdata(mArrPos) = UprRound(CDbl(mrsTemp!qty1), 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mrsTemp!qty1), 2)
                            mArrPos = mArrPos + 1
                        End If
                        If IsDBNull(mrsTemp!tlqty1.Value) Then
                            mmqty1 = 0
                        Else
                            mmqty1 = mrsTemp!tlqty1
                        End If
                        ' mpaqty2 is the seed flag here. With tlqty1 80 and a returned qty1 of 25,
                        ' the first adjustment row gives mballance 80 + (-25) = 55, and a next
                        ' returned 15 gives 40.
                        mrsTemp!qty1 = mrsTemp!qty1 * -1
                        If mpaqty2 = 0 Then
                            mballance = (mmqty1 + mrsTemp!qty1)
                            mpaqty2 = 1
                        Else
                            mpaqty1 = (mballance + mrsTemp!qty1)
                            mballance = mpaqty1
                        End If
                        ' Only the shown mballance is made positive. It keeps its sign for the
                        ' next row and the amount below.
                        If mballance < 0 Then
                            Rowdata(mArrPos) = UprRound(mballance * -1, 2)
                            mArrPos = mArrPos + 1
                        Else
                            Rowdata(mArrPos) = UprRound(mballance, 2)
                            mArrPos = mArrPos + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' The single-unit price is mdebit / tlqty1. It stays blank when tlqty1
                            ' is null, which also leaves the amount slot blank.
                            If Not IsDBNull(mrsTemp!tlqty1.Value) Then Rowdata(mArrPos) = UprRound(mdebit / mrsTemp!tlqty1, 2)
                            mArrPos = mArrPos + 1
                            ' The amount is the average rate times the signed pending balance
                            ' mballance.
                            If Not IsDBNull(mrsTemp!tlqty1.Value) Then Rowdata(mArrPos) = UprRound(mdebit / mrsTemp!tlqty1 * mballance, 2)
                            If Len(Trim(Throw_Total_Footer(mArrPos))) = 0 Then Throw_Total_Footer(mArrPos) = 0
                            If Not IsDBNull(mrsTemp!tlqty1.Value) Then Throw_Total_Footer(mArrPos) = UprRound(CDbl(Throw_Total_Footer(mArrPos)) + CDbl(mdebit / mrsTemp!tlqty1 * mballance), 2)
                            mArrPos = mArrPos + 1
                        End If

                    End If
                    ' The ListViewItem takes its text from Rowdata when it is built, so the array
                    ' can be blanked and refilled for the next row without changing items already
                    ' added.
                    mItem = New ListViewItem(Rowdata)
                    mItem.Tag = mrsTemp!vchcode & ";" & mrsTemp!series & ";" & mrsTemp!vchtype & ";"
                    MastList.Items.Add(mItem)
                End If
                ' MoveNext runs after both row kinds, so every result row is visited once unless
                ' reportAbort ends the loop first.
                mrsTemp.MoveNext()
            Loop
            ' The recordset is closed once the loop ends, whether it stopped at EOF or on an
            ' abort.
            mrsTemp.Close()
        End If
        ' These view settings run on both paths, including the skipped reload, so the list always
        ' shows in details view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Both paths end here with tmpentercnt and reportAbort set to True and the bar hidden.
        ' DoEvents then lets the form repaint before the caller continues.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub


End Class
