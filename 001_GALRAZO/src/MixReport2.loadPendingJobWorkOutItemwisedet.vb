' Fills a ListView with the report titled "Pending Job Work In Item-Wise Details" for one item,
' one name resolved to mastercode2, one job id, one reference code and one record type. It builds
' the columns from the unit-mode and price filters. It then builds one SQL UNION ALL of order rows
' (method=1) and adjustment rows (method=2) and walks the sorted recordset, adding one list row
' per record. Order rows show item-wide ordered quantities and a rate. Adjustment rows show the
' adjusted quantity and a pending balance that is carried in local accumulators across the whole
' result. Column totals build up in the caller's Throw_Total_Footer array, at the same index as
' each list column. Reload and abort state pass to and from the caller through ByRef arguments and
' AppGlobals flags.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the name matched to mastercode2, 1 the job id, 2 the
    ''' item name, 3 and 4 the from and to dates, 5 "Due" to filter on the due date, 6 the unit mode
    ''' ("All", "Main", "Alternate" or "Sub"), 7 "Y" for price and amount columns, and 8 and 9 the
    ''' reference code and record type as whole numbers. ReportReload is written back to the caller,
    ''' so the RefreshReport and ReportReload pair decides whether the next call reloads or stops.
    ''' </summary>
    Public Sub loadPendingJobWorkOutItemwisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpctr1 As Integer
        ' With RefreshReport checked and a load already done (ReportReload True), no query runs.
        ' The call only raises the abort flag and hides the progress bar, and the shared tail
        ' below still applies the list view settings.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' Application.DoEvents lets the hidden progress bar repaint before the tail runs.
            AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Marks the report as loaded, so a later call with RefreshReport checked takes the
            ' abort branch instead of rebuilding.
            ReportReload = True
            ' This voucher type list goes into every IN (...) filter of the order half and of the
            ' item-wide totals. Changing it changes both which order rows appear and the totals
            ' that seed the pending balance.
            Dim vchtyps As String = "11,4,39"
            LableHading.Text = "Pending Job Work In Item-Wise Details"
            ' Both items and columns are cleared because the column set differs between unit
            ' modes, and stale columns would not line up with the result indexes filled in the
            ' loop.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clearheaderlables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clearheaderlables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first six columns are the same in every mode and match result indexes 0 to 5.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "All" mode, main, alternate and sub units each get a group of unit, ordered,
            ' adjusted and pending columns. With price flag "Y", each group gains a Price column
            ' and the sub group also gains Amount, for 22 columns: for example Main Pending Qty at
            ' index 9 and Amount at 21.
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
                ' Any other unit mode shows one group at indexes 6 to 9, plus Price at 10 and
                ' Amount at 11 when the price flag is "Y". The loop's pp cursor must step through
                ' exactly this layout.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The date-range header follows the company's date style: GetCustomDate when it is
            ' CompDateType_CHRISTIAN, otherwise dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompDateType_CHRISTIAN Then
                Lbl_Header2.Text = "From : " & GetCustomDate(ReportFilters.Item(3)) & " To : " & GetCustomDate(ReportFilters.Item(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' Only the item name is shown in the headers; the other filters shape the query but
            ' are not displayed.
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            ' CLng followed by CStr puts the reference code and record type into the SQL text as
            ' bare integers. A value CLng cannot convert raises an exception before any query is
            ' built.
            Dim refCodeFilter As String = CStr(CLng(ReportFilters.Item(8)))
            Dim recTypeFilter As String = CStr(CLng(ReportFilters.Item(9)))
            Dim DateCondition As String = ""
            ' DateCondition goes into every correlated subquery, so the summed totals cover the
            ' same date window as the outer rows. "Due" switches both to duedated; otherwise dated
            ' is used. The bounds are inclusive and are compared as the values funcjulianstartdate
            ' returns.
            If ReportFilters.Item(5) = "Due" Then
                DateCondition = " and ip.duedated>=" & funcjulianstartdate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedated<=" & funcjulianstartdate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                DateCondition = " and ip.dated>=" & funcjulianstartdate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & funcjulianstartdate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' Holds one slot per possible column. Only indexes 0 to 37 are reset per row, which
            ' covers the widest layout of 22 columns.
            Dim result(0 To 40) As String
            Dim rowno As Long = -1
            Dim Sqlstring As String = ""
            ' First half of the union: order rows (method=1). Series, item name and the
            ' Particulars name (pname) come from scalar lookups on tran1 and master1, keyed by the
            ' row's vchcode and master codes.
            Sqlstring = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            Sqlstring += "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' These quantity sums match only on item, record type, reference code and the date
                ' window, not on vchcode, so every order row of the item shows the same item-wide
                ' ordered total. The tl and p columns are zero placeholders so both halves of the
                ' union have matching columns.
                Sqlstring &= " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The main, alternate and sub unit names (munit, aunit, sunit) are the master1
                ' names whose code is held in the item record's v1, v4 and v8 column respectively.
                Sqlstring += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                ' Alternate and sub quantities follow the same pattern as the main quantity, using
                ' v8 with v6 and v13 with v11, each sum multiplied by the second column.
                Sqlstring &= " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                Sqlstring += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                Sqlstring &= " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                Sqlstring += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' The single-unit modes reuse the same expressions but alias them qty1, tlqty1,
                ' pqty1 and unit, so the loop reads one set of column names for Main, Alternate
                ' and Sub.
                Sqlstring &= " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as qty1,0 as tlqty1,0 as pqty1,"
                Sqlstring += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                Sqlstring &= " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as qty1,0 as tlqty1,0 as pqty1,"
                Sqlstring += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                Sqlstring &= " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as qty1,0 as tlqty1,0 as pqty1,"
                Sqlstring += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If
            ' amt is the item-wide order amount from v15+v18. The loop takes its absolute value as
            ' ItemAmt for the order-row rate.
            Sqlstring &= " (select sum(v15+v18) from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as amt,0 as tlamt"
            ' The outer filter repeats the date window on the unaliased table, choosing duedated
            ' or dated with the same inclusive bounds as DateCondition.
            If ReportFilters.Item(5) = "Due" Then
                Sqlstring &= "  from vchjobdetails where  method=1 and rectype = " & recTypeFilter & "  and vchtype in(" & vchtyps & ")  and duedated>=" & funcjulianstartdate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & funcjulianstartdate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Sqlstring &= "  from vchjobdetails where  method=1 and rectype = " & recTypeFilter & "  and vchtype in(" & vchtyps & ")  and dated>=" & funcjulianstartdate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & funcjulianstartdate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' MasterData.MasterName2Code turns the item and name filters into master codes. The 6
            ' passed for the item matches the mastertype=6 test used in the unit lookups.
            Sqlstring &= " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            Sqlstring &= " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            ' Single quotes in the job id are doubled so the value stays inside its SQL string
            ' literal. The trailing & "" turns a Nothing item into an empty string before Replace.
            Sqlstring &= " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & refCodeFilter & "  and rectype = " & recTypeFilter & ""
            ' Only order rows whose voucher appears in tran1 with matissrectype 4 or 3 are listed.
            ' The adjustment half has neither this restriction nor the voucher type list.
            Sqlstring &= " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3))"
            ' Grouping on every plain column collapses repeated detail lines of one voucher into a
            ' single report row.
            Sqlstring &= " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype  "

            ' UNION ALL keeps rows from both halves as they are. The two selects must keep the
            ' same column order and count.
            Sqlstring &= " union all "
            Sqlstring &= " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            Sqlstring &= "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' Adjustment quantities are summed for the same voucher only (ip.vchcode is
                ' matched) and negated, so the loop receives the sign-flipped per-voucher sum.
                Sqlstring &= " (select sum(v3+(v17*-1))*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2 " & DateCondition & ") as mqty1,"
                ' tlmqty1 repeats the item-wide order total from the first half. The loop uses it
                ' only to seed the first pending balance and as the divisor for the rate.
                Sqlstring &= " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as tlmqty1,"
                ' pmqty1 sums the voucher's lines for this item without method or date filters.
                Sqlstring &= " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pmqty1,"
                Sqlstring &= "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                Sqlstring &= " (select sum(v8+(v17*-1))*v6*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2 " & DateCondition & ") as aqty1,"
                Sqlstring &= " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as tlaqty1,"
                Sqlstring &= " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as paqty1,"
                Sqlstring &= "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                Sqlstring &= " (select sum(v13+(v17*-1))*v11*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2 " & DateCondition & ") as sqty1,"
                Sqlstring &= " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as tlsqty1,"
                Sqlstring &= " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as psqty1,"
                Sqlstring &= "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                Sqlstring &= " (select sum(v3+(v17*-1))*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2 " & DateCondition & ") as qty1,"
                Sqlstring &= " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as tlqty1,"
                Sqlstring &= " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                Sqlstring &= "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                Sqlstring &= " (select sum(v8+(v17*-1))*v6*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2 " & DateCondition & ") as qty1,"
                Sqlstring &= " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as tlqty1,"
                Sqlstring &= " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                Sqlstring &= "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                Sqlstring &= " (select sum(v13+(v17*-1))*v11*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2 " & DateCondition & ") as qty1,"
                Sqlstring &= " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as tlqty1,"
                Sqlstring &= " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & ") as pqty1,"
                Sqlstring &= "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If
            ' Here amt is the voucher's negated adjustment amount. tlamt is the item-wide order
            ' amount that sets the rate on adjustment rows.
            Sqlstring &= " (select sum(v15+v18)*-1 from vchjobdetails as ip where ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=2 " & DateCondition & ") as amt,"
            Sqlstring &= " (select sum(v15+v18) from vchjobdetails as ip where ip.vchtype in(" & vchtyps & ")  and ip.rectype = " & recTypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & refCodeFilter & "  and ip.method=1 " & DateCondition & ") as tlamt"
            If ReportFilters.Item(5) = "Due" Then
                ' Adjustment rows are filtered by method, record type, date window, item, name,
                ' job id and reference code, but not by voucher type.
                Sqlstring &= "  from vchjobdetails where method=2 and rectype = " & recTypeFilter & "  and duedated>=" & funcjulianstartdate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & funcjulianstartdate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Sqlstring &= "  from vchjobdetails where method=2 and rectype = " & recTypeFilter & " and dated>=" & funcjulianstartdate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & funcjulianstartdate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            Sqlstring &= " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            Sqlstring &= " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            Sqlstring &= " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & refCodeFilter & "  and rectype = " & recTypeFilter & ""
            ' Rows are sorted by date, job id and method, so on a shared date an order row (method
            ' 1) comes before the adjustments. The running pending balance in the loop depends on
            ' this order.
            Sqlstring &= " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype order by dated,jobid,method"
            ' total1 and total2 (single-unit modes) and the MCur/Mprev, ACur/Aprev and SCur/Sprev
            ' pairs ("All" mode) carry the pending balance from one adjustment row to the next.
            ' The flags switch from seeding to adding after the first adjustment row. They live
            ' for the whole call, so the balance is not reset per voucher or per job id.
            Dim total2 As Double = 0
            Dim total1 As Double = 0
            Dim total3 As Double = 0
            Dim prevQty As Double = 0
            Dim Tprev As Double = 0
            Dim ItemAmt As Double = 0
            Dim Mprev As Double = 0
            Dim MCur As Double = 0
            Dim Mtotal4 As Double = 0
            Dim prevQty1 As Double = 0
            Dim Aprev As Double = 0
            Dim ACur As Double = 0
            Dim Atotal4 As Double = 0
            Dim AprevQty As Double = 0
            Dim Sprev As Double = 0
            Dim SCur As Double = 0
            Dim Stotal4 As Double = 0
            Dim SprevQty As Double = 0
            'Query Execution And Header Insertion
            Dim RSet As New ADODB.Recordset
            ' The query runs once, and each record becomes exactly one list row: either an order
            ' row or an adjustment row.
            RSet = QueryExecutor.RunSqlQueryReturn(Sqlstring, 1)
            ' tmpctr1 is the 1-based number of the record being processed, used for the progress
            ' bar.
            tmpctr1 = 1
            While RSet.EOF = False
                ' The loop stops at the first record seen with AppGlobals.reportAbort True. This
                ' method only ever sets the flag to True, so it must be False on entry for any
                ' rows to load.
                If AppGlobals.reportAbort Then Exit While
                ' Percent done is taken from the record position; for example, record 5 of 20 sets
                ' the bar to 25.
                PrgressBar.Value = CInt(tmpctr1 / RSet.RecordCount * 100)
                tmpctr1 = tmpctr1 + 1
                ' Slots are cleared on every row so that columns not set for this record show
                ' blank rather than values from the previous record.
                result(0) = ""
                result(1) = ""
                result(2) = ""
                result(3) = ""
                result(4) = ""
                result(5) = ""
                result(6) = ""
                result(7) = ""
                result(8) = ""
                result(9) = ""
                result(10) = ""
                result(11) = ""
                result(12) = ""
                result(13) = ""
                result(14) = ""
                result(15) = ""
                result(16) = ""
                result(17) = ""
                result(18) = ""
                result(19) = ""
                result(20) = ""
                result(21) = ""
                result(22) = ""
                result(23) = ""
                result(24) = ""
                result(25) = ""
                result(26) = ""
                result(27) = ""
                result(28) = ""
                result(29) = ""
                result(30) = ""
                result(31) = ""
                result(32) = ""
                result(33) = ""
                result(34) = ""
                result(35) = ""
                result(36) = ""
                result(37) = ""
                ' pp is the column cursor. Every branch advances it once per column added in the
                ' header layout, so result(pp) and Throw_Total_Footer(pp) address the same list
                ' column.
                Dim pp As Integer = 0
                ' Order rows (method 1) fill the ordered-quantity columns and leave the adjusted
                ' and pending columns blank.
                If RSet("method").Value = 1 Then
                    ' A NULL amount counts as 0 and a negative one is made positive, so ItemAmt is
                    ' never negative.
                    If IsDBNull(RSet("amt").Value) Then
                        ItemAmt = 0
                    Else
                        If RSet("amt").Value < 0 Then
                            ItemAmt = RSet("amt").Value * -1
                        Else
                            ItemAmt = RSet("amt").Value
                        End If
                    End If
                    ' The Ref. No. column shows the job id.
                    result(pp) = RSet("jobid").Value
                    pp = pp + 1
                    ' Both dates follow the same company date style as the header.
                    If AppGlobals.Comp_CompanyDateType = CompDateType_CHRISTIAN Then
                        result(pp) = GetCustomDate(RSet("dated").Value)
                    Else
                        result(pp) = Format(RSet("dated").Value, "dd-MM-yyyy")
                    End If
                    pp = pp + 1
                    If AppGlobals.Comp_CompanyDateType = CompDateType_CHRISTIAN Then
                        result(pp) = GetCustomDate(RSet("duedated").Value)
                    Else
                        result(pp) = Format(RSet("duedated").Value, "dd-MM-yyyy")
                    End If
                    pp = pp + 1
                    result(pp) = Trim(RSet("vchno").Value)
                    pp = pp + 1
                    ' The voucher type code is shown as its short name from MasterData.
                    result(pp) = MasterData.Vchtype2ShortName(RSet("vchtype").Value)
                    pp = pp + 1
                    result(pp) = RSet("pname").Value
                    pp = pp + 1
                    If ReportFilters.Item(6) = "All" Then
                        ' A NULL unit leaves the slot blank, but pp still advances so later
                        ' columns keep their positions.
                        If Not IsDBNull(RSet("munit").Value) Then
                            result(pp) = RSet("munit").Value
                        End If
                        pp = pp + 1
                        result(pp) = FormatDecimal(RSet("mqty1").Value, 2)
                        ' A blank footer entry is seeded with 0 so that the String + Double
                        ' addition below is numeric. Each total is stored back through
                        ' FormatDecimal with 2 decimals; for example, 12.5 and then 7.5 build up
                        ' to 20.
                        If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                            Throw_Total_Footer(pp) = 0
                        End If
                        Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("mqty1").Value), 2)
                        pp = pp + 1
                        ' The adjusted and pending columns stay blank on order rows.
                        result(pp) = ""
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        ' The order-row price is the item-wide amount divided by this unit's
                        ' ordered total; for example, ItemAmt 500 over mqty1 100 gives 5.00. The
                        ' same ItemAmt is divided by aqty1 and sqty1 for the other units.
                        If ReportFilters.Item(7) = "Y" Then
                            result(pp) = FormatDecimal(ItemAmt / RSet("mqty1").Value, 2)
                            pp = pp + 1
                        End If
                        If Not IsDBNull(RSet("aunit").Value) Then
                            result(pp) = RSet("aunit").Value
                        End If
                        pp = pp + 1
                        result(pp) = FormatDecimal(RSet("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                            Throw_Total_Footer(pp) = 0
                        End If
                        Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("aqty1").Value), 2)
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        If ReportFilters.Item(7) = "Y" Then
                            result(pp) = FormatDecimal(ItemAmt / RSet("aqty1").Value, 2)
                            pp = pp + 1
                        End If
                        If Not IsDBNull(RSet("sunit").Value) Then
                            result(pp) = RSet("sunit").Value
                        End If
                        pp = pp + 1
                        result(pp) = FormatDecimal(RSet("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                            Throw_Total_Footer(pp) = 0
                        End If
                        Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("sqty1").Value), 2)
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        If ReportFilters.Item(7) = "Y" Then
                            result(pp) = FormatDecimal(ItemAmt / RSet("sqty1").Value, 2)
                            pp = pp + 1
                            ' The Amount column and its footer total carry ItemAmt itself. In
                            ' "All" mode it appears once, after the sub unit price.
                            result(pp) = FormatDecimal(ItemAmt, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + ItemAmt, 2)
                            pp = pp + 1
                        End If
                    Else
                        ' The single-unit modes read the qty1 and unit aliases and fill indexes 6
                        ' to 11.
                        If Not IsDBNull(RSet("unit").Value) Then
                            result(pp) = RSet("unit").Value
                        End If
                        pp = pp + 1
                        result(pp) = FormatDecimal(RSet("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                            Throw_Total_Footer(pp) = 0
                        End If
                        Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("qty1").Value), 2)
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        If ReportFilters.Item(7) = "Y" Then
                            result(pp) = FormatDecimal(ItemAmt / RSet("qty1").Value, 2)
                            pp = pp + 1
                            result(pp) = FormatDecimal(ItemAmt, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + ItemAmt, 2)
                            pp = pp + 1
                        End If
                    End If
                    Dim lvi As ListViewItem
                    lvi = New ListViewItem(result)
                    ' The row tag holds vchcode, series and voucher type, each followed by a
                    ' semicolon.
                    lvi.Tag = RSet("vchcode").Value & ";" & RSet("series").Value & ";" & RSet("vchtype").Value & ";"
                    MastList.Items.Add(lvi)
                Else
                    ' Tprev is the absolute item-wide order amount. NULL gives 0, which makes the
                    ' adjustment-row price and amount 0.
                    If IsDBNull(RSet("tlamt").Value) Then
                        Tprev = 0
                    Else
                        If RSet("tlamt").Value < 0 Then
                            Tprev = RSet("tlamt").Value * -1
                        Else
                            Tprev = RSet("tlamt").Value
                        End If
                    End If
                    result(pp) = RSet("jobid").Value
                    pp = pp + 1
                    If AppGlobals.Comp_CompanyDateType = CompDateType_CHRISTIAN Then
                        result(pp) = GetCustomDate(RSet("dated").Value)
                    Else
                        result(pp) = Format(RSet("dated").Value, "dd-MM-yyyy")
                    End If
                    pp = pp + 1
                    If AppGlobals.Comp_CompanyDateType = CompDateType_CHRISTIAN Then
                        result(pp) = GetCustomDate(RSet("duedated").Value)
                    Else
                        result(pp) = Format(RSet("duedated").Value, "dd-MM-yyyy")
                    End If
                    pp = pp + 1
                    result(pp) = Trim(RSet("vchno").Value)
                    pp = pp + 1
                    result(pp) = MasterData.Vchtype2ShortName(RSet("vchtype").Value)
                    pp = pp + 1
                    result(pp) = RSet("pname").Value
                    pp = pp + 1
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(RSet("munit").Value) Then
                            result(pp) = RSet("munit").Value
                        End If
                        pp = pp + 1
                        ' This blank sits in the ordered-quantity column, so the adjusted quantity
                        ' lands one column to the right.
                        result(pp) = ""
                        pp = pp + 1
                        ' The adjusted quantity is shown and totalled as a magnitude, whichever
                        ' sign the query returned.
                        If RSet("mqty1").Value < 0 Then
                            result(pp) = FormatDecimal(RSet("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("mqty1").Value * -1), 2)
                            pp = pp + 1
                        Else
                            result(pp) = FormatDecimal(RSet("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("mqty1").Value), 2)
                            pp = pp + 1
                        End If
                        ' prevQty1 is the item-wide main ordered total. It matters only on the
                        ' first adjustment row, where it seeds the balance.
                        If IsDBNull(RSet("tlmqty1").Value) Then
                            prevQty1 = 0
                        Else
                            prevQty1 = RSet("tlmqty1").Value
                        End If
                        ' The sign-flipped value is assigned back to the recordset field so the
                        ' balance arithmetic below uses it; for example, a query value of 30
                        ' becomes -30.
                        RSet("mqty1").Value = RSet("mqty1").Value * -1
                        ' The first adjustment row starts the balance from the order total plus
                        ' the flipped quantity, and later rows add their flipped quantity to the
                        ' carried balance. Example: tlmqty1 100 and mqty1 30 give 100 + (-30) =
                        ' 70; a next row with mqty1 20 gives 70 + (-20) = 50.
                        If MCur = 0 Then
                            Mprev = prevQty1 + RSet("mqty1").Value
                            MCur = 1
                        Else
                            Mtotal4 = Mprev + RSet("mqty1").Value
                            Mprev = Mtotal4
                        End If
                        ' The pending balance is shown as a magnitude. In "All" mode it is not
                        ' added to any footer total.
                        If Mprev < 0 Then
                            result(pp) = FormatDecimal(Mprev * -1, 2)
                            pp = pp + 1
                        Else
                            result(pp) = FormatDecimal(Mprev, 2)
                            pp = pp + 1
                        End If
                        ' The adjustment-row price is Tprev divided by the item-wide ordered total
                        ' for this unit; for example, 500 / 100 = 5.00. It stays blank when that
                        ' total is NULL, but pp still advances.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(RSet("tlmqty1").Value) Then result(pp) = FormatDecimal(Tprev / RSet("tlmqty1").Value, 2)
                            pp = pp + 1
                        End If
                        If Not IsDBNull(RSet("aunit").Value) Then
                            result(pp) = RSet("aunit").Value
                        End If
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        If RSet("aqty1").Value < 0 Then
                            result(pp) = FormatDecimal(RSet("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("aqty1").Value * -1), 2)
                            pp = pp + 1
                        Else
                            result(pp) = FormatDecimal(RSet("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("aqty1").Value), 2)
                            pp = pp + 1
                        End If
                        If IsDBNull(RSet("tlaqty1").Value) Then
                            AprevQty = 0
                        Else
                            AprevQty = RSet("tlaqty1").Value
                        End If
                        ' The alternate balance follows the same seed-then-add steps, using
                        ' AprevQty, ACur and Aprev.
                        RSet("aqty1").Value = RSet("aqty1").Value * -1
                        If ACur = 0 Then
                            Aprev = AprevQty + RSet("aqty1").Value
                            ACur = 1
                        Else
                            Atotal4 = Aprev + RSet("aqty1").Value
                            Aprev = Atotal4
                        End If
                        If Aprev < 0 Then
                            result(pp) = FormatDecimal(Aprev * -1, 2)
                            pp = pp + 1
                        Else
                            result(pp) = FormatDecimal(Aprev, 2)
                            pp = pp + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(RSet("tlaqty1").Value) Then result(pp) = FormatDecimal(Tprev / RSet("tlaqty1").Value, 2)
                            pp = pp + 1
                        End If
                        If Not IsDBNull(RSet("sunit").Value) Then
                            result(pp) = RSet("sunit").Value
                        End If
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        If RSet("sqty1").Value < 0 Then
                            result(pp) = FormatDecimal(RSet("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("sqty1").Value * -1), 2)
                            pp = pp + 1
                        Else
                            result(pp) = FormatDecimal(RSet("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("sqty1").Value), 2)
                            pp = pp + 1
                        End If
                        If IsDBNull(RSet("tlsqty1").Value) Then
                            SprevQty = 0
                        Else
                            SprevQty = RSet("tlsqty1").Value
                        End If
                        ' The sub balance uses SprevQty, SCur and Sprev in the same way.
                        RSet("sqty1").Value = RSet("sqty1").Value * -1
                        If SCur = 0 Then
                            Sprev = SprevQty + RSet("sqty1").Value
                            SCur = 1
                        Else
                            Stotal4 = Sprev + RSet("sqty1").Value
                            Sprev = Stotal4
                        End If
                        If Sprev < 0 Then
                            result(pp) = FormatDecimal(Sprev * -1, 2)
                            pp = pp + 1
                        Else
                            result(pp) = FormatDecimal(Sprev, 2)
                            pp = pp + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(RSet("tlsqty1").Value) Then result(pp) = FormatDecimal(Tprev / RSet("tlsqty1").Value, 2)
                            pp = pp + 1
                            ' The Amount column values the remaining main-unit balance at the
                            ' main-unit rate, (Tprev / tlmqty1) * Mprev; for example, 5.00 * 70 =
                            ' 350.00. This uses the signed Mprev, not the magnitude shown in the
                            ' pending column.
                            If Not IsDBNull(RSet("tlmqty1").Value) Then result(pp) = FormatDecimal((Tprev / RSet("tlmqty1").Value) * Mprev, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            If Not IsDBNull(RSet("tlmqty1").Value) Then Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl((Tprev / RSet("tlmqty1").Value) * Mprev), 2)
                            pp = pp + 1
                        End If
                    Else
                        If Not IsDBNull(RSet("unit").Value) Then
                            result(pp) = RSet("unit").Value
                        End If
                        pp = pp + 1
                        result(pp) = ""
                        pp = pp + 1
                        ' In the single-unit modes, the adjusted quantity is also shown as a
                        ' magnitude.
                        If RSet("qty1").Value < 0 Then
                            result(pp) = FormatDecimal(RSet("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("qty1").Value * -1), 2)
                            pp = pp + 1
                        Else
                            result(pp) = FormatDecimal(RSet("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(RSet("qty1").Value), 2)
                            pp = pp + 1
                        End If
                        ' prevQty is the item-wide ordered total for the chosen unit, used only to
                        ' seed the first balance.
                        If IsDBNull(RSet("tlqty1").Value) Then
                            prevQty = 0
                        Else
                            prevQty = RSet("tlqty1").Value
                        End If
                        ' Here the query value is subtracted instead of being flipped first, which
                        ' gives the same figures as the "All" branch: tlqty1 100 and qty1 30 give
                        ' 70, then qty1 20 gives 50.
                        If total1 = 0 Then
                            total2 = prevQty - RSet("qty1").Value
                            total1 = 1
                        Else
                            total3 = total2 - RSet("qty1").Value
                            total2 = total3
                        End If
                        ' Unlike "All" mode, the pending magnitude of each adjustment row is also
                        ' added to the Pending Qty footer total.
                        If total2 < 0 Then
                            result(pp) = FormatDecimal(total2 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(total2 * -1), 2)
                            pp = pp + 1
                        Else
                            result(pp) = FormatDecimal(total2, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl(total2), 2)
                            pp = pp + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' The rate is the item-wide order amount over the item-wide ordered
                            ' total for the chosen unit.
                            If Not IsDBNull(RSet("tlqty1").Value) Then result(pp) = FormatDecimal(Tprev / RSet("tlqty1").Value, 2)
                            pp = pp + 1
                            ' Amount is the rate times the signed balance total2; for example,
                            ' 5.00 * 50 = 250.00.
                            If Not IsDBNull(RSet("tlqty1").Value) Then result(pp) = FormatDecimal((Tprev / RSet("tlqty1").Value) * total2, 2)
                            If Len(Trim(Throw_Total_Footer(pp))) = 0 Then
                                Throw_Total_Footer(pp) = 0
                            End If
                            If Not IsDBNull(RSet("tlqty1").Value) Then Throw_Total_Footer(pp) = FormatDecimal(Throw_Total_Footer(pp) + CDbl((Tprev / RSet("tlqty1").Value) * total2), 2)
                            pp = pp + 1
                        End If
                    End If
                    Dim lvi As ListViewItem
                    lvi = New ListViewItem(result)
                    lvi.Tag = RSet("vchcode").Value & ";" & RSet("series").Value & ";" & RSet("vchtype").Value & ";"
                    MastList.Items.Add(lvi)
                End If
                RSet.MoveNext()
            End While
            ' Reached whether the loop ran to EOF or left early on the abort flag.
            RSet.Close()
        End If

        ' These view settings run in both branches, including the abort branch where no rows were
        ' loaded.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' Every call ends with the abort flag raised, so the next load needs it cleared again
        ' before its loop can add rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub
End Class
