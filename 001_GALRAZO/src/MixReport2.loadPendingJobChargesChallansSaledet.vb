' Builds a pending job work for sales report into a ListView: it clears and lays out the columns,
' writes the period and item into header labels, builds one SQL union from the report filters,
' then walks the result to fill rows and column totals. The first half of the union gives order
' rows (method 1) with ordered quantity, price and amount. The second half gives adjustment rows
' (method 2) with adjusted quantity and a pending balance carried from row to row. The column
' order set up before the query must match the order in which each row's cells are filled. Shared
' flags in AppGlobals let the row loop be stopped and mark the end of a run.
Partial Public Class MixReport2
    ''' <summary>
    ''' Either stops a report already loaded or builds it anew, depending on RefreshReport and
    ''' ReportReload. ReportFilters is read by position: 0 party name, 1 reference number, 2 item
    ''' name for the header, 3 and 4 the from and to dates, 5 "Due" to filter on due date or
    ''' anything else for voucher date, 6 the unit mode ("All", "Main", "Alternate", "Sub"), 7 "Y"
    ''' to add price and amount, 8 refcode and 9 rectype. Throw_Total_Footer collects column totals
    ''' as text, indexed like the ListView columns.
    ''' </summary>
    Public Sub loadPendingJobChargesChallansSaledet(ByRef LableHading As System.Windows.Forms.Label, _
                                  ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                                  ByRef MastList As System.Windows.Forms.ListView, _
                                  ByRef ReportFilters As System.Collections.ArrayList, _
                                  ByRef Throw_Total_Footer() As String, _
                                  ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                  ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                                  ByRef SelectedMaster() As String, _
                                  ByRef RefreshReport As System.Windows.Forms.CheckBox, _
                                  ByRef ReportReload As Boolean)
        ' Counts rows read so far, starting at 1, to drive the progress bar.
        Dim rptCnt As Integer
        '-----------------
        Dim arrCodes As String
        Dim Where As String
        ' One buffer of 41 cell texts, reused for every row; slot n becomes column n of the
        ' ListView item, and slots past the last added column are carried but not shown.
        Dim columnsArray(40) As String
        Dim lvitem As ListViewItem
        ' Index of the next cell to fill; it steps once per column in the same order the columns
        ' are added below, so a new column needs a matching step in every fill path.
        Dim currentcolumn As Integer
        ' With refresh ticked and a report already loaded, no query runs: the abort flag is raised
        ' so the row loop, which checks it on each pass, stops, and the progress bar is hidden.
        ' Otherwise ReportReload is set so the next call with refresh ticked takes this branch.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages so the hidden bar is repainted before the
            ' common steps at the end.
            System.Windows.Forms.Application.DoEvents()
        Else
            ReportReload = True
            arrCodes = "11,4,39"
            LableHading.Text = "Pending Job Work for Sales Detailed"
            ' Items and columns are both cleared so nothing from the previously shown report stays
            ' in the list before the new layout is built.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            setReportHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            'Listview Columns
            setReportHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The first six columns are the same in every mode and take cells 0 to 5 of each row.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)

            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "All" mode each of the main, alternate and sub units gets its own unit, ordered,
            ' adjusted and pending columns, with a price after each when item 7 is "Y" and one
            ' amount at the end; with prices on that is 6 + 5 + 5 + 6 = 22 columns, without it 18.
            ' Any other mode shows one unit group, 12 columns with prices and 10 without.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' The price after each unit's pending column appears only when item 7 is "Y"; the
                ' loop writes a price cell at the same place under the same test.
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Single-unit modes use one generic group of columns whatever unit was picked.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The period header follows the company's date setting: Date2String for the
            ' EngFinDateType style, otherwise a fixed day-month-year format.
            If AppGlobals.Comp_CompanyDateType = EngFinDateType Then
                Lbl_Header2.Text = "From : " & Date2String(ReportFilters.Item(3)) & " To : " & Date2String(ReportFilters.Item(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If

            ' The item name is shown in the header only; the query below does not filter on it.
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            ' Where holds only the date condition on the ip alias; it is pasted into the
            ' method-filtered summing subqueries below so their sums cover the same date field and
            ' range as the outer rows.
            If ReportFilters.Item(5) = "Due" Then
                Where = " and ip.duedate>=" & GetSQLDate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedate<=" & GetSQLDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Where = " and ip.dated>=" & GetSQLDate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            Dim rsEntry As ADODB.Recordset
            Dim i, m As Long
            m = -1
            Dim qry As String
            ' Refcode and rectype are converted to Long once and pasted into the SQL as numbers; a
            ' filter value that is not numeric makes CLng throw before any query runs.
            Dim refCode As Long = CLng(ReportFilters.Item(8))
            Dim recType As Long = CLng(ReportFilters.Item(9))
            ' Both halves of the union start with the same columns: the grouping keys, then the
            ' voucher's series from tran1 and the item and party names from master1 looked up by
            ' code.
            qry = "select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype," & _
                  "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                  "(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            qry = qry & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' First half: rows with method=1. The quantity sums this voucher's method=1
                ' rows of the same item for this refcode and rectype in the date range. The
                ' zero tl and p columns are there only so both
                ' halves of the union all return the same columns in the same order. Add or
                ' remove a column in both halves together.
                qry = qry & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name comes from the item's master row, which must have mastertype 6:
                ' its v1 field gives the code of the main unit, v4 of the alternate unit and v8 of
                ' the sub unit, whose names are then read.
                qry = qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                qry = qry & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                qry = qry & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' In a single-unit mode the chosen quantity is returned under the common names
                ' qty1, tlqty1 and pqty1 and the unit as unit, so the row loop reads the same
                ' fields whatever unit was picked.
                qry = qry & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as qty1,0 as tlqty1,0 as pqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                qry = qry & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as qty1,0 as tlqty1,0 as pqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                qry = qry & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as qty1,0 as tlqty1,0 as pqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums MarkupPrice over the same rows as the quantity sums; tlamt is 0 in this
            ' half and is filled only in the second.
            qry = qry & " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as amt,0 as tlamt"
            '---------------------
            If ReportFilters.Item(5) = "Due" Then
                qry = qry & "  from vchitemref where  method=1 and rectype = " & recType & "  and duedate>=" & GetSQLDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                qry = qry & "  from vchitemref where  method=1 and rectype = " & recType & "  and dated>=" & GetSQLDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            ' The party name in filter 0 is turned into its code through Master1Helper, so the
            ' report covers one party.
            qry = qry & " and partycode = " & Master1Helper.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            ' Single quotes in the reference number are doubled so the value stays one SQL string
            ' literal.
            qry = qry & " and refno = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and refcode = " & refCode & "  and rectype = " & recType & ""

            ' Only this half is limited to vouchers whose tran1 row has matissrectype 2; the
            ' adjustment half below has no such condition.
            qry = qry & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(2))"
            ' Grouping on the voucher and item keys turns several order lines of one voucher and
            ' item into a single row, whose quantities come from the summing subqueries rather
            ' than from the grouped rows.
            qry = qry & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype"
            ' union all keeps the rows of both halves; the method column, 1 or 2, tells them apart
            ' in the loop.
            qry = qry & " union all "
            qry = qry & " select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype," & _
                       "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series," & _
                       "(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            qry = qry & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' Adjustment quantity for this voucher: the sum over its method 2 rows,
                ' sign-flipped by *-1. Unlike the first half, this sum is not tied to the item
                ' code.
                qry = qry & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2 " & Where & ") as mqty1,"
                ' tlmqty1 is the ordered total for the whole refcode and rectype in the period,
                ' not limited to this voucher; the loop uses it as the opening balance and as the
                ' divisor for the unit price.
                qry = qry & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as tlmqty1,"
                qry = qry & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as pmqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                '==================================
                qry = qry & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2 " & Where & ") as aqty1,"
                qry = qry & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as tlaqty1,"
                qry = qry & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as paqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                '==================================
                qry = qry & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2 " & Where & ") as sqty1,"
                qry = qry & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as tlsqty1,"
                qry = qry & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as psqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                '===================================
            ElseIf ReportFilters.Item(6) = "Main" Then
                qry = qry & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2 " & Where & ") as qty1,"
                qry = qry & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as tlqty1,"
                qry = qry & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as pqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                qry = qry & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2 " & Where & ") as qty1,"
                qry = qry & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as tlqty1,"
                qry = qry & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as pqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                qry = qry & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2 " & Where & ") as qty1,"
                qry = qry & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as tlqty1,"
                qry = qry & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & ") as pqty1,"
                qry = qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the sign-flipped adjustment amount for this voucher and tlamt the order
            ' amount for the whole refcode; the loop prices adjustment rows from tlamt.
            qry = qry & " (select sum(MarkupPrice)*-1 from vchitemref as ip where ip.rectype = " & recType & " and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=2 " & Where & ") as amt,"
            qry = qry & " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = " & recType & " and ip.vchtype<>0     and ip.refcode=" & refCode & "  and ip.method=1 " & Where & ") as tlamt"
            ' The outer rows of this half are the method 2 rows, with the same party, reference,
            ' rectype and date filters as the first half.
            If ReportFilters.Item(5) = "Due" Then
                qry = qry & "  from vchitemref where method=2 and rectype = " & recType & "  and duedate>=" & GetSQLDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                qry = qry & "  from vchitemref where method=2 and rectype = " & recType & " and dated>=" & GetSQLDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            qry = qry & " and partycode = " & Master1Helper.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            qry = qry & " and refno = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and refcode = " & refCode & "  and rectype = " & recType & ""

            ' Ordering by date, then reference, then method puts each date's order rows before its
            ' adjustment rows, and this is the order in which the running pending balance is built
            ' in the loop.
            qry = qry & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            ' State for the running pending balance in single-unit mode: NTotal is a first-row
            ' flag, NPrice the balance and NAmount a temporary sum. The Price and Amount parts of
            ' these names do not hold prices or amounts.
            Dim NTotal, NPrice, NAmount, LNTotal, LNPrice, LNAmount, SNTotal, SNPrice, SNAmount As Double
            NTotal = 0
            NPrice = 0
            NAmount = 0
            LNTotal = 0
            LNPrice = 0
            LNAmount = 0
            SNTotal = 0
            SNPrice = 0
            SNAmount = 0

            ' The same three roles for "All" mode, one set per unit: N for main, LN for alternate,
            ' SN for sub. None of these is reset inside the loop, so each balance runs on across
            ' every adjustment row of the result.
            Dim SNTotalForLooping, SNPriceForLooping, SNAmountForLooping, LNTotalForLooping, LNPriceForLooping, LNAmountForLooping, NTotalForLooping, NPriceForLooping, NAmountForLooping As Double
            NTotalForLooping = 0
            NPriceForLooping = 0
            NAmountForLooping = 0
            LNTotalForLooping = 0
            LNPriceForLooping = 0
            LNAmountForLooping = 0
            SNTotalForLooping = 0
            SNPriceForLooping = 0
            SNAmountForLooping = 0

            '------


            Dim Amt1 As Double
            Dim Amt2 As Double

            ' Ordered totals read from the tl columns of the current adjustment row; a null total
            ' counts as 0.
            Dim MainQtyPrevious, AltunitRatePrevious, SubQtyPrevious As Double

            rsEntry = New ADODB.Recordset
            ' Both halves come back in one recordset, read forward row by row below.
            rsEntry = QueryExecutor.RunSqlQueryReturn(qry, 1)

            rptCnt = 1
            ' Each pass fills the cell buffer for one record and adds one ListView item; totals
            ' are added to Throw_Total_Footer as the cells are written.
            While rsEntry.EOF = False
                ' reportAbort is checked before each row; when it is set, the loop ends and the
                ' rows added so far stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' Percent done is rows read over RecordCount; for example the 5th of 20 rows gives
                ' CInt(5 / 20 * 100) = 25.
                PrgressBar.Value = CInt(rptCnt / rsEntry.RecordCount * 100)
                rptCnt = rptCnt + 1


                ' The buffer is reused, so every cell is blanked first; any cell a row does not
                ' write, such as a null unit, then shows empty rather than a value left from the
                ' previous row.
                columnsArray(0) = ""
                columnsArray(1) = ""
                columnsArray(2) = ""
                columnsArray(3) = ""
                columnsArray(4) = ""
                columnsArray(5) = ""
                columnsArray(6) = ""
                columnsArray(7) = ""
                columnsArray(8) = ""
                columnsArray(9) = ""
                columnsArray(10) = ""
                columnsArray(11) = ""
                columnsArray(12) = ""
                columnsArray(13) = ""
                columnsArray(14) = ""
                columnsArray(15) = ""
                columnsArray(16) = ""
                columnsArray(17) = ""
                columnsArray(18) = ""
                columnsArray(19) = ""
                columnsArray(20) = ""
                columnsArray(21) = ""
                columnsArray(22) = ""
                columnsArray(23) = ""
                columnsArray(24) = ""
                columnsArray(25) = ""
                columnsArray(26) = ""
                columnsArray(27) = ""
                columnsArray(28) = ""
                columnsArray(29) = ""
                columnsArray(30) = ""
                columnsArray(31) = ""
                columnsArray(32) = ""
                columnsArray(33) = ""
                columnsArray(34) = ""
                columnsArray(35) = ""
                columnsArray(36) = ""
                columnsArray(37) = ""
                ' Filling restarts at cell 0 for each row.
                currentcolumn = 0



                ' Method 1 marks a row from the order half of the union and method 2 a row from
                ' the adjustment half.
                If rsEntry!method = 1 Then
                    ' Amt1 is the order amount as a positive number, with null taken as 0; for
                    ' example amt -500 gives 500.
                    If IsDBNull(rsEntry!amt.Value) Then
                        Amt1 = 0
                    Else
                        If rsEntry!amt < 0 Then
                            Amt1 = rsEntry!amt * -1
                        Else
                            Amt1 = rsEntry!amt
                        End If
                    End If
                    ' Cells 0 to 5 match the six fixed columns: reference, date, due date, voucher
                    ' number, type and party.
                    columnsArray(currentcolumn) = rsEntry!refno
                    currentcolumn = currentcolumn + 1
                    ' Dates are written by the same rule as the period header.
                    If AppGlobals.Comp_CompanyDateType = EngFinDateType Then
                        columnsArray(currentcolumn) = Date2String(rsEntry!dated)
                    Else
                        columnsArray(currentcolumn) = (Format(rsEntry!dated, "dd-MM-yyyy"))
                    End If
                    currentcolumn = currentcolumn + 1
                    If AppGlobals.Comp_CompanyDateType = EngFinDateType Then
                        columnsArray(currentcolumn) = Date2String(rsEntry!duedate)
                    Else
                        columnsArray(currentcolumn) = (Format(rsEntry!duedate, "dd-MM-yyyy"))
                    End If
                    currentcolumn = currentcolumn + 1
                    columnsArray(currentcolumn) = Trim(rsEntry!vchno)
                    currentcolumn = currentcolumn + 1
                    ' The voucher type code is shown as the short name that Master1Helper gives
                    ' for it.
                    columnsArray(currentcolumn) = Master1Helper.Vchtype2ShortName(rsEntry!vchtype)
                    currentcolumn = currentcolumn + 1
                    columnsArray(currentcolumn) = rsEntry!pname
                    currentcolumn = currentcolumn + 1

                    ' In "All" mode an order row fills, for each unit, the unit, the ordered
                    ' quantity and two blank cells for adjusted and pending, so the values line up
                    ' under the right headers.
                    If ReportFilters.Item(6) = "All" Then
                        ' A null unit name leaves the cell blank from the reset above.
                        If Not IsDBNull(rsEntry!munit.Value) Then columnsArray(currentcolumn) = rsEntry!munit
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ConvToString(rsEntry!mqty1, 2)
                        ' An empty footer slot is seeded with 0 before the first addition so the
                        ' sum does not start from blank text.
                        If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                            Throw_Total_Footer(currentcolumn) = 0
                        End If
                        ' The stored total is text; VB converts it back to a number for the
                        ' addition, and ConvToString writes it again with 2 decimals, so "12.50"
                        ' plus 7.5 gives "20.00".
                        Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!mqty1), 2)
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The price is the order amount over this unit's ordered quantity, so
                            ' Amt1 500 over 50 gives 10.00; each unit divides the same Amt1 by its
                            ' own quantity.
                            columnsArray(currentcolumn) = ConvToString((Amt1 / rsEntry!mqty1), 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        If Not IsDBNull(rsEntry!aunit.Value) Then columnsArray(currentcolumn) = rsEntry!aunit
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ConvToString(rsEntry!aqty1, 2)
                        If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                            Throw_Total_Footer(currentcolumn) = 0
                        End If
                        Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!aqty1), 2)
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        If ReportFilters.Item(7) = "Y" Then
                            columnsArray(currentcolumn) = ConvToString((Amt1 / rsEntry!aqty1), 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        If Not IsDBNull(rsEntry!sunit.Value) Then columnsArray(currentcolumn) = rsEntry!sunit
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ConvToString(rsEntry!sqty1, 2)
                        If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                            Throw_Total_Footer(currentcolumn) = 0
                        End If
                        Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!sqty1), 2)
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        ' After the sub unit's price comes the single amount cell of the row,
                        ' which is also added to its footer total.
                        If ReportFilters.Item(7) = "Y" Then
                            columnsArray(currentcolumn) = ConvToString((Amt1 / rsEntry!sqty1), 2)
                            currentcolumn = currentcolumn + 1
                            columnsArray(currentcolumn) = ConvToString((Amt1), 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + (Amt1), 2)
                            currentcolumn = currentcolumn + 1
                        End If
                    Else
                        ' Single-unit mode reads the common qty1 and unit fields and fills one
                        ' group: unit, ordered quantity, two blanks, then price and amount when
                        ' item 7 is "Y".
                        If Not IsDBNull(rsEntry!unit.Value) Then columnsArray(currentcolumn) = rsEntry!unit
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ConvToString(rsEntry!qty1, 2)
                        If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                            Throw_Total_Footer(currentcolumn) = 0
                        End If
                        Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!qty1), 2)
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        If ReportFilters.Item(7) = "Y" Then
                            columnsArray(currentcolumn) = ConvToString((Amt1 / rsEntry!qty1), 2)
                            currentcolumn = currentcolumn + 1
                            columnsArray(currentcolumn) = ConvToString((Amt1), 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + (Amt1), 2)
                            currentcolumn = currentcolumn + 1
                        End If
                    End If
                    ' The first string becomes the item text and the rest become its subitems, one
                    ' per column.
                    lvitem = New ListViewItem(columnsArray)
                    ' Tag holds the voucher code, series and voucher type, each followed by a
                    ' semicolon, so the selected row can be traced back to its voucher.
                    lvitem.Tag = rsEntry!vchcode & ";" & rsEntry!series & ";" & rsEntry!vchtype & ";"
                    MastList.Items.Add(lvitem)
                Else
                    ' Amt2 is the order amount of the whole refcode, made positive, with null
                    ' taken as 0; adjustment rows take their price from it, not from their own
                    ' amt.
                    If IsDBNull(rsEntry!tlamt.Value) Then
                        Amt2 = 0
                    Else
                        If rsEntry!tlamt < 0 Then
                            Amt2 = rsEntry!tlamt * -1
                        Else
                            Amt2 = rsEntry!tlamt
                        End If
                    End If

                    columnsArray(currentcolumn) = rsEntry!refno
                    currentcolumn = currentcolumn + 1
                    If AppGlobals.Comp_CompanyDateType = EngFinDateType Then
                        columnsArray(currentcolumn) = Date2String(rsEntry!dated)
                    Else
                        columnsArray(currentcolumn) = (Format(rsEntry!dated, "dd-MM-yyyy"))
                    End If
                    currentcolumn = currentcolumn + 1
                    If AppGlobals.Comp_CompanyDateType = EngFinDateType Then
                        columnsArray(currentcolumn) = Date2String(rsEntry!duedate)
                    Else
                        columnsArray(currentcolumn) = Format(rsEntry!duedate, "dd-MM-yyyy")
                    End If
                    currentcolumn = currentcolumn + 1
                    columnsArray(currentcolumn) = Trim(rsEntry!vchno)
                    currentcolumn = currentcolumn + 1
                    columnsArray(currentcolumn) = Master1Helper.Vchtype2ShortName(rsEntry!vchtype)
                    currentcolumn = currentcolumn + 1
                    columnsArray(currentcolumn) = rsEntry!pname
                    currentcolumn = currentcolumn + 1

                    ' For adjustment rows the ordered cell is left blank, and the adjusted
                    ' quantity is shown without its sign and added to that column's footer total.
                    If ReportFilters.Item(6) = "All" Then
                        '------
                        If Not IsDBNull(rsEntry!munit.Value) Then columnsArray(currentcolumn) = rsEntry!munit
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        If rsEntry!mqty1 < 0 Then

                            columnsArray(currentcolumn) = ConvToString((rsEntry!mqty1 * -1), 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!mqty1 * -1), 2)
                            currentcolumn = currentcolumn + 1

                        Else
                            columnsArray(currentcolumn) = ConvToString(rsEntry!mqty1, 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!mqty1), 2)
                            currentcolumn = currentcolumn + 1
                        End If

                        ' The ordered total for the refcode becomes the starting balance for the
                        ' first adjustment row.
                        If IsDBNull(rsEntry!tlmqty1.Value) Then
                            MainQtyPrevious = 0
                        Else
                            MainQtyPrevious = rsEntry!tlmqty1
                        End If
                        ' The field is sign-flipped in the open recordset, and the flipped value
                        ' is what the balance adds. With tlmqty1 100 and mqty1 30 from the query,
                        ' the value becomes -30 and the balance 100 + (-30) = 70; a next row with
                        ' mqty1 20 brings it to 50.
                        rsEntry!mqty1 = rsEntry!mqty1 * -1
                        ' Only the first adjustment row starts from the ordered total; every later
                        ' row adds to the balance left by the row before, whatever its reference
                        ' or voucher.
                        If NTotalForLooping = 0 Then
                            NPriceForLooping = MainQtyPrevious + rsEntry!mqty1
                            NTotalForLooping = 1
                        Else
                            NAmountForLooping = NPriceForLooping + rsEntry!mqty1
                            NPriceForLooping = NAmountForLooping
                        End If
                        ' The pending cell shows the balance without its sign.
                        If NPriceForLooping < 0 Then
                            columnsArray(currentcolumn) = ConvToString(((NPriceForLooping) * (-1)), 2)
                        Else
                            columnsArray(currentcolumn) = ConvToString(((NPriceForLooping)), 2)
                        End If
                        currentcolumn = currentcolumn + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The price is the refcode's order amount over its ordered main
                            ' quantity; the cell stays blank when that total is null.
                            If Not IsDBNull(rsEntry!tlmqty1.Value) Then columnsArray(currentcolumn) = ConvToString((Amt2 / rsEntry!tlmqty1), 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        '-----------
                        If Not IsDBNull(rsEntry!aunit.Value) Then columnsArray(currentcolumn) = rsEntry!aunit
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1

                        ' The alternate adjusted quantity is shown without its sign and added to
                        ' the footer total of its column.
                        If rsEntry!aqty1 < 0 Then
                            columnsArray(currentcolumn) = ConvToString((rsEntry!aqty1 * -1), 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!aqty1 * -1), 2)
                            currentcolumn = currentcolumn + 1
                        Else
                            columnsArray(currentcolumn) = ConvToString(rsEntry!aqty1, 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!aqty1), 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        If IsDBNull(rsEntry!tlaqty1.Value) Then
                            AltunitRatePrevious = 0
                        Else
                            AltunitRatePrevious = rsEntry!tlaqty1
                        End If
                        rsEntry!aqty1 = rsEntry!aqty1 * -1
                        If LNTotalForLooping = 0 Then
                            LNPriceForLooping = AltunitRatePrevious + rsEntry!aqty1
                            LNTotalForLooping = 1
                        Else
                            LNAmountForLooping = LNPriceForLooping + rsEntry!aqty1
                            LNPriceForLooping = LNAmountForLooping
                        End If
                        ' As in the main-unit block, only the shown figure is made positive, and
                        ' the running value keeps its sign for the next row.
                        If LNPriceForLooping < 0 Then
                            columnsArray(currentcolumn) = ConvToString((LNPriceForLooping * -1), 2)
                            currentcolumn = currentcolumn + 1
                        Else
                            columnsArray(currentcolumn) = ConvToString((LNPriceForLooping), 2)
                            currentcolumn = currentcolumn + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rsEntry!tlaqty1.Value) Then columnsArray(currentcolumn) = ConvToString(Amt2 / rsEntry!tlaqty1, 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        '-----------------
                        If Not IsDBNull(rsEntry!sunit.Value) Then columnsArray(currentcolumn) = rsEntry!sunit
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        If rsEntry!sqty1 < 0 Then
                            columnsArray(currentcolumn) = ConvToString(rsEntry!sqty1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!sqty1 * -1), 2)
                            currentcolumn = currentcolumn + 1
                        Else
                            columnsArray(currentcolumn) = ConvToString(rsEntry!sqty1, 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!sqty1), 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        ' A null sub total counts as 0 for the opening balance.
                        If IsDBNull(rsEntry!tlsqty1.Value) Then
                            SubQtyPrevious = 0
                        Else
                            SubQtyPrevious = rsEntry!tlsqty1
                        End If
                        rsEntry!sqty1 = rsEntry!sqty1 * -1
                        If SNTotalForLooping = 0 Then
                            SNPriceForLooping = SubQtyPrevious + rsEntry!sqty1
                            SNTotalForLooping = 1
                        Else
                            SNAmountForLooping = SNPriceForLooping + rsEntry!sqty1
                            SNPriceForLooping = SNAmountForLooping
                        End If
                        If SNPriceForLooping < 0 Then
                            columnsArray(currentcolumn) = ConvToString(SNPriceForLooping * -1, 2)
                            currentcolumn = currentcolumn + 1
                        Else
                            columnsArray(currentcolumn) = ConvToString(SNPriceForLooping, 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rsEntry!tlsqty1.Value) Then columnsArray(currentcolumn) = ConvToString(Amt2 / rsEntry!tlsqty1, 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        ' The row amount is the main-unit price times the main pending balance
                        ' with its sign, so Amt2 1000 over tlmqty1 100 times 70 gives 700.00; it
                        ' is added to the footer only when tlmqty1 is not null.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rsEntry!tlmqty1.Value) Then columnsArray(currentcolumn) = ConvToString(((Amt2 / rsEntry!tlmqty1) * NPriceForLooping), 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            If Not IsDBNull(rsEntry!tlmqty1.Value) Then Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl((Amt2 / rsEntry!tlmqty1) * NPriceForLooping), 2)
                            currentcolumn = currentcolumn + 1
                        End If

                    Else
                        ' Single-unit mode follows the same steps with qty1, tlqty1 and the NPrice
                        ' balance.
                        If Not IsDBNull(rsEntry!unit.Value) Then columnsArray(currentcolumn) = rsEntry!unit
                        currentcolumn = currentcolumn + 1
                        columnsArray(currentcolumn) = ""
                        currentcolumn = currentcolumn + 1
                        If rsEntry!qty1 < 0 Then
                            columnsArray(currentcolumn) = ConvToString((rsEntry!qty1 * -1), 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!qty1 * -1), 2)
                            currentcolumn = currentcolumn + 1
                        Else
                            columnsArray(currentcolumn) = ConvToString(rsEntry!qty1, 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl(rsEntry!qty1), 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        If IsDBNull(rsEntry!tlqty1.Value) Then
                            MainQtyPrevious = 0
                        Else
                            MainQtyPrevious = rsEntry!tlqty1
                        End If
                        ' As in "All" mode, the field is sign-flipped in the recordset before it
                        ' is added to the balance.
                        rsEntry!qty1 = rsEntry!qty1 * -1
                        If NTotal = 0 Then
                            NPrice = MainQtyPrevious + rsEntry!qty1
                            NTotal = 1
                        Else
                            NAmount = NPrice + rsEntry!qty1
                            NPrice = NAmount
                        End If
                        ' Only the shown figure is made positive. NPrice keeps its sign for the
                        ' next row and the amount.
                        If NPrice < 0 Then
                            columnsArray(currentcolumn) = ConvToString(NPrice * -1, 2)
                            currentcolumn = currentcolumn + 1
                        Else
                            columnsArray(currentcolumn) = ConvToString(NPrice, 2)
                            currentcolumn = currentcolumn + 1
                        End If
                        ' The price is Amt2 over tlqty1, and the amount is that price times the
                        ' signed balance NPrice; both stay blank when tlqty1 is null.
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(rsEntry!tlqty1.Value) Then columnsArray(currentcolumn) = ConvToString((Amt2 / rsEntry!tlqty1), 2)
                            currentcolumn = currentcolumn + 1
                            If Not IsDBNull(rsEntry!tlqty1.Value) Then columnsArray(currentcolumn) = ConvToString((Amt2 / rsEntry!tlqty1) * NPrice, 2)
                            If Len(Trim(Throw_Total_Footer(currentcolumn))) = 0 Then
                                Throw_Total_Footer(currentcolumn) = 0
                            End If
                            If Not IsDBNull(rsEntry!tlqty1.Value) Then Throw_Total_Footer(currentcolumn) = ConvToString(Throw_Total_Footer(currentcolumn) + CDbl((Amt2 / rsEntry!tlqty1) * NPrice), 2)

                            currentcolumn = currentcolumn + 1
                        End If
                    End If
                    lvitem = New ListViewItem(columnsArray)
                    lvitem.Tag = rsEntry!vchcode & ";" & rsEntry!series & ";" & rsEntry!vchtype & ";"
                    MastList.Items.Add(lvitem)
                End If
                ' Moves to the next record; without this step the loop would keep reading the same
                ' row.
                rsEntry.MoveNext()
            End While
            ' Closes the recordset once every row, or every row up to an abort, has been read.
            rsEntry.Close()
        End If

        ' These steps run after both branches, so the list is in details view with grid lines and
        ' whole-row selection even when the report was only stopped.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags are left True after every call, so a later build exits its loop at once
        ' unless reportAbort is cleared before then.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Gives the form a chance to repaint the hidden bar and the finished list before control
        ' returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
