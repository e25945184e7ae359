' Builds a pending finished-goods report in a ListView for one item, one party and one job id,
' over a date range on either voucher date or due date. One SQL UNION ALL over trackfinishgoods
' returns order entries (method=1) with per-voucher ordered quantities, and adjustment entries
' (method=2) with per-voucher adjusted quantities plus an item-wide order total. The rows are
' sorted by date, job id and method. The loop turns each record into a row laid out like the
' columns added first: three unit groups in "All" mode, one group otherwise. It adds every shown
' quantity into Throw_Total_Footer at the same column index and carries running pending balances
' that start from the order total and change with each adjustment. AppGlobals.reportAbort stops
' the loop and is left True on exit, and ReportReload with RefreshReport decides whether a call
' rebuilds the list or only stops.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 is matched to partycode through MasterName2Code
    ''' with type 2, entry 1 to jobid, and entry 2 to itemcode with type 6. Entries 3 and 4 bound
    ''' the date range, and 5 picks due date ("Due") or voucher date. Entry 6 picks the unit layout
    ''' ("All", "Main", "Alternate" or "Sub"), and 7 is pasted into every rectype test. ReportReload
    ''' is written back to the caller.
    ''' </summary>
    Public Sub loadPendingfinishgoodsItemwisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts records as they are read, starting at 1, and drives the progress bar value.
        Dim SrNo As Integer
        ' A checked refresh box together with a ReportReload already True means this call only
        ' ends the run: it raises the enter and abort flags and hides the progress bar, and leaves
        ' the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages run so the hidden progress bar repaints before
            ' the method returns.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is set before any work, so the next call made while the refresh box is
            ' checked takes the stop-only branch above.
            ReportReload = True
            Dim vou_type As String
            Dim str As String
            Dim arr_str() As String
            Dim itm As ListViewItem
            Dim col_index As Integer
            Dim dgreccnt As Long
            ' vou_type is pasted inside each IN (...) test, so it must stay a comma-separated list
            ' of numbers with no quotes.
            vou_type = "11,4"
            LableHading.Text = "Pending Finished Goods Item-Wise Details"
            ' Items and columns are cleared before columns are added again, because every row
            ' below is filled by position and must match the column set chosen here.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call Blank_Lb_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call Blank_Lb_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' These five columns are shared by both layouts, and each row fills them at indexes 0
            ' to 4 in this order.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "All" mode each unit group takes four columns (unit, ordered, adjusted, pending),
            ' giving 17 columns: indexes 5-8 main, 9-12 alternate, 13-16 sub. Any other value
            ' gives nine columns, with the one group at 5-8. The loop's col_index steps and the
            ' footer totals depend on this layout.
            If ReportFilters.Item(6) = "All" Then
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
            ' Under the financial date type the range is shown through DisplayDate, otherwise as
            ' dd-MM-yyyy. Each row's dates make the same choice.
            If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_Financial Then
                Lbl_Header2.Text = "From : " & DisplayDate(CDate(ReportFilters.Item(3))) & " To : " & DisplayDate(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            Dim Dispatchrs As ADODB.Recordset
            Dim VDdateStr As String
            ' VDdateStr puts the same range on the same date field as the outer WHERE into the
            ' correlated sums through the ip alias, so order and adjustment sums count only
            ' entries inside the chosen range.
            If ReportFilters.Item(5) = "Due" Then
                VDdateStr = " and ip.duedated>=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedated<=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                VDdateStr = " and ip.dated>=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' arr_str has 41 slots, more than the 17 columns of the widest layout. The loop clears
            ' slots 0 to 37 for every record.
            ReDim arr_str(40)

            dgreccnt = -1
            ' The first half of the union returns one row per grouped order entry. Series, item
            ' name and party name come from scalar lookups in tran1 and master1 keyed by that
            ' row's codes.
            str = "select dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            str = str & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' This sum spans the method=1 rows of the item and this row's voucher in the range
                ' for the voucher types and rectype, so each order row shows its own quantity. The
                ' literal 0 columns hold the places of tl and p so both halves of the union have
                ' equal column counts.
                str = str & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The item's master1 row (mastertype=6) holds in v1, v4 and v8 the codes whose
                ' names label the main, alternate and sub units. Each IN lookup turns one of those
                ' codes into a unit name.
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                ' Same per-voucher order sum as mqty1, but over v2 for the alternate unit. The v3
                ' sum below serves the sub unit.
                str = str & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                str = str & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' With one unit chosen, only one quantity triple and one unit name are selected,
                ' under the shared aliases qty1, tlqty1, pqty1 and unit. This lets the loop read
                ' the same field names for Main, Alternate and Sub, while v1, v2 or v3 (and v1, v4
                ' or v8 for the name) pick the unit.
                str = str & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                str = str & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                str = str & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            End If
            ' The outer filter of the first half keeps method=1 rows of the listed voucher types
            ' whose due date or voucher date, per filter 5, lies in the range, inclusive at both
            ' ends.
            If ReportFilters.Item(5) = "Due" Then
                str = str & " " & " from trackfinishgoods where  method=1 and rectype = " & ReportFilters.Item(7) & " " & _
                             " and vchtype in(" & vou_type & ") " & _
                             " and duedated>=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(3)), 0, False) & _
                             "  and duedated<=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                str = str & " " & " from trackfinishgoods where  method=1 and rectype = " & ReportFilters.Item(7) & " " & _
                             " and vchtype in(" & vou_type & ") " & _
                             " and dated>=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(3)), 0, False) & _
                             "  and dated<=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' Item and party are compared by code, obtained from their names through
            ' MasterName2Code, so the report covers a single item and a single party.
            str = str & " and itemcode = " & masterfly.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & "  "
            str = str & " and partycode = " & masterfly.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ""
            ' Quotes in the job id are doubled so the value stays inside its SQL string literal.
            ' rectype is tested again here and pasted as a bare value.
            str = str & " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and rectype = " & ReportFilters.Item(7) & ""
            ' Grouping on every plain column merges trackfinishgoods rows that share voucher,
            ' date, due date and job into one report row. The quantities come from the subqueries,
            ' not from the grouped rows.
            str = str & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype"
            ' UNION ALL keeps every row of both halves and does not merge an order row with an
            ' identical adjustment row.
            str = str & " union all "
            ' The second half returns adjustment entries (method=2), selected by the same item,
            ' party, job id, rectype and date filters as the first half.
            str = str & " select dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            str = str & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' Adjustment rows: qty is minus the sum of v1 over method=2 rows for this item and
                ' voucher within the range. tl is the item's total ordered quantity over all its
                ' order vouchers. Each column keeps the same position as in the first part so
                ' UNION ALL lines them up.
                str = str & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=2 " & VDdateStr & ") as mqty1,"
                ' tlmqty1 drops the vchcode match, so it sums every method=1 v1 of the item in the
                ' range whatever its party or job id. The loop uses it only on the first
                ' adjustment row, to seed the main pending balance.
                str = str & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as tlmqty1,"
                str = str & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0  ) as pmqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                str = str & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=2 " & VDdateStr & ") as aqty1,"
                ' tlaqty1 here and tlsqty1 below are built like tlmqty1, over v2 and v3.
                str = str & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as tlaqty1,"
                str = str & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0  ) as paqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                str = str & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=2 " & VDdateStr & ") as sqty1,"
                str = str & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as tlsqty1,"
                str = str & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0  ) as psqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' The single-unit version mirrors the "All" one with one quantity: qty1 is the
                ' negated per-voucher adjustment sum and tlqty1 is the item-wide order sum.
                str = str & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=2 " & VDdateStr & ") as qty1,"
                str = str & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as tlqty1,"
                str = str & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0  ) as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                str = str & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=2 " & VDdateStr & ") as qty1,"
                str = str & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as tlqty1,"
                str = str & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0  ) as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                str = str & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0    and ip.method=2 " & VDdateStr & ") as qty1,"
                str = str & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & vou_type & ") " & _
                            " and ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode " & _
                            " and ip.vchtype<>0    and ip.method=1 " & VDdateStr & ") as tlqty1,"
                str = str & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & ReportFilters.Item(7) & " " & _
                            " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                            " and ip.vchtype<>0  ) as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit "
            End If
            ' Unlike the first half, this outer filter has no vchtype test, so adjustment entries
            ' of any voucher type pass when method, rectype, dates, item, party and job id match.
            If ReportFilters.Item(5) = "Due" Then
                str = str & " " & " from trackfinishgoods where method=2 and rectype = " & ReportFilters.Item(7) & " " & _
                             " and duedated>=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(3)), 0, False) & _
                             "  and duedated<=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                str = str & " " & " from trackfinishgoods where method=2 and rectype = " & ReportFilters.Item(7) & _
                             " and dated>=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(3)), 0, False) & _
                             "  and dated<=" & SqlFormatter.DBDateFormate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            str = str & " and itemcode = " & masterfly.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & "  "
            str = str & " and partycode = " & masterfly.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ""
            str = str & " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and rectype = " & ReportFilters.Item(7) & ""
            ' ORDER BY applies to the whole union: date, then job id, then method. On a date
            ' shared by an order and an adjustment, the order row (method 1) comes first. The
            ' running balances in the loop follow this order.
            str = str & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,vchtype order by dated,jobid,method"

            ' A balOp flag marks whether that unit's running balance has been seeded, balsum holds
            ' the running pending quantity, and total holds the latest item-wide order sum. Main,
            ' alternate, sub and the single-unit set each keep their own values, which live for
            ' one call only.
            Dim Mqty1total As Double = 0
            Dim Mqty1balsum As Double = 0
            Dim Mqty1balOp As Double = 0
            Dim Mqty1balClose As Double = 0
            Dim Aqty1total As Double = 0
            Dim Aqty1balsum As Double = 0
            Dim Aqty1balOp As Double = 0
            Dim Aqty1balClose As Double = 0
            Dim Sqty1total As Double = 0
            Dim Sqty1balsum As Double = 0
            Dim Sqty1balOp As Double = 0
            Dim Sqty1balClose As Double = 0
            Dim qty1total As Double = 0
            Dim qty1balsum As Double = 0
            Dim qty1balOp As Double = 0
            Dim qty1balClose As Double = 0
            Dispatchrs = New ADODB.Recordset
            Dispatchrs = QueryExecutor.RunSqlQueryReturn(str, 1)
            SrNo = 1
            ' Each record becomes one list row. The loop ends at EOF or as soon as
            ' AppGlobals.reportAbort is True. This method leaves reportAbort True on exit, so it
            ' has to be set False before the next call or no row is read.
            Do Until Dispatchrs.EOF = True
                If AppGlobals.reportAbort Then Exit Do
                ' Progress is the share of records read so far: with 4 records the bar shows 25,
                ' 50, 75 and 100.
                PrgressBar.Value = CInt(SrNo / Dispatchrs.RecordCount * 100)
                SrNo = SrNo + 1

                ' Clearing keeps a value from the previous record out of a column this record
                ' leaves empty.
                arr_str(0) = ""
                arr_str(1) = ""
                arr_str(2) = ""
                arr_str(3) = ""
                arr_str(4) = ""
                arr_str(5) = ""
                arr_str(6) = ""
                arr_str(7) = ""
                arr_str(8) = ""
                arr_str(9) = ""
                arr_str(10) = ""
                arr_str(11) = ""
                arr_str(12) = ""
                arr_str(13) = ""
                arr_str(14) = ""
                arr_str(15) = ""
                arr_str(16) = ""
                arr_str(17) = ""
                arr_str(18) = ""
                arr_str(19) = ""
                arr_str(20) = ""
                arr_str(21) = ""
                arr_str(22) = ""
                arr_str(23) = ""
                arr_str(24) = ""
                arr_str(25) = ""
                arr_str(26) = ""
                arr_str(27) = ""
                arr_str(28) = ""
                arr_str(29) = ""
                arr_str(30) = ""
                arr_str(31) = ""
                arr_str(32) = ""
                arr_str(33) = ""
                arr_str(34) = ""
                arr_str(35) = ""
                arr_str(36) = ""
                arr_str(37) = ""

                ' col_index walks across the row in column order and also indexes
                ' Throw_Total_Footer, so each total collects under its own column.
                col_index = 0

                ' Order entries (method 1) fill only the ordered column of each unit group and
                ' leave adjusted and pending blank. Adjustment entries fill adjusted and pending
                ' and leave ordered blank.
                If Dispatchrs.Fields("method").Value = 1 Then
                    arr_str(col_index) = Dispatchrs.Fields("jobid").Value
                    col_index = col_index + 1
                    If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_Financial Then
                        arr_str(col_index) = DisplayDate(CDate(Dispatchrs.Fields("dated").Value))
                    Else
                        arr_str(col_index) = Format(Dispatchrs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    col_index = col_index + 1
                    If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_Financial Then
                        arr_str(col_index) = DisplayDate(CDate(Dispatchrs.Fields("duedated").Value))
                    Else
                        arr_str(col_index) = Format(Dispatchrs.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    col_index = col_index + 1
                    ' Vchtype2ShortName turns the numeric voucher type into the text shown in the
                    ' Type column.
                    arr_str(col_index) = masterfly.Vchtype2ShortName(Dispatchrs.Fields("vchtype").Value)
                    col_index = col_index + 1
                    arr_str(col_index) = Dispatchrs.Fields("pname").Value
                    col_index = col_index + 1
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(Dispatchrs.Fields("munit").Value) Then
                            arr_str(col_index) = Dispatchrs.Fields("munit").Value
                        End If
                        col_index = col_index + 1
                        arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("mqty1").Value), 2)
                        ' Footer slots hold formatted text. An empty slot is set to 0, then its
                        ' text is parsed with CDbl, the quantity is added, and the sum is
                        ' reformatted. For an empty slot and mqty1 = 12.5 the slot becomes
                        ' FormatAmount(12.5, 2), and a later 7.5 makes it FormatAmount(20, 2).
                        If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                        Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("mqty1").Value), 2)
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        If Not IsDBNull(Dispatchrs.Fields("aunit").Value) Then
                            arr_str(col_index) = Dispatchrs.Fields("aunit").Value
                        End If
                        col_index = col_index + 1
                        arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                        Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("aqty1").Value), 2)
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        If Not IsDBNull(Dispatchrs.Fields("sunit").Value) Then
                            arr_str(col_index) = Dispatchrs.Fields("sunit").Value
                        End If
                        col_index = col_index + 1
                        arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                        Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("sqty1").Value), 2)
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                    Else
                        If Not IsDBNull(Dispatchrs.Fields("unit").Value) Then
                            arr_str(col_index) = Dispatchrs.Fields("unit").Value
                        End If
                        col_index = col_index + 1
                        arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                        Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("qty1").Value), 2)
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                    End If
                    ' The ListViewItem takes its text and subitems from arr_str in order, so slot
                    ' 0 becomes the Ref. No. text.
                    itm = New ListViewItem(arr_str)
                    ' The Tag packs the row's voucher as "vchcode;series;vchtype;", each field
                    ' ended by a semicolon.
                    itm.Tag = Dispatchrs.Fields("vchcode").Value & ";" & Dispatchrs.Fields("series").Value & ";" & Dispatchrs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(itm)
                Else
                    ' Adjustment rows fill the same first five columns as order rows.
                    arr_str(col_index) = Dispatchrs.Fields("jobid").Value
                    col_index = col_index + 1
                    If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_Financial Then
                        arr_str(col_index) = DisplayDate(CDate(Dispatchrs.Fields("dated").Value))
                    Else
                        arr_str(col_index) = Format(Dispatchrs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    col_index = col_index + 1
                    If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_Financial Then
                        arr_str(col_index) = DisplayDate(CDate(Dispatchrs.Fields("duedated").Value))
                    Else
                        arr_str(col_index) = Format(Dispatchrs.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    col_index = col_index + 1
                    arr_str(col_index) = masterfly.Vchtype2ShortName(Dispatchrs.Fields("vchtype").Value)
                    col_index = col_index + 1
                    arr_str(col_index) = Dispatchrs.Fields("pname").Value
                    col_index = col_index + 1
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(Dispatchrs.Fields("munit").Value) Then
                            arr_str(col_index) = Dispatchrs.Fields("munit").Value
                        End If
                        col_index = col_index + 1
                        ' In "All" mode the ordered slots 6, 10 and 14 stay blank on adjustment
                        ' rows. The adjusted quantity goes to 7, 11 and 15, and the pending
                        ' balance to 8, 12 and 16.
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        ' Both branches show and total the absolute value of mqty1: a negative
                        ' value is flipped, a zero or positive one is used as is. With stored
                        ' method=2 v1 summing to -30, mqty1 is 30, and 30 is shown and added to
                        ' footer slot 7.
                        If Dispatchrs.Fields("mqty1").Value < 0 Then
                            arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                            Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("mqty1").Value * -1), 2)
                            col_index = col_index + 1
                        Else
                            arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("mqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                            Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("mqty1").Value), 2)
                            col_index = col_index + 1
                        End If
                        ' With no order rows for the item in range, the SQL sum is null, and it
                        ' counts as a total of 0.
                        If IsDBNull(Dispatchrs.Fields("tlmqty1").Value) Then
                            Mqty1total = 0
                        Else
                            Mqty1total = CDbl(Dispatchrs.Fields("tlmqty1").Value)
                        End If
                        ' The negated adjustment is written back into the record's mqty1 field,
                        ' and the balance lines below read it from there. The adjusted column and
                        ' footer above must run first, because they use the query's sign.
                        Dispatchrs.Fields("mqty1").Value = Dispatchrs.Fields("mqty1").Value * -1
                        ' The first adjustment row seeds the balance from the item-wide order
                        ' total, and later rows add to the carried balance instead. Worked case:
                        ' tlmqty1 = 100 and stored v1 sums of -30 then -20 give mqty1 values of 30
                        ' and 20, negated to -30 and -20, so pending shows 70 and then 50. The
                        ' balance is never reset between vouchers, so it runs across all
                        ' adjustment rows in query order.
                        If Mqty1balOp = 0 Then
                            Mqty1balsum = Mqty1total + Dispatchrs.Fields("mqty1").Value
                            Mqty1balOp = 1
                        Else
                            Mqty1balClose = Mqty1balsum + Dispatchrs.Fields("mqty1").Value
                            Mqty1balsum = Mqty1balClose
                        End If
                        ' Only the displayed pending text is made positive. Mqty1balsum keeps its
                        ' sign, so a balance of -5 shows 5 while the next adjustment row still
                        ' adds to -5.
                        If Mqty1balsum < 0 Then
                            arr_str(col_index) = FormatAmount((Mqty1balsum * -1), 2)
                            col_index = col_index + 1
                        Else
                            arr_str(col_index) = FormatAmount(Mqty1balsum, 2)
                            col_index = col_index + 1
                        End If
                        ' The alternate group repeats the main-unit steps with aqty1, tlaqty1 and
                        ' the Aqty1 variables, in slots 9 to 12.
                        If Not IsDBNull(Dispatchrs.Fields("aunit").Value) Then
                            arr_str(col_index) = Dispatchrs.Fields("aunit").Value
                        End If
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        ' The adjusted alternate quantity is shown and added to footer slot 11 as
                        ' its absolute value, as for the main unit.
                        If Dispatchrs.Fields("aqty1").Value < 0 Then
                            arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                            Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("aqty1").Value * -1), 2)
                            col_index = col_index + 1
                        Else
                            arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("aqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                            Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("aqty1").Value), 2)
                            col_index = col_index + 1
                        End If
                        If IsDBNull(Dispatchrs.Fields("tlaqty1").Value) Then
                            Aqty1total = 0
                        Else
                            Aqty1total = CDbl(Dispatchrs.Fields("tlaqty1").Value)
                        End If
                        Dispatchrs.Fields("aqty1").Value = Dispatchrs.Fields("aqty1").Value * -1
                        If Aqty1balOp = 0 Then
                            Aqty1balsum = Aqty1total + Dispatchrs.Fields("aqty1").Value
                            Aqty1balOp = 1
                        Else
                            Aqty1balClose = Aqty1balsum + Dispatchrs.Fields("aqty1").Value
                            Aqty1balsum = Aqty1balClose
                        End If
                        ' As for the main unit, only the text is made positive. Aqty1balsum keeps
                        ' its sign for the next adjustment row.
                        If Aqty1balsum < 0 Then
                            arr_str(col_index) = FormatAmount((Aqty1balsum * -1), 2)
                            col_index = col_index + 1
                        Else
                            arr_str(col_index) = FormatAmount(Aqty1balsum, 2)
                            col_index = col_index + 1
                        End If
                        ' The sub group repeats the same steps with sqty1, tlsqty1 and the Sqty1
                        ' variables, in slots 13 to 16.
                        If Not IsDBNull(Dispatchrs.Fields("sunit").Value) Then
                            arr_str(col_index) = Dispatchrs.Fields("sunit").Value
                        End If
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        If Dispatchrs.Fields("sqty1").Value < 0 Then
                            arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                            Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("sqty1").Value * -1), 2)
                            col_index = col_index + 1
                        Else
                            arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("sqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                            Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("sqty1").Value), 2)
                            col_index = col_index + 1
                        End If
                        If IsDBNull(Dispatchrs.Fields("tlsqty1").Value) Then
                            Sqty1total = 0
                        Else
                            Sqty1total = CDbl(Dispatchrs.Fields("tlsqty1").Value)
                        End If
                        Dispatchrs.Fields("sqty1").Value = Dispatchrs.Fields("sqty1").Value * -1
                        If Sqty1balOp = 0 Then
                            Sqty1balsum = Sqty1total + Dispatchrs.Fields("sqty1").Value
                            Sqty1balOp = 1
                        Else
                            Sqty1balClose = Sqty1balsum + Dispatchrs.Fields("sqty1").Value
                            Sqty1balsum = Sqty1balClose
                        End If
                        ' As in the alternate block, only the shown sub balance is made positive.
                        If Sqty1balsum < 0 Then
                            arr_str(col_index) = FormatAmount((Sqty1balsum * -1), 2)
                            col_index = col_index + 1
                        Else
                            arr_str(col_index) = FormatAmount(Sqty1balsum, 2)
                            col_index = col_index + 1
                        End If
                    Else
                        ' With one unit chosen, slots 5 to 8 hold the unit name, a blank ordered
                        ' slot, the adjusted quantity and the pending balance, using qty1, tlqty1
                        ' and the qty1bal variables.
                        If Not IsDBNull(Dispatchrs.Fields("unit").Value) Then
                            arr_str(col_index) = Dispatchrs.Fields("unit").Value
                        End If
                        col_index = col_index + 1
                        arr_str(col_index) = ""
                        col_index = col_index + 1
                        ' Slot 7 gets the absolute adjusted quantity, and the same value is added
                        ' to footer slot 7.
                        If Dispatchrs.Fields("qty1").Value < 0 Then
                            arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                            Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("qty1").Value * -1), 2)
                            col_index = col_index + 1
                        Else
                            arr_str(col_index) = FormatAmount(CDbl(Dispatchrs.Fields("qty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(col_index))) = 0 Then Throw_Total_Footer(col_index) = 0
                            Throw_Total_Footer(col_index) = FormatAmount(CDbl(Throw_Total_Footer(col_index)) + CDbl(Dispatchrs.Fields("qty1").Value), 2)
                            col_index = col_index + 1
                        End If
                        ' tlqty1 is the item-wide order sum over v1, v2 or v3 for the chosen unit,
                        ' and a null sum counts as 0.
                        If IsDBNull(Dispatchrs.Fields("tlqty1").Value) Then
                            qty1total = 0
                        Else
                            qty1total = CDbl(Dispatchrs.Fields("tlqty1").Value)
                        End If
                        ' The negation written back turns the adjustment into the signed change
                        ' the balance adds. With tlqty1 = 40 and a stored sum of -15, qty1 is 15,
                        ' becomes -15, and the first pending figure is 25.
                        Dispatchrs.Fields("qty1").Value = Dispatchrs.Fields("qty1").Value * -1
                        ' qty1balOp is set once per call, so only the first adjustment row uses
                        ' the item total.
                        If qty1balOp = 0 Then
                            qty1balsum = qty1total + Dispatchrs.Fields("qty1").Value
                            qty1balOp = 1
                        Else
                            qty1balClose = qty1balsum + Dispatchrs.Fields("qty1").Value
                            qty1balsum = qty1balClose
                        End If
                        ' The single-unit balance follows the same rule: only the shown figure is
                        ' made positive.
                        If qty1balsum < 0 Then
                            arr_str(col_index) = FormatAmount((qty1balsum * -1), 2)
                            col_index = col_index + 1
                        Else
                            arr_str(col_index) = FormatAmount(qty1balsum, 2)
                            col_index = col_index + 1
                        End If
                    End If
                    ' Adjustment rows get the same Tag layout as order rows, so every list row
                    ' names its voucher the same way.
                    itm = New ListViewItem(arr_str)
                    itm.Tag = Dispatchrs.Fields("vchcode").Value & ";" & Dispatchrs.Fields("series").Value & ";" & Dispatchrs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(itm)
                End If
                ' MoveNext comes after every read and write-back of the current record's fields.
                Dispatchrs.MoveNext()
            Loop
            ' The recordset is closed once the loop ends, whether at EOF or by abort.
            Dispatchrs.Close()
        End If
        ' These list settings and the flag updates below run on both paths, so even the stop-only
        ' call leaves the list in detail view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' tmpentercnt and reportAbort end True on every call, and the progress bar is hidden
        ' whether the run finished, was aborted or only stopped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
