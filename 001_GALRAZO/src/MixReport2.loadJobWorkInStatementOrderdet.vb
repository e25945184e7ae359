' Builds the job work order statement report on a ListView for one item, one party and one
' reference code, reading filters from fixed slots of ReportFilters. It first defines the columns,
' then assembles one SQL string in two halves joined by UNION ALL: method 1 rows that fill the
' order-quantity columns and method 2 rows that fill the adjustment-quantity columns. Slot 9 picks
' the table: vchjobdetails when it is "Raw Material", vchitemref otherwise. Each row adds its
' quantities and amount into Throw_Total_Footer at the same index as its list column. The
' AppGlobals abort flag is checked on every row and set again on exit.
Partial Public Class MixReport2

    Public Sub loadJobWorkInStatementOrderdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' MasterName2Code turns the party name in slot 0 (with 2) and the item name in slot 1
        ' (with 6) into codes; each is called afresh inside every string piece below.
        Dim MasterService As GALRAZO.MasterService = MasterData
        Dim RsGroup As GALRAZO.ExecuteQuery = QueryExecutor
        ' Date columns and header dates go through CBGDate only when the company date type equals
        ' this value; otherwise they are formatted as dd-MM-yyyy.
        Const BK_GREGORIAN As String = CompanyDateTypeAD
        Dim prgcnt As Integer


        Dim Cmd_Str As String
        ' Holds one row's cell texts and is indexed by cnt; a fresh ListViewItem is built from it
        ' for each record.
        Dim myitem(40) As String
        Dim mylist As ListViewItem
        Dim rsSdet As ADODB.Recordset
        ' Holds the row's amount for the Amount column; it is set only in the branches that read
        ' amt.
        Dim bal_qty As Double = 0
        Dim bal1qty As Double = 0
        Dim fillitem As Long = -1
        Dim fillitem2 As Long = -1
        ' fillcond uses the ip alias for the correlated subqueries, and fillcond2 has no alias for
        ' the outer query, so both filter on the same date range.
        Dim fillcond As String
        Dim fillcond2 As String

        ' When the refresh box is checked and a report has already been loaded, nothing is
        ' rebuilt; the flags are set, the progress bar is hidden and the list keeps its current
        ' rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with the refresh box checked takes the
            ' early branch above.
            ReportReload = True

            LableHading.Text = "Job Work Order In Statements - Adjustment Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            'HEADER PART
            Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            'MASTLIST HEADER LINE
            Call MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            ' Column order must match the order in which cnt fills myitem below, because the cells
            ' and the footer totals are placed by position.
            Call MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            Call MastList.Columns.Add("Vch.No./Type", 150, HorizontalAlignment.Center)
            ' Slot 6 holds the unit: "All" shows main, alternate and sub quantities as three
            ' columns, and any other value shows a single column.
            If ReportFilters.Item(6) = "All" Then
                Call MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                Call MastList.Columns.Add("Alt. Ord. Qty.", 100, HorizontalAlignment.Right)
                Call MastList.Columns.Add("Sub. Ord. Qty.", 100, HorizontalAlignment.Right)
            Else
                Call MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(6) = "All" Then
                Call MastList.Columns.Add("Main Adj. Qty.", 100, HorizontalAlignment.Right)
                Call MastList.Columns.Add("Alt. Adj. Qty.", 100, HorizontalAlignment.Right)
                Call MastList.Columns.Add("Sub. Adj. Qty.", 100, HorizontalAlignment.Right)
            Else
                Call MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
            End If
            ' The Amount column exists only when slot 7 is "Y"; the loop adds a matching cell
            ' under the same test, so the Remarks column stays last.
            If ReportFilters.Item(7) = "Y" Then Call MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            Call MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

            ' The unit header shows the raw slot 6 text, and the item header shows the slot 1 name
            ' as the user selected it.
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(6)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)

            If AppGlobals.Comp_CompanyDateType = BK_GREGORIAN Then
                Lbl_Header5.Text = "From : " & CBGDate(ReportFilters.Item(3)) & " To : " & CBGDate(ReportFilters.Item(4))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If

            '*****************************************************************
            'SELECTION QUERY
            '*****************************************************************
            If ReportFilters.Item(8) = "Due" Then
                If ReportFilters.Item(9) = "Raw Material" Then
                    ' Due-date filtering reads duedated in vchjobdetails but duedate in
                    ' vchitemref, so the column name depends on slot 9 as well as slot 8.
                    fillcond = " and ip.duedated>=" & FindBetweenDate(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedated<=" & FindBetweenDate(CDate(ReportFilters.Item(4)), 0, False) & ""
                    fillcond2 = " and duedated>=" & FindBetweenDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & FindBetweenDate(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    fillcond = " and ip.duedate>=" & FindBetweenDate(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedate<=" & FindBetweenDate(CDate(ReportFilters.Item(4)), 0, False) & ""
                    fillcond2 = " and duedate>=" & FindBetweenDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & FindBetweenDate(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
            Else
                ' Whatever FindBetweenDate returns is concatenated straight into the SQL, so its
                ' result must already be a valid literal for the database; both bounds are
                ' inclusive.
                fillcond = " and ip.dated>=" & FindBetweenDate(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated<=" & FindBetweenDate(CDate(ReportFilters.Item(4)), 0, False) & ""
                fillcond2 = " and dated>=" & FindBetweenDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FindBetweenDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            fillitem = -1
            ' Slot 9 selects the source table and its column names; both branches produce the same
            ' output column aliases, so the reading loop does not need to know which table was
            ' used.
            If ReportFilters.Item(9) = "Raw Material" Then
                ' The party name comes from the master1 column named in slot 5, and the series
                ' comes from tran1 for the same vchcode; both are scalar subqueries per row.
                Cmd_Str = "select dated,vchno,vchtype,refcode,method,jobid,duedated,mastercode1,mastercode2,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchjobdetails.mastercode2 and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    ' The quantity subqueries correlate only on vchcode, so each grouped row
                    ' carries the total for its whole voucher within the filters, not just for its
                    ' own jobid.
                    Cmd_Str = Cmd_Str & " (select sum(v3) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=" & 4 & "   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tmqty1,"
                    Cmd_Str = Cmd_Str & " (select sum(v8) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=" & 4 & "   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as taqty1,"
                    Cmd_Str = Cmd_Str & " (select sum(v13) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=" & 4 & "   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    Cmd_Str = Cmd_Str & " (select sum(v3) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=" & 4 & "   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Cmd_Str = Cmd_Str & " (select sum(v8) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype=" & 4 & "   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Cmd_Str = Cmd_Str & " (select sum(v13) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=" & 4 & "   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tqty1"
                End If
                ' In this first half the quantity sums take only vchtype 4, but the amount sum
                ' takes vchtype 11, 4 or 12, so amt can include voucher types that the quantities
                ' leave out.
                Cmd_Str = Cmd_Str & ",(select sum(v15) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype in(11,4,12)   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as amt"
                ' The first half keeps only method 1 rows, and the reading loop shows those in the
                ' order-quantity columns.
                Cmd_Str = Cmd_Str & "  from vchjobdetails where method=1 and refcode=" & ReportFilters.Item(2) & " and rectype in (" & 802 & ")" & fillcond2 & " and mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                ' Grouping by every selected plain column folds duplicate detail lines into one
                ' output row per voucher, job id and dates.
                Cmd_Str = Cmd_Str & " group by mastercode1,refcode,jobid,vchcode,vchno,vchtype,duedated,dated,method,mastercode2"
                ' UNION ALL keeps every row from both halves; the two halves must list the same
                ' columns in the same order for the union to be valid.
                Cmd_Str = Cmd_Str & " union all "
                Cmd_Str = Cmd_Str & " select dated,vchno,vchtype,refcode,method,jobid,duedated,mastercode1,mastercode2,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchjobdetails.mastercode2 and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    Cmd_Str = Cmd_Str & " (select sum(v3) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype in(11,4,12)   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tmqty1,"
                    Cmd_Str = Cmd_Str & " (select sum(v8) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype in(11,4,12)   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as taqty1,"
                    Cmd_Str = Cmd_Str & " (select sum(v13) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype in(11,4,12)   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    Cmd_Str = Cmd_Str & " (select sum(v3) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype in(11,4,12)   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Cmd_Str = Cmd_Str & " (select sum(v8) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype in(11,4,12)   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Cmd_Str = Cmd_Str & " (select sum(v13) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype in(11,4,12)   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tqty1"
                End If
                Cmd_Str = Cmd_Str & ",(select sum(v15) from vchjobdetails as ip where ip.rectype in (" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype in(11,4,12)   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as amt"
                ' The second half keeps method 2 rows and excludes vchtype 4 in the outer query,
                ' while its subqueries still sum over vchtype 11, 4 and 12.
                Cmd_Str = Cmd_Str & "  from vchjobdetails where vchtype<>" & 4 & " and method=2 and refcode=" & ReportFilters.Item(2) & " and rectype in (" & 802 & ")" & fillcond2 & " and mastercode1=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and mastercode2=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                ' The ORDER BY applies to the whole union, so order and adjustment rows are
                ' interleaved by date and then by voucher.
                Cmd_Str = Cmd_Str & " group by mastercode1,refcode,jobid,vchcode,vchno,vchtype,duedated,dated,method,mastercode2 order by dated,vchcode,vchno,refcode"
            Else
                ' The vchitemref version uses refno, duedate, itemcode and partycode in place of
                ' jobid, duedated, mastercode1 and mastercode2, and filters on rectype 4.
                Cmd_Str = "select dated,vchno,vchtype,refcode,method,refno,duedate,itemcode,partycode,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    ' mainqty, altqty and subqty take the same roles here that v3, v8 and v13 have
                    ' in vchjobdetails, under the same aliases.
                    Cmd_Str = Cmd_Str & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tmqty1,"
                    Cmd_Str = Cmd_Str & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as taqty1,"
                    Cmd_Str = Cmd_Str & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    Cmd_Str = Cmd_Str & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Cmd_Str = Cmd_Str & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Cmd_Str = Cmd_Str & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as tqty1"
                End If
                ' Unlike the raw material query, the amount subquery here uses the same filters as
                ' the quantity subqueries.
                Cmd_Str = Cmd_Str & ",(select sum(amount) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & fillcond & ") as amt"
                Cmd_Str = Cmd_Str & "  from vchitemref where method=1 and refcode=" & ReportFilters.Item(2) & " and rectype in (" & 4 & ")" & fillcond2 & " and itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                Cmd_Str = Cmd_Str & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,method,partycode"
                Cmd_Str = Cmd_Str & " union all "
                Cmd_Str = Cmd_Str & " select dated,vchno,vchtype,refcode,method,refno,duedate,itemcode,partycode,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    Cmd_Str = Cmd_Str & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tmqty1,"
                    Cmd_Str = Cmd_Str & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as taqty1,"
                    Cmd_Str = Cmd_Str & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    Cmd_Str = Cmd_Str & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Cmd_Str = Cmd_Str & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Cmd_Str = Cmd_Str & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as tqty1"
                End If
                Cmd_Str = Cmd_Str & ",(select sum(amount) from vchitemref as ip where ip.rectype in (" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & fillcond & ") as amt"
                ' As in the first half, method selects which side of the statement these rows
                ' fill; here it is method 2, the adjustment side.
                Cmd_Str = Cmd_Str & "  from vchitemref where method=2 and refcode=" & ReportFilters.Item(2) & " and rectype in (" & 4 & ")" & fillcond2 & " and itemcode=" & MasterService.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterService.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                Cmd_Str = Cmd_Str & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,method,partycode order by dated,vchcode,vchno,refcode"
            End If
            '*****************************************************************


            Dim cnt As Integer
            rsSdet = New ADODB.Recordset
            ' The query result replaces the recordset created on the line above.
            rsSdet = RsGroup.RunSqlQueryReturn(Cmd_Str, 1)
            ' prgcnt counts from 1, so the last record drives the progress bar to 100.
            prgcnt = 1
            Do While Not rsSdet.EOF

                ' The loop stops at once if reportAbort is True. Because this method sets it to
                ' True on exit, it must be cleared before the next call for any rows to load.
                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress percent is the current record's position over the record count; for
                ' example, the 3rd of 12 records gives (3/12)*100 = 25.
                PrgressBar.Value = CInt((prgcnt / rsSdet.RecordCount) * 100)
                prgcnt = prgcnt + 1

                ' Only indexes 0 to 15 are blanked; this covers the widest layout of eleven
                ' columns plus spare slots.
                myitem(0) = ""
                myitem(1) = ""
                myitem(2) = ""
                myitem(3) = ""
                myitem(4) = ""
                myitem(5) = ""
                myitem(6) = ""
                myitem(7) = ""
                myitem(8) = ""
                myitem(9) = ""
                myitem(10) = ""
                myitem(11) = ""
                myitem(12) = ""
                myitem(13) = ""
                myitem(14) = ""
                myitem(15) = ""

                ' cnt is the running column index and is also the index into Throw_Total_Footer,
                ' so each total stays under its own column.
                cnt = 0

                If AppGlobals.Comp_CompanyDateType = BK_GREGORIAN Then
                    myitem(cnt) = CBGDate(rsSdet.Fields("dated").Value)
                Else
                    myitem(cnt) = Format(rsSdet.Fields("dated").Value, "dd-MM-yyyy")
                End If
                cnt = cnt + 1
                myitem(cnt) = rsSdet.Fields("pname").Value
                cnt = cnt + 1
                ' The voucher cell joins the trimmed number with the short name that
                ' Vchtype2ShortName returns for the type, for example "125/XYZ".
                myitem(cnt) = Trim(rsSdet.Fields("vchno").Value) & "/" & MasterService.Vchtype2ShortName(rsSdet.Fields("vchtype").Value)
                cnt = cnt + 1

                ' A method 1 row fills the order-quantity cells and leaves the adjustment cells
                ' blank; the block after this one does the reverse for other methods.
                If rsSdet.Fields("method").Value = 1 Then
                    If ReportFilters.Item(6) = "All" Then
                        ' A NULL sum (no matching detail lines) leaves the cell blank and adds
                        ' nothing to the footer, but cnt still advances so later cells keep their
                        ' column.
                        If IsDBNull(rsSdet.Fields("tmqty1").Value) Then
                            myitem(cnt) = ""
                            cnt = cnt + 1
                            bal_qty = rsSdet.Fields("amt").Value
                        Else
                            myitem(cnt) = Val2Amt((rsSdet.Fields("tmqty1").Value), 2)
                            ' A blank footer slot is seeded with 0 first, because adding an empty
                            ' string to a Double in VB raises a conversion error.
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            ' The running total is read back from its string slot, increased and
                            ' stored again through Val2Amt with 2 as its second argument, so each
                            ' row adds to the value stored by the previous row.
                            Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + CDbl(rsSdet.Fields("tmqty1").Value), 2)
                            cnt = cnt + 1
                            bal_qty = rsSdet.Fields("amt").Value
                        End If
                        ' In the "All" layout only the main quantity branch reads amt; the
                        ' alternate and sub branches leave bal_qty unchanged.
                        If IsDBNull(rsSdet.Fields("taqty1").Value) Then
                            myitem(cnt) = ""
                            cnt = cnt + 1
                        Else
                            myitem(cnt) = Val2Amt((rsSdet.Fields("taqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + CDbl(rsSdet.Fields("taqty1").Value), 2)
                            cnt = cnt + 1
                        End If
                        If IsDBNull(rsSdet.Fields("tsqty1").Value) Then
                            myitem(cnt) = ""
                            cnt = cnt + 1
                        Else
                            myitem(cnt) = Val2Amt((rsSdet.Fields("tsqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + CDbl(rsSdet.Fields("tsqty1").Value), 2)
                            cnt = cnt + 1
                        End If
                    Else
                        ' For a single unit, tqty1 holds whichever of main, alternate or sub slot
                        ' 6 chose in the query.
                        If IsDBNull(rsSdet.Fields("tqty1").Value) Then
                            myitem(cnt) = ""
                            cnt = cnt + 1
                            bal_qty = rsSdet.Fields("amt").Value
                        Else
                            myitem(cnt) = Val2Amt((rsSdet.Fields("tqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + CDbl(rsSdet.Fields("tqty1").Value), 2)
                            cnt = cnt + 1
                            bal_qty = rsSdet.Fields("amt").Value
                        End If
                    End If
                Else
                    ' Blank order cells keep the column positions: three for "All" and one
                    ' otherwise, matching the headers added earlier.
                    If ReportFilters.Item(6) = "All" Then
                        myitem(cnt) = ""
                        cnt = cnt + 1
                        myitem(cnt) = ""
                        cnt = cnt + 1
                        myitem(cnt) = ""
                        cnt = cnt + 1
                    Else
                        myitem(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If

                ' Adjustment rows are shown negated; for example, a stored sum of -40 shows and
                ' totals as 40, and a sum of 15 shows as -15.
                If rsSdet.Fields("method").Value <> 1 Then
                    If ReportFilters.Item(6) = "All" Then
                        If IsDBNull(rsSdet.Fields("tmqty1").Value) Then
                            myitem(cnt) = ""
                            cnt = cnt + 1
                            bal_qty = rsSdet.Fields("amt").Value
                        Else
                            ' The sign is flipped before Val2Amt, so the shown cell and the amount
                            ' added to the footer always agree.
                            myitem(cnt) = Val2Amt((rsSdet.Fields("tmqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + CDbl(rsSdet.Fields("tmqty1").Value * -1), 2)

                            cnt = cnt + 1
                            bal_qty = rsSdet.Fields("amt").Value
                        End If
                        If IsDBNull(rsSdet.Fields("taqty1").Value) Then
                            myitem(cnt) = ""
                            cnt = cnt + 1
                        Else
                            myitem(cnt) = Val2Amt((rsSdet.Fields("taqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + CDbl(rsSdet.Fields("taqty1").Value * -1), 2)
                            cnt = cnt + 1
                        End If
                        If IsDBNull(rsSdet.Fields("tsqty1").Value) Then
                            myitem(cnt) = ""
                            cnt = cnt + 1
                        Else
                            myitem(cnt) = Val2Amt((rsSdet.Fields("tsqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + CDbl(rsSdet.Fields("tsqty1").Value * -1), 2)
                            cnt = cnt + 1
                        End If
                    Else
                        ' The single-unit adjustment path mirrors the "All" path but fills one
                        ' column, and it also sets bal_qty from amt.
                        If IsDBNull(rsSdet.Fields("tqty1").Value) Then
                            myitem(cnt) = ""
                            cnt = cnt + 1
                            bal_qty = rsSdet.Fields("amt").Value
                        Else
                            myitem(cnt) = Val2Amt((rsSdet.Fields("tqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + CDbl(rsSdet.Fields("tqty1").Value * -1), 2)
                            cnt = cnt + 1
                            bal_qty = rsSdet.Fields("amt").Value
                        End If
                    End If
                Else
                    If ReportFilters.Item(6) = "All" Then
                        myitem(cnt) = ""
                        cnt = cnt + 1
                        myitem(cnt) = ""
                        cnt = cnt + 1
                        myitem(cnt) = ""
                        cnt = cnt + 1
                    Else
                        myitem(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If

                ' The amount cell shows the magnitude of bal_qty; for example, -120 is shown and
                ' added as 120, and 75 stays 75.
                If ReportFilters.Item(7) = "Y" Then
                    ' Both branches add the same magnitude to the footer total at the Amount
                    ' column's index, so the total does not depend on the sign of amt.
                    If bal_qty < 0 Then
                        myitem(cnt) = Val2Amt(bal_qty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + (bal_qty * -1), 2)
                        cnt = cnt + 1
                    Else
                        myitem(cnt) = Val2Amt((bal_qty), 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = Val2Amt(Throw_Total_Footer(cnt) + (bal_qty), 2)
                        cnt = cnt + 1
                    End If
                End If

                ' The Remarks column is always left blank; cnt advances only to keep positions
                ' consistent.
                myitem(cnt) = ""
                cnt = cnt + 1
                ' Cells from the array positions after the last filled column are included as
                ' well, since the whole array is passed.
                mylist = New ListViewItem(myitem)
                ' The tag packs vchcode, series and vchtype as semicolon-separated text with a
                ' trailing separator, for any handler that needs to find the voucher behind a row.
                mylist.Tag = rsSdet.Fields("vchcode").Value & ";" & rsSdet.Fields("series").Value & ";" & rsSdet.Fields("vchtype").Value & ";"

                MastList.Items.Add(mylist)
                rsSdet.MoveNext()

            Loop
        End If

        ' Display settings are applied on both paths, including the early refresh branch, so the
        ' list always shows as a grid of full-row details.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Setting reportAbort to True at the end is what requires callers to clear it before the
        ' next load; DoEvents lets the hidden progress bar and the new rows repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
