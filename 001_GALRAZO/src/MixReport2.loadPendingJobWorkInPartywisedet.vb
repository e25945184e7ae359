' Builds a ListView report of one party's job work for one item and one job id over a date range.
' Method 1 voucher rows show ordered quantities; method 2 rows show adjusted quantities and a
' running pending balance. The single partial-class method first lays out columns from the unit
' mode and price flag in ReportFilters. It then assembles one UNION ALL query whose two halves
' return method 1 and method 2 rows with the same column list. It walks the recordset in date
' order, fills a reused string array for each row, and adds numeric cells into the caller's
' Throw_Total_Footer array by column index; both paths end by resetting the CompanyInfo flags and
' the progress bar.
Imports ADODB
Imports System.Data.SQLite
Imports System.Drawing.Printing
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job id, 2 item name, 3 and 4 the from and
    ''' to dates, 5 "Due" to filter on due date instead of voucher date, 6 the unit mode ("All",
    ''' "Main", "Alternate" or "Sub"), 7 "Y" for price and amount columns, 8 the refcode value and 9
    ''' the rectype value. The labels, list, footer array and ReportReload are ByRef, so the caller
    ''' sees what this method writes into them.
    ''' </summary>
    Public Sub loadPendingJobWorkInPartywisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowIndex As Integer
        Dim vchtypes As String
        Dim Master() As String
        Dim mItem As ListViewItem
        Dim Cnt2 As Integer
        Dim mcnt1 As Long
        Dim SQLAdd2, SQLstring As String
        Dim adjqty, adjcnt, pendingqty, Tlqty, Tlamt, amt As Double
        Dim madjqty, madjcnt, mpendingqty, mTlqty As Double
        Dim aadjqty, aadjcnt, apendingqty, aTlqty As Double
        Dim sadjqty, sadjcnt, spendingqty, sTlqty As Double
        ' With RefreshReport checked and ReportReload already True from an earlier build, nothing
        ' is queried or cleared. The list keeps its rows and only the closing flag and
        ' progress-bar steps run. While the box stays checked, ReportReload has to go back to
        ' False before the report is rebuilt.
        If RefreshReport.Checked And ReportReload = True Then
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building, so a later call with RefreshReport checked skips the rebuild
            ' and keeps the rows made here.
            ReportReload = True
            ' Voucher types 11 and 4 are the only ones accepted by the method 1 half of the query
            ' and by every tl* total; the method 2 half has no vchtype filter.
            vchtypes = "11,4"
            LableHading.Text = "Pending Job Work In Party wise details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            setPrintingHedding(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            setPrintingHedding(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The six leading columns are shared by every mode; the loop fills the Ref. No. column
            ' with the job id.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' In "All" mode each unit gets a group of unit, ordered, adjusted and pending columns.
            ' With the price flag off, the groups sit at 6-9, 10-13 and 14-17. With it on, each
            ' group gains a Price column and the last group also gets an Amount, giving 6-10,
            ' 11-15 and 16-21. The loop writes cells and footer totals through a counter that must
            ' step through exactly this order.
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
                ' Any mode other than "All" uses one unit group at 6-9, plus Price at 10 and
                ' Amount at 11 when the price flag is "Y".
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The period header follows the company's date setting: alternate calendar text when
            ' it matches AltDateTypeName, otherwise dd-MM-yyyy. The loop makes the same choice for
            ' each row's dates.
            If CompanyInfo.Comp_CompanyDateType = AltDateTypeName Then
                Lbl_Header2.Text = "From : " + ToAltDateText(CDate(ReportFilters(3))) + " To : " + ToAltDateText(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            ' Master is one 41-slot array reused for every row; ListViewItem takes the whole
            ' array, with slot 0 as the item text and the rest as subitems.
            ReDim Master(40)
            mcnt1 = -1
            ' SQLAdd2 is the date filter that every correlated subquery repeats on its ip alias.
            ' It tests the same column as the outer WHERE (duedated when filter 5 is "Due", dated
            ' otherwise), so each subquery sums only rows inside the reported period. A row
            ' outside the range is left out of every quantity and amount total.
            If ReportFilters(5) = "Due" Then
                SQLAdd2 = " and ip.duedated>=" & DateToSqlText(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & DateToSqlText(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SQLAdd2 = " and ip.dated>=" & DateToSqlText(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & DateToSqlText(CDate(ReportFilters(4)), 0, False) & ""
            End If

            ' The first half returns one row per grouped method 1 voucher. Its per-voucher
            ' subqueries use only conditions the outer row already meets, tied to its vchcode.
            ' Each sum therefore covers at least the grouped rows themselves, plus any other
            ' method 1 rows of the same voucher, job and party in the period.
            SQLstring = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SQLstring = SQLstring + "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters(6) = "All" Then
                ' This subquery is tied to the outer row by item, voucher, job id and party, so
                ' every method 1 row carries the quantity of its own voucher.
                SQLstring = SQLstring + " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Unit names come in two steps. The item's own master1 row with mastertype 6 holds
                ' a unit code in v1 (v4 for alternate, v8 for sub), and the outer lookup turns
                ' that code into a name. A missing code gives NULL, which the loop leaves as a
                ' blank cell.
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as munit, "

                ' Alternate and sub quantities subtract v17 from v8 or v13 before summing and
                ' multiply the sum by v6 or v11; the main quantity has no multiplier.
                SQLstring = SQLstring + " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as aunit, "
                SQLstring = SQLstring + " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit modes alias the chosen quantity and unit as qty1 and unit, so one
                ' branch of the loop serves all three; only the source columns and multiplier
                ' differ.
                SQLstring = SQLstring + " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SQLstring = SQLstring + " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SQLstring = SQLstring + " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as unit, "
            End If

            ' Likewise, amt is the total of v15+v18 over this voucher's method 1 rows in the
            ' range.
            SQLstring = SQLstring + " (select sum(v15+v18) from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as amt,0 as tlamt"
            ' The outer WHERE of the first half keeps method 1 rows of the allowed voucher types
            ' in the period, on the same date column that SQLAdd2 uses.
            If ReportFilters(5) = "Due" Then
                SQLstring = SQLstring + " " &
                     " from vchjobdetails where " &
                    " method=1 and rectype = " & ReportFilters(9) &
                    "  and vchtype in(" & vchtypes & ")  and duedated>=" &
                    DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & DateToSqlText(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SQLstring = SQLstring + " " &
                     " from vchjobdetails where " &
                    " method=1 and rectype = " & ReportFilters(9) &
                    "  and vchtype in(" & vchtypes & ")  and dated>=" &
                    DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSqlText(CDate(ReportFilters(4)), 0, False) & ""
            End If


            ' Item and party names are turned into codes with master types 6 and 2. The same
            ' lookups appear again in the second half, so both halves are pinned to one item and
            ' one party.
            SQLstring = SQLstring + " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & "  "
            SQLstring = SQLstring + " and mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ""

            ' The job id is embedded as a quoted literal with single quotes doubled; refcode and
            ' rectype go in as raw text. Together with the item and party codes, this pins every
            ' row of the result to one job, item and party, which is what lets the loop keep a
            ' single running balance for the whole recordset.
            SQLstring = SQLstring + " and jobid = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & ReportFilters(8) &
                      "  and rectype = " & ReportFilters(9) & ""
            ' Only vouchers whose tran1 record has matissrectype 11 reach the first half; the
            ' second half has no such test.
            SQLstring = SQLstring + " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(11))"
            ' Grouping by the voucher columns collapses several lines of one voucher into a single
            ' report row; the correlated subqueries supply its sums.
            SQLstring = SQLstring + " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype"

            ' UNION ALL matches columns by position, so both halves must list the same columns in
            ' the same order. That is why the first half emits literal zeros for tlmqty1, pmqty1
            ' and the other tl and p columns, and the second half fills them with subqueries.
            ' Adding a column to one half without the other breaks the query or shifts values
            ' under the wrong names.
            SQLstring = SQLstring + " union all "
            SQLstring = SQLstring + " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SQLstring = SQLstring + "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters(6) = "All" Then
                ' In the second half, mqty1 is the sum of v3 less v17 over method 2 rows in the
                ' period, negated by the trailing *-1. It matches vchcode, item, refcode and
                ' rectype, but not jobid or party.
                SQLstring = SQLstring + " (select sum(v3+(v17*-1))*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=2) as mqty1,"
                ' tlmqty1 is the total method 1 quantity of the item, job id and party over the
                ' whole date range, not of this voucher. The loop uses it as the starting pending
                ' balance and as the divisor for the rate.
                SQLstring = SQLstring + " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as tlmqty1,"
                SQLstring = SQLstring + " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pmqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as munit, "

                ' Alternate and sub adjusted quantities follow the same pattern with the v6 and
                ' v11 multipliers, and are negated as well.
                SQLstring = SQLstring + " (select sum(v8+(v17*-1))*v6*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=2) as aqty1,"
                SQLstring = SQLstring + " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as tlaqty1,"
                SQLstring = SQLstring + " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as paqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as aunit, "
                SQLstring = SQLstring + " (select sum(v13+(v17*-1))*v11*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=2) as sqty1,"
                SQLstring = SQLstring + " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as tlsqty1,"
                SQLstring = SQLstring + " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as psqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then
                ' In single-unit modes the adjusted quantity is qty1 and the range total is
                ' tlqty1, which is what the non-"All" branch of the loop reads.
                SQLstring = SQLstring + " (select sum(v3+(v17*-1))*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=2) as qty1,"
                SQLstring = SQLstring + " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as tlqty1,"
                SQLstring = SQLstring + " (select sum(v3+(v17*-1)) from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SQLstring = SQLstring + " (select sum(v8+(v17*-1))*v6*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=2) as qty1,"
                SQLstring = SQLstring + " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as tlqty1,"
                SQLstring = SQLstring + " (select sum(v8+(v17*-1))*v6 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SQLstring = SQLstring + " (select sum(v13+(v17*-1))*v11*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=2) as qty1,"
                SQLstring = SQLstring + " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as tlqty1,"
                SQLstring = SQLstring + " (select sum(v13+(v17*-1))*v11 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                SQLstring = SQLstring + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1 " &
                                        " and m.mastertype=6))as unit, "
            End If
            SQLstring = SQLstring + " (select sum(v15+v18)*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=2) as amt,"
            ' tlamt is the total method 1 amount of the job id and party over the range. The loop
            ' divides it by the total ordered quantity to get an average rate.
            SQLstring = SQLstring + " (select sum(v15+v18) from vchjobdetails as ip where ip.vchtype in(" & vchtypes & ") " &
                                        " and ip.rectype = " & ReportFilters(9) &
                                        "  and ip.mastercode1=vchjobdetails.mastercode1 " & SQLAdd2 &
                                        " and ip.jobid=vchjobdetails.jobid and ip.mastercode2=vchjobdetails.mastercode2  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) &
                                        "  and ip.method=1) as tlamt"
            ' The second half's WHERE keeps method 2 rows in the period with no voucher-type or
            ' tran1 filter. It then applies the same item, party, job id, refcode and rectype
            ' conditions.
            If ReportFilters(5) = "Due" Then
                SQLstring = SQLstring + " " &
                     " from vchjobdetails where" &
                    " method=2 and rectype = " & ReportFilters(9) &
                    "  and duedated>=" & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & DateToSqlText(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SQLstring = SQLstring + " " &
                     " from vchjobdetails where" &
                    " method=2 and rectype = " & ReportFilters(9) &
                    " and dated>=" & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSqlText(CDate(ReportFilters(4)), 0, False) & ""
            End If


            SQLstring = SQLstring + " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & "  "
            SQLstring = SQLstring + " and mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ""

            SQLstring = SQLstring + " and jobid = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & ReportFilters(8) &
                      "  and rectype = " & ReportFilters(9) & ""

            ' The ORDER BY applies to the whole union: by date, then job id, then method. On any
            ' one date, method 1 rows therefore come before method 2 rows. The loop builds its
            ' running pending balance in this order, so changing the sort changes the Pending
            ' column of every method 2 row.
            SQLstring = SQLstring + " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype order by dated,jobid,method"
            ' Running-balance state for method 2 rows. The *adjcnt flags mark whether a first row
            ' has been seen, *adjqty holds the current balance and *Tlqty holds the range total.
            ' Each unit group has its own set: m, a and s for "All", plain names for single-unit
            ' modes. They are set once here and never reset inside the loop.
            adjqty = 0
            adjcnt = 0
            pendingqty = 0
            Tlqty = 0
            Tlamt = 0
            amt = 0
            madjqty = 0
            madjcnt = 0
            mpendingqty = 0
            mTlqty = 0
            aadjqty = 0
            aadjcnt = 0
            apendingqty = 0
            aTlqty = 0
            sadjqty = 0
            sadjcnt = 0
            spendingqty = 0
            sTlqty = 0
            Dim rs2 As New ADODB.Recordset
            ' The returned recordset is read forward with MoveNext and closed after the loop.
            rs2 = QueryExecutor.RunSqlQueryReturn(SQLstring, 1)
            ReportRowIndex = 1
            ' The loop stops early when CompanyInfo.reportAbort is True. This method never sets it
            ' False and sets it True on the way out, so it has to be cleared before the call for
            ' any row to be shown.
            While rs2.EOF <> True
                If CompanyInfo.reportAbort = True Then
                    Exit While
                End If
                ' Progress is the 1-based row position over RecordCount, as a percentage; with 50
                ' rows the first row shows 2 and the 25th shows 50.
                PrgressBar.Value = (ReportRowIndex / rs2.RecordCount) * 100
                ReportRowIndex += 1
                ''initialize array
                Master(0) = ""
                Master(1) = ""
                Master(2) = ""
                Master(3) = ""
                Master(4) = ""
                Master(5) = ""
                Master(6) = ""
                Master(7) = ""
                Master(8) = ""
                Master(9) = ""
                Master(10) = ""
                Master(11) = ""
                Master(12) = ""
                Master(13) = ""
                Master(14) = ""
                Master(15) = ""
                Master(16) = ""
                Master(17) = ""
                Master(18) = ""
                Master(19) = ""
                Master(20) = ""
                Master(21) = ""
                Master(22) = ""
                Master(23) = ""
                Master(24) = ""
                Master(25) = ""
                Master(26) = ""
                Master(27) = ""
                Master(28) = ""
                Master(29) = ""
                Master(30) = ""
                Master(31) = ""
                Master(32) = ""
                Master(33) = ""
                Master(34) = ""
                Master(35) = ""
                Master(36) = ""
                Master(37) = ""
                ' Cnt2 is the column counter. Every write is followed by an increment, so its
                ' value at each write must equal the column index set up above. It is also the
                ' index into Throw_Total_Footer.
                Cnt2 = 0
                ' Method 1 rows fill only the ordered quantity, price and amount cells. Method 2
                ' rows fill the adjusted and pending cells instead, so each row type populates a
                ' different subset of the same columns.
                If rs2.Fields("method").Value = 1 Then
                    ' amt is taken as an absolute value and defaults to 0 when the subquery
                    ' returns NULL.
                    If IsDBNull(rs2.Fields("amt").Value) Then
                        amt = 0
                    Else
                        If rs2.Fields("amt").Value < 0 Then
                            amt = rs2.Fields("amt").Value * -1
                        Else
                            amt = rs2.Fields("amt").Value
                        End If

                    End If
                    ' The first six cells are the same for both row types: job id, voucher date,
                    ' due date, trimmed voucher number, the short name of vchtype, and the item
                    ' name.
                    Master(Cnt2) = rs2.Fields("jobid").Value
                    Cnt2 = Cnt2 + 1

                    If CompanyInfo.Comp_CompanyDateType = AltDateTypeName Then
                        Master(Cnt2) = ToAltDateText(CDate(rs2.Fields("dated").Value))
                    Else
                        Master(Cnt2) = Format(rs2.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    Cnt2 = Cnt2 + 1
                    If CompanyInfo.Comp_CompanyDateType = AltDateTypeName Then
                        Master(Cnt2) = ToAltDateText(CDate(rs2.Fields("duedated").Value))
                    Else
                        Master(Cnt2) = Format(rs2.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    Cnt2 = Cnt2 + 1
                    Master(Cnt2) = Trim(rs2.Fields("vchno").Value)
                    Cnt2 = Cnt2 + 1
                    Master(Cnt2) = MasterData.Vchtype2ShortName(rs2.Fields("vchtype").Value)
                    Cnt2 = Cnt2 + 1
                    Master(Cnt2) = rs2.Fields("Iname").Value

                    Cnt2 = Cnt2 + 1

                    ' In "All" mode each unit group writes the unit, the ordered quantity, two
                    ' blank cells and an optional price; the unit cell stays blank when its lookup
                    ' is NULL.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rs2.Fields("munit").Value) Then
                            Master(Cnt2) = rs2.Fields("munit").Value
                        End If
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = FormatAmount(rs2.Fields("mqty1").Value, 2)
                        ' Footer totals are kept per column as formatted strings. A blank entry is
                        ' first set to 0; then the entry and the row value are added as numbers
                        ' and formatted again to 2 decimals. For example, a total of 120 plus an
                        ' mqty1 of 30 becomes 150.
                        If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                        Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("mqty1").Value), 2)
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        If ReportFilters(7) = "Y" Then
                            ' The price cell is the voucher amount divided by this unit's
                            ' quantity; for amt 600 and mqty1 120 it shows 5 to 2 decimals. Each
                            ' unit group divides the same amt by its own quantity.
                            Master(Cnt2) = FormatAmount(amt / rs2.Fields("mqty1").Value, 2)
                            Cnt2 = Cnt2 + 1
                        End If

                        If Not IsDBNull(rs2.Fields("aunit").Value) Then
                            Master(Cnt2) = rs2.Fields("aunit").Value
                        End If
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = FormatAmount(rs2.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                        Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("aqty1").Value), 2)
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        If ReportFilters(7) = "Y" Then
                            Master(Cnt2) = FormatAmount(amt / rs2.Fields("aqty1").Value, 2)
                            Cnt2 = Cnt2 + 1
                        End If

                        If Not IsDBNull(rs2.Fields("sunit").Value) Then
                            Master(Cnt2) = rs2.Fields("sunit").Value
                        End If
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = FormatAmount(rs2.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                        Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("sqty1").Value), 2)
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        If ReportFilters(7) = "Y" Then
                            Master(Cnt2) = FormatAmount(amt / rs2.Fields("sqty1").Value, 2)
                            Cnt2 = Cnt2 + 1
                            ' Only the last group's Amount cell carries amt itself, and only that
                            ' cell is summed into the footer among the amount columns.
                            Master(Cnt2) = FormatAmount(amt, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + amt, 2)
                            Cnt2 = Cnt2 + 1
                        End If
                    Else
                        If Not IsDBNull(rs2.Fields("unit").Value) Then
                            Master(Cnt2) = rs2.Fields("unit").Value
                        End If
                        Cnt2 = Cnt2 + 1
                        ' Single-unit method 1 rows use qty1 the same way: ordered quantity at
                        ' column 7, and price at 10 and amount at 11 when prices are shown.
                        Master(Cnt2) = FormatAmount(rs2.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                        Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("qty1").Value), 2)
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        If ReportFilters(7) = "Y" Then
                            Master(Cnt2) = FormatAmount(amt / rs2.Fields("qty1").Value, 2)
                            Cnt2 = Cnt2 + 1
                            Master(Cnt2) = FormatAmount(amt, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + amt, 2)
                            Cnt2 = Cnt2 + 1
                        End If
                    End If
                    ' The Tag packs vchcode, the series code from tran1 and vchtype, each followed
                    ' by a semicolon.
                    mItem = New ListViewItem(Master)
                    mItem.Tag = rs2.Fields("vchcode").Value & ";" & rs2.Fields("series").Value & ";" & rs2.Fields("vchtype").Value & ";"
                    MastList.Items.Add(mItem)

                Else
                    ' On method 2 rows only the range total tlamt is used, made positive and 0
                    ' when NULL. It is the numerator for every price and amount on these rows.
                    If IsDBNull(rs2.Fields("tlamt").Value) Then
                        Tlamt = 0
                    Else
                        If rs2.Fields("tlamt").Value < 0 Then
                            Tlamt = rs2.Fields("tlamt").Value * -1
                        Else
                            Tlamt = rs2.Fields("tlamt").Value
                        End If

                    End If
                    Master(Cnt2) = rs2.Fields("jobid").Value
                    Cnt2 = Cnt2 + 1

                    If CompanyInfo.Comp_CompanyDateType = AltDateTypeName Then
                        Master(Cnt2) = ToAltDateText(CDate(rs2.Fields("dated").Value))
                    Else
                        Master(Cnt2) = Format(rs2.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Cnt2 = Cnt2 + 1
                    If CompanyInfo.Comp_CompanyDateType = AltDateTypeName Then
                        Master(Cnt2) = ToAltDateText(CDate(rs2.Fields("duedated").Value))
                    Else
                        Master(Cnt2) = Format(rs2.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    Cnt2 = Cnt2 + 1
                    Master(Cnt2) = Trim(rs2.Fields("vchno").Value)
                    Cnt2 = Cnt2 + 1
                    Master(Cnt2) = MasterData.Vchtype2ShortName(rs2.Fields("vchtype").Value)
                    Cnt2 = Cnt2 + 1
                    Master(Cnt2) = rs2.Fields("Iname").Value

                    Cnt2 = Cnt2 + 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rs2.Fields("munit").Value) Then
                            Master(Cnt2) = rs2.Fields("munit").Value
                        End If
                        Cnt2 = Cnt2 + 1
                        ' The ordered-quantity cell is left blank. The adjusted cell shows the
                        ' size of mqty1 whatever its sign, and that size is what the footer adds.
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        If rs2.Fields("mqty1").Value < 0 Then
                            Master(Cnt2) = FormatAmount(rs2.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("mqty1").Value * -1), 2)
                            Cnt2 = Cnt2 + 1

                        Else
                            Master(Cnt2) = FormatAmount(rs2.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("mqty1").Value), 2)
                            Cnt2 = Cnt2 + 1
                        End If
                        ' tlmqty1 is the same on every row, because it is summed over the range
                        ' for the item, job id and party only; NULL becomes 0.
                        If IsDBNull(rs2.Fields("tlmqty1").Value) Then
                            mTlqty = 0
                        Else
                            mTlqty = rs2.Fields("tlmqty1").Value
                        End If
                        ' The adjusted quantity is negated, written back into the recordset field,
                        ' and then added to the balance. On the first method 2 row the balance
                        ' starts from mTlqty; later rows continue from the previous balance.
                        ' Trace: with tlmqty1 100, a first mqty1 of 30 becomes -30 and gives a
                        ' balance of 70; a second mqty1 of 20 gives 50. A negative mqty1 raises
                        ' the balance instead.
                        rs2.Fields("mqty1").Value = rs2.Fields("mqty1").Value * -1
                        If madjcnt = 0 Then
                            madjqty = mTlqty + rs2.Fields("mqty1").Value
                            madjcnt = 1
                        Else
                            mpendingqty = madjqty + rs2.Fields("mqty1").Value
                            madjqty = mpendingqty
                        End If
                        ' The Pending cell shows only the balance's size; a balance of -15 prints
                        ' as 15, so the sign is not visible in the report.
                        If madjqty < 0 Then
                            Master(Cnt2) = FormatAmount(madjqty * -1, 2)
                            Cnt2 = Cnt2 + 1
                        Else
                            Master(Cnt2) = FormatAmount(madjqty, 2)
                            Cnt2 = Cnt2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The price is the range amount over this unit's range quantity, not
                            ' the voucher's own figures: Tlamt 500 over tlmqty1 100 shows 5. The
                            ' cell stays blank when the total is NULL.
                            If Not IsDBNull(rs2.Fields("tlmqty1").Value) Then Master(Cnt2) = FormatAmount(Tlamt / rs2.Fields("tlmqty1").Value, 2)
                            Cnt2 = Cnt2 + 1
                        End If
                        If Not IsDBNull(rs2.Fields("aunit").Value) Then
                            Master(Cnt2) = rs2.Fields("aunit").Value
                        End If
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        If rs2.Fields("aqty1").Value < 0 Then
                            Master(Cnt2) = FormatAmount(rs2.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("aqty1").Value * -1), 2)
                            Cnt2 = Cnt2 + 1
                        Else
                            Master(Cnt2) = FormatAmount(rs2.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("aqty1").Value), 2)
                            Cnt2 = Cnt2 + 1
                        End If

                        If IsDBNull(rs2.Fields("tlaqty1").Value) Then
                            aTlqty = 0
                        Else
                            aTlqty = rs2.Fields("tlaqty1").Value
                        End If
                        ' Alternate and sub use their own counters and totals, so each unit keeps
                        ' a separate balance starting from tlaqty1 or tlsqty1.
                        rs2.Fields("aqty1").Value = rs2.Fields("aqty1").Value * -1
                        If aadjcnt = 0 Then
                            aadjqty = aTlqty + (rs2.Fields("aqty1").Value)
                            aadjcnt = 1
                        Else
                            apendingqty = aadjqty + (rs2.Fields("aqty1").Value)
                            aadjqty = apendingqty
                        End If
                        If aadjqty < 0 Then
                            Master(Cnt2) = FormatAmount(aadjqty * -1, 2)
                            Cnt2 = Cnt2 + 1
                        Else
                            Master(Cnt2) = FormatAmount(aadjqty, 2)
                            Cnt2 = Cnt2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs2.Fields("tlaqty1").Value) Then Master(Cnt2) = FormatAmount(Tlamt / rs2.Fields("tlaqty1").Value, 2)
                            Cnt2 = Cnt2 + 1
                        End If

                        If Not IsDBNull(rs2.Fields("sunit").Value) Then
                            Master(Cnt2) = rs2.Fields("sunit").Value
                        End If
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        If rs2.Fields("sqty1").Value < 0 Then
                            Master(Cnt2) = FormatAmount(rs2.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("sqty1").Value * -1), 2)
                            Cnt2 = Cnt2 + 1
                        Else
                            Master(Cnt2) = FormatAmount(rs2.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("sqty1").Value), 2)
                            Cnt2 = Cnt2 + 1
                        End If
                        If IsDBNull(rs2.Fields("tlsqty1").Value) Then
                            sTlqty = 0
                        Else
                            sTlqty = rs2.Fields("tlsqty1").Value
                        End If
                        rs2.Fields("sqty1").Value = rs2.Fields("sqty1").Value * -1
                        If sadjcnt = 0 Then
                            sadjqty = sTlqty + (rs2.Fields("sqty1").Value)
                            sadjcnt = 1
                        Else
                            spendingqty = sadjqty + (rs2.Fields("sqty1").Value)
                            sadjqty = spendingqty
                        End If
                        If sadjqty < 0 Then
                            Master(Cnt2) = FormatAmount(sadjqty * -1, 2)
                            Cnt2 = Cnt2 + 1
                        Else
                            Master(Cnt2) = FormatAmount(sadjqty, 2)
                            Cnt2 = Cnt2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs2.Fields("tlsqty1").Value) Then Master(Cnt2) = FormatAmount(Tlamt / rs2.Fields("tlsqty1").Value, 2)
                            Cnt2 = Cnt2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The Amount cell prices the main-unit balance at the main-unit rate,
                            ' even though it sits after the sub group: Tlamt 500, tlmqty1 100 and
                            ' madjqty 70 give 350. The signed balance is used here, and the same
                            ' value goes into the footer.
                            If Not IsDBNull(rs2.Fields("tlmqty1").Value) Then Master(Cnt2) = FormatAmount(Tlamt / rs2.Fields("tlmqty1").Value * madjqty, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            If Not IsDBNull(rs2.Fields("tlmqty1").Value) Then Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(Tlamt / rs2.Fields("tlmqty1").Value * madjqty), 2)
                            Cnt2 = Cnt2 + 1
                        End If
                    Else

                        If Not IsDBNull(rs2.Fields("unit").Value) Then
                            Master(Cnt2) = rs2.Fields("unit").Value
                        End If
                        Cnt2 = Cnt2 + 1
                        Master(Cnt2) = ""
                        Cnt2 = Cnt2 + 1
                        ' Single-unit method 2 rows mirror the "All" logic for one unit: a blank
                        ' ordered cell, the adjusted size, then the running balance.
                        If rs2.Fields("qty1").Value < 0 Then
                            Master(Cnt2) = FormatAmount(rs2.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("qty1").Value * -1), 2)
                            Cnt2 = Cnt2 + 1

                        Else
                            Master(Cnt2) = FormatAmount(rs2.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(rs2.Fields("qty1").Value), 2)
                            Cnt2 = Cnt2 + 1
                        End If

                        If IsDBNull(rs2.Fields("tlqty1").Value) Then
                            Tlqty = 0
                        Else
                            Tlqty = rs2.Fields("tlqty1").Value
                        End If
                        ' Same running balance for the single selected unit. The first row starts
                        ' from tlqty1 less the returned quantity, and later rows take it from the
                        ' previous balance.
                        rs2.Fields("qty1").Value = rs2.Fields("qty1").Value * -1
                        If adjcnt = 0 Then
                            adjqty = Tlqty + (rs2.Fields("qty1").Value)
                            adjcnt = 1
                        Else
                            pendingqty = adjqty + rs2.Fields("qty1").Value
                            adjqty = pendingqty
                        End If
                        If adjqty < 0 Then
                            Master(Cnt2) = FormatAmount(adjqty * -1, 2)
                            Cnt2 = Cnt2 + 1
                        Else
                            Master(Cnt2) = FormatAmount(adjqty, 2)
                            Cnt2 = Cnt2 + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs2.Fields("tlqty1").Value) Then Master(Cnt2) = FormatAmount(Tlamt / rs2.Fields("tlqty1").Value, 2)
                            Cnt2 = Cnt2 + 1
                            ' Amount is the average rate times the signed balance: Tlamt 500,
                            ' tlqty1 100 and adjqty 70 give 350.
                            If Not IsDBNull(rs2.Fields("tlqty1").Value) Then Master(Cnt2) = FormatAmount(Tlamt / rs2.Fields("tlqty1").Value * adjqty, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt2))) = 0 Then Throw_Total_Footer(Cnt2) = 0
                            If Not IsDBNull(rs2.Fields("tlqty1").Value) Then Throw_Total_Footer(Cnt2) = FormatAmount(Throw_Total_Footer(Cnt2) + CDbl(Tlamt / rs2.Fields("tlqty1").Value * adjqty), 2)
                            Cnt2 = Cnt2 + 1
                        End If

                    End If

                    mItem = New ListViewItem(Master)
                    mItem.Tag = rs2.Fields("vchcode").Value & ";" & rs2.Fields("series").Value & ";" & rs2.Fields("vchtype").Value & ";"
                    MastList.Items.Add(mItem)
                End If
                ' Both row types reach MoveNext; the abort check at the top of the loop is its
                ' only early exit.
                rs2.MoveNext()
            End While
            rs2.Close()
        End If

        ' These final steps run on both paths. The list is set to detail view with grid lines and
        ' whole-row selection, both CompanyInfo flags are left True, and the progress bar is
        ' hidden before pending messages are processed.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        CompanyInfo.tmpentercnt = True
        CompanyInfo.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
