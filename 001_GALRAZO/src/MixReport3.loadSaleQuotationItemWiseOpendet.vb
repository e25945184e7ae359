' Builds a pending-quantity report for one sale quotation reference into a ListView. It resets the
' columns, writes the filter values into the header labels, runs one UNION ALL query over
' vchitemref and walks the recordset to add one row per voucher. Method 1 rows carry the quoted
' quantity and amount. Method 2 rows carry adjustments, and for them the loop keeps a running
' pending balance per unit that starts from the quoted total and shrinks with each adjustment.
' ReportFilters positions drive everything: 0 party, 1 reference number, 2 item, 3 and 4 the date
' range, 5 the date field, 6 the unit mode, 7 the price toggle, 8 refcode, 9 rectype, 10 MC, 11
' bin.
Imports ADODB
Partial Public Class MixReport3

    Public Sub loadSaleQuotationItemWiseOpendet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                      ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                                      ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                      ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                                      ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim recCount As Integer
        Dim vchtype As Long
        Dim i As Integer
        Dim amount As Double
        Dim mainname As ListViewItem
        Dim Refsql As String, Refrs As Recordset
        ' Running balance state for method 2 rows. trmain, tralt and trsub are flags that stay 0
        ' until the first adjustment row seeds a balance. totalqty, talter and tsub hold the
        ' current pending main, alternate and sub quantities. totalqtyr, talt and totalsubqtyr
        ' hold the seed totals, and tmain, totalaltqtyr and totalsubqty only carry a sum between
        ' two assignments.
        Dim tmain As Double, trmain As Double
        Dim talt As Double, tralt As Double
        Dim tsub As Double, trsub As Double
        Dim main As Double, talter As Double, subb As Double
        Dim mastrec_nos As Long
        Dim totalqty As Double, totalqtyr As Double, totalaltqty As Double, totalaltqtyr As Double, totalsubqty As Double, totalsubqtyr As Double
        Dim tlmqty1 As Long, tlaqty1 As Long


        ' ReportReload is ByRef, so its value lasts between calls. With RefreshReport ticked, a
        ' call after the first one only marks the report finished through the shared AppGlobals
        ' flags, hides the progress bar and pumps the message queue, leaving the existing list as
        ' it is. Otherwise the flag is set, so the next such call takes this early exit.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Pending Open Sale Quotation Details"
        ' The voucher type is fixed at 26 and concatenated into every vchtype in(...) clause
        ' below. The outer select of the method 2 half does not filter on it.
        vchtype = 26

        ' The party name from filter 0 is turned into its code with master type 2. Both halves of
        ' the query then filter on partycode equal to that code.
        Dim partycode As Long = MasterData.MasterName2Code(ReportFilters(0), 2, 0)
        ' Rows and columns are dropped before the new layout is added, so the column indexes
        ' filled by the loop start at zero again.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Footer accumulation below treats an empty slot as 0. Whatever this call leaves in
        ' Throw_Total_Footer is therefore the starting point for every column total.
        showLabelColumnHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        showLabelColumnHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The first five columns, indexes 0 to 4, are shared by every layout. The loop fills them
        ' in this same order, and its index i must keep matching these positions.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)

        ' Filter 6 picks the unit layout. ALL shows main, alternate and sub groups side by side,
        ' and any other value shows a single group. Each group is Unit, Qty, Adj. Qty and Pending
        ' Qty, plus Price and Amount when filter 7 is Y. Example: ALL with prices gives 5 + 3 × 6
        ' = 23 columns (indexes 0 to 22), and ALL without prices gives 5 + 3 × 4 = 17.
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
            ' This single group serves Main, Alternate and Sub. The query aliases their quantity
            ' as qty1 and their unit as unit, so the loop reads the same field names for all
            ' three.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If


        ' The date range in the header follows the company date setting. With EngOnlyString it
        ' goes through ChangeGregorian2Format; otherwise it is printed as dd-MM-yyyy. Filters 3
        ' and 4 must be values CDate can parse.
        If AppGlobals.Comp_CompanyDateType = EngOnlyString Then
            Lbl_Header2.Text = "From : " & ChangeGregorian2Format(CDate(ReportFilters(3))) & " To : " & ChangeGregorian2Format(CDate(ReportFilters(4)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The header labels show the filter names as given. The codes the query filters on are
        ' looked up separately from the same filters.
        Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
        Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

        ' ReferRecord is reused for every row. Its 41 slots exceed the widest layout of 23
        ' columns.
        Dim ReferRecord(40) As String
        ' Filters 8 and 9 arrive as text and are converted with CLng before being concatenated
        ' into the SQL. A non-numeric value makes CLng throw before any query runs.
        Dim refcodeNo As Long = CLng(ReportFilters(8))
        Dim rectypeNo As Long = CLng(ReportFilters(9))
        mastrec_nos = -1
        ' First half of the UNION ALL: the quotation lines themselves (method 1). Correlated
        ' subqueries fetch the voucher series from tran1 and the item and party names from
        ' master1.
        Refsql = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        Refsql = Refsql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "ALL" Then
            ' Each quantity in this half is summed over all method 1 rows of the reference for
            ' this item, MC and bin, not only over the current voucher. Every method 1 row
            ' therefore shows the reference total. The literal 0 columns exist only so the column
            ' list lines up with the second half, which fills them.
            Refsql = Refsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' The unit name is read in two steps. The item row in master1 (mastertype 6) holds a
            ' unit code in v1, and that code is looked up again in master1 for its name. The
            ' alternate and sub units use v4 and v8 the same way.
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

            Refsql = Refsql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

            Refsql = Refsql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            Refsql = Refsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            Refsql = Refsql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            Refsql = Refsql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt is the summed amount of all method 1 rows of the reference; the loop divides it by
        ' the summed quantity to show a price. tlamt is a 0 placeholder that matches the second
        ' half.
        Refsql = Refsql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as amt,0 as tlamt"

        ' Filter 5 decides whether the From/To range applies to duedate (value Due) or to the
        ' voucher date. The dates are formatted with FormatDateTime and concatenated into the SQL
        ' text.
        If ReportFilters(5) = "Due" Then
            Refsql = Refsql & "  from vchitemref where  method=1 and rectype = " & rectypeNo & " " & " and vchtype in(" & vchtype & ")  and duedate>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & ""
        Else
            Refsql = Refsql & "  from vchitemref where  method=1 and rectype = " & rectypeNo & " " & " and vchtype in(" & vchtype & ")  and dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & ""
        End If

        ' Item, MC and bin names are converted to codes with master types 6, 11 and 130. The same
        ' conversions recur inside every subquery of both halves, so changing a type number means
        ' changing it in each of them.
        Refsql = Refsql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and partycode = " & CStr(partycode) & ""

        ' The reference number is the only text literal in the statement. Doubling single quotes
        ' keeps a value such as A'1 from closing the literal early.
        Refsql = Refsql & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & refcodeNo & "  and rectype = " & rectypeNo & ""
        ' Grouping by every selected key column collapses repeated vchitemref lines of one voucher
        ' into a single row, so each voucher appears once per half.
        Refsql = Refsql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"

        Refsql = Refsql & " union all "

        ' Second half: adjustment rows (method 2) for the same reference. The outer select has no
        ' vchtype restriction, so adjustments from any voucher type are listed.
        Refsql = Refsql & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        Refsql = Refsql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "ALL" Then
            ' Here the quantity is scoped to the current voucher (ip.vchcode = vchitemref.vchcode)
            ' and multiplied by -1, so the row carries that voucher's own adjustment.
            Refsql = Refsql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=2) as mqty1,"

            ' tlmqty1 repeats the reference total of method 1 quantity on each adjustment row. The
            ' loop seeds the pending balance from it without a second query.
            Refsql = Refsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as tlmqty1,"
            ' pmqty1 sums every method for this voucher. The loop does not read it.
            Refsql = Refsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & ") as pmqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

            Refsql = Refsql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=2) as aqty1,"
            Refsql = Refsql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as tlaqty1,"
            Refsql = Refsql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & ") as paqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

            Refsql = Refsql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=2) as sqty1,"
            Refsql = Refsql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as tlsqty1,"
            Refsql = Refsql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & ") as psqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            Refsql = Refsql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=2) as qty1,"

            Refsql = Refsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as tlqty1,"
            Refsql = Refsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & ") as pqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            Refsql = Refsql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=2) as qty1,"

            Refsql = Refsql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as tlqty1,"
            Refsql = Refsql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & ") as pqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            Refsql = Refsql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=2) as qty1,"

            Refsql = Refsql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as tlqty1,"
            Refsql = Refsql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & ") as pqty1,"
            Refsql = Refsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt here is this voucher's adjustment amount, negated. tlamt is the quotation's total
        ' method 1 amount; together with the total quantity it gives the average price applied to
        ' adjustments.
        Refsql = Refsql & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=2) as amt,"
        Refsql = Refsql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeNo & "  and ip.method=1) as tlamt"

        ' This date filter applies to the adjustment vouchers' own dated or duedate. Adjustments
        ' outside the From/To range are left out even when the quotation falls inside it.
        If ReportFilters(5) = "Due" Then
            Refsql = Refsql & "  from vchitemref where method=2 and rectype = " & rectypeNo & "  and duedate>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & ""
        Else
            Refsql = Refsql & "  from vchitemref where method=2 and rectype = " & rectypeNo & " and dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & ""
        End If

        Refsql = Refsql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & " and partycode = " & CStr(partycode) & ""

        Refsql = Refsql & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & refcodeNo & "  and rectype = " & rectypeNo & ""
        ' Ordering by date, then reference, then method puts the quotation line ahead of
        ' adjustments made on the same day, and the adjustments in date order. That is the order
        ' in which the running pending balance is built.
        Refsql = Refsql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

        ' Running totals start at zero on each call. Flags at zero mean no adjustment row has yet
        ' seeded its balance.
        totalqty = 0 : totalqtyr = 0 : totalaltqty = 0 : totalaltqtyr = 0 : totalsubqty = 0 : totalsubqtyr = 0
        main = 0 : talter = 0 : subb = 0
        tmain = 0 : talt = 0 : tsub = 0
        trmain = 0 : tralt = 0 : trsub = 0
        amount = 0

        Refrs = New ADODB.Recordset
        ' The query runs through QueryExecutor.RunSqlQueryReturn with option 1. The loop relies on
        ' the returned recordset reporting RecordCount for the progress bar and accepting writes
        ' to field values such as mqty1.
        Refrs = QueryExecutor.RunSqlQueryReturn(Refsql, 1)
        recCount = 1

        While Refrs.EOF = False
            ' reportAbort is shared through AppGlobals. When it is set, the loop stops before the
            ' next row and the rows already added stay in the list.
            If AppGlobals.reportAbort Then Exit While
            ' Progress counts from 1. With 4 records the bar reads 25, 50, 75 and 100.
            PrgressBar.Value = (recCount / Refrs.RecordCount) * 100
            recCount = recCount + 1
            ' i is the column index for this row and must match the column order added above. It
            ' also indexes Throw_Total_Footer, so each footer slot sums the column with the same
            ' index.
            i = 0
            ' Slots 0 to 37 are blanked, so a column this row's layout leaves unset shows empty
            ' instead of a value from the previous row.
            ReferRecord(0) = ""
            ReferRecord(1) = ""
            ReferRecord(2) = ""
            ReferRecord(3) = ""
            ReferRecord(4) = ""
            ReferRecord(5) = ""
            ReferRecord(6) = ""
            ReferRecord(7) = ""
            ReferRecord(8) = ""
            ReferRecord(9) = ""
            ReferRecord(10) = ""
            ReferRecord(11) = ""
            ReferRecord(12) = ""
            ReferRecord(13) = ""
            ReferRecord(14) = ""
            ReferRecord(15) = ""
            ReferRecord(16) = ""
            ReferRecord(17) = ""
            ReferRecord(18) = ""
            ReferRecord(19) = ""
            ReferRecord(20) = ""
            ReferRecord(21) = ""
            ReferRecord(22) = ""
            ReferRecord(23) = ""
            ReferRecord(24) = ""
            ReferRecord(25) = ""
            ReferRecord(26) = ""
            ReferRecord(27) = ""
            ReferRecord(28) = ""
            ReferRecord(29) = ""
            ReferRecord(30) = ""
            ReferRecord(31) = ""
            ReferRecord(32) = ""
            ReferRecord(33) = ""
            ReferRecord(34) = ""
            ReferRecord(35) = ""
            ReferRecord(36) = ""
            ReferRecord(37) = ""


            ' Method 1 rows are the quotation lines. They fill Qty, and Price and Amount when
            ' enabled, and leave Adj. Qty and Pending Qty blank.
            If Refrs.Fields("method").Value = 1 Then
                ReferRecord(i) = Refrs.Fields("refno").Value
                i = i + 1

                ReferRecord(i) = Format(Refrs.Fields("dated").Value, "dd-MM-yyyy")
                i = i + 1
                ReferRecord(i) = Trim(Refrs.Fields("vchno").Value)
                i = i + 1
                ' The numeric voucher type is shown by its short name from MasterData.
                ReferRecord(i) = MasterData.Vchtype2ShortName(Refrs.Fields("vchtype").Value)
                i = i + 1
                ReferRecord(i) = Refrs.Fields("pname").Value
                i = i + 1
                If ReportFilters(6) = "ALL" Then
                    ReferRecord(i) = Refrs.Fields("munit").Value
                    i = i + 1
                    ' The quoted quantity fills the Qty column and is added into the footer slot
                    ' with the same index. A blank slot counts as 0. The slot is stored back as
                    ' formatted text, so each addition parses the previous formatted total again
                    ' with CDbl.
                    ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("mqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("mqty1").Value), 2)
                    i = i + 1


                    ' Adj. Qty and Pending Qty stay empty on quotation rows.
                    ReferRecord(i) = ""
                    i = i + 1

                    ReferRecord(i) = ""
                    i = i + 1
                    If ReportFilters(7) = "Y" Then
                        ' Price is the reference amount divided by the reference quantity; for
                        ' example, amt 5000 over mqty1 100 gives 50. Amount shows amt unchanged
                        ' and is summed into its footer slot.
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("amt").Value / Refrs.Fields("mqty1").Value), 2)
                        i = i + 1
                        ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("amt").Value), 2)
                        i = i + 1
                    End If

                    ReferRecord(i) = Refrs.Fields("aunit").Value
                    i = i + 1
                    ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("aqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("aqty1").Value), 2)
                    i = i + 1

                    ReferRecord(i) = ""
                    i = i + 1

                    ReferRecord(i) = ""
                    i = i + 1
                    If ReportFilters(7) = "Y" Then
                        ' The alternate group divides the same amt by the alternate quantity. Its
                        ' price is per alternate unit, while its Amount repeats the same amt.
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("amt").Value / Refrs.Fields("aqty1").Value), 2)
                        i = i + 1
                        ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("amt").Value), 2)
                        i = i + 1
                    End If

                    ' The sub group repeats the same steps with sqty1 and sunit, and its price
                    ' again divides the one amt.
                    ReferRecord(i) = Refrs.Fields("sunit").Value
                    i = i + 1
                    ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("sqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("sqty1").Value), 2)
                    i = i + 1


                    ReferRecord(i) = ""
                    i = i + 1

                    ReferRecord(i) = ""
                    i = i + 1
                    If ReportFilters(7) = "Y" Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("amt").Value / Refrs.Fields("sqty1").Value), 2)
                        i = i + 1
                        ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("amt").Value), 2)
                        i = i + 1
                    End If

                Else
                    ' Single-unit layout: the same sequence using the qty1 and unit aliases,
                    ' whichever unit filter 6 chose.
                    ReferRecord(i) = Refrs.Fields("unit").Value
                    i = i + 1
                    ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("qty1").Value), 2)
                    i = i + 1

                    ReferRecord(i) = ""
                    i = i + 1

                    ReferRecord(i) = ""
                    i = i + 1
                    If ReportFilters(7) = "Y" Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("amt").Value / Refrs.Fields("qty1").Value), 2)
                        i = i + 1
                        ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("amt").Value), 2)
                        i = i + 1
                    End If

                End If
                ' The Tag holds vchcode, series and vchtype joined by semicolons, with a trailing
                ' semicolon, for example 1201;3;26; for voucher 1201 in series 3.
                mainname = New ListViewItem(ReferRecord)
                mainname.Tag = Refrs.Fields("vchcode").Value & ";" & Refrs.Fields("series").Value & ";" & Refrs.Fields("vchtype").Value & ";"
                MastList.Items.Add(mainname)
            Else
                ' Method 2 rows are adjustments. They leave Qty blank, show the adjusted quantity
                ' as a positive figure in Adj. Qty and show the running pending balance.
                ReferRecord(i) = Refrs.Fields("refno").Value
                i = i + 1

                ReferRecord(i) = Format(Refrs.Fields("dated").Value, "dd-MM-yyyy")
                i = i + 1
                ReferRecord(i) = Trim(Refrs.Fields("vchno").Value)
                i = i + 1
                ReferRecord(i) = MasterData.Vchtype2ShortName(Refrs.Fields("vchtype").Value)
                i = i + 1
                ReferRecord(i) = Refrs.Fields("pname").Value
                i = i + 1
                If ReportFilters(6) = "ALL" Then
                    ReferRecord(i) = Refrs.Fields("munit").Value
                    i = i + 1
                    ReferRecord(i) = ""
                    i = i + 1
                    ' Adj. Qty shows the absolute value, and the footer sums absolute values. For
                    ' example, -30 and 30 both show as 30 and each add 30 to the total.
                    If Refrs.Fields("mqty1").Value < 0 Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("mqty1").Value * (-1)), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("mqty1").Value * (-1)), 2)
                        i = i + 1

                    Else
                        ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("mqty1").Value), 2)
                        i = i + 1
                    End If

                    ' The reference total comes back null when no method 1 row matches its
                    ' subquery. It then counts as 0 for seeding.
                    If IsDBNull(Refrs.Fields("tlmqty1").Value) Then
                        totalqtyr = 0
                    Else
                        totalqtyr = Refrs.Fields("tlmqty1").Value
                    End If

                    ' The field is negated in the recordset itself. Every later read on this row,
                    ' in the balance step and in the Amount formula, sees the negated value.
                    Refrs.Fields("mqty1").Value = Refrs.Fields("mqty1").Value * -1
                    ' The first adjustment row seeds the balance from the reference total; later
                    ' rows subtract from the running value and ignore tlmqty1. Example: total 100,
                    ' then adjustments with mqty1 30 and 20 become -30 and -20, giving pending 70
                    ' and then 50. The balance is shared by every adjustment row of the call.
                    If trmain = 0 Then
                        totalqty = totalqtyr + Refrs.Fields("mqty1").Value
                        trmain = 1
                    Else
                        tmain = totalqty + Refrs.Fields("mqty1").Value
                        totalqty = tmain
                    End If
                    ' Pending is shown as an absolute value, so an over-adjustment that leaves -10
                    ' shows 10.
                    If totalqty < 0 Then
                        ReferRecord(i) = ToStringIndianNumberFormat(totalqty * (-1), 2)
                        i = i + 1
                    Else
                        ReferRecord(i) = ToStringIndianNumberFormat(totalqty, 2)
                        i = i + 1
                    End If

                    ' Price is the quotation's average rate, tlamt divided by tlmqty1. Amount
                    ' multiplies that rate by the adjusted quantity restored to its original sign.
                    ' Example: tlamt 5000, tlmqty1 100 and mqty1 30 give price 50 and an amount of
                    ' 1500, which is added to the footer.
                    If ReportFilters(7) = "Y" Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("tlamt").Value / Refrs.Fields("tlmqty1").Value), 2)
                        i = i + 1
                        ReferRecord(i) = ToStringIndianNumberFormat(((Refrs.Fields("tlamt").Value / Refrs.Fields("tlmqty1").Value) * (Refrs.Fields("mqty1").Value * (-1))), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl((Refrs.Fields("tlamt").Value / Refrs.Fields("tlmqty1").Value) * (Refrs.Fields("mqty1").Value * (-1))), 2)
                        i = i + 1
                    End If

                    'Alternate
                    ReferRecord(i) = Refrs.Fields("aunit").Value
                    i = i + 1

                    ' Alternate group of an adjustment row: the same steps as the main group, with
                    ' talt as the seed, tralt as the first-row flag and talter as the running
                    ' pending balance.
                    ReferRecord(i) = ""
                    i = i + 1
                    If Refrs.Fields("aqty1").Value < 0 Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("aqty1").Value * (-1)), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("aqty1").Value * (-1)), 2)
                        i = i + 1
                    Else
                        ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("aqty1").Value), 2)
                        i = i + 1
                    End If

                    If IsDBNull(Refrs.Fields("tlaqty1").Value) Then
                        talt = 0
                    Else
                        talt = Refrs.Fields("tlaqty1").Value
                    End If

                    ' The field is negated in place, as mqty1 is, before the balance step. The
                    ' Amount formula below reverses the sign again.
                    Refrs.Fields("aqty1").Value = Refrs.Fields("aqty1").Value * -1
                    If tralt = 0 Then
                        talter = talt + Refrs.Fields("aqty1").Value
                        tralt = 1
                    Else
                        totalaltqtyr = talter + Refrs.Fields("aqty1").Value
                        talter = totalaltqtyr
                    End If
                    If talter < 0 Then
                        ReferRecord(i) = ToStringIndianNumberFormat(talter * (-1), 2)
                        i = i + 1
                    Else
                        ReferRecord(i) = ToStringIndianNumberFormat(talter, 2)
                        i = i + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("tlamt").Value / Refrs.Fields("tlaqty1").Value), 2)
                        i = i + 1
                        ReferRecord(i) = ToStringIndianNumberFormat(((Refrs.Fields("tlamt").Value / Refrs.Fields("tlaqty1").Value) * (Refrs.Fields("aqty1").Value * (-1))), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl((Refrs.Fields("tlamt").Value / Refrs.Fields("tlaqty1").Value) * (Refrs.Fields("aqty1").Value * (-1))), 2)
                        i = i + 1
                    End If

                    'Sub
                    ReferRecord(i) = Refrs.Fields("sunit").Value
                    i = i + 1

                    ' Sub group: totalsubqtyr is the seed, trsub the first-row flag and tsub the
                    ' running balance.
                    ReferRecord(i) = ""
                    i = i + 1
                    If Refrs.Fields("sqty1").Value < 0 Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("sqty1").Value * (-1)), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("sqty1").Value * (-1)), 2)
                        i = i + 1
                    Else
                        ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("sqty1").Value), 2)
                        i = i + 1
                    End If

                    If IsDBNull(Refrs.Fields("tlsqty1").Value) Then
                        totalsubqtyr = 0
                    Else
                        totalsubqtyr = Refrs.Fields("tlsqty1").Value
                    End If

                    Refrs.Fields("sqty1").Value = Refrs.Fields("sqty1").Value * -1
                    If trsub = 0 Then
                        tsub = totalsubqtyr + Refrs.Fields("sqty1").Value
                        trsub = 1
                    Else
                        totalsubqty = tsub + Refrs.Fields("sqty1").Value
                        tsub = totalsubqty
                    End If
                    If tsub < 0 Then
                        ReferRecord(i) = ToStringIndianNumberFormat(tsub * (-1), 2)
                        i = i + 1
                    Else
                        ReferRecord(i) = ToStringIndianNumberFormat(tsub, 2)
                        i = i + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("tlamt").Value / Refrs.Fields("tlsqty1").Value), 2)
                        i = i + 1
                        ReferRecord(i) = ToStringIndianNumberFormat(((Refrs.Fields("tlamt").Value / Refrs.Fields("tlsqty1").Value) * (Refrs.Fields("sqty1").Value * (-1))), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl((Refrs.Fields("tlamt").Value / Refrs.Fields("tlsqty1").Value) * (Refrs.Fields("sqty1").Value * (-1))), 2)
                        i = i + 1
                    End If

                Else
                    ReferRecord(i) = Refrs.Fields("unit").Value
                    i = i + 1

                    ReferRecord(i) = ""
                    i = i + 1
                    ' Single-unit adjustment row: the same Adj., Pending and Amount steps on qty1.
                    ' It uses the main balance variables totalqty and trmain whichever unit is
                    ' selected.
                    If Refrs.Fields("qty1").Value < 0 Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("qty1").Value * (-1)), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("qty1").Value * (-1)), 2)
                        i = i + 1

                    Else
                        ReferRecord(i) = ToStringIndianNumberFormat(Refrs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl(Refrs.Fields("qty1").Value), 2)
                        i = i + 1
                    End If

                    If IsDBNull(Refrs.Fields("tlqty1").Value) Then
                        totalqtyr = 0
                    Else
                        totalqtyr = Refrs.Fields("tlqty1").Value
                    End If

                    Refrs.Fields("qty1").Value = Refrs.Fields("qty1").Value * -1
                    If trmain = 0 Then
                        totalqty = totalqtyr + Refrs.Fields("qty1").Value
                        trmain = 1
                    Else
                        ' In this branch tralt holds the intermediate sum. In the single-unit
                        ' layout the alternate flag is not read anywhere else, so this does not
                        ' disturb another balance.
                        tralt = totalqty + Refrs.Fields("qty1").Value
                        totalqty = tralt
                    End If
                    If totalqty < 0 Then
                        ReferRecord(i) = ToStringIndianNumberFormat(totalqty * (-1), 2)
                        i = i + 1
                    Else
                        ReferRecord(i) = ToStringIndianNumberFormat(totalqty, 2)
                        i = i + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        ReferRecord(i) = ToStringIndianNumberFormat((Refrs.Fields("tlamt").Value / Refrs.Fields("tlqty1").Value), 2)
                        i = i + 1
                        ReferRecord(i) = ToStringIndianNumberFormat(((Refrs.Fields("tlamt").Value / Refrs.Fields("tlqty1").Value) * (Refrs.Fields("qty1").Value * (-1))), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = ToStringIndianNumberFormat(CDbl(Throw_Total_Footer(i)) + CDbl((Refrs.Fields("tlamt").Value / Refrs.Fields("tlqty1").Value) * (Refrs.Fields("qty1").Value * (-1))), 2)
                        i = i + 1
                    End If
                End If

                ' Adjustment rows get the same vchcode;series;vchtype; Tag as quotation rows.
                mainname = New ListViewItem(ReferRecord)
                mainname.Tag = Refrs.Fields("vchcode").Value & ";" & Refrs.Fields("series").Value & ";" & Refrs.Fields("vchtype").Value & ";"
                MastList.Items.Add(mainname)
            End If
            ' MoveNext has to remain the last step of every pass; without it the loop would
            ' process the same row again and again.
            Refrs.MoveNext()
        End While
        ' Details view, grid lines and full-row selection are set after filling, so the list shows
        ' in report form even when no rows came back.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' On normal completion the same AppGlobals flags as in the early exit are set and the
        ' progress bar is hidden. reportAbort is left true after the report finishes.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
