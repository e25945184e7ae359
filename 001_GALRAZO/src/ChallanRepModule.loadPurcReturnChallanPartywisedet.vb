Partial Public Class ChallanRepModule


    Public Sub loadPurcReturnChallanPartywisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
                                                 , ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                                 , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' ad holds CompanyDateTypeAD, so the later comparisons with Comp_CompanyDateType choose
        ' between AD2BS conversion and a plain dd-MM-yyyy format for every date in the header and
        ' the rows.
        Const ad As String = CompanyDateTypeAD
        Dim RecCount As Long
        Dim Col1() As String
        Dim Coln As ListViewItem
        Dim I As Integer
        Dim Rs As ADODB.Recordset
        Dim WhereStr As String
        Dim Amt As Long
        Dim TLAmt As Double
        Dim QT As Double
        Dim GrandT As Double
        Dim Grand As Double
        Dim TLmQty As Double
        Dim TLaQty As Double
        Dim TLsQty As Double
        Dim MT As Double
        Dim At As Double
        Dim St As Double
        Dim MGrandT As Double
        Dim MGrand As Double
        Dim AGrandT As Double
        Dim AGrand As Double
        Dim SGrand As Double
        Dim SGrandT As Double
        Dim vchcode As Long : Dim maccode As Long
        ' Refresh guard: when the RefreshReport box is checked and an earlier call has already set
        ' ReportReload, the method jumps to ReportDone. The list keeps its existing rows and
        ' columns and only the progress bar is hidden. ReportReload is ByRef, so the caller sees
        ' the True set just below and the next checked call is skipped.
        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents() : GoTo ReportDone
        End If
        ReportReload = True
        LableHading.Text = "Pending Purchase Challan (Party Wise) Details"
        ' Both items and columns are cleared because the column set depends on the unit and price
        ' filters and can differ from the previous run.
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        Call Send2Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call Send2Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The six leading columns are shared by both row kinds; the loop fills indices 0 to 5 in
        ' this same order before the unit-specific cells.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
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
            ' This branch covers "Main", "Alternate" and "Sub". The query below adds quantity and
            ' unit columns only for those three values and for "ALL", so the loop's reads of qty1
            ' and unit rely on one of them being passed.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If
        Call FillColHD("PurcReturnChallanPartywisedet", MastList)

        ' ReportFilters(3) and ReportFilters(4) are the start and end of the range; they feed this
        ' header and, through GetSqlDate1, the inclusive date bounds in both halves of the query.
        If Comp_CompanyDateType = ad Then
            Lbl_Header2.Text = "From : " & AD2BS(ReportFilters(3)) & " To : " & AD2BS(ReportFilters(4))
        Else
            Lbl_Header2.Text = "From : " & Format$(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format$(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The bin, party and MC names are shown as given; for the query filters the same names are
        ' turned into codes with MasterName2Code.
        Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
        Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
        ' Col1 has 41 slots (0 to 40), more than the 24 cells the widest layout fills; the same
        ' array is reused for every row and blanked at the top of the loop.
        ReDim Col1(40)
        Amt = -1

        ' First half of the UNION ALL: the plain columns shared by both halves, plus correlated
        ' subqueries for the voucher's series from tran1 and the item and party names from
        ' master1.
        WhereStr = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        WhereStr = WhereStr & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        ' In this half each quantity subquery sums all method=1 rows with vchtype 4 for the same
        ' item, MC, bin, refcode and rectype, not only the current voucher. The tl and p columns
        ' are literal 0 placeholders so both halves of the union have the same number and order of
        ' columns.
        If ReportFilters(6) = "ALL" Then
            WhereStr = WhereStr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' A unit name is the name of the master1 row whose code is stored in field v1, v4 or
            ' v8 of the item's own master1 row with mastertype 6. The aliases munit, aunit and
            ' sunit are read by the ALL branch of the loop.
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            WhereStr = WhereStr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            WhereStr = WhereStr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            WhereStr = WhereStr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            WhereStr = WhereStr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            WhereStr = WhereStr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt is the summed amount of the same method=1 rows; tlamt is 0 in this half and carries
        ' data only in the method=2 half.
        WhereStr = WhereStr & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as amt,0 as tlamt"
        ' When ReportFilters(5) is "Due" the range is applied to duedate; any other value applies
        ' it to dated.
        If ReportFilters(5) = "Due" Then
            WhereStr = WhereStr & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(4)  "
            WhereStr = WhereStr & " and duedate>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
        Else
            WhereStr = WhereStr & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(4)  "
            WhereStr = WhereStr & " and dated>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
        End If

        ' Each of these filters is an equality on a code looked up by name, so only one item, one
        ' MC, one bin and, on the next line, one party are reported.
        WhereStr = WhereStr & " and itemcode = " & masterFromService.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & " "
        WhereStr = WhereStr & " and partycode = " & masterFromService.MasterName2Code(ReportFilters(0), 2, 0) & ""

        ' Apostrophes in the reference number are doubled so the value stays inside its SQL string
        ' literal; refcode and rectype are inserted as they are.
        WhereStr = WhereStr & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""

        ' Grouping by every plain column merges vchitemref lines of one voucher that share all
        ' these values into a single result row; the subqueries are evaluated per group, so their
        ' sums are not multiplied.
        WhereStr = WhereStr & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"

        ' UNION ALL keeps rows from both halves even when they are identical. Columns are matched
        ' by position, so the first half's aliases are the names the loop reads.
        WhereStr = WhereStr & " union all "

        ' Second half: the method=2 rows for the same filters, with the same leading columns as
        ' the first half.
        WhereStr = WhereStr & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        WhereStr = WhereStr & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "ALL" Then
            ' For each method=2 voucher three figures are fetched per unit (prefixed m, a and s in
            ' ALL mode). qty1 is this voucher's method=2 quantity negated, tlqty1 is the total
            ' method=1 quantity for the refcode, and pqty1 is the voucher's sum over every method.
            ' Unlike the first half, these subqueries require only vchtype<>0, not vchtype 4.
            WhereStr = WhereStr & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as mqty1,"
            WhereStr = WhereStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlmqty1,"
            WhereStr = WhereStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pmqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            WhereStr = WhereStr & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as aqty1,"
            WhereStr = WhereStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlaqty1,"
            WhereStr = WhereStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as paqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            WhereStr = WhereStr & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as sqty1,"
            WhereStr = WhereStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlsqty1,"
            WhereStr = WhereStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as psqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            WhereStr = WhereStr & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
            WhereStr = WhereStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
            WhereStr = WhereStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            WhereStr = WhereStr & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
            WhereStr = WhereStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
            WhereStr = WhereStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            WhereStr = WhereStr & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
            WhereStr = WhereStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
            WhereStr = WhereStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            WhereStr = WhereStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        End If
        ' The amount follows the same pattern: amt is this voucher's method=2 amount negated, and
        ' tlamt is the total method=1 amount, which the loop divides by the total quantity to get
        ' a unit price.
        WhereStr = WhereStr & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2  and ip.vchcode=vchitemref.vchcode) as amt,"
        WhereStr = WhereStr & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlamt"
        ' Unlike the first half, the outer rows here are not limited to vchtype 4, so method=2
        ' rows of any voucher type in the date range are included.
        If ReportFilters(5) = "Due" Then
            WhereStr = WhereStr & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "  "
            WhereStr = WhereStr & " and duedate>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
        Else
            WhereStr = WhereStr & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & ""
            WhereStr = WhereStr & " and dated>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
        End If

        WhereStr = WhereStr & " and itemcode = " & masterFromService.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & masterFromService.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & masterFromService.MasterName2Code(ReportFilters(11), 130, 0) & " "
        WhereStr = WhereStr & " and partycode = " & masterFromService.MasterName2Code(ReportFilters(0), 2, 0) & ""

        WhereStr = WhereStr & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""

        ' Rows are ordered by dated, refno and then method, so the running pending balance below
        ' is carried forward in date order, with a method=1 line placed before method=2 lines of
        ' the same date and reference.
        WhereStr = WhereStr & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"
        ' Each unit mode has its own set of values: a flag (QT, MT, At, St), a running pending
        ' balance (GrandT, MGrandT, AGrandT, SGrandT), a scratch sum and a method=1 total read
        ' from the row. The flags start at 0 so the first method=2 row seeds its balance.
        GrandT = 0 : QT = 0 : Grand = 0 : TLAmt = 0
        MGrandT = 0 : MT = 0 : MGrand = 0 : TLmQty = 0
        AGrandT = 0 : At = 0 : AGrand = 0 : TLaQty = 0
        SGrandT = 0 : St = 0 : SGrand = 0 : TLsQty = 0
        Rs = New ADODB.Recordset
        ' QueryExecutor.RunSqlQueryReturn runs the assembled query, and the Recordset it returns
        ' replaces the one created on the line above.
        Rs = QueryExecutor.RunSqlQueryReturn(WhereStr, 1)
        RecCount = 1
        ' Each row becomes one ListView item. A method=1 row is an ordered line; any other method
        ' value takes the adjustment branch.
        Do While Not Rs.EOF
            ' reportAbort is checked before each row so another handler can stop the fill. Because
            ' ReportDone sets it to True, it must be False again when this loop starts, or no row
            ' is added.
            If reportAbort Then GoTo ReportDone
            ' RecCount starts at 1, so with 4 rows the bar reads 25, 50, 75 and 100 as rows one to
            ' four are processed.
            PrgressBar.Value = CInt(RecCount / Rs.RecordCount * 100) : RecCount = RecCount + 1
            ' Indices 0 to 37 are blanked at the start of each row so no text from the previous
            ' row survives in a slot the current row does not write.
            Col1(0) = "" : Col1(1) = "" : Col1(2) = "" : Col1(3) = ""
            Col1(4) = "" : Col1(5) = "" : Col1(6) = "" : Col1(7) = ""
            Col1(8) = "" : Col1(9) = "" : Col1(10) = "" : Col1(11) = ""
            Col1(12) = "" : Col1(13) = "" : Col1(14) = "" : Col1(15) = ""
            Col1(16) = "" : Col1(17) = "" : Col1(18) = "" : Col1(19) = ""
            Col1(20) = "" : Col1(21) = "" : Col1(22) = "" : Col1(23) = ""
            Col1(24) = "" : Col1(25) = "" : Col1(26) = "" : Col1(27) = ""
            Col1(28) = "" : Col1(29) = "" : Col1(30) = "" : Col1(31) = ""
            Col1(32) = "" : Col1(33) = "" : Col1(34) = "" : Col1(35) = ""
            Col1(36) = "" : Col1(37) = ""
            I = 0
            ' Ordered line: the method=1 row shows its summed quantity in the Ord. Qty column and
            ' leaves Adj. Qty and Pending Qty blank.
            If (Rs.Fields("method").Value = 1) Then
                Col1(I) = Rs.Fields("refno").Value : I = I + 1
                ' The date and due date use the same calendar rule as the header: AD2BS when the
                ' company date type equals ad, otherwise dd-MM-yyyy.
                If Comp_CompanyDateType = ad Then
                    Col1(I) = AD2BS(Rs.Fields("dated").Value) : I = I + 1
                Else
                    Col1(I) = Format$(Rs.Fields("dated").Value, "dd-MM-yyyy") : I = I + 1
                End If
                If Comp_CompanyDateType = ad Then
                    Col1(I) = AD2BS(Rs.Fields("duedate").Value) : I = I + 1
                Else
                    Col1(I) = Format$(Rs.Fields("duedate").Value, "dd-MM-yyyy") : I = I + 1
                End If
                Col1(I) = Trim$(Rs.Fields("vchno").Value) : I = I + 1
                ' Vchtype2ShortName turns the numeric vchtype into the text shown in the Type
                ' column.
                Col1(I) = masterFromService.Vchtype2ShortName(Rs.Fields("vchtype").Value) : I = I + 1
                Col1(I) = Rs.Fields("Iname").Value : I = I + 1

                If ReportFilters(6) = "ALL" Then
                    Col1(I) = Rs.Fields("munit").Value : I = I + 1
                    Col1(I) = FormatDecimal(Rs.Fields("mqty1").Value, 2)
                    ' The footer entry at the same index as the cell is that column's running
                    ' total. A blank entry is first set to "0" so CDbl can read it, then the row's
                    ' value is added and the sum is passed through FormatDecimal with 2 places.
                    ' For example, a footer of 12.5 plus mqty1 3 becomes 15.5 before formatting.
                    If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                    Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("mqty1").Value), 2) : I = I + 1
                    Col1(I) = "" : I = I + 1
                    Col1(I) = "" : I = I + 1
                    If ReportFilters(7) = "Y" Then
                        ' Price is this row's amt divided by the group's quantity, so amt 1000
                        ' with mqty1 100 gives 10. The same amt is shown again after the alternate
                        ' and sub groups, each divided by its own quantity.
                        Col1(I) = FormatDecimal(Rs.Fields("amt").Value / Rs.Fields("mqty1").Value, 2) : I = I + 1
                        Col1(I) = FormatDecimal(Rs.Fields("amt").Value, 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("amt").Value), 2) : I = I + 1
                    End If
                    Col1(I) = Rs.Fields("aunit").Value : I = I + 1
                    Col1(I) = FormatDecimal(Rs.Fields("aqty1").Value, 2)
                    If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                    Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("aqty1").Value), 2) : I = I + 1
                    Col1(I) = "" : I = I + 1
                    Col1(I) = "" : I = I + 1
                    If ReportFilters(7) = "Y" Then
                        Col1(I) = FormatDecimal(Rs.Fields("amt").Value / Rs.Fields("aqty1").Value, 2) : I = I + 1
                        Col1(I) = FormatDecimal(Rs.Fields("amt").Value, 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("amt").Value), 2) : I = I + 1
                    End If
                    Col1(I) = Rs.Fields("sunit").Value : I = I + 1
                    Col1(I) = FormatDecimal(Rs.Fields("sqty1").Value, 2)
                    If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                    Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("sqty1").Value), 2) : I = I + 1
                    Col1(I) = "" : I = I + 1
                    Col1(I) = "" : I = I + 1
                    If ReportFilters(7) = "Y" Then
                        Col1(I) = FormatDecimal(Rs.Fields("amt").Value / Rs.Fields("sqty1").Value, 2) : I = I + 1
                        Col1(I) = FormatDecimal(Rs.Fields("amt").Value, 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("amt").Value), 2) : I = I + 1
                    End If
                Else
                    ' Single-unit mode reads the generic qty1 and unit aliases that the query
                    ' produced for "Main", "Alternate" or "Sub".
                    Col1(I) = Rs.Fields("unit").Value : I = I + 1
                    Col1(I) = FormatDecimal(Rs.Fields("qty1").Value, 2)
                    If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                    Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("qty1").Value), 2) : I = I + 1
                    Col1(I) = "" : I = I + 1
                    Col1(I) = "" : I = I + 1
                    If ReportFilters(7) = "Y" Then
                        Col1(I) = FormatDecimal(Rs.Fields("amt").Value / Rs.Fields("qty1").Value, 2) : I = I + 1
                        Col1(I) = FormatDecimal(Rs.Fields("amt").Value, 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("amt").Value), 2) : I = I + 1
                    End If
                End If


                ' New ListViewItem(Col1) uses element 0 as the item text and the remaining
                ' elements as its subitems.
                Coln = New ListViewItem(Col1)
                ' The Tag holds vchcode, series and vchtype joined by semicolons with a trailing
                ' one; for example, vchcode 1205, series 3 and vchtype 4 give "1205;3;4;".
                Coln.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("series").Value & ";" & Rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(Coln)
            Else
                ' Adjustment line: the same six leading cells, then for each unit group a blank
                ' Ord. Qty, the adjusted quantity, the running pending quantity and, with prices
                ' on, price and amount.
                Col1(I) = Rs.Fields("refno").Value : I = I + 1
                If Comp_CompanyDateType = ad Then
                    Col1(I) = AD2BS(Rs.Fields("dated").Value) : I = I + 1
                Else
                    Col1(I) = Format$(Rs.Fields("dated").Value, "dd-MM-yyyy") : I = I + 1
                End If
                If Comp_CompanyDateType = ad Then
                    Col1(I) = AD2BS(Rs.Fields("duedate").Value) : I = I + 1
                Else
                    Col1(I) = Format$(Rs.Fields("duedate").Value, "dd-MM-yyyy") : I = I + 1
                End If
                Col1(I) = Trim$(Rs.Fields("vchno").Value) : I = I + 1
                Col1(I) = masterFromService.Vchtype2ShortName(Rs.Fields("vchtype").Value) : I = I + 1
                Col1(I) = Rs.Fields("Iname").Value : I = I + 1
                If ReportFilters(6) = "ALL" Then
                    Col1(I) = Rs.Fields("munit").Value : I = I + 1
                    Col1(I) = "" : I = I + 1
                    ' The query has already negated the voucher's method=2 sum. A negative result
                    ' is flipped again so the Adj. Qty cell and its footer total show the size of
                    ' the adjustment; for example, -30 is shown and totalled as 30.
                    If Rs.Fields("mqty1").Value < 0 Then
                        Col1(I) = FormatDecimal(Rs.Fields("mqty1").Value * (-1), 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("mqty1").Value * (-1)), 2) : I = I + 1
                    Else
                        Col1(I) = FormatDecimal(Rs.Fields("mqty1").Value, 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("mqty1").Value), 2) : I = I + 1
                    End If
                    ' A NULL method=1 total (no matching method=1 rows) is treated as 0 so the
                    ' pending balance can still be seeded.
                    If IsDBNull(Rs.Fields("tlmqty1").Value) Then
                        TLmQty = 0
                    Else
                        TLmQty = Rs.Fields("tlmqty1").Value
                    End If
                    ' The mqty1 field itself is negated here, undoing the query's *-1. The balance
                    ' below and the amount on the price line both read this flipped value.
                    Rs.Fields("mqty1").Value = Rs.Fields("mqty1").Value * (-1)
                    ' Pending balance: the first method=2 row seeds it with the method=1 total
                    ' plus the flipped quantity, and later rows add their own flipped quantity.
                    ' With tlmqty1 100, a first row whose query mqty1 is 30 gives 100 + (-30) =
                    ' 70, and a next row with 20 gives 70 + (-20) = 50. MT is not reset inside the
                    ' loop, so the balance runs across every adjustment row of the result.
                    If MT = 0 Then
                        MGrandT = TLmQty + Rs.Fields("mqty1").Value
                        MT = 1
                    Else
                        MGrand = MGrandT + Rs.Fields("mqty1").Value
                        MGrandT = MGrand
                    End If
                    ' Like the adjusted quantity, the pending balance is shown without its sign,
                    ' but MGrandT keeps the sign for the next row. No footer total is kept for
                    ' this column.
                    If MGrandT < 0 Then
                        Col1(I) = FormatDecimal(MGrandT * (-1), 2) : I = I + 1
                    Else
                        Col1(I) = FormatDecimal(MGrandT, 2) : I = I + 1
                    End If
                    ' Price is the method=1 total amount over the method=1 total quantity. The
                    ' amount multiplies it by mqty1 * (-1), which after the flip is the query's
                    ' value again. With tlamt 1000, tlmqty1 100 and query mqty1 30, the price is
                    ' 10 and the amount 300, and 300 is added to the Amount footer.
                    If ReportFilters(7) = "Y" Then
                        Col1(I) = FormatDecimal(Rs.Fields("tlamt").Value / Rs.Fields("tlmqty1").Value, 2) : I = I + 1
                        Col1(I) = FormatDecimal(Rs.Fields("tlamt").Value / Rs.Fields("tlmqty1").Value * (Rs.Fields("mqty1").Value * (-1)), 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("tlamt").Value / Rs.Fields("tlmqty1").Value * (Rs.Fields("mqty1").Value * (-1))), 2) : I = I + 1
                    End If
                    ' The alternate group repeats the main steps with aqty1, tlaqty1, the At flag
                    ' and the AGrandT balance.
                    Col1(I) = Rs.Fields("aunit").Value : I = I + 1
                    Col1(I) = "" : I = I + 1
                    If Rs.Fields("aqty1").Value < 0 Then
                        Col1(I) = FormatDecimal(Rs.Fields("aqty1").Value * (-1), 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("aqty1").Value * (-1)), 2) : I = I + 1
                    Else
                        Col1(I) = FormatDecimal(Rs.Fields("aqty1").Value, 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("aqty1").Value), 2) : I = I + 1
                    End If
                    If IsDBNull(Rs.Fields("tlaqty1").Value) Then
                        TLaQty = 0
                    Else
                        TLaQty = Rs.Fields("tlaqty1").Value
                    End If
                    Rs.Fields("aqty1").Value = Rs.Fields("aqty1").Value * (-1)

                    If At = 0 Then
                        AGrandT = TLaQty + Rs.Fields("aqty1").Value
                        At = 1
                    Else
                        AGrand = AGrandT + Rs.Fields("aqty1").Value
                        AGrandT = AGrand
                    End If
                    If AGrandT < 0 Then
                        Col1(I) = FormatDecimal(AGrandT * (-1), 2) : I = I + 1
                    Else
                        Col1(I) = FormatDecimal(AGrandT, 2) : I = I + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        Col1(I) = FormatDecimal(Rs.Fields("tlamt").Value / Rs.Fields("tlaqty1").Value, 2) : I = I + 1
                        Col1(I) = FormatDecimal(Rs.Fields("tlamt").Value / Rs.Fields("tlaqty1").Value * (Rs.Fields("aqty1").Value * (-1)), 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("tlamt").Value / Rs.Fields("tlaqty1").Value * (Rs.Fields("aqty1").Value * (-1))), 2) : I = I + 1
                    End If
                    ' The sub group repeats them with sqty1, tlsqty1, the St flag and the SGrandT
                    ' balance.
                    Col1(I) = Rs.Fields("sunit").Value : I = I + 1
                    Col1(I) = "" : I = I + 1
                    If Rs.Fields("sqty1").Value < 0 Then
                        Col1(I) = FormatDecimal(Rs.Fields("sqty1").Value * (-1), 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("sqty1").Value * (-1)), 2) : I = I + 1
                    Else
                        Col1(I) = FormatDecimal(Rs.Fields("sqty1").Value, 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("sqty1").Value), 2) : I = I + 1
                    End If
                    If IsDBNull(Rs.Fields("tlsqty1").Value) Then
                        TLsQty = 0
                    Else
                        TLsQty = Rs.Fields("tlsqty1").Value
                    End If
                    Rs.Fields("sqty1").Value = Rs.Fields("sqty1").Value * (-1)
                    If St = 0 Then
                        SGrandT = TLsQty + Rs.Fields("sqty1").Value
                        St = 1
                    Else
                        SGrand = SGrandT + Rs.Fields("sqty1").Value
                        SGrandT = SGrand
                    End If
                    If SGrandT < 0 Then
                        Col1(I) = FormatDecimal(SGrandT * (-1), 2) : I = I + 1
                    Else
                        Col1(I) = FormatDecimal(SGrandT, 2) : I = I + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        Col1(I) = FormatDecimal(Rs.Fields("tlamt").Value / Rs.Fields("tlsqty1").Value, 2) : I = I + 1
                        Col1(I) = FormatDecimal(Rs.Fields("tlamt").Value / Rs.Fields("tlsqty1").Value * (Rs.Fields("sqty1").Value * (-1)), 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("tlamt").Value / Rs.Fields("tlsqty1").Value * (Rs.Fields("sqty1").Value * (-1))), 2) : I = I + 1
                    End If
                Else
                    ' Single-unit mode follows the same steps with qty1 and tlqty1. The method=1
                    ' total is held in TLAmt and the running balance in GrandT, seeded under the
                    ' QT flag.
                    Col1(I) = Rs.Fields("unit").Value : I = I + 1
                    Col1(I) = "" : I = I + 1
                    If Rs.Fields("qty1").Value < 0 Then
                        Col1(I) = FormatDecimal(Rs.Fields("qty1").Value * (-1), 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("qty1").Value * (-1)), 2) : I = I + 1
                    Else
                        Col1(I) = FormatDecimal(Rs.Fields("qty1").Value, 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("qty1").Value), 2) : I = I + 1
                    End If
                    If IsDBNull(Rs.Fields("tlqty1").Value) Then
                        TLAmt = 0
                    Else
                        TLAmt = Rs.Fields("tlqty1").Value
                    End If
                    Rs.Fields("qty1").Value = Rs.Fields("qty1").Value * (-1)
                    If QT = 0 Then
                        GrandT = TLAmt + Rs.Fields("qty1").Value
                        QT = 1
                    Else
                        Grand = GrandT + Rs.Fields("qty1").Value
                        GrandT = Grand
                    End If
                    If GrandT < 0 Then
                        Col1(I) = FormatDecimal(GrandT * (-1), 2) : I = I + 1
                    Else
                        Col1(I) = FormatDecimal(GrandT, 2) : I = I + 1
                    End If
                    ' Price and amount for the single unit use tlamt over tlqty1 and the query's
                    ' qty1, exactly as in the main group.
                    If ReportFilters(7) = "Y" Then
                        Col1(I) = FormatDecimal(Rs.Fields("tlamt").Value / Rs.Fields("tlqty1").Value, 2) : I = I + 1
                        Col1(I) = FormatDecimal(Rs.Fields("tlamt").Value / Rs.Fields("tlqty1").Value * (Rs.Fields("qty1").Value * (-1)), 2)
                        If Len(Trim$(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = CStr(0)
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(Rs.Fields("tlamt").Value / Rs.Fields("tlqty1").Value * (Rs.Fields("qty1").Value * (-1))), 2) : I = I + 1
                    End If
                End If


                ' The adjustment item is built and tagged the same way as an ordered item, so both
                ' kinds carry the same Tag format.
                Coln = New ListViewItem(Col1)
                Coln.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("series").Value & ";" & Rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(Coln)
            End If
            ' MoveNext advances to the next row; reaching EOF after the last row ends the loop.
            Rs.MoveNext()
        Loop
        ' Once every row is added, Total_Footer receives the list and the accumulated per-column
        ' totals, and its result replaces the ByRef footer array the caller passed in.
        Throw_Total_Footer = Total_Footer(MastList, Throw_Total_Footer)
' Reached after a full run, an abort inside the loop, or the refresh guard. It switches the list
' to Details view with grid lines and full-row selection so the columns and headers are visible on
' every path.
ReportDone:
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' Both shared flags are set True here, so a caller that wants the next run to add rows
        ' must clear reportAbort first.
        tmpentercnt = True : reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
