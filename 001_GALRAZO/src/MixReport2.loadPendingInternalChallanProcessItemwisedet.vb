' Fills a ListView with the pending internal challan item-wise report for one party, job id and
' item, then leaves the list in details view with grid lines. The method lays out columns from the
' unit and price filters, builds one SQL text that unions order lines (method 1) with adjustment
' lines (method 2) from trackfinishgoods, and reads the result in date order. Order lines show
' ordered quantities. Adjustment lines show the adjusted quantity and a running pending balance
' that starts from the item's total ordered quantity. Column totals are kept by column index in
' Throw_Total_Footer, and AppGlobals.tmpentercnt and AppGlobals.reportAbort are both set True on
' every normal return.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job id, 2 item name, 3 and 4 the from and
    ''' to dates, 5 "Due" to filter on due date instead of voucher date, 6 the unit mode ("All",
    ''' "Main", "Alternate" or "Sub"), 7 "Y" for price and amount columns, 8 the refcode and 9 the
    ''' rectype. ReportReload is written back to the caller, so the caller's variable records
    ''' whether a build has already run.
    ''' </summary>
    Public Sub loadPendingInternalChallanProcessItemwisedet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts records as they are read, starting at 1, so the progress bar reaches 100 on the
        ' last record rather than one short of it.
        Dim tmpCnt As Integer
        ' With the refresh box checked and a build already done, the existing rows stay as they
        ' are and only the busy state is cleared. With the box unchecked, every call rebuilds the
        ' list from the database.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' This is set before the build starts, so the next call made with RefreshReport
            ' checked takes the branch above and leaves this list untouched.
            ReportReload = True
            Dim vtypes As String = ""
            ' These voucher types go into an IN list in the first half of the query only. Order
            ' lines are limited to them, while adjustment lines of any voucher type are read.
            vtypes = "11,4,39"

            LableHading.Text = "Pending Internal Challan Item-Wise Details"
            ' Both items and columns are cleared because the column set changes with the unit and
            ' price filters, and rows built for another layout would not line up with new headers.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and Throw_Total_Footer are handed to cleartotalArray
            ' before any totals are counted. The row loop later treats a blank footer slot as zero
            ' and adds to it by column index.
            Call cleartotalArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call cleartotalArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' These seven leading columns take indexes 0 to 6 on both order and adjustment lines.
            ' Every later cell index, including the footer slots, is counted from this fixed
            ' start.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Process", 150, HorizontalAlignment.Left)

            ' In "All" mode each of the three units gets unit, ordered, adjusted and pending
            ' columns. A Price follows each unit when ReportFilters(7) is "Y", with one Amount at
            ' the very end. With prices this gives 23 columns (indexes 0 to 22), and without them
            ' 19. The row loop must add its cells in exactly this order.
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
                ' Every other unit mode shows a single unit: 11 columns, or 13 with Price and
                ' Amount. The query decides whether v1, v2 or v3 feeds this one set of columns.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The period header follows the company date setting. GetReportDateFormat is used for
            ' the accounting type, and otherwise the same two filter dates are shown as fixed
            ' dd-MM-yyyy text.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_Accounting Then
                Lbl_Header2.Text = "From : " & GetReportDateFormat(ReportFilters(3)) & " To : " & GetReportDateFormat(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

            Dim dateFilter As String = ""
            Dim QrySTR As String = ""

            ' dateFilter is appended inside the correlated subqueries (alias ip), except the p*
            ' sums. Quantity and amount sums therefore only count tracking rows in the chosen
            ' period. The period is measured on due date when ReportFilters(5) is "Due" and on
            ' voucher date otherwise.
            If ReportFilters(5) = "Due" Then
                dateFilter = " and ip.duedate>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & " and ip.duedate<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
            Else
                dateFilter = " and ip.dated>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
            End If

            ' One array is reused for every row. Its 41 slots are more than the widest layout's 23
            ' cells, and the loop blanks slots 0 to 37 before each row so no cell from the
            ' previous row remains.
            Dim rowItems(40) As String
            Dim pJobId As Long = -1
            ' CLng followed by invariant formatting means only a whole number reaches the SQL text
            ' for refcode and rectype. Non-numeric filter text makes CLng throw before any query
            ' is built, and a fractional value is rounded.
            Dim refCodeSql As String = CLng(ReportFilters(8)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim recTypeSql As String = CLng(ReportFilters(9)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' First half of the union, one line per order voucher (method 1). The outer GROUP BY
            ' folds all tracking rows that share the key columns, vchcode included, into one line.
            ' Quantities come from correlated subqueries summed over the same item and voucher,
            ' not from aggregates of the group.
            QrySTR = "select dated,refcode,jobid,duedate,itemcode,method,partycode,vchcode,vchno,vchtype,processcode,"
            QrySTR = QrySTR & "seriescode as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            ' Party name is looked up from master1 by code inside the query, and the loop shows
            ' pname directly as the Particulars cell.
            QrySTR = QrySTR & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' This order-side sum is matched to the outer row by item and voucher, so every
                ' order row shows the quantity of its own voucher.
                QrySTR = QrySTR & " (select sum(v1) from trackfinishgoods as ip where " & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=1 " & dateFilter & ") as mqty1,"
                ' The tl* and p* columns are zero here so that this half has the same column list
                ' as the adjustment half. Order lines never read them.
                QrySTR = QrySTR & "0 as tlmqty1,0 as pmqty1,"
                ' The unit name is a two-step lookup. The item's master1 row of mastertype 6 holds
                ' a unit code in v1 (v4 for the alternate unit and v8 for the sub unit), and the
                ' master1 name of that code is returned.
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "

                ' The alternate quantity is summed from v2 under the same item, voucher, refcode,
                ' rectype and period conditions that feed the main quantity from v1.
                QrySTR = QrySTR & " (select sum(v2) from trackfinishgoods as ip where " & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=1 " & dateFilter & ") as aqty1,"
                QrySTR = QrySTR & "0 as tlaqty1,0 as paqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "

                ' The sub quantity comes from v3. In all three sums, vchtype<>0 leaves out
                ' tracking rows that carry no voucher type.
                QrySTR = QrySTR & " (select sum(v3) from trackfinishgoods as ip where " & _
                         " ip.rectype = " & recTypeSql & " " & _
                         " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                         " and ip.vchtype<>0 " & _
                         "    and ip.refcode=" & refCodeSql & " " & _
                         " and ip.method=1 " & dateFilter & ") as sqty1,"
                QrySTR = QrySTR & "0 as tlsqty1,0 as psqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' In a single-unit mode the chosen column (v1 for Main, v2 for Alternate, v3 for
                ' Sub) is aliased qty1 together with unit. The loop therefore reads one set of
                ' field names whatever the mode.
                QrySTR = QrySTR & " (select sum(v1) from trackfinishgoods as ip where " & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=1 " & dateFilter & ") as qty1,"
                QrySTR = QrySTR & "0 as tlqty1,0 as pqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                QrySTR = QrySTR & " (select sum(v2) from trackfinishgoods as ip where " & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=1 " & dateFilter & ") as qty1,"
                QrySTR = QrySTR & "0 as tlqty1,0 as pqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                QrySTR = QrySTR & " (select sum(v3) from trackfinishgoods as ip where " & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=1 " & dateFilter & ") as qty1,"
                QrySTR = QrySTR & "0 as tlqty1,0 as pqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' The voucher's order amount is summed from v11 in every mode. tlamt is zero here so
            ' that both halves have equal column lists.
            QrySTR = QrySTR & " (select sum(v11) from trackfinishgoods as ip where " & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=1 " & dateFilter & ") as amt,0 as tlamt"
            ' The outer filter uses the same date basis as dateFilter, but on the outer row's own
            ' dated or duedate. An order voucher therefore only appears when its own date lies
            ' inside the period.
            If ReportFilters(5) = "Due" Then
                QrySTR = QrySTR & "  from trackfinishgoods where " & _
                   " method=1 and rectype = " & recTypeSql & " " & _
                   " and vchtype in(" & vtypes & ") " & _
                   " and duedate>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & _
                   "  and duedate<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
            Else
                QrySTR = QrySTR & "  from trackfinishgoods where " & _
                   " method=1 and rectype = " & recTypeSql & " " & _
                   " and vchtype in(" & vtypes & ") " & _
                   " and dated>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & _
                   "  and dated<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' MasterName2Code turns the item name (mastertype 6) and the party name (11) into
            ' codes. Both halves apply the same item, party, job id, refcode and rectype filters,
            ' so every line of the report belongs to one item and one job.
            QrySTR = QrySTR & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            QrySTR = QrySTR & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""
            ' Single quotes in the job id are doubled so the text stays one SQL string literal.
            ' Appending "" first turns a Nothing filter into an empty string.
            QrySTR = QrySTR & " and jobid = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & refCodeSql & "  and rectype = " & recTypeSql & ""
            QrySTR = QrySTR & " group by dated,refcode,jobid,duedate,itemcode,method,seriescode,partycode,processcode,vchcode,vchno,vchtype"

            ' UNION ALL keeps every line from both halves, so an order and an adjustment on the
            ' same voucher stay as two separate lines.
            QrySTR = QrySTR & " union all "
            ' Second half of the union, one line per adjustment voucher (method 2). Its outer rows
            ' have no voucher type filter.
            QrySTR = QrySTR & " select dated,refcode,jobid,duedate,itemcode,method,partycode,vchcode,vchno,vchtype,processcode,"
            QrySTR = QrySTR & "seriescode as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            QrySTR = QrySTR & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' The voucher's method-2 quantity is negated in SQL. The loop shows its absolute
                ' value as the adjusted quantity and then negates it again before updating the
                ' balance.
                QrySTR = QrySTR & " (select sum(v1)*-1 from trackfinishgoods as ip where" & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode" & _
                          " and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=2 " & dateFilter & ") as mqty1,"
                ' tlmqty1 is the main quantity of every method-1 row of the item in the period,
                ' across all vouchers. It is the starting point of the running pending balance on
                ' the first adjustment line.
                QrySTR = QrySTR & " (select sum(v1) from trackfinishgoods as ip where " & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & " " & _
                                  " and ip.method=1 " & dateFilter & ") as tlmqty1,"
                ' This sum covers both methods on the voucher and ignores dateFilter. The loop's
                ' balance is held in a local variable of the same name, not in this column.
                QrySTR = QrySTR & " (select sum(v1) from trackfinishgoods as ip where" & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & ") as pmqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "

                QrySTR = QrySTR & " (select sum(v2)*-1 from trackfinishgoods as ip where" & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode" & _
                          " and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=2 " & dateFilter & ") as aqty1,"
                ' The alternate total ordered quantity covers every voucher of the item, exactly
                ' like tlmqty1 does for the main unit.
                QrySTR = QrySTR & " (select sum(v2) from trackfinishgoods as ip where " & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & " " & _
                                  " and ip.method=1 " & dateFilter & ") as tlaqty1,"
                QrySTR = QrySTR & " (select sum(v2) from trackfinishgoods as ip where" & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & ") as paqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "

                QrySTR = QrySTR & " (select sum(v3)*-1 from trackfinishgoods as ip where" & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode" & _
                          " and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=2 " & dateFilter & ") as sqty1,"
                ' The sub total ordered quantity from v3 becomes tlSQty in the loop and starts the
                ' sub balance.
                QrySTR = QrySTR & " (select sum(v3) from trackfinishgoods as ip where " & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & " " & _
                                  " and ip.method=1 " & dateFilter & ") as tlsqty1,"
                QrySTR = QrySTR & " (select sum(v3) from trackfinishgoods as ip where" & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & ") as psqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit modes repeat the same three adjustment sums on the chosen column,
                ' under the names qty1, tlqty1 and pqty1.
                QrySTR = QrySTR & " (select sum(v1)*-1 from trackfinishgoods as ip where" & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode" & _
                          " and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=2 " & dateFilter & ") as qty1,"
                QrySTR = QrySTR & " (select sum(v1) from trackfinishgoods as ip where " & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & " " & _
                                  " and ip.method=1 " & dateFilter & ") as tlqty1,"
                QrySTR = QrySTR & " (select sum(v1) from trackfinishgoods as ip where" & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & ") as pqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                QrySTR = QrySTR & " (select sum(v2)*-1 from trackfinishgoods as ip where" & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode" & _
                          " and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=2 " & dateFilter & ") as qty1,"
                QrySTR = QrySTR & " (select sum(v2) from trackfinishgoods as ip where " & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & " " & _
                                  " and ip.method=1 " & dateFilter & ") as tlqty1,"
                QrySTR = QrySTR & " (select sum(v2) from trackfinishgoods as ip where" & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & ") as pqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                QrySTR = QrySTR & " (select sum(v3)*-1 from trackfinishgoods as ip where" & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode" & _
                          " and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=2 " & dateFilter & ") as qty1,"
                QrySTR = QrySTR & " (select sum(v3) from trackfinishgoods as ip where " & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & " " & _
                                  " and ip.method=1 " & dateFilter & ") as tlqty1,"
                QrySTR = QrySTR & " (select sum(v3) from trackfinishgoods as ip where" & _
                                  " ip.rectype = " & recTypeSql & " " & _
                                  " and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & _
                                  " and ip.vchtype<>0 " & _
                                  "    and ip.refcode=" & refCodeSql & ") as pqty1,"
                QrySTR = QrySTR & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            QrySTR = QrySTR & " (select sum(v11)*-1 from trackfinishgoods as ip where" & _
                          " ip.rectype = " & recTypeSql & " " & _
                          " and ip.itemcode=trackfinishgoods.itemcode" & _
                          " and ip.vchcode=trackfinishgoods.vchcode " & _
                          " and ip.vchtype<>0 " & _
                          "    and ip.refcode=" & refCodeSql & " " & _
                          " and ip.method=2 " & dateFilter & ") as amt,"
            ' tlamt is the item's total order amount in the period across all vouchers. Divided by
            ' the matching total ordered quantity, it gives the price shown on adjustment lines.
            QrySTR = QrySTR & " (select sum(v11) from trackfinishgoods as ip where " & _
                                 " ip.rectype = " & recTypeSql & " " & _
                                 " and ip.itemcode=trackfinishgoods.itemcode " & _
                                 " and ip.vchtype<>0 " & _
                                 "    and ip.refcode=" & refCodeSql & " " & _
                                 " and ip.method=1 " & dateFilter & ") as tlamt"
            ' Adjustment lines are filtered on their own date by the same Due or voucher-date rule
            ' as order lines.
            If ReportFilters(5) = "Due" Then
                QrySTR = QrySTR & "  from trackfinishgoods where" & _
                   " method=2 and rectype = " & recTypeSql & " " & _
                   " and duedate>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & _
                   "  and duedate<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
            Else
                QrySTR = QrySTR & "  from trackfinishgoods where" & _
                          " method=2 and rectype = " & recTypeSql & _
                          " and dated>=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & _
                          "  and dated<=" & GetSqlDate1(CDate(ReportFilters(4)), 0, False) & ""
            End If
            QrySTR = QrySTR & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            QrySTR = QrySTR & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""
            QrySTR = QrySTR & " and jobid = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & refCodeSql & "  and rectype = " & recTypeSql & ""
            ' This ORDER BY applies to the whole union. Lines come by date, then job id, then
            ' method, so on any one date the order lines come before the adjustment lines. Each
            ' adjustment line builds on the balance left by the one before it, so this order fixes
            ' the pending figures.
            QrySTR = QrySTR & " group by dated,refcode,jobid,duedate,itemcode,method,partycode,seriescode,vchcode,processcode,vchno,vchtype order by dated,jobid,method"

            ' rQty1, pmqty1, paqty1 and psqty1 hold the running pending balances for the single,
            ' main, alternate and sub units. pqty, mqty, aaque and asque stay 0 until the first
            ' adjustment line starts their balance, and are 1 after that.
            Dim rQty1 As Double = 0
            Dim pqty As Double = 0
            Dim nbal As Double = 0
            Dim tlQty As Double = 0
            Dim tlamt1 As Double = 0
            Dim amt As Double = 0
            Dim pmqty1 As Double = 0
            Dim mqty As Double = 0
            Dim tlMQty As Double = 0
            Dim paqty1 As Double = 0
            Dim aaque As Double = 0
            Dim anbal As Double = 0
            Dim tlAQty As Double = 0
            Dim psqty1 As Double = 0
            Dim asque As Double = 0
            Dim snbal As Double = 0
            Dim tlSQty As Double = 0
            Dim rsCnt As New ADODB.Recordset
            ' RunSqlQueryReturn runs the text with argument 1 and returns an ADODB recordset that
            ' is read front to back. The loop assigns negated values back into some of its
            ' quantity fields.
            rsCnt = QueryExecutor.RunSqlQueryReturn(QrySTR, 1)
            tmpCnt = 1
            While rsCnt.EOF = False
                ' reportAbort is checked before each record. This method itself only ever sets the
                ' flag True, so a True flag on entry leaves the list with headers and no rows.
                If AppGlobals.reportAbort = True Then Exit While
                ' Progress is a percentage of the record count. With 200 records, the 50th record
                ' sets 50 / 200 * 100 = 25.
                PrgressBar.Value = (tmpCnt / rsCnt.RecordCount) * 100
                tmpCnt = tmpCnt + 1
                ' Blanking slots 0 to 37 covers all 23 cells of the widest layout.
                rowItems(0) = ""
                rowItems(1) = ""
                rowItems(2) = ""
                rowItems(3) = ""
                rowItems(4) = ""
                rowItems(5) = ""
                rowItems(6) = ""
                rowItems(7) = ""
                rowItems(8) = ""
                rowItems(9) = ""
                rowItems(10) = ""
                rowItems(11) = ""
                rowItems(12) = ""
                rowItems(13) = ""
                rowItems(14) = ""
                rowItems(15) = ""
                rowItems(16) = ""
                rowItems(17) = ""
                rowItems(18) = ""
                rowItems(19) = ""
                rowItems(20) = ""
                rowItems(21) = ""
                rowItems(22) = ""
                rowItems(23) = ""
                rowItems(24) = ""
                rowItems(25) = ""
                rowItems(26) = ""
                rowItems(27) = ""
                rowItems(28) = ""
                rowItems(29) = ""
                rowItems(30) = ""
                rowItems(31) = ""
                rowItems(32) = ""
                rowItems(33) = ""
                rowItems(34) = ""
                rowItems(35) = ""
                rowItems(36) = ""
                rowItems(37) = ""
                ' colCnt walks the cells in the order the columns were added and also serves as
                ' the footer index. A cell and its total therefore always share the same position.
                Dim colCnt As Integer = 0
                ' Method 1 is an order line: it shows the ordered quantity per unit and leaves the
                ' adjusted and pending cells blank.
                If rsCnt.Fields("method").Value = 1 Then
                    ' amt is kept non-negative. A null sum (no matching tracking rows) becomes 0,
                    ' and a negative sum becomes its absolute value.
                    If IsDBNull(rsCnt.Fields("amt").Value) Then
                        amt = 0
                    Else
                        If rsCnt.Fields("amt").Value < 0 Then
                            amt = CDbl(rsCnt.Fields("amt").Value * -1)
                        Else
                            amt = CDbl(rsCnt.Fields("amt").Value)
                        End If
                    End If
                    ' The Ref. No. column shows the job id.
                    rowItems(colCnt) = rsCnt.Fields("jobid").Value
                    colCnt = colCnt + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_Accounting Then
                        rowItems(colCnt) = GetReportDateFormat(rsCnt.Fields("dated").Value)
                    Else
                        rowItems(colCnt) = Format(rsCnt.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    colCnt = colCnt + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_Accounting Then
                        rowItems(colCnt) = GetReportDateFormat(rsCnt.Fields("duedate").Value)
                    Else
                        rowItems(colCnt) = Format(rsCnt.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    colCnt = colCnt + 1
                    rowItems(colCnt) = Trim(rsCnt.Fields("vchno").Value)
                    colCnt = colCnt + 1
                    ' Vchtype2ShortName and MasterCode2Name turn the voucher type and the process
                    ' code into the Type and Process cells.
                    rowItems(colCnt) = MasterData.Vchtype2ShortName(rsCnt.Fields("vchtype").Value)
                    colCnt = colCnt + 1
                    rowItems(colCnt) = (rsCnt.Fields("pname").Value)
                    colCnt = colCnt + 1

                    rowItems(colCnt) = MasterData.MasterCode2Name(rsCnt.Fields("processcode").Value)
                    colCnt = colCnt + 1

                    If ReportFilters(6) = "All" Then
                        rowItems(colCnt) = rsCnt.Fields("munit").Value
                        colCnt = colCnt + 1
                        ' This is the Main Ord. Qty total at index 8. A blank slot first becomes
                        ' "0". The string and the Double then add numerically, so 40 and 25 give
                        ' 65, and the sum is stored back through modGetQtyPercision with 2.
                        rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                        Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("mqty1").Value), 2)
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        If ReportFilters(7) = "Y" Then
                            ' The price on an order line is the voucher amount divided by this
                            ' unit's ordered quantity, so an amount of 500 over 20 main units
                            ' gives 25. The same amt is divided by the alternate and sub
                            ' quantities below.
                            rowItems(colCnt) = modGetQtyPercision(amt / rsCnt.Fields("mqty1").Value, 2)
                            colCnt = colCnt + 1
                        End If
                        rowItems(colCnt) = rsCnt.Fields("aunit").Value
                        colCnt = colCnt + 1
                        rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                        Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("aqty1").Value), 2)
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        If ReportFilters(7) = "Y" Then
                            rowItems(colCnt) = modGetQtyPercision(amt / rsCnt.Fields("aqty1").Value, 2)
                            colCnt = colCnt + 1
                        End If
                        rowItems(colCnt) = rsCnt.Fields("sunit").Value
                        colCnt = colCnt + 1
                        rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                        Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("sqty1").Value), 2)
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        If ReportFilters(7) = "Y" Then
                            rowItems(colCnt) = modGetQtyPercision(amt / rsCnt.Fields("sqty1").Value, 2)
                            colCnt = colCnt + 1

                            ' The Amount cell at index 22 takes the voucher amount. It adds that
                            ' amount to the same footer slot that adjustment lines fill with their
                            ' pending value.
                            rowItems(colCnt) = modGetQtyPercision(amt, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + amt, 2)
                            colCnt = colCnt + 1
                        End If
                    Else

                        rowItems(colCnt) = rsCnt.Fields("unit").Value
                        colCnt = colCnt + 1
                        ' In single-unit mode the ordered quantity sits at index 8 with its total,
                        ' and Price and Amount follow at 11 and 12 after the two blank cells.
                        rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                        Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("qty1").Value), 2)
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        If ReportFilters(7) = "Y" Then
                            rowItems(colCnt) = modGetQtyPercision(amt / rsCnt.Fields("qty1").Value, 2)
                            colCnt = colCnt + 1

                            rowItems(colCnt) = modGetQtyPercision(amt, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + amt, 2)
                            colCnt = colCnt + 1
                        End If

                    End If


                    ' The Tag carries vchcode, series and vchtype, each followed by a semicolon.
                    ' Adjustment lines use the same layout.
                    Dim LVI As New ListViewItem(rowItems)
                    LVI.Tag = rsCnt.Fields("vchcode").Value & ";" & rsCnt.Fields("series").Value & ";" & rsCnt.Fields("vchtype").Value & ";"
                    MastList.Items.Add(LVI)
                Else
                    ' Method 2 is an adjustment line. tlamt1 takes the absolute total order amount
                    ' of the item, or 0 when no order rows match.
                    If IsDBNull(rsCnt.Fields("tlamt").Value) Then
                        tlamt1 = 0
                    Else
                        If rsCnt.Fields("tlamt").Value < 0 Then
                            tlamt1 = CDbl(rsCnt.Fields("tlamt").Value * -1)
                        Else
                            tlamt1 = CDbl(rsCnt.Fields("tlamt").Value)
                        End If
                    End If

                    ' colCnt is still 0 here, so the leading cells fill indexes 0 to 6 exactly as
                    ' they do on order lines.
                    rowItems(colCnt) = rsCnt.Fields("jobid").Value
                    colCnt = colCnt + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_Accounting Then
                        rowItems(colCnt) = GetReportDateFormat(rsCnt.Fields("dated").Value)
                    Else
                        rowItems(colCnt) = Format(rsCnt.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    colCnt = colCnt + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_Accounting Then
                        rowItems(colCnt) = GetReportDateFormat(rsCnt.Fields("duedate").Value)
                    Else
                        rowItems(colCnt) = Format(rsCnt.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    colCnt = colCnt + 1

                    rowItems(colCnt) = Trim(rsCnt.Fields("vchno").Value)
                    colCnt = colCnt + 1
                    rowItems(colCnt) = MasterData.Vchtype2ShortName(rsCnt.Fields("vchtype").Value)
                    colCnt = colCnt + 1
                    rowItems(colCnt) = rsCnt.Fields("pname").Value
                    colCnt = colCnt + 1

                    rowItems(colCnt) = MasterData.MasterCode2Name(rsCnt.Fields("processcode").Value)
                    colCnt = colCnt + 1


                    If ReportFilters(6) = "All" Then
                        rowItems(colCnt) = rsCnt.Fields("munit").Value
                        colCnt = colCnt + 1
                        ' The ordered quantity cell stays blank on adjustment lines.
                        rowItems(colCnt) = ""

                        colCnt = colCnt + 1
                        ' The Adj. Qty cell and its footer take the absolute value of the negated
                        ' method-2 sum. The footer therefore adds magnitudes whatever sign was
                        ' stored.
                        If rsCnt.Fields("mqty1").Value < 0 Then
                            rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("mqty1").Value * -1), 2)
                            colCnt = colCnt + 1
                        Else
                            rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("mqty1").Value), 2)
                            colCnt = colCnt + 1
                        End If

                        ' A null item total, meaning no order rows in the period, counts as 0.
                        If IsDBNull(rsCnt.Fields("tlmqty1").Value) Then
                            tlMQty = 0
                        Else
                            tlMQty = rsCnt.Fields("tlmqty1").Value
                        End If
                        ' The field is negated back inside the recordset, so it holds the raw
                        ' method-2 sum again for the balance below.
                        rsCnt.Fields("mqty1").Value = rsCnt.Fields("mqty1").Value * -1

                        ' Worked example: tlmqty1 is 100 and the first adjustment's method-2 rows
                        ' sum to -30. mqty1 arrives as 30, shows 30 adjusted, flips to -30, and
                        ' the pending becomes 70. A second adjustment summing to -20 continues
                        ' from 70 rather than from the total, and leaves 50.
                        If mqty = 0 Then
                            pmqty1 = tlMQty + rsCnt.Fields("mqty1").Value
                            mqty = 1

                        Else
                            nbal = pmqty1 + rsCnt.Fields("mqty1").Value
                            pmqty1 = nbal
                        End If
                        ' The pending cell shows the size of the balance. pmqty1 keeps its sign
                        ' for the next line and for the Amount cell below.
                        If pmqty1 < 0 Then
                            rowItems(colCnt) = modGetQtyPercision(pmqty1 * -1, 2)
                            colCnt = colCnt + 1
                        Else
                            rowItems(colCnt) = modGetQtyPercision(pmqty1, 2)
                            colCnt = colCnt + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The price on an adjustment line is the item's average order price,
                            ' not this voucher's own: tlamt1 of 5000 over tlMQty of 100 shows 50.
                            rowItems(colCnt) = modGetQtyPercision(tlamt1 / tlMQty, 2)
                            colCnt = colCnt + 1
                        End If
                        rowItems(colCnt) = rsCnt.Fields("aunit").Value
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        If rsCnt.Fields("aqty1").Value < 0 Then
                            rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("aqty1").Value * -1), 2)
                            colCnt = colCnt + 1
                        Else
                            rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("aqty1").Value), 2)
                            colCnt = colCnt + 1
                        End If

                        ' The alternate balance follows the same rule as the main one: start from
                        ' tlAQty on the first adjustment line, then carry forward, with aaque as
                        ' the flag.
                        If IsDBNull(rsCnt.Fields("tlaqty1").Value) Then
                            tlAQty = 0
                        Else
                            tlAQty = rsCnt.Fields("tlaqty1").Value
                        End If
                        rsCnt.Fields("aqty1").Value = rsCnt.Fields("aqty1").Value * -1
                        If aaque = 0 Then
                            paqty1 = tlAQty + rsCnt.Fields("aqty1").Value
                            aaque = 1

                        Else
                            anbal = paqty1 + rsCnt.Fields("aqty1").Value
                            paqty1 = anbal
                        End If
                        ' As on the main-unit path, only the displayed alternate balance is made
                        ' positive. paqty1 keeps its sign for the next row.
                        If paqty1 < 0 Then
                            rowItems(colCnt) = modGetQtyPercision(paqty1 * -1, 2)
                            colCnt = colCnt + 1
                        Else
                            rowItems(colCnt) = modGetQtyPercision(paqty1, 2)
                            colCnt = colCnt + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            rowItems(colCnt) = modGetQtyPercision(tlamt1 / tlAQty, 2)
                            colCnt = colCnt + 1
                        End If

                        rowItems(colCnt) = rsCnt.Fields("sunit").Value
                        colCnt = colCnt + 1
                        rowItems(colCnt) = ""
                        colCnt = colCnt + 1
                        If rsCnt.Fields("sqty1").Value < 0 Then
                            rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("sqty1").Value * -1), 2)
                            colCnt = colCnt + 1
                        Else
                            rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("sqty1").Value), 2)
                            colCnt = colCnt + 1
                        End If

                        ' The sub balance follows the same rule with tlSQty and the asque flag.
                        If IsDBNull(rsCnt.Fields("tlsqty1").Value) Then
                            tlSQty = 0
                        Else
                            tlSQty = rsCnt.Fields("tlsqty1").Value
                        End If
                        rsCnt.Fields("sqty1").Value = rsCnt.Fields("sqty1").Value * -1
                        If asque = 0 Then
                            psqty1 = tlSQty + rsCnt.Fields("sqty1").Value
                            asque = 1

                        Else
                            snbal = psqty1 + rsCnt.Fields("sqty1").Value
                            psqty1 = snbal
                        End If
                        ' As with the alternate unit, only the displayed sub balance is made
                        ' positive.
                        If psqty1 < 0 Then
                            rowItems(colCnt) = modGetQtyPercision(psqty1 * -1, 2)
                            colCnt = colCnt + 1
                        Else
                            rowItems(colCnt) = modGetQtyPercision(psqty1, 2)
                            colCnt = colCnt + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            rowItems(colCnt) = modGetQtyPercision(tlamt1 / tlSQty, 2)
                            colCnt = colCnt + 1
                            ' The Amount cell values the main pending balance at the main average
                            ' price and keeps its sign: a price of 50 and pmqty1 of 70 give 3500,
                            ' which is added to the index-22 footer. The alternate and sub
                            ' balances do not enter the amount.
                            rowItems(colCnt) = modGetQtyPercision(((tlamt1 / tlMQty) * pmqty1), 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl((tlamt1 / tlMQty) * pmqty1), 2)
                            colCnt = colCnt + 1
                        End If
                    Else
                        ' The single-unit adjustment line has the same shape, reading unit, qty1,
                        ' tlqty1 and tlamt for whichever column the query chose.
                        rowItems(colCnt) = rsCnt.Fields("unit").Value
                        colCnt = colCnt + 1

                        rowItems(colCnt) = ""

                        colCnt = colCnt + 1
                        ' The adjusted cell and its footer at index 9 get the magnitude of the
                        ' negated method-2 sum.
                        If rsCnt.Fields("qty1").Value < 0 Then
                            rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("qty1").Value * -1), 2)
                            colCnt = colCnt + 1
                        Else
                            rowItems(colCnt) = modGetQtyPercision(rsCnt.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl(rsCnt.Fields("qty1").Value), 2)
                            colCnt = colCnt + 1
                        End If

                        ' A null total ordered quantity counts as 0 and then starts the balance
                        ' from the adjustment alone.
                        If IsDBNull(rsCnt.Fields("tlqty1").Value) Then
                            tlQty = 0
                        Else
                            tlQty = rsCnt.Fields("tlqty1").Value
                        End If
                        rsCnt.Fields("qty1").Value = rsCnt.Fields("qty1").Value * -1
                        ' pqty starts rQty1 from tlQty on the first adjustment line and carries it
                        ' forward afterwards, as on the main-unit path.
                        If pqty = 0 Then
                            rQty1 = tlQty + rsCnt.Fields("qty1").Value
                            pqty = 1
                        Else
                            nbal = rQty1 + rsCnt.Fields("qty1").Value
                            rQty1 = nbal
                        End If
                        ' Only the displayed balance is made positive. rQty1 keeps its sign for
                        ' the next row and the amount.
                        If rQty1 < 0 Then
                            rowItems(colCnt) = modGetQtyPercision(rQty1 * -1, 2)

                            colCnt = colCnt + 1
                        Else
                            rowItems(colCnt) = modGetQtyPercision(rQty1, 2)
                            colCnt = colCnt + 1
                        End If

                        If ReportFilters(7) = "Y" Then

                            ' The price is the item's average order price, for example tlamt1 of
                            ' 1200 over tlQty of 60 gives 20.
                            rowItems(colCnt) = modGetQtyPercision(tlamt1 / tlQty, 2)
                            colCnt = colCnt + 1
                            ' The amount is that price times the signed pending balance: with
                            ' rQty1 at 45 and a price of 20 it is 900, which is added to the
                            ' footer at index 12.
                            rowItems(colCnt) = modGetQtyPercision(((tlamt1 / tlQty) * rQty1), 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = CStr(0)
                            Throw_Total_Footer(colCnt) = modGetQtyPercision(Throw_Total_Footer(colCnt) + CDbl((tlamt1 / tlQty) * rQty1), 2)
                            colCnt = colCnt + 1
                        End If
                    End If
                    Dim LVI As New ListViewItem(rowItems)
                    LVI.Tag = rsCnt.Fields("vchcode").Value & ";" & rsCnt.Fields("series").Value & ";" & rsCnt.Fields("vchtype").Value & ";"
                    MastList.Items.Add(LVI)
                End If
                ' The cursor moves only after the line has been added, and an abort exits the loop
                ' before the next record is read.
                rsCnt.MoveNext()
            End While
            ' Leaving the loop through the abort check still reaches this Close.
            rsCnt.Close()
        End If
        ' These view settings and the flag and progress-bar updates below run on both branches,
        ' including a skipped refresh.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags end True, so this method's loop would stop at once on a later call unless
        ' reportAbort is set False before that call.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form repaint the hidden progress bar and the filled list before the
        ' method returns.
        Application.DoEvents()
        Exit Sub
    End Sub

End Class
