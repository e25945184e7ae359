' Fills a ListView with a pending internal challan report: it lays out columns from the unit-mode
' and price filters in ReportFilters, builds one SQL text that joins inward rows (method 1) and
' outward rows (method 2) of trackfinishgoods with UNION ALL, and walks the returned ADODB
' recordset to add one ListView row per record. Inward rows carry the ordered quantity and outward
' rows carry the adjusted quantity plus a pending balance that is carried from row to row in local
' running variables. Column totals are kept as formatted strings in Throw_Total_Footer at the same
' index as their column, so the column list, the tmpsize fill order and the footer indexes must
' stay in step. AppGlobals.reportAbort is read before each row and set True at the end, so it has
' to be False when a rebuild starts. SqlNumber turns the refcode and rectype filters into
' culture-invariant numeric text for the query.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing
Imports System.Globalization

Partial Public Class MixReport2

#Region " Report Entry Point Function "

    ''' <summary>
    ''' ReportFilters is read by position: 0 is a party name (also shown as the MC Name header), 1
    ''' the job id, 2 an item name, 3 and 4 the from and to dates, 5 chooses the date column ("Due"
    ''' means duedate, anything else means dated), 6 is the unit mode ("All", "Main", "Alternate" or
    ''' "Sub"), 7 is "Y" to add price and amount columns, 8 is refcode and 9 is rectype. The list is
    ''' only rebuilt when RefreshReport is unchecked or ReportReload is False; the closing steps
    ''' after the rebuild block run in both cases.
    ''' </summary>
    Sub loadPendingInternalChallanProcessMCwisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Progress counter for the row loop. It starts at 1, so the first row already reports a
        ' non-zero share.
        Dim cnt As Integer

        ' Comma-separated list placed inside an IN (...) clause of the inward half of the query.
        Dim vchtype As String
        ' Cell buffer for one ListView row, reused for every record; index n is the text of column
        ' n.
        Dim tmpsize() As String
        Dim lvitem As ListViewItem
        ' Next free column index. It indexes tmpsize and Throw_Total_Footer together, so a footer
        ' total always lands under the column just written.
        Dim count As Integer
        Dim query As String

#Region "Display Report"


        ' With RefreshReport checked and a report already loaded, nothing is queried or redrawn:
        ' the list keeps its current rows and only the progress and abort flags are reset.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so a later call with RefreshReport checked skips the
            ' rebuild.
            ReportReload = True


        ' Only the inward half filters on these voucher types; the outward half's outer WHERE has
        ' no vchtype list.
        vchtype = "11,4,39"

        LableHading.Text = "Pending Internal Challan MC-Wise Details"
        ' Items and columns are both cleared because the column set depends on filters 6 and 7 and
        ' can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        CreateReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        CreateReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The seven fixed columns below are filled in this same order (indexes 0 to 6) by both the
        ' inward and the outward branch of the row loop.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)

        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Process", 150, HorizontalAlignment.Left)
        ' In "All" mode each of the three unit groups gets unit, ordered, adjusted and pending
        ' columns. With filter 7 = "Y" that is 7 + 5 + 5 + 6 = 23 columns, otherwise 7 + 4 + 4 + 4
        ' = 19.
        If ReportFilters(6) = "All" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            ' A price column follows each unit group when prices are shown. The row loop writes a
            ' per-unit price into each of them.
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
            ' The single Amount column comes after the sub-unit price; the loop fills it once per
            ' row and totals it in the footer.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If


        Else
            ' The Main, Alternate and Sub modes share one unit group, giving 11 columns, or 13
            ' with price and amount.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

        End If

        ' The date range is passed through ASharp when the company date type is
        ' CompanyDateType_FROMTO and shown as dd-MM-yyyy otherwise; the loop applies the same rule
        ' to each row's dates.
        If AppGlobals.Comp_CompanyDateType = CompanyDateType_FROMTO Then
            Lbl_Header2.Text = "From : " + ASharp(ReportFilters(3)) + " To : " + ASharp(ReportFilters(4))
        Else
            Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' This header shows ReportFilters(0), the same value that is resolved to a code and
        ' matched against partycode further down.
        Lbl_Header4.Text = "MC Name : " & ReportFilters(0)

        Dim dwhere As String
        ' dwhere is appended inside the correlated subqueries (alias ip), so their sums cover only
        ' rows whose chosen date column lies between the two filter dates, both ends included.
        If ReportFilters(5) = "Due" Then
            dwhere = " and ip.duedate>=" & FormatDateTime(CDate(ReportFilters(3)), 0) & " and ip.duedate<=" & FormatDateTime(CDate(ReportFilters(4)), 0) & ""
        Else
            dwhere = " and ip.dated>=" + FormatDateTime(CDate(ReportFilters(3)), 0) + " and ip.dated<=" + FormatDateTime(CDate(ReportFilters(4)), 0) + ""
        End If

        ' 41 slots, more than the 23 cells the widest layout writes.
        ReDim tmpsize(40)

#End Region

        Dim vchcode_old As Long = -1

        ' Converted once and reused in every subquery and outer WHERE; a non-numeric filter fails
        ' in CDec here, before any SQL is built.
        Dim refcodeSql As String = SqlNumber(ReportFilters(8))
        Dim rectypeSql As String = SqlNumber(ReportFilters(9))


#Region "Prepare Query for Inward "

        ' Inward half: one result row per group of the outer columns, with quantities and amounts
        ' taken from correlated subqueries rather than from the grouped rows.
        query = "select dated,refcode,jobid,duedate,mccode,method,partycode,vchcode,vchno,vchtype,processcode,seriescode as series,"
        ' Iname is the master1 name for the row's mccode and pname the name for its partycode.
        query = query + "(select name from master1 as m where m.code=trackfinishgoods.mccode)as Iname,"
        query = query + "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
        If ReportFilters(6) = "All" Then
            ' mqty1 sums v1 over every method 1 row with the same mccode, refcode and rectype, a
            ' non-zero vchtype and a date inside dwhere. It is not limited to the row's own
            ' voucher, item, party or job, so every inward row of one mccode shows the same total.
            ' tlmqty1 and pmqty1 are constant zeros so that the column list matches the outward
            ' half.
            query = query + " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' The unit name comes in two steps: the master1 row with code = mccode and mastertype
            ' 6 supplies a code in its v1 field, and the name of the master1 row with that code is
            ' returned. The alternate and sub units use v4 and v8 in the same way.
            query = query + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as munit, "

            ' Same inward total as mqty1, but over v2 for the alternate quantity.
            query = query + " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as aqty1,0 as tlaqty1,0 as paqty1,"
            query = query + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as aunit, "

            ' Same inward total over v3 for the sub quantity.
            query = query + " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as sqty1,0 as tlsqty1,0 as psqty1,"
            query = query + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' Main, Alternate and Sub all produce the aliases qty1, tlqty1, pqty1 and unit, so the
            ' non-All branch of the loop reads one set of names whatever the mode. Only the summed
            ' field (v1, v2, v3) and the unit field (v1, v4, v8) change.
            query = query + " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql & " " _
            & " and ip.method=1 " & dwhere & ") as qty1,0 as tlqty1,0 as pqty1,"
            query = query + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Alternate" Then
            query = query + " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
           & " and ip.mccode=trackfinishgoods.mccode " _
           & " and ip.vchtype<>0    " _
           & " and ip.refcode=" & refcodeSql & " " _
           & " and ip.method=1 " & dwhere & ") as qty1,0 as tlqty1,0 as pqty1,"
            query = query + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Sub" Then
            query = query + " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
          & " and ip.mccode=trackfinishgoods.mccode " _
          & " and ip.vchtype<>0    " _
          & " and ip.refcode=" & refcodeSql & " " _
          & " and ip.method=1 " + dwhere + ") as qty1,0 as tlqty1,0 as pqty1,"
            query = query + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as unit, "

        End If

        ' amt is the inward total of v11 under the same conditions as the quantities; tlamt is a
        ' zero placeholder to line up with the outward half.
        query = query + " (select sum(v11) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
          & " and ip.mccode=trackfinishgoods.mccode " _
          & " and ip.vchtype<>0    " _
          & " and ip.refcode=" & refcodeSql & " " _
          & " and ip.method=1 " & dwhere & ") as amt,0 as tlamt"

        ' The outer WHERE restricts the listed rows to method 1, the given rectype, the vchtype
        ' list and the date range on the column chosen by filter 5.
        If ReportFilters(5) = "Due" Then
            query = query + "  from trackfinishgoods where  method=1 and rectype = " & rectypeSql & "  and vchtype in(" + vchtype + ") " _
                + " and duedate>=" & FormatDateTime(CDate(ReportFilters(3)), 0) & " " _
                & " and duedate<=" & FormatDateTime(CDate(ReportFilters(4)), 0) & ""
        Else
            query = query + "  from trackfinishgoods where  method=1 and rectype = " & rectypeSql & "  and vchtype in(" + vchtype + ") " _
                        & " and dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0) & " " _
                        & " and dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0) & ""
        End If

        ' Item and party names from the filters are resolved to codes through Dtpm.MasterName2Code
        ' and compared as numbers.
        query = query + " and itemcode = " & Dtpm.MasterName2Code(ReportFilters(2), 6) & "  "
        query = query + " and partycode = " & Dtpm.MasterName2Code(ReportFilters(0), 11) & ""

        ' Single quotes in the job id are doubled so they stay inside the SQL string literal: a
        ' job id A'B becomes 'A''B'.
        query = query + " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode = " & refcodeSql & " " _
        & " and rectype = " & rectypeSql & ""


        ' Both halves group by the same set of columns, so each voucher line appears once per
        ' distinct date, job, MC, party, process and voucher.
        query = query + " group by dated,refcode,jobid,duedate,mccode,method,seriescode,partycode,processcode,vchcode,vchno,vchtype"

#End Region

#Region "Prepare Query For Outward "

        ' UNION ALL keeps every row from both halves. Both selects must return the same number of
        ' columns in the same order: 28 in "All" mode, which is why the inward half pads with zero
        ' columns.
        query = query + " union all "
        query = query + " select dated,refcode,jobid,duedate,mccode,method,partycode,vchcode,vchno,vchtype,processcode,seriescode as series,"
        query = query + "(select name from master1 as m where m.code=trackfinishgoods.mccode)as Iname,"
        query = query + "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
        If ReportFilters(6) = "All" Then
            ' Outward mqty1 is the negated sum of v1 over method 2 rows of the same mccode and the
            ' same vchcode within dwhere, so unlike the inward figure it is specific to this
            ' voucher.
            query = query + " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql & " " _
            & " and ip.method=2 " + dwhere + ") as mqty1,"
            ' tlmqty1 repeats the inward total for this mccode. The loop uses it as the starting
            ' pending balance and as the divisor for the per-unit price.
            query = query + " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as tlmqty1,"
            ' pmqty1 sums v1 for the same mccode and vchcode with no method or date condition.
            query = query + " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql _
            & ") as pmqty1,"

            query = query + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as munit, "

            ' Alternate-unit counterparts of the three main-unit subqueries above, over v2.
            query = query + " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode" _
             & " and ip.vchcode=trackfinishgoods.vchcode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=2 " + dwhere + ") as aqty1,"
            query = query + " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as tlaqty1,"
            query = query + " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql _
            & ") as paqty1,"

            query = query + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as aunit, "

            ' Sub-unit counterparts over v3.
            query = query + " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode" _
             & " and ip.vchcode=trackfinishgoods.vchcode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=2 " + dwhere + ") as sqty1,"
            query = query + " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as tlsqty1,"
            query = query + " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql _
            & ") as psqty1,"

            query = query + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' Single-unit modes build the same three figures (voucher outward, inward total,
            ' all-method voucher sum) under the shared qty1 aliases.
            query = query + " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql & " " _
            & " and ip.method=2 " + dwhere + ") as qty1,"
            query = query + " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as tlqty1,"
            query = query + " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql _
            & ") as pqty1,"

            query = query + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Alternate" Then
            query = query + " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql & " " _
            & " and ip.method=2 " + dwhere + ") as qty1,"
            query = query + " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as tlqty1,"
            query = query + " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql _
            & ") as pqty1,"

            query = query + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Sub" Then
            query = query + " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql & " " _
            & " and ip.method=2 " + dwhere + ") as qty1,"
            query = query + " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
             & " and ip.mccode=trackfinishgoods.mccode " _
             & " and ip.vchtype<>0    " _
             & " and ip.refcode=" & refcodeSql & " " _
             & " and ip.method=1 " & dwhere & ") as tlqty1,"
            query = query + " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
            & " and ip.mccode=trackfinishgoods.mccode" _
            & " and ip.vchcode=trackfinishgoods.vchcode " _
            & " and ip.vchtype<>0    " _
            & " and ip.refcode=" & refcodeSql _
            & ") as pqty1,"

            query = query + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.mccode " _
            & " and m.mastertype=6))as unit, "
        End If
        ' amt is the negated outward v11 for this voucher. tlamt is the inward v11 total for the
        ' mccode, which the loop divides by the inward quantity to get a price.
        query = query + " (select sum(v11)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeSql & " " _
          & " and ip.mccode=trackfinishgoods.mccode" _
          & " and ip.vchcode=trackfinishgoods.vchcode " _
          & " and ip.vchtype<>0    " _
          & " and ip.refcode=" & refcodeSql & " " _
          & " and ip.method=2 " + dwhere + ") as amt,"
        query = query + " (select sum(v11) from trackfinishgoods as ip where  ip.rectype = " & rectypeSql & " " _
           & " and ip.mccode=trackfinishgoods.mccode " _
           & " and ip.vchtype<>0    " _
           & " and ip.refcode=" & refcodeSql & " " _
           & " and ip.method=1 " & dwhere & ") as tlamt"

        ' The outward outer WHERE takes method 2 rows in the date range without the vchtype list
        ' used for inward rows.
        If ReportFilters(5) = "Due" Then
            query = query + "  from trackfinishgoods where method=2 and rectype = " & rectypeSql & "  and duedate>=" & FormatDateTime(CDate(ReportFilters(3)), 0) & "" _
                            & "  and duedate<=" & FormatDateTime(CDate(ReportFilters(4)), 0) & ""
        Else
            query = query + "  from trackfinishgoods where method=2 and rectype = " & rectypeSql & " and dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0) & "" _
                        & "  and dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0) & ""
        End If
        query = query + " and itemcode = " & Dtpm.MasterName2Code(ReportFilters(2), 6) & "  "
        query = query + " and partycode = " & Dtpm.MasterName2Code(ReportFilters(0), 11) & ""

        query = query + " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode = " & refcodeSql & " " _
        & " and rectype = " & rectypeSql & ""
        ' The ORDER BY sorts the whole union by date, then job id, then method, so on the same
        ' date and job an inward row comes before the outward rows. The running pending balance in
        ' the loop follows this order.
        query = query + " group by dated,refcode,jobid,duedate,mccode,method,partycode,seriescode,vchcode,processcode,vchno,vchtype order by dated,jobid,method"
#End Region

        ' inamt is the absolute inward amount of an inward row and cumamt the absolute inward
        ' amount total carried on an outward row.
        Dim inamt As Double
        Dim cumamt As Double
        ' Running state for the pending balance of the main, alternate and sub quantities. A
        ' totaloutqtyN of 0 means no outward row has been seen yet; inqtyN holds the balance. None
        ' of these are reset inside the loop, so the balance runs across every outward row of the
        ' result, not per job or MC.
        Dim totaloutqty1, cumqty1, inqty1 As Double
        Dim totaloutqty2, cumqty2, inqty2 As Double
        Dim totaloutqty3, cumqty3, inqty3 As Double
        'RUN SQL QUERY AS RECORDSET
        Dim Table As ADODB.Recordset
        Table = New ADODB.Recordset
        ' The recordset is read forward with MoveNext until EOF and closed after the loop.
        Table = QueryExecutor.RunSqlQueryReturn(query, 1)
        cnt = 1
        Dim iii As Integer
        While Not Table.EOF

            ' Stops before the row is processed; rows already added stay in the list.
            If AppGlobals.reportAbort Then Exit While
            ' Progress is the share of rows reached: with 4 records the bar shows 25, 50, 75 and
            ' 100.
            PrgressBar.Value = (cnt / Table.RecordCount) * 100
            cnt += 1

            ' Clears the cells the previous record wrote, so a blank cell in this row cannot show
            ' an old value.
            For iii = 0 To 37
                tmpsize(iii) = ""
            Next
            count = 0

            ' Method 1 rows take the inward branch; every other method is handled as outward.
            If Table.Fields("method").Value = 1 Then
                ' A null inward amount counts as 0 and a negative one is made positive, so the
                ' price and amount columns are never negative because of the sign of amt.
                If IsDBNull(Table.Fields("amt").Value) Then
                    inamt = 0
                Else
                    If Table.Fields("amt").Value < 0 Then
                        inamt = Table.Fields("amt").Value * (-1)
                    Else
                        inamt = Table.Fields("amt").Value
                    End If
                End If
                ' The seven fixed cells in column order: job id, date, due date, voucher number,
                ' voucher type short name, party name and process name.
                tmpsize(count) = Table.Fields("jobid").Value
                count = count + 1
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_FROMTO Then
                    tmpsize(count) = ASharp(Table.Fields("dated").Value)
                Else
                    tmpsize(count) = Format(Table.Fields("dated").Value, "dd-MM-yyyy")
                End If
                count = count + 1
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_FROMTO Then
                    tmpsize(count) = ASharp(Table.Fields("duedate").Value)
                Else
                    tmpsize(count) = Format(Table.Fields("duedate").Value, "dd-MM-yyyy")
                End If
                count = count + 1
                tmpsize(count) = Trim(Table.Fields("vchno").Value)
                count = count + 1
                tmpsize(count) = Dtpm.Vchtype2ShortName(Table.Fields("vchtype").Value)
                count = count + 1
                tmpsize(count) = Table.Fields("pname").Value
                count = count + 1
                tmpsize(count) = Dtpm.MasterCode2Name(Table.Fields("processcode").Value)
                count = count + 1
                ' Inward rows fill only the ordered column of each unit group; adjusted and
                ' pending are left blank.
                If ReportFilters(6) = "All" Then
                    tmpsize(count) = Table.Fields("munit").Value
                    count = count + 1
                    tmpsize(count) = FormatNumber(Table.Fields("mqty1").Value, 2)
                    ' Footer totals are stored as text: an empty entry is set to 0, then the row
                    ' value is added and the result formatted to two decimals. For example "" plus
                    ' 12.5 gives "12.50", and adding 7.25 next gives "19.75".
                    If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                    Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("mqty1").Value), 2)

                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    If ReportFilters(7) = "Y" Then
                        ' Per-unit price is the inward amount over the inward quantity: inamt 5000
                        ' and mqty1 100 give "50.00". The alternate and sub prices below divide
                        ' the same amount by their own quantities.
                        tmpsize(count) = FormatNumber(CDbl(inamt / Table.Fields("mqty1").Value), 2)
                        count = count + 1
                    End If


                    tmpsize(count) = Table.Fields("aunit").Value
                    count = count + 1
                    tmpsize(count) = FormatNumber(Table.Fields("aqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                    Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("aqty1").Value), 2)

                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    If ReportFilters(7) = "Y" Then
                        tmpsize(count) = FormatNumber(CDbl(inamt / Table.Fields("aqty1").Value), 2)
                        count = count + 1
                    End If


                    tmpsize(count) = Table.Fields("sunit").Value
                    count = count + 1
                    tmpsize(count) = FormatNumber(Table.Fields("sqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                    Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("sqty1").Value), 2)

                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    If ReportFilters(7) = "Y" Then
                        tmpsize(count) = FormatNumber(CDbl(inamt / Table.Fields("sqty1").Value), 2)
                        count = count + 1
                        ' The amount cell shows inamt itself and adds it to the footer at the last
                        ' column index.
                        tmpsize(count) = FormatNumber(inamt, 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(inamt), 2)
                        count = count + 1
                    End If

                Else
                    ' Single-unit layout: unit, ordered quantity, two blank cells, then price and
                    ' amount when filter 7 is "Y".
                    tmpsize(count) = Table.Fields("unit").Value
                    count = count + 1
                    tmpsize(count) = FormatNumber(Table.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                    Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("qty1").Value), 2)

                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    If ReportFilters(7) = "Y" Then
                        tmpsize(count) = FormatNumber(CDbl(inamt / Table.Fields("qty1").Value), 2)
                        count = count + 1
                        tmpsize(count) = FormatNumber(inamt, 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(inamt), 2)
                        count = count + 1
                    End If

                End If

                ' The row is built from all 41 slots of tmpsize, so the cells beyond the written
                ' ones are the empty strings set above.
                lvitem = New ListViewItem(tmpsize)
                ' The tag packs vchcode, series and vchtype with a trailing separator, for example
                ' "120;2;11;", so splitting on ';' yields the three values plus an empty fourth
                ' part.
                lvitem.Tag = Table.Fields("vchcode").Value & ";" & Table.Fields("series").Value & ";" & Table.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvitem)

            Else

                ' cumamt is the inward v11 total for the MC as a positive number, 0 when null; it
                ' drives the outward price and amount.
                If IsDBNull(Table.Fields("tlamt").Value) Then
                    cumamt = 0
                Else
                    If Table.Fields("tlamt").Value < 0 Then
                        cumamt = Table.Fields("tlamt").Value * (-1)
                    Else
                        cumamt = Table.Fields("tlamt").Value
                    End If
                End If
                tmpsize(count) = Table.Fields("jobid").Value
                count = count + 1
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_FROMTO Then
                    tmpsize(count) = ASharp(Table.Fields("dated").Value)
                Else
                    tmpsize(count) = Format(Table.Fields("dated").Value, "dd-MM-yyyy")
                End If
                count = count + 1
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_FROMTO Then
                    tmpsize(count) = ASharp(Table.Fields("duedate").Value)
                Else
                    tmpsize(count) = Format(Table.Fields("duedate").Value, "dd-MM-yyyy")
                End If
                count = count + 1
                tmpsize(count) = Trim(Table.Fields("vchno").Value)
                count = count + 1
                tmpsize(count) = Dtpm.Vchtype2ShortName(Table.Fields("vchtype").Value)
                count = count + 1
                tmpsize(count) = Table.Fields("pname").Value
                count = count + 1
                tmpsize(count) = Dtpm.MasterCode2Name(Table.Fields("processcode").Value)
                count = count + 1
                ' Outward rows leave the ordered column blank, put the voucher's outward quantity
                ' in the adjusted column and the running balance in the pending column.
                If ReportFilters(6) = "All" Then
                    tmpsize(count) = Table.Fields("munit").Value
                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    ' The adjusted quantity is shown and totalled as a positive number whatever
                    ' the sign mqty1 comes back with.
                    If Table.Fields("mqty1").Value < 0 Then
                        tmpsize(count) = FormatNumber(Table.Fields("mqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("mqty1").Value * (-1)), 2)
                        count = count + 1
                    Else
                        tmpsize(count) = FormatNumber(Table.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("mqty1").Value), 2)
                        count = count + 1
                    End If
                    ' cumqty1 takes the inward total, but the balance uses it only on the first
                    ' outward row; later rows continue from inqty1.
                    If IsDBNull(Table.Fields("tlmqty1").Value) Then
                        cumqty1 = 0
                    Else
                        cumqty1 = Table.Fields("tlmqty1").Value
                    End If
                    ' The negation is written back into the current record's field, which turns
                    ' the query's negated sum back into sum(v1) with its stored sign before it is
                    ' added to the balance.
                    Table.Fields("mqty1").Value = Table.Fields("mqty1").Value * (-1)
                    ' On the first outward row the balance starts from the inward total; after
                    ' that each outward row adds to the previous balance. If outward v1 is stored
                    ' as negative, tlmqty1 100 with an outward sum of -30 gives 70, and a next
                    ' voucher summing -20 gives 50.
                    If totaloutqty1 = 0 Then
                        inqty1 = cumqty1 + Table.Fields("mqty1").Value
                        totaloutqty1 = 1
                    Else
                        cumqty1 = inqty1 + Table.Fields("mqty1").Value
                        inqty1 = cumqty1
                    End If
                    ' Only the shown pending value is made positive; inqty1 keeps its sign for the
                    ' next row and for the amount.
                    If inqty1 < 0 Then
                        tmpsize(count) = FormatNumber(inqty1 * -1, 2)
                        count = count + 1
                    Else
                        tmpsize(count) = FormatNumber(inqty1, 2)
                        count = count + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ' Outward price is the inward amount total over the inward quantity total,
                        ' not over this voucher's quantity; the alternate and sub prices follow
                        ' the same rule with their own totals.
                        tmpsize(count) = FormatNumber(CDbl(cumamt / Table.Fields("tlmqty1").Value), 2)
                        count = count + 1
                    End If
                    ' The alternate group repeats the main-unit steps with aqty1, tlaqty1 and the
                    ' second running balance.
                    tmpsize(count) = Table.Fields("aunit").Value
                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    If Table.Fields("aqty1").Value < 0 Then
                        tmpsize(count) = FormatNumber(Table.Fields("aqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("aqty1").Value * (-1)), 2)
                        count = count + 1
                    Else
                        tmpsize(count) = FormatNumber(Table.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("aqty1").Value), 2)
                        count = count + 1
                    End If
                    If IsDBNull(Table.Fields("tlaqty1").Value) Then
                        cumqty2 = 0
                    Else
                        cumqty2 = Table.Fields("tlaqty1").Value
                    End If
                    ' Same write-back as for mqty1, giving the alternate outward sum with its
                    ' stored sign.
                    Table.Fields("aqty1").Value = Table.Fields("aqty1").Value * (-1)
                    If totaloutqty2 = 0 Then
                        inqty2 = cumqty2 + Table.Fields("aqty1").Value
                        totaloutqty2 = 1
                    Else
                        cumqty2 = inqty2 + Table.Fields("aqty1").Value
                        inqty2 = cumqty2
                    End If
                    If inqty2 < 0 Then
                        tmpsize(count) = FormatNumber(inqty2 * -1, 2)
                        count = count + 1
                    Else
                        tmpsize(count) = FormatNumber(inqty2, 2)
                        count = count + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        tmpsize(count) = FormatNumber(CDbl(cumamt / Table.Fields("tlaqty1").Value), 2)
                        count = count + 1
                    End If
                    ' The sub group repeats the steps with sqty1, tlsqty1 and the third running
                    ' balance.
                    tmpsize(count) = Table.Fields("sunit").Value
                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1
                    If Table.Fields("sqty1").Value < 0 Then
                        tmpsize(count) = FormatNumber(Table.Fields("sqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("sqty1").Value * (-1)), 2)
                        count = count + 1
                    Else
                        tmpsize(count) = FormatNumber(Table.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("sqty1").Value), 2)
                        count = count + 1
                    End If
                    If IsDBNull(Table.Fields("tlsqty1").Value) Then
                        cumqty3 = 0
                    Else
                        cumqty3 = Table.Fields("tlsqty1").Value
                    End If
                    ' Same write-back as for mqty1, giving the sub outward sum with its stored
                    ' sign.
                    Table.Fields("sqty1").Value = Table.Fields("sqty1").Value * (-1)
                    If totaloutqty3 = 0 Then
                        inqty3 = cumqty3 + Table.Fields("sqty1").Value
                        totaloutqty3 = 1
                    Else
                        cumqty3 = inqty3 + Table.Fields("sqty1").Value
                        inqty3 = cumqty3
                    End If
                    If inqty3 < 0 Then
                        ' Only the displayed value is made positive. inqty3 keeps its sign for
                        ' the next outward row.
                        tmpsize(count) = FormatNumber(inqty3 * -1, 2)
                        count = count + 1
                    Else
                        tmpsize(count) = FormatNumber(inqty3, 2)
                        count = count + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        tmpsize(count) = FormatNumber(CDbl(cumamt / Table.Fields("tlsqty1").Value), 2)
                        count = count + 1
                        ' In "All" mode the amount comes only from the main unit: main-unit price
                        ' times the signed main balance inqty1. The alternate and sub balances are
                        ' shown but do not affect the amount.
                        tmpsize(count) = FormatNumber(CDbl(cumamt / Table.Fields("tlmqty1").Value) * inqty1, 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(CDbl(cumamt / Table.Fields("tlmqty1").Value) * inqty1), 2)
                        count = count + 1
                    End If
                Else
                    ' Single-unit outward layout: unit, blank ordered cell, adjusted quantity,
                    ' pending balance, then price and amount when filter 7 is "Y".
                    tmpsize(count) = Table.Fields("unit").Value
                    count = count + 1
                    tmpsize(count) = ""
                    count = count + 1

                    If Table.Fields("qty1").Value < 0 Then
                        tmpsize(count) = FormatNumber(Table.Fields("qty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("qty1").Value * (-1)), 2)
                        count = count + 1
                    Else
                        tmpsize(count) = FormatNumber(Table.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(Table.Fields("qty1").Value), 2)
                        count = count + 1
                    End If
                    If IsDBNull(Table.Fields("tlqty1").Value) Then
                        cumqty1 = 0
                    Else
                        cumqty1 = Table.Fields("tlqty1").Value
                    End If
                    ' Same write-back as in the "All" branch, so qty1 now holds the outward sum
                    ' with its stored sign.
                    Table.Fields("qty1").Value = Table.Fields("qty1").Value * (-1)
                    ' Shares the first-outward flag and balance variables with the main group of
                    ' the "All" branch; the mode does not change during one run, so they are never
                    ' mixed.
                    If totaloutqty1 = 0 Then
                        inqty1 = cumqty1 + Table.Fields("qty1").Value
                        totaloutqty1 = 1
                    Else
                        cumqty1 = inqty1 + Table.Fields("qty1").Value
                        inqty1 = cumqty1
                    End If
                    If inqty1 < 0 Then
                        ' Only the displayed value is made positive. inqty1 keeps its sign for
                        ' the next outward row and the amount.
                        tmpsize(count) = FormatNumber(inqty1 * -1, 2)
                        count = count + 1
                    Else
                        tmpsize(count) = FormatNumber(inqty1, 2)
                        count = count + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        ' Price is cumamt over the inward quantity total tlqty1.
                        tmpsize(count) = FormatNumber(CDbl(cumamt / Table.Fields("tlqty1").Value), 2)
                        count = count + 1
                        ' Amount is that price times the signed balance: cumamt 5000, tlqty1 100
                        ' and inqty1 70 give "3,500.00" with the usual group separator, added to
                        ' the footer at this column.
                        tmpsize(count) = FormatNumber(CDbl(cumamt / Table.Fields("tlqty1").Value) * inqty1, 2)
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = FormatNumber(CDbl(Throw_Total_Footer(count)) + CDbl(CDbl(cumamt / Table.Fields("tlqty1").Value) * inqty1), 2)
                        count = count + 1
                    End If
                End If

                ' Outward rows carry the same tag format as inward rows.
                lvitem = New ListViewItem(tmpsize)
                lvitem.Tag = Table.Fields("vchcode").Value & ";" & Table.Fields("series").Value & ";" & Table.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvitem)

            End If
            ' Advances to the next record; after an abort the loop exits before this and the rest
            ' of the records are not read.
            Table.MoveNext()

        End While
        ' Runs after a normal end of the loop and after an abort alike.
        Table.Close()

        End If

        ' These steps run on both the rebuild path and the refresh-skip path, so the list is
        ' always left in details view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Leaving reportAbort True means that a later rebuild whose flag is not cleared first
        ' exits the loop before the first row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns a filter value into decimal text with a '.' separator regardless of the current
    ''' culture, so it can go straight into the SQL: a string "3,5" read as 3.5 under a comma
    ''' culture is written as 3.5. CDec fails on text that is not a number.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal value As Object) As String
        Return CDec(value).ToString(CultureInfo.InvariantCulture)
    End Function

#End Region

End Class
