' Builds a pending finished-goods report for one party, item and job into a ListView. The data
' comes from a single union query over trackfinishgoods that returns open-order rows (method 1)
' and closing rows (method 2), ordered by date, job and method. The column layout is created first
' from the unit mode and price flag. The row loop then fills a reused string array cell by cell in
' exactly that order. Open rows show the ordered quantity and price per voucher, while closing
' rows show the adjusted quantity and a pending balance that starts from the open total on the
' first closing row and carries through every later one. Per-column totals build up in
' Throw_Total_Footer by column index, and a global abort flag checked on each row can end the loop
' early.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job id, 2 item name, 3 and 4 range start
    ''' and end as dates, 5 "Due" to filter on due date, 6 unit mode "All", "Main", "Alternate" or
    ''' "Sub", 7 "Y" to add price and amount columns, 8 a numeric record type. Throw_Total_Footer is
    ''' indexed by column position, so it needs a slot for every column built here.
    ''' </summary>
    Public Sub loadPendingfinishgoodsPartywisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim KeyMst As String
        Dim MS() As String
        Dim ListVItem As ListViewItem
        Dim MCnt As Integer
        Dim MCD As Long
        Dim SubStringQy As String
        Dim sSQL As String
        ' These doubles hold four separate running pending balances for closing rows. They are
        ' oqty (flag clqty, scratch ClAmt) for single-unit mode, clqty3 (flag oqty3, scratch
        ' totalqty3) for main unit, Amt2 (flag clqty1, scratch ClAmt1) for alternate unit, and
        ' Amtsbqty1 (flag clsqty1, scratch ClAmtsbqty1) for sub unit. tlqty, tlmqty1, tlaqty1 and
        ' tlsqty1 receive the open totals that seed them; amt and tlamt hold row amounts.
        Dim oqty As Double, clqty As Double, ClAmt As Double, tlqty As Double, tlamt As Double, amt As Double
        Dim clqty3 As Double, oqty3 As Double, totalqty3 As Double, tlmqty1 As Double, Amt2 As Double, clqty1 As Double
        Dim ClAmt1 As Double, tlaqty1 As Double, Amtsbqty1 As Double, clsqty1 As Double, ClAmtsbqty1 As Double, tlsqty1 As Double
        Dim PrdType As Long
        Dim tmpChk As Long


        ' ReportReload is ByRef and is both read and written. With RefreshReport checked and
        ' ReportReload already True, the list is left untouched. Otherwise the report is rebuilt
        ' and ReportReload becomes True for the caller, so the next checked call skips the
        ' rebuild.
        If (RefreshReport.Checked And ReportReload) Then
            ' The skip path leaves the same flags and hidden progress bar as a full run, and it
            ' still falls through to the view settings at the end.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True


            ' This comma-separated list of voucher-type codes is spliced verbatim into the IN
            ' lists that limit the open side and every open total. The closing side's outer filter
            ' does not use it.
            KeyMst = "11,4"

            LableHading.Text = "Pending Finish Goods Party wise details"

            ' Items and columns are both cleared because the column set depends on the unit mode
            ' and price flag, so the previous report's layout cannot be reused.
            MastList.Items.Clear()
            MastList.Columns.Clear()

            MastList.Refresh()

            setLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            setLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Cells are placed purely by index, so this column order must match the order in which
            ' the row loop fills MS. MCnt also indexes Throw_Total_Footer, which means a column
            ' added or moved here needs the same change in both the open and closing branches of
            ' the loop.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' All mode gives three groups of unit, ordered, adjusted and pending columns. With
            ' price flag Y that is 5 fixed + (4+1) + (4+1) + (4+2) = 21 columns, and without it
            ' 17. The other modes give a single group of 11 or 9 columns.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Each group's price column sits right after its pending column, and only the last
                ' group adds the amount column, so the amount is always the final column.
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


            ' The header shows the range through StartOf for the CompanyDateTypeAD setting, and as
            ' dd-MM-yyyy dates otherwise.
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                Lbl_Header2.Text = "From : " & StartOf(ReportFilters.Item(3)) & " To : " & StartOf(ReportFilters.Item(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If

            ' The party name is shown as entered in the filter, not as looked up from the
            ' database.
            Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)


            ' both open as well as close order figures
            ReDim MS(40)
            MCD = -1
            Dim rst As ADODB.Recordset

            ' SubStringQy is a date-range condition on the subquery alias ip. A filter 5 of "Due"
            ' compares due dates, and any other value compares voucher dates. It is appended
            ' inside every correlated sum, so those totals count only rows in the same range as
            ' the outer rows.
            If ReportFilters.Item(5) = "Due" Then
                SubStringQy = " and ip.duedated>=" & FormatDateScript(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedated<=" & FormatDateScript(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                SubStringQy = " and ip.dated>=" & FormatDateScript(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & FormatDateScript(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            ' CLng raises an exception if filter 8 is not numeric. The value is embedded unquoted
            ' in every rectype condition of both halves.
            Dim RecType As Long = CLng(ReportFilters.Item(8))

            ' open order
            sSQL = "select dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            sSQL = sSQL & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"

            If ReportFilters.Item(6) = "All" Then
                ' This sum is correlated on item code, voucher, party and job, so every open
                ' row carries the quantity of its own voucher.
                sSQL = sSQL & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & SubStringQy & "  and ip.vchtype<>0    and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' munit, aunit and sunit fetch unit names through the v1, v4 and v8 fields of the
                ' item's master1 record. A missing unit yields NULL, which the loop leaves as a
                ' blank cell.
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                sSQL = sSQL & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & SubStringQy & "  and ip.vchtype<>0    and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                sSQL = sSQL & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & SubStringQy & "  and ip.vchtype<>0    and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' Non-All modes reuse the aliases qty1, tlqty1, pqty1 and unit whichever of v1, v2
                ' or v3 is summed, so the loop reads one set of names for Main, Alternate and Sub.
                sSQL = sSQL & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & SubStringQy & "  and ip.vchtype<>0    and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                sSQL = sSQL & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & SubStringQy & "  and ip.vchtype<>0    and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                sSQL = sSQL & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & SubStringQy & "  and ip.vchtype<>0    and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums v10 over the same open rows; tlamt is only padding for the union.
            sSQL = sSQL & " (select sum(v10) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & SubStringQy & "  and ip.vchtype<>0    and ip.method=1) as amt,0 as tlamt"

            ' The open half keeps method 1 rows with the given record type, a voucher type in
            ' KeyMst, and the chosen date column inside the range.
            If ReportFilters.Item(5) = "Due" Then
                sSQL = sSQL & "  from trackfinishgoods where  method=1 and rectype = " & RecType & "  and vchtype in(" & KeyMst & ")  and duedated>=" & FormatDateScript(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & FormatDateScript(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                sSQL = sSQL & "  from trackfinishgoods where  method=1 and rectype = " & RecType & "  and vchtype in(" & KeyMst & ")  and dated>=" & FormatDateScript(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatDateScript(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If


            ' Item and party names are turned into codes here. Both halves of the union repeat the
            ' same item, party, job and record-type filters, so both sides describe the same
            ' single item, party and job.
            sSQL = sSQL & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            sSQL = sSQL & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            ' Single quotes in the job id are doubled for the SQL string literal. Appending an
            ' empty string turns a Nothing filter into an empty id.
            sSQL = sSQL & " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and rectype = " & RecType & ""



            ' Grouping on all eight plain columns gives one row per date, job, due date, item,
            ' party and voucher combination. The correlated subqueries are then evaluated for each
            ' group.
            sSQL = sSQL & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype "
            ' union all keeps every row of both halves. The halves must list the same columns in
            ' the same order, which is why open rows pad the total and unused columns with 0.
            sSQL = sSQL & " union all "
            ' close order
            sSQL = sSQL & " select dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            sSQL = sSQL & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' On a closing row, mqty1 is the voucher's method 2 sum for the item within the
                ' range, negated. It is correlated on item and voucher only, not on party or job.
                sSQL = sSQL & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as mqty1,"
                ' This is the item's open total for this party and job. Every closing
                ' row carries the identical value, and it seeds the running balance.
                sSQL = sSQL & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlmqty1,"
                sSQL = sSQL & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pmqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                sSQL = sSQL & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as aqty1,"
                sSQL = sSQL & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlaqty1,"
                sSQL = sSQL & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as paqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                sSQL = sSQL & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as sqty1,"
                sSQL = sSQL & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlsqty1,"
                sSQL = sSQL & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as psqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters.Item(6) = "Main" Then
                sSQL = sSQL & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as qty1,"
                sSQL = sSQL & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlqty1,"
                sSQL = sSQL & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                sSQL = sSQL & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as qty1,"
                sSQL = sSQL & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlqty1,"
                sSQL = sSQL & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                sSQL = sSQL & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as qty1,"
                sSQL = sSQL & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlqty1,"
                sSQL = sSQL & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' This is the closing amount of this voucher, negated. tlamt is the item's open
            ' amount total for this party and job, the same on every closing row.
            sSQL = sSQL & " (select sum(v10)*-1 from trackfinishgoods as ip where ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as amt,"
            sSQL = sSQL & " (select sum(v10) from trackfinishgoods as ip where ip.vchtype in(" & KeyMst & ")  and ip.rectype = " & RecType & "  and ip.itemcode=trackfinishgoods.itemcode " & SubStringQy & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlamt"

            If ReportFilters.Item(5) = "Due" Then
                ' The closing half has no voucher-type filter, only method 2, the record type and
                ' the date range.
                sSQL = sSQL & "  from trackfinishgoods where method=2 and rectype = " & RecType & "  and duedated>=" & FormatDateScript(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & FormatDateScript(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                sSQL = sSQL & "  from trackfinishgoods where method=2 and rectype = " & RecType & " and dated>=" & FormatDateScript(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatDateScript(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If


            sSQL = sSQL & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            sSQL = sSQL & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            sSQL = sSQL & " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and rectype = " & RecType & ""
            ' The single order by covers the whole union. Within the same date and job, method 1
            ' open rows sort ahead of method 2 closing rows, and closing rows arrive in date
            ' order, which the running balance in the loop relies on.
            sSQL = sSQL & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype order by dated,jobid,method"

            ' All balances and first-row flags are zeroed once per run, not per job or per row.
            ' The pending balance is therefore seeded only on the first closing row and carried
            ' through every later closing row.
            oqty = 0
            clqty = 0
            ClAmt = 0
            tlqty = 0
            tlamt = 0
            amt = 0
            clqty3 = 0
            oqty3 = 0
            totalqty3 = 0
            tlmqty1 = 0
            Amt2 = 0
            clqty1 = 0
            ClAmt1 = 0
            tlaqty1 = 0
            Amtsbqty1 = 0
            clsqty1 = 0
            ClAmtsbqty1 = 0
            tlsqty1 = 0

            rst = New ADODB.Recordset
            ' The recordset returned here replaces the one just created.
            rst = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
            ' ProgressCounter starts at 1 and is read before it is incremented, so with 4 rows the
            ' bar shows 25, 50, 75 and 100.
            ProgressCounter = 1

            Do While Not rst.EOF
                ' The abort flag is polled once per row, so a report can be stopped between rows.
                ' Leaving the loop still reaches the Close call below.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = (ProgressCounter / rst.RecordCount) * 100

                ProgressCounter = ProgressCounter + 1


                ' MS is reused for every row, so its cells are blanked first. Without this, a NULL
                ' unit or a price cell skipped on NULL would show text left from the previous row.
                MS(0) = ""
                MS(1) = ""
                MS(2) = ""
                MS(3) = ""
                MS(4) = ""
                MS(5) = ""
                MS(6) = ""
                MS(7) = ""
                MS(8) = ""
                MS(9) = ""
                MS(10) = ""
                MS(11) = ""
                MS(12) = ""
                MS(13) = ""
                MS(14) = ""
                MS(15) = ""
                MS(16) = ""
                MS(17) = ""
                MS(18) = ""
                MS(19) = ""
                MS(20) = ""
                MS(21) = ""
                MS(22) = ""
                MS(23) = ""
                MS(24) = ""
                MS(25) = ""
                MS(26) = ""
                MS(27) = ""
                MS(28) = ""
                MS(29) = ""
                MS(30) = ""
                MS(31) = ""
                MS(32) = ""
                MS(33) = ""
                MS(34) = ""
                MS(35) = ""
                MS(36) = ""
                MS(37) = ""

                ' MCnt restarts at 0 and advances after every cell, so it serves as both the
                ' column index and the index into Throw_Total_Footer.
                MCnt = 0
                ' Method 1 marks an open-order row from the first half of the union; any other
                ' method is a closing row.
                If rst("method").Value = 1 Then
                    ' amt is made non-negative and NULL becomes 0, so the price and amount cells
                    ' of open rows never carry a sign.
                    If IsDBNull(rst("amt").Value) Then
                        amt = 0
                    Else
                        If rst("amt").Value < 0 Then
                            amt = rst("amt").Value * -1
                        Else
                            amt = rst("amt").Value
                        End If
                    End If
                    ' The Ref. No. column shows the job id, followed by the voucher date, due
                    ' date, voucher type short name and item name.
                    MS(MCnt) = rst("jobid").Value
                    MCnt = MCnt + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                        MS(MCnt) = StartOf(rst("dated").Value)
                    Else
                        MS(MCnt) = Format(rst("dated").Value, "dd-MM-yyyy")
                    End If
                    MCnt = MCnt + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                        MS(MCnt) = StartOf(rst("duedated").Value)
                    Else
                        MS(MCnt) = Format(rst("duedated").Value, "dd-MM-yyyy")
                    End If
                    MCnt = MCnt + 1
                    MS(MCnt) = MasterData.Vchtype2ShortName(rst("vchtype").Value)
                    MCnt = MCnt + 1
                    MS(MCnt) = rst("Iname").Value
                    MCnt = MCnt + 1

                    If ReportFilters.Item(6) = "All" Then

                        If Not IsDBNull(rst("munit").Value) Then MS(MCnt) = rst("munit").Value
                        MCnt = MCnt + 1
                        ' The ordered quantity fills the Ord. Qty cell, and the Adj. and Pending
                        ' cells stay blank on open rows.
                        MS(MCnt) = FormatNum(rst("mqty1").Value, 2)
                        ' Footer cells hold text. A blank one counts as 0, and the value is
                        ' converted, added to, and stored back through FormatNum with 2 decimals;
                        ' for example, a footer of 12.5 plus a row of 7.5 becomes 20.
                        If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                        Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("mqty1").Value), 2)
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1

                        If ReportFilters.Item(7) = "Y" Then
                            ' The price is the voucher amount over this unit's ordered quantity;
                            ' amt 500 with mqty1 20 gives 25. The same amt is divided by each
                            ' unit's quantity in turn.
                            MS(MCnt) = FormatNum(amt / (rst("mqty1").Value), 2)
                            MCnt = MCnt + 1
                        End If


                        ' The alternate and sub groups repeat the main pattern with aqty1 and
                        ' sqty1. Their footer slots are the columns at the current MCnt, so the
                        ' totals stay separate per unit.
                        If Not IsDBNull(rst("aunit").Value) Then MS(MCnt) = rst("aunit").Value
                        MCnt = MCnt + 1
                        MS(MCnt) = FormatNum(rst("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                        Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("aqty1").Value), 2)
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        If ReportFilters.Item(7) = "Y" Then
                            MS(MCnt) = FormatNum(amt / (rst("aqty1").Value), 2)
                            MCnt = MCnt + 1
                        End If


                        If Not IsDBNull(rst("sunit").Value) Then MS(MCnt) = rst("sunit").Value
                        MCnt = MCnt + 1
                        MS(MCnt) = FormatNum(rst("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                        Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("sqty1").Value), 2)
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        If ReportFilters.Item(7) = "Y" Then
                            MS(MCnt) = FormatNum(amt / (rst("sqty1").Value), 2)
                            MCnt = MCnt + 1
                            ' Only the last group writes the amount cell and adds amt to the
                            ' amount footer.
                            MS(MCnt) = FormatNum(amt, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + amt, 2)
                            MCnt = MCnt + 1
                        End If

                    Else

                        ' In single-unit mode one group is written from qty1 and unit, whichever
                        ' of the three units the query summed.
                        If Not IsDBNull(rst("unit").Value) Then MS(MCnt) = rst("unit").Value
                        MCnt = MCnt + 1
                        MS(MCnt) = FormatNum(rst("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                        Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("qty1").Value), 2)
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1

                        If ReportFilters.Item(7) = "Y" Then
                            MS(MCnt) = FormatNum(amt / (rst("qty1").Value), 2)
                            MCnt = MCnt + 1
                            MS(MCnt) = FormatNum(amt, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + amt, 2)
                            MCnt = MCnt + 1
                        End If

                    End If


                    ' The ListViewItem takes every element of MS. Elements beyond the columns
                    ' built above are not displayed.
                    ListVItem = New ListViewItem(MS)

                    ' The tag joins vchcode, series and vchtype with semicolons, including a
                    ' trailing one.
                    ListVItem.Tag = rst.Fields("vchcode").Value & ";" & rst.Fields("series").Value & ";" & rst.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ListVItem)

                Else
                    ' tlamt, the open amount total, is made non-negative and NULL becomes 0 before
                    ' it feeds the price and amount cells.
                    If IsDBNull(rst("tlamt").Value) Then
                        tlamt = 0
                    Else
                        If rst("tlamt").Value < 0 Then
                            tlamt = rst("tlamt").Value * -1
                        Else
                            tlamt = rst("tlamt").Value
                        End If
                    End If


                    ' Closing rows start with the same five leading cells as open rows.
                    MS(MCnt) = rst("jobid").Value
                    MCnt = MCnt + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                        MS(MCnt) = StartOf(rst("dated").Value)
                    Else
                        MS(MCnt) = Format(rst("dated").Value, "dd-MM-yyyy")
                    End If
                    MCnt = MCnt + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                        MS(MCnt) = StartOf(rst("duedated").Value)
                    Else
                        MS(MCnt) = Format(rst("duedated").Value, "dd-MM-yyyy")
                    End If
                    MCnt = MCnt + 1
                    MS(MCnt) = MasterData.Vchtype2ShortName(rst("vchtype").Value)
                    MCnt = MCnt + 1
                    MS(MCnt) = rst("Iname").Value
                    MCnt = MCnt + 1

                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(rst("munit").Value) Then MS(MCnt) = rst("munit").Value
                        MCnt = MCnt + 1
                        ' On closing rows the Ord. Qty cell is blank and the Adj. Qty cell gets
                        ' the absolute value of mqty1. This lets footers sum adjusted quantity
                        ' separately from ordered quantity.
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        If rst("mqty1").Value < 0 Then
                            MS(MCnt) = FormatNum(rst("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("mqty1").Value * -1), 2)
                            MCnt = MCnt + 1
                        Else
                            MS(MCnt) = FormatNum(rst("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("mqty1").Value), 2)
                            MCnt = MCnt + 1
                        End If

                        ' tlmqty1 is the open main-unit total for this item, party and job. A
                        ' NULL, when no open rows fall in range, seeds the balance with 0.
                        If IsDBNull(rst("tlmqty1").Value) Then
                            tlmqty1 = 0
                        Else
                            tlmqty1 = rst("tlmqty1").Value
                        End If
                        ' Negating restores the voucher's raw method 2 sum, because the query
                        ' returned it negated. The result is written into the current record's
                        ' field and read back just below.
                        rst("mqty1").Value = rst("mqty1").Value * -1
                        ' On the first closing row oqty3 is still 0, so the balance is seeded from
                        ' the open total; after that, each closing row adds its own sum. If the
                        ' open total is 100 and closing rows carry sums of -30 and -20, the
                        ' balance goes 70, then 50.
                        If oqty3 = 0 Then
                            clqty3 = tlmqty1 + rst("mqty1").Value
                            oqty3 = 1
                        Else
                            totalqty3 = clqty3 + rst("mqty1").Value
                            clqty3 = totalqty3
                        End If



                        ' Only the displayed value drops the sign; clqty3 keeps its sign for the
                        ' next row.
                        If clqty3 < 0 Then
                            MS(MCnt) = FormatNum(clqty3 * -1, 2)
                            MCnt = MCnt + 1
                        Else
                            MS(MCnt) = FormatNum(clqty3, 2)
                            MCnt = MCnt + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' The closing-row price is the open amount total over the open
                            ' quantity total; tlamt 1000 with tlmqty1 100 gives 10. The cell stays
                            ' blank when tlmqty1 is NULL.
                            If Not IsDBNull(rst("tlmqty1").Value) Then MS(MCnt) = FormatNum(tlamt / rst("tlmqty1").Value, 2)
                            MCnt = MCnt + 1
                        End If
                        ' The alternate group mirrors the main one, with its own balance Amt2
                        ' seeded from tlaqty1 and its price taken as tlamt over tlaqty1.
                        If Not IsDBNull(rst("aunit").Value) Then MS(MCnt) = rst("aunit").Value
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        If rst("aqty1").Value < 0 Then
                            MS(MCnt) = FormatNum(rst("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("aqty1").Value * -1), 2)
                            MCnt = MCnt + 1
                        Else
                            MS(MCnt) = FormatNum(rst("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("aqty1").Value), 2)
                            MCnt = MCnt + 1
                        End If

                        If IsDBNull(rst("tlaqty1").Value) Then
                            tlaqty1 = 0
                        Else
                            tlaqty1 = rst("tlaqty1").Value
                        End If

                        rst("aqty1").Value = rst("aqty1").Value * -1
                        ' clqty1 serves only as the first-row flag for the alternate balance; Amt2
                        ' carries the balance and ClAmt1 is scratch.
                        If clqty1 = 0 Then
                            Amt2 = tlaqty1 + rst("aqty1").Value
                            clqty1 = 1
                        Else
                            ClAmt1 = Amt2 + rst("aqty1").Value
                            Amt2 = ClAmt1
                        End If



                        If Amt2 < 0 Then
                            MS(MCnt) = FormatNum(Amt2 * -1, 2)
                            MCnt = MCnt + 1
                        Else
                            MS(MCnt) = FormatNum(Amt2, 2)
                            MCnt = MCnt + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rst("tlaqty1").Value) Then MS(MCnt) = FormatNum(tlamt / rst("tlaqty1").Value, 2)
                            MCnt = MCnt + 1
                        End If
                        ' The sub group follows the same pattern, with balance Amtsbqty1 seeded
                        ' from tlsqty1 and clsqty1 as its first-row flag.
                        If Not IsDBNull(rst("sunit").Value) Then MS(MCnt) = rst("sunit").Value
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        If rst("sqty1").Value < 0 Then
                            MS(MCnt) = FormatNum(rst("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("sqty1").Value * -1), 2)
                            MCnt = MCnt + 1
                        Else
                            MS(MCnt) = FormatNum(rst("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("sqty1").Value), 2)
                            MCnt = MCnt + 1
                        End If

                        If IsDBNull(rst("tlsqty1").Value) Then
                            tlsqty1 = 0
                        Else
                            tlsqty1 = rst("tlsqty1").Value
                        End If

                        rst("sqty1").Value = rst("sqty1").Value * -1
                        If clsqty1 = 0 Then
                            Amtsbqty1 = tlsqty1 + rst("sqty1").Value
                            clsqty1 = 1
                        Else
                            ClAmtsbqty1 = Amtsbqty1 + rst("sqty1").Value
                            Amtsbqty1 = ClAmtsbqty1
                        End If


                        If Amtsbqty1 < 0 Then
                            MS(MCnt) = FormatNum(Amtsbqty1 * -1, 2)
                            MCnt = MCnt + 1
                        Else
                            MS(MCnt) = FormatNum(Amtsbqty1, 2)
                            MCnt = MCnt + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rst("tlsqty1").Value) Then MS(MCnt) = FormatNum(tlamt / rst("tlsqty1").Value, 2)
                            MCnt = MCnt + 1
                        End If
                        ' The amount cell values the main-unit pending balance at the average open
                        ' price; tlamt 1000, tlmqty1 100 and clqty3 70 give 700, which is also
                        ' added to the amount footer. The alternate and sub balances do not enter
                        ' the amount.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rst("tlmqty1").Value) Then MS(MCnt) = FormatNum(tlamt / rst("tlmqty1").Value * clqty3, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            If Not IsDBNull(rst("tlmqty1").Value) Then Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(tlamt / rst("tlmqty1").Value * clqty3), 2)
                            MCnt = MCnt + 1
                        End If
                    Else
                        ' Single-unit closing rows follow the same steps with qty1, tlqty1 and the
                        ' balance oqty.
                        If Not IsDBNull(rst("unit").Value) Then MS(MCnt) = rst("unit").Value
                        MCnt = MCnt + 1
                        MS(MCnt) = ""
                        MCnt = MCnt + 1
                        If rst("qty1").Value < 0 Then
                            MS(MCnt) = FormatNum(rst("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("qty1").Value * -1), 2)
                            MCnt = MCnt + 1
                        Else
                            MS(MCnt) = FormatNum(rst("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(rst("qty1").Value), 2)
                            MCnt = MCnt + 1
                        End If
                        ' tlqty is the open total in the selected unit, and NULL seeds the balance
                        ' with 0.
                        If IsDBNull(rst("tlqty1").Value) Then
                            tlqty = 0
                        Else
                            tlqty = rst("tlqty1").Value
                        End If
                        rst("qty1").Value = rst("qty1").Value * -1
                        ' clqty is only a first-row flag here; oqty carries the pending balance
                        ' and ClAmt is scratch.
                        If clqty = 0 Then
                            oqty = tlqty + rst("qty1").Value
                            clqty = 1
                        Else
                            ClAmt = oqty + rst("qty1").Value
                            oqty = ClAmt
                        End If
                        If oqty < 0 Then
                            MS(MCnt) = FormatNum(oqty * -1, 2)
                            MCnt = MCnt + 1
                        Else
                            MS(MCnt) = FormatNum(oqty, 2)
                            MCnt = MCnt + 1
                        End If

                        ' The price is tlamt over tlqty1, and the amount is that price times the
                        ' pending balance oqty. With tlamt 600, tlqty1 60 and oqty 25, that gives
                        ' 10 and 250.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rst("tlqty1").Value) Then MS(MCnt) = FormatNum(tlamt / rst("tlqty1").Value, 2)
                            MCnt = MCnt + 1
                            If Not IsDBNull(rst("tlqty1").Value) Then MS(MCnt) = FormatNum(tlamt / rst("tlqty1").Value * oqty, 2)
                            If Len(Trim(Throw_Total_Footer(MCnt))) = 0 Then Throw_Total_Footer(MCnt) = 0
                            If Not IsDBNull(rst("tlqty1").Value) Then Throw_Total_Footer(MCnt) = FormatNum(Throw_Total_Footer(MCnt) + CDbl(tlamt / rst("tlqty1").Value * oqty), 2)
                            MCnt = MCnt + 1
                        End If
                    End If


                    ' Closing rows are added with the same tag layout as open rows, in query
                    ' order, so each closing row appears under the open rows of its date and job.
                    ListVItem = New ListViewItem(MS)
                    ListVItem.Tag = rst.Fields("vchcode").Value & ";" & rst.Fields("series").Value & ";" & rst.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ListVItem)

                End If


                ' Skipping MoveNext would repeat the same record forever.
                rst.MoveNext()
            Loop
            ' The recordset is closed whether the loop ended normally or on abort.
            rst.Close()
        End If


        ' These view settings apply on both paths, including the skipped rebuild.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Both flags are set True after every run, finished or aborted. The progress bar is
        ' hidden, and DoEvents processes pending window messages so the form repaints.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
