' Builds the pending job-work-in item-wise report in a ListView. It lays out columns from the unit
' mode and price flag in ReportFilters, then runs one SQL UNION ALL for one item, one
' ReportFilters(0) master, job id, ref code and rec type within a date range: the first half
' returns method=1 rows and the second half returns method=2 rows. It then walks the recordset in
' date order. Method=1 rows fill the ordered quantity, rate and amount cells, while method=2 rows
' fill the adjusted quantity and a pending balance carried from row to row in local variables.
' Column totals build up in Throw_Total_Footer by column index, and AppGlobals.reportAbort can
' stop the row loop partway.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by index: 0 is a name resolved to a type-2 master code for
    ''' mastercode2, 1 is the job id, 2 is the item name resolved to a type-6 master code for
    ''' mastercode1, 3 and 4 are the from and to dates, 5 is "Due" to filter on duedated instead of
    ''' dated, 6 is the unit mode (All, Main, Alternate or Sub), 7 is "Y" to add price and amount
    ''' columns, and 8 and 9 are the ref code and rec type. ReportReload is written back to the
    ''' caller.
    ''' </summary>
    Sub loadPendingJobWorkInItemwisedet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tmpCounter As Integer

        ' When the refresh box is checked and a report has already been loaded, nothing is queried
        ' or cleared. Only the flags, the progress bar and the view settings at the end are
        ' applied, so the list keeps the rows it already has.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before loading, so the next call with the refresh box checked takes the skip
            ' path above; a call with ReportReload False always rebuilds the report.
            ReportReload = True
            Dim cnt As Long
            Dim gridsr As Integer
            Dim SqlStr As String
            Dim Fields() As String
            Dim ListItm As ListViewItem
            ' Voucher types accepted for method=1 rows. The string is spliced as is into every SQL
            ' in(...) list that filters on vchtype, so it must stay a comma-separated list of
            ' numbers.
            Dim slctmasters As String = "11,4"


            LableHading.Text = "Pending Job Work In Item-Wise Details"
            ' Both items and columns are dropped because the new layout can have a different
            ' column count from the previous report.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            LoadReportHeadersText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            LoadReportHeadersText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Column order must match the order in which Fields is filled in the row loop, since
            ' each Fields slot becomes the subitem under the column with the same index. The first
            ' column, headed Ref. No., shows the job id.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In All mode each of the three units gets unit, ordered, adjusted and pending
            ' columns, each followed by a price column when ReportFilters(7) is Y, and one Amount
            ' column closes the row. That gives 22 columns with prices and 18 without.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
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
                ' Main, Alternate and Sub share one set of columns, and the query decides which
                ' unit's figures fill them: 12 columns with prices, 10 without.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If


            ' The period header uses the same two date formats as the Date and Due Date cells in
            ' the row loop.
            If AppGlobals.Comp_CompanyDateType = DMY Then
                Lbl_Header2.Text = "From : " & DateToText(ReportFilters(3)) & " To : " & DateToText(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

            ' duecndn repeats the report period inside every correlated subquery, on the same date
            ' column that the outer WHERE uses, so the subquery sums cover only rows inside the
            ' period.
            Dim duecndn As String = ""
            If ReportFilters(5) = "Due" Then
                duecndn = " and ip.duedated>=" & SqlFormatter.FormatDate(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & SqlFormatter.FormatDate(CDate(ReportFilters(4)), 0, False)
            Else
                duecndn = " and ip.dated>=" & SqlFormatter.FormatDate(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.FormatDate(CDate(ReportFilters(4)), 0, False)
            End If

            ' CLng makes a non-numeric ref code or rec type throw here, before any SQL is built.
            ' The trip through CStr gives a plain integer literal to splice into the query.
            Dim jobRefCode As String = CStr(CLng(ReportFilters(8)))
            Dim jobRecType As String = CStr(CLng(ReportFilters(9)))

            ' Fields holds one row's cell texts: 41 slots, more than the widest layout of 22
            ' columns needs.
            ReDim Fields(40)
            cnt = -1
            ' First half of the UNION: method=1 rows of the listed voucher types. Its quantity and
            ' amount subqueries match the outer row on mastercode1 only. Each sum therefore covers
            ' every matching method=1 row of the item for this ref code, rec type and period, not
            ' only the current voucher.
            SqlStr = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SqlStr = SqlStr & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters(6) = "All" Then

                ' The literal 0 columns (tlmqty1, pmqty1 and their alternate and sub twins) keep
                ' this half's column list in step with the second half, which computes those
                ' columns. UNION ALL pairs columns by position, so both halves must keep the same
                ' order and count.
                SqlStr = SqlStr & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name comes from two lookups: the item's master row (mastertype 6)
                ' supplies a code in v1, v4 or v8, and the name of the master with that code is
                ' returned.
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                ' The alternate and sub quantities sum different source columns from the main one
                ' and are multiplied by v6 or v11 after summing.
                SqlStr = SqlStr & " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                SqlStr = SqlStr & " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then

                ' In the single-unit modes the same quantities are aliased qty1, tlqty1 and pqty1,
                ' and the unit is aliased unit, so the row loop reads one set of names whatever
                ' the mode. ReportFilters(6) must be one of the four values, because the loop
                ' reads either these aliases or the m/a/s ones.
                SqlStr = SqlStr & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then

                SqlStr = SqlStr & " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then

                SqlStr = SqlStr & " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            End If
            ' amt sums v15+v18 over the item's method=1 rows. The loop shows its absolute value as
            ' the ordered amount, and tlamt is a 0 placeholder here.
            SqlStr = SqlStr & " (select sum(v15+v18) from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as amt,0 as tlamt"
            ' The outer rows are filtered on the same date column that duecndn uses in the
            ' subqueries.
            If ReportFilters(5) = "Due" Then
                SqlStr = SqlStr & "  from vchjobdetails where  method=1 and rectype = " & jobRecType & "  and vchtype in(" & slctmasters & ")  and duedated>=" & SqlFormatter.FormatDate(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & SqlFormatter.FormatDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SqlStr = SqlStr & "  from vchjobdetails where  method=1 and rectype = " & jobRecType & "  and vchtype in(" & slctmasters & ")  and dated>=" & SqlFormatter.FormatDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlFormatter.FormatDate(CDate(ReportFilters(4)), 0, False) & ""
            End If

            ' MasterName2Code turns the item name and the ReportFilters(0) name into codes.
            ' Together with the job id, ref code and rec type, these filters pin every row of both
            ' halves to one item, so the running balance in the loop never has to be split by
            ' item.
            SqlStr = SqlStr & " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            SqlStr = SqlStr & " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' Single quotes in the job id are doubled so the value stays inside its SQL string
            ' literal.
            SqlStr = SqlStr & " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode = " & jobRefCode & "  and rectype = " & jobRecType & ""
            ' Only the first half restricts vouchers through tran1.matissrectype; the second half
            ' has neither this filter nor the vchtype list.
            SqlStr = SqlStr & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(11))"
            ' Grouping merges detail lines of the same voucher into one report row. The scalar
            ' subqueries are unaffected because each one reads vchjobdetails again.
            SqlStr = SqlStr & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype"

            ' Second half: method=2 rows. Their quantity and amt subqueries also match vchcode, so
            ' those figures belong to the current voucher alone and are negated in SQL. The tl*
            ' columns repeat the item's method=1 totals and serve as the starting balance and as
            ' the base of the rate.
            SqlStr = SqlStr & " union all "
            SqlStr = SqlStr & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SqlStr = SqlStr & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters(6) = "All" Then

                SqlStr = SqlStr & " (select sum(v3+(v17*-1))*-1 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=2 " & duecndn & ") as mqty1,"
                SqlStr = SqlStr & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as tlmqty1,"
                SqlStr = SqlStr & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & ") as pmqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                SqlStr = SqlStr & " (select sum(v8+(v17*-1))*v6*-1 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=2 " & duecndn & ") as aqty1,"
                SqlStr = SqlStr & " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as tlaqty1,"
                SqlStr = SqlStr & " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & ") as paqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                SqlStr = SqlStr & " (select sum(v13+(v17*-1))*v11*-1 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=2 " & duecndn & ") as sqty1,"
                SqlStr = SqlStr & " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as tlsqty1,"
                SqlStr = SqlStr & " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & ") as psqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then

                SqlStr = SqlStr & " (select sum(v3+(v17*-1))*-1 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=2 " & duecndn & ") as qty1,"
                SqlStr = SqlStr & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as tlqty1,"
                SqlStr = SqlStr & " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & ") as pqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then

                SqlStr = SqlStr & " (select sum(v8+(v17*-1))*v6*-1 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=2 " & duecndn & ") as qty1,"
                SqlStr = SqlStr & " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as tlqty1,"
                SqlStr = SqlStr & " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & ") as pqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then

                SqlStr = SqlStr & " (select sum(v13+(v17*-1))*v11*-1 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=2 " & duecndn & ") as qty1,"
                SqlStr = SqlStr & " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as tlqty1,"
                SqlStr = SqlStr & " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & ") as pqty1,"
                SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            End If
            ' For method=2 rows the loop reads tlamt, not amt, so price and amount rest on the
            ' ordered amount.
            SqlStr = SqlStr & " (select sum(v15+v18)*-1 from vchjobdetails as ip where ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=2 " & duecndn & ") as amt,"
            SqlStr = SqlStr & " (select sum(v15+v18) from vchjobdetails as ip where ip.vchtype in(" & slctmasters & ")  and ip.rectype = " & jobRecType & "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & jobRefCode & "  and ip.method=1 " & duecndn & ") as tlamt"
            If ReportFilters(5) = "Due" Then
                SqlStr = SqlStr & "  from vchjobdetails where method=2 and rectype = " & jobRecType & "  and duedated>=" & SqlFormatter.FormatDate(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & SqlFormatter.FormatDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SqlStr = SqlStr & "  from vchjobdetails where method=2 and rectype = " & jobRecType & " and dated>=" & SqlFormatter.FormatDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlFormatter.FormatDate(CDate(ReportFilters(4)), 0, False) & ""
            End If

            SqlStr = SqlStr & " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            SqlStr = SqlStr & " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            SqlStr = SqlStr & " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode = " & jobRefCode & "  and rectype = " & jobRecType & ""
            ' Ordering by dated, then jobid, then method puts each date's method=1 rows ahead of
            ' its method=2 rows. The running balance in the loop depends on this order.
            SqlStr = SqlStr & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype order by dated,jobid,method"

            ' Running-balance state for method=2 rows. The *20 set serves the single-unit modes,
            ' and the *2, *21 and *22 sets serve the main, alternate and sub units in All mode.
            ' Each tSub* variable is 0 until its balance has been seeded from the ordered total
            ' and stays 1 after that.
            Dim TotalPurchaseQty20 As Double = 0, tSubTotalPurchaseQty20 As Double = 0, tTRunningBal20 As Double = 0, subTotalPurchaseQty20 As Double = 0
            Dim TotalPurchaseAmt2 As Double = 0, TotalPurchaseAmt As Double = 0
            Dim TotalPurchaseQty2 As Double = 0, tSubTotalPurchaseQty2 As Double = 0, tTRunningBal2 As Double = 0, subTotalPurchaseQty2 As Double = 0
            Dim TotalPurchaseQty21 As Double = 0, tSubTotalPurchaseQty21 As Double = 0, tTRunningBal21 As Double = 0, subTotalPurchaseQty21 As Double = 0
            Dim TotalPurchaseQty22 As Double = 0, tSubTotalPurchaseQty22 As Double = 0, tTRunningBal22 As Double = 0, subTotalPurchaseQty22 As Double = 0

            Dim rsTmp As New ADODB.Recordset
            rsTmp = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            tmpCounter = 1
            ' The loop stops at the next row once AppGlobals.reportAbort is True. The end of this method
            ' always sets it True, so the caller must reset it to False before a new load, or no
            ' rows are listed.
            Do While Not rsTmp.EOF
                If AppGlobals.reportAbort = True Then Exit Do
                ' tmpCounter starts at 1, so the last row reaches 100; for example, row 3 of 12
                ' sets the bar to 25.
                PrgressBar.Value = (tmpCounter / rsTmp.RecordCount) * 100
                tmpCounter = tmpCounter + 1

                ' Slots are cleared for every row so that a cell left unset, such as a null unit,
                ' shows blank instead of the previous row's text.
                Fields(0) = "" : Fields(1) = "" : Fields(2) = "" : Fields(3) = "" : Fields(4) = "" : Fields(5) = "" : Fields(6) = "" : Fields(7) = ""
                Fields(8) = "" : Fields(9) = "" : Fields(10) = "" : Fields(11) = "" : Fields(12) = "" : Fields(13) = "" : Fields(14) = "" : Fields(15) = ""
                Fields(16) = "" : Fields(17) = "" : Fields(18) = "" : Fields(19) = "" : Fields(20) = "" : Fields(21) = "" : Fields(22) = "" : Fields(23) = ""
                Fields(24) = "" : Fields(25) = "" : Fields(26) = "" : Fields(27) = "" : Fields(28) = "" : Fields(29) = "" : Fields(30) = "" : Fields(31) = ""
                Fields(32) = "" : Fields(33) = "" : Fields(34) = "" : Fields(35) = "" : Fields(36) = "" : Fields(37) = ""
                ' gridsr is the current column index. It advances after each cell and also indexes
                ' Throw_Total_Footer, so a cell and its footer total always share a column.
                gridsr = 0

                ' method=1 rows carry the ordered figures. Any other value takes the Else branch,
                ' and the query only returns method 1 or 2.
                If rsTmp.Fields("method").Value = 1 Then
                    ' A null amt becomes 0 and a negative one is made positive. For example, -500
                    ' gives 500, and with mqty1 = 20 the price cell then shows 25.00.
                    If IsDBNull(rsTmp.Fields("amt").Value) Then
                        TotalPurchaseAmt = 0
                    Else
                        If rsTmp.Fields("amt").Value < 0 Then
                            TotalPurchaseAmt = rsTmp.Fields("amt").Value * -1
                        Else
                            TotalPurchaseAmt = rsTmp.Fields("amt").Value
                        End If
                    End If

                    Fields(gridsr) = rsTmp.Fields("jobid").Value
                    gridsr += 1
                    ' Date cells follow the company date setting, as the period header does.
                    If AppGlobals.Comp_CompanyDateType = DMY Then
                        Fields(gridsr) = DateToText(rsTmp.Fields("dated").Value)
                    Else
                        Fields(gridsr) = Format(rsTmp.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    gridsr += 1
                    If AppGlobals.Comp_CompanyDateType = DMY Then
                        Fields(gridsr) = DateToText(rsTmp.Fields("duedated").Value)
                    Else
                        Fields(gridsr) = Format(rsTmp.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    gridsr += 1
                    Fields(gridsr) = Trim(rsTmp.Fields("vchno").Value)
                    gridsr += 1
                    ' The numeric voucher type is shown by its short name, while the raw value
                    ' goes into the row tag.
                    Fields(gridsr) = AppGlobals.MasterData.Vchtype2ShortName(rsTmp.Fields("vchtype").Value)
                    gridsr += 1
                    Fields(gridsr) = rsTmp.Fields("pname").Value
                    gridsr += 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rsTmp.Fields("munit").Value) Then
                            Fields(gridsr) = rsTmp.Fields("munit").Value
                        End If
                        gridsr += 1
                        Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("mqty1").Value), 2)
                        ' A blank footer slot is seeded with 0 before its first addition. The
                        ' stored text total is then converted back to a number for the sum and
                        ' saved again formatted to two places.
                        If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                        Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("mqty1").Value), 2)
                        gridsr += 1
                        ' The adjusted and pending cells stay blank on method=1 rows; only
                        ' method=2 rows fill them.
                        Fields(gridsr) = ""
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        ' The price cell exists only when ReportFilters(7) is Y, so gridsr
                        ' advances only then, which keeps later cells under the right headers.
                        If ReportFilters(7) = "Y" Then
                            Fields(gridsr) = FormatAmount(TotalPurchaseAmt / rsTmp.Fields("mqty1").Value, 2)
                            gridsr += 1
                        End If

                        If Not IsDBNull(rsTmp.Fields("aunit").Value) Then
                            Fields(gridsr) = rsTmp.Fields("aunit").Value
                        End If
                        gridsr += 1
                        Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                        Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("aqty1").Value), 2)
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        If ReportFilters(7) = "Y" Then
                            Fields(gridsr) = FormatAmount(TotalPurchaseAmt / rsTmp.Fields("aqty1").Value, 2)
                            gridsr += 1
                        End If
                        If Not IsDBNull(rsTmp.Fields("sunit").Value) Then
                            Fields(gridsr) = rsTmp.Fields("sunit").Value
                        End If
                        gridsr += 1
                        Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                        Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("sqty1").Value), 2)
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        If ReportFilters(7) = "Y" Then
                            Fields(gridsr) = FormatAmount(TotalPurchaseAmt / rsTmp.Fields("sqty1").Value, 2)
                            gridsr += 1
                            ' Amount is the absolute amt. It is shown once, at the end of the All
                            ' row, and added to its footer column.
                            Fields(gridsr) = FormatAmount(TotalPurchaseAmt, 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + TotalPurchaseAmt, 2)
                            gridsr += 1
                        End If
                    Else
                        If Not IsDBNull(rsTmp.Fields("unit").Value) Then
                            Fields(gridsr) = rsTmp.Fields("unit").Value
                        End If
                        gridsr += 1
                        ' Same steps as the All branch, for the one unit that the query selected.
                        Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                        Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("qty1").Value), 2)
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        If ReportFilters(7) = "Y" Then
                            Fields(gridsr) = FormatAmount(TotalPurchaseAmt / rsTmp.Fields("qty1").Value, 2)
                            gridsr += 1
                            Fields(gridsr) = FormatAmount(TotalPurchaseAmt, 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + TotalPurchaseAmt, 2)
                            gridsr += 1
                        End If
                    End If
                    ListItm = New ListViewItem(Fields)
                    ' Anything reading the tag splits it on ';': part 0 is vchcode, part 1 is the
                    ' series code, and part 2 is vchtype, followed by a trailing separator.
                    ListItm.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("series").Value & ";" & rsTmp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ListItm)
                Else
                    ' tlamt repeats the item's ordered amount on every method=2 row, and its
                    ' absolute value becomes the numerator of the rate below.
                    If IsDBNull(rsTmp.Fields("tlamt").Value) Then
                        TotalPurchaseAmt2 = 0
                    Else
                        If rsTmp.Fields("tlamt").Value < 0 Then
                            TotalPurchaseAmt2 = rsTmp.Fields("tlamt").Value * -1
                        Else
                            TotalPurchaseAmt2 = rsTmp.Fields("tlamt").Value
                        End If
                    End If
                    Fields(gridsr) = rsTmp.Fields("jobid").Value
                    gridsr += 1
                    If AppGlobals.Comp_CompanyDateType = DMY Then
                        Fields(gridsr) = DateToText(rsTmp.Fields("dated").Value)
                    Else
                        Fields(gridsr) = Format(rsTmp.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    gridsr += 1
                    If AppGlobals.Comp_CompanyDateType = DMY Then
                        Fields(gridsr) = DateToText(rsTmp.Fields("duedated").Value)
                    Else
                        Fields(gridsr) = Format(rsTmp.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    gridsr += 1
                    Fields(gridsr) = Trim(rsTmp.Fields("vchno").Value)
                    gridsr += 1
                    Fields(gridsr) = AppGlobals.MasterData.Vchtype2ShortName(rsTmp.Fields("vchtype").Value)
                    gridsr += 1
                    Fields(gridsr) = rsTmp.Fields("pname").Value
                    gridsr += 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rsTmp.Fields("munit").Value) Then
                            Fields(gridsr) = rsTmp.Fields("munit").Value
                        End If
                        gridsr += 1
                        ' The ordered cell is blank on method=2 rows. The adjusted quantity that
                        ' follows is always shown and added to the footer as a positive number,
                        ' whatever its sign in the query.
                        Fields(gridsr) = ""
                        gridsr += 1
                        If rsTmp.Fields("mqty1").Value < 0 Then
                            Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("mqty1").Value * -1), 2)
                            gridsr += 1
                        Else
                            Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("mqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("mqty1").Value), 2)
                            gridsr += 1
                        End If
                        ' A null ordered total, meaning no matching method=1 rows, counts as 0.
                        If IsDBNull(rsTmp.Fields("tlmqty1").Value) Then
                            subTotalPurchaseQty2 = 0
                        Else
                            subTotalPurchaseQty2 = rsTmp.Fields("tlmqty1").Value
                        End If
                        ' The adjustment is negated in the recordset itself, so later reads of
                        ' mqty1 in this row see the flipped value. The first method=2 row seeds
                        ' the balance from the ordered total, and later rows only add to the
                        ' carried balance and ignore tlmqty1. For example, tlmqty1 = 50 with mqty1
                        ' = 20 gives 30, and a next row with mqty1 = 10 gives 20.
                        rsTmp.Fields("mqty1").Value = rsTmp.Fields("mqty1").Value * -1
                        If tSubTotalPurchaseQty2 = 0 Then
                            TotalPurchaseQty2 = subTotalPurchaseQty2 + rsTmp.Fields("mqty1").Value
                            tSubTotalPurchaseQty2 = 1
                        Else
                            tTRunningBal2 = TotalPurchaseQty2 + rsTmp.Fields("mqty1").Value
                            TotalPurchaseQty2 = tTRunningBal2
                        End If
                        ' The pending cell shows the balance without its sign, but the signed
                        ' value is what carries on to the next row.
                        If TotalPurchaseQty2 < 0 Then
                            Fields(gridsr) = FormatAmount(TotalPurchaseQty2 * -1, 2)
                            gridsr += 1
                        Else
                            Fields(gridsr) = FormatAmount(TotalPurchaseQty2, 2)
                            gridsr += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Rate = ordered amount / ordered quantity; for example, tlamt 1000
                            ' over tlmqty1 50 gives 20.00. When tlmqty1 is null the cell stays
                            ' blank, but the column still advances.
                            If Not IsDBNull(rsTmp.Fields("tlmqty1").Value) Then Fields(gridsr) = FormatAmount(TotalPurchaseAmt2 / rsTmp.Fields("tlmqty1").Value, 2)
                            gridsr += 1
                        End If

                        ' The alternate unit repeats the main-unit steps with aqty1, tlaqty1 and
                        ' its own running balance.
                        If Not IsDBNull(rsTmp.Fields("aunit").Value) Then
                            Fields(gridsr) = rsTmp.Fields("aunit").Value
                        End If
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        If rsTmp.Fields("aqty1").Value < 0 Then
                            Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("aqty1").Value * -1), 2)
                            gridsr += 1
                        Else
                            Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("aqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("aqty1").Value), 2)
                            gridsr += 1

                        End If
                        If IsDBNull(rsTmp.Fields("tlaqty1").Value) Then
                            subTotalPurchaseQty21 = 0
                        Else
                            subTotalPurchaseQty21 = rsTmp.Fields("tlaqty1").Value
                        End If
                        rsTmp.Fields("aqty1").Value = rsTmp.Fields("aqty1").Value * -1
                        If tSubTotalPurchaseQty21 = 0 Then
                            TotalPurchaseQty21 = subTotalPurchaseQty21 + rsTmp.Fields("aqty1").Value
                            tSubTotalPurchaseQty21 = 1
                        Else
                            tTRunningBal21 = TotalPurchaseQty21 + rsTmp.Fields("aqty1").Value
                            TotalPurchaseQty21 = tTRunningBal21
                        End If
                        If TotalPurchaseQty21 < 0 Then
                            Fields(gridsr) = FormatAmount(TotalPurchaseQty21 * -1, 2)
                            gridsr += 1
                        Else
                            Fields(gridsr) = FormatAmount(TotalPurchaseQty21, 2)
                            gridsr += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsTmp.Fields("tlaqty1").Value) Then Fields(gridsr) = FormatAmount(TotalPurchaseAmt2 / rsTmp.Fields("tlaqty1").Value, 2)
                            gridsr += 1
                        End If

                        ' The sub unit repeats the same steps with sqty1, tlsqty1 and its own
                        ' running balance.
                        If Not IsDBNull(rsTmp.Fields("sunit").Value) Then
                            Fields(gridsr) = rsTmp.Fields("sunit").Value
                        End If
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        If rsTmp.Fields("sqty1").Value < 0 Then
                            Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("sqty1").Value * -1), 2)
                            gridsr += 1
                        Else
                            Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("sqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("sqty1").Value), 2)
                            gridsr += 1
                        End If
                        If IsDBNull(rsTmp.Fields("tlsqty1").Value) Then
                            subTotalPurchaseQty22 = 0
                        Else
                            subTotalPurchaseQty22 = rsTmp.Fields("tlsqty1").Value
                        End If
                        rsTmp.Fields("sqty1").Value = rsTmp.Fields("sqty1").Value * -1
                        If tSubTotalPurchaseQty22 = 0 Then
                            TotalPurchaseQty22 = subTotalPurchaseQty22 + rsTmp.Fields("sqty1").Value
                            tSubTotalPurchaseQty22 = 1
                        Else
                            tTRunningBal22 = TotalPurchaseQty22 + rsTmp.Fields("sqty1").Value
                            TotalPurchaseQty22 = tTRunningBal22
                        End If
                        If TotalPurchaseQty22 < 0 Then
                            Fields(gridsr) = FormatAmount(TotalPurchaseQty22 * -1, 2)
                            gridsr += 1
                        Else
                            Fields(gridsr) = FormatAmount(TotalPurchaseQty22, 2)
                            gridsr += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsTmp.Fields("tlsqty1").Value) Then Fields(gridsr) = FormatAmount(TotalPurchaseAmt2 / rsTmp.Fields("tlsqty1").Value, 2)
                            gridsr += 1
                        End If

                        ' The single Amount cell values the main-unit pending balance at the
                        ' ordered rate. With tlamt 1000, tlmqty1 50 and a balance of 30 it shows
                        ' 600.00. The balance keeps its sign here, unlike in the pending cell.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsTmp.Fields("tlmqty1").Value) Then Fields(gridsr) = FormatAmount(TotalPurchaseAmt2 / rsTmp.Fields("tlmqty1").Value * TotalPurchaseQty2, 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            If Not IsDBNull(rsTmp.Fields("tlmqty1").Value) Then Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + TotalPurchaseAmt2 / rsTmp.Fields("tlmqty1").Value * TotalPurchaseQty2, 2)
                            gridsr += 1
                        End If

                    Else
                        If Not IsDBNull(rsTmp.Fields("unit").Value) Then
                            Fields(gridsr) = rsTmp.Fields("unit").Value
                        End If
                        gridsr += 1
                        Fields(gridsr) = ""
                        gridsr += 1
                        ' The adjusted quantity is shown and totalled as a positive number, as in
                        ' the All branch.
                        If rsTmp.Fields("qty1").Value < 0 Then
                            Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("qty1").Value * -1), 2)
                            gridsr += 1
                        Else
                            Fields(gridsr) = FormatAmount(CDbl(rsTmp.Fields("qty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + CDbl(rsTmp.Fields("qty1").Value), 2)
                            gridsr += 1
                        End If
                        ' A null ordered total counts as 0 before it seeds the balance.
                        If IsDBNull(rsTmp.Fields("tlqty1").Value) Then
                            subTotalPurchaseQty20 = 0
                        Else
                            subTotalPurchaseQty20 = rsTmp.Fields("tlqty1").Value
                        End If
                        ' As in the All branch, qty1 is negated first. For example, tlqty1 = 100
                        ' and qty1 = 30 give 70.
                        rsTmp.Fields("qty1").Value = rsTmp.Fields("qty1").Value * -1
                        If tSubTotalPurchaseQty20 = 0 Then
                            TotalPurchaseQty20 = subTotalPurchaseQty20 + rsTmp.Fields("qty1").Value
                            tSubTotalPurchaseQty20 = 1
                        Else
                            tTRunningBal20 = TotalPurchaseQty20 + rsTmp.Fields("qty1").Value
                            TotalPurchaseQty20 = tTRunningBal20
                        End If
                        ' As in the All branch, only the displayed text drops the sign;
                        ' TotalPurchaseQty20 keeps it for the next row.
                        If TotalPurchaseQty20 < 0 Then
                            Fields(gridsr) = FormatAmount(TotalPurchaseQty20 * -1, 2)
                            gridsr += 1
                        Else

                            Fields(gridsr) = FormatAmount(TotalPurchaseQty20, 2)
                            gridsr += 1
                        End If
                        ' Price and amount use the same formulas as the All branch, with tlqty1
                        ' and TotalPurchaseQty20: for example, tlamt 1000, tlqty1 100 and a
                        ' balance of 70 give 10.00 and 700.00.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsTmp.Fields("tlqty1").Value) Then Fields(gridsr) = FormatAmount(TotalPurchaseAmt2 / rsTmp.Fields("tlqty1").Value, 2)
                            gridsr += 1
                            If Not IsDBNull(rsTmp.Fields("tlqty1").Value) Then Fields(gridsr) = FormatAmount(TotalPurchaseAmt2 / rsTmp.Fields("tlqty1").Value * TotalPurchaseQty20, 2)
                            If Len(Trim(Throw_Total_Footer(gridsr))) = 0 Then Throw_Total_Footer(gridsr) = 0
                            If Not IsDBNull(rsTmp.Fields("tlqty1").Value) Then Throw_Total_Footer(gridsr) = FormatAmount(Throw_Total_Footer(gridsr) + TotalPurchaseAmt2 / rsTmp.Fields("tlqty1").Value * TotalPurchaseQty20, 2)
                            gridsr += 1
                        End If
                    End If
                    ListItm = New ListViewItem(Fields)
                    ListItm.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("series").Value & ";" & rsTmp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ListItm)
                End If
                ' MoveNext is the last step of each pass; an abort leaves the loop before the next
                ' row is read.
                rsTmp.MoveNext()
            Loop
            rsTmp.Close()
        End If
        ' These settings run on both paths, including the skip path, so the list always ends in
        ' details view with grid lines and whole-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both paths end here: the progress bar is hidden, and DoEvents lets the form repaint
        ' before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
