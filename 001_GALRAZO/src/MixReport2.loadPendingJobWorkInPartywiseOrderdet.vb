' Builds a pending job-work report into a ListView for one party, item, job or reference number
' and reference code. It lays out columns for the chosen unit mode, builds one UNION ALL SQL query
' over either vchjobdetails (raw material) or vchitemref, then walks the returned ADO recordset
' row by row. Order rows (method 1) show the ordered quantity with an optional rate and amount.
' Adjustment rows show the adjusted quantity and a running pending balance, seeded from the item's
' total ordered quantity on the first adjustment and carried forward by each later one. Column
' totals build up in the caller's Throw_Total_Footer array at the same positions as the row cells.
' AppGlobals.reportAbort, ReportReload and RefreshReport decide whether the report is rebuilt,
' skipped or cut short.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position and must hold at least 11 items, since index 10 is read.
    ''' The positions are: 0 party name, 1 job or reference number, 2 item name, 3 and 4 the from
    ''' and to dates, 5 the date basis ("Due" or otherwise), 6 the unit mode ("All", "Main",
    ''' "Alternate", "Sub"), 7 "Y" for rate and amount columns, 8 the reference code, and 10 "Raw
    ''' Material" to read vchjobdetails instead of vchitemref. ReportReload is written back to the
    ''' caller, and Throw_Total_Footer receives the column totals.
    ''' </summary>
    Sub loadPendingJobWorkInPartywiseOrderdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Skip branch: when the caller asks for a refresh and a report is already loaded
        ' (ReportReload True), no query runs. Raising reportAbort makes the row loop below stop at
        ' its next check. The list display settings at the end of the method still apply.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' DoEvents lets the form repaint the hidden progress bar and handle pending messages
            ' before control moves on.
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else : ReportReload = True
            ' ReportReload was set True on the Else line just above, so the next call with
            ' RefreshReport checked takes the skip branch. Throw_Vch_Type is spliced unquoted into
            ' SQL IN lists, so it must stay a comma-separated list of numbers.
            Dim Throw_Vch_Type As String = "" : Throw_Vch_Type = "11,4,12"
            LableHading.Text = "Pending Job Work In Party wise Order details"
            ' Columns are cleared as well as items because the column set depends on filters 6 and
            ' 7 and is rebuilt below.
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            ' The header and footer labels and the footer-total array go to ResetReportLabels
            ' before this method writes new values into them.
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' These six columns are the same in every layout. The row loop fills positions 0 to 5
            ' in the same order: job or reference number, date, due date, voucher number, voucher
            ' type short name and item name.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' In "All" mode each of the main, alternate and sub units gets unit, ordered, adjusted
            ' and pending columns. A Price column follows each group when filter 7 is "Y", and one
            ' Amount column comes at the end. That gives 22 columns with prices (positions 0 to
            ' 21) or 18 without. The row loop writes cells at exactly these positions, so any
            ' column added or moved here must be matched there.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' The Price column is added only with prices on. Without it the alternate unit
                ' column moves from position 11 to 10, which the loop mirrors by advancing its
                ' counter only when it writes a price.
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
                ' Every other unit mode shows one unit group: 10 columns in all, or 12 when filter
                ' 7 is "Y" adds Price and Amount.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Header dates follow the company date setting: local text through ToLocalDateText,
            ' otherwise a fixed dd-MM-yyyy format. The loop repeats the same choice for each row's
            ' dates. CDate throws if filters 3 or 4 cannot be read as dates.
            If AppGlobals.Comp_CompanyDateType = DateTypeLocal Then
                Lbl_Header2.Text = ("From : " & (ToLocalDateText(CDate(ReportFilters.Item(3)))) & " To : " & (ToLocalDateText(CDate(ReportFilters.Item(4)))))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' Filter 0 is shown as typed here; the query later turns the same name into a party
            ' code with MasterData.MasterName2Code.
            Lbl_Header4.Text = ("Party Name : " & ReportFilters.Item(0))
            ' Cell buffer reused for every record: 41 slots, of which the widest layout fills 22.
            Dim Throw_Str_Vch(40) As String
            Dim Throw_SNo As Long = -1

            ' Datestr is the date condition placed inside every correlated subquery (alias ip). It
            ' keeps totals and adjustment sums to the same date window as the outer query. It uses
            ' the due-date column when filter 5 is "Due" and the entry date otherwise.
            Dim Datestr As String = ""
            If ReportFilters.Item(5) = "Due" Then
                Datestr = " and ip.duedated>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedated<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                ' vchitemref names its due-date column duedate, so both occurrences are rewritten.
                ' For example, " and ip.duedated>=X and ip.duedated<=Y" becomes " and
                ' ip.duedate>=X and ip.duedate<=Y".
                If ReportFilters.Item(10) <> "Raw Material" Then Datestr = Replace(Datestr, "ip.duedated", "ip.duedate")
            Else
                Datestr = " and ip.dated>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            ' The reference code is spliced into SQL without quotes. A string value goes through
            ' CLng and back, which turns numeric text such as " 0042" into "42". Text that is not
            ' a number throws InvalidCastException before any SQL is built. Non-string values are
            ' left as they are, and the change is written into the caller's list.
            If TypeOf ReportFilters.Item(8) Is String Then ReportFilters.Item(8) = CStr(CLng(ReportFilters.Item(8)))

            Dim Query As String
            ' Raw-material reports read vchjobdetails with rectype 802, using v3, v8 and v13 for
            ' quantities and v15 for amount. The other branch reads vchitemref with rectype 803 or
            ' 4. Both branches return the same field names, so the row loop reads one field set
            ' either way.
            If ReportFilters.Item(10) = "Raw Material" Then
                ' First half of the UNION ALL: order rows (method 1). The series, item name and
                ' party name come from per-row lookups in tran1 and master1 keyed on the row's
                ' voucher, item and party codes.
                Query = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                Query += "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' mqty1 sums v3 over every method 1 row for the same item and refcode in the
                    ' date window and voucher types, not just the current voucher, so every order
                    ' row of an item carries the same total. The zero columns tlmqty1 and pmqty1
                    ' exist so this half has the same columns in the same order as the adjustment
                    ' half, as UNION ALL requires.
                    Query = Query + " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    ' The unit name is looked up in two steps: the item master's v1 field
                    ' (restricted to mastertype 6) gives a code, and that code's master name is
                    ' the unit. When nothing matches, the column is NULL and the loop leaves the
                    ' unit cell blank.
                    Query += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as munit, "
                    ' Alternate quantity sums v8 under the same conditions as mqty1, and its unit
                    ' comes from the item master's v4 field.
                    Query = Query + " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    Query += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as aunit, "
                    ' Sub quantity sums v13, and its unit comes from the item master's v8 field.
                    Query = Query + " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    Query += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as sunit, "
                ElseIf ReportFilters.Item(6) = "Main" Then
                    ' Single-unit modes return the chosen quantity as qty1 and its unit as unit,
                    ' so the loop needs only one set of field names. Main uses v3 with unit field
                    ' v1, Alternate v8 with v4, and Sub v13 with v8.
                    Query = Query + " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Query = Query + " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Query = Query + " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as unit, "
                End If
                ' amt totals v15 over the same rows as the quantity totals. The loop divides it by
                ' a quantity total to get a rate; for example, 5000 over 200 gives 25.
                Query = Query + " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as amt,0 as tlamt"

                ' The outer window uses the same basis as Datestr, so the rows listed and the
                ' subquery totals cover the same dates.
                If ReportFilters.Item(5) = "Due" Then
                    Query = Query + "  from vchjobdetails where  method=1 and rectype in(" & 802 & ") " & _
                    " and vchtype in(" & Throw_Vch_Type & ") " & _
                    " and duedated>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                    " and duedated<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    Query = Query + "  from vchjobdetails where  method=1 and rectype in(" & 802 & ") " & _
                    " and vchtype in(" & Throw_Vch_Type & ") " & _
                    " and dated>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                    " and dated<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                ' MasterName2Code turns the item name (filter 2) and the party name (filter 0)
                ' into codes. The item lookup passes 6, the same master type the unit subqueries
                ' filter on.
                Query = Query & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
                Query = Query & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                ' Single quotes in the job id are doubled so it stays one SQL literal; A'1 becomes
                ' 'A''1'. The reference code goes in unquoted, as prepared above.
                Query = Query & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & ReportFilters.Item(8) & "  and rectype in(" & 802 & ")"
                ' An order row is kept only when its voucher's tran1 record has matissrectype 4,
                ' or 12 together with type 11. The OR sits inside the subquery, so it does not
                ' loosen the other conditions.
                Query = Query & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4) or (t.matissrectype=12 and t.type=11))"
                ' The grouping lists every base column of the select, so duplicate detail lines of
                ' one voucher collapse into one row. The correlated subqueries refer only to
                ' grouped columns.
                Query = Query & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype"
                ' UNION ALL keeps every row of both halves, since an order row and an adjustment
                ' row never need merging.
                Query = Query & " union all "
                Query += " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                Query += "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' Second half: adjustment rows (method 2). mqty1 here is the negated sum of v3
                    ' over method 2 rows of the same item within this voucher (matched on
                    ' vchcode), with no voucher-type list. It is that voucher's adjusted quantity.
                    Query = Query + " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as mqty1,"
                    ' tlmqty1 repeats the first half's item order total. The loop uses it to seed
                    ' the running pending balance and as the divisor of the rate.
                    Query = Query + " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlmqty1,"
                    ' pmqty1 sums v3 for the item within this voucher whatever the method.
                    Query = Query + " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as pmqty1,"
                    Query += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as munit, "

                    ' The alternate (v8) and sub (v13) sets below follow the same three-column
                    ' pattern: a negated per-voucher adjustment, the item order total, and a
                    ' per-voucher total across methods.
                    Query = Query + " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as aqty1,"
                    Query = Query + " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlaqty1,"
                    Query = Query + " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as paqty1,"
                    Query += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as aunit, "

                    Query = Query + " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as sqty1,"
                    Query = Query + " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlsqty1,"
                    Query = Query + " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as psqty1,"
                    Query += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as sunit, "
                ElseIf ReportFilters.Item(6) = "Main" Then
                    ' Single-unit modes return the same three figures as qty1, tlqty1 and pqty1
                    ' for the chosen quantity column.
                    Query = Query + " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as qty1,"
                    Query = Query + " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                    Query = Query + " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Query = Query + " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as qty1,"
                    Query = Query + " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                    Query = Query + " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Query = Query + " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as qty1,"
                    Query = Query + " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                    Query = Query + " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " & _
                    " and m.mastertype=6))as unit, "
                End If
                ' amt is the negated adjustment value for this voucher. tlamt is the item's total
                ' order value, which the loop turns into the rate used to value the pending
                ' balance.
                Query = Query + " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as amt,"
                Query = Query + " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 802 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlamt"

                ' Unlike the first half, adjustment rows are not limited to Throw_Vch_Type or by
                ' the tran1 condition. Any method 2 row for the same item, party, job id and
                ' refcode in the window is listed.
                If ReportFilters.Item(5) = "Due" Then
                    Query = Query + "  from vchjobdetails where method=2 and rectype in(" & 802 & ") " & _
                    " and duedated>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                    " and duedated<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    Query = Query + "  from vchjobdetails where method=2 and rectype in(" & 802 & ")" & _
                    " and dated>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                    " and dated<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                Query = Query & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
                Query = Query & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                Query = Query & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & ReportFilters.Item(8) & "  and rectype in(" & 802 & ")"
                ' This ORDER BY covers the whole union. Sorting by date, job id and then method
                ' puts each date's order rows ahead of its adjustments and feeds adjustments to
                ' the running balance in date order.
                Query = Query & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype order by dated,jobid,method"
            Else
                ' vchitemref columns are renamed to the vchjobdetails names (refno to jobid,
                ' duedate to duedated, itemcode to mastercode1, partycode to mastercode2), so the
                ' row loop reads identical fields for both sources.
                Query = "select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                Query += "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' Here the record types are 803 and 4, and the quantities are mainqty, altqty
                    ' and subqty with amount. Unit names still come from the item master's v1, v4
                    ' and v8 fields.
                    Query = Query + " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    Query += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as munit, "
                    Query = Query + " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                     " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                     " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " " & _
                     " and ip.vchtype<>0 " & _
                     "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    Query += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as aunit, "
                    Query = Query + " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                      " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                     " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " " & _
                     " and ip.vchtype<>0 " & _
                     "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    Query += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as sunit, "
                ElseIf ReportFilters.Item(6) = "Main" Then
                    Query = Query + " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Query = Query + " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Query = Query + " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as unit, "
                End If
                ' amt totals amount over the item's order rows; it is the numerator of every rate
                ' shown on order rows.
                Query = Query + " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                    " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as amt,0 as tlamt"

                If ReportFilters.Item(5) = "Due" Then
                    ' Due-basis windows use vchitemref's duedate column, matching the rewritten
                    ' Datestr.
                    Query = Query + "  from vchitemref where  method=1 and rectype in(" & 803 & "," & 4 & ") " & _
                    " and vchtype in(" & Throw_Vch_Type & ") " & _
                    " and duedate>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                    " and duedate<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    Query = Query + "  from vchitemref where  method=1 and rectype in(" & 803 & "," & 4 & ") " & _
                    " and vchtype in(" & Throw_Vch_Type & ") " & _
                    " and dated>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                    " and dated<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                ' Item and party names are converted to codes just as in the raw-material branch,
                ' and compared with itemcode and partycode.
                Query = Query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
                Query = Query & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                ' refno holds the job or reference number in this table; quotes in it are doubled
                ' as before.
                Query = Query & " and refno = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & ReportFilters.Item(8) & "  and rectype in(" & 803 & "," & 4 & ")"
                ' The same tran1 condition limits which order vouchers appear.
                Query = Query & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4) or (t.matissrectype=12 and t.type=11))"
                ' Grouping lists the original vchitemref names rather than the aliases from the
                ' select list.
                Query = Query & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype"
                Query = Query & " union all "
                Query += " select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                Query += "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' Adjustment half, mirroring the raw-material one: for each unit, a negated
                    ' per-voucher adjustment, the item order total and a per-voucher total.
                    Query = Query + " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                   " and ip.itemcode=vchitemref.itemcode " & _
                    " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as mqty1,"
                    Query = Query + " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                   " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                   " and ip.itemcode=vchitemref.itemcode " & _
                   " " & Datestr & " " & _
                   " and ip.vchtype<>0 " & _
                   "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlmqty1,"
                    Query = Query + " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                  " and ip.itemcode=vchitemref.itemcode " & _
                    " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as pmqty1,"
                    Query += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as munit, "
                    Query = Query + " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
             " and ip.itemcode=vchitemref.itemcode " & _
             " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
             " and ip.vchtype<>0 " & _
             "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as aqty1,"
                    Query = Query + " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                     " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                     " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " " & _
                     " and ip.vchtype<>0 " & _
                     "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlaqty1,"
                    Query = Query + " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                     " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                     " and ip.vchtype<>0 " & _
                     "    and ip.refcode=" & ReportFilters.Item(8) & ") as paqty1,"
                    Query += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as aunit, "
                    Query = Query + " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
             " and ip.itemcode=vchitemref.itemcode " & _
              " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
             " and ip.vchtype<>0 " & _
             "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as sqty1,"
                    Query = Query + " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                      " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                     " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " " & _
                     " and ip.vchtype<>0 " & _
                     "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlsqty1,"
                    Query = Query + " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                      " and ip.itemcode=vchitemref.itemcode " & _
              " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
             " and ip.vchtype<>0 " & _
             "    and ip.refcode=" & ReportFilters.Item(8) & ") as psqty1,"
                    Query += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as sunit, "
                ElseIf ReportFilters.Item(6) = "Main" Then
                    Query = Query + " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                      " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as qty1,"
                    Query = Query + " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                                 " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                    Query = Query + " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                               " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Query = Query + " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                      " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as qty1,"
                    Query = Query + " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                                 " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                     " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                    Query = Query + " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                       " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Query = Query + " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                      " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as qty1,"
                    Query = Query + " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                                  " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                     " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                    Query = Query + " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                                    " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                    Query += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                    " and m.mastertype=6))as unit, "
                End If
                ' The negated per-voucher adjustment value and the item's total order value close
                ' the select, as in the raw-material branch.
                Query = Query + " (select sum(amount)*-1 from vchitemref as ip where ip.rectype in(" & 803 & "," & 4 & ") " & _
                       " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as amt,"
                Query = Query + " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & Throw_Vch_Type & ") " & _
                     " and ip.rectype in(" & 803 & "," & 4 & ") " & _
                     " and ip.itemcode=vchitemref.itemcode " & _
                     " " & Datestr & " " & _
                     " and ip.vchtype<>0 " & _
                     "    and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlamt"

                If ReportFilters.Item(5) = "Due" Then
                    ' As in the raw-material branch, adjustment rows are not narrowed by voucher
                    ' type or by the tran1 condition.
                    Query = Query + "  from vchitemref where method=2 and rectype in(" & 803 & "," & 4 & ") " & _
                    " and duedate>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                    " and duedate<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    Query = Query + "  from vchitemref where method=2 and rectype in(" & 803 & "," & 4 & ")" & _
                    " and dated>=" & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                    " and dated<=" & DateToSql(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                Query = Query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
                Query = Query & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                Query = Query & " and refno = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & ReportFilters.Item(8) & "  and rectype in(" & 803 & "," & 4 & ")"
                ' The sort key is date, reference number, then method, so the running balance
                ' below meets adjustments in date order.
                Query = Query & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            End If


            ' QryTot_GrandQty1 to 3 are the running pending balances for the main, alternate and
            ' sub units in "All" mode. QryTot_GrandQty4 is the single balance for the other modes.
            ' All four live for the whole loop, so each carries over from one adjustment row to
            ' the next.
            Dim QryTot_GrandQty1 As Double = 0, QryTot_GrandQty2 As Double = 0, QryTot_GrandQty3 As Double = 0, QryTot_GrandQty4 As Double = 0
            ' Mjobwork_formday11 holds an order row's non-negative amount, and Mjobwork_form14no
            ' the item's non-negative total order value on adjustment rows.
            Dim Mjobwork_form14no As Double = 0, Mjobwork_formday11 As Double = 0
            ' Scratch holders for the new main, alternate and sub balances before they replace the
            ' running value.
            Dim Monorm_only As Double = 0, Monly_actual As Double = 0, Mdayproduction_only As Double = 0
            ' The Msqty flags start at 0 and become 1 after the first adjustment row of their
            ' unit, switching from seeding to carrying. The MTlqty values hold the order total
            ' read from the current row.
            Dim Msqty1a As Double = 0, MTlqty1a As Double = 0, Msqty2a As Double = 0, MTlqty2a As Double = 0
            Dim Msqty1b As Double = 0, MTlqty1b As Double = 0, Msqty2b As Double = 0, MTlqty2b As Double = 0
            Dim RsTemp As New ADODB.Recordset
            Dim rowcolor As Integer
            ' RunSqlQueryReturn executes the query. rowcolor counts processed rows for the
            ' progress bar.
            RsTemp = QueryExecutor.RunSqlQueryReturn(Query, 1) : rowcolor = 1
            With RsTemp
                Do While Not RsTemp.EOF
                    ' This method only ever sets reportAbort to True, here on the skip branch and
                    ' at the end. It must therefore be False when a load starts, or the loop stops
                    ' before the first row.
                    If AppGlobals.reportAbort = True Then Exit Do
                    ' For example, with RecordCount 12 the third row sets the bar to 3 / 12 * 100
                    ' = 25.
                    PrgressBar.Value = (rowcolor / RsTemp.RecordCount) * 100 : rowcolor += 1
                    ' Slots are cleared for every row because some cells are written only
                    ' conditionally. Unit names, for instance, are skipped when the lookup returns
                    ' NULL, and would otherwise keep the previous row's text.
                    Throw_Str_Vch(0) = "" : Throw_Str_Vch(1) = "" : Throw_Str_Vch(2) = "" : Throw_Str_Vch(3) = "" : Throw_Str_Vch(4) = "" : Throw_Str_Vch(5) = "" : Throw_Str_Vch(6) = "" : Throw_Str_Vch(7) = "" : Throw_Str_Vch(8) = "" : Throw_Str_Vch(9) = "" : Throw_Str_Vch(10) = "" : Throw_Str_Vch(11) = "" : Throw_Str_Vch(12) = "" : Throw_Str_Vch(13) = "" : Throw_Str_Vch(14) = "" : Throw_Str_Vch(15) = "" : Throw_Str_Vch(16) = "" : Throw_Str_Vch(17) = "" : Throw_Str_Vch(18) = "" : Throw_Str_Vch(19) = "" : Throw_Str_Vch(20) = "" : Throw_Str_Vch(21) = "" : Throw_Str_Vch(22) = "" : Throw_Str_Vch(23) = "" : Throw_Str_Vch(24) = "" : Throw_Str_Vch(25) = "" : Throw_Str_Vch(26) = "" : Throw_Str_Vch(27) = "" : Throw_Str_Vch(28) = "" : Throw_Str_Vch(29) = "" : Throw_Str_Vch(30) = "" : Throw_Str_Vch(31) = "" : Throw_Str_Vch(32) = "" : Throw_Str_Vch(33) = "" : Throw_Str_Vch(34) = "" : Throw_Str_Vch(35) = "" : Throw_Str_Vch(36) = "" : Throw_Str_Vch(37) = ""
                    ' Throw_Cnt is the column position of the next cell. Each write is followed by
                    ' an increment, so the position tracks the layout built above.
                    Dim Throw_Cnt As Integer = 0
                    ' Method 1 rows come only from the first half of the query. Everything else is
                    ' handled as an adjustment row, which with this query means method 2.
                    If .Fields("method").Value = 1 Then
                        ' In this one-line If the final Else belongs to the inner If. NULL gives
                        ' 0, a negative amount is flipped, and anything else is kept, so
                        ' Mjobwork_formday11 is never negative; -4500 becomes 4500.
                        If (IsDBNull(.Fields("amt").Value)) Then Mjobwork_formday11 = 0 Else If (.Fields("amt").Value) < 0 Then Mjobwork_formday11 = (.Fields("amt").Value * -1) Else Mjobwork_formday11 = (.Fields("amt").Value)
                        ' jobid is the job id for raw material and the aliased refno otherwise.
                        Throw_Str_Vch(Throw_Cnt) = .Fields("jobid").Value : Throw_Cnt += 1
                        ' Row dates use the same company date setting as the header.
                        If AppGlobals.Comp_CompanyDateType = DateTypeLocal Then
                            Throw_Str_Vch(Throw_Cnt) = ToLocalDateText(CDate(.Fields("dated").Value))
                        Else
                            Throw_Str_Vch(Throw_Cnt) = Format(.Fields("dated").Value, "dd-MM-yyyy")
                        End If : Throw_Cnt += 1
                        If AppGlobals.Comp_CompanyDateType = DateTypeLocal Then
                            Throw_Str_Vch(Throw_Cnt) = ToLocalDateText(CDate(.Fields("duedated").Value))
                        Else
                            Throw_Str_Vch(Throw_Cnt) = Format(.Fields("duedated").Value, "dd-MM-yyyy")
                        End If : Throw_Cnt += 1
                        Throw_Str_Vch(Throw_Cnt) = Trim(.Fields("vchno").Value) : Throw_Cnt += 1
                        Throw_Str_Vch(Throw_Cnt) = MasterData.Vchtype2ShortName(.Fields("vchtype").Value) : Throw_Cnt += 1
                        Throw_Str_Vch(Throw_Cnt) = .Fields("Iname").Value : Throw_Cnt += 1
                        If ReportFilters.Item(6) = "All" Then
                            ' When the item has no unit of this kind, the cell stays blank from
                            ' the reset. The counter still advances, so later cells keep their
                            ' positions.
                            If Not IsDBNull(.Fields("munit").Value) Then Throw_Str_Vch(Throw_Cnt) = .Fields("munit").Value
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("mqty1").Value, 2)
                            ' Throw_Total_Footer holds totals as text at the same position as the
                            ' cell. A blank slot is set to 0 first, so the CDbl below does not
                            ' throw on an empty string.
                            If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                            Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("mqty1").Value), 2)
                            ' Adj. Qty and Pending Qty are left blank on order rows; those figures
                            ' appear only on adjustment rows.
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = "" : Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = "" : Throw_Cnt += 1
                            ' In a one-line If every statement after Then belongs to it, so
                            ' Throw_Cnt advances only when the Price cell is written. The rate
                            ' divides the item's total order value by its total main quantity.
                            If ReportFilters.Item(7) = "Y" Then Throw_Str_Vch(Throw_Cnt) = FormatQty(Mjobwork_formday11 / .Fields("mqty1").Value, 2) : Throw_Cnt += 1
                            If Not IsDBNull(.Fields("aunit").Value) Then Throw_Str_Vch(Throw_Cnt) = .Fields("aunit").Value
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                            Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("aqty1").Value), 2)
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = "" : Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = "" : Throw_Cnt += 1
                            ' The alternate rate divides the same total value by the alternate
                            ' quantity total.
                            If ReportFilters.Item(7) = "Y" Then Throw_Str_Vch(Throw_Cnt) = FormatQty(Mjobwork_formday11 / .Fields("aqty1").Value, 2) : Throw_Cnt += 1
                            If Not IsDBNull(.Fields("sunit").Value) Then Throw_Str_Vch(Throw_Cnt) = .Fields("sunit").Value
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                            Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("sqty1").Value), 2)
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = "" : Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = "" : Throw_Cnt += 1
                            ' With prices on, the sub group is followed by the rate and then the
                            ' Amount column (position 21). Amount holds this row's non-negative
                            ' amount and adds it to the Amount footer.
                            If ReportFilters.Item(7) = "Y" Then
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(Mjobwork_formday11 / .Fields("sqty1").Value, 2) : Throw_Cnt += 1
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(Mjobwork_formday11, 2) : If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(Mjobwork_formday11), 2) : Throw_Cnt += 1
                            End If
                        Else
                            ' In single-unit mode the cells are unit (6), ordered quantity (7),
                            ' blank adjusted and pending (8 and 9), then rate and amount (10 and
                            ' 11) when prices are on.
                            If Not IsDBNull(.Fields("unit").Value) Then Throw_Str_Vch(Throw_Cnt) = .Fields("unit").Value
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                            Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("qty1").Value), 2)
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = "" : Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = "" : Throw_Cnt += 1
                            If ReportFilters.Item(7) = "Y" Then
                                ' Rate is the item's total order value divided by its total
                                ' ordered quantity in the chosen unit.
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(Mjobwork_formday11 / .Fields("qty1").Value, 2) : Throw_Cnt += 1
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(Mjobwork_formday11, 2) : If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(Mjobwork_formday11), 2) : Throw_Cnt += 1
                            End If
                        End If
                        ' Each cell of Throw_Str_Vch becomes a subitem of the new row. Slots
                        ' beyond the column count are carried but not shown in Details view.
                        Dim itmx As New System.Windows.Forms.ListViewItem(Throw_Str_Vch)
                        ' Tag packs the voucher code, series and voucher type as
                        ' semicolon-separated text ending in a semicolon, such as 125;2;11;.
                        itmx.Tag = .Fields("vchcode").Value & ";" & .Fields("series").Value & ";" & .Fields("vchtype").Value & ";"
                        MastList.Items.Add(itmx)
                    Else
                        ' Mjobwork_form14no is the item's total order value made non-negative,
                        ' with NULL as 0. It is the numerator for every rate on adjustment rows;
                        ' this voucher's own amt is not used.
                        If (IsDBNull(.Fields("tlamt").Value)) Then Mjobwork_form14no = 0 Else If (.Fields("tlamt").Value) < 0 Then Mjobwork_form14no = (.Fields("tlamt").Value * -1) Else Mjobwork_form14no = (.Fields("tlamt").Value)
                        Throw_Str_Vch(Throw_Cnt) = .Fields("jobid").Value : Throw_Cnt += 1
                        If AppGlobals.Comp_CompanyDateType = DateTypeLocal Then
                            Throw_Str_Vch(Throw_Cnt) = ToLocalDateText(CDate(.Fields("dated").Value))
                        Else
                            Throw_Str_Vch(Throw_Cnt) = Format(.Fields("dated").Value, "dd-MM-yyyy")
                        End If : Throw_Cnt += 1
                        If AppGlobals.Comp_CompanyDateType = DateTypeLocal Then
                            Throw_Str_Vch(Throw_Cnt) = ToLocalDateText(CDate(.Fields("duedated").Value))
                        Else
                            Throw_Str_Vch(Throw_Cnt) = Format(.Fields("duedated").Value, "dd-MM-yyyy")
                        End If : Throw_Cnt += 1
                        Throw_Str_Vch(Throw_Cnt) = Trim(.Fields("vchno").Value) : Throw_Cnt += 1
                        Throw_Str_Vch(Throw_Cnt) = MasterData.Vchtype2ShortName(.Fields("vchtype").Value) : Throw_Cnt += 1
                        Throw_Str_Vch(Throw_Cnt) = .Fields("Iname").Value : Throw_Cnt += 1
                        ' In "All" mode an adjustment row fills, for each of main, alternate and
                        ' sub, the unit, a blank Ord. Qty, Adj. Qty, the pending balance and an
                        ' optional rate, then the Amount.
                        If ReportFilters.Item(6) = "All" Then
                            If Not IsDBNull(.Fields("munit").Value) Then Throw_Str_Vch(Throw_Cnt) = .Fields("munit").Value
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = ""
                            ' The adjusted quantity is shown and totalled as a positive figure
                            ' whatever sign mqty1 has. Its footer slot is the Adj. Qty column
                            ' (position 8), not the Ord. Qty column that order rows total into.
                            Throw_Cnt += 1 : If (.Fields("mqty1").Value) < 0 Then
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("mqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("mqty1").Value * -1), 2) : Throw_Cnt += 1
                            Else
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("mqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("mqty1").Value), 2) : Throw_Cnt += 1
                            End If
                            ' MTlqty1a takes the item's main order total, or 0 when the subquery
                            ' found no order rows.
                            If (IsDBNull(.Fields("tlmqty1").Value)) Then MTlqty1a = 0 Else MTlqty1a = (.Fields("tlmqty1").Value)
                            ' The field is negated in place, so it again carries the sign of the
                            ' stored v3 or mainqty sum before it enters the balance. The Adj. Qty
                            ' cell above was already written from the earlier value.
                            .Fields("mqty1").Value = .Fields("mqty1").Value * -1
                            ' The first adjustment row seeds the balance with the order total plus
                            ' this voucher's raw sum; later rows add only their own sum and ignore
                            ' tlmqty1. With 100 ordered and raw sums of -30 and then -20, mqty1
                            ' arrives as 30 and 20, is flipped to -30 and -20, and the balance
                            ' goes to 70 and then 50. The flags are local, so each load starts
                            ' afresh.
                            If Msqty1a = 0 Then
                                QryTot_GrandQty1 = (MTlqty1a) + (.Fields("mqty1").Value) : Msqty1a = 1
                            Else
                                Monorm_only = QryTot_GrandQty1 + (.Fields("mqty1").Value) : QryTot_GrandQty1 = Monorm_only
                            End If
                            ' The pending cell shows the main balance without its sign;
                            ' QryTot_GrandQty1 itself stays signed.
                            If (QryTot_GrandQty1) < 0 Then Throw_Str_Vch(Throw_Cnt) = FormatQty((QryTot_GrandQty1) * -1, 2) : Throw_Cnt += 1 Else Throw_Str_Vch(Throw_Cnt) = FormatQty(QryTot_GrandQty1, 2) : Throw_Cnt += 1
                            ' Rate is the item's total order value over its total main ordered
                            ' quantity. The If operator evaluates only the branch it picks, so a
                            ' NULL tlmqty1 gives a blank cell without attempting the division.
                            If ReportFilters.Item(7) = "Y" Then Throw_Str_Vch(Throw_Cnt) = If(IsDBNull(.Fields("tlmqty1").Value), "", FormatQty(Mjobwork_form14no / .Fields("tlmqty1").Value, 2)) : Throw_Cnt += 1
                            If Not IsDBNull(.Fields("aunit").Value) Then Throw_Str_Vch(Throw_Cnt) = .Fields("aunit").Value
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = ""
                            Throw_Cnt += 1 : If (.Fields("aqty1").Value) < 0 Then
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("aqty1").Value * -1), 2) : Throw_Cnt += 1
                            Else
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("aqty1").Value), 2) : Throw_Cnt += 1
                            End If
                            ' The alternate group repeats the main steps with its own state:
                            ' MTlqty2a, the Msqty2a flag and QryTot_GrandQty2. Each unit therefore
                            ' keeps an independent running balance.
                            If (IsDBNull(.Fields("tlaqty1").Value)) Then MTlqty2a = 0 Else MTlqty2a = (.Fields("tlaqty1").Value)
                            .Fields("aqty1").Value = .Fields("aqty1").Value * -1
                            If Msqty2a = 0 Then
                                QryTot_GrandQty2 = (MTlqty2a) + (.Fields("aqty1").Value) : Msqty2a = 1
                            Else
                                Monly_actual = QryTot_GrandQty2 + (.Fields("aqty1").Value) : QryTot_GrandQty2 = Monly_actual
                            End If
                            If (QryTot_GrandQty2) < 0 Then Throw_Str_Vch(Throw_Cnt) = FormatQty((QryTot_GrandQty2) * -1, 2) : Throw_Cnt += 1 Else Throw_Str_Vch(Throw_Cnt) = FormatQty(QryTot_GrandQty2, 2) : Throw_Cnt += 1
                            If ReportFilters.Item(7) = "Y" Then Throw_Str_Vch(Throw_Cnt) = If(IsDBNull(.Fields("tlaqty1").Value), "", FormatQty(Mjobwork_form14no / .Fields("tlaqty1").Value, 2)) : Throw_Cnt += 1
                            If Not IsDBNull(.Fields("sunit").Value) Then Throw_Str_Vch(Throw_Cnt) = .Fields("sunit").Value
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = ""
                            Throw_Cnt += 1 : If (.Fields("sqty1").Value) < 0 Then
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("sqty1").Value * -1), 2) : Throw_Cnt += 1
                            Else
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("sqty1").Value), 2) : Throw_Cnt += 1
                            End If
                            ' The sub group uses MTlqty2b, the Msqty2b flag and QryTot_GrandQty3,
                            ' seeded from tlsqty1 on its first adjustment row.
                            If (IsDBNull(.Fields("tlsqty1").Value)) Then MTlqty2b = 0 Else MTlqty2b = (.Fields("tlsqty1").Value)
                            .Fields("sqty1").Value = .Fields("sqty1").Value * -1
                            If Msqty2b = 0 Then
                                QryTot_GrandQty3 = (MTlqty2b) + (.Fields("sqty1").Value) : Msqty2b = 1
                            Else
                                Mdayproduction_only = QryTot_GrandQty3 + (.Fields("sqty1").Value) : QryTot_GrandQty3 = Mdayproduction_only
                            End If
                            ' As for the main balance, only the displayed value is made positive,
                            ' and the next adjustment row builds on the signed figure.
                            If (QryTot_GrandQty3) < 0 Then Throw_Str_Vch(Throw_Cnt) = FormatQty((QryTot_GrandQty3) * -1, 2) : Throw_Cnt += 1 Else Throw_Str_Vch(Throw_Cnt) = FormatQty(QryTot_GrandQty3, 2) : Throw_Cnt += 1
                            ' The sub rate divides the item's total order value by its total sub
                            ' ordered quantity.
                            If ReportFilters.Item(7) = "Y" Then Throw_Str_Vch(Throw_Cnt) = If(IsDBNull(.Fields("tlsqty1").Value), "", FormatQty(Mjobwork_form14no / .Fields("tlsqty1").Value, 2)) : Throw_Cnt += 1
                            If ReportFilters.Item(7) = "Y" Then
                                ' Amount values the main pending balance at the main-unit rate,
                                ' even though it follows the sub group. With tlamt 5000 and
                                ' tlmqty1 200 the rate is 25, and a balance of 70 gives 1750. It
                                ' uses the signed balance, and the same footer slot also receives
                                ' each order row's amount from the method 1 branch.
                                Throw_Str_Vch(Throw_Cnt) = If(IsDBNull(.Fields("tlmqty1").Value), "", FormatQty((Mjobwork_form14no / .Fields("tlmqty1").Value) * QryTot_GrandQty1, 2)) : If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + If(IsDBNull(.Fields("tlmqty1").Value), 0, CDbl((Mjobwork_form14no / .Fields("tlmqty1").Value) * QryTot_GrandQty1)), 2) : Throw_Cnt += 1
                            End If
                        Else
                            ' Single-unit mode mirrors one main group: positions 6 to 9 hold the
                            ' unit, a blank ordered cell, the adjusted quantity and the pending
                            ' balance.
                            If Not IsDBNull(.Fields("unit").Value) Then Throw_Str_Vch(Throw_Cnt) = .Fields("unit").Value
                            Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = ""
                            Throw_Cnt += 1 : If (.Fields("qty1").Value) < 0 Then
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("qty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("qty1").Value * -1), 2) : Throw_Cnt += 1
                            Else
                                Throw_Str_Vch(Throw_Cnt) = FormatQty(.Fields("qty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + CDbl(.Fields("qty1").Value), 2) : Throw_Cnt += 1
                            End If
                            ' MTlqty1b takes the chosen unit's order total, or 0 when the subquery
                            ' found no order rows.
                            If (IsDBNull(.Fields("tlqty1").Value)) Then MTlqty1b = 0 Else MTlqty1b = (.Fields("tlqty1").Value)
                            .Fields("qty1").Value = .Fields("qty1").Value * -1
                            ' QryTot_GrandQty4, with flag Msqty1b, is the single running balance
                            ' for this mode. It is seeded from tlqty1 on the first adjustment row
                            ' just like the main balance, and reuses Monorm_only as scratch.
                            If Msqty1b = 0 Then
                                QryTot_GrandQty4 = (MTlqty1b) + (.Fields("qty1").Value) : Msqty1b = 1
                            Else
                                Monorm_only = QryTot_GrandQty4 + (.Fields("qty1").Value) : QryTot_GrandQty4 = Monorm_only
                            End If
                            ' A negative QryTot_GrandQty4 is likewise shown as its absolute value,
                            ' and later rows build on the signed figure.
                            If (QryTot_GrandQty4) < 0 Then Throw_Str_Vch(Throw_Cnt) = FormatQty((QryTot_GrandQty4) * -1, 2) : Throw_Cnt += 1 Else Throw_Str_Vch(Throw_Cnt) = FormatQty(QryTot_GrandQty4, 2) : Throw_Cnt += 1
                            If ReportFilters.Item(7) = "Y" Then
                                ' The rate goes to position 10, and the amount (rate times the
                                ' signed QryTot_GrandQty4) is written to position 11 on the same
                                ' line. The counter advances only after the footer update, so the
                                ' total lands under Amount.
                                Throw_Str_Vch(Throw_Cnt) = If(IsDBNull(.Fields("tlqty1").Value), "", FormatQty(Mjobwork_form14no / .Fields("tlqty1").Value, 2)) : Throw_Cnt += 1 : Throw_Str_Vch(Throw_Cnt) = If(IsDBNull(.Fields("tlqty1").Value), "", FormatQty((Mjobwork_form14no / .Fields("tlqty1").Value) * QryTot_GrandQty4, 2))
                                If Len(Trim(Throw_Total_Footer(Throw_Cnt))) = 0 Then Throw_Total_Footer(Throw_Cnt) = 0
                                Throw_Total_Footer(Throw_Cnt) = FormatQty(CDbl(Throw_Total_Footer(Throw_Cnt)) + If(IsDBNull(.Fields("tlqty1").Value), 0, CDbl((Mjobwork_form14no / .Fields("tlqty1").Value) * QryTot_GrandQty4)), 2) : Throw_Cnt += 1
                            End If
                        End If
                        ' Adjustment rows are added to the list with the same Tag layout as order
                        ' rows.
                        Dim itmx As New System.Windows.Forms.ListViewItem(Throw_Str_Vch)
                        itmx.Tag = .Fields("vchcode").Value & ";" & .Fields("series").Value & ";" & .Fields("vchtype").Value & ";"
                        MastList.Items.Add(itmx)
                    End If
                    ' MoveNext is the only advance, so an Exit Do from the abort check leaves the
                    ' remaining rows unread.
                    .MoveNext()
                Loop
            End With
        End If
        ' These list settings run after both branches, including the skip branch, once any rows
        ' have been added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both paths end with reportAbort and tmpentercnt True and the progress bar hidden, which
        ' is why a new load needs reportAbort cleared before it starts.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Exit Sub
    End Sub
End Class
