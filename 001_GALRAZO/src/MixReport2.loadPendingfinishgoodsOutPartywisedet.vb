' Builds a pending finished-goods-out report for one party, job and item in a ListView. One SQL
' query joins issue rows (method 1, voucher types 11 and 4) with return rows (method 2) from
' trackfinishgoods, and the method turns each grouped voucher row into one list row. ReportFilters
' controls the party, job, item, date range, which date field to use, the unit set, whether price
' and amount appear, and the record type. Columns, Report_Fields slots and Throw_Total_Footer
' slots share one running index, so the columns added at the top must match the order in which the
' loop fills them. Return rows carry a running pending balance that starts from the total issued
' quantity, and AppGlobals.reportAbort can stop the fill early.
Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job id, 2 item name, 3 and 4 the from and
    ''' to dates, 5 "Due" to filter on due date instead of voucher date, 6 the unit mode ("All",
    ''' "Main", "Alternate" or "Sub"), 7 "Y" to add price and amount columns, and 8 the record type.
    ''' ReportReload and Throw_Total_Footer are ByRef because the method writes to them for the
    ''' caller.
    ''' </summary>
    Public Sub loadPendingfinishgoodsOutPartywisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCounter As Integer

        ' When the refresh box is ticked and a report has already been loaded, nothing is rebuilt
        ' and the current list stays as it is; only the abort flags and the progress bar are set
        ' to their finished state.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded makes the next call skip the rebuild while
            ' RefreshReport stays checked, until the caller clears ReportReload again.
            ReportReload = True
            ' This list is spliced straight into the SQL IN clauses of the issue half and of the
            ' issued-total subqueries, so it must stay a comma-separated list of numbers.
            Dim vchtype1 As String = "11,4"
            ' The record type is concatenated into the SQL unquoted, so it is normalised to a
            ' number first: Val keeps leading numeric text ("2.5" gives 2.5, "abc" gives 0), and
            ' the invariant culture keeps a dot as the decimal separator whatever the user's
            ' locale.
            ReportFilters.Item(8) = Val(ReportFilters.Item(8)).ToString(Globalization.CultureInfo.InvariantCulture)
            Dim Item As ListViewItem
            LableHading.Text = "Pending FG Out (Party Wise)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The footer totals array is handed over here before any totals build up, and the loop
            ' below treats any blank slot as zero.
            ResetHeadFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ResetHeadFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The Ref. No. column is filled with the job id, not a voucher number, and each column
            ' added here pairs with one Report_Fields slot in the loop, in the same order.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' "All" shows the main, alternate and sub unit groups side by side, and any other mode
            ' shows one generic group. With prices on, "All" gives 21 columns (5 fixed, 3 groups
            ' of 5, 1 amount) and the single-group layout gives 11.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Each unit group gets its own price column, but the Amount column is added only
                ' once, after the last group.
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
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
            ' The period header uses Format2 under the AD calendar setting and a fixed dd-MM-yyyy
            ' pattern otherwise, and the rows below follow the same rule.
            If AppGlobals.Comp_CompanyDateType = CalendarAD Then
                Lbl_Header2.Text = "From : " & Format2(CDate(ReportFilters.Item(3))) & " To : " & Format2(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)
            Dim Report_Fields(40) As String
            Dim i As Integer
            Dim qry1 As String
            Dim strdatebetween1 As String
            ' This date condition is used only inside the correlated subqueries aliased ip. The
            ' outer WHERE clauses below pick the same date field on their own.
            If ReportFilters.Item(5) = "Due" Then
                strdatebetween1 = " and ip.duedated>=" & convertdatevariable(ReportFilters.Item(3), 0, 0) & " and ip.duedated<=" & convertdatevariable(ReportFilters.Item(4), 0, 0) & ""
            Else
                strdatebetween1 = " and ip.dated>=" & convertdatevariable(ReportFilters.Item(3), 0, 0) & " and ip.dated<=" & convertdatevariable(ReportFilters.Item(4), 0, 0) & ""
            End If

            ' The first half selects issue vouchers, looking up the series from tran1 and the item
            ' and party names from master1 through one-row subqueries.
            qry1 = "select dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            qry1 = qry1 & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            ' The issue half fills the total (tl) and pending (p) columns with 0 so that both
            ' halves of the UNION ALL have the same columns in the same order. The All branch has
            ' 14 quantity and unit columns, and the single-unit branches have 4.
            If ReportFilters.Item(6) = "All" Then
                ' This sum is tied to the row's item, vchcode, party and job, so every issue row
                ' shows the quantity of its own voucher.
                qry1 = qry1 & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & strdatebetween1 & "  and ip.vchtype<>0    and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name comes in two steps: the item's own master1 row (mastertype 6)
                ' holds a unit master code in v1 for the main unit, v4 for the alternate and v8
                ' for the sub unit, and that code's name is shown.
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                qry1 = qry1 & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & strdatebetween1 & "  and ip.vchtype<>0    and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                qry1 = qry1 & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & strdatebetween1 & "  and ip.vchtype<>0    and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' In the single-unit modes, Main, Alternate and Sub read quantities from v1, v2
                ' and v3, the same fields the All mode reads for its three groups, and they share
                ' the column names qty1 and unit.
                qry1 = qry1 & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & strdatebetween1 & "  and ip.vchtype<>0    and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                qry1 = qry1 & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & strdatebetween1 & "  and ip.vchtype<>0    and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                qry1 = qry1 & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & strdatebetween1 & "  and ip.vchtype<>0    and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If

            ' The issue amount is the sum of v10 for this voucher's issue rows; tlamt is 0 because
            ' issued totals only matter on return rows.
            qry1 = qry1 & " (select sum(v10) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & strdatebetween1 & "  and ip.vchtype<>0    and ip.method=1) as amt,0 as tlamt"

            ' The outer filter keeps only issue rows of the listed voucher types in the chosen
            ' date window. The item, party and job are added below.
            If ReportFilters.Item(5) = "Due" Then
                qry1 = qry1 & "  from trackfinishgoods where  method=1 and rectype = " & ReportFilters.Item(8) & "  and vchtype in(" & vchtype1 & ")  and duedated>=" & convertdatevariable(ReportFilters.Item(3), 0, 0) & "  and duedated<=" & convertdatevariable(ReportFilters.Item(4), 0, 0) & ""
            Else
                qry1 = qry1 & "  from trackfinishgoods where  method=1 and rectype = " & ReportFilters.Item(8) & "  and vchtype in(" & vchtype1 & ")  and dated>=" & convertdatevariable(ReportFilters.Item(3), 0, 0) & "  and dated<=" & convertdatevariable(ReportFilters.Item(4), 0, 0) & ""
            End If
            ' Item and party are named in the filters and turned into codes here, with master type
            ' 6 for items (the same type the unit lookups use) and 2 for parties.
            qry1 = qry1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            qry1 = qry1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            ' Doubling single quotes keeps a job id that contains an apostrophe inside its SQL
            ' string literal.
            qry1 = qry1 & " and jobid = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and rectype = " & ReportFilters.Item(8) & ""

            ' Grouping on every selected raw column collapses several trackfinishgoods rows of one
            ' voucher into one report line, which is why each quantity comes from a subquery sum
            ' rather than the row itself.
            qry1 = qry1 & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype "

            ' UNION ALL keeps issue and return rows even if they look alike; the method column is
            ' what tells them apart in the loop.
            qry1 = qry1 & " union all "

            ' Second half holds the return rows (method 2), with no voucher-type filter beyond
            ' vchtype<>0. qty1 is the negated sum of this voucher's return quantities. The tl
            ' columns repeat the item's total issued quantity or amount for this party and job, and the p columns sum
            ' this voucher's rows of any method.
            qry1 = qry1 & " select dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            qry1 = qry1 & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' This subquery is matched on item and voucher code only, not on party or job, and
                ' it is multiplied by -1 in SQL, so the loop sees the opposite sign of the return
                ' rows' raw sum.
                qry1 = qry1 & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as mqty1,"
                ' This issued total depends only on the record type, item, date window, party and
                ' job. All of these are fixed for the whole query, so every return row carries the
                ' same value, which lets the loop seed its running pending balance once.
                qry1 = qry1 & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlmqty1,"
                qry1 = qry1 & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pmqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                qry1 = qry1 & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as aqty1,"
                qry1 = qry1 & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlaqty1,"
                qry1 = qry1 & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as paqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                qry1 = qry1 & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as sqty1,"
                qry1 = qry1 & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlsqty1,"
                qry1 = qry1 & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as psqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                qry1 = qry1 & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as qty1,"
                qry1 = qry1 & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlqty1,"
                qry1 = qry1 & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                qry1 = qry1 & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as qty1,"
                qry1 = qry1 & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlqty1,"
                qry1 = qry1 & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                qry1 = qry1 & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as qty1,"
                qry1 = qry1 & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlqty1,"
                qry1 = qry1 & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                qry1 = qry1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' The return half's amt is negated like its quantities, while tlamt is the total
            ' issued v10 for the item, party and job, and the loop divides it into a unit price.
            qry1 = qry1 & " (select sum(v10)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2) as amt,"
            qry1 = qry1 & " (select sum(v10) from trackfinishgoods as ip where ip.vchtype in(" & vchtype1 & ")  and ip.rectype = " & ReportFilters.Item(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & strdatebetween1 & "  and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid  and ip.vchtype<>0    and ip.method=1) as tlamt"

            If ReportFilters.Item(5) = "Due" Then
                ' Unlike the issue half, this filter has no voucher-type list, so returns of any
                ' non-filtered voucher type in the window are included.
                qry1 = qry1 & "  from trackfinishgoods where method=2 and rectype = " & ReportFilters.Item(8) & "  and duedated>=" & convertdatevariable(ReportFilters.Item(3), 0, 0) & "  and duedated<=" & convertdatevariable(ReportFilters.Item(4), 0, 0) & ""
            Else
                qry1 = qry1 & "  from trackfinishgoods where method=2 and rectype = " & ReportFilters.Item(8) & " and dated>=" & convertdatevariable(ReportFilters.Item(3), 0, 0) & "  and dated<=" & convertdatevariable(ReportFilters.Item(4), 0, 0) & ""
            End If
            qry1 = qry1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            qry1 = qry1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            qry1 = qry1 & " and jobid = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and rectype = " & ReportFilters.Item(8) & ""

            ' Sorting the combined result by date, job and then method lists a date's issue
            ' vouchers above its returns for the same job.
            qry1 = qry1 & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype order by dated,jobid,method"
            ' These running figures carry across rows: pqty, pmqty, paqty and psqty are the
            ' pending balances per unit, and the matching ...2 variables are 0 until the first
            ' return row seeds the balance.
            Dim pqty As Double = 0
            Dim pqty2 As Double = 0
            Dim pqty1 As Double = 0
            Dim tlqty1 As Double = 0
            ' tlamt2 holds the absolute issue amount of the current issue row, and tlamt1 holds
            ' the absolute total issued amount used on return rows.
            Dim tlamt1 As Double = 0
            Dim tlamt2 As Double = 0
            Dim pmqty As Double = 0
            Dim pmqty2 As Double = 0
            Dim pmqty1 As Double = 0
            Dim tlmqty1 As Double = 0
            Dim paqty As Double = 0
            Dim paqty2 As Double = 0
            Dim paqty1 As Double = 0
            Dim tlaqty1 As Double = 0
            Dim psqty As Double = 0
            Dim psqty2 As Double = 0
            Dim psqty1 As Double = 0
            Dim tlsqty1 As Double = 0
            Dim OK1 As New ADODB.Recordset
            ' The recordset created on the line above is replaced by the one the query returns,
            ' and that result is what the loop reads and later closes.
            OK1 = QueryExecutor.RunSqlQueryReturn(qry1, 1)
            ' The counter starts at 1 so the first row already moves the bar; with 20 records, row
            ' 5 sets 5 / 20 * 100 = 25, and the last row reaches 100.
            ReportRowCounter = 1
            Do While OK1.EOF = False
                ' The abort flag is checked once per row, before any work on it. The method never
                ' sets it back to False, and it sets it to True itself on the way out.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = ReportRowCounter / OK1.RecordCount * 100
                ReportRowCounter = ReportRowCounter + 1

                ' Slots 0 to 37 are blanked for each row, so a slot the current branch skips (a
                ' unit name that is DBNull, for example) shows empty instead of keeping the
                ' previous row's text.
                Report_Fields(0) = ""
                Report_Fields(1) = ""
                Report_Fields(2) = ""
                Report_Fields(3) = ""
                Report_Fields(4) = ""
                Report_Fields(5) = ""
                Report_Fields(6) = ""
                Report_Fields(7) = ""
                Report_Fields(8) = ""
                Report_Fields(9) = ""
                Report_Fields(10) = ""
                Report_Fields(11) = ""
                Report_Fields(12) = ""
                Report_Fields(13) = ""
                Report_Fields(14) = ""
                Report_Fields(15) = ""
                Report_Fields(16) = ""
                Report_Fields(17) = ""
                Report_Fields(18) = ""
                Report_Fields(19) = ""
                Report_Fields(20) = ""
                Report_Fields(21) = ""
                Report_Fields(22) = ""
                Report_Fields(23) = ""
                Report_Fields(24) = ""
                Report_Fields(25) = ""
                Report_Fields(26) = ""
                Report_Fields(27) = ""
                Report_Fields(28) = ""
                Report_Fields(29) = ""
                Report_Fields(30) = ""
                Report_Fields(31) = ""
                Report_Fields(32) = ""
                Report_Fields(33) = ""
                Report_Fields(34) = ""
                Report_Fields(35) = ""
                Report_Fields(36) = ""
                Report_Fields(37) = ""
                ' i is both the Report_Fields slot and the Throw_Total_Footer slot, so each footer
                ' total lines up under the column it sums.
                i = 0
                ' The two WHERE clauses admit only methods 1 and 2, so this splits issue rows from
                ' return rows.
                If OK1.Fields("method").Value = 1 Then
                    If IsDBNull(OK1.Fields("amt").Value) Then
                        tlamt2 = 0
                    Else
                        ' A negative issue amount is turned positive, so price and amount always
                        ' show as magnitudes; a DBNull amount counts as zero.
                        If OK1.Fields("amt").Value < 0 Then
                            tlamt2 = OK1.Fields("amt").Value * -1
                        Else
                            tlamt2 = OK1.Fields("amt").Value
                        End If
                    End If

                    ' The first five slots (job id, date, due date, voucher short name, item name)
                    ' are filled the same way in both branches.
                    Report_Fields(i) = OK1.Fields("jobid").Value
                    i = i + 1
                    If AppGlobals.Comp_CompanyDateType = CalendarAD Then
                        Report_Fields(i) = Format2(CDate(OK1.Fields("dated").Value))
                    Else
                        Report_Fields(i) = Format(OK1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1

                    If AppGlobals.Comp_CompanyDateType = CalendarAD Then
                        Report_Fields(i) = Format2(CDate(OK1.Fields("duedated").Value))
                    Else
                        Report_Fields(i) = Format(OK1.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1

                    Report_Fields(i) = MasterData.Vchtype2ShortName(OK1.Fields("vchtype").Value)
                    i = i + 1
                    Report_Fields(i) = OK1.Fields("Iname").Value
                    i = i + 1
                    ' For an issue row each group fills unit, ordered quantity, two blank slots
                    ' (adjusted and pending), and an optional price.
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(OK1.Fields("munit").Value) Then Report_Fields(i) = OK1.Fields("munit").Value
                        i = i + 1
                        Report_Fields(i) = Val2((OK1.Fields("mqty1").Value), 2)
                        ' A blank footer slot is set to 0 before adding, so the first row's sum
                        ' starts from a number rather than an empty string.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("mqty1").Value), 2)
                        i = i + 1
                        ' Adjusted and pending quantities belong only to return rows, so issue
                        ' rows leave those two columns empty.
                        Report_Fields(i) = ""
                        i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The same issue amount is divided by each unit group's quantity to
                            ' give a per-unit price. An amount of 500 with 100 main units gives 5,
                            ' and with 10 alternate units gives 50.
                            Report_Fields(i) = Val2((tlamt2 / OK1.Fields("mqty1").Value), 2)
                            i = i + 1
                        End If
                        If Not IsDBNull(OK1.Fields("aunit").Value) Then Report_Fields(i) = OK1.Fields("aunit").Value
                        i = i + 1
                        Report_Fields(i) = Val2((OK1.Fields("aqty1").Value), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("aqty1").Value), 2)
                        i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Report_Fields(i) = Val2((tlamt2 / OK1.Fields("aqty1").Value), 2)
                            i = i + 1
                        End If
                        If Not IsDBNull(OK1.Fields("sunit").Value) Then Report_Fields(i) = OK1.Fields("sunit").Value
                        i = i + 1

                        Report_Fields(i) = Val2((OK1.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("sqty1").Value), 2)
                        i = i + 1

                        Report_Fields(i) = ""
                        i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Report_Fields(i) = Val2((tlamt2 / OK1.Fields("sqty1").Value), 2)
                            i = i + 1
                            ' The Amount column exists only after the sub group, so it receives
                            ' the whole issue amount and adds it to that column's footer.
                            Report_Fields(i) = Val2((tlamt2), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + (tlamt2), 2) : i = i + 1
                        End If
                    Else
                        If Not IsDBNull(OK1.Fields("unit").Value) Then Report_Fields(i) = OK1.Fields("unit").Value
                        i = i + 1
                        ' In single-unit mode the ordered quantity goes to the Ord. Qty column and
                        ' its footer, in the same slot order as the single-group header.
                        Report_Fields(i) = Val2(OK1.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("qty1").Value), 2) : i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Report_Fields(i) = Val2((tlamt2 / OK1.Fields("qty1").Value), 2)
                            i = i + 1
                            Report_Fields(i) = Val2((tlamt2), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + (tlamt2), 2) : i = i + 1
                        End If
                    End If
                    ' The ListViewItem takes the whole 41-slot array, and the Tag packs voucher
                    ' code, series and voucher type into one semicolon-terminated string for
                    ' whatever reads the selected row.
                    Item = New ListViewItem(Report_Fields)
                    Item.Tag = OK1.Fields("vchcode").Value & ";" & OK1.Fields("series").Value & ";" & OK1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item)
                Else
                    ' The total issued amount for the item, party and job is made positive so the
                    ' price derived from it has a positive sign.
                    If IsDBNull(OK1.Fields("tlamt").Value) Then
                        tlamt1 = 0
                    Else
                        If OK1.Fields("tlamt").Value < 0 Then
                            tlamt1 = OK1.Fields("tlamt").Value * -1
                        Else
                            tlamt1 = OK1.Fields("tlamt").Value
                        End If
                    End If
                    Report_Fields(i) = OK1.Fields("jobid").Value
                    i = i + 1
                    If AppGlobals.Comp_CompanyDateType = CalendarAD Then
                        Report_Fields(i) = Format2(CDate(OK1.Fields("dated").Value))
                    Else
                        Report_Fields(i) = Format(OK1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1

                    If AppGlobals.Comp_CompanyDateType = CalendarAD Then
                        Report_Fields(i) = Format2(CDate(OK1.Fields("duedated").Value))
                    Else
                        Report_Fields(i) = Format(OK1.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    Report_Fields(i) = MasterData.Vchtype2ShortName(OK1.Fields("vchtype").Value)
                    i = i + 1
                    Report_Fields(i) = OK1.Fields("Iname").Value
                    i = i + 1
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(OK1.Fields("munit").Value) Then Report_Fields(i) = OK1.Fields("munit").Value
                        i = i + 1
                        ' For a return row Ord. Qty is left empty, and the return quantity appears
                        ' as the adjusted quantity instead.
                        Report_Fields(i) = ""
                        i = i + 1
                        ' The adjusted quantity is shown and totalled as a magnitude, whichever
                        ' sign the negated SQL sum has.
                        If OK1.Fields("mqty1").Value < 0 Then
                            Report_Fields(i) = Val2((OK1.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("mqty1").Value * -1), 2)
                            i = i + 1
                        Else
                            Report_Fields(i) = Val2((OK1.Fields("mqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("mqty1").Value), 2)
                            i = i + 1
                        End If

                        ' A DBNull issued total, meaning no issues in the window, counts as zero,
                        ' so the pending balance starts at zero.
                        If IsDBNull(OK1.Fields("tlmqty1").Value) Then
                            tlmqty1 = 0
                        Else
                            tlmqty1 = OK1.Fields("tlmqty1").Value
                        End If
                        ' The field is negated in place, giving back the return rows' raw v1 sum,
                        ' and that raw value is what the next step adds to the pending balance.
                        OK1.Fields("mqty1").Value = (OK1.Fields("mqty1").Value) * -1
                        ' The first return row seeds the balance from the issued total, and later
                        ' return rows adjust the running balance. If 100 were issued and a
                        ' voucher's return rows sum to v1 = -30, SQL gives 30, the field becomes
                        ' -30 and pending is 70; a later return of -20 takes it to 50.
                        If pmqty2 = 0 Then
                            pmqty = tlmqty1 + OK1.Fields("mqty1").Value
                            pmqty2 = 1
                        Else
                            pmqty1 = pmqty + OK1.Fields("mqty1").Value
                            pmqty = pmqty1
                        End If
                        ' Only the shown pending value is made positive; pmqty keeps its sign for
                        ' the next return and for the amount below.
                        If pmqty < 0 Then
                            Report_Fields(i) = Val2(pmqty * -1, 2)
                            i = i + 1
                        Else
                            Report_Fields(i) = Val2((pmqty), 2)
                            i = i + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' The price per main unit comes from issued totals, not from this
                            ' return, so every return row of the report shows the same price.
                            If Not IsDBNull(OK1.Fields("tlmqty1").Value) Then Report_Fields(i) = Val2((tlamt1 / OK1.Fields("tlmqty1").Value), 2)
                            i = i + 1
                        End If

                        If Not IsDBNull(OK1.Fields("aunit").Value) Then Report_Fields(i) = OK1.Fields("aunit").Value
                        i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        ' The alternate group repeats the main group's steps with v2 totals:
                        ' absolute adjusted quantity, footer, then its own running balance in
                        ' paqty.
                        If OK1.Fields("aqty1").Value < 0 Then
                            Report_Fields(i) = Val2(OK1.Fields("aqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("aqty1").Value * -1), 2) : i = i + 1
                        Else
                            Report_Fields(i) = Val2((OK1.Fields("aqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("aqty1").Value), 2)
                            i = i + 1
                        End If
                        If IsDBNull(OK1.Fields("tlaqty1").Value) Then
                            tlaqty1 = 0
                        Else
                            tlaqty1 = OK1.Fields("tlaqty1").Value
                        End If
                        ' As with the main unit, the alternate field is negated in place before it
                        ' joins the running alternate balance.
                        OK1.Fields("aqty1").Value = (OK1.Fields("aqty1").Value) * -1
                        If paqty2 = 0 Then
                            paqty = tlaqty1 + OK1.Fields("aqty1").Value
                            paqty2 = 1
                        Else
                            paqty1 = paqty + OK1.Fields("aqty1").Value
                            paqty = paqty1
                        End If

                        If paqty < 0 Then
                            Report_Fields(i) = Val2(paqty * -1, 2)
                            i = i + 1
                        Else
                            Report_Fields(i) = Val2((paqty), 2)
                            i = i + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(OK1.Fields("tlaqty1").Value) Then Report_Fields(i) = Val2((tlamt1 / OK1.Fields("tlaqty1").Value), 2)
                            i = i + 1
                        End If

                        If Not IsDBNull(OK1.Fields("sunit").Value) Then Report_Fields(i) = OK1.Fields("sunit").Value
                        i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        If OK1.Fields("sqty1").Value < 0 Then
                            Report_Fields(i) = Val2(OK1.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("sqty1").Value * -1), 2) : i = i + 1
                        Else
                            Report_Fields(i) = Val2((OK1.Fields("sqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("sqty1").Value), 2) : i = i + 1
                        End If
                        If IsDBNull(OK1.Fields("tlsqty1").Value) Then
                            tlsqty1 = 0
                        Else
                            tlsqty1 = OK1.Fields("tlsqty1").Value
                        End If

                        ' The sub-unit field is also negated in place before psqty is updated,
                        ' matching the main and alternate steps.
                        OK1.Fields("sqty1").Value = (OK1.Fields("sqty1").Value) * -1

                        If psqty2 = 0 Then
                            psqty = tlsqty1 + OK1.Fields("sqty1").Value
                            psqty2 = 1
                        Else
                            psqty1 = psqty + OK1.Fields("sqty1").Value
                            psqty = psqty1
                        End If
                        If psqty < 0 Then
                            Report_Fields(i) = Val2(psqty * -1, 2)
                            i = i + 1
                        Else
                            Report_Fields(i) = Val2((psqty), 2)
                            i = i + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(OK1.Fields("tlsqty1").Value) Then Report_Fields(i) = Val2((tlamt1 / OK1.Fields("tlsqty1").Value), 2)
                            i = i + 1
                        End If

                        ' In All mode the return amount is the main-unit price times the signed
                        ' main pending balance. With 500 issued over 100 units and 70 pending, it
                        ' shows 350 and adds 350 to the footer.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(OK1.Fields("tlmqty1").Value) Then Report_Fields(i) = Val2(((tlamt1 / OK1.Fields("tlmqty1").Value) * (pmqty)), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            If Not IsDBNull(OK1.Fields("tlmqty1").Value) Then Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl((tlamt1 / OK1.Fields("tlmqty1").Value) * (pmqty)), 2)
                            i = i + 1
                        End If
                    Else
                        ' The single-unit return branch follows the All branch for one group, but
                        ' negates qty1 inline instead of writing back to the recordset.
                        If Not IsDBNull(OK1.Fields("unit").Value) Then Report_Fields(i) = OK1.Fields("unit").Value
                        i = i + 1
                        Report_Fields(i) = ""
                        i = i + 1
                        ' The adjusted quantity is shown and added to its footer as a magnitude,
                        ' whichever sign qty1 has.
                        If OK1.Fields("qty1").Value < 0 Then
                            Report_Fields(i) = Val2(OK1.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("qty1").Value * -1), 2)
                            i = i + 1
                        Else
                            Report_Fields(i) = Val2(OK1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl(OK1.Fields("qty1").Value), 2)
                            i = i + 1
                        End If
                        ' A DBNull issued total counts as zero, so with no issues in the window
                        ' the pending balance starts at zero.
                        If IsDBNull(OK1.Fields("tlqty1").Value) Then
                            tlqty1 = 0
                        Else
                            tlqty1 = OK1.Fields("tlqty1").Value
                        End If
                        ' The seed works the same way: tlqty1 100 and qty1 30 give pqty = 100 +
                        ' (30 * -1) = 70, and a next qty1 of 20 gives 50. The flag is never reset
                        ' in the loop, so the balance runs across all return rows of the report.
                        If pqty2 = 0 Then
                            pqty = tlqty1 + (OK1.Fields("qty1").Value * -1)
                            pqty2 = 1
                        Else
                            pqty1 = pqty + (OK1.Fields("qty1").Value * -1)
                            pqty = pqty1
                        End If
                        ' Only the displayed value is made positive. pqty keeps its sign for the
                        ' next return and the amount.
                        If pqty < 0 Then
                            Report_Fields(i) = Val2(pqty * -1, 2)
                            i = i + 1
                        Else
                            Report_Fields(i) = Val2(pqty, 2)
                            i = i + 1
                        End If
                        ' Price is the total issued amount over the total issued quantity, for
                        ' example 500 / 100 = 5.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(OK1.Fields("tlqty1").Value) Then Report_Fields(i) = Val2((tlamt1 / OK1.Fields("tlqty1").Value), 2)
                            i = i + 1
                            ' The amount uses the signed pqty, so with a price of 5 and 70 pending
                            ' it is 350, and that figure goes into the Amount footer.
                            If Not IsDBNull(OK1.Fields("tlqty1").Value) Then Report_Fields(i) = Val2(((tlamt1 / OK1.Fields("tlqty1").Value) * pqty), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            If Not IsDBNull(OK1.Fields("tlqty1").Value) Then Throw_Total_Footer(i) = Val2(Throw_Total_Footer(i) + CDbl((tlamt1 / OK1.Fields("tlqty1").Value) * pqty), 2)
                            i = i + 1
                        End If
                    End If
                    ' Return rows are added with the same Tag layout as issue rows, so a consumer
                    ' of the selection can treat both kinds alike.
                    Item = New ListViewItem(Report_Fields)
                    Item.Tag = OK1.Fields("vchcode").Value & ";" & OK1.Fields("series").Value & ";" & OK1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item)
                End If
                ' Moving on only after the row is fully added keeps the progress counter and the
                ' row count in step.
                OK1.MoveNext()
            Loop
            ' The recordset is closed even when the loop ended early on abort.
            OK1.Close()
        End If

        ' The details view, grid lines and full-row selection are set on both paths, including the
        ' refresh path that skipped the rebuild.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both paths finish by setting the abort flags to True and hiding the progress bar.
        ' DoEvents then lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
