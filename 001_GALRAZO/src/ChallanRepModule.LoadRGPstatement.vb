' Builds the RGP Statement grid from vchitemref rows of vchtype 11 and rectype 6 whose voucher in
' tran1 has matissrectype 12. Each row is one item line with ordered, adjusted and pending
' quantities and, optionally, price and amount. ReportFilters(9) chooses between two layouts: with
' Y, inventory parameter columns are added and every figure is also matched on para1 to para12;
' otherwise parameters are ignored. In both, one SQL statement does the sums, and the loop writes
' cells through a moving index Ctr kept in step with the columns and the Throw_Total_Footer slots.
' Every exit passes through outofloop.
Imports ADODB

Partial Public Class ChallanRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 account mode, 1 group name, 2 account name, 3 series
    ''' name, 4 and 5 the from and to dates, 6 the master1 column used for party and item names, 7 Y
    ''' for a Material Centre column, 8 Y for Price and Amount columns, 9 Y for the parameter
    ''' layout.
    ''' </summary>
    Public Sub LoadRGPstatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose funcDateNew or a fixed
        ' dd-MM-yyyy layout for every date shown, in the header and in each row.
        Const CompanyDateTypeNew As String = CompanyDateTypeAD
        'Report Load Status Check
        If RefreshReport.Checked = True And ReportReload = True Then
            ' With the refresh box ticked and a reload pending, no query runs: the flags are
            ' raised and control jumps straight to the cleanup at outofloop, where both recordsets
            ' are still Nothing.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages be processed before the jump, so the hidden progress
            ' bar is redrawn at once.
            Application.DoEvents()
            GoTo outofloop
        End If
        Dim I As Object, K As Long, Qry As String, rsTrn As ADODB.Recordset, Ctr As Integer, LL As Long
        Dim TmpStr() As String, Lst As ListViewItem, TmpStr1 As String, rsTrn1 As ADODB.Recordset
        ' Set on a full run so the next call made with the refresh box ticked takes the short path
        ' above.
        ReportReload = True
        LableHading.Text = "RGP Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The header and footer labels and the running totals array are passed to
        ' funcAccFooterTextReset before any column or row is built.
        Call funcAccFooterTextReset(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' K holds the vchcode of the previous row; starting at -1 makes the first row open a
        ' voucher group for any vchcode other than -1.
        K = -1
        ' Parameter layout: the extra column captions come from the P1 to P12 names stored in
        ' parameterconfig, and every quantity and amount subquery also matches para1 to para12 of
        ' the row.
        If ReportFilters(9) = "Y" Then
            ' The Do Until below runs the whole column setup and statement query once for each row
            ' this returns; with no row, the list ends with no columns and no rows.
            Qry = "select numberofparameter,p1,p2,p3,p4,p5,P6,P7,P8,P9,P10,P11,P12 from parameterconfig where itemgrpcode=-1"
            rsTrn = New ADODB.Recordset
            rsTrn = RsSqlQueryReturn.RunSqlQueryReturn(Qry, 1)
            Do Until rsTrn.EOF
                ' The first four columns sit at indexes 0 to 3 and match TmpStr(0) to TmpStr(3) in
                ' the row loop.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)

                ' When added, Material Centre sits at index 4 and pushes every later column, cell
                ' and total slot one place right. E.g. with it and three parameters: P1 5, P2 6,
                ' P3 7, Ordered Qty 8, Adj. Qty 9, Pending Qty 10, Unit 11, Price 12, Amount 13.
                ' The row loop writes its cell under the same test, so the two stay aligned.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                End If

                ' The number of parameter columns comes from
                ' udtCompany.udtInvParameterDet.NumberofParameter, not from the numberofparameter
                ' field just read. Each caption is the P number with the stored name in brackets,
                ' e.g. a count of 3 adds P1, P2 and P3. A count outside 1 to 12 adds no parameter
                ' column, and the row loop then writes no parameter cell either.
                If udtCompany.udtInvParameterDet.NumberofParameter = 1 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 2 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 3 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 4 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)

                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 5 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsTrn.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)

                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 6 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsTrn.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsTrn.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)

                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 7 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsTrn.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsTrn.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsTrn.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)

                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 8 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsTrn.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsTrn.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsTrn.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsTrn.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 9 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsTrn.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsTrn.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsTrn.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsTrn.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & rsTrn.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 10 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsTrn.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsTrn.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsTrn.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsTrn.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & rsTrn.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & rsTrn.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 11 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsTrn.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsTrn.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsTrn.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsTrn.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & rsTrn.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & rsTrn.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P11(" & rsTrn.Fields("p11").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 12 Then
                    MastList.Columns.Add("P1(" & rsTrn.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsTrn.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsTrn.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsTrn.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsTrn.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & rsTrn.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & rsTrn.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & rsTrn.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & rsTrn.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & rsTrn.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P11(" & rsTrn.Fields("p11").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P12(" & rsTrn.Fields("p12").Value & ")", 100, HorizontalAlignment.Left)
                End If

                ' Ordered, adjusted and pending quantities and the unit always follow the
                ' parameter columns in this order; the row loop writes opqty, qty1, clqty and the
                ' unit name into them.
                MastList.Columns.Add("Ordered Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                ' Price and Amount are added only when ReportFilters(8) is Y, and every cell and
                ' total written for them in the loop sits under the same test.
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                ' LL is spliced into the query as the matissrectype the voucher's tran1 row must
                ' carry.
                LL = 12
                Call SizeList(MastList)
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' Both layouts size the list with SizeList and then pass it to ItemColWidth under
                ' the same key, RGPstatement.
                Call ItemColWidth("RGPstatement", MastList)
                ' TmpStr's upper bound is the column count, giving one slot more than there are
                ' columns; e.g. 14 columns give slots 0 to 14. The array is reused for every row,
                ' and the loop blanks only slots 0 to Count - 1.
                ReDim TmpStr(MastList.Columns.Count)
                ' Drawing is suspended while rows are added; the matching EndUpdate is at
                ' outofloop so it also runs after an abort.
                MastList.BeginUpdate()

                Ctr = 0
                ' The inner select groups vchitemref by item, reference, voucher, material centre,
                ' party and all twelve parameters, so each output row is one item line of one
                ' voucher. The outer select * only sorts that grouped result. Party and item names
                ' are read from master1 through the column in ReportFilters(6), the material
                ' centre from mastertype 11, and series from the voucher's tran1 row.
                TmpStr1 = "select * from(select dated,refcode,refno,duedate,vchtype,itemcode,bincode,mccode,partycode,vchno,vchcode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,"
                TmpStr1 = TmpStr1 & "(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                TmpStr1 = TmpStr1 & "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                TmpStr1 = TmpStr1 & "(select matissrectype from tran1 as t where t.vchcode=vchitemref.vchcode) as matisstype,"
                TmpStr1 = TmpStr1 & "(select type from tran1 as t where t.vchcode=vchitemref.vchcode) as temtype,"
                ' opqty, shown as Ordered Qty., sums Mainqty over rectype 6 rows of vchtype 11 and
                ' method 1 with the same item, reference and parameter values, inside the report
                ' dates. None of these subqueries matches vchcode, so a row's figures gather every
                ' voucher in the period that shares its reference.
                TmpStr1 = TmpStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12)as opqty,"
                ' qty1, shown as Adj. Qty., sums Mainqty over method 2 rows of any nonzero vchtype
                ' for the same item, reference and parameters in the period.
                TmpStr1 = TmpStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as qty1,"
                ' clqty, shown as Pending Qty., has no method or vchtype condition, so it adds
                ' every rectype 6 row of the same item, reference and parameters in the period.
                ' With only a method 1 row of 10 and a method 2 row of -4, opqty is 10, qty1 is -4
                ' and clqty is 6.
                TmpStr1 = TmpStr1 & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(6) and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as clqty,"
                ' The unit name is the name of the master1 row whose code is the item's v1.
                TmpStr1 = TmpStr1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                TmpStr1 = TmpStr1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode  and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as opamt "
                TmpStr1 = TmpStr1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as amt "
                ' clamt sums amount over method 1 rows for the same item, reference and
                ' parameters; it fills the Amount column and, divided by the pending quantity, the
                ' Price column.
                TmpStr1 = TmpStr1 & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.para6=vchitemref.para6 and ip.para7=vchitemref.para7 and ip.para8=vchitemref.para8 and ip.para9=vchitemref.para9 and ip.para10=vchitemref.para10 and ip.para11=vchitemref.para11 and ip.para12=vchitemref.para12) as clamt  "
                ' Only rectype 6, vchtype 11 lines dated inside the report period are listed, and
                ' both bounds are inclusive.
                TmpStr1 = TmpStr1 & "  from vchitemref where rectype in(6) and vchtype in(11) "
                TmpStr1 = TmpStr1 & "  and dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & ""
                ' LL, set to 12 above, is the only place the voucher's matissrectype is checked.
                TmpStr1 = TmpStr1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & LL & ")  "

                ' Party filters: GROUP keeps parties (mastertype 2) whose parentgrp is in the list
                ' from funcPassMastGroup, with -1 appended so the IN list is never empty. ALL,
                ' CATEGORY and any unknown mode add no party condition.
                If ReportFilters(0) = "ALL" Then
                    TmpStr1 = TmpStr1 & ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    TmpStr1 = TmpStr1 & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & funcPassMastGroup(CStr(ReportFilters(1)), False) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    ' ONE matches the account by name or alias; every apostrophe is doubled so the
                    ' name stays inside the quoted SQL literal.
                    TmpStr1 = TmpStr1 & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' SELECTED splices AppGlobals.TempSelectedAccount into the IN list as it
                    ' stands, so it has to hold a comma-separated list of party codes.
                    TmpStr1 = TmpStr1 & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
                End If

                If ReportFilters(3) = "--All Series--" Then
                    TmpStr1 = TmpStr1 & ""
                Else
                    ' A named series is turned into its code by MasterSeriesName2Code for
                    ' VchType.Challan; the placeholder text skips this condition.
                    TmpStr1 = TmpStr1 & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), VchType.Challan) & ")  "
                End If
                ' Sorting by date and then vchcode keeps all rows of one voucher next to each
                ' other. The K comparison in the loop relies on this to print date, number and
                ' party once per voucher.
                TmpStr1 = TmpStr1 & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12) as v order by dated,vchcode,vchno,refcode"

                ' The header shows the account mode and its value, then the series and the period.
                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "Account Name   : All"
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Account Name   : Selected"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
                End If
                Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
                If AppGlobals.Comp_CompanyDateType = CompanyDateTypeNew Then
                    Lbl_Header5.Text = "From : " & funcDateNew(ReportFilters(4)) & " To : " & funcDateNew(ReportFilters(5))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
                End If
                ' On a later pass of the parameterconfig loop the previous statement recordset is
                ' still open, so it is closed before the variable is reused.
                If rsTrn1 IsNot Nothing AndAlso rsTrn1.State <> ADODB.ObjectStateEnum.adStateClosed Then rsTrn1.Close()
                rsTrn1 = New ADODB.Recordset
                rsTrn1 = RsSqlQueryReturn.RunSqlQueryReturn(TmpStr1, 1)
                ' ProgressCounter is not declared in this method, so its value lives outside the
                ' call; it is reset to 1 before each row loop. The bar gets the row position as a
                ' percentage, e.g. row 50 of 200 gives 25.
                ProgressCounter = 1
                Do Until rsTrn1.EOF
                    ' An abort jumps straight to outofloop and skips the remaining rows, any
                    ' further parameterconfig rows and the funcNewLVColumnWidth call.
                    If AppGlobals.reportAbort Then GoTo outofloop
                    PrgressBar.Value = (ProgressCounter / rsTrn1.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1

                    ' All cells are blanked so a value left out for a null field does not carry
                    ' over from the previous row.
                    For I = 0 To MastList.Columns.Count - 1
                        TmpStr(I) = ""
                    Next
                    ' A vchcode that differs from the previous row starts a voucher: its row shows
                    ' date, voucher number and party. Later rows of the same voucher leave those
                    ' three cells empty and show only the item and its figures.
                    If K <> rsTrn1.Fields("vchcode").Value Then

                        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeNew Then
                            ' Row dates use the same company date format choice as the header.
                            TmpStr(0) = funcDateNew(rsTrn1.Fields("dated").Value)
                        Else
                            TmpStr(0) = Format(rsTrn1.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        Ctr = 1
                        TmpStr(Ctr) = Trim(rsTrn1.Fields("vchno").Value)
                        Ctr = Ctr + 1
                        TmpStr(Ctr) = rsTrn1.Fields("pname").Value
                        Ctr = Ctr + 1
                        TmpStr(Ctr) = rsTrn1.Fields("Iname").Value
                        Ctr = Ctr + 1
                        ' A null material centre becomes an empty cell, and Ctr advances either
                        ' way so later cells stay under their columns.
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(rsTrn1.Fields("mcname").Value) Then
                                TmpStr(Ctr) = ""
                                Ctr = Ctr + 1
                            Else
                                TmpStr(Ctr) = rsTrn1.Fields("mcname").Value
                                Ctr = Ctr + 1
                            End If
                        End If
                        ' Parameter cells use the same NumberofParameter as the header, so exactly
                        ' as many cells are written as parameter columns were added.
                        ' MasterParameterCode2Name turns each stored code into its name.
                        If udtCompany.udtInvParameterDet.NumberofParameter = 1 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 2 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 3 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 4 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 5 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 6 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 7 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 8 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 9 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para9").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 10 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para9").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para10").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 11 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para9").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para10").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para11").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 12 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para9").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para10").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para11").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para12").Value)
                            Ctr = Ctr + 1
                        End If

                        ' A null opqty leaves the cell blank and the total untouched, but Ctr
                        ' still moves on. On a voucher's first row the value is formatted with two
                        ' decimals by Format2Decimal; later rows use GetQtyDecimalFormat with the
                        ' company's QtyDecimal.
                        If Not IsDBNull(rsTrn1.Fields("opqty").Value) Then
                        TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("opqty").Value, 2)
                        ' An empty total slot is set to 0 first so CDbl can read it. Each addition
                        ' is rounded back to two decimals and stored as text in the slot that has
                        ' the column's index.
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                        Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("opqty").Value)), 2)
                        End If
                        Ctr = Ctr + 1
                        ' The adjusted quantity is always shown and totalled as a positive number:
                        ' 5 shows 5, -4 shows 4 and 0 shows 0. A null leaves the cell empty, and
                        ' Ctr still advances.
                        If Not (IsDBNull(rsTrn1.Fields("qty1").Value)) Then
                            If rsTrn1.Fields("qty1").Value > 0 Then
                                TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("qty1").Value, udtCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                                Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("qty1").Value)), 2)
                                Ctr = Ctr + 1
                            Else
                                TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("qty1").Value * -1, udtCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                                Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("qty1").Value * -1)), 2)
                                Ctr = Ctr + 1
                            End If
                        Else
                            TmpStr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        ' Pending quantity uses the same positive display: clqty 6 or -6 both show
                        ' 6 and add 6 to the total.
                        If rsTrn1.Fields("clqty").Value >= 0 Then
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("clqty").Value, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clqty").Value)), 2)
                            Ctr = Ctr + 1
                            ' The unit follows Pending Qty in both sign cases, so each branch
                            ' writes it before the optional price.
                            TmpStr(Ctr) = rsTrn1.Fields("unit").Value
                            Ctr = Ctr + 1
                            If ReportFilters(8) = "Y" Then
                                ' Price is clamt over the positive pending quantity, e.g. clamt
                                ' 300 with clqty 6 gives 50.00; the negative branch divides by
                                ' -clqty so -6 also gives 50.00. Price is not added to the totals.
                                TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value / rsTrn1.Fields("clqty").Value, 2)
                                Ctr = Ctr + 1
                            End If
                        Else
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("clqty").Value * -1, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clqty").Value * -1)), 2)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = rsTrn1.Fields("unit").Value
                            Ctr = Ctr + 1
                            If ReportFilters(8) = "Y" Then
                                TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value / (rsTrn1.Fields("clqty").Value * -1), 2)
                                Ctr = Ctr + 1
                            End If
                        End If

                        ' Amount is clamt with the currency's decimal places, while its running
                        ' total keeps two decimals.
                        If ReportFilters(8) = "Y" Then
                            TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value, udtCurrency.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clamt").Value)), 2)
                            Ctr = Ctr + 1
                        End If

                        Call AddListItem(MastList, TmpStr, rsTrn1.Fields("vchcode").Value, 1, 1, 1, 0)
                        Lst = New ListViewItem(TmpStr)
                        ' Tag carries vchcode, series code and vchtype separated by semicolons,
                        ' with a trailing semicolon.
                        Lst.Tag = rsTrn1.Fields("Vchcode").Value & ";" & rsTrn1.Fields("series").Value & ";" & rsTrn1.Fields("vchtype").Value & ";"
                        MastList.Items.Add(Lst)
                    Else
                        ' A later row of the same voucher: date, voucher number and party stay
                        ' empty, the other cells are filled as on the first row, and its figures
                        ' still go into the totals.
                        TmpStr(0) = ""
                        Ctr = 1
                        TmpStr(Ctr) = ""
                        Ctr = Ctr + 1
                        TmpStr(Ctr) = ""
                        Ctr = Ctr + 1
                        TmpStr(Ctr) = rsTrn1.Fields("Iname").Value
                        Ctr = Ctr + 1
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(rsTrn1.Fields("mcname").Value) Then
                                TmpStr(Ctr) = ""
                                Ctr = Ctr + 1
                            Else
                                TmpStr(Ctr) = rsTrn1.Fields("mcname").Value
                                Ctr = Ctr + 1
                            End If
                        End If
                        ' Parameter values are read again from this row, because each grouped line
                        ' can carry different parameters even within one voucher.
                        If udtCompany.udtInvParameterDet.NumberofParameter = 1 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 2 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 3 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 4 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 5 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 6 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 7 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 8 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 9 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para9").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 10 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para9").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para10").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 11 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para9").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para10").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para11").Value)
                            Ctr = Ctr + 1
                        ElseIf udtCompany.udtInvParameterDet.NumberofParameter = 12 Then
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para1").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para2").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para3").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para4").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para5").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para6").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para7").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para8").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para9").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para10").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para11").Value)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = MasterData.MasterParameterCode2Name(rsTrn1.Fields("para12").Value)
                            Ctr = Ctr + 1
                        End If

                        ' Later rows format the ordered quantity with QtyDecimal rather than the
                        ' two decimals used on the voucher's first row.
                        If Not IsDBNull(rsTrn1.Fields("opqty").Value) Then
                        TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("opqty").Value, udtCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                        Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("opqty").Value)), 2)
                        End If
                        Ctr = Ctr + 1
                        ' Adjusted quantity on later rows follows the same rule: positive shown as
                        ' is, zero or negative shown negated, null left empty.
                        If Not (IsDBNull(rsTrn1.Fields("qty1").Value)) Then
                            If rsTrn1.Fields("qty1").Value > 0 Then
                                TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("qty1").Value, udtCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                                Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("qty1").Value)), 2)
                                Ctr = Ctr + 1
                            Else
                                TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("qty1").Value * -1, udtCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                                Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("qty1").Value * -1)), 2)
                                Ctr = Ctr + 1
                            End If
                        Else
                            TmpStr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        ' Pending quantity, unit and price on later rows follow the same sign
                        ' handling as the first row.
                        If rsTrn1.Fields("clqty").Value >= 0 Then
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("clqty").Value, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clqty").Value)), 2)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = rsTrn1.Fields("unit").Value
                            Ctr = Ctr + 1
                            If ReportFilters(8) = "Y" Then
                                TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value / rsTrn1.Fields("clqty").Value, 2)
                                Ctr = Ctr + 1
                            End If
                        Else
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("clqty").Value * -1, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clqty").Value * -1)), 2)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = rsTrn1.Fields("unit").Value
                            Ctr = Ctr + 1
                            If ReportFilters(8) = "Y" Then
                                TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value / (rsTrn1.Fields("clqty").Value * -1), 2)
                                Ctr = Ctr + 1
                            End If
                        End If
                        ' Amount on later rows also adds into the same Amount total slot.
                        If ReportFilters(8) = "Y" Then
                            TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value, udtCurrency.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clamt").Value)), 2)
                            Ctr = Ctr + 1
                        End If
                        ' Every row of a voucher gets a Tag with the same vchcode, series and
                        ' vchtype.
                        Call AddListItem(MastList, TmpStr, rsTrn1.Fields("vchcode").Value, 1, 1, 1, 0)
                        Lst = New ListViewItem(TmpStr)
                        Lst.Tag = rsTrn1.Fields("Vchcode").Value & ";" & rsTrn1.Fields("series").Value & ";" & rsTrn1.Fields("vchtype").Value & ";"
                        MastList.Items.Add(Lst)
                    End If
                    ' K is updated after every row, so the comparison always looks at the row just
                    ' read.
                    K = rsTrn1.Fields("vchcode").Value
                    rsTrn1.MoveNext()
                Loop
                ' Moves to the next parameterconfig row; if there is one, the whole block runs
                ' again and appends its columns and rows to those already in the list.
                rsTrn.MoveNext()
            Loop
        Else
            ' Layout without parameters: the same columns minus P1 to P12, so with neither
            ' optional column Date to Unit take indexes 0 to 7.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)

            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If

            ' With Material Centre at 4, the quantities move to 5, 6 and 7 and the unit to 8; with
            ' Price and Amount on they follow at 9 and 10.
            MastList.Columns.Add("Ordered Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            LL = 12
            Call SizeList(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call ItemColWidth("RGPstatement", MastList)
            ' Same one-slot-larger row array as the parameter layout.
            ReDim TmpStr(MastList.Columns.Count)

            Ctr = 0
            ' The same statement without parameters: the select, every subquery and the GROUP BY
            ' leave out para1 to para12, so figures for one item and reference combine across all
            ' parameter values.
            TmpStr1 = "select * from(select dated,refcode,refno,duedate,itemcode,vchtype,bincode,mccode,partycode,vchno,vchcode,"
            TmpStr1 = TmpStr1 & " (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            TmpStr1 = TmpStr1 & "   (select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.partycode) as pname,"
            TmpStr1 = TmpStr1 & "   (select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,"
            TmpStr1 = TmpStr1 & "   (select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,"
            TmpStr1 = TmpStr1 & "   (select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
            TmpStr1 = TmpStr1 & "   (select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
            TmpStr1 = TmpStr1 & "   (select matissrectype from tran1 as t where t.vchcode=vchitemref.vchcode) as matisstype,"
            TmpStr1 = TmpStr1 & "   (select type from tran1 as t where t.vchcode=vchitemref.vchcode) as temtype,"
            ' opqty, qty1 and clqty keep the method and vchtype rules of the parameter layout:
            ' method 1 with vchtype 11, method 2 with any nonzero vchtype, and all rows.
            TmpStr1 = TmpStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & ")as opqty,"
            TmpStr1 = TmpStr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & ") as qty1,"
            ' Because clqty has no method condition, a reference with method 1 rows of 10 and a
            ' method 2 row of -4 gives Pending Qty. 6.
            TmpStr1 = TmpStr1 & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in(6) and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & ") as clqty,"
            TmpStr1 = TmpStr1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            TmpStr1 = TmpStr1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode  and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & " ) as opamt "
            TmpStr1 = TmpStr1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & " ) as amt "
            ' clamt again sums method 1 amounts for the same item and reference.
            TmpStr1 = TmpStr1 & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in(6) and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & ") as clamt  "
            TmpStr1 = TmpStr1 & "  from vchitemref where rectype in(6) and vchtype in(11) "
            TmpStr1 = TmpStr1 & "  and dated>=" & funcCdate(CDate(ReportFilters(4)), 0, False) & " and dated<=" & funcCdate(CDate(ReportFilters(5)), 0, False) & ""
            ' The period and matissrectype conditions match those of the parameter layout.
            TmpStr1 = TmpStr1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & LL & ")  "


            ' The party and series filters are built exactly as in the parameter layout.
            If ReportFilters(0) = "ALL" Then
                TmpStr1 = TmpStr1 & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                TmpStr1 = TmpStr1 & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & funcPassMastGroup(CStr(ReportFilters(1)), False) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                TmpStr1 = TmpStr1 & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
            ElseIf ReportFilters(0) = "SELECTED" Then
                TmpStr1 = TmpStr1 & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If

            If ReportFilters(3) = "--All Series--" Then
                TmpStr1 = TmpStr1 & ""
            Else
                TmpStr1 = TmpStr1 & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), VchType.Challan) & ")  "
            End If
            ' Grouping leaves out the parameters, while the sort order stays the same, so the K
            ' check works as in the other layout.
            TmpStr1 = TmpStr1 & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode) as v order by dated,vchcode,vchno,refcode"

            ' This layout passes the labels and totals to funcAccFooterTextReset a second time,
            ' after the query text is built and before the headers are written.
            Call funcAccFooterTextReset(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeNew Then
                Lbl_Header5.Text = "From : " & funcDateNew(ReportFilters(4)) & " To : " & funcDateNew(ReportFilters(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            ' The recordset is opened only once in this layout, so there is no earlier one to
            ' close first.
            rsTrn1 = New ADODB.Recordset
            rsTrn1 = RsSqlQueryReturn.RunSqlQueryReturn(TmpStr1, 1)
            ProgressCounter = 1
            Do Until rsTrn1.EOF
                If AppGlobals.reportAbort Then GoTo outofloop
                ' Progress is the row position over RecordCount, as in the parameter layout.
                PrgressBar.Value = (ProgressCounter / rsTrn1.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                For I = 0 To MastList.Columns.Count - 1
                    TmpStr(I) = ""
                Next
                ' A new vchcode starts a voucher row with date, number and party; a repeated one
                ' gives a continuation row.
                If K <> rsTrn1.Fields("vchcode").Value Then

                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeNew Then
                        TmpStr(0) = funcDateNew(rsTrn1.Fields("dated").Value)
                    Else
                        TmpStr(0) = Format(rsTrn1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Ctr = 1
                    TmpStr(Ctr) = Trim(rsTrn1.Fields("vchno").Value)
                    Ctr = Ctr + 1
                    TmpStr(Ctr) = rsTrn1.Fields("pname").Value
                    Ctr = Ctr + 1
                    TmpStr(Ctr) = rsTrn1.Fields("Iname").Value
                    Ctr = Ctr + 1
                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(rsTrn1.Fields("mcname").Value) Then
                            TmpStr(Ctr) = ""
                            Ctr = Ctr + 1
                        Else
                            TmpStr(Ctr) = rsTrn1.Fields("mcname").Value
                            Ctr = Ctr + 1
                        End If
                    End If
                    ' In this layout a voucher's first row also formats ordered quantity with
                    ' QtyDecimal.
                    If Not IsDBNull(rsTrn1.Fields("opqty").Value) Then
                        TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("opqty").Value, udtCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                        Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("opqty").Value)), 2)
                    End If
                    Ctr = Ctr + 1
                    If Not IsDBNull(rsTrn1.Fields("qty1").Value) Then
                        If rsTrn1.Fields("qty1").Value > 0 Then
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("qty1").Value, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("qty1").Value)), 2)
                            Ctr = Ctr + 1
                        Else
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("qty1").Value * -1, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("qty1").Value * -1)), 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        TmpStr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    ' This first-row block checks clqty for null. A value of zero or more shows
                    ' the quantity, the unit and, with Price on, clamt divided by it. A negative
                    ' value shows its positive form. A null leaves the pending cell empty and Ctr
                    ' still advances.
                    If Not IsDBNull(rsTrn1.Fields("clqty").Value) AndAlso rsTrn1.Fields("clqty").Value >= 0 Then
                        If rsTrn1.Fields("clqty").Value >= 0 Then
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("clqty").Value, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clqty").Value)), 2)
                            Ctr = Ctr + 1
                            TmpStr(Ctr) = rsTrn1.Fields("unit").Value
                            Ctr = Ctr + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value / rsTrn1.Fields("clqty").Value, 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        If Not (IsDBNull(rsTrn1.Fields("clqty").Value)) Then
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("clqty").Value * -1, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clqty").Value * -1)), 2)
                            Ctr = Ctr + 1
                        Else
                            Ctr = Ctr + 1
                        End If
                        ' In the negative or null branch the unit cell is filled, and Ctr
                        ' advanced, only when the unit name is not null.
                        If Not (IsDBNull(rsTrn1.Fields("unit").Value)) Then
                            TmpStr(Ctr) = rsTrn1.Fields("unit").Value
                            Ctr = Ctr + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            ' With Price on, a null clqty leaves the price cell empty, and Ctr
                            ' still moves on to the Amount column.
                            If Not IsDBNull(rsTrn1.Fields("clqty").Value) Then TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value / (rsTrn1.Fields("clqty").Value * -1), 2)
                            Ctr = Ctr + 1
                        End If
                    End If

                    ' Amount is clamt with currency decimals, and its total keeps two decimals.
                    If ReportFilters(8) = "Y" Then
                        TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value, udtCurrency.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                        Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clamt").Value)), 2)
                        Ctr = Ctr + 1
                    End If
                    ' Tag again carries vchcode, series code and vchtype, each followed by a
                    ' semicolon.
                    Call AddListItem(MastList, TmpStr, rsTrn1.Fields("vchcode").Value, 1, 1, 1, 0)
                    Lst = New ListViewItem(TmpStr)
                    Lst.Tag = rsTrn1.Fields("Vchcode").Value & ";" & rsTrn1.Fields("series").Value & ";" & rsTrn1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lst)
                Else
                    ' Later rows of a voucher in this layout: the three voucher cells stay blank,
                    ' and the figures and totals are filled as on the first row.
                    TmpStr(0) = ""
                    Ctr = 1
                    TmpStr(Ctr) = ""
                    Ctr = Ctr + 1
                    TmpStr(Ctr) = ""
                    Ctr = Ctr + 1
                    TmpStr(Ctr) = rsTrn1.Fields("Iname").Value
                    Ctr = Ctr + 1
                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(rsTrn1.Fields("mcname").Value) Then
                            TmpStr(Ctr) = ""
                            Ctr = Ctr + 1
                        Else
                            TmpStr(Ctr) = rsTrn1.Fields("mcname").Value
                            Ctr = Ctr + 1
                        End If
                    End If
                    ' A null opqty leaves the cell blank, and Ctr still moves on so Adj. Qty.
                    ' stays in its column.
                    If Not IsDBNull(rsTrn1.Fields("opqty").Value) Then
                    TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("opqty").Value, udtCompany.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                    Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("opqty").Value)), 2)
                    End If
                    Ctr = Ctr + 1
                    If Not (IsDBNull(rsTrn1.Fields("qty1").Value)) Then
                        If rsTrn1.Fields("qty1").Value > 0 Then
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("qty1").Value, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("qty1").Value)), 2)
                            Ctr = Ctr + 1
                        Else
                            TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("qty1").Value * -1, udtCompany.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                            Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("qty1").Value * -1)), 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        TmpStr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    ' Zero or positive pending quantities are shown as is; negative ones are
                    ' negated, and the unit and price follow as above.
                    If rsTrn1.Fields("clqty").Value >= 0 Then
                        TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("clqty").Value, udtCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                        Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clqty").Value)), 2)
                        Ctr = Ctr + 1
                        TmpStr(Ctr) = rsTrn1.Fields("unit").Value
                        Ctr = Ctr + 1
                        If ReportFilters(8) = "Y" Then
                            TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value / rsTrn1.Fields("clqty").Value, 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        TmpStr(Ctr) = GetQtyDecimalFormat(rsTrn1.Fields("clqty").Value * -1, udtCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                        Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clqty").Value * -1)), 2)
                        Ctr = Ctr + 1
                        TmpStr(Ctr) = rsTrn1.Fields("unit").Value
                        Ctr = Ctr + 1
                        If ReportFilters(8) = "Y" Then
                            TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value / (rsTrn1.Fields("clqty").Value * -1), 2)
                            Ctr = Ctr + 1
                        End If
                    End If
                    If ReportFilters(8) = "Y" Then
                        TmpStr(Ctr) = Format2Decimal(rsTrn1.Fields("clamt").Value, udtCurrency.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then Throw_Total_Footer(Ctr) = 0
                        Throw_Total_Footer(Ctr) = Format2Decimal((CDbl(Throw_Total_Footer(Ctr)) + CDbl(rsTrn1.Fields("clamt").Value)), 2)
                        Ctr = Ctr + 1
                    End If
                    ' The continuation row carries the same Tag as the voucher's first row.
                    Call AddListItem(MastList, TmpStr, rsTrn1.Fields("vchcode").Value, 1, 1, 1, 0)
                    Lst = New ListViewItem(TmpStr)
                    Lst.Tag = rsTrn1.Fields("Vchcode").Value & ";" & rsTrn1.Fields("series").Value & ";" & rsTrn1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lst)
                End If
                ' K takes this row's vchcode, so the next row is compared with it.
                K = rsTrn1.Fields("vchcode").Value
                rsTrn1.MoveNext()
            Loop
        End If
        ' Reached only when every row was read; the skip and abort paths jump past it to
        ' outofloop. Since Throw_Total_Footer is passed ByRef, the array returned by
        ' funcNewLVColumnWidth replaces the caller's array.
        Throw_Total_Footer = funcNewLVColumnWidth(MastList, Throw_Total_Footer)

' Single exit point for the normal end, an abort from either row loop and the skip path at the
' start.
outofloop:
        ' Each recordset is closed only if it was created and is still open, which covers the skip
        ' path where neither exists.
        If rsTrn1 IsNot Nothing AndAlso rsTrn1.State <> ADODB.ObjectStateEnum.adStateClosed Then rsTrn1.Close()
        If rsTrn IsNot Nothing AndAlso rsTrn.State <> ADODB.ObjectStateEnum.adStateClosed Then rsTrn.Close()
        ' Ends the list update begun in the parameter layout before rows were added.
        MastList.EndUpdate()
        ' Both flags are left True on every exit, so reportAbort has to be set back to False
        ' before the next run, or the row loop stops before its first row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
