' Builds a pending finished-goods-out grid for one item, party and job reference, turning order
' rows and their adjustment rows into a running pending balance. A single UNION ALL query returns
' order rows (method 1) and adjustment rows (method 2) sorted by date, job reference and method,
' and one forward pass over the recordset fills the ListView row by row. The column layout, the
' quantity columns chosen in SQL and the loop's branches all key off ReportFilters(6), so all
' three must change together. Footer totals accumulate in Throw_Total_Footer by column index, and
' the pending balance is carried from row to row in local variables.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job reference, 2 item name, 3 and 4 the
    ''' from and to dates, 5 "Due" to filter on due date (any other value filters on voucher date),
    ''' 6 the unit mode ("All", "Main", "Alternate" or "Sub") and 7 the rectype value, which is
    ''' pasted into SQL as is. ReportReload is set to True on a full load, so the caller's next call
    ''' with RefreshReport checked only resets the flags and progress bar and does not query again.
    ''' </summary>
    Public Sub loadPendingfinishgoodsoutItemwisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportProgressStatus As Integer
        Dim Vouchertype As String
        Dim sqlwhr As String
        Dim ArrStrData() As String
        Dim ListLast As ListViewItem
        Dim COLi As Integer
        Dim TotalConsPurchase As Long
        Dim sqlqry As String

        Dim Opqty1 As Double
        Dim Gpqty1 As Double
        Dim ClosingQty As Double
        Dim Tlqty1 As Double
        Dim totalqty1 As Double
        Dim Pqty1 As Double

        Dim Opmqty1 As Double
        Dim Gpmqty1 As Double
        Dim ClosingMqty As Double
        Dim Tlmqty1 As Double

        Dim Opaqty1 As Double
        Dim Gpaqty1 As Double
        Dim ClosingAqty As Double
        Dim Tlaqty1 As Double

        Dim Opsqty1 As Double
        Dim Gpsqty1 As Double
        Dim ClosingSqty As Double
        Dim Tlsqty1 As Double
        Dim rs As ADODB.Recordset
        ' When refreshing is checked and a load has already happened, the list keeps its current
        ' rows; only the global flags and the progress bar are reset, here and again after End If.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' Voucher-type list used in the IN clauses that select order rows and ordered totals;
            ' the outer adjustment WHERE and the per-voucher adjustment sums do not filter on it.
            Vouchertype = "11,4"
            LableHading.Text = "Pending FG Out (Item Wise)"
            ' Columns are cleared as well as items because the column set differs between the
            ' "All" mode and the single-unit modes.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call TermfrmReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call TermfrmReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first five columns (indexes 0 to 4) are the same in every unit mode, and the
            ' loop fills ArrStrData in column order, so an array index always equals its column
            ' index.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)

            ' In "All" mode each of the three units gets four columns (unit, ordered, adjusted,
            ' pending), which gives indexes 5 to 16; the single-unit modes use indexes 5 to 8
            ' only. Throw_Total_Footer is indexed the same way.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            End If
            ' Header dates follow the company date setting: BSDate output when
            ' Comp_CompanyDateType is BSDateType, otherwise day-month-year with dashes. Each row's
            ' dates use the same rule.
            If AppGlobals.Comp_CompanyDateType = BSDateType Then
                Lbl_Header2.Text = "From : " & BSDate(CDate(ReportFilters(3))) & " To : " & BSDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ' sqlwhr repeats the report's date window on the correlated alias ip, so every
            ' per-voucher and per-item sum below counts only entries inside the same window as the
            ' outer rows; "Due" switches both this filter and the outer WHERE to duedated.
            If ReportFilters(5) = "Due" Then
                sqlwhr = " and ip.duedated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " and ip.duedated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            Else
                sqlwhr = " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            End If
            ' 41 slots, more than the 17 columns the widest layout needs; each row blanks indexes
            ' 0 to 37 and fills at most indexes 0 to 16.
            ReDim ArrStrData(40)
            TotalConsPurchase = -1
            ' Both SELECTs of the UNION ALL begin with the same eleven columns in the same order:
            ' the row's keys, the voucher's series from tran1, and the item and party names from
            ' master1.
            sqlqry = "select dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            sqlqry = sqlqry & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' Ordered quantity is a sum over the method=1 rows of the item and this voucher in
                ' the range, filtered by voucher type, rectype and dates, so every order row shows
                ' its own voucher's quantity. The constant 0 columns keep this SELECT aligned by
                ' position with the adjustment SELECT, as UNION ALL requires.
                sqlqry = sqlqry & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The item's master1 record (mastertype 6) holds unit codes in v1, v4 and v8; each
                ' code is looked up again in master1 to get the unit name for the main, alternate
                ' and sub quantities, which are summed from v1, v2 and v3.
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                sqlqry = sqlqry & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                sqlqry = sqlqry & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit "
            ElseIf ReportFilters(6) = "Main" Then
                sqlqry = sqlqry & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as qty1,0 as tlqty1,0 as pqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            ElseIf ReportFilters(6) = "Alternate" Then
                sqlqry = sqlqry & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as qty1,0 as tlqty1,0 as pqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            ElseIf ReportFilters(6) = "Sub" Then
                sqlqry = sqlqry & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as qty1,0 as tlqty1,0 as pqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            End If

            ' Outer WHERE of the order rows: method 1, the given rectype, the voucher types above,
            ' and the date window on the column chosen by ReportFilters(5).
            If ReportFilters(5) = "Due" Then
                sqlqry = sqlqry & "  from trackfinishgoods where  method=1 and rectype = " & ReportFilters(7) & "  and vchtype in(" & Vouchertype & ")  and duedated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  and duedated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            Else
                sqlqry = sqlqry & "  from trackfinishgoods where  method=1 and rectype = " & ReportFilters(7) & "  and vchtype in(" & Vouchertype & ")  and dated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            End If

            ' Item and party names are turned into codes (master types 6 and 2) and inlined; the
            ' job reference is quoted with embedded apostrophes doubled, so A'B is sent as 'A''B'.
            sqlqry = sqlqry & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & "  "
            sqlqry = sqlqry & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
            sqlqry = sqlqry & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and rectype = " & ReportFilters(7) & ""
            ' UNION ALL keeps every row from both SELECTs, duplicates included; the second SELECT
            ' produces the adjustment rows.
            sqlqry = sqlqry & " union all "

            ' Same leading columns as the order SELECT, so the two halves line up by position.
            sqlqry = sqlqry & " select dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            sqlqry = sqlqry & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters(6) = "All" Then

                ' Each adjustment row sums method=2 entries of its own voucher and item within the
                ' date range, negated. tlmqty1 is the item's ordered total over all its order
                ' vouchers. pmqty1 sums every entry of the voucher with no method or date filter,
                ' and the loop here never reads it.
                sqlqry = sqlqry & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2 " & sqlwhr & ") as mqty1,"
                sqlqry = sqlqry & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as tlmqty1,"
                sqlqry = sqlqry & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pmqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                sqlqry = sqlqry & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2 " & sqlwhr & ") as aqty1,"
                sqlqry = sqlqry & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as tlaqty1,"
                sqlqry = sqlqry & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as paqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                sqlqry = sqlqry & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2 " & sqlwhr & ") as sqty1,"
                sqlqry = sqlqry & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as tlsqty1,"
                sqlqry = sqlqry & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as psqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit "
            ElseIf ReportFilters(6) = "Main" Then
                ' Same three-sum pattern as the "All" branch, but for one quantity column aliased
                ' qty1, tlqty1 and pqty1.
                sqlqry = sqlqry & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2 " & sqlwhr & ") as qty1,"
                sqlqry = sqlqry & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as tlqty1,"
                sqlqry = sqlqry & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            ElseIf ReportFilters(6) = "Alternate" Then
                sqlqry = sqlqry & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2 " & sqlwhr & ") as qty1,"
                sqlqry = sqlqry & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as tlqty1,"
                sqlqry = sqlqry & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            ElseIf ReportFilters(6) = "Sub" Then
                sqlqry = sqlqry & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0    and ip.method=2 " & sqlwhr & ") as qty1,"
                sqlqry = sqlqry & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & Vouchertype & ")  and ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0    and ip.method=1 " & sqlwhr & ") as tlqty1,"
                sqlqry = sqlqry & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(7) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  ) as pqty1,"
                sqlqry = sqlqry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            End If
            ' Adjustment rows are method 2 with the same rectype and date window but no
            ' voucher-type filter.
            If ReportFilters(5) = "Due" Then
                sqlqry = sqlqry & "  from trackfinishgoods where method=2 and rectype = " & ReportFilters(7) & "  and duedated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  and duedated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            Else
                sqlqry = sqlqry & "  from trackfinishgoods where method=2 and rectype = " & ReportFilters(7) & " and dated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            End If

            sqlqry = sqlqry & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & "  "
            sqlqry = sqlqry & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
            sqlqry = sqlqry & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and rectype = " & ReportFilters(7) & ""

            ' In SQL this GROUP BY belongs to the adjustment SELECT, collapsing its method 2
            ' entries to one row per date, job, due date, item, party, voucher and type. ORDER BY
            ' sorts the whole union by date, job reference and then method, so on a shared date
            ' and job an order row comes before its adjustments.
            sqlqry = sqlqry & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype order by dated,jobid,method"

            ' Running balances start from zero on each load; a Gp flag of 0 means no adjustment
            ' row has been seen yet for that unit.
            Opqty1 = 0 : Gpqty1 = 0 : ClosingQty = 0 : Tlqty1 = 0 : totalqty1 = 0 : Pqty1 = 0 : Opmqty1 = 0 : Gpmqty1 = 0 : ClosingMqty = 0 : Tlmqty1 = 0 : Opaqty1 = 0 : Gpaqty1 = 0 : ClosingAqty = 0 : Tlaqty1 = 0 : Opsqty1 = 0 : Gpsqty1 = 0 : ClosingSqty = 0 : Tlsqty1 = 0

            rs = New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(sqlqry, 1)
            ReportProgressStatus = 1
            Do While rs.EOF = False
                ' Checked before each row; when reportAbort is True the remaining rows are skipped
                ' and the rows already added stay in the list.
                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress is the 1-based row number over RecordCount: row 3 of 8 gives CInt(37.5)
                ' = 38, and the last row gives 100.
                PrgressBar.Value = CInt(ReportProgressStatus / rs.RecordCount * 100)
                ReportProgressStatus = ReportProgressStatus + 1
                ' Blanks the slots left over from the previous row, so no text carries into cells
                ' this row leaves empty.
                ArrStrData(0) = "" : ArrStrData(1) = "" : ArrStrData(2) = "" : ArrStrData(3) = "" : ArrStrData(4) = "" : ArrStrData(5) = "" : ArrStrData(6) = "" : ArrStrData(7) = "" : ArrStrData(8) = "" : ArrStrData(9) = "" : ArrStrData(10) = "" : ArrStrData(11) = "" : ArrStrData(12) = "" : ArrStrData(13) = "" : ArrStrData(14) = "" : ArrStrData(15) = "" : ArrStrData(16) = "" : ArrStrData(17) = "" : ArrStrData(18) = "" : ArrStrData(19) = "" : ArrStrData(20) = "" : ArrStrData(21) = "" : ArrStrData(22) = "" : ArrStrData(23) = "" : ArrStrData(24) = "" : ArrStrData(25) = "" : ArrStrData(26) = "" : ArrStrData(27) = "" : ArrStrData(28) = "" : ArrStrData(29) = "" : ArrStrData(30) = "" : ArrStrData(31) = "" : ArrStrData(32) = "" : ArrStrData(33) = "" : ArrStrData(34) = "" : ArrStrData(35) = "" : ArrStrData(36) = "" : ArrStrData(37) = ""
                COLi = 0
                ' Order rows show only their ordered quantity; their adjusted and pending cells
                ' stay blank.
                If rs.Fields("method").Value = 1 Then
                    ArrStrData(COLi) = rs.Fields("jobid").Value
                    COLi = COLi + 1 : If AppGlobals.Comp_CompanyDateType = BSDateType Then ArrStrData(COLi) = BSDate(CDate(rs.Fields("dated").Value)) Else ArrStrData(COLi) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    COLi = COLi + 1 : If AppGlobals.Comp_CompanyDateType = BSDateType Then ArrStrData(COLi) = BSDate(CDate(rs.Fields("duedated").Value)) Else ArrStrData(COLi) = Format(rs.Fields("duedated").Value, "dd-MM-yyyy")
                    ' The numeric voucher type is turned into its short name for the Type column.
                    COLi = COLi + 1 : ArrStrData(COLi) = MasterData.Vchtype2ShortName(CLng(rs.Fields("vchtype").Value))
                    COLi = COLi + 1 : ArrStrData(COLi) = rs.Fields("pname").Value
                    COLi = COLi + 1
                    ' In "All" mode the ordered cells land at indexes 6, 10 and 14, and the same
                    ' indexes in Throw_Total_Footer collect the ordered totals.
                    If ReportFilters(6) = "All" Then
                        ' A unit name is null when the item has no unit of that kind; the cell
                        ' then stays blank.
                        If Not IsDBNull(rs.Fields("munit").Value) Then ArrStrData(COLi) = rs.Fields("munit").Value
                        COLi = COLi + 1 : ArrStrData(COLi) = RoundOff(rs.Fields("mqty1").Value, 2)
                        ' A blank footer entry is set to 0 first so that CDbl can read it;
                        ' RoundOff is applied to the running total after each addition.
                        If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                        Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("mqty1").Value), 2)
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1 : If Not IsDBNull(rs.Fields("aunit").Value) Then ArrStrData(COLi) = rs.Fields("aunit").Value
                        COLi = COLi + 1 : ArrStrData(COLi) = RoundOff(rs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                        Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("aqty1").Value), 2)
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1 : If Not IsDBNull(rs.Fields("sunit").Value) Then ArrStrData(COLi) = rs.Fields("sunit").Value
                        COLi = COLi + 1 : ArrStrData(COLi) = RoundOff(rs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                        Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("sqty1").Value), 2)
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        ' COLi ends one past the last filled index (17 here, 9 in the single-unit
                        ' branch) and is reset to 0 on the next row.
                        COLi = COLi + 1
                    Else
                        If Not IsDBNull(rs.Fields("unit").Value) Then ArrStrData(COLi) = rs.Fields("unit").Value
                        COLi = COLi + 1 : ArrStrData(COLi) = RoundOff(rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                        Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("qty1").Value), 2)
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1
                    End If
                    ListLast = New ListViewItem(ArrStrData)
                    ' Tag holds vchcode, series and vchtype, each followed by a semicolon, in the
                    ' form "vchcode;series;vchtype;".
                    ListLast.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ListLast)
                Else
                    ArrStrData(COLi) = rs.Fields("jobid").Value
                    COLi = COLi + 1 : If AppGlobals.Comp_CompanyDateType = BSDateType Then ArrStrData(COLi) = BSDate(CDate(rs.Fields("dated").Value)) Else ArrStrData(COLi) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    COLi = COLi + 1 : If AppGlobals.Comp_CompanyDateType = BSDateType Then ArrStrData(COLi) = BSDate(CDate(rs.Fields("duedated").Value)) Else ArrStrData(COLi) = Format(rs.Fields("duedated").Value, "dd-MM-yyyy")
                    COLi = COLi + 1 : ArrStrData(COLi) = MasterData.Vchtype2ShortName(CLng(rs.Fields("vchtype").Value))
                    COLi = COLi + 1 : ArrStrData(COLi) = rs.Fields("pname").Value
                    COLi = COLi + 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rs.Fields("munit").Value) Then ArrStrData(COLi) = rs.Fields("munit").Value
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1
                        ' mqty1 is the negated method 2 sum, and either sign is shown and totalled
                        ' as its absolute value, so each row adds a value of zero or more to the
                        ' Adj. footer.
                        If rs.Fields("mqty1").Value < 0 Then
                            ArrStrData(COLi) = RoundOff(rs.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                            Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("mqty1").Value * -1), 2)
                            COLi = COLi + 1
                        Else
                            ArrStrData(COLi) = RoundOff(rs.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                            Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("mqty1").Value), 2)
                            COLi = COLi + 1
                        End If

                        ' tlmqty1 is the item's ordered total over the date window, and a null (no
                        ' order rows) counts as 0; only the first adjustment row uses it.
                        If IsDBNull(rs.Fields("tlmqty1").Value) Then Tlmqty1 = 0 Else Tlmqty1 = rs.Fields("tlmqty1").Value
                        ' Flips the value back to the raw method 2 sum before it is applied to the
                        ' balance; the new sign is written into the recordset field itself, so any
                        ' later read of mqty1 on this row sees it.
                        rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1
                        ' The first adjustment starts the balance from the ordered total plus its
                        ' own sum, and later ones add their sums to the carried balance. With an
                        ' ordered total of 100 and adjustment sums of -30 and then -20, the Adj.
                        ' cells read 30 and 20 and the pending cells read 70 and then 50.
                        If Gpmqty1 = 0 Then
                            Opmqty1 = Tlmqty1 + rs.Fields("mqty1").Value
                            Gpmqty1 = 1
                        Else
                            ' Order rows between adjustments do not touch the carried balance, and
                            ' the ordered total is added only once, on the first adjustment row of
                            ' the load.
                            ClosingMqty = Opmqty1 + rs.Fields("mqty1").Value
                            Opmqty1 = ClosingMqty
                        End If
                        ' The pending cell shows the absolute value of the balance, so a balance
                        ' of -5 is displayed as 5 and the sign is not shown.
                        If Opmqty1 < 0 Then
                            ArrStrData(COLi) = RoundOff(Opmqty1 * -1, 2)
                            COLi = COLi + 1
                        Else
                            ArrStrData(COLi) = RoundOff(Opmqty1, 2)
                            COLi = COLi + 1
                        End If

                        ' The alternate unit repeats the main-unit steps at indexes 9 to 12, with
                        ' its balance in Opaqty1 and its first-row flag in Gpaqty1.
                        If Not IsDBNull(rs.Fields("aunit").Value) Then ArrStrData(COLi) = rs.Fields("aunit").Value
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1
                        If rs.Fields("aqty1").Value < 0 Then
                            ArrStrData(COLi) = RoundOff(rs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                            Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("aqty1").Value * -1), 2)
                            COLi = COLi + 1
                        Else
                            ArrStrData(COLi) = RoundOff(rs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                            Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("aqty1").Value), 2)
                            COLi = COLi + 1
                        End If

                        If IsDBNull(rs.Fields("tlaqty1").Value) Then Tlaqty1 = 0 Else Tlaqty1 = rs.Fields("tlaqty1").Value
                        rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1
                        If Gpaqty1 = 0 Then
                            Opaqty1 = Tlaqty1 + rs.Fields("aqty1").Value
                            Gpaqty1 = 1
                        Else
                            ClosingAqty = Opaqty1 + rs.Fields("aqty1").Value
                            Opaqty1 = ClosingAqty
                        End If
                        If Opaqty1 < 0 Then
                            ArrStrData(COLi) = RoundOff(Opaqty1 * -1, 2)
                            COLi = COLi + 1
                        Else
                            ArrStrData(COLi) = RoundOff(Opaqty1, 2)
                            COLi = COLi + 1
                        End If

                        ' The sub unit repeats the same steps at indexes 13 to 16, using Opsqty1
                        ' and Gpsqty1.
                        If Not IsDBNull(rs.Fields("sunit").Value) Then ArrStrData(COLi) = rs.Fields("sunit").Value
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1
                        If rs.Fields("sqty1").Value < 0 Then
                            ArrStrData(COLi) = RoundOff(rs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                            Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("sqty1").Value * -1), 2)
                            COLi = COLi + 1
                        Else
                            ArrStrData(COLi) = RoundOff(rs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                            Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("sqty1").Value), 2)
                            COLi = COLi + 1
                        End If

                        If IsDBNull(rs.Fields("tlsqty1").Value) Then Tlsqty1 = 0 Else Tlsqty1 = rs.Fields("tlsqty1").Value
                        rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1
                        If Gpsqty1 = 0 Then
                            Opsqty1 = Tlsqty1 + rs.Fields("sqty1").Value
                            Gpsqty1 = 1
                        Else
                            ClosingSqty = Opsqty1 + rs.Fields("sqty1").Value
                            Opsqty1 = ClosingSqty
                        End If
                        If Opsqty1 < 0 Then
                            ArrStrData(COLi) = RoundOff(Opsqty1 * -1, 2)
                            COLi = COLi + 1
                        Else
                            ArrStrData(COLi) = RoundOff(Opsqty1, 2)
                            COLi = COLi + 1
                        End If
                    Else
                        ' The single-unit modes run the same steps on qty1 and tlqty1 at indexes 5
                        ' to 8, with the balance in Opqty1 and the first-row flag in Gpqty1.
                        If Not IsDBNull(rs.Fields("unit").Value) Then ArrStrData(COLi) = rs.Fields("unit").Value
                        COLi = COLi + 1 : ArrStrData(COLi) = ""
                        COLi = COLi + 1
                        If rs.Fields("qty1").Value < 0 Then
                            ArrStrData(COLi) = RoundOff(rs.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                            Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("qty1").Value * -1), 2)
                            COLi = COLi + 1
                        Else
                            ArrStrData(COLi) = RoundOff(rs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(COLi))) = 0 Then Throw_Total_Footer(COLi) = 0
                            Throw_Total_Footer(COLi) = RoundOff(CDbl(Throw_Total_Footer(COLi)) + CDbl(rs.Fields("qty1").Value), 2)
                            COLi = COLi + 1
                        End If

                        If IsDBNull(rs.Fields("tlqty1").Value) Then Tlqty1 = 0 Else Tlqty1 = rs.Fields("tlqty1").Value
                        rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1
                        If Gpqty1 = 0 Then
                            Opqty1 = Tlqty1 + rs.Fields("qty1").Value
                            Gpqty1 = 1
                        Else
                            ClosingQty = Opqty1 + rs.Fields("qty1").Value
                            Opqty1 = ClosingQty
                        End If
                        If Opqty1 < 0 Then
                            ArrStrData(COLi) = RoundOff(Opqty1 * -1, 2)
                            COLi = COLi + 1
                        Else
                            ArrStrData(COLi) = RoundOff(Opqty1, 2)
                            COLi = COLi + 1
                        End If
                    End If
                    ' Adjustment rows get the same Tag format as order rows, so any row can be
                    ' traced back to its voucher.
                    ListLast = New ListViewItem(ArrStrData)
                    ListLast.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ListLast)
                End If
                rs.MoveNext()
            Loop
            rs.Close()
        End If
        ' Display settings apply on every path, including a skipped reload and an aborted loop.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Sets reportAbort to True and hides the progress bar after each call; the loop's abort
        ' check will see True on the next load unless the flag is cleared before then.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
