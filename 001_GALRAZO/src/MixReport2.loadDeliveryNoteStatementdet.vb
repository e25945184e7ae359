' Fills a ListView with the delivery note adjustment details for one party, item and reference
' code, with optional per-MC filtering, over a date range. All filter values come by position from
' ReportFilters and are placed straight into one SQL string. Each row's quantities and its share
' of an amount are written to column slots, and running totals for the same slots go into
' Throw_Total_Footer. ReportReload is kept between calls, so a call made with Refresh checked
' after a load stops the report instead of reloading it. Both paths end at one label that closes
' the recordset, sets the view and hides the progress bar.
Partial Public Class MixReport2

    Public Sub loadDeliveryNoteStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rCnt As Integer
        ' Before Excuting The Query of report Check Refresh Recorrd is True Then Exit 
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents() 'Now refresh the screen

            ' The jump skips the query, so rsGetDeliveryNotes is still Nothing when the cleanup
            ' label is reached. The Nothing check there allows for this.
            GoTo foundTotals
        Else
            ' Marking the report as loaded makes the next call with Refresh checked act as a stop.
            ReportReload = True
        End If
        Dim RamountOut As Double = 0
        Dim RamountIn As Double = 0

        'DELIVERY NOTE STATEMENT DETAIL
        LableHading.Text = "Delivery Note Statement - Adjustment Details"
        ' The items and the columns are both cleared because the column set changes with the unit
        ' and amount filters.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The header labels, footer labels and totals array are handed over before any of them is
        ' filled with new values below.
        Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The column order sets the slot indexes used in the loop. Date, party and Adj. By take 0
        ' to 2. The quantities take 3 to 5 when the unit is "All", or only 3 otherwise. Adj. Amt.
        ' and Remarks follow in the next free slots.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
        If ReportFilters.Item(8) = "All" Then
            MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
        End If
        ' Filter item 9 equal to "Y" adds the amount column. The loop writes an amount slot only
        ' under the same test, so the columns and the data stay aligned.
        If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

        ' Filter item 8 is the unit choice, item 1 the item name, and items 5 and 6 the from and
        ' to dates.
        Lbl_Header2.Text = "Unit : " & ReportFilters.Item(8)
        Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
        ' The header shows dates through StrFromDate when the company date type is ADDateType, and
        ' as dd-MM-yyyy otherwise. Each row's date uses the same rule.
        If AppGlobals.Comp_CompanyDateType = ADDateType Then
            Lbl_Header5.Text = "From : " & StrFromDate(ReportFilters.Item(5)) & " To : " & StrFromDate(ReportFilters.Item(6))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
        End If
        ' Filter item 2 set to "Y" means a single MC, named in item 3, was chosen. The same flag
        ' picks the query branch below.
        If ReportFilters.Item(2) = "Y" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(3)
        Else
            Lbl_Header3.Text = "All MCs"
        End If

        ' The buffer has 41 slots, but only slots 0 to 15 are reset for each row. No branch writes
        ' past slot 7.
        Dim SelectedColumnsdata(40) As String
        Dim LastVchcode As Long = -1
        Dim newRow As ListViewItem
        Dim lastledseries As Long = -1
        Dim LastGodCode As Long = -1
        Dim ColumnCounter As Integer
        Dim strt As String
        Dim rsGetDeliveryNotes As ADODB.Recordset
        ' Filter item 7 is placed in the SQL as the name of the master1 column read for the party
        ' name. The series comes from tran1 for the row's voucher.
        strt = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,mccode,partycode,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
        ' With a single MC, every subquery and the outer filter use that one MC code. The MC, item
        ' and party names are turned into codes by MasterName2Code.
        If ReportFilters.Item(2) = "Y" Then
            If ReportFilters.Item(8) = "All" Then
                ' These sums cover only the rows of the current voucher: vchtype other than 11 and
                ' method 2. They give the adjusted quantity shown for that voucher.
                strt = strt + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as mqty1,"
                strt = strt + " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as aqty1,"
                strt = strt + " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as sqty1,"
                ' These totals are not tied to the voucher. They add up every vchtype 11, method 1
                ' row for the same reference, item, party and MC, and later serve as the divisor
                ' when the amount is shared out.
                strt = strt + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tmqty1,"
                strt = strt + " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as taqty1,"
                strt = strt + " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tsqty1"
            ElseIf ReportFilters.Item(8) = "Main" Then
                strt = strt + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as qty1,"
                strt = strt + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tqty1"
            ElseIf ReportFilters.Item(8) = "Alternate" Then
                strt = strt + " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as qty1,"
                strt = strt + " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tqty1"
            ElseIf ReportFilters.Item(8) = "Sub" Then
                strt = strt + " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as qty1,"
                strt = strt + " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tqty1"
            End If
            ' This is the total amount over the same vchtype 11, method 1 rows counted in the
            ' totals above. The loop splits it in proportion to each voucher's quantity.
            strt = strt + ",(select sum(amount) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & " and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as amt"
            ' The outer rows are limited to rectype 6 for the chosen reference code (filter item
            ' 4), item, party and MC, with both dates included.
            strt = strt + "  from vchitemref where refcode=" & ReportFilters.Item(4) & " and rectype in(6) and  dated>=" & FromDate(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & FromDate(CDate(ReportFilters.Item(6)), 0, False) & " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "" & " and mccode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & ""
        Else

            ' With no MC chosen, each subquery matches the MC code of the outer row itself. Totals
            ' and amounts are then worked out separately for each MC present.
            If ReportFilters.Item(8) = "All" Then
                strt = strt + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as mqty1,"
                strt = strt + " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as aqty1,"
                strt = strt + " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as sqty1,"
                strt = strt + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tmqty1,"
                strt = strt + " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as taqty1,"
                strt = strt + " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tsqty1"
            ElseIf ReportFilters.Item(8) = "Main" Then
                strt = strt + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as qty1,"
                strt = strt + " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tqty1"
            ElseIf ReportFilters.Item(8) = "Alternate" Then
                strt = strt + " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as qty1,"
                strt = strt + " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tqty1"
            ElseIf ReportFilters.Item(8) = "Sub" Then
                strt = strt + " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2) as qty1,"
                strt = strt + " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as tqty1"
            End If
            strt = strt + ",(select sum(amount) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1) as amt"
            ' With no MC chosen, the outer query has no MC filter, so rows for every MC are
            ' listed.
            strt = strt + "  from vchitemref where refcode=" & ReportFilters.Item(4) & " and rectype in(6) and  dated>=" & FromDate(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & FromDate(CDate(ReportFilters.Item(6)), 0, False) & " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
        End If
        ' Grouping turns rows that agree on all these columns into a single report line. The
        ' subqueries in the select list use only grouped columns.
        strt = strt & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,mccode,partycode"
        ' Rows appear in date order, then by voucher code, so one voucher's lines stay together.
        strt = strt & " order by dated,vchcode,vchno,refcode"
        rsGetDeliveryNotes = New ADODB.Recordset
        rsGetDeliveryNotes = QueryExecutor.RunSqlQueryReturn(strt, 1)
        ' The counter starts at 1, so the first row already moves the progress bar.
        rCnt = 1
        While Not rsGetDeliveryNotes.EOF
            ' A stop raised during the load jumps to the cleanup label, and the rows added so far
            ' stay in the list.
            If AppGlobals.reportAbort = True Then
                GoTo foundTotals
            End If
            ' The value is the percentage of rows read. For example, row 3 of 12 gives 25.
            PrgressBar.Value = (rCnt / rsGetDeliveryNotes.RecordCount) * 100
            rCnt += 1
            ' The amount is reset for each row. A row with a null quantity therefore shows 0
            ' rather than the previous row's amount.
            RamountOut = 0

            ' Resetting the slots keeps cells skipped by a null check from showing the previous
            ' row's values.
            SelectedColumnsdata(0) = ""
            SelectedColumnsdata(1) = ""
            SelectedColumnsdata(2) = ""
            SelectedColumnsdata(3) = ""
            SelectedColumnsdata(4) = ""
            SelectedColumnsdata(5) = ""
            SelectedColumnsdata(6) = ""
            SelectedColumnsdata(7) = ""
            SelectedColumnsdata(8) = ""
            SelectedColumnsdata(9) = ""
            SelectedColumnsdata(10) = ""
            SelectedColumnsdata(11) = ""
            SelectedColumnsdata(12) = ""
            SelectedColumnsdata(13) = ""
            SelectedColumnsdata(14) = ""
            SelectedColumnsdata(15) = ""
            ColumnCounter = 0
            If AppGlobals.Comp_CompanyDateType = ADDateType Then
                SelectedColumnsdata(ColumnCounter) = StrFromDate(rsGetDeliveryNotes.Fields("dated").Value)
            Else
                SelectedColumnsdata(ColumnCounter) = Format(rsGetDeliveryNotes.Fields("dated").Value, "dd-MM-yyyy")
            End If

            ColumnCounter += 1
            SelectedColumnsdata(ColumnCounter) = rsGetDeliveryNotes.Fields("pname").Value
            ColumnCounter += 1
            ' The Adj. By column joins the trimmed voucher number and the short name of the
            ' voucher type with a slash.
            SelectedColumnsdata(ColumnCounter) = Trim(rsGetDeliveryNotes.Fields("vchno").Value) + "/" & MasterData.Vchtype2ShortName(rsGetDeliveryNotes.Fields("vchtype").Value)
            ColumnCounter += 1
            If ReportFilters.Item(8) = "All" Then
                ' A null sum means the voucher has no matching adjustment rows in that unit. The
                ' cell stays blank and the footer total is left unchanged.
                If IsDBNull(rsGetDeliveryNotes.Fields("mqty1").Value) = False Then
                    ' The sign is flipped for display, so a stored -4 is shown as 4, and the same
                    ' flipped value is added to the total.
                    SelectedColumnsdata(ColumnCounter) = RoundValue(rsGetDeliveryNotes.Fields("mqty1").Value * (-1), 2)
                    ' A blank footer slot is set to 0 first, so the addition below works on a
                    ' number and not on an empty string.
                    If Len(Trim(Throw_Total_Footer(ColumnCounter))) = 0 Then Throw_Total_Footer(ColumnCounter) = 0
                    Throw_Total_Footer(ColumnCounter) = RoundValue(Throw_Total_Footer(ColumnCounter) + CDbl(rsGetDeliveryNotes.Fields("mqty1").Value * (-1)), 2)
                End If
                ColumnCounter += 1
                If IsDBNull(rsGetDeliveryNotes.Fields("aqty1").Value) = False Then
                    SelectedColumnsdata(ColumnCounter) = RoundValue(rsGetDeliveryNotes.Fields("aqty1").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnCounter))) = 0 Then Throw_Total_Footer(ColumnCounter) = 0
                    Throw_Total_Footer(ColumnCounter) = RoundValue(Throw_Total_Footer(ColumnCounter) + CDbl(rsGetDeliveryNotes.Fields("aqty1").Value * (-1)), 2)
                End If
                ColumnCounter += 1
                If IsDBNull(rsGetDeliveryNotes.Fields("sqty1").Value) = False Then
                    SelectedColumnsdata(ColumnCounter) = RoundValue(rsGetDeliveryNotes.Fields("sqty1").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnCounter))) = 0 Then Throw_Total_Footer(ColumnCounter) = 0
                    Throw_Total_Footer(ColumnCounter) = RoundValue(Throw_Total_Footer(ColumnCounter) + CDbl(rsGetDeliveryNotes.Fields("sqty1").Value * (-1)), 2)
                End If
                ' The counter now points at slot 6, the amount slot when the unit is "All".
                ColumnCounter += 1
                ' Under "All", the amount share is worked out from the main quantity only. The
                ' alternate and sub quantities do not affect it.
                If IsDBNull(rsGetDeliveryNotes.Fields("mqty1").Value) = False Then
                    ' The share is amt divided by tmqty1, times this voucher's mqty1. For example,
                    ' amt 1000, tmqty1 50 and mqty1 -10 give -200.
                    RamountOut = (rsGetDeliveryNotes.Fields("amt").Value / rsGetDeliveryNotes.Fields("tmqty1").Value) * rsGetDeliveryNotes.Fields("mqty1").Value
                End If
            Else
                If IsDBNull(rsGetDeliveryNotes.Fields("qty1").Value) = False Then
                    SelectedColumnsdata(ColumnCounter) = RoundValue(rsGetDeliveryNotes.Fields("qty1").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnCounter))) = 0 Then Throw_Total_Footer(ColumnCounter) = 0
                    Throw_Total_Footer(ColumnCounter) = RoundValue(Throw_Total_Footer(ColumnCounter) + CDbl(rsGetDeliveryNotes.Fields("qty1").Value * (-1)), 2)
                    ' The share follows the same rule with the single-unit fields. For example,
                    ' amt 600, tqty1 30 and qty1 -6 give -120.
                    RamountOut = (rsGetDeliveryNotes.Fields("amt").Value / rsGetDeliveryNotes.Fields("tqty1").Value) * rsGetDeliveryNotes.Fields("qty1").Value
                End If
                ' The counter now points at slot 4, the amount slot for a single unit.
                ColumnCounter += 1
            End If

            If ReportFilters.Item(9) = "Y" Then
                ' Both branches show and add the absolute value of the share, so -200 is shown as
                ' 200 and adds 200 to the column total.
                If RamountOut < 0 Then
                    SelectedColumnsdata(ColumnCounter) = RoundValue(RamountOut * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnCounter))) = 0 Then Throw_Total_Footer(ColumnCounter) = 0
                    Throw_Total_Footer(ColumnCounter) = RoundValue(Throw_Total_Footer(ColumnCounter) + (RamountOut * (-1)), 2)
                    ColumnCounter += 1
                Else
                    SelectedColumnsdata(ColumnCounter) = RoundValue(RamountOut, 2)
                    If Len(Trim(Throw_Total_Footer(ColumnCounter))) = 0 Then Throw_Total_Footer(ColumnCounter) = 0
                    Throw_Total_Footer(ColumnCounter) = RoundValue(Throw_Total_Footer(ColumnCounter) + RamountOut, 2)
                    ColumnCounter += 1
                End If
            End If
            ' The Remarks slot is always left blank.
            SelectedColumnsdata(ColumnCounter) = ""
            ColumnCounter += 1
            newRow = New ListViewItem(SelectedColumnsdata)
            ' The tag holds "vchcode;series;vchtype;" in that order, with a trailing separator.
            newRow.Tag = rsGetDeliveryNotes.Fields("vchcode").Value & ";" & rsGetDeliveryNotes.Fields("series").Value & ";" & rsGetDeliveryNotes.Fields("vchtype").Value & ";"
            MastList.Items.Add(newRow)

            rsGetDeliveryNotes.MoveNext()
        End While

' Both a stopped load and a finished load reach this point.
foundTotals:
        ' The recordset is closed only if it was created and is still open. On the stop path it
        ' was never created.
        If rsGetDeliveryNotes IsNot Nothing AndAlso rsGetDeliveryNotes.State = ADODB.ObjectStateEnum.adStateOpen Then rsGetDeliveryNotes.Close()
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The report key passed here picks the column fit for this report.
        Call ColumnToFit("DeliveryNoteStatementdet", MastList)
        ' Both flags are left True after every call. A later load adds rows only if reportAbort
        ' has been set back to False before the call, because the loop checks it before the first
        ' row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents() 'Now refresh the screen
    End Sub


End Class
