' Builds the pending jobwork challan detail report for one party, item and reference number into a
' ListView, and keeps a total for each column in the footer array. It first lays out columns for
' either all three units or one chosen unit, with optional price and amount columns. It then
' assembles one UNION ALL query whose first half returns challan rows (method 1) and whose second
' half returns adjustment rows (method 2), sorted by date, reference number and method. The row
' loop writes ordered quantities for challan rows. For adjustment rows it writes the adjusted
' quantity and a running pending quantity seeded from the ordered total. The refresh checkbox and
' the ByRef ReportReload flag decide whether the query runs at all, and the AppGlobals flags and
' progress bar are reset at the end of both paths.
Imports ADODB
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 is resolved to a party code, 1 is the reference
    ''' number, 2 is the item name resolved to an item code, and 3 and 4 bound the date range. Entry
    ''' 5 set to "Due" filters on due date instead of voucher date, 6 picks All, Main, Alternate or
    ''' Sub units, 7 set to "Y" adds price and amount columns, and 8 and 9 are the refcode and
    ''' rectype numbers. Throw_Total_Footer is indexed by the same column index as the cells of each
    ''' row.
    ''' </summary>
    Public Sub loadPendingJobChargesChallansdet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, _
                                             ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, _
                                         ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, _
                                         ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the record being processed, used only to drive the progress bar.
        Dim ReportCounter As Integer

        ' With the refresh box ticked and a report already loaded, no query runs. The list keeps
        ' its current rows and columns, and only the flags and progress bar are reset here and
        ' again in the closing block. DoEvents lets pending window messages, such as the progress
        ' bar hiding, be processed before the closing block runs.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so the caller's variable is True after the first build. A
            ' later call with the refresh box ticked then takes the skip branch above instead of
            ' rebuilding.
            ReportReload = True

            Dim tmpMastStr As String = "11,4,39"
            LableHading.Text = "Pending Jobwork Challans (Purchase) Details"
            ' Both rows and columns are cleared because the column set differs between unit modes
            ' and the price setting. Columns left over from an earlier layout would shift every
            ' cell of the new rows under the wrong heading.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' The footer totals array is passed along with the labels before any total is
            ' accumulated. The loop below still treats any blank or whitespace footer entry as
            ' zero before adding to it.
            Call ClearLblTextSub(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call ClearLblTextSub(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The six leading columns are the same in every mode and match the first six cells
            ' written for both challan and adjustment rows.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' The column layout must mirror the cell order in the row loop exactly, because cells
            ' are placed by a running index. All mode with price on has 6 fixed + 4 main + price +
            ' 4 alternate + price + 4 sub + price + amount = 22 columns, or 18 with price off. Any
            ' other unit mode uses 6 + 4 = 10 columns, or 12 with price and amount.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Each unit group gets its own Price column only when ReportFilters(7) is "Y",
                ' placed right after that group's pending quantity.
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
                ' Amount appears once, after the sub unit's price. On adjustment rows it is filled
                ' from the main unit's figures only.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Single-unit layout. Which unit it shows is chosen later, by the query, from
                ' ReportFilters(6).
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The header and every row date use the company's alternate date style when it is set,
            ' and dd-MM-yyyy otherwise.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                ' CDate parses the stored from and to values. An entry that is not a date raises a
                ' conversion error here, before any query text is built.
                Lbl_Header2.Text = "From : " & AltDateString(CDate(ReportFilters(3))) & " To : " & AltDateString(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Dim objRecordSet As Recordset
            Dim dtstr As String
            ' CLng forces the refcode and rectype filters to whole numbers before they are spliced
            ' into the SQL text. A non-numeric entry raises a conversion error instead of
            ' producing broken SQL, and a fractional one is rounded, so "12.6" becomes "13".
            Dim RefCodeNo As String = CStr(CLng(ReportFilters(8)))
            Dim RecTypeNo As String = CStr(CLng(ReportFilters(9)))
            ' dtstr is the date condition placed inside each subquery that filters on ip.method,
            ' on due date when ReportFilters(5) is "Due" and on voucher date otherwise. The outer
            ' WHERE clauses repeat the same choice on the unaliased columns, so subtotals and
            ' listed rows share one date basis. ISODateTime's output is concatenated without
            ' quotes, so it must already be a literal the database accepts.
            If ReportFilters(5) = "Due" Then
                dtstr = " and ip.duedate>=" & CStr(ISODateTime(CDate(ReportFilters(3)), 0, False)) & " and ip.duedate<=" & CStr(ISODateTime(CDate(ReportFilters(4)), 0, False)) & ""
            Else
                dtstr = " and ip.dated>=" & CStr(ISODateTime(CDate(ReportFilters(3)), 0, False)) & " and ip.dated<=" & CStr(ISODateTime(CDate(ReportFilters(4)), 0, False)) & ""
            End If


            ' Cell buffer reused for every row. Indexes 0 to 40 exist, and the widest layout uses
            ' 0 to 21.
            Dim Param_Str1(40) As String
            Dim Row_Count As Long = -1
            Dim SqlQuery As String
            ' First half of the UNION ALL, giving one row per challan voucher. Series, item name
            ' and party name come from scalar subqueries on tran1 and master1 keyed by the row's
            ' voucher, item and party codes.
            SqlQuery = "select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SqlQuery = SqlQuery & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' In this half, mqty1 sums method 1 main quantity for the item across every
                ' voucher and party in the refcode, rectype and date range, not just this voucher.
                ' The literal zeros for tlmqty1 and pmqty1 keep the column count and order equal
                ' to the second half, as UNION ALL requires. The result's column names come from
                ' this first half.
                SqlQuery = SqlQuery & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is found through the item's master record (mastertype 6). Its v1
                ' field is matched against master codes for the main unit, v4 for the alternate
                ' unit and v8 for the sub unit.
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                SqlQuery = SqlQuery & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                SqlQuery = SqlQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                SqlQuery = SqlQuery & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SqlQuery = SqlQuery & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SqlQuery = SqlQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums MarkupPrice over the same set of rows as the quantity subqueries above.
            ' tlamt is a zero pad matching the second half.
            SqlQuery = SqlQuery & " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as amt,0 as tlamt"

            ' Outer filter for the challan half: only method 1 rows of this rectype within the
            ' chosen date basis.
            If ReportFilters(5) = "Due" Then
                SqlQuery = SqlQuery & "  from vchitemref where  method=1 and rectype = " & RecTypeNo & "  and duedate>=" & CStr(ISODateTime(CDate(ReportFilters(3)), 0, False)) & "  and duedate<=" & CStr(ISODateTime(CDate(ReportFilters(4)), 0, False)) & ""
            Else
                SqlQuery = SqlQuery & "  from vchitemref where  method=1 and rectype = " & RecTypeNo & "  and dated>=" & CStr(ISODateTime(CDate(ReportFilters(3)), 0, False)) & "  and dated<=" & CStr(ISODateTime(CDate(ReportFilters(4)), 0, False)) & ""
            End If

            ' Both halves are restricted to the chosen item. The adjustment half further down
            ' also matches on party, ref no., refcode, rectype and date.
            SqlQuery = SqlQuery & " and itemcode = " & MasterNo_Temp.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            ' The party name is resolved with master type 2 and the item name with master type 6,
            ' and the same two lookups are repeated for the second half.
            SqlQuery = SqlQuery & " and partycode = " & MasterNo_Temp.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' Single quotes in the reference number are doubled so the value stays one SQL string
            ' literal. For example, AB'12 becomes AB''12.
            SqlQuery = SqlQuery & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & RefCodeNo & "  and rectype = " & RecTypeNo & ""
            ' Only the challan half is limited to vouchers whose tran1 record has matissrectype
            ' 10. Adjustment rows are not filtered on it.
            SqlQuery = SqlQuery & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(10))"
            ' Grouping on every listed key collapses a voucher's several item lines with the same
            ' keys into one output row.
            SqlQuery = SqlQuery & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype"
            ' UNION ALL does no duplicate removal between the halves. Rows also always differ in
            ' method.
            SqlQuery = SqlQuery & " union all "
            ' Second half, giving one row per adjustment voucher (method 2) for the same party,
            ' item and reference number, with the same leading columns as the first half.
            SqlQuery = SqlQuery & " select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SqlQuery = SqlQuery & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            If ReportFilters(6) = "All" Then
                ' Here mqty1 is the negated sum of this voucher's own method 2 main quantity in
                ' the date range. It is shown as an absolute value in the Adj. column and negated
                ' again before it is added to the running pending figure.
                SqlQuery = SqlQuery & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & dtstr & ") as mqty1,"
                ' tlmqty1 is the ordered total for this refcode and rectype in the date range. It
                ' is limited to the row's item and party, with no voucher condition. It seeds the
                ' running pending quantity and is the divisor for the price.
                SqlQuery = SqlQuery & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as tlmqty1,"
                ' pmqty1 sums the voucher's main quantity over every method and with no date
                ' condition.
                SqlQuery = SqlQuery & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as pmqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' Alternate and sub quantities repeat the main pattern: the negated adjustment of
                ' this voucher, the ordered total for the item and party, and the voucher total.
                SqlQuery = SqlQuery & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & dtstr & ") as aqty1,"
                SqlQuery = SqlQuery & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as tlaqty1,"
                SqlQuery = SqlQuery & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as paqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                SqlQuery = SqlQuery & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & dtstr & ") as sqty1,"
                SqlQuery = SqlQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as tlsqty1,"
                SqlQuery = SqlQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as psqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit modes use the same three subqueries as All mode, reading the main,
                ' alternate or sub field as ReportFilters(6) selects.
                SqlQuery = SqlQuery & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & dtstr & ") as qty1,"
                SqlQuery = SqlQuery & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as tlqty1,"
                SqlQuery = SqlQuery & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as pqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                SqlQuery = SqlQuery & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & dtstr & ") as qty1,"
                SqlQuery = SqlQuery & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as tlqty1,"
                SqlQuery = SqlQuery & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as pqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                SqlQuery = SqlQuery & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & dtstr & ") as qty1,"
                SqlQuery = SqlQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as tlqty1,"
                SqlQuery = SqlQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as pqty1,"
                SqlQuery = SqlQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the voucher's negated adjustment value. tlamt sums MarkupPrice of method 1
            ' rows for the item and party, and the loop prices adjustment rows from tlamt, not
            ' from amt.
            SqlQuery = SqlQuery & " (select sum(MarkupPrice)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & dtstr & ") as amt,"
            SqlQuery = SqlQuery & " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = " & RecTypeNo & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & dtstr & ") as tlamt"

            ' The adjustment half's outer filter uses the same date basis as the challan half.
            If ReportFilters(5) = "Due" Then
                SqlQuery = SqlQuery & "  from vchitemref where method=2 and rectype = " & RecTypeNo & "  and duedate>=" & CStr(ISODateTime(CDate(ReportFilters(3)), 0, False)) & "  and duedate<=" & CStr(ISODateTime(CDate(ReportFilters(4)), 0, False)) & ""
            Else
                SqlQuery = SqlQuery & "  from vchitemref where method=2 and rectype = " & RecTypeNo & " and dated>=" & CStr(ISODateTime(CDate(ReportFilters(3)), 0, False)) & "  and dated<=" & CStr(ISODateTime(CDate(ReportFilters(4)), 0, False)) & ""
            End If

            SqlQuery = SqlQuery & " and itemcode = " & MasterNo_Temp.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            SqlQuery = SqlQuery & " and partycode = " & MasterNo_Temp.MasterName2Code(ReportFilters(0), 2, 0) & ""
            SqlQuery = SqlQuery & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & RefCodeNo & "  and rectype = " & RecTypeNo & ""
            ' The ORDER BY applies to the whole union. Sorting by date, then reference number,
            ' then method puts a challan before adjustments dated the same day, and hands
            ' adjustments to the loop in date order. The running pending figures depend on that
            ' order.
            SqlQuery = SqlQuery & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            ' Running pending state per unit: NSalePendQty for single-unit mode, and NSaleQty,
            ' NSaleQtyAlt and NSaleQtySub for All mode. Each N1 flag is 0 until the first
            ' adjustment row seeds its running figure from the ordered total, then stays 1. The
            ' flags are not reset inside the loop, and the query returns rows for a single party,
            ' item and reference number.
            Dim NSalePendQty As Double = 0
            Dim N1SalePendQty As Double = 0
            Dim NSalePendQtyTmp As Double = 0
            Dim NSalePendQty1 As Double = 0
            ' NSaleValue holds a challan row's absolute amount, and NSaleValue1 the absolute
            ' ordered amount read on adjustment rows.
            Dim NSaleValue1 As Double = 0
            Dim NSaleValue As Double = 0
            Dim NSaleQty As Double = 0
            Dim N1SaleQty As Double = 0
            Dim NSaleQtyTmp As Double = 0
            Dim NSaleQty1 As Double = 0
            Dim NSaleQtyAlt As Double = 0
            Dim N1SaleAltQty As Double = 0
            Dim NSaleAltQtyTmp As Double = 0
            Dim NSaleAltQty1 As Double = 0
            Dim NSaleQtySub As Double = 0
            Dim N1SaleSubQty As Double = 0
            Dim NSaleSubQtyTmp As Double = 0
            Dim NSaleSubQty1 As Double = 0
            ' The recordset returned by QueryExecutor replaces the one created on the line before.
            objRecordSet = New Recordset
            objRecordSet = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
            ReportCounter = 1
            Do While Not (objRecordSet.EOF = True)
                ' The method never sets reportAbort to False and sets it to True on exit, so it
                ' must be False on entry for any row to be listed. When it turns True during the
                ' loop, rows already added stay in the list and the recordset is still closed
                ' below.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' ReportCounter starts at 1, so the bar reaches 100 on the last record. With 8
                ' records the first pass gives 1 / 8 * 100 = 12.5, which CInt rounds to 12; the
                ' second pass gives 25 and the eighth 100. This needs RecordCount to report the
                ' real number of returned records.
                PrgressBar.Value = CInt((ReportCounter / objRecordSet.RecordCount) * 100)
                ReportCounter += 1

                ' Only indexes 0 to 37 are blanked each row, which covers the widest 22-column
                ' layout. A cell left unwritten this row, such as a null unit name, stays blank
                ' instead of carrying the previous row's text.
                Param_Str1(0) = ""
                Param_Str1(1) = ""
                Param_Str1(2) = ""
                Param_Str1(3) = ""
                Param_Str1(4) = ""
                Param_Str1(5) = ""
                Param_Str1(6) = ""
                Param_Str1(7) = ""
                Param_Str1(8) = ""
                Param_Str1(9) = ""
                Param_Str1(10) = ""
                Param_Str1(11) = ""
                Param_Str1(12) = ""
                Param_Str1(13) = ""
                Param_Str1(14) = ""
                Param_Str1(15) = ""
                Param_Str1(16) = ""
                Param_Str1(17) = ""
                Param_Str1(18) = ""
                Param_Str1(19) = ""
                Param_Str1(20) = ""
                Param_Str1(21) = ""
                Param_Str1(22) = ""
                Param_Str1(23) = ""
                Param_Str1(24) = ""
                Param_Str1(25) = ""
                Param_Str1(26) = ""
                Param_Str1(27) = ""
                Param_Str1(28) = ""
                Param_Str1(29) = ""
                Param_Str1(30) = ""
                Param_Str1(31) = ""
                Param_Str1(32) = ""
                Param_Str1(33) = ""
                Param_Str1(34) = ""
                Param_Str1(35) = ""
                Param_Str1(36) = ""
                Param_Str1(37) = ""
                Dim lvi1 As Windows.Forms.ListViewItem
                ' x is the column cursor. Every cell write is followed by x += 1, so x equals the
                ' column index and Throw_Total_Footer(x) is the footer slot under that column. The
                ' increments inside the ReportFilters(7) checks must match the optional Price and
                ' Amount columns added above.
                Dim x As Integer = 0
                ' Challan rows (method 1) show ordered quantities. Adjustment rows, in the Else
                ' branch, show adjusted and pending quantities.
                If objRecordSet.Fields("method").Value = 1 Then
                    ' A null amt counts as 0 and a negative one is made positive, so NSaleValue is
                    ' never negative.
                    If IsDBNull(objRecordSet.Fields("amt").Value) Then
                        NSaleValue = 0
                    ElseIf objRecordSet.Fields("amt").Value < 0 Then
                        NSaleValue = objRecordSet.Fields("amt").Value * -1
                    Else
                        NSaleValue = objRecordSet.Fields("amt").Value
                    End If
                    ' The first six cells match the six fixed columns and are built the same way
                    ' for both methods.
                    Param_Str1(x) = objRecordSet.Fields("refno").Value
                    x += 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        Param_Str1(x) = AltDateString(objRecordSet.Fields("dated").Value)
                    Else
                        Param_Str1(x) = Format(objRecordSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    x += 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        Param_Str1(x) = AltDateString(objRecordSet.Fields("duedate").Value)
                    Else
                        Param_Str1(x) = Format(objRecordSet.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    x += 1
                    Param_Str1(x) = Trim(CStr(objRecordSet.Fields("vchno").Value))
                    x += 1
                    Param_Str1(x) = MasterNo_Temp.Vchtype2ShortName(CLng(objRecordSet.Fields("vchtype").Value))
                    x += 1
                    Param_Str1(x) = objRecordSet.Fields("pname").Value
                    x += 1
                    ' In All mode, each unit group gets its unit name, the ordered quantity, blank
                    ' adjusted and pending cells, and an optional price.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(objRecordSet.Fields("munit").Value) Then
                            Param_Str1(x) = CStr(objRecordSet.Fields("munit").Value)
                        End If
                        x += 1
                        ' The ordered quantity is added to its column's footer total. A blank
                        ' footer entry is first set to "0" so CDbl can parse it, because the
                        ' footer keeps each total as text and re-parses it on every row.
                        Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("mqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                            Throw_Total_Footer(x) = CStr(0)
                        End If
                        Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("mqty1").Value), 2)
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        If ReportFilters(7) = "Y" Then
                            ' Each unit's price divides the same total value by that unit's
                            ' ordered quantity. With amt 1200, 100 main units and 10 alternate
                            ' units, the main price is 12 and the alternate price 120.
                            Param_Str1(x) = RoundStr(CDbl(NSaleValue / objRecordSet.Fields("mqty1").Value), 2)
                            x += 1
                        End If
                        If Not IsDBNull(objRecordSet.Fields("aunit").Value) Then
                            Param_Str1(x) = CStr(objRecordSet.Fields("aunit").Value)
                        End If
                        x += 1
                        Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                            Throw_Total_Footer(x) = CStr(0)
                        End If
                        Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("aqty1").Value), 2)
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        If ReportFilters(7) = "Y" Then
                            Param_Str1(x) = RoundStr(CDbl(NSaleValue / objRecordSet.Fields("aqty1").Value), 2)
                            x += 1
                        End If
                        If Not IsDBNull(objRecordSet.Fields("sunit").Value) Then
                            Param_Str1(x) = CStr(objRecordSet.Fields("sunit").Value)
                        End If
                        x += 1
                        Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                            Throw_Total_Footer(x) = CStr(0)
                        End If
                        Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("sqty1").Value), 2)
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        If ReportFilters(7) = "Y" Then
                            Param_Str1(x) = RoundStr(CDbl(NSaleValue / objRecordSet.Fields("sqty1").Value), 2)
                            x += 1
                            ' On a challan row, Amount is the whole absolute value, and it is also
                            ' added to the Amount footer.
                            Param_Str1(x) = RoundStr(CDbl(NSaleValue), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(NSaleValue), 2)
                            x += 1
                        End If
                    Else
                        ' Single-unit mode reads the generic unit and qty1 columns that the query
                        ' produced for Main, Alternate or Sub.
                        If Not IsDBNull(objRecordSet.Fields("unit").Value) Then
                            Param_Str1(x) = CStr(objRecordSet.Fields("unit").Value)
                        End If
                        x += 1
                        Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                            Throw_Total_Footer(x) = CStr(0)
                        End If
                        Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("qty1").Value), 2)
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        If ReportFilters(7) = "Y" Then
                            Param_Str1(x) = RoundStr(CDbl(NSaleValue / objRecordSet.Fields("qty1").Value), 2)
                            x += 1
                            Param_Str1(x) = RoundStr(CDbl(NSaleValue), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(NSaleValue), 2)
                            x += 1
                        End If
                    End If
                    ' The Tag packs vchcode, series and vchtype, separated by semicolons and
                    ' ending with one. For example, vchcode 501, series 3 and type 12 give
                    ' "501;3;12;".
                    lvi1 = New Windows.Forms.ListViewItem(Param_Str1)
                    lvi1.Tag = objRecordSet.Fields("vchcode").Value & ";" & objRecordSet.Fields("series").Value & ";" & objRecordSet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvi1)
                Else
                    ' Adjustment rows are priced from tlamt, the ordered value for the item and
                    ' party, rather than from the voucher's own amt. A null becomes 0 and a
                    ' negative value is made positive.
                    If IsDBNull(objRecordSet.Fields("tlamt").Value) Then
                        NSaleValue1 = 0
                    ElseIf objRecordSet.Fields("tlamt").Value < 0 Then
                        NSaleValue1 = objRecordSet.Fields("tlamt").Value * -1
                    Else
                        NSaleValue1 = objRecordSet.Fields("tlamt").Value
                    End If
                    Param_Str1(x) = objRecordSet.Fields("refno").Value
                    x += 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        Param_Str1(x) = AltDateString(objRecordSet.Fields("dated").Value)
                    Else
                        Param_Str1(x) = Format(objRecordSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    x += 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        Param_Str1(x) = AltDateString(objRecordSet.Fields("duedate").Value)
                    Else
                        Param_Str1(x) = Format(objRecordSet.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    x += 1
                    Param_Str1(x) = Trim(CStr(objRecordSet.Fields("vchno").Value))
                    x += 1
                    Param_Str1(x) = MasterNo_Temp.Vchtype2ShortName(CLng(objRecordSet.Fields("vchtype").Value))
                    x += 1
                    Param_Str1(x) = objRecordSet.Fields("pname").Value
                    x += 1
                    If ReportFilters(6) = "All" Then
                        'Qty
                        If Not IsDBNull(objRecordSet.Fields("munit").Value) Then
                            Param_Str1(x) = CStr(objRecordSet.Fields("munit").Value)
                        End If
                        x += 1
                        ' Ordered quantity stays blank on adjustment rows, so the Ord. Qty footer
                        ' sums challan rows only.
                        Param_Str1(x) = ""
                        x += 1

                        ' The Adj. cell and its footer get the absolute adjusted quantity,
                        ' whatever its sign.
                        If objRecordSet.Fields("mqty1").Value < 0 Then
                            Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("mqty1").Value * -1), 2)
                            x += 1
                        Else
                            Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("mqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("mqty1").Value), 2)
                            x += 1
                        End If

                        ' A null ordered total seeds the running figure with 0. Only the first
                        ' adjustment row uses NSaleQty1 for seeding; later rows read it but only
                        ' add to the running value.
                        If IsDBNull(objRecordSet.Fields("tlmqty1").Value) Then
                            NSaleQty1 = 0
                        Else
                            NSaleQty1 = objRecordSet.Fields("tlmqty1").Value
                        End If

                        ' The field is negated in place and read back on the next lines, turning
                        ' the query's negated sum back into the stored sign before it is added. If
                        ' the voucher's stored main quantities sum to -30, the query gives 30 and
                        ' the Adj. cell shows 30. The field then becomes -30, and a first
                        ' adjustment against an ordered total of 100 shows 70 pending.
                        objRecordSet.Fields("mqty1").Value = objRecordSet.Fields("mqty1").Value * -1
                        ' A second adjustment with stored -20 then gives 70 - 20 = 50, because
                        ' later rows add to the running value instead of re-seeding from tlmqty1.
                        If N1SaleQty = 0 Then
                            NSaleQty = NSaleQty1 + objRecordSet.Fields("mqty1").Value
                            N1SaleQty = 1
                        Else
                            NSaleQtyTmp = NSaleQty + objRecordSet.Fields("mqty1").Value
                            NSaleQty = NSaleQtyTmp
                        End If
                        ' Only the display is made positive, and NSaleQty keeps its sign for the
                        ' next row and for the amount, as the running figures of the other units do.
                        If NSaleQty < 0 Then
                            Param_Str1(x) = RoundStr(NSaleQty * -1, 2)
                            x += 1
                        Else
                            Param_Str1(x) = RoundStr(NSaleQty, 2)
                            x += 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' Price per main unit is tlamt divided by tlmqty1, and the cell stays
                            ' blank when tlmqty1 is null. With tlamt 1000 and tlmqty1 100, every
                            ' adjustment row shows 10.00.
                            If Not IsDBNull(objRecordSet.Fields("tlmqty1").Value) Then Param_Str1(x) = RoundStr(NSaleValue1 / objRecordSet.Fields("tlmqty1").Value, 2)
                            x += 1
                        End If
                        ' The alternate group repeats the main steps with aqty1, tlaqty1,
                        ' NSaleQtyAlt and its own seed flag, so each unit keeps an independent
                        ' running pending figure.
                        If Not IsDBNull(objRecordSet.Fields("aunit").Value) Then
                            Param_Str1(x) = CStr(objRecordSet.Fields("aunit").Value)
                        End If
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        If objRecordSet.Fields("aqty1").Value < 0 Then
                            Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("aqty1").Value * -1), 2)
                            x += 1
                        Else
                            Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("aqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("aqty1").Value), 2)
                            x += 1
                        End If

                        If IsDBNull(objRecordSet.Fields("tlaqty1").Value) Then
                            NSaleAltQty1 = 0
                        Else
                            NSaleAltQty1 = objRecordSet.Fields("tlaqty1").Value
                        End If
                        objRecordSet.Fields("aqty1").Value = objRecordSet.Fields("aqty1").Value * -1
                        If N1SaleAltQty = 0 Then
                            NSaleQtyAlt = NSaleAltQty1 + objRecordSet.Fields("aqty1").Value
                            N1SaleAltQty = 1
                        Else
                            NSaleAltQtyTmp = NSaleQtyAlt + objRecordSet.Fields("aqty1").Value
                            NSaleQtyAlt = NSaleAltQtyTmp
                        End If
                        If NSaleQtyAlt < 0 Then
                            Param_Str1(x) = RoundStr(NSaleQtyAlt * -1, 2)
                            x += 1
                        Else
                            Param_Str1(x) = RoundStr(NSaleQtyAlt, 2)
                            x += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(objRecordSet.Fields("tlaqty1").Value) Then Param_Str1(x) = RoundStr(NSaleValue1 / objRecordSet.Fields("tlaqty1").Value, 2)
                            x += 1
                        End If
                        ' The sub group follows the same steps with sqty1, tlsqty1, NSaleQtySub
                        ' and N1SaleSubQty.
                        If Not IsDBNull(objRecordSet.Fields("sunit").Value) Then
                            Param_Str1(x) = CStr(objRecordSet.Fields("sunit").Value)
                        End If
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        If objRecordSet.Fields("sqty1").Value < 0 Then
                            Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("sqty1").Value * -1), 2)
                            x += 1
                        Else
                            Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("sqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("sqty1").Value), 2)
                            x += 1
                        End If
                        If IsDBNull(objRecordSet.Fields("tlsqty1").Value) Then
                            NSaleSubQty1 = 0
                        Else
                            NSaleSubQty1 = objRecordSet.Fields("tlsqty1").Value
                        End If
                        objRecordSet.Fields("sqty1").Value = objRecordSet.Fields("sqty1").Value * -1
                        If N1SaleSubQty = 0 Then
                            NSaleQtySub = NSaleSubQty1 + objRecordSet.Fields("sqty1").Value
                            N1SaleSubQty = 1
                        Else
                            NSaleSubQtyTmp = NSaleQtySub + objRecordSet.Fields("sqty1").Value
                            NSaleQtySub = NSaleSubQtyTmp
                        End If
                        If NSaleQtySub < 0 Then
                            Param_Str1(x) = RoundStr(NSaleQtySub * -1, 2)
                            x += 1
                        Else
                            Param_Str1(x) = RoundStr(NSaleQtySub, 2)
                            x += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(objRecordSet.Fields("tlsqty1").Value) Then Param_Str1(x) = RoundStr(NSaleValue1 / objRecordSet.Fields("tlsqty1").Value, 2)
                            x += 1
                        End If
                        'Value
                        If ReportFilters(7) = "Y" Then
                            ' When tlmqty1 is null, the Amount cell keeps the blank set at the top
                            ' of the loop and the footer keeps its previous total. The alternate
                            ' and sub pending quantities play no part in the amount.
                            If Not IsDBNull(objRecordSet.Fields("tlmqty1").Value) Then Param_Str1(x) = RoundStr(NSaleValue1 / objRecordSet.Fields("tlmqty1").Value * NSaleQty, 2)
                            ' The amount just placed in this column is the main price times the
                            ' pending main quantity, and the footer adds the same product. For
                            ' example, 1000 / 100 × 70 gives 700.00.
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            If Not IsDBNull(objRecordSet.Fields("tlmqty1").Value) Then Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(NSaleValue1 / objRecordSet.Fields("tlmqty1").Value * NSaleQty), 2)
                            x += 1
                        End If
                    Else
                        'Qty
                        If Not IsDBNull(objRecordSet.Fields("unit").Value) Then
                            Param_Str1(x) = CStr(objRecordSet.Fields("unit").Value)
                        End If
                        x += 1
                        Param_Str1(x) = ""
                        x += 1
                        If objRecordSet.Fields("qty1").Value < 0 Then
                            Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("qty1").Value * -1), 2)
                            x += 1
                        Else
                            Param_Str1(x) = RoundStr(CDbl(objRecordSet.Fields("qty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(objRecordSet.Fields("qty1").Value), 2)
                            x += 1
                        End If
                        If IsDBNull(objRecordSet.Fields("tlqty1").Value) Then
                            NSalePendQty1 = 0
                        Else
                            NSalePendQty1 = objRecordSet.Fields("tlqty1").Value
                        End If
                        ' The field is negated in place as in All mode, so the voucher's
                        ' adjustment is added to the running pending figure with its stored sign.
                        objRecordSet.Fields("qty1").Value = objRecordSet.Fields("qty1").Value * -1
                        ' The first adjustment row seeds from tlqty1, and later rows add to the
                        ' running value. For example, 100 ordered, then stored adjustments of -30
                        ' and -20, give 70 and then 50 pending.
                        If N1SalePendQty = 0 Then
                            NSalePendQty = NSalePendQty1 + objRecordSet.Fields("qty1").Value
                            N1SalePendQty = 1
                        Else
                            NSalePendQtyTmp = NSalePendQty + objRecordSet.Fields("qty1").Value
                            NSalePendQty = NSalePendQtyTmp
                        End If
                        If NSalePendQty < 0 Then
                            ' Only the display is made positive. The running pending figure
                            ' keeps its sign for the next row.
                            Param_Str1(x) = RoundStr(NSalePendQty * -1, 2)
                            x += 1
                        Else
                            Param_Str1(x) = RoundStr(NSalePendQty, 2)
                            x += 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price is tlamt over tlqty1, and the amount is that price times the
                            ' signed running pending quantity. With tlamt 1000, tlqty1 100 and 50
                            ' pending, the cells show 10.00 and 500.00, and 500 is added to the
                            ' Amount footer.
                            If Not IsDBNull(objRecordSet.Fields("tlqty1").Value) Then Param_Str1(x) = RoundStr(NSaleValue1 / objRecordSet.Fields("tlqty1").Value, 2)
                            x += 1
                            'Value
                            If Not IsDBNull(objRecordSet.Fields("tlqty1").Value) Then Param_Str1(x) = RoundStr(NSaleValue1 / objRecordSet.Fields("tlqty1").Value * NSalePendQty, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then
                                Throw_Total_Footer(x) = CStr(0)
                            End If
                            If Not IsDBNull(objRecordSet.Fields("tlqty1").Value) Then Throw_Total_Footer(x) = RoundStr(CDbl(Throw_Total_Footer(x)) + CDbl(NSaleValue1 / objRecordSet.Fields("tlqty1").Value * NSalePendQty), 2)
                            x += 1
                        End If
                    End If
                    ' The adjustment row is added with the same Tag format as a challan row.
                    lvi1 = New Windows.Forms.ListViewItem(Param_Str1)
                    lvi1.Tag = objRecordSet.Fields("vchcode").Value & ";" & objRecordSet.Fields("series").Value & ";" & objRecordSet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvi1)


                End If
                ' MoveNext is reached on every pass that does not exit on the abort flag.
                objRecordSet.MoveNext()
            Loop
            ' Close runs after the loop ends normally or by abort, but only on the building path;
            ' the skip path never opens a recordset.
            objRecordSet.Close()
        End If

        ' These display settings and the flag resets below run on both the skip path and the build
        ' path.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' tmpentercnt and reportAbort end True whichever path ran, the same values the skip path
        ' already set at its start.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form process pending messages, such as repainting the filled list and
        ' the hidden progress bar, before control returns to the caller.
        Application.DoEvents()

    End Sub


End Class
