' Builds a pending job-work-out report for one party, one item and one order reference into a
' ListView. The column layout depends on the unit mode and on whether prices are shown.
' ReportFilters is turned into a UNION ALL query: its first half returns order rows (method 1) and
' its second half adjustment rows (method 2). The query runs through QueryExecutor, and the loop
' walks the recordset in date order. Order rows show ordered quantities, while adjustment rows
' show each adjustment and a running pending balance carried across rows. Column totals accumulate
' into Throw_Total_Footer by column index.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters positions read here are: 0 party name, 1 order reference, 2 item name, 3 and 4
    ''' the date window, 5 "Due" to filter on due date instead of voucher date, 6 unit mode (All,
    ''' Main, Alternate or Sub), 7 "Y" to add price and amount columns, 8 the numeric reference
    ''' code, and 10 "Raw Material" to read vchjobdetails instead of vchitemref. ReportReload is
    ''' written back to the caller. Throw_Total_Footer is indexed by column position, up to index 21
    ''' in the widest layout.
    ''' </summary>
    Public Sub loadPendingJobWorkOutPartywiseOrderdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim vchtype As String
        Dim docode As Long
        '
        ' ---- If refresh reports is checked then abort this function
        '
        If RefreshReport.Checked And ReportReload = True Then
            ' This skip path is reached when the refresh box is checked and ReportReload is
            ' already True from an earlier run, because the run path below sets ReportReload and
            ' passes it back by reference. The list keeps its previous columns and rows; only the
            ' globals and the progress bar change.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the progress bar hide before control falls through to the list
            ' settings at the end of the method, which run on this path too.
            Application.DoEvents()
        Else
            '
            ' ---- If refresh reports is not checked then run
            '
            ReportReload = True
            ' Comma list of voucher types, pasted verbatim into the IN clauses of the order-side
            ' queries and subqueries. ReportReload is already True by this point, so the caller
            ' sees the report as loaded even if the query returns no rows.
            vchtype = "11,4,13,39"
            LableHading.Text = "Pending Job Work Out Party wise Order details"
            ' Columns are cleared along with rows because the column set depends on
            ' ReportFilters(6) and ReportFilters(7) and can differ from the previous run. Refresh
            ' repaints the empty list before the query starts.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer is handed over here, before the loop adds row figures onto
            ' whatever each entry holds; an empty entry is treated as zero.
            Call Reset_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call Reset_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            '
            ' --- Create columns depending upon params
            '
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' Indexes 0 to 5 (reference, date, due date, voucher number, type, item) are shared by
            ' every layout. The row loop writes ArrStrata by the same positions, so any column
            ' added, removed or reordered here needs the matching sno step in both row branches.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' All mode gives each of the main, alternate and sub units a unit, ordered, adjusted
            ' and pending column, plus a price column after each group when ReportFilters(7) is
            ' "Y". With prices that is 22 columns, indexes 0 to 21; without prices it is 18
            ' columns, indexes 0 to 17.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    ' The main price sits at index 10, between the main and alternate groups. The
                    ' loop steps sno past it only under the same "Y" test, which keeps the
                    ' alternate and sub indexes in line with these headers.
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                ' The alternate group starts at index 11 with prices on, and at index 10 without.
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                ' The sub group starts at index 16 with prices on, and at index 14 without.
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    ' One Amount column, index 21, closes the All layout. Adjustment rows fill it
                    ' from the main-unit balance only, and order rows fill it from the order
                    ' value.
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Main, Alternate and Sub modes share one layout: unit at 6, ordered at 7,
                ' adjusted at 8, pending at 9, and price and amount at 10 and 11 when prices are
                ' on. The query selects the chosen unit under the shared names unit, qty1 and
                ' tlqty1, so the loop reads the same fields whichever unit was picked.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            '
            ' ---- Show Date range and Create Queries
            '
            If AppGlobals.Comp_CompanyDateType = CompanyWiseDateType Then
                ' Window dates use the company's own format under the company-wise date type, and
                ' day-month-year otherwise. The row loop makes the same choice for each row's
                ' dates.
                Lbl_Header2.Text = "From : " & FormatDate(CDate(ReportFilters(3))) & " To : " & FormatDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            '
            ' ----- pick records and add to table
            '
            Dim WrkString As String
            ' Row buffer reused for every list row and indexed by column position; its 41 slots
            ' exceed the widest layout of 22 columns. lvitems and sno are likewise reused across
            ' rows.
            Dim ArrStrata(40) As String
            Dim lvitems As ListViewItem
            Dim sno As Integer
            Dim WrkStringMain As String
            docode = -1
            ' WrkStringMain is the date clause appended to every correlated subquery on alias ip,
            ' so each sum covers the same window as the outer rows. With "Due" it tests the due
            ' date, otherwise the voucher date, and both bounds are inclusive.
            If ReportFilters(5) = "Due" Then
                WrkStringMain = " and ip.duedated>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                ' vchitemref calls its due-date column duedate while vchjobdetails uses duedated,
                ' so for the item-reference table the clause text is rewritten. For example, " and
                ' ip.duedated>=" becomes " and ip.duedate>=", and likewise for the upper bound.
                If ReportFilters(10) <> "Raw Material" Then WrkStringMain = Replace(WrkStringMain, "ip.duedated", "ip.duedate")
            Else
                WrkStringMain = " and ip.dated>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Raw Material reads vchjobdetails with record type 800, quantities in v3, v8 and v13
            ' and value in v15. Any other value reads vchitemref with record type 20 and mainqty,
            ' altqty, subqty and amount. Both branches produce the same result columns in the same
            ' order, with vchitemref fields aliased to the vchjobdetails names, so a single loop
            ' reads either.
            If ReportFilters(10) = "Raw Material" Then
                ' First half of a UNION ALL: order rows (method 1) of the listed voucher types.
                ' Series, item name and party name come from scalar subqueries on tran1 and
                ' master1, keyed by the row's own voucher, item and party codes.
                WrkString = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype," &
                "(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                WrkString = WrkString & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters(6) = "All" Then
                    ' Order-side sums are tied to the row only through the item, not its voucher,
                    ' party or jobid. Each one totals every method 1 row of the listed voucher
                    ' types for that item and the reference code in ReportFilters(8) within the
                    ' window. The tl and p columns are literal zeros so this half matches the
                    ' second half column for column, as UNION ALL requires.
                    WrkString = WrkString & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    ' For unit names, the item's master1 row of mastertype 6 holds the main unit
                    ' code in v1, the alternate in v4 and the sub in v8. The outer select turns
                    ' that code into a name.
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                    WrkString = WrkString & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                    WrkString = WrkString & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    ' Single-unit modes alias the chosen quantity and unit as qty1 and unit,
                    ' reading the same column as the matching All-mode group: v3 for Main, v8 for
                    ' Alternate and v13 for Sub.
                    WrkString = WrkString & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    WrkString = WrkString & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    WrkString = WrkString & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                End If
                ' amt is the order value, summed the same way as the quantities. tlamt is zero on
                ' this half, since adjustment rows are the ones priced from it.
                WrkString = WrkString & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as amt,0 as tlamt"
                ' Outer filter of the order half. The date test is written against the table's own
                ' columns rather than through WrkStringMain, because the outer table carries no ip
                ' alias.
                If ReportFilters(5) = "Due" Then
                    WrkString = WrkString & "  from vchjobdetails where  method=1 and rectype in(800)  and vchtype in(" & vchtype &
                    ")  and duedated>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) &
                    "  and duedated<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    WrkString = WrkString & "  from vchjobdetails where  method=1 and rectype in(800)  and vchtype in(" & vchtype &
                    ")  and dated>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) &
                    "  and dated<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                End If
                ' Item and party names become codes through MasterData.MasterName2Code. Together
                ' with the reference test below, the report covers a single item code, party code
                ' and reference, and the loop's running balances rely on this, since they are
                ' never reset between rows.
                WrkString = WrkString & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & "  "
                WrkString = WrkString & " and mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ""
                ' The reference goes inside a quoted SQL literal with each apostrophe doubled, so
                ' a quote in the text does not end the literal. Appending an empty string first
                ' turns a Nothing entry into empty text. The reference code is pasted as a bare
                ' number.
                WrkString = WrkString & " and jobid = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & ReportFilters(8) & "  and rectype in(800)"
                ' Order rows count only for vouchers whose tran1 row has matissrectype 4 or 3, or
                ' matissrectype 12 with type 11. The adjustment half has no such test.
                WrkString = WrkString & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3) or (t.matissrectype=12 and t.type=11))"
                ' Grouping by every selected key column merges repeated detail lines of one
                ' voucher into one output row. The scalar subqueries are then evaluated once per
                ' group.
                WrkString = WrkString & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype"
                WrkString = WrkString & " union all "
                ' Second half: adjustment rows (method 2) of any voucher type. For each unit it
                ' returns three figures: this voucher's adjustment negated, the order total
                ' computed exactly as in the first half, and this voucher's sum over all methods.
                WrkString = WrkString & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype," &
                "(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                WrkString = WrkString & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters(6) = "All" Then
                    ' Correlated on item and voucher, so mqty1 belongs to this adjustment voucher
                    ' only. The loop displays its absolute value and negates it again before
                    ' updating the balance.
                    WrkString = WrkString & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as mqty1,"
                    ' tlmqty1 repeats the first half's order total for the main unit. The loop
                    ' uses it to seed the balance and as the divisor of the main price.
                    WrkString = WrkString & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlmqty1,"
                    ' pmqty1 sums v3 over every method for this voucher, without the method test.
                    WrkString = WrkString & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pmqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                    WrkString = WrkString & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as aqty1,"
                    WrkString = WrkString & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlaqty1,"
                    WrkString = WrkString & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as paqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                    WrkString = WrkString & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as sqty1,"
                    WrkString = WrkString & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlsqty1,"
                    WrkString = WrkString & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as psqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    WrkString = WrkString & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"
                    WrkString = WrkString & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                    WrkString = WrkString & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    WrkString = WrkString & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"
                    WrkString = WrkString & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                    WrkString = WrkString & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    WrkString = WrkString & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"
                    WrkString = WrkString & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                    WrkString = WrkString & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(800)" &
                    "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                    " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
                End If
                ' On this half, amt is the voucher's negated adjustment value and tlamt is the
                ' order value; the loop prices adjustment rows from tlamt.
                WrkString = WrkString & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype in(800)" &
                "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as amt,"
                WrkString = WrkString & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(800)" &
                "  and ip.mastercode1=vchjobdetails.mastercode1  " & WrkStringMain &
                "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlamt"
                ' There is no voucher-type list or tran1 test here, so any voucher that adjusts
                ' this reference under method 2 is listed, within the window on the chosen date
                ' column.
                If ReportFilters(5) = "Due" Then
                    WrkString = WrkString & "  from vchjobdetails where method=2 and rectype in(800)  and duedated>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) &
                    "  and duedated<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    WrkString = WrkString & "  from vchjobdetails where method=2 and rectype in(800) and dated>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) &
                    "  and dated<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                End If
                ' Same item, party and reference filters as the order half, so both halves
                ' describe the same single reference.
                WrkString = WrkString & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & "  "
                WrkString = WrkString & " and mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ""
                WrkString = WrkString & " and jobid = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & ReportFilters(8) & "  and rectype in(800)"
                ' The trailing ORDER BY sorts the whole combined result by date, reference and
                ' method. On a shared date the order row (method 1) therefore comes before its
                ' adjustments (method 2), and the loop accumulates the running balance in exactly
                ' this order.
                WrkString = WrkString & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype order by dated,jobid,method"

            Else
                ' In the vchitemref branch, refno, duedate, itemcode and partycode are aliased to
                ' jobid, duedated, mastercode1 and mastercode2. Record type 20 takes the place of
                ' 800 in every subquery and outer filter.
                WrkString = "select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,vchtype," &
                "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                WrkString = WrkString & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters(6) = "All" Then
                    ' Same shape as the raw-material order half: each sum covers every method 1
                    ' row of the item in the window, not only this voucher.
                    WrkString = WrkString & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                    WrkString = WrkString & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                    WrkString = WrkString & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    WrkString = WrkString & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    WrkString = WrkString & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    WrkString = WrkString & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                ' Order value for the item, summed the same way as the quantities.
                WrkString = WrkString & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as amt,0 as tlamt"
                If ReportFilters(5) = "Due" Then
                    WrkString = WrkString & "  from vchitemref where  method=1 and rectype in(20)  and vchtype in(" & vchtype &
                    ")  and duedate>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) &
                    "  and duedate<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    WrkString = WrkString & "  from vchitemref where  method=1 and rectype in(20)  and vchtype in(" & vchtype &
                    ")  and dated>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) &
                    "  and dated<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                End If
                ' Item, party and reference filters on itemcode, partycode and refno, mirroring
                ' the raw-material branch.
                WrkString = WrkString & " and itemcode = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & "  "
                WrkString = WrkString & " and partycode = " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ""
                WrkString = WrkString & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & ReportFilters(8) & "  and rectype in(20)"
                ' Same tran1 voucher test as the raw-material order half.
                WrkString = WrkString & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3) or (t.matissrectype=12 and t.type=11))"
                WrkString = WrkString & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype"
                WrkString = WrkString & " union all "
                ' Adjustment half for vchitemref, built like the raw-material one: negated
                ' per-voucher sums, order totals, and per-voucher totals over all methods.
                WrkString = WrkString & " select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,vchtype," &
                "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                WrkString = WrkString & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters(6) = "All" Then
                    ' Negated per-voucher main quantity for method 2; the loop negates it back
                    ' before adding it to the balance.
                    WrkString = WrkString & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as mqty1,"
                    WrkString = WrkString & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlmqty1,"
                    WrkString = WrkString & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pmqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                    WrkString = WrkString & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as aqty1,"
                    WrkString = WrkString & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlaqty1,"
                    WrkString = WrkString & " (select sum(altqty) from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as paqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                    WrkString = WrkString & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as sqty1,"
                    WrkString = WrkString & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlsqty1,"
                    WrkString = WrkString & " (select sum(subqty) from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as psqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then
                    WrkString = WrkString & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"
                    WrkString = WrkString & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                    WrkString = WrkString & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Alternate" Then
                    WrkString = WrkString & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"
                    WrkString = WrkString & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                    WrkString = WrkString & " (select sum(altqty) from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                ElseIf ReportFilters(6) = "Sub" Then
                    WrkString = WrkString & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as qty1,"
                    WrkString = WrkString & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlqty1,"
                    WrkString = WrkString & " (select sum(subqty) from vchitemref as ip where ip.rectype in(20)" &
                    "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                    " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                    WrkString = WrkString & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                End If
                ' Negated adjustment value, followed by the order value that prices adjustment
                ' rows.
                WrkString = WrkString & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype in(20)" &
                "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2) as amt,"
                WrkString = WrkString & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype in(20)" &
                "  and ip.itemcode=vchitemref.itemcode  " & WrkStringMain &
                "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1) as tlamt"
                If ReportFilters(5) = "Due" Then
                    ' No voucher-type or tran1 restriction on this half either.
                    WrkString = WrkString & "  from vchitemref where method=2 and rectype in(20)  and duedate>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) &
                    "  and duedate<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                Else
                    WrkString = WrkString & "  from vchitemref where method=2 and rectype in(20) and dated>=" & FormatDateField(CDate(ReportFilters(3)), 0, False) &
                    "  and dated<=" & FormatDateField(CDate(ReportFilters(4)), 0, False) & ""
                End If
                WrkString = WrkString & " and itemcode = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & "  "
                WrkString = WrkString & " and partycode = " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ""
                WrkString = WrkString & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & ReportFilters(8) & "  and rectype in(20)"
                ' Sorted by date, reference and method as in the raw-material branch, so order
                ' rows precede adjustments dated the same day.
                WrkString = WrkString & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"
            End If
            ' Running state kept across the whole loop for adjustment rows. In All mode,
            ' TopTotal_AltQty1, TopTotal_AltAdjQty1 and TopTotal_AltSubQty1 carry the signed main,
            ' alternate and sub pending balances; TopTotal_SubQty1 carries the balance in
            ' single-unit mode. The matching PanelTotal_* values are 0 until the first adjustment
            ' row seeds the balance, then 1.
            Dim TopTotal_SubQty1 As Double = 0
            Dim PanelTotal_SubQty1 As Double = 0
            ' The Grand_Total_* values are per-row intermediates: order totals read from the tl
            ' columns, and the new balance before it replaces the TopTotal_* value.
            Dim Grand_Total_pqty1 As Double = 0
            Dim Grand_Total_tlqty1 As Double = 0
            ' Positive order values that become price numerators: Main is taken from amt on order
            ' rows, and Alt from tlamt on adjustment rows.
            Dim Grand_Total_Alt_Bas_Amt As Double = 0
            Dim Grand_Total_Main_Bas_Amt As Double = 0
            Dim TopTotal_AltQty1 As Double = 0
            Dim PanelTotal_AltQty1 As Double = 0
            Dim Grand_Total_Alt_Pmqty1 As Double = 0
            Dim Grand_Total_Alt_Tlmqty1 As Double = 0
            Dim TopTotal_AltAdjQty1 As Double = 0
            Dim PanelTotal_AltAdjQty1 As Double = 0
            Dim Grand_Total_Alt_Paqty1 As Double = 0
            Dim Grand_Total_Alt_Tlaqty1 As Double = 0
            Dim TopTotal_AltSubQty1 As Double = 0
            Dim PanelTotal_AltSubQty1 As Double = 0
            Dim Grand_Total_Alt_Psqty1 As Double = 0
            Dim Grand_Total_Alt_Tlsqty1 As Double = 0

            Dim rs As New ADODB.Recordset
            ' RunSqlQueryReturn runs the assembled text and returns the recordset walked row by
            ' row below.
            rs = QueryExecutor.RunSqlQueryReturn(WrkString, 1)
            Dim ReportRowCounter As Integer
            ' 1-based row number, used only for the progress bar.
            ReportRowCounter = 1
            ' Rows are added only while AppGlobals.reportAbort is False. This method sets it True
            ' on exit and never clears it, so the caller has to reset it before each run or the
            ' loop exits at once.
            Do While rs.EOF = False
                ' Setting AppGlobals.reportAbort elsewhere stops the loop at the next row. Rows already
                ' added stay in the list.
                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress is the row number over the total, times 100, set before the counter
                ' advances. With 12 rows, the first row sets about 8 and the twelfth sets 100.
                PrgressBar.Value = ReportRowCounter / rs.RecordCount * 100
                ReportRowCounter = ReportRowCounter + 1
                ' The shared buffer is blanked for each row so no value from the previous row
                ' leaks into a column this row skips, such as a DBNull unit name.
                ArrStrata(0) = ""
                ArrStrata(1) = ""
                ArrStrata(2) = ""
                ArrStrata(3) = ""
                ArrStrata(4) = ""
                ArrStrata(5) = ""
                ArrStrata(6) = ""
                ArrStrata(7) = ""
                ArrStrata(8) = ""
                ArrStrata(9) = ""
                ArrStrata(10) = ""
                ArrStrata(11) = ""
                ArrStrata(12) = ""
                ArrStrata(13) = ""
                ArrStrata(14) = ""
                ArrStrata(15) = ""
                ArrStrata(16) = ""
                ArrStrata(17) = ""
                ArrStrata(18) = ""
                ArrStrata(19) = ""
                ArrStrata(20) = ""
                ArrStrata(21) = ""
                ArrStrata(22) = ""
                ArrStrata(23) = ""
                ArrStrata(24) = ""
                ArrStrata(25) = ""
                ArrStrata(26) = ""
                ArrStrata(27) = ""
                ArrStrata(28) = ""
                ArrStrata(29) = ""
                ArrStrata(30) = ""
                ArrStrata(31) = ""
                ArrStrata(32) = ""
                ArrStrata(33) = ""
                ArrStrata(34) = ""
                ArrStrata(35) = ""
                ArrStrata(36) = ""
                ArrStrata(37) = ""
                ' sno is the column index being written. Each branch below advances it once per
                ' column created above, including the optional price and amount columns, so it
                ' tracks the header layout exactly.
                sno = 0
                ' Order rows (method 1) fill the ordered columns and leave adjusted and pending
                ' blank; every other method takes the adjustment branch.
                If rs.Fields("method").Value = 1 Then
                    ' Order value made positive, with DBNull counted as 0; an amt of -500 gives
                    ' 500.
                    If IsDBNull(rs.Fields("amt").Value) Then
                        Grand_Total_Main_Bas_Amt = 0
                    Else
                        If rs.Fields("amt").Value < 0 Then
                            Grand_Total_Main_Bas_Amt = rs.Fields("amt").Value * -1
                        Else
                            Grand_Total_Main_Bas_Amt = rs.Fields("amt").Value
                        End If
                    End If
                    ' Reference number, taken from the jobid alias in both table branches.
                    ArrStrata(sno) = rs.Fields("jobid").Value
                    sno = sno + 1
                    ' Row dates follow the same company-wise or day-month-year choice as the
                    ' header.
                    If AppGlobals.Comp_CompanyDateType = CompanyWiseDateType Then
                        ArrStrata(sno) = FormatDate(CDate(rs.Fields("dated").Value))
                    Else
                        ArrStrata(sno) = Format((rs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    sno = sno + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyWiseDateType Then
                        ArrStrata(sno) = FormatDate(CDate(rs.Fields("duedated").Value))
                    Else
                        ArrStrata(sno) = Format((rs.Fields("duedated").Value), "dd-MM-yyyy")
                    End If
                    sno = sno + 1
                    ArrStrata(sno) = Trim(rs.Fields("vchno").Value)
                    sno = sno + 1
                    ' The voucher type code is shown as its short name from
                    ' MasterData.Vchtype2ShortName.
                    ArrStrata(sno) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    sno = sno + 1
                    ArrStrata(sno) = rs.Fields("Iname").Value
                    sno = sno + 1
                    If ReportFilters(6) = "All" Then
                        ' A DBNull unit name leaves the slot blank from the reset above, but sno
                        ' still advances so the following columns stay aligned.
                        If Not IsDBNull(rs.Fields("munit").Value) Then
                            ArrStrata(sno) = rs.Fields("munit").Value
                        End If
                        sno = sno + 1
                        ArrStrata(sno) = currencyformat(CDbl(rs.Fields("mqty1").Value), 2)
                        ' Footer totals are kept per column index as formatted text. An empty
                        ' entry is first set to 0, then this row's quantity is added and the sum
                        ' passed back through currencyformat; an entry of 100 and a quantity of 40
                        ' give currencyformat(140, 2).
                        If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                        Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("mqty1").Value), 2)
                        sno = sno + 1
                        ' Adjusted and pending columns stay blank on an order row.
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        If ReportFilters(7) = "Y" Then
                            ' The main price on an order row is the order value over the main
                            ' ordered quantity: 500 over 100 gives 5.00. The alternate and sub
                            ' prices below divide the same value by their own quantities.
                            ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Main_Bas_Amt / rs.Fields("mqty1").Value), 2)
                            sno = sno + 1
                        End If
                        If Not IsDBNull(rs.Fields("aunit").Value) Then
                            ArrStrata(sno) = rs.Fields("aunit").Value
                        End If
                        sno = sno + 1
                        ' The alternate ordered quantity goes to its own column and footer total,
                        ' at the index sno has reached after the optional main price.
                        ArrStrata(sno) = currencyformat(CDbl(rs.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                        Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("aqty1").Value), 2)
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        If ReportFilters(7) = "Y" Then
                            ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Main_Bas_Amt / rs.Fields("aqty1").Value), 2)
                            sno = sno + 1
                        End If
                        If Not IsDBNull(rs.Fields("sunit").Value) Then
                            ArrStrata(sno) = rs.Fields("sunit").Value
                        End If
                        sno = sno + 1
                        ' Sub ordered quantity, totalled in the same way.
                        ArrStrata(sno) = currencyformat(CDbl(rs.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                        Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("sqty1").Value), 2)
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        If ReportFilters(7) = "Y" Then
                            ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Main_Bas_Amt / rs.Fields("sqty1").Value), 2)
                            sno = sno + 1
                            ' The Amount column of an order row is the whole order value, also
                            ' added to that column's footer total.
                            ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Main_Bas_Amt), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(Grand_Total_Main_Bas_Amt), 2)
                            sno = sno + 1
                        End If
                    Else
                        ' Single-unit order row: one unit, the ordered quantity, blank adjusted
                        ' and pending columns, then optional price and amount.
                        If Not IsDBNull(rs.Fields("unit").Value) Then
                            ArrStrata(sno) = rs.Fields("unit").Value
                        End If
                        sno = sno + 1
                        ArrStrata(sno) = currencyformat(CDbl(rs.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                        Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("qty1").Value), 2)
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        If ReportFilters(7) = "Y" Then
                            ' The price is the order value over the chosen unit's ordered
                            ' quantity.
                            ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Main_Bas_Amt / rs.Fields("qty1").Value), 2)
                            sno = sno + 1
                            ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Main_Bas_Amt), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(Grand_Total_Main_Bas_Amt), 2)
                            sno = sno + 1
                        End If
                    End If
                    ' The full buffer becomes the list item, with the first slot as its text and
                    ' the rest as subitems. The tag records voucher code, series and voucher type,
                    ' each followed by a semicolon.
                    lvitems = New ListViewItem(ArrStrata)
                    lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitems)
                Else
                    ' Adjustment rows are priced from the order value tlamt, made positive, not
                    ' from their own negated amt; DBNull gives 0.
                    If IsDBNull(rs.Fields("tlamt").Value) Then
                        Grand_Total_Alt_Bas_Amt = 0
                    Else
                        If rs.Fields("tlamt").Value < 0 Then
                            Grand_Total_Alt_Bas_Amt = rs.Fields("tlamt").Value * -1
                        Else
                            Grand_Total_Alt_Bas_Amt = rs.Fields("tlamt").Value
                        End If
                    End If
                    ' sno was reset to 0 above, so the common six columns land at indexes 0 to 5
                    ' as on order rows.
                    ArrStrata(sno) = rs.Fields("jobid").Value
                    sno = sno + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyWiseDateType Then
                        ArrStrata(sno) = FormatDate(CDate(rs.Fields("dated").Value))
                    Else
                        ArrStrata(sno) = Format((rs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    sno = sno + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyWiseDateType Then
                        ArrStrata(sno) = FormatDate(CDate(rs.Fields("duedated").Value))
                    Else
                        ArrStrata(sno) = Format((rs.Fields("duedated").Value), "dd-MM-yyyy")
                    End If
                    sno = sno + 1
                    ArrStrata(sno) = Trim(rs.Fields("vchno").Value)
                    sno = sno + 1
                    ArrStrata(sno) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    sno = sno + 1
                    ArrStrata(sno) = rs.Fields("Iname").Value
                    sno = sno + 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rs.Fields("munit").Value) Then
                            ArrStrata(sno) = rs.Fields("munit").Value
                        End If
                        sno = sno + 1
                        ' The ordered column stays blank on an adjustment row.
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        ' mqty1 arrives negated from the query, so the Adj column shows its
                        ' absolute value, and the same absolute value goes into that column's
                        ' footer total.
                        If rs.Fields("mqty1").Value < 0 Then
                            ArrStrata(sno) = currencyformat(CDbl(rs.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("mqty1").Value * -1), 2)
                            sno = sno + 1
                        Else
                            ArrStrata(sno) = currencyformat(CDbl(rs.Fields("mqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("mqty1").Value), 2)
                            sno = sno + 1
                        End If

                        ' Main order total; it seeds the balance on the first adjustment row only,
                        ' with DBNull counted as 0.
                        If IsDBNull(rs.Fields("tlmqty1").Value) Then
                            Grand_Total_Alt_Tlmqty1 = 0
                        Else
                            Grand_Total_Alt_Tlmqty1 = rs.Fields("tlmqty1").Value
                        End If
                        ' Negating again restores the voucher's raw sum, so the balance adds the
                        ' raw figure. The negated value is written back to the recordset field and
                        ' read from there by the next lines.
                        rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1
                        ' The first adjustment row seeds the balance from the order total, and
                        ' every later row adds to the carried balance. With an order total of 100,
                        ' a first mqty1 of 30 (raw -30) gives 70, and a second of 20 gives 50.
                        If PanelTotal_AltQty1 = 0 Then
                            TopTotal_AltQty1 = Grand_Total_Alt_Tlmqty1 + rs.Fields("mqty1").Value
                            PanelTotal_AltQty1 = 1
                        Else
                            Grand_Total_Alt_Pmqty1 = TopTotal_AltQty1 + rs.Fields("mqty1").Value
                            TopTotal_AltQty1 = Grand_Total_Alt_Pmqty1
                        End If
                        ' Only the displayed text drops the sign here. TopTotal_AltQty1 itself
                        ' keeps it, like the alternate and sub balances below, and the amount
                        ' column later multiplies by this signed value.
                        If TopTotal_AltQty1 < 0 Then
                            ArrStrata(sno) = currencyformat(CDbl(TopTotal_AltQty1 * -1), 2)
                            sno = sno + 1

                        Else
                            ArrStrata(sno) = currencyformat(CDbl(TopTotal_AltQty1), 2)
                            sno = sno + 1
                        End If
                        ' The main price on an adjustment row is the order value over the main
                        ' order total, for example 500 / 100 = 5.00. A DBNull total leaves the
                        ' slot blank, but sno still moves on.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Alt_Bas_Amt / rs.Fields("tlmqty1").Value), 2)
                            sno = sno + 1
                        End If

                        ' Alternate unit: the same display, footer and balance steps as the main
                        ' unit, using aqty1, tlaqty1 and TopTotal_AltAdjQty1.
                        If Not IsDBNull(rs.Fields("aunit").Value) Then
                            ArrStrata(sno) = rs.Fields("aunit").Value
                        End If
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        If rs.Fields("aqty1").Value < 0 Then
                            ArrStrata(sno) = currencyformat(CDbl(rs.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("aqty1").Value * -1), 2)
                            sno = sno + 1
                        Else
                            ArrStrata(sno) = currencyformat(CDbl(rs.Fields("aqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("aqty1").Value), 2)
                            sno = sno + 1
                        End If

                        If IsDBNull(rs.Fields("tlaqty1").Value) Then
                            Grand_Total_Alt_Tlaqty1 = 0
                        Else
                            Grand_Total_Alt_Tlaqty1 = rs.Fields("tlaqty1").Value
                        End If
                        rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1
                        ' Seeded from the alternate order total on the first adjustment row, then
                        ' carried forward as for the main unit.
                        If PanelTotal_AltAdjQty1 = 0 Then
                            TopTotal_AltAdjQty1 = Grand_Total_Alt_Tlaqty1 + rs.Fields("aqty1").Value
                            PanelTotal_AltAdjQty1 = 1
                        Else
                            Grand_Total_Alt_Paqty1 = TopTotal_AltAdjQty1 + rs.Fields("aqty1").Value
                            TopTotal_AltAdjQty1 = Grand_Total_Alt_Paqty1
                        End If
                        If TopTotal_AltAdjQty1 < 0 Then
                            ' Only the displayed text drops the sign, so the next row continues
                            ' from the signed balance. For example, a balance of -5 followed by a
                            ' raw adjustment of -3 gives -8. The sub and single-unit balances
                            ' below do the same.
                            ArrStrata(sno) = currencyformat(CDbl(TopTotal_AltAdjQty1 * -1), 2)
                            sno = sno + 1
                        Else
                            ArrStrata(sno) = currencyformat(CDbl(TopTotal_AltAdjQty1), 2)
                            sno = sno + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The alternate price is the same order value divided by the alternate
                            ' order total.
                            If Not IsDBNull(rs.Fields("tlaqty1").Value) Then ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Alt_Bas_Amt / rs.Fields("tlaqty1").Value), 2)
                            sno = sno + 1
                        End If
                        ' Sub unit: the same steps again, with sqty1, tlsqty1 and
                        ' TopTotal_AltSubQty1.
                        If Not IsDBNull(rs.Fields("sunit").Value) Then
                            ArrStrata(sno) = rs.Fields("sunit").Value
                        End If
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        If rs.Fields("sqty1").Value < 0 Then
                            ArrStrata(sno) = currencyformat(CDbl(rs.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("sqty1").Value * -1), 2)
                            sno = sno + 1
                        Else
                            ArrStrata(sno) = currencyformat(CDbl(rs.Fields("sqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("sqty1").Value), 2)
                            sno = sno + 1
                        End If
                        If IsDBNull(rs.Fields("tlsqty1").Value) Then
                            Grand_Total_Alt_Tlsqty1 = 0
                        Else
                            Grand_Total_Alt_Tlsqty1 = rs.Fields("tlsqty1").Value
                        End If
                        rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1
                        ' Seeded from the sub order total the first time, and carried forward
                        ' after that.
                        If PanelTotal_AltSubQty1 = 0 Then
                            TopTotal_AltSubQty1 = Grand_Total_Alt_Tlsqty1 + rs.Fields("sqty1").Value
                            PanelTotal_AltSubQty1 = 1
                        Else
                            Grand_Total_Alt_Psqty1 = TopTotal_AltSubQty1 + rs.Fields("sqty1").Value
                            TopTotal_AltSubQty1 = Grand_Total_Alt_Psqty1
                        End If
                        If TopTotal_AltSubQty1 < 0 Then
                            ArrStrata(sno) = currencyformat(CDbl(TopTotal_AltSubQty1 * -1), 2)
                            sno = sno + 1
                        Else
                            ArrStrata(sno) = currencyformat(CDbl(TopTotal_AltSubQty1), 2)
                            sno = sno + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The sub price is the order value over the sub order total.
                            If Not IsDBNull(rs.Fields("tlsqty1").Value) Then ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Alt_Bas_Amt / rs.Fields("tlsqty1").Value), 2)
                            sno = sno + 1
                        End If
                        ' The single All-mode Amount prices only the main-unit balance: order
                        ' value over main order total, times the signed TopTotal_AltQty1. For
                        ' example, 500 / 100 × 70 = 350. A DBNull order total skips both the cell
                        ' and the footer addition.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then ArrStrata(sno) = currencyformat(CDbl((Grand_Total_Alt_Bas_Amt / rs.Fields("tlmqty1").Value) * TopTotal_AltQty1), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl((Grand_Total_Alt_Bas_Amt / rs.Fields("tlmqty1").Value) * TopTotal_AltQty1), 2)
                            sno = sno + 1
                        End If
                    Else
                        ' Single-unit adjustment row: the main-unit steps repeated with unit,
                        ' qty1, tlqty1 and TopTotal_SubQty1, whichever unit the filter chose.
                        If Not IsDBNull(rs.Fields("unit").Value) Then
                            ArrStrata(sno) = rs.Fields("unit").Value
                        End If
                        sno = sno + 1
                        ArrStrata(sno) = ""
                        sno = sno + 1
                        ' The adjustment is shown and totalled as an absolute value, as in All
                        ' mode.
                        If rs.Fields("qty1").Value < 0 Then
                            ArrStrata(sno) = currencyformat(CDbl(rs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("qty1").Value * -1), 2)
                            sno = sno + 1
                        Else
                            ArrStrata(sno) = currencyformat(CDbl(rs.Fields("qty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl(rs.Fields("qty1").Value), 2)
                            sno = sno + 1
                        End If
                        If IsDBNull(rs.Fields("tlqty1").Value) Then
                            Grand_Total_tlqty1 = 0
                        Else
                            Grand_Total_tlqty1 = rs.Fields("tlqty1").Value
                        End If
                        ' Restores the raw per-voucher sum before it is added to the balance.
                        rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1
                        ' Seeded from tlqty1 on the first adjustment row, then carried across the
                        ' remaining rows.
                        If PanelTotal_SubQty1 = 0 Then
                            TopTotal_SubQty1 = Grand_Total_tlqty1 + rs.Fields("qty1").Value
                            PanelTotal_SubQty1 = 1
                        Else
                            Grand_Total_pqty1 = TopTotal_SubQty1 + rs.Fields("qty1").Value
                            TopTotal_SubQty1 = Grand_Total_pqty1
                        End If
                        ' Only the displayed text drops the sign of the single-unit balance, so
                        ' the following rows continue from the signed figure.
                        If TopTotal_SubQty1 < 0 Then
                            ArrStrata(sno) = currencyformat(CDbl(TopTotal_SubQty1 * -1), 2)
                            sno = sno + 1
                        Else
                            ArrStrata(sno) = currencyformat(CDbl(TopTotal_SubQty1), 2)
                            sno = sno + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The price reuses the order value from tlamt, read at the top of this
                            ' branch, over the chosen unit's order total.
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then ArrStrata(sno) = currencyformat(CDbl(Grand_Total_Alt_Bas_Amt / rs.Fields("tlqty1").Value), 2)
                            sno = sno + 1
                            ' Single-unit amount = ordered price × signed pending balance. For
                            ' example, 500 / 100 × 50 = 250.
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then ArrStrata(sno) = currencyformat(CDbl((Grand_Total_Alt_Bas_Amt / rs.Fields("tlqty1").Value) * TopTotal_SubQty1), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then Throw_Total_Footer(sno) = currencyformat(Throw_Total_Footer(sno) + CDbl((Grand_Total_Alt_Bas_Amt / rs.Fields("tlqty1").Value) * TopTotal_SubQty1), 2)
                            sno = sno + 1
                        End If
                    End If
                    ' Same item construction and tag layout as for order rows.
                    lvitems = New ListViewItem(ArrStrata)
                    lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitems)
                End If
                ' MoveNext stays the last step of the loop body; an abort leaves through Exit Do
                ' before it.
                rs.MoveNext()
            Loop
        End If
        ' These settings run on both paths, after a load and after a skipped refresh, so the list
        ' always ends in details view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both flags are set on every exit, whether rows were loaded, the loop was aborted or the
        ' refresh was skipped. DoEvents then lets the hidden progress bar and the list repaint
        ' before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub


End Class
