' Builds the open purchase order adjustments report in a ListView from ADODB recordsets. The work
' runs in two levels. An outer query picks the order lines for one reference code in a date range,
' with totals for each line. For each of those rows, an inner query gathers the rectype 21 entries
' against the same reference and writes one list row per entry, with the quantity negated and,
' optionally, an amount scaled from the order. Running column totals build up in the caller's
' Throw_Total_Footer array. The AppGlobals reportAbort and tmpentercnt flags, and the caller's
' ReportReload flag, control whether a load runs and when it stops.
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the reference code, 2 and 3 are the from and to
    ''' dates, 4 is the unit mode ("All", "Main", "Alternate" or "Sub"), and 5 is "Y" to show
    ''' amounts. ReportReload is both read and set here, so the caller's flag carries over between
    ''' calls.
    ''' </summary>
    Public Sub loadOpenPurcOrderdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The company date setting is compared with this constant to choose between
        ' FormatDateEnglish and a fixed dd-MM-yyyy pattern for the Date column.
        Const CompanyDateType_English As String = CompanyDateTypeAD
        Dim tmpcnt As Integer
        ' If the refresh box is ticked and a load has already happened, nothing is reloaded. The
        ' flags are set as they would be at the end, the progress bar is hidden, and control jumps
        ' to ReportEnd, which only sets the list's display options.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        Else
            ' Any call that gets past the check sets ReportReload, so a second call with the
            ' refresh box ticked takes the early exit above.
            ReportReload = True
        End If

        LableHading.Text = "Open Purchase Order Adjustments Details"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call clearHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Call clearHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The column order here must match the order in which j fills PrtArr in the row loop.
        ' Date, party, item, voucher and quantity take positions 0 to 4.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
        ' The amount column is added only when ReportFilters(5) is "Y". The row loop checks the
        ' same flag before writing position 5, so the later columns stay aligned with their
        ' headers.
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
        ' The header shows the unit mode text exactly as passed in ReportFilters(4).
        Lbl_Header2.Text = "Unit : " & ReportFilters(4) & ""


        ' The array holds 41 entries (0 to 40). Each row resets only 0 to 15, and the list shows
        ' only as many entries as there are columns.
        Dim PrtArr(40) As String
        Dim MastItem As ListViewItem
        Dim j As Integer

        ' Val reads the leading number from the filter text, so "125" gives 125 and an empty or
        ' non-numeric value gives 0. Refcode 0 is then searched for.
        Dim FilterRefCode As Long = CLng(Val(ReportFilters(0)))

        'adjustments
        Dim strsql As String = "select * from(select dated,vchno,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        ' In "All" mode, every quantity and unit column comes three times, with m, a and s
        ' prefixes for Mainqty, AltQty and SubQty. The other modes build one set of columns named
        ' opqty, qty1, recqty1, clqty and unit from the matching quantity field.
        If ReportFilters(4) = "All" Then
            strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as mopqty,"
            strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & FilterRefCode & " and ip.method=1) as mqty1,"
            strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 21) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & FilterRefCode & ")as recmqty1,"
            strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode) as mclqty,"
            ' The unit name is looked up in two steps. The item's master1 row (mastertype 6) gives
            ' a code in field v1, and that code's name is returned. The Alternate and Sub paths
            ' use v4 and v8 in the same way.
            strsql = strsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

            strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as aopqty,"
            strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & FilterRefCode & " and ip.method=1) as aqty1,"
            strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 21) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & FilterRefCode & " )as recaqty1,"
            strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode) as aclqty,"
            strsql = strsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

            strsql = strsql & "(select sum(SubQty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as sopqty,"
            strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & FilterRefCode & " and ip.method=1) as sqty1,"
            strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 21) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & FilterRefCode & ")as recsqty1,"
            strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode) as sclqty,"
            strsql = strsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
        ElseIf ReportFilters(4) = "Main" Then
            strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as opqty,"
            strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & FilterRefCode & " and ip.method=1) as qty1,"
            strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 21) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & FilterRefCode & ")as recqty1,"
            strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  and ip.refcode=" & FilterRefCode & ") as clqty,"
            strsql = strsql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
        ElseIf ReportFilters(4) = "Alternate" Then
            strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as opqty,"
            strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & FilterRefCode & " and ip.method=1) as qty1,"
            strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 21) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & FilterRefCode & ")as recqty1,"
            strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  and ip.refcode=" & FilterRefCode & ") as clqty,"
            strsql = strsql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
        ElseIf ReportFilters(4) = "Sub" Then
            strsql = strsql & "(select sum(SubQty) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  )as opqty,"
            strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & FilterRefCode & " and ip.method=1) as qty1,"
            strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 21) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & FilterRefCode & ")as recqty1,"
            strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  and ip.refcode=" & FilterRefCode & ") as clqty,"
            strsql = strsql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
        End If
        ' The amount subqueries start with a comma because every unit branch ends without one.
        ' They sum amount whatever the unit mode is.
        strsql = strsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode  ) as opamt "
        strsql = strsql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(13) and ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.refcode=" & FilterRefCode & " and ip.method=1) as amt"
        strsql = strsql & ",(select sum(amount) from vchitemref as ip where ip.itemcode=vchitemref.itemcode and ip.rectype in( 21) and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & FilterRefCode & ")as recamt"

        strsql = strsql & ",(select sum(amount)  from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.refcode=" & FilterRefCode & ") as clamt"
        ' Only rows with vchtype 13, rectype 18 and the filtered reference code become outer rows.
        strsql = strsql & "  from vchitemref where vchtype in(13) and refcode=" & FilterRefCode & " and rectype = 18 and itemcode=vchitemref.itemcode and mccode=vchitemref.mccode and bincode=vchitemref.bincode "
        ' The dates are turned into SQL text by FormatedDate and placed straight into the query. A
        ' filter value that CDate cannot read raises an error before any query runs.
        strsql = strsql & "  and dated>=" & FormatedDate(CDate(ReportFilters(2)), 0, False) & "  and dated<=" & FormatedDate(CDate(ReportFilters(3)), 0, False) & ""
        ' The grouping gives one row per item, reference, voucher, due date, date, bin, mccode and
        ' party. Rows are sorted by item name, then reference, then date.
        strsql = strsql & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated"

        ' tmpcnt counts outer rows from 1 and is used only for the progress bar.
        Dim rs As New Recordset : rs = QueryExecutor.RunSqlQueryReturn(strsql, 1) : tmpcnt = 1
        While Not rs.EOF
            ' Nothing in this method sets reportAbort to False. It must be False on entry for any
            ' row to be processed, and the method leaves it True when it finishes.
            If AppGlobals.reportAbort = True Then Exit While
            ' The progress value is the share of outer rows reached. For example, with 4 rows, the
            ' first row gives 1 / 4 * 100 = 25 and the last gives 100. RecordCount must be a
            ' positive count for this to work.
            PrgressBar.Value = tmpcnt / rs.RecordCount * 100 : tmpcnt = tmpcnt + 1
            'open trans

            strsql = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ' The first half of the union lists same-type entries (vchtype 13, rectype 21) for
            ' this order's reference code, with method-1 quantity and amount sums. The reference
            ' code and item code come from the current outer row and are put straight into the
            ' SQL.
            If ReportFilters(4) = "All" Then
                strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=1) as mqty1,"
                strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=1) as aqty1,"
                strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=1) as sqty1"
            ElseIf ReportFilters(4) = "Main" Then
                strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=1) as qty1"
            ElseIf ReportFilters(4) = "Alternate" Then
                strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=1) as qty1"
            ElseIf ReportFilters(4) = "Sub" Then
                strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=1) as qty1"
            End If
            ' The amount sum uses the same conditions as the quantity sum, so both describe the
            ' same set of entries.
            strsql = strsql & ",(select sum(amount) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype=13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=1) as amt"

            ' The outer WHERE filters on reference code and rectype, but not on item. Only the
            ' subqueries check the outer row's itemcode.
            strsql = strsql & "  from vchitemref where vchtype=13 and refcode=" & rs("refcode").Value & " and rectype in( 21) "
            ' The inner query uses the same date range as the outer one, so adjustment entries
            ' dated outside the range are left out even when their order is listed.
            strsql = strsql & " and dated>=" & FormatedDate(CDate(ReportFilters(2)), 0, False) & "  and dated<=" & FormatedDate(CDate(ReportFilters(3)), 0, False) & ""
            strsql = strsql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode"

            ' Both halves must produce the same columns in the same order for the union to work.
            ' UNION ALL keeps every row from both halves, including duplicates.
            strsql = strsql & " union all "
            'production adjustments
            strsql = strsql & " select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ' The second half lists entries of any other voucher type against the same reference,
            ' with method-2 sums. These are the production adjustments.
            If ReportFilters(4) = "All" Then
                strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=2) as mqty1,"
                strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=2) as aqty1,"
                strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=2) as sqty1"
            ElseIf ReportFilters(4) = "Main" Then
                strsql = strsql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=2) as qty1"
            ElseIf ReportFilters(4) = "Alternate" Then
                strsql = strsql & " (select sum(AltQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=2) as qty1"
            ElseIf ReportFilters(4) = "Sub" Then
                strsql = strsql & " (select sum(SubQty) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=2) as qty1"
            End If
            strsql = strsql & ",(select sum(amount) from vchitemref as ip where ip.rectype in( 21) and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.bincode=vchitemref.bincode and ip.vchtype<>13   and ip.refcode=" & rs("refcode").Value & " and ip.itemcode=" & rs("itemcode").Value & " and ip.method=2) as amt"

            strsql = strsql & "  from vchitemref where vchtype<>13 and refcode=" & rs("refcode").Value & " and rectype in( 21) "
            strsql = strsql & " and dated>=" & FormatedDate(CDate(ReportFilters(2)), 0, False) & "  and dated<=" & FormatedDate(CDate(ReportFilters(3)), 0, False) & ""
            ' This ORDER BY sorts the combined union result by date, voucher number and reference.
            strsql = strsql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode order by dated,vchno,refcode"


            ' A new inner recordset is opened for every outer row, so one inner query runs per
            ' order line.
            Dim rs1 As New Recordset : rs1 = QueryExecutor.RunSqlQueryReturn(strsql, 1)
            While Not rs1.EOF

                ' The row buffer is cleared before each row so that no values from the previous
                ' entry carry over into blank positions.
                PrtArr(0) = "" : PrtArr(1) = "" : PrtArr(2) = "" : PrtArr(3) = "" : PrtArr(4) = "" : PrtArr(5) = "" : PrtArr(6) = "" : PrtArr(7) = "" : PrtArr(8) = "" : PrtArr(9) = "" : PrtArr(10) = "" : PrtArr(11) = "" : PrtArr(12) = "" : PrtArr(13) = "" : PrtArr(14) = "" : PrtArr(15) = ""

                ' j is the next column position. It is advanced after each value so the positions
                ' match the headers added above.
                j = 0
                If Not IsDBNull(rs1("vchcode").Value) Then


                    ' With the English date type, the date goes through FormatDateEnglish.
                    ' Otherwise it is written as day-month-year, such as 05-03-2024.
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_English Then PrtArr(j) = FormatDateEnglish(CDate(rs1("dated").Value)) Else PrtArr(j) = Format(rs1("dated").Value, "dd-MM-yyyy")
                    j = j + 1
                    ' Party and item codes are turned into names through MasterData, not taken
                    ' from the query.
                    PrtArr(j) = MasterData.MasterCode2Name(rs1("partycode").Value)
                    j = j + 1
                    PrtArr(j) = MasterData.MasterCode2Name(rs1("itemcode").Value)
                    j = j + 1
                    ' The "Adj. By" column joins the trimmed voucher number and the short name of
                    ' the voucher type with a slash. For example, " 15 " becomes "15/" followed by
                    ' the short name.
                    PrtArr(j) = Trim(rs1("vchno").Value) & "/" & MasterData.Vchtype2ShortName(rs1("vchtype").Value)
                    j = j + 1
                    ' The stored quantity is negated for display, so a qty1 of -5 is shown from 5
                    ' and a qty1 of 3 from -3.
                    PrtArr(j) = frmtCurrency(rs1("qty1").Value * (-1), 2)
                    ' A blank footer slot is first set to 0 so that CDbl on the next line can read
                    ' it.
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    ' The footer total is kept as formatted text and read back with CDbl on each
                    ' row. For example, a total of 5 plus a displayed quantity of 2.5 becomes 7.5.
                    Throw_Total_Footer(j) = frmtCurrency(CDbl(Throw_Total_Footer(j)) + (CDbl(rs1("qty1").Value * (-1))), 2)
                    j = j + 1
                    If ReportFilters(5) = "Y" Then
                        ' The amount is the order's amount divided by the order's qty1, times
                        ' this row's qty1. For example, order amt 500, order qty1 10 and
                        ' adjustment qty1 4 give 200. The order qty1 must be non-null and non-zero
                        ' here. Unlike the quantity, the amount keeps its stored sign.
                        PrtArr(j) = frmtCurrency(((rs("amt").Value / rs("qty1").Value) * rs1("qty1").Value), 2)
                        ' The amount footer adds the same scaled value that is displayed, in the
                        ' same running-text way as the quantity total.
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = frmtCurrency(CDbl(Throw_Total_Footer(j)) + ((rs("amt").Value / rs("qty1").Value) * rs1("qty1").Value), 2)
                        j = j + 1
                    End If
                Else

                    ' An entry with no vchcode still adds a row. It blanks positions 0 to 2, and
                    ' position 3 when amounts are shown, so the row appears empty.
                    PrtArr(j) = ""
                    j = j + 1
                    PrtArr(j) = ""
                    j = j + 1
                    PrtArr(j) = ""
                    j = j + 1
                    If ReportFilters(5) = "Y" Then
                        PrtArr(j) = ""
                        j = j + 1
                    End If
                End If
                ' The Remarks column is never written, so it shows the blank the buffer was reset
                ' to.
                MastItem = New ListViewItem(PrtArr)
                ' The Tag stores the voucher code, series and voucher type, separated by
                ' semicolons with a trailing one. Code that reads the selected row can split it on
                ' ";".
                MastItem.Tag = rs1("vchcode").Value & ";" & rs1("series").Value & ";" & rs1("vchtype").Value & ";"
                MastList.Items.Add(MastItem)
                rs1.MoveNext()
            End While
            ' The outer cursor moves on only after every inner row for this order line has been
            ' listed.
            rs.MoveNext()
        End While

' Both a completed load and the early exit arrive here, so the list's view settings are always
' applied.
ReportEnd:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both flags are left True after every run. A new load needs reportAbort set back to False
        ' before any rows are listed.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form repaint the hidden progress bar and the filled list before
        ' control returns.
        Application.DoEvents()

    End Sub



End Class
