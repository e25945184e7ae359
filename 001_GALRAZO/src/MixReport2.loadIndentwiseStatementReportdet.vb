' Builds the pending indent wise statement detail view in a ListView. It resets the list and the
' header labels, adds columns to suit the unit mode and the amount option in ReportFilters, then
' runs one SQL union over vchitemref that covers method 1 and method 2 rows. Each returned record
' becomes one ListViewItem. Its quantities are split into requirement (non-negative) and
' adjustment (negative) columns, and running totals are kept as text in Throw_Total_Footer under
' the same column index. The ByRef ReportReload flag and the RefreshReport check box make a repeat
' call with refresh ticked raise the abort flags instead of reloading. ReportFilters slot 0 drives
' the item header and item code, 1 the MC name, 2 the reference code, 3 and 4 the date range, 5
' the unit mode and 6 the amount flag.
Partial Public Class MixReport2
    Public Sub loadIndentwiseStatementReportdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The refresh box is ticked and an earlier call already set ReportReload, so this call
        ' only signals an abort: tmpentercnt and reportAbort become True and the progress bar is
        ' hidden. The shared view settings after End If still run, but nothing is reloaded or
        ' cleared.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the ByRef flag here is what sends the next call with RefreshReport ticked
            ' into the abort branch above instead of a second load.
            ReportReload = True
            LableHading.Text = "Pending Indent Wise Statements Details"
            ' Both items and columns are cleared because the column set differs between unit
            ' modes; old columns left in place would shift the indexes that Itm and
            ' Throw_Total_Footer rely on.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Initialise_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Initialise_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' This order fixes the Itm index order used in the loop: 0 date, 1 voucher number, 2
            ' short voucher type, 3 item name, with the unit groups starting at index 4.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Center)
            ' In All mode three unit groups fill indexes 4 to 12 (unit, requirement, adjustment
            ' for main, alternate and sub); any other mode has one group at 4 to 6. Amount
            ' therefore lands at 13 or 7, with Remarks after it.
            If ReportFilters(5) = "All" Then
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Main Req. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Alt. Req. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Sub. Req. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Req. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If
            ' The Amount column exists only when slot 6 is exactly "Y"; the loop applies the same
            ' test, which keeps header and value positions in step.
            If ReportFilters(6) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            ' Remarks gets a header, but the loop never writes to it, so it shows the blank that
            ' was left in Itm for that index.
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

            Lbl_Header2.Text = "Unit : " & ReportFilters(5) & ""

            ' These string comparisons are case-sensitive, and slot 0 uses "ALL" while the unit
            ' mode in slot 5 uses "All". A value matching none of the four leaves Lbl_Header4
            ' untouched by this method.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters(2)
            End If
            Lbl_Header3.Text = "MC Name : " & ReportFilters(1)
            ' Header dates follow the company date type: GRegDate for Gregorian companies,
            ' otherwise CDate parsing followed by a dd-MM-yyyy format.
            If Comp_CompanyDateType = CompanyDateType_Gregorian Then
                Lbl_Header5.Text = "From : " & GRegDate(ReportFilters(3)) & " To : " & GRegDate(ReportFilters(4))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' Itm has 41 slots. The widest layout reaches index 14 (Remarks after Amount in All
            ' mode), so the loop only needs to blank slots 0 to 15 for each row.
            Dim Itm(40) As String
            Dim LvItm As ListViewItem
            Dim i As Integer
            Dim cnt As Long = -1
            Dim COrder As Long = -1
            ' Write_Value holds the rate (recamt divided by the quantity) from the latest
            ' non-negative row and is reused for the amount of negative rows. It starts at 0.
            Dim Write_Value As Double = 0
            Dim LastAltamt As Double = 0
            Dim LastSubamt As Double = 0
            Dim tmpstr As String
            Dim tmpDt As ADODB.Recordset
            Dim LastMainqty As Long
            Dim LastAltqty As Long

            ' First half of the union: method=1 rows of rectype 37 for the chosen item code, MC
            ' code and reference code within the date range, with name lookups for MC, bin,
            ' series, party and item. Filter values are concatenated directly into the SQL text,
            ' and the item and MC names are turned into codes by MasterName2Code with types 6 and
            ' 11.
            tmpstr = "select * from(select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ")as Iname,"
            ' The unit mode decides which sum columns exist. All gives recmqty1, recaqty1 and
            ' recsqty1 with munit, aunit and sunit. Main, Alternate and Sub each give one recqty1
            ' and unit, from Mainqty, AltQty or SubQty. The loop reads exactly these column names.
            If ReportFilters(5) = "All" Then
                ' The sum subqueries filter only on the report constants and not on the outer row,
                ' so every row of one union half carries the same sum for its method. The
                ' condition ip.vchtype<>0 leaves rows with voucher type 0 out of the sums.
                tmpstr = tmpstr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & ReportFilters(2) & ")as recmqty1,"
                ' The unit name comes from the item master's v1 field (v4 for alternate and v8 for
                ' sub further down), whose code is then looked up by name in master1.
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as munit, "

                tmpstr = tmpstr & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & ReportFilters(2) & ")as recaqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as aunit, "

                tmpstr = tmpstr & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & ReportFilters(2) & ")as recsqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(5) = "Main" Then
                tmpstr = tmpstr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & ReportFilters(2) & ")as recqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Alternate" Then
                tmpstr = tmpstr & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & ReportFilters(2) & ")as recqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Sub" Then
                tmpstr = tmpstr & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & ReportFilters(2) & ")as recqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            End If
            ' recamt is selected in every unit mode. It is the numerator of the rate computed in
            ' the loop and the value shown in the Amount column for non-negative rows.
            tmpstr = tmpstr & ",(select sum(amount) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37
            tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
            tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & ReportFilters(2) & ")as recamt"
            tmpstr = tmpstr & "  from vchitemref where method=1 and rectype = " & 37 & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and refcode=" & ReportFilters(2) & " "
            tmpstr = tmpstr & "  and dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
            tmpstr = tmpstr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
            ' The group by merges vchitemref lines that share voucher, reference, due date, date,
            ' bin, MC and party into one output row. The alias v names the derived table so the
            ' outer select * can read it.
            tmpstr = tmpstr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v "
            ' union all keeps every row from both halves, so a voucher present under both methods
            ' shows up twice.
            tmpstr = tmpstr & " union all "
            ' The second half repeats the first with method=2 in both the outer filter and each
            ' sum subquery. Its select list must match the first half in column count and order
            ' for the union to run, so any column added above must be added here too.
            tmpstr = tmpstr & " select * from(select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ")as Iname,"
            If ReportFilters(5) = "All" Then
                tmpstr = tmpstr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters(2) & ")as recmqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as munit, "
                tmpstr = tmpstr & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters(2) & ")as recaqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as aunit, "
                tmpstr = tmpstr & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "

                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters(2) & ")as recsqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(5) = "Main" Then
                tmpstr = tmpstr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "

                tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters(2) & ")as recqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Alternate" Then
                tmpstr = tmpstr & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters(2) & ")as recqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Sub" Then
                tmpstr = tmpstr & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
                tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
                tmpstr = tmpstr & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters(2) & ")as recqty1,"
                tmpstr = tmpstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            End If
            tmpstr = tmpstr & ",(select sum(amount) from vchitemref as ip where ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 37 & " "
            tmpstr = tmpstr & "  and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
            tmpstr = tmpstr & "  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & ReportFilters(2) & ")as recamt"
            tmpstr = tmpstr & "  from vchitemref where method=2 and rectype = " & 37 & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and mccode=" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and refcode=" & ReportFilters(2) & ""

            tmpstr = tmpstr & "  and dated>=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "  "
            tmpstr = tmpstr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
            tmpstr = tmpstr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v"

            tmpDt = New ADODB.Recordset
            ' The Recordset created with New is replaced by the one RunSqlQueryReturn returns.
            tmpDt = QueryExecutor.RunSqlQueryReturn(tmpstr, 1)
            Dim rowcnt As Integer
            rowcnt = 1
            LastMainqty = -1
            LastAltqty = -1
            ' Each iteration turns the current record into one ListView row and one round of
            ' footer additions, then moves to the next record.
            Do While tmpDt.EOF = False
                If AppGlobals.reportAbort = True Then Exit Do
                ' The percentage uses the 1-based rowcnt: with 50 records, row 25 sets 50 and the
                ' last row sets 100.
                PrgressBar.Value = (rowcnt / tmpDt.RecordCount) * 100
                rowcnt += 1
                ' The same Itm array is reused for every row, so these slots are blanked to stop
                ' text from the previous record showing in columns this row leaves empty.
                Itm(0) = ""
                Itm(1) = ""
                Itm(2) = ""
                Itm(3) = ""
                Itm(4) = ""
                Itm(5) = ""
                Itm(6) = ""
                Itm(7) = ""
                Itm(8) = ""
                Itm(9) = ""
                Itm(10) = ""
                Itm(11) = ""
                Itm(12) = ""
                Itm(13) = ""
                Itm(14) = ""
                Itm(15) = ""
                ' i walks the columns in the order they were added. Each branch below moves it on
                ' once per column, whether or not a value is written, so later values stay under
                ' the right header and footer slot.
                i = 0
                If Comp_CompanyDateType = CompanyDateType_Gregorian Then
                    Itm(i) = GRegDate(tmpDt.Fields("dated").Value)
                Else
                    Itm(i) = Format(tmpDt.Fields("dated").Value, "dd-MM-yyyy")
                End If
                i = i + 1
                Itm(i) = Trim(tmpDt.Fields("vchno").Value)
                i = i + 1
                ' Vchtype2ShortName turns the numeric voucher type into the short label shown in
                ' the VchType column.
                Itm(i) = MasterData.Vchtype2ShortName(tmpDt.Fields("vchtype").Value)
                i = i + 1
                Itm(i) = tmpDt.Fields("Iname").Value
                i = i + 1
                ' This uses the same slot 5 test as the column setup, so the three-group layout is
                ' only written when those columns exist.
                If ReportFilters(5) = "All" Then
                    Itm(i) = tmpDt.Fields("munit").Value

                    i = i + 1
                    ' A non-negative quantity goes to the requirement column and a negative one to
                    ' the adjustment column as its absolute value. For example, -3 shows 3.00
                    ' under Main Adj. Qty and leaves Main Req. Qty blank, while zero counts as a
                    ' requirement.
                    If tmpDt.Fields("recmqty1").Value >= 0 Then

                        ' The rate is taken from the raw field values before any formatting. Only
                        ' this branch updates Write_Value, so negative rows keep the rate of an
                        ' earlier row.
                        Write_Value = tmpDt.Fields("recamt").Value / tmpDt.Fields("recmqty1").Value
                        Itm(i) = FormatDecimal(tmpDt.Fields("recmqty1").Value, 2)
                        ' A blank footer slot is seeded with 0, then the sum is stored back as
                        ' two-decimal text. For example, "10.00" plus 2.5 becomes "12.50". The
                        ' footer index is always the current column index i.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recmqty1").Value), 2)
                        i = i + 1
                    Else
                        Itm(i) = ""
                        i = i + 1
                    End If
                    If tmpDt.Fields("recmqty1").Value < 0 Then

                        ' Multiplying by -1 shows the adjustment as a positive figure, and the
                        ' footer below adds that positive value, so adjustment totals also grow
                        ' upward.
                        Itm(i) = FormatDecimal((tmpDt.Fields("recmqty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recmqty1").Value * -1), 2)

                        i = i + 1
                    Else
                        Itm(i) = ""
                        i = i + 1
                    End If

                    ' The alternate unit group fills indexes 7 to 9, using the same requirement
                    ' and adjustment split as the main group.
                    Itm(i) = tmpDt.Fields("aunit").Value
                    i = i + 1
                    If tmpDt.Fields("recaqty1").Value >= 0 Then
                        ' The alternate rate is stored in LastAltamt. The amount column further
                        ' down uses only Write_Value.
                        LastAltamt = tmpDt.Fields("recamt").Value / tmpDt.Fields("recaqty1").Value
                        Itm(i) = FormatDecimal(tmpDt.Fields("recaqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recaqty1").Value), 2)
                        i = i + 1
                    Else
                        Itm(i) = ""
                        i = i + 1
                    End If
                    If tmpDt.Fields("recaqty1").Value < 0 Then
                        Itm(i) = FormatDecimal(tmpDt.Fields("recaqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recaqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Itm(i) = ""
                        i = i + 1
                    End If

                    ' The sub unit group fills indexes 10 to 12. After it, i is 13, where Amount
                    ' goes if it is enabled.
                    Itm(i) = tmpDt.Fields("sunit").Value
                    i = i + 1
                    If tmpDt.Fields("recsqty1").Value >= 0 Then
                        LastSubamt = tmpDt.Fields("recamt").Value / tmpDt.Fields("recsqty1").Value
                        Itm(i) = FormatDecimal(tmpDt.Fields("recsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recsqty1").Value), 2)
                        i = i + 1
                    Else
                        Itm(i) = ""
                        i = i + 1
                    End If
                    If tmpDt.Fields("recsqty1").Value < 0 Then
                        Itm(i) = FormatDecimal(tmpDt.Fields("recsqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recsqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        Itm(i) = ""
                        i = i + 1
                    End If
                Else
                    ' In the single-unit modes the one group fills indexes 4 to 6, leaving i at 7
                    ' for Amount or Remarks.
                    Itm(i) = tmpDt.Fields("unit").Value

                    i = i + 1
                    If tmpDt.Fields("recqty1").Value >= 0 Then

                        Write_Value = tmpDt.Fields("recamt").Value / tmpDt.Fields("recqty1").Value
                        Itm(i) = FormatDecimal(tmpDt.Fields("recqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recqty1").Value), 2)
                        i = i + 1
                    Else
                        Itm(i) = ""
                        i = i + 1
                    End If
                    If tmpDt.Fields("recqty1").Value < 0 Then

                        Itm(i) = FormatDecimal((tmpDt.Fields("recqty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recqty1").Value * -1), 2)

                        i = i + 1
                    Else
                        Itm(i) = ""
                        i = i + 1
                    End If
                End If
                ' A non-negative row shows recamt as it is. A negative row shows Write_Value times
                ' the absolute quantity: an earlier rate of 50 and a quantity of -4 give 200.00.
                ' The amount total is kept in the footer slot with the same index.
                If ReportFilters(6) = "Y" Then
                    If tmpDt.Fields("recqty1").Value < 0 Then
                        Itm(i) = FormatDecimal(Write_Value * (tmpDt.Fields("recqty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(Write_Value * (tmpDt.Fields("recqty1").Value * -1)), 2)
                        i = i + 1
                    Else
                        Itm(i) = FormatDecimal(tmpDt.Fields("recamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(tmpDt.Fields("recamt").Value), 2)
                        i = i + 1
                    End If
                End If

                ' The ListViewItem(String()) constructor makes the first string the item text and
                ' each later string a subitem. All 41 slots go in, and only those under a column
                ' header are displayed in Details view.
                LvItm = New ListViewItem(Itm)
                ' The Tag holds vchcode, series and vchtype separated by semicolons, with a
                ' trailing semicolon, so code reading it can split on ";" to reach the voucher
                ' behind the row.
                LvItm.Tag = tmpDt.Fields("vchcode").Value & ";" & tmpDt.Fields("series").Value & ";" & tmpDt.Fields("vchtype").Value & ";"
                MastList.Items.Add(LvItm)
                ' Without MoveNext the loop would never reach EOF and would keep adding the same
                ' record.
                tmpDt.MoveNext()
            Loop
        End If
        ' This runs on both paths, so the list takes the Details layout with grid lines and
        ' full-row selection even after an abort-only call.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Leaving reportAbort True after a load means any later loop stops at once unless the flag
        ' is reset to False first.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form repaint with the progress bar hidden and the new rows shown
        ' before control returns to the caller.
        Application.DoEvents()
    End Sub
End Class
