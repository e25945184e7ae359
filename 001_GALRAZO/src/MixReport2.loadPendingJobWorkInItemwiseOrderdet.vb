' Builds a pending-quantity listing in a ListView from filter values. It lays out columns for one
' unit or for main, alternate and sub units, assembles a two-part UNION ALL query over
' vchjobdetails or vchitemref, runs it through QueryExecutor and turns each result row into a list
' row. Order rows show the ordered quantity; adjustment rows show the adjusted quantity and a
' pending balance carried from row to row in local doubles, seeded from the all-voucher method 1
' total. Cells and the caller's Throw_Total_Footer totals are placed by column position, so the
' order in which columns are added and the order in which cells are written must match. The ByRef
' ReportReload flag lets a later call with the refresh box ticked keep the list, and
' AppGlobals.reportAbort must be False when a build starts and is left True on return.
Partial Public Class MixReport2

    ''' <summary>
    ''' Fills MastList with the order and adjustment voucher rows matching the filters, or keeps the
    ''' current rows when the refresh box is ticked after an earlier build. ReportFilters is read by
    ''' position: 0 is the name matched to mastercode2 or partycode, 1 the reference text, 2 the
    ''' item name, 3 and 4 the date range, 5 the date basis, 6 the unit mode, 7 the price switch, 8
    ''' the reference code and 10 the source-table choice. ReportReload and the Throw_Total_Footer
    ''' array are changed in place for the caller.
    ''' </summary>
    Public Sub loadPendingJobWorkInItemwiseOrderdet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim VoucherType As String
        ' This branch runs only when the refresh box is ticked and an earlier build has already
        ' set ReportReload. It runs no query, so MastList keeps the rows it already shows, and the
        ' code after the If still applies the view settings and leaves both global flags True.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the ByRef flag here is what sends a later call with the refresh box ticked
            ' into the branch above instead of rebuilding.
            ReportReload = True
            ' This text is spliced unquoted into every vchtype in(...) clause below, so it must
            ' stay a comma-separated list of numbers.
            VoucherType = "11,4,12"
            LableHading.Text = "Pending Job Work In Item wise Order details"
            ' Both rows and columns are cleared because the column set depends on the unit mode
            ' and the price switch, which can differ from one call to the next.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer array are passed before the headers
            ' below are written, so Lbl_Header2 and Lbl_Header4 end up with the texts set in this
            ' method.
            Call Display_Reportname_onheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call Display_Reportname_onheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The six fixed columns take positions 0 to 5, and the row loop writes a(0) to a(5) in
            ' this order. Every column added after them must match the ColCount steps in the loop,
            ' because cells and footer totals are placed by position, not by header text.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' With 'All' each of the main, alternate and sub units gets its own four columns; any
            ' other mode shows one unit set. Example: 'All' with the price switch 'Y' gives 6 + 5
            ' + 5 + 6 = 22 columns, 'All' without it 18, a single unit with it 12 and without it
            ' 10.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' The Price column exists only when filter 7 is 'Y'. It moves every later column
                ' one place right, and the loop makes the same extra step under the same test.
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
                ' Only the sub block carries an Amount column, so in 'All' mode there is one
                ' Amount column, at the far right.
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' The single-unit layout holds the unit picked by filter 6. The query returns that
                ' unit's quantity under shared field names, so these headers serve Main, Alternate
                ' and Sub alike.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

            End If
            ' The company date setting picks the format: ToAltDateString, or
            ' day-month-four-digit-year separated by dashes. The row loop makes the same choice
            ' for each voucher date and due date.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header2.Text = "From : " & ToAltDateString(CDate(ReportFilters.Item(3))) & " To : " & ToAltDateString(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & Format$(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format$(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' Filter 2 is shown as given. The query uses the code MasterName2Code returns for it.
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)


            ' a(40) holds 41 cells, more than the widest layout of 22 columns. Each row's cells
            ' are written into it, and the whole array is handed to a new ListViewItem.
            Dim a(40) As String
            Dim Index As Long = -1, Query As String
            Dim LItm As ListViewItem
            ' D4 holds an order row's amount and D5 the all-voucher method 1 amount on adjustment
            ' rows. For the single unit, main, alternate and sub units in turn, D0/D7/D12/D15 are
            ' the seeded flags, D1/D6/D11/D10 the running balances, D3/D8/D13/D16 temporary sums
            ' and D2/D9/D14/D17 the all-voucher method 1 quantity.
            Dim ColCount As Integer, CMonth As Long, Rsmf As ADODB.Recordset, D0 As Double, D1 As Double, D2 As Double, D3 As Double, D4 As Double, D5 As Double, D6 As Double, D7 As Double, D8 As Double, D9 As Double, D10 As Double, D11 As Double, D12 As Double, D13 As Double, D14 As Double, D15 As Double, D16 As Double, D17 As Double
            Dim DateFilterString As String
            ' CLng turns the reference code into a whole number before it is pasted into the SQL.
            ' A non-numeric filter value therefore throws here, before any query is built, and a
            ' value such as 12.0 becomes 12.
            Dim RefCode As String = CStr(CLng(ReportFilters.Item(8)))
            ' DateFilterString is the date test placed inside every correlated subquery, which
            ' uses the alias ip. It takes the same basis, due date or voucher date, as the outer
            ' WHERE clauses below, so each subquery sums over the same window as the rows it
            ' annotates.
            If ReportFilters.Item(5) = "Due" Then
                DateFilterString = " and ip.duedated>="

                DateFilterString += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and ip.duedated<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""


            Else
                DateFilterString = " and ip.dated>="


                DateFilterString += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and ip.dated<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""


            End If
            ' 'Raw Material' reads vchjobdetails, with quantities in v3, v8 and v13 and the amount
            ' in v15. Any other value reads vchitemref, with mainqty, altqty, subqty and amount.
            ' The fields the row loop reads have the same names in both queries, so the loop needs
            ' no branch on the source.
            If ReportFilters.Item(10) = "Raw Material" Then

                ' This is the first half of a UNION ALL: one row per method 1 voucher group, with
                ' the series taken from tran1 and the names of the item and of mastercode2 looked
                ' up in master1.
                Query = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                Query = Query + "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"

                If ReportFilters.Item(6) = "All" Then
                    ' In the order half the quantity and amount subqueries are tied to the row's
                    ' voucher. Every order row therefore carries its own voucher's quantity for
                    ' this item and reference code in the date range.
                    Query = Query & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    ' The unit name is the master1 name whose code sits in the item's own master1
                    ' row, which must have mastertype 6. Field v1 serves the main unit, v4 the
                    ' alternate and v8 the sub unit, as the following blocks show.
                    Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                    Query = Query & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                    Query = Query & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters.Item(6) = "Main" Then
                    ' The single-unit modes return the chosen unit under the shared names qty1,
                    ' tlqty1, pqty1 and unit, so the loop reads the same fields whichever unit was
                    ' picked. Main uses v3 with v1, Alternate v8 with v4, and Sub v13 with v8.
                    Query = Query & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Query = Query & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Query = Query & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                End If
                ' The amount is summed from v15 over this voucher's method 1 rows. tlamt is a
                ' constant 0 in this half because only adjustment rows use the all-voucher total.
                Query = Query & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchcode=vchjobdetails.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as amt,0 as tlamt"
                ' The outer filter repeats the date test without the ip alias, because the outer
                ' vchjobdetails is not aliased and cannot use DateFilterString directly.
                If ReportFilters.Item(5) = "Due" Then
                    Query = Query & "  from vchjobdetails where  method=1 and rectype in(" + CStr(802) + ") and vchtype in(" + VoucherType + ")  and duedated>="

                    Query += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and duedated<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""


                Else
                    Query = Query & "  from vchjobdetails where  method=1 and rectype in(" + CStr(802) + ") and vchtype in(" + VoucherType + ")  and dated>="

                    Query += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and dated<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""


                End If

                ' MasterName2Code turns the item name into its code, which is pasted in as a bare
                ' value. Type 6 is the same mastertype the unit subqueries demand of the item's
                ' master1 row.
                Query = Query & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "

                ' The name in filter 0 is converted with type 2 and compared with mastercode2.
                ' That column's name is returned as pname and shown under Particulars.
                Query = Query & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""


                ' The reference text goes inside quotes with each single quote doubled, so A'1 is
                ' sent as 'A''1'. Appending an empty string turns a Nothing filter value into
                ' empty text before Replace runs.
                Query = Query & " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & RefCode & "  and rectype in(" & 802 & ")"
                ' Only this order half is limited to vouchers whose tran1 row has matissrectype 4,
                ' or matissrectype 12 together with type 11. The adjustment half has no such
                ' limit.
                Query = Query + " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4) or (t.matissrectype=12 and t.type=11))"
                ' Grouping on every plain selected column collapses several detail lines of one
                ' voucher into one report row. The correlated subqueries then supply that
                ' voucher's totals.
                Query = Query + " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype"
                ' UNION ALL keeps the rows of both halves and pairs their columns by position. A
                ' column added to one half must be added at the same place in the other, where the
                ' order half uses constant zeros for the totals it does not need.
                Query = Query + " union all "
                Query = Query + " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
                Query = Query + "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' In the adjustment half the quantity is this voucher's method 2 sum for the
                    ' item and reference code, multiplied by -1. Unlike the order half, this
                    ' subquery does not limit ip.vchtype to VoucherType.
                    Query = Query & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as mqty1,"
                    ' This total is not tied to the row's voucher, so every adjustment row carries
                    ' the same method 1 sum over all vouchers in the date range. The loop uses it
                    ' to seed the running balance on the first adjustment row and as the divisor
                    ' of the average price.
                    Query = Query & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlmqty1,"
                    Query = Query & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pmqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                    Query = Query & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as aqty1,"
                    Query = Query & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlaqty1,"
                    Query = Query & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as paqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                    Query = Query & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as sqty1,"
                    Query = Query & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlsqty1,"
                    Query = Query & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as psqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters.Item(6) = "Main" Then

                    Query = Query & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as qty1,"
                    Query = Query & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlqty1,"
                    Query = Query & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Query = Query & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as qty1,"
                    Query = Query & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlqty1,"
                    Query = Query & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Query = Query & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as qty1,"
                    Query = Query & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlqty1,"
                    Query = Query & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                End If
                ' amt is this voucher's method 2 amount, negated. tlamt is the method 1 amount
                ' over all vouchers, and the loop takes its absolute value as D5, the numerator of
                ' every price and amount on adjustment rows.
                Query = Query & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & "and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as amt,"
                Query = Query & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" + VoucherType + ")  and ip.rectype in(" + CStr(802) + ") and ip.mastercode1=vchjobdetails.mastercode1  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlamt"
                If ReportFilters.Item(5) = "Due" Then
                    ' Adjustment rows are method 2 rows with rectype 803 or 802 in the date range.
                    ' The rectype in(802) test appended after the reference filter also applies,
                    ' so only 802 rows pass in this source.
                    Query = Query & "  from vchjobdetails where method=2 and rectype in(" + CStr(803) + "," + CStr(802) + ") and duedated>="

                    Query += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and duedated<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""

                Else
                    Query = Query & "  from vchjobdetails where method=2 and rectype in(" + CStr(803) + "," + CStr(802) + ") and dated>="

                    Query += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and dated<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""


                End If

                Query = Query & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "

                Query = Query & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""


                Query = Query & " and jobid = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & RefCode & "  and rectype in(" & 802 & ")"
                ' An ORDER BY after the last SELECT sorts the combined result by date, then
                ' reference, then method. On a shared date the order row (method 1) therefore
                ' comes before the adjustment rows (method 2). The running balance changes row by
                ' row, so it depends on this order.
                Query = Query + " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,vchtype order by dated,jobid,method"
            Else
                ' vchitemref names its due-date column duedate, so the subquery filter is
                ' rewritten: ' and ip.duedated>=' becomes ' and ip.duedate>='. A voucher-date
                ' filter contains no 'ip.duedated' and passes through unchanged.
                DateFilterString = Replace(DateFilterString, "ip.duedated", "ip.duedate")

                ' refno and duedate get the aliases jobid and duedated so the loop reads the same
                ' field names it uses for vchjobdetails.
                Query = "select dated,refcode,refno as jobid,duedate as duedated,itemcode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                Query = Query + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

                If ReportFilters.Item(6) = "All" Then
                    ' In this source the quantity subqueries accept rectype 803 or 4 and carry no
                    ' vchtype list. The vchtype list appears only in the outer WHERE of the order
                    ' half.
                    Query = Query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                    Query = Query & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                    Query = Query & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters.Item(6) = "Main" Then
                    Query = Query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Query = Query & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Query = Query & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                End If
                ' The order amount comes from the amount column of this voucher's method 1 rows.
                ' Its absolute value becomes D4 in the loop.
                Query = Query & " (select sum(amount) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchcode=vchitemref.vchcode and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as amt,0 as tlamt"
                If ReportFilters.Item(5) = "Due" Then
                    ' The outer date filter names duedate or dated directly, since vchitemref is
                    ' not aliased here.
                    Query = Query & "  from vchitemref where  method=1 and rectype in(" + CStr(803) + "," + CStr(4) + ") and vchtype in(" + VoucherType + ")  and duedate>="

                    Query += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and duedate<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""

                Else
                    Query = Query & "  from vchitemref where  method=1 and rectype in(" + CStr(803) + "," + CStr(4) + ") and vchtype in(" + VoucherType + ")  and dated>="

                    Query += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and dated<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""

                End If

                ' This is the same item-code conversion as in the other source, compared with
                ' itemcode.
                Query = Query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "

                Query = Query & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""

                ' Filter 1 is matched to refno with the same quote doubling, and the rectype test
                ' narrows the rows to 803 or 4.
                Query = Query & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & RefCode & "  and rectype in(" & 803 & "," & 4 & ")"
                ' The tran1 restriction again applies only to the order half.
                Query = Query + " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4) or (t.matissrectype=12 and t.type=11))"
                Query = Query + " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype"
                Query = Query + " union all "
                ' The adjustment half for vchitemref mirrors the one for vchjobdetails, with the
                ' same column order and aliases so the union lines up.
                Query = Query + " select dated,refcode,refno as jobid,duedate as duedated,itemcode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                Query = Query + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters.Item(6) = "All" Then
                    ' This voucher's method 2 quantity is negated, exactly as in the other source.
                    Query = Query & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as mqty1,"
                    ' The method 1 total over all vouchers is the same on every adjustment row.
                    Query = Query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlmqty1,"
                    Query = Query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pmqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                    Query = Query & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as aqty1,"
                    Query = Query & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlaqty1,"
                    Query = Query & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as paqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                    Query = Query & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as sqty1,"
                    Query = Query & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlsqty1,"
                    Query = Query & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as psqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters.Item(6) = "Main" Then
                    Query = Query & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as qty1,"
                    Query = Query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlqty1,"
                    Query = Query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    Query = Query & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as qty1,"
                    Query = Query & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlqty1,"
                    Query = Query & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                ElseIf ReportFilters.Item(6) = "Sub" Then
                    Query = Query & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as qty1,"
                    Query = Query & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlqty1,"
                    Query = Query & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"
                    Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                End If
                Query = Query & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & "and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2) as amt,"
                ' tlamt is the all-voucher method 1 amount. The loop divides it by the method 1
                ' total quantity to get the average rate.
                Query = Query & " (select sum(amount) from vchitemref as ip where ip.rectype in(" + CStr(803) + "," + CStr(4) + ") and ip.itemcode=vchitemref.itemcode  " & DateFilterString & " and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1) as tlamt"
                If ReportFilters.Item(5) = "Due" Then
                    ' Adjustment rows here are method 2 with rectype 803 or 4 in the date range,
                    ' with no vchtype restriction on the outer rows.
                    Query = Query & "  from vchitemref where method=2 and rectype in(" + CStr(803) + "," + CStr(4) + ") and duedate>="

                    Query += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and duedate<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""

                Else
                    Query = Query & "  from vchitemref where method=2 and rectype in(" + CStr(803) + "," + CStr(4) + ") and dated>="

                    Query += CDateToString(CDate(ReportFilters.Item(3)), 0, False) + "" & "  and dated<=" + CDateToString(CDate(ReportFilters.Item(4)), 0, False) + ""

                End If

                Query = Query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "

                Query = Query & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""

                Query = Query & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & RefCode & "  and rectype in(" & 803 & "," & 4 & ")"
                ' Sorting by refno, the column aliased jobid, gives the same order rule as the
                ' other source: date, reference, then order rows before adjustment rows.
                Query = Query + " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"
            End If


            ' Every balance and seeded flag starts at zero. A flag at 0 makes the next adjustment
            ' row seed its balance from the method 1 total instead of adding to an earlier one.
            D0 = 0
            D1 = 0
            D2 = 0
            D3 = 0
            D4 = 0
            D5 = 0
            D6 = 0
            D7 = 0
            D8 = 0
            D9 = 0
            D10 = 0
            D11 = 0
            D12 = 0
            D13 = 0
            D14 = 0
            D15 = 0
            D16 = 0
            D17 = 0

            Rsmf = New ADODB.Recordset
            ' The recordset from RunSqlQueryReturn replaces the one created on the line above. The
            ' progress bar below divides by its RecordCount.
            Rsmf = QueryExecutor.RunSqlQueryReturn(Query, 1)
            Dim ReportRowNo As Integer
            ReportRowNo = 1
            ' Each pass turns one result row into one list row, so the list shows one line per
            ' voucher group from either half of the union.
            While Not Rsmf.EOF

                ' This method only ever sets the abort flag to True, in the reload branch and at
                ' the end. The caller must clear it before a build, or the loop stops before the
                ' first row and the list keeps only its headers.
                If AppGlobals.reportAbort = True Then Exit While

                ' ReportRowNo starts at 1 and is raised after use, so the bar reaches 100 on the
                ' last row. With 4 rows it shows 25, 50, 75 and 100.
                PrgressBar.Value = (ReportRowNo / Rsmf.RecordCount) * 100
                ReportRowNo = ReportRowNo + 1


                ' Clearing cells 0 to 37 stops values from the previous row showing through. This
                ' matters because the unit cells are written only when the unit name is not null.
                a(0) = ""
                a(1) = ""
                a(2) = ""
                a(3) = ""
                a(4) = ""
                a(5) = ""
                a(6) = ""
                a(7) = ""
                a(8) = ""
                a(9) = ""
                a(10) = ""
                a(11) = ""
                a(12) = ""
                a(13) = ""
                a(14) = ""
                a(15) = ""
                a(16) = ""
                a(17) = ""
                a(18) = ""
                a(19) = ""
                a(20) = ""
                a(21) = ""
                a(22) = ""
                a(23) = ""
                a(24) = ""
                a(25) = ""
                a(26) = ""
                a(27) = ""
                a(28) = ""
                a(29) = ""
                a(30) = ""
                a(31) = ""
                a(32) = ""
                a(33) = ""
                a(34) = ""
                a(35) = ""
                a(36) = ""
                a(37) = ""

                ' ColCount is the position of the next cell. Each write is followed by a step, and
                ' the steps follow the column order added at the top.
                ColCount = 0


                ' Method 1 rows are order rows: they show the ordered quantity and leave adjusted
                ' and pending blank. Any other method, and the query returns only 1 and 2, shows
                ' the adjusted quantity and the running pending balance.
                If Rsmf.Fields("method").Value = 1 Then

                    ' D4 is the absolute order amount for this voucher, 0 when the sum is null.
                    ' For example, -1200 becomes 1200.
                    If IsDBNull(Rsmf.Fields("amt").Value) Then
                        D4 = 0
                    Else
                        If Rsmf.Fields("amt").Value < 0 Then
                            D4 = Rsmf.Fields("amt").Value * -1
                        Else
                            D4 = Rsmf.Fields("amt").Value
                        End If

                    End If

                    ' The first six cells are reference, date, due date, voucher number, type and
                    ' the mastercode2 name, in the order of the fixed columns.
                    a(ColCount) = Rsmf.Fields("jobid").Value

                    ColCount = ColCount + 1
                    ' Dates follow the same company date setting as the header range.
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then

                        a(ColCount) = ToAltDateString(CDate(Rsmf.Fields("dated").Value))
                    Else

                        a(ColCount) = Format$(Rsmf.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColCount = ColCount + 1

                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        a(ColCount) = ToAltDateString(CDate(Rsmf.Fields("duedated").Value))
                    Else
                        a(ColCount) = Format$(Rsmf.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    ColCount = ColCount + 1

                    ' The voucher number is trimmed so padded values line up in the column.
                    a(ColCount) = Trim(Rsmf.Fields("vchno").Value)
                    ColCount = ColCount + 1
                    ' Vchtype2ShortName turns the numeric voucher type into the short text shown
                    ' under Type.
                    a(ColCount) = MasterData.Vchtype2ShortName(Rsmf.Fields("vchtype").Value)
                    ColCount = ColCount + 1

                    a(ColCount) = Rsmf.Fields("pname").Value
                    ColCount = ColCount + 1
                    ' 'All' writes three blocks, main, alternate and sub, each holding unit,
                    ' ordered, adjusted, pending and, with the price switch, price.
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(Rsmf.Fields("munit").Value) Then
                            a(ColCount) = Rsmf.Fields("munit").Value
                        End If
                        ColCount = ColCount + 1
                        ' The ordered main quantity goes in cell 7 and is added to footer slot 7.
                        ' A slot that is empty or only blanks is first set to 0, so an ordered 120
                        ' turns '' into 0 + 120 = 120. The method only adds to footer slots and
                        ' never clears them.
                        a(ColCount) = Numerals(CDbl(Rsmf.Fields("mqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl(Rsmf.Fields("mqty1").Value)), 2)

                        ColCount = ColCount + 1
                        ' On an order row the adjusted and pending cells stay blank, and no footer
                        ' total is touched for them.
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        If ReportFilters.Item(7) = "Y" Then

                            ' Price is the order amount divided by this unit's quantity, so each
                            ' unit block gets its own rate from the same amount. For example, 1000
                            ' over 100 main units is 10, and over 20 alternate units 50.
                            a(ColCount) = Numerals(CDbl(D4 / Rsmf.Fields("mqty1").Value), 2)
                            ColCount = ColCount + 1
                        End If


                        ' The alternate block starts at cell 10, or 11 with the price switch,
                        ' matching the column headers.
                        If Not IsDBNull(Rsmf.Fields("aunit").Value) Then
                            a(ColCount) = Rsmf.Fields("aunit").Value
                        End If
                        ColCount = ColCount + 1
                        a(ColCount) = Numerals(CDbl(Rsmf.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl(Rsmf.Fields("aqty1").Value)), 2)

                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        If ReportFilters.Item(7) = "Y" Then

                            a(ColCount) = Numerals(CDbl(D4 / Rsmf.Fields("aqty1").Value), 2)
                            ColCount = ColCount + 1
                        End If


                        ' The sub block starts at cell 14, or 16 with the price switch.
                        If Not IsDBNull(Rsmf.Fields("sunit").Value) Then
                            a(ColCount) = Rsmf.Fields("sunit").Value
                        End If
                        ColCount = ColCount + 1
                        a(ColCount) = Numerals(CDbl(Rsmf.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl(Rsmf.Fields("sqty1").Value)), 2)

                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        If ReportFilters.Item(7) = "Y" Then

                            ' Sub price, then the Amount cell, which is the last one. Its footer
                            ' slot adds the absolute order amount D4.
                            a(ColCount) = Numerals(CDbl(D4 / Rsmf.Fields("sqty1").Value), 2)
                            ColCount = ColCount + 1
                            a(ColCount) = Numerals(CDbl(D4), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + D4), 2)

                            ColCount = ColCount + 1
                        End If

                    Else

                        ' Single-unit mode writes the unit, the ordered quantity in cell 7
                        ' (totaled), blank adjusted and pending cells, and, when the price switch
                        ' is 'Y', the price in cell 10 and the amount in cell 11.
                        If Not IsDBNull(Rsmf.Fields("unit").Value) Then
                            a(ColCount) = Rsmf.Fields("unit").Value
                        End If
                        ColCount = ColCount + 1
                        a(ColCount) = Numerals(CDbl(Rsmf.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl(Rsmf.Fields("qty1").Value)), 2)
                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        If ReportFilters.Item(7) = "Y" Then

                            ' The rate is this voucher's order amount over its quantity in the
                            ' chosen unit.
                            a(ColCount) = Numerals(CDbl(D4 / Rsmf.Fields("qty1").Value), 2)
                            ColCount = ColCount + 1
                            ' The amount cell shows D4 and adds it to footer slot 11.
                            a(ColCount) = Numerals(CDbl(D4), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + D4), 2)
                            ColCount = ColCount + 1
                        End If
                    End If
                    ' The ListViewItem takes the whole array. Its first cell is the row text and
                    ' the rest become subitems in column order.
                    LItm = New ListViewItem(a)
                    ' The tag joins vchcode, series and vchtype with semicolons and ends with one,
                    ' for example '57;3;11;'.
                    LItm.Tag = Rsmf.Fields("vchcode").Value & ";" & Rsmf.Fields("series").Value & ";" & Rsmf.Fields("vchtype").Value & ";"
                    MastList.Items.Add(LItm)
                Else

                    ' D5 is the absolute method 1 amount over all vouchers, not this voucher's own
                    ' amount. It feeds every price and amount on adjustment rows.
                    If IsDBNull(Rsmf.Fields("tlamt").Value) Then
                        D5 = 0
                    Else
                        If Rsmf.Fields("tlamt").Value < 0 Then
                            D5 = Rsmf.Fields("tlamt").Value * -1
                        Else
                            D5 = Rsmf.Fields("tlamt").Value
                        End If
                    End If
                    ' The first six cells are filled just as for an order row.
                    a(ColCount) = Rsmf.Fields("jobid").Value

                    ColCount = ColCount + 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then

                        a(ColCount) = ToAltDateString(CDate(Rsmf.Fields("dated").Value))
                    Else

                        a(ColCount) = Format$(Rsmf.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColCount = ColCount + 1

                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        a(ColCount) = ToAltDateString(CDate(Rsmf.Fields("duedated").Value))
                    Else
                        a(ColCount) = Format$(Rsmf.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    ColCount = ColCount + 1

                    a(ColCount) = Trim(Rsmf.Fields("vchno").Value)
                    ColCount = ColCount + 1
                    a(ColCount) = MasterData.Vchtype2ShortName(Rsmf.Fields("vchtype").Value)
                    ColCount = ColCount + 1

                    a(ColCount) = Rsmf.Fields("pname").Value
                    ColCount = ColCount + 1
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(Rsmf.Fields("munit").Value) Then
                            a(ColCount) = Rsmf.Fields("munit").Value
                        End If
                        ColCount = ColCount + 1
                        ' The ordered cell stays blank. The adjusted quantity goes in cell 8, and
                        ' its absolute value is added to footer slot 8.
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        ' mqty1 arrives negated by the query. Whatever its sign, the shown and
                        ' totaled value is its magnitude, so -30 and 30 both give 30.
                        If Rsmf.Fields("mqty1").Value < 0 Then
                            a(ColCount) = Numerals(CDbl((Rsmf.Fields("mqty1").Value * -1)), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((Rsmf.Fields("mqty1").Value) * -1)), 2)
                            ColCount = ColCount + 1
                        Else
                            a(ColCount) = Numerals(CDbl((Rsmf.Fields("mqty1").Value)), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((Rsmf.Fields("mqty1").Value))), 2)
                            ColCount = ColCount + 1
                        End If


                        ' D9 is the same on every adjustment row, and only the first row uses it
                        ' for the balance.
                        If IsDBNull(Rsmf.Fields("tlmqty1").Value) Then
                            D9 = 0
                        Else
                            D9 = Rsmf.Fields("tlmqty1").Value
                        End If

                        ' Writing the field back undoes the query's *-1. The field now holds this
                        ' voucher's raw method 2 sum with its stored sign, which is what the
                        ' balance adds.
                        Rsmf.Fields("mqty1").Value = Rsmf.Fields("mqty1").Value * -1

                        ' The first adjustment row seeds the balance as the method 1 total plus
                        ' this raw sum, and each later row adds its own raw sum to the carried
                        ' balance. Example: a total of 100 with raw sums -30 then -20 gives 70
                        ' then 50. The query is narrowed to one item, mastercode2, reference and
                        ' reference code, so one running balance serves the whole list.
                        If D7 = 0 Then
                            D6 = D9 + Rsmf.Fields("mqty1").Value
                            D7 = 1
                        Else
                            D8 = D6 + Rsmf.Fields("mqty1").Value
                            D6 = D8
                        End If
                        ' The pending cell shows the magnitude of D6. A balance of -15 shows as
                        ' 15, while D6 stays -15 for the next row and for the amount cell.
                        If D6 < 0 Then
                            a(ColCount) = Numerals(D6 * -1, 2)
                            ColCount = ColCount + 1

                        Else
                            a(ColCount) = Numerals(D6, 2)
                            ColCount = ColCount + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' Price is the average method 1 rate, total amount over total
                            ' quantity: 5000 over 100 gives 50. A null total leaves the cell
                            ' blank, but the position still steps.
                            If Not IsDBNull(Rsmf.Fields("tlmqty1").Value) Then a(ColCount) = Numerals(CDbl(D5 / Rsmf.Fields("tlmqty1").Value), 2)
                            ColCount = ColCount + 1
                        End If


                        ' The alternate block repeats the main block with aqty1 and tlaqty1, its
                        ' balance in D11 and its seeded flag in D12.
                        If Not IsDBNull(Rsmf.Fields("aunit").Value) Then
                            a(ColCount) = Rsmf.Fields("aunit").Value
                        End If
                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        If Rsmf.Fields("aqty1").Value < 0 Then
                            a(ColCount) = Numerals(CDbl((Rsmf.Fields("aqty1").Value * -1)), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((Rsmf.Fields("aqty1").Value) * -1)), 2)
                            ColCount = ColCount + 1
                        Else
                            a(ColCount) = Numerals(CDbl((Rsmf.Fields("aqty1").Value)), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((Rsmf.Fields("aqty1").Value))), 2)
                            ColCount = ColCount + 1
                        End If

                        ' D14 is the alternate method 1 total, the same on every adjustment row.
                        If IsDBNull(Rsmf.Fields("tlaqty1").Value) Then
                            D14 = 0
                        Else
                            D14 = Rsmf.Fields("tlaqty1").Value
                        End If

                        ' This undoes the query's negation, as for the main unit.
                        Rsmf.Fields("aqty1").Value = Rsmf.Fields("aqty1").Value * -1

                        ' D11 is seeded once from D14 and then carries over from row to row.
                        If D12 = 0 Then
                            D11 = D14 + Rsmf.Fields("aqty1").Value
                            D12 = 1
                        Else
                            D13 = D11 + Rsmf.Fields("aqty1").Value
                            D11 = D13
                        End If
                        If D11 < 0 Then
                            a(ColCount) = Numerals(D11 * -1, 2)
                            ColCount = ColCount + 1
                        Else
                            a(ColCount) = Numerals(D11, 2)
                            ColCount = ColCount + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' The alternate price is the same all-voucher amount divided by the
                            ' alternate total quantity.
                            If Not IsDBNull(Rsmf.Fields("tlaqty1").Value) Then a(ColCount) = Numerals(CDbl(D5 / Rsmf.Fields("tlaqty1").Value), 2)
                            ColCount = ColCount + 1
                        End If


                        ' The sub block follows the same pattern with sqty1, tlsqty1, D10 and flag
                        ' D15.
                        If Not IsDBNull(Rsmf.Fields("sunit").Value) Then
                            a(ColCount) = Rsmf.Fields("sunit").Value
                        End If
                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        If Rsmf.Fields("sqty1").Value < 0 Then
                            a(ColCount) = Numerals(CDbl((Rsmf.Fields("sqty1").Value * -1)), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((Rsmf.Fields("sqty1").Value) * -1)), 2)
                            ColCount = ColCount + 1
                        Else
                            a(ColCount) = Numerals(CDbl((Rsmf.Fields("sqty1").Value)), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((Rsmf.Fields("sqty1").Value))), 2)
                            ColCount = ColCount + 1

                        End If

                        ' D17 is the sub method 1 total, used only to seed D10.
                        If IsDBNull(Rsmf.Fields("tlsqty1").Value) Then
                            D17 = 0
                        Else
                            D17 = Rsmf.Fields("tlsqty1").Value
                        End If

                        ' This restores the raw method 2 sum before it is added to D10.
                        Rsmf.Fields("sqty1").Value = Rsmf.Fields("sqty1").Value * -1

                        If D15 = 0 Then
                            D10 = D17 + Rsmf.Fields("sqty1").Value
                            D15 = 1
                        Else
                            D16 = D10 + Rsmf.Fields("sqty1").Value
                            D10 = D16
                        End If
                        ' Only the shown balance is made positive; D10 keeps its sign for the next
                        ' row.
                        If D10 < 0 Then
                            a(ColCount) = Numerals(D10 * -1, 2)
                            ColCount = ColCount + 1
                        Else
                            a(ColCount) = Numerals(D10, 2)
                            ColCount = ColCount + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then

                            ' The sub price is the all-voucher amount over the sub total quantity.
                            If Not IsDBNull(Rsmf.Fields("tlsqty1").Value) Then a(ColCount) = Numerals(CDbl(D5 / Rsmf.Fields("tlsqty1").Value), 2)
                            ColCount = ColCount + 1
                            ' The amount cell uses the main unit's rate and the main balance D6,
                            ' not the sub figures, and keeps D6's sign. A rate of 50 with D6 at
                            ' -10 gives -500, while the main pending cell shows 10.
                            If Not IsDBNull(Rsmf.Fields("tlmqty1").Value) Then a(ColCount) = Numerals(CDbl((D5 / Rsmf.Fields("tlmqty1").Value) * D6), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            ' The footer adds the same signed amount, so negative balances lower
                            ' the Amount total.
                            If Not IsDBNull(Rsmf.Fields("tlmqty1").Value) Then Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((D5 / Rsmf.Fields("tlmqty1").Value) * CDbl(D6))), 2)

                            ColCount = ColCount + 1
                        End If
                    Else

                        ' The single-unit adjustment block fills unit, blank ordered, adjusted and
                        ' pending, then price and amount when the switch is 'Y'.
                        If Not IsDBNull(Rsmf.Fields("unit").Value) Then
                            a(ColCount) = Rsmf.Fields("unit").Value
                        End If
                        ColCount = ColCount + 1
                        a(ColCount) = ""
                        ColCount = ColCount + 1
                        ' The adjusted cell and footer slot 8 take the magnitude of qty1, whatever
                        ' its sign.
                        If Rsmf.Fields("qty1").Value < 0 Then
                            a(ColCount) = Numerals(CDbl((Rsmf.Fields("qty1").Value * -1)), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((Rsmf.Fields("qty1").Value) * -1)), 2)
                            ColCount = ColCount + 1
                        Else
                            a(ColCount) = Numerals(CDbl((Rsmf.Fields("qty1").Value)), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((Rsmf.Fields("qty1").Value))), 2)
                            ColCount = ColCount + 1
                        End If


                        ' D2 is the method 1 total for the chosen unit, identical on every
                        ' adjustment row.
                        If IsDBNull(Rsmf.Fields("tlqty1").Value) Then
                            D2 = 0
                        Else
                            D2 = Rsmf.Fields("tlqty1").Value
                        End If
                        ' Negating again restores this voucher's raw method 2 sum for the balance.
                        Rsmf.Fields("qty1").Value = Rsmf.Fields("qty1").Value * -1
                        ' D0 marks whether the balance has been seeded. Only the first adjustment
                        ' row adds to D2, and every later row adds to D1.
                        If D0 = 0 Then
                            D1 = D2 + Rsmf.Fields("qty1").Value
                            D0 = 1
                        Else
                            D3 = D1 + Rsmf.Fields("qty1").Value
                            D1 = D3
                        End If
                        ' Only the shown balance is made positive; D1 keeps its sign for the next
                        ' row.
                        If D1 < 0 Then
                            a(ColCount) = Numerals(D1 * -1, 2)
                            ColCount = ColCount + 1
                        Else
                            a(ColCount) = Numerals(D1, 2)
                            ColCount = ColCount + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' The rate is the all-voucher amount over the all-voucher quantity,
                            ' left blank when that total is null.
                            If Not IsDBNull(Rsmf.Fields("tlqty1").Value) Then a(ColCount) = Numerals(CDbl(D5 / Rsmf.Fields("tlqty1").Value), 2)
                            ColCount = ColCount + 1
                            ' Amount is the rate times the signed balance D1.
                            ' Example: a rate of 50.00 with 70 pending gives 3500.00.
                            If Not IsDBNull(Rsmf.Fields("tlqty1").Value) Then a(ColCount) = Numerals(CDbl((D5 / Rsmf.Fields("tlqty1").Value) * D1), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            ' The footer adds the signed amount for each adjustment row.
                            If Not IsDBNull(Rsmf.Fields("tlqty1").Value) Then Throw_Total_Footer(ColCount) = Numerals((CDbl(Throw_Total_Footer(ColCount)) + CDbl((D5 / Rsmf.Fields("tlqty1").Value) * CDbl(D1))), 2)

                            ColCount = ColCount + 1
                        End If
                    End If
                    ' The adjustment row is added with the same tag layout as an order row.
                    LItm = New ListViewItem(a)

                    LItm.Tag = Rsmf.Fields("vchcode").Value & ";" & Rsmf.Fields("series").Value & ";" & Rsmf.Fields("vchtype").Value & ";"
                    MastList.Items.Add(LItm)
                End If


                ' MoveNext comes after both branches, so every row advances the cursor unless the
                ' abort test has ended the loop first.
                Rsmf.MoveNext()
            End While
            ' The recordset is closed only on the build path; the reload branch never opens one.
            Rsmf.Close()

        End If
        ' These view settings run on both paths, so the list shows as a grid with whole-row
        ' selection even when the reload branch skipped the build.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags end True on every path. The abort flag must be cleared again before the next
        ' build, or that build's loop adds no rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' DoEvents lets pending window messages run, so the hidden bar and the new rows are
        ' painted before control returns.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
