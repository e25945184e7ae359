' Fills a ListView with a pending job-work report for one party, item, job id, refcode and rectype
' over a date range. Columns and header labels come from ReportFilters. One UNION ALL query then
' returns method-1 rows carrying item-level totals and method-2 rows carrying per-voucher
' quantities, ordered by date. Method-2 rows show a running pending balance that starts from the
' method-1 total and lives in locals shared across rows. Throw_Total_Footer gathers per-column
' totals by column index. Both paths end by setting the shared AppGlobals flags and hiding the
' progress bar.
Imports Connection
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 is a name matched against mastercode2 and shown as the
    ''' party, 1 the job id, 2 a name matched against mastercode1, 3 and 4 the inclusive date
    ''' bounds, 5 "Due" to filter on duedated instead of dated, 6 the unit mode ("All", "Main",
    ''' "Alternate" or "Sub"), 7 "Y" to add price and amount columns, 8 refcode and 9 rectype.
    ''' Throw_Total_Footer is written in place at column indexes up to 21, so it needs at least 22
    ''' entries for the widest layout.
    ''' </summary>
    Public Sub loadPendingJobWorkOutPartywisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowNo As Integer
        ' When the refresh box is ticked and ReportReload is already True (this method sets it on
        ' each build), nothing is queried. The shared flags are set, the progress bar is hidden,
        ' and control falls through to the list formatting at the end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the build so that a later call with the refresh box ticked takes the
            ' short branch above; the caller sees the change because the parameter is ByRef.
            ReportReload = True
            ' Voucher-type list pasted into IN clauses: it limits the outer method-1 rows and
            ' every method-1 total subquery, but not the method-2 rows or their per-voucher
            ' subqueries.
            Dim TmpVchtype = "11,4,39"
            LableHading.Text = "Pending Job Work Out Party wise details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call EmptyHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call EmptyHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The six leading columns match the first six ListArray slots filled for every row;
            ' all later columns depend on filters 6 and 7, and the row-filling code below assumes
            ' exactly this order.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' In "All" mode each of the three units gets unit, ordered, adjusted and pending
            ' columns plus an optional price, and the amount comes once at the end: 18 columns
            ' without prices, 22 with them. With prices on, the unit blocks sit at indexes 6-10,
            ' 11-15 and 16-20 and the amount at 21.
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
                ' Any other unit mode shows one block: unit at index 6, ordered 7, adjusted 8,
                ' pending 9, and with prices on, price 10 and amount 11, giving 10 or 12 columns.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Header dates follow the company's date type: BS companies get ADDateToBSDate output,
            ' all others dd-MM-yyyy. The row dates below use the same rule.
            If AppGlobals.Comp_CompanyDateType = adCompDateBS Then
                Lbl_Header2.Text = "From : " & ADDateToBSDate(ReportFilters.Item(3)) & " To : " & ADDateToBSDate(ReportFilters.Item(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)
            ' Declared with upper bound 40, so it holds 41 strings. One array is reused for every
            ' row, cleared before each fill and turned into a new ListViewItem; the widest layout
            ' only reaches index 21.
            Dim ListArray(40) As String
            Dim FillTyp As Long = -1
            Dim rsmix As ADODB.Recordset
            Dim DateFilter As String
            ' DateFilter is only spliced into the correlated subqueries under alias ip; the outer
            ' WHERE clauses apply the same bounds separately further down. Both bounds are
            ' inclusive, on duedated when filter 5 is "Due" and on dated otherwise.
            If ReportFilters.Item(5) = "Due" Then
                DateFilter = " and ip.duedated>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedated<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                DateFilter = " and ip.dated>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' CLng followed by CStr turns filters 8 and 9 into whole-number text before they are
            ' concatenated into the SQL. Text that cannot convert raises an exception here, before
            ' any query runs, and a fractional value is rounded to an integer.
            Dim TmpRefCode As String = CStr(CLng(ReportFilters.Item(8)))
            Dim TmpRecType As String = CStr(CLng(ReportFilters.Item(9)))
            ' First half of the UNION ALL, one row per group of the ten key columns of method-1
            ' lines. UNION ALL matches columns by position and takes names from this half, so the
            ' second half's select must keep the same count and order of columns. Series, Iname
            ' and pname are looked up per row from tran1 and master1.
            Dim rsMain As String = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            rsMain += "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' Each quantity subquery sums v3, v8 or v13 minus v17 over all method-1 rows with
                ' the same mastercode1, refcode, rectype, voucher types and date bounds. It is not
                ' tied to the outer vchcode, job id or party, so every method-1 row of an item
                ' shows the same total. The tl and p companions are fixed at 0 because only the
                ' method-2 branch of the loop reads them.
                rsMain = rsMain & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Unit names take two hops. The item's master1 row (mastertype 6) supplies a code
                ' in v1, v4 or v8 for the main, alternate and sub unit columns, and that code's
                ' master1 name is returned. If there is no match, the result is NULL, which the
                ' loop leaves as a blank cell.
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as munit, "
                rsMain = rsMain & " (select sum(v8+(v17*-1))*1 from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as aunit, "
                rsMain = rsMain & " (select sum(v13+(v17*-1))*1 from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' The single-unit modes reuse the same sums under the shared aliases qty1 and
                ' unit, so the loop reads one set of fields whatever unit was chosen: v3/v1 for
                ' Main, v8/v4 for Alternate, v13/v8 for Sub.
                rsMain = rsMain & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                rsMain = rsMain & " (select sum(v8+(v17*-1))*1 from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                rsMain = rsMain & " (select sum(v13+(v17*-1))*1 from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as unit, "
            End If
            ' amt sums v15 + v18 over the same item-level method-1 scope and becomes the amount on
            ' method-1 rows; tlamt is 0 in this half.
            rsMain = rsMain & " (select sum(v15+v18) from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                & " and ip.rectype = " & TmpRecType & " " _
                & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                & " and ip.vchtype<>0 " _
                & "    and ip.refcode=" & TmpRefCode & " " _
                & " and ip.method=1) as amt,0 as tlamt"

            If ReportFilters.Item(5) = "Due" Then
                ' Outer filter for the first half: method-1 rows of the given rectype and voucher
                ' types whose own duedated or dated lies inside the bounds.
                rsMain = rsMain & "  from vchjobdetails where  method=1 and rectype = " & TmpRecType & " " _
                    & " and vchtype in(" & TmpVchtype & ") " _
                    & " and duedated>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                rsMain = rsMain & "  from vchjobdetails where  method=1 and rectype = " & TmpRecType & " " _
                    & " and vchtype in(" & TmpVchtype & ") " _
                    & " and dated>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' The names from filters 2 and 0 are turned into codes by MasterName2Code. The job id
            ' is embedded as a quoted literal with each single quote doubled, so the text stays
            ' one literal.
            rsMain = rsMain & " and mastercode1 = " & cMaster.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  " _
            & " and mastercode2 = " & cMaster.MasterName2Code(ReportFilters.Item(0), 2, 0) & "" _
                    & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & TmpRefCode & " " _
                    & " and rectype = " & TmpRecType & ""

            ' Only the first half limits rows to vouchers whose tran1 row has matissrectype 3 or
            ' 4; method-2 rows are not filtered this way.
            rsMain = rsMain & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3))"
            ' Grouping by the ten key columns collapses repeated detail lines of one voucher into
            ' one report row. Every aggregate lives in a subquery correlated on grouped columns,
            ' so grouping does not change those values.
            rsMain = rsMain & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype  "
            rsMain = rsMain & " union all "
            rsMain = rsMain & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            rsMain = rsMain & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' In the second half the quantity subqueries are also correlated on vchcode. This
                ' makes mqty1, aqty1, sqty1 and qty1 the method-2 sums of that one voucher,
                ' multiplied by -1, and the loop negates them again to move the running balance.
                rsMain = rsMain & " (select sum(v3+(v17*-1))*-1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=2) as mqty1,"
                ' The tl columns repeat the first half's item-level method-1 total on every
                ' method-2 row. The loop uses the first one it meets to seed the pending balance
                ' and every one as the price divisor.
                rsMain = rsMain & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as tlmqty1,"
                ' The p columns sum the voucher's lines of all methods for the same item, refcode,
                ' rectype and date bounds, filling the slot the first half sets to 0.
                rsMain = rsMain & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & ") as pmqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as munit, "
                rsMain = rsMain & " (select sum(v8+(v17*-1))*1*-1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=2) as aqty1,"
                rsMain = rsMain & " (select sum(v8+(v17*-1))*1 from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as tlaqty1,"
                rsMain = rsMain & " (select sum(v8+(v17*-1))*1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & ") as paqty1,"

                rsMain = rsMain & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as aunit, "
                rsMain = rsMain & " (select sum(v13+(v17*-1))*1*-1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=2) as sqty1,"
                rsMain = rsMain & " (select sum(v13+(v17*-1))*1 from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as tlsqty1,"
                rsMain = rsMain & " (select sum(v13+(v17*-1))*1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & ") as psqty1,"


                rsMain = rsMain & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                rsMain = rsMain & " (select sum(v3+(v17*-1))*-1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=2) as qty1,"
                rsMain = rsMain & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as tlqty1,"
                rsMain = rsMain & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & ") as pqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                rsMain = rsMain & " (select sum(v8+(v17*-1))*1*-1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=2) as qty1,"
                rsMain = rsMain & " (select sum(v8+(v17*-1))*1 from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as tlqty1,"
                rsMain = rsMain & " (select sum(v8+(v17*-1))*1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & ") as pqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                rsMain = rsMain & " (select sum(v13+(v17*-1))*1*-1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=2) as qty1,"
                rsMain = rsMain & " (select sum(v13+(v17*-1))* 1 from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                    & " and ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & " " _
                    & " and ip.method=1) as tlqty1,"
                rsMain = rsMain & " (select sum(v13+(v17*-1))* 1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                    & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                    & " and ip.vchtype<>0 " _
                    & "    and ip.refcode=" & TmpRefCode & ") as pqty1,"
                rsMain = rsMain & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " _
                    & " and m.mastertype=6))as unit, "
            End If
            ' Here amt is the voucher's negated method-2 amount and tlamt the item-level method-1
            ' amount; method-2 rows take their price and pending amount from tlamt.
            rsMain = rsMain & " (select sum(v15+v18)*-1 from vchjobdetails as ip where ip.rectype = " & TmpRecType & " " _
                & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " and ip.vchcode=vchjobdetails.vchcode " _
                & " and ip.vchtype<>0 " _
                & "    and ip.refcode=" & TmpRefCode & " " _
                & " and ip.method=2) as amt,"
            rsMain = rsMain & " (select sum(v15+v18) from vchjobdetails as ip where ip.vchtype in(" & TmpVchtype & ") " _
                & " and ip.rectype = " & TmpRecType & " " _
                & " and ip.mastercode1=vchjobdetails.mastercode1 " & DateFilter & " " _
                & " and ip.vchtype<>0 " _
                & "    and ip.refcode=" & TmpRefCode & " " _
                & " and ip.method=1) as tlamt"


            If ReportFilters.Item(5) = "Due" Then
                ' Second-half outer filter: method-2 rows of the rectype within the same date
                ' bounds, with no voucher-type restriction.
                rsMain = rsMain & "  from vchjobdetails where method=2 and rectype = " & TmpRecType & " " _
                    & " and duedated>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                rsMain = rsMain & "  from vchjobdetails where method=2 and rectype = " & TmpRecType & " and dated>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            rsMain = rsMain & " and mastercode1 = " & cMaster.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  " _
            & " and mastercode2 = " & cMaster.MasterName2Code(ReportFilters.Item(0), 2, 0) & "" _
                & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & TmpRefCode & " " _
                & " and rectype = " & TmpRecType & ""
            ' Ordering by dated, jobid and method puts a date's method-1 rows ahead of its
            ' method-2 rows. The pending balance is carried from row to row in this order, so
            ' changing it changes the pending figures shown.
            rsMain = rsMain & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype order by dated,jobid,method"
            ' Running state for the whole result: TmpMQty, TmpAQty, TmpSQty and TmpBQty act as 0/1
            ' flags marking whether a balance has been seeded, and the matching RemQty or Diff
            ' holds the current balance. None of them is reset inside the loop, so one balance
            ' runs across all returned rows. TmpBDft and TmpBBDft hold the current row's amount.
            Dim TmpBDiff, TmpBQty, tmp_NewQty, TmpBRemQty, TmpBBDft, TmpBDft, TmpMRemQty, TmpMQty, TmpMDiff, TmpMRem, TmpARemQty, TmpAQty, TmpADiff, TmpARem, TmpSRemQty, TmpSQty, TmpSDiff, TmpSRem As Double

            TmpBDiff = 0.0
            TmpBQty = 0.0
            tmp_NewQty = 0.0
            TmpBRemQty = 0.0
            TmpBBDft = 0.0
            TmpBDft = 0.0
            TmpMRemQty = 0.0
            TmpMQty = 0.0
            TmpMDiff = 0.0
            TmpMRem = 0.0
            TmpARemQty = 0.0
            TmpAQty = 0.0
            TmpADiff = 0.0
            TmpARem = 0.0
            TmpSRemQty = 0.0
            TmpSQty = 0.0
            TmpSDiff = 0.0
            TmpSRem = 0.0


            rsmix = New ADODB.Recordset
            rsmix = QueryExecutor.RunSqlQueryReturn(rsMain, 1)
            ' Starting at 1 means the bar advances on the first row: with 4 records it shows 25,
            ' 50, 75 and 100.
            ReportRowNo = 1
            ' The loop ends early once AppGlobals.reportAbort is set, and rows already added stay
            ' in the list.
            While (Not rsmix.EOF)
                ' This method sets reportAbort to True at the end of every call, so the flag has
                ' to be False again when a new build starts, or the loop stops at the first row.
                If AppGlobals.reportAbort Then
                    Exit While
                Else
                    PrgressBar.Value = (ReportRowNo / rsmix.RecordCount) * 100
                    ReportRowNo = ReportRowNo + 1
                End If
                ' Blanking the used slots keeps cells that this row skips empty instead of showing
                ' the previous row's text. This covers NULL unit names and the price cells left
                ' out when tl totals are NULL.
                ListArray(0) = ""
                ListArray(1) = ""
                ListArray(2) = ""
                ListArray(3) = ""
                ListArray(4) = ""
                ListArray(5) = ""
                ListArray(6) = ""
                ListArray(7) = ""
                ListArray(8) = ""
                ListArray(9) = ""
                ListArray(10) = ""
                ListArray(11) = ""
                ListArray(12) = ""
                ListArray(13) = ""
                ListArray(14) = ""
                ListArray(15) = ""
                ListArray(16) = ""
                ListArray(17) = ""
                ListArray(18) = ""
                ListArray(19) = ""
                ListArray(20) = ""
                ListArray(21) = ""
                ListArray(22) = ""
                ListArray(23) = ""
                ListArray(24) = ""
                ListArray(25) = ""
                ListArray(26) = ""
                ListArray(27) = ""
                ListArray(28) = ""
                ListArray(29) = ""
                ListArray(30) = ""
                ListArray(31) = ""
                ListArray(32) = ""
                ListArray(33) = ""
                ListArray(34) = ""
                ListArray(35) = ""
                ListArray(36) = ""
                ListArray(37) = ""
                ' lc is the column cursor: each write is followed by lc + 1, so the ListArray slot
                ' and the Throw_Total_Footer index match the ListView column laid out above.
                Dim lc As Integer = 0
                Dim ls As ListViewItem
                ' Method-1 rows fill only the ordered side of each unit block. The query returns
                ' only methods 1 and 2, so the Else branch handles method-2 rows.
                If rsmix.Fields("method").Value = 1 Then
                    ' TmpBDft is the absolute item-level method-1 amount, or 0 when the sum is
                    ' NULL; e.g. amt = -1250 gives 1250.
                    If IsDBNull(rsmix.Fields("amt").Value) Then
                        TmpBDft = 0
                    Else
                        If rsmix.Fields("amt").Value < 0 Then
                            TmpBDft = rsmix.Fields("amt").Value * -1
                        Else
                            TmpBDft = rsmix.Fields("amt").Value
                        End If
                    End If

                    ' The six leading cells are the job id under Ref. No., both dates in the
                    ' company format, the trimmed voucher number, the voucher type converted by
                    ' cMaster.Vchtype2ShortName, and the item name.
                    ListArray(lc) = rsmix.Fields("jobid").Value
                    lc = lc + 1

                    If AppGlobals.Comp_CompanyDateType = adCompDateBS Then
                        ListArray(lc) = ADDateToBSDate(rsmix.Fields("dated").Value)
                    Else
                        ListArray(lc) = Format(rsmix.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    lc = lc + 1
                    If AppGlobals.Comp_CompanyDateType = adCompDateBS Then
                        ListArray(lc) = ADDateToBSDate(rsmix.Fields("duedated").Value)
                    Else
                        ListArray(lc) = Format(rsmix.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    lc = lc + 1
                    ListArray(lc) = Trim(rsmix.Fields("vchno").Value)
                    lc = lc + 1
                    ListArray(lc) = cMaster.Vchtype2ShortName(rsmix.Fields("vchtype").Value)
                    lc = lc + 1
                    ListArray(lc) = rsmix.Fields("Iname").Value
                    lc = lc + 1
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(rsmix.Fields("munit").Value) Then
                            ListArray(lc) = rsmix.Fields("munit").Value
                        End If
                        lc = lc + 1

                        ' The ordered quantity keeps its sign and is added to the footer at the
                        ' same index.
                        ListArray(lc) = FormatDecimal((rsmix.Fields("mqty1").Value), 2)
                        ' Every footer total follows this pattern: a blank entry becomes 0, then
                        ' the entry is rewritten as FormatDecimal of the old text plus the value.
                        ' Totals are therefore kept as two-decimal text and converted implicitly
                        ' on each addition; for example, "10.00" plus 2.5 is stored as "12.50".
                        If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                            Throw_Total_Footer(lc) = 0
                        End If
                        Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("mqty1").Value), 2)
                        lc = lc + 1


                        ' Adjusted and pending cells stay blank on method-1 rows; method-2 rows
                        ' fill them.
                        ListArray(lc) = ""
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' Price is the row amount divided by this unit's ordered quantity,
                            ' e.g. 1250 / 50 = 25.00. Each unit block divides the same amount by
                            ' its own quantity.
                            ListArray(lc) = FormatDecimal(TmpBDft / (rsmix.Fields("mqty1").Value), 2)
                            lc = lc + 1

                        End If

                        If Not IsDBNull(rsmix.Fields("aunit").Value) Then
                            ListArray(lc) = rsmix.Fields("aunit").Value
                        End If
                        lc = lc + 1
                        ListArray(lc) = FormatDecimal((rsmix.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                            Throw_Total_Footer(lc) = 0
                        End If
                        Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("aqty1").Value), 2)
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ListArray(lc) = FormatDecimal(TmpBDft / (rsmix.Fields("aqty1").Value), 2)
                            lc = lc + 1

                        End If

                        If Not IsDBNull(rsmix.Fields("sunit").Value) Then
                            ListArray(lc) = rsmix.Fields("sunit").Value
                        End If
                        lc = lc + 1
                        ListArray(lc) = FormatDecimal((rsmix.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                            Throw_Total_Footer(lc) = 0
                        End If
                        Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("sqty1").Value), 2)
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ListArray(lc) = FormatDecimal(TmpBDft / (rsmix.Fields("sqty1").Value), 2)
                            lc = lc + 1

                            ' In the All layout the amount appears once, after the sub-unit block,
                            ' and is totalled in the footer.
                            ListArray(lc) = FormatDecimal(TmpBDft, 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + TmpBDft, 2)
                            lc = lc + 1
                        End If
                    Else
                        If Not IsDBNull(rsmix.Fields("unit").Value) Then
                            ListArray(lc) = rsmix.Fields("unit").Value
                        End If
                        lc = lc + 1
                        ListArray(lc) = FormatDecimal(rsmix.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                            Throw_Total_Footer(lc) = 0
                        End If
                        Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("qty1").Value), 2)
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ListArray(lc) = FormatDecimal(TmpBDft / (rsmix.Fields("qty1").Value), 2)
                            lc = lc + 1

                            ListArray(lc) = FormatDecimal(TmpBDft, 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + TmpBDft, 2)
                            lc = lc + 1
                        End If
                    End If
                    ' The tag holds vchcode, series and vchtype, each followed by a semicolon.
                    ls = New ListViewItem(ListArray)
                    ls.Tag = rsmix.Fields("vchcode").Value & ";" & rsmix.Fields("series").Value & ";" & rsmix.Fields("vchtype").Value & ";"

                    MastList.Items.Add(ls)
                Else
                    ' On method-2 rows TmpBBDft is the absolute tlamt, the item-level method-1
                    ' amount. Price and pending amount on these rows therefore use the order's
                    ' total value rather than this voucher's amt.
                    If IsDBNull(rsmix.Fields("tlamt").Value) Then
                        TmpBBDft = 0
                    Else
                        If rsmix.Fields("tlamt").Value < 0 Then
                            TmpBBDft = rsmix.Fields("tlamt").Value * -1
                        Else
                            TmpBBDft = rsmix.Fields("tlamt").Value
                        End If
                    End If

                    ListArray(lc) = rsmix.Fields("jobid").Value
                    lc = lc + 1
                    If AppGlobals.Comp_CompanyDateType = adCompDateBS Then
                        ListArray(lc) = ADDateToBSDate(rsmix.Fields("dated").Value)
                    Else
                        ListArray(lc) = Format(rsmix.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    lc = lc + 1
                    If AppGlobals.Comp_CompanyDateType = adCompDateBS Then
                        ListArray(lc) = ADDateToBSDate(rsmix.Fields("duedated").Value)
                    Else
                        ListArray(lc) = Format(rsmix.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    lc = lc + 1
                    ListArray(lc) = Trim(rsmix.Fields("vchno").Value)
                    lc = lc + 1
                    ListArray(lc) = cMaster.Vchtype2ShortName(rsmix.Fields("vchtype").Value)
                    lc = lc + 1
                    ListArray(lc) = rsmix.Fields("Iname").Value
                    lc = lc + 1
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(rsmix.Fields("munit").Value) Then
                            ListArray(lc) = rsmix.Fields("munit").Value
                        End If
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        ' The adjusted quantity is shown and totalled as an absolute value; e.g.
                        ' mqty1 = -30 shows 30.00 and adds 30 to the footer.
                        If rsmix.Fields("mqty1").Value < 0 Then
                            ListArray(lc) = FormatDecimal(rsmix.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("mqty1").Value * -1), 2)
                            lc = lc + 1
                        Else
                            ListArray(lc) = FormatDecimal((rsmix.Fields("mqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("mqty1").Value), 2)
                            lc = lc + 1
                        End If
                        ' TmpMRem, the item-level method-1 main quantity, only matters on the
                        ' first method-2 row, where it seeds the balance.
                        If IsDBNull(rsmix.Fields("tlmqty1").Value) Then
                            TmpMRem = 0
                        Else
                            TmpMRem = rsmix.Fields("tlmqty1").Value
                        End If
                        Dim TmpMnewQty As Double = 0.0
                        TmpMnewQty = rsmix.Fields("mqty1").Value * -1

                        ' Running main-unit balance. The first method-2 row sets it to tlmqty1
                        ' plus the negated mqty1, and each later row adds its own negated mqty1.
                        ' With tlmqty1 = 100 and mqty1 = 30 the balance is 100 + (-30) = 70; a
                        ' next row with mqty1 = 20 brings it to 50.
                        If TmpMQty = 0 Then
                            TmpMRemQty = TmpMRem + TmpMnewQty
                            TmpMQty = 1
                        Else
                            TmpMDiff = TmpMRemQty + TmpMnewQty
                            TmpMRemQty = TmpMDiff
                        End If
                        ' Pending shows the balance's absolute value and, unlike the single-unit
                        ' layout, is not added to the footer.
                        If TmpMRemQty < 0 Then
                            ListArray(lc) = FormatDecimal(TmpMRemQty * -1, 2)
                            lc = lc + 1
                        Else
                            ListArray(lc) = FormatDecimal(TmpMRemQty, 2)
                            lc = lc + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' Price on method-2 rows is tlamt over tlmqty1, left blank when
                            ' tlmqty1 is NULL. The cursor still advances, so later cells keep
                            ' their columns.
                            If Not IsDBNull(rsmix.Fields("tlmqty1").Value) Then ListArray(lc) = FormatDecimal(TmpBBDft / rsmix.Fields("tlmqty1").Value, 2)
                            lc = lc + 1
                        End If

                        If Not IsDBNull(rsmix.Fields("aunit").Value) Then
                            ListArray(lc) = rsmix.Fields("aunit").Value
                        End If
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        If rsmix.Fields("aqty1").Value < 0 Then
                            ListArray(lc) = FormatDecimal(rsmix.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("aqty1").Value * -1), 2)
                            lc = lc + 1
                        Else
                            ListArray(lc) = FormatDecimal((rsmix.Fields("aqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("aqty1").Value), 2)
                            lc = lc + 1
                        End If
                        If IsDBNull(rsmix.Fields("tlaqty1").Value) Then
                            TmpARem = 0
                        Else
                            TmpARem = rsmix.Fields("tlaqty1").Value
                        End If
                        Dim TmpAnewQty As Double = 0.0
                        TmpAnewQty = rsmix.Fields("aqty1").Value * -1

                        ' Alternate-unit balance, seeded from tlaqty1 and moved by aqty1 in the
                        ' same way as the main-unit balance.
                        If TmpAQty = 0 Then
                            TmpARemQty = TmpARem + TmpAnewQty
                            TmpAQty = 1
                        Else
                            TmpADiff = TmpARemQty + TmpAnewQty
                            TmpARemQty = TmpADiff
                        End If
                        If TmpARemQty < 0 Then
                            ListArray(lc) = FormatDecimal(TmpARemQty * -1, 2)
                            lc = lc + 1
                        Else
                            ListArray(lc) = FormatDecimal(TmpARemQty, 2)
                            lc = lc + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rsmix.Fields("tlaqty1").Value) Then ListArray(lc) = FormatDecimal(TmpBBDft / rsmix.Fields("tlaqty1").Value, 2)
                            lc = lc + 1
                        End If

                        If Not IsDBNull(rsmix.Fields("sunit").Value) Then
                            ListArray(lc) = rsmix.Fields("sunit").Value
                        End If
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        If rsmix.Fields("sqty1").Value < 0 Then
                            ListArray(lc) = FormatDecimal(rsmix.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("sqty1").Value * -1), 2)
                            lc = lc + 1
                        Else
                            ListArray(lc) = FormatDecimal((rsmix.Fields("sqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("sqty1").Value), 2)
                            lc = lc + 1
                        End If

                        If IsDBNull(rsmix.Fields("tlsqty1").Value) Then
                            TmpSRem = 0
                        Else
                            TmpSRem = rsmix.Fields("tlsqty1").Value
                        End If
                        Dim TmpSnewQty As Double = 0.0
                        TmpSnewQty = rsmix.Fields("sqty1").Value * -1

                        ' Sub-unit balance, seeded from tlsqty1 and moved by sqty1 in the same way
                        ' as the main-unit balance.
                        If TmpSQty = 0 Then
                            TmpSRemQty = TmpSRem + TmpSnewQty
                            TmpSQty = 1
                        Else
                            TmpSDiff = TmpSRemQty + TmpSnewQty
                            TmpSRemQty = TmpSDiff
                        End If
                        If TmpSRemQty < 0 Then
                            ListArray(lc) = FormatDecimal(TmpSRemQty * -1, 2)
                            lc = lc + 1
                        Else
                            ListArray(lc) = FormatDecimal(TmpSRemQty, 2)
                            lc = lc + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rsmix.Fields("tlsqty1").Value) Then ListArray(lc) = FormatDecimal(TmpBBDft / rsmix.Fields("tlsqty1").Value, 2)
                            lc = lc + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' The All-layout amount uses the main unit only: price per main unit
                            ' times the signed main balance. For example, tlamt 2000, tlmqty1 100
                            ' and balance 70 give 1400.00. A blank footer entry is still set to 0
                            ' when tlmqty1 is NULL, but the sum is added only when tlmqty1 is
                            ' present.
                            If Not IsDBNull(rsmix.Fields("tlmqty1").Value) Then ListArray(lc) = FormatDecimal(((TmpBBDft / rsmix.Fields("tlmqty1").Value) * TmpMRemQty), 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            If Not IsDBNull(rsmix.Fields("tlmqty1").Value) Then Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl((TmpBBDft / rsmix.Fields("tlmqty1").Value) * TmpMRemQty), 2)
                            lc = lc + 1
                        End If
                    Else
                        ' Single-unit method-2 rows fill the same unit, ordered, adjusted and
                        ' pending order as the header, with ordered left blank.
                        If Not IsDBNull(rsmix.Fields("unit").Value) Then
                            ListArray(lc) = rsmix.Fields("unit").Value
                        End If
                        lc = lc + 1
                        ListArray(lc) = ""
                        lc = lc + 1
                        If rsmix.Fields("qty1").Value < 0 Then
                            ListArray(lc) = FormatDecimal(rsmix.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("qty1").Value * -1), 2)
                            lc = lc + 1
                        Else
                            ListArray(lc) = FormatDecimal((rsmix.Fields("qty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(rsmix.Fields("qty1").Value), 2)
                            lc = lc + 1
                        End If


                        ' TmpBRemQty is reloaded from tlqty1 on every row but only read on the
                        ' first method-2 row, when the balance is seeded.
                        If IsDBNull(rsmix.Fields("tlqty1").Value) Then
                            TmpBRemQty = 0
                        Else
                            TmpBRemQty = rsmix.Fields("tlqty1").Value
                        End If

                        ' Single-unit balance: the first row sets TmpBDiff = tlqty1 - qty1, and
                        ' each later row subtracts its own qty1. For example, tlqty1 = 100 and
                        ' qty1 = 30 give 70, then qty1 = 20 gives 50. This is the same arithmetic
                        ' as the All layout's add-the-negation form.
                        If TmpBQty = 0 Then
                            TmpBDiff = TmpBRemQty - (rsmix.Fields("qty1").Value)
                            TmpBQty = 1
                        Else
                            tmp_NewQty = TmpBDiff - (rsmix.Fields("qty1").Value)
                            TmpBDiff = tmp_NewQty
                        End If
                        ' Here pending is shown and totalled as an absolute value, so the footer
                        ' sums each row's running balance.
                        If TmpBDiff < 0 Then
                            ListArray(lc) = FormatDecimal(TmpBDiff * -1, 2)

                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + TmpBDiff * -1, 2)
                            lc = lc + 1
                        Else
                            ListArray(lc) = FormatDecimal(TmpBDiff, 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + TmpBDiff, 2)
                            lc = lc + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' Price is tlamt over tlqty1, and the amount is that price times the
                            ' signed balance. A negative balance therefore gives a negative amount
                            ' while the pending cell shows it as positive.
                            If Not IsDBNull(rsmix.Fields("tlqty1").Value) Then ListArray(lc) = FormatDecimal(TmpBBDft / rsmix.Fields("tlqty1").Value, 2)
                            lc = lc + 1

                            If Not IsDBNull(rsmix.Fields("tlqty1").Value) Then ListArray(lc) = FormatDecimal((((TmpBBDft / rsmix.Fields("tlqty1").Value) * TmpBDiff)), 2)
                            If Len(Trim(Throw_Total_Footer(lc))) = 0 Then
                                Throw_Total_Footer(lc) = 0
                            End If
                            If Not IsDBNull(rsmix.Fields("tlqty1").Value) Then Throw_Total_Footer(lc) = FormatDecimal(Throw_Total_Footer(lc) + CDbl(((TmpBBDft / rsmix.Fields("tlqty1").Value) * TmpBDiff)), 2)

                            lc = lc + 1
                        End If
                    End If
                    ls = New ListViewItem(ListArray)
                    ls.Tag = rsmix.Fields("vchcode").Value & ";" & rsmix.Fields("series").Value & ";" & rsmix.Fields("vchtype").Value & ";"

                    MastList.Items.Add(ls)
                End If
                rsmix.MoveNext()
            End While
            ' Closed whether the loop reached EOF or left on abort.
            rsmix.Close()
        End If

        ' Reached from both branches. The list presentation is set, tmpentercnt and reportAbort
        ' are set to True, and the progress bar is hidden; DoEvents then lets the form repaint
        ' before control returns.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
