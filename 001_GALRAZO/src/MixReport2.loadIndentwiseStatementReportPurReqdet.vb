' Builds a purchase-requisition statement for one item, MC, reference code and date range, and
' fills a ListView with one row per voucher. The column layout follows the unit mode and amount
' flag in ReportFilters. One SQL text unions method 1 and method 2 rows of vchitemref, each row
' carrying per-voucher sums of quantity and amount, and runs through AppGlobals.QueryExecutor. The
' row loop splits each quantity by sign into a requested or an adjusted column and keeps running
' per-column totals in Throw_Total_Footer. Progress and cancellation share AppGlobals.reportAbort,
' and Application.DoEvents lets the UI run between rows.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by index: 0 is the item name, 1 the MC name, 2 the reference code, 3
    ''' and 4 the from and to dates, 5 the unit mode ("All", "Main", "Alternate" or "Sub") and 6 the
    ''' amount flag ("Y" adds an Amount column). Throw_Total_Footer is indexed by list column and
    ''' receives running totals as text. ReportReload is ByRef, so setting it here changes the
    ''' caller's variable.
    ''' </summary>
    Public Sub loadIndentwiseStatementReportPurReqdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With the refresh box checked and ReportReload already True, the call only cancels. It
        ' sets reportAbort, which the row loop below tests after each DoEvents, rebuilds nothing
        ' and leaves ReportReload True.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Set before any work so that a later call with the refresh box checked takes the
            ' cancel path above.
            ReportReload = True

            LableHading.Text = "Pending Indent Wise Statement(Purc. Req.) Details"

            ' Both items and columns are cleared because the column set differs between unit
            ' modes, and leftover columns would misalign the new rows.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Columns must follow the order in which the row loop fills MyStr: four fixed columns,
            ' then nine for "All" or three otherwise, then the optional Amount and last Remarks.
            ' With "All" and the amount flag that gives 4+9+1+1 = 15 columns, indices 0 to 14.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Center)
            ' Any mode other than "All" gets the single-unit layout, which the row loop fills from
            ' the recqty1 and unit aliases.
            If ReportFilters(5) = "All" Then
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Main Req. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Alt. Req. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Sub. Req. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)

            Else
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Pending Req. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If

            ' Tested with the same "Y" check the row loop uses before it writes an amount cell, so
            ' header and cells stay in step.
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' The loop writes no value for Remarks. Its cell is the MyStr slot after the last
            ' quantity or amount, and that slot is reset to an empty string on every row.
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            ' Headers echo the raw filter text, so the unit header shows the mode name as chosen,
            ' for example "Unit : Main".
            Lbl_Header2.Text = "Unit : " & ReportFilters(5) & ""
            Lbl_Header3.Text = "MC Name : " & ReportFilters(1)

            ' The mixed date style is used when AppGlobals.Comp_CompanyDateType equals
            ' MixDateType, and dd-MM-yyyy otherwise. The row loop makes the same choice for each
            ' voucher date.
            If AppGlobals.Comp_CompanyDateType = MixDateType Then
                Lbl_Header5.Text = "From : " & DateString2FormatedMixDateString(CDate(ReportFilters(3))) & " To : " & DateString2FormatedMixDateString(CDate(ReportFilters(4)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' MyStr holds one row's cell texts by column index and is reused for every row. Only
            ' slots 0 to 15 are ever written.
            Dim MyStr(40) As String
            Dim Lst As ListViewItem
            Dim i As Integer

            Dim tmpvchcode, tmpitemcode As Long
            tmpvchcode = -1 : tmpitemcode = -1
            Dim RecvRate, UsageRate, AvgRate As Double
            RecvRate = 0 : UsageRate = 0

            Dim SqlStr As String
            ' Val reads leading digits and stops at the first character it cannot parse, so "12A"
            ' gives 12 and non-numeric text gives 0. The result is pasted into every refcode
            ' condition of the query.
            Dim RefCodeValue As Double = Val(ReportFilters(2))
            ' Item and MC codes are resolved through MasterName2Code at each use, and dates are
            ' formatted by SqlFormatter. Both halves of the UNION ALL must produce the same
            ' columns in the same order.
            SqlStr = "select * from("
            ' Plain columns come from the voucher line itself. The MC, bin, party and item names
            ' and the voucher's series come from correlated lookups in master1 and tran1. Iname is
            ' looked up from the filter item code, so it is the same on every row.
            SqlStr += "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ")as Iname,"

            If ReportFilters(5) = "All" Then
                ' These sums are limited to the outer row's voucher, so each row gets its own
                ' totals within the item, cost centre, refcode and date filter. Unlike the
                ' outer WHERE, they also leave out vchtype 0.
                SqlStr += " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recmqty1,"
                ' Unit names are read from the item's master record: v1 gives munit, v4 gives
                ' aunit and v8 gives sunit, matching the Mainqty, AltQty and SubQty sums in this
                ' block.
                SqlStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as munit, "
                SqlStr += " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recaqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as aunit, "

                SqlStr += " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recsqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(5) = "Main" Then
                ' The single-unit modes reuse the aliases recqty1 and unit, so the row loop reads
                ' the same field names for Main, Alternate and Sub. Only the summed column
                ' (Mainqty, AltQty or SubQty) and the master field (v1, v4 or v8) change.
                SqlStr += " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "

            ElseIf ReportFilters(5) = "Alternate" Then
                SqlStr += " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Sub" Then
                SqlStr += " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recqty1,"

                SqlStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            End If
            ' Amount is summed with the same filters and voucher match as the quantities, so
            ' recamt and the quantity sums of a row cover the same voucher lines.
            SqlStr += ",(select sum(amount) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
            SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
            SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recamt"
            ' Outer rows take only method 1 lines of rectype 38 for the chosen item, MC, refcode
            ' and date range. The second half repeats this for method 2.
            SqlStr += "  from vchitemref where method=1 and rectype = " & 38 & " and itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and refcode=" & RefCodeValue & " "
            SqlStr += "  and dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
            SqlStr += " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
            ' Grouping on every plain column collapses the several vchitemref lines of one voucher
            ' into one report row. A plain column added to the select list must also be added
            ' here.
            SqlStr += " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v "
            ' UNION ALL keeps duplicates, so a voucher with both method 1 and method 2 lines
            ' appears twice, each time with its own method's sums.
            SqlStr += " union all "

            ' Matches the first half except that method=2 replaces method=1 in the outer WHERE and
            ' in every correlated sum.
            SqlStr += " select * from(select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ")as Iname,"

            If ReportFilters(5) = "All" Then
                SqlStr += " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & ""
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recmqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as munit, "

                SqlStr += " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recaqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as aunit, "

                SqlStr += " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & ""
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recsqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(5) = "Main" Then
                SqlStr += " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & ""
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Alternate" Then
                SqlStr += " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & ""
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recqty1,"
                SqlStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Sub" Then
                SqlStr += " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " "
                SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
                SqlStr += "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recqty1,"

                SqlStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            End If
            SqlStr += ",(select sum(amount) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & ""
            SqlStr += "  and ip.dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
            SqlStr += "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCodeValue & " and ip.vchcode=vchitemref.vchcode)as recamt"
            SqlStr += "  from vchitemref where method=2 and rectype = " & 38 & " and itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and refcode=" & RefCodeValue & " "
            SqlStr += "  and dated>=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(3)), 0, False) & " and dated<=" & SqlFormatter.DateString2FullAccessDateString(CDate(ReportFilters(4)), 0, False) & "  "
            SqlStr += " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
            SqlStr += " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v"
            Dim rs As ADODB.Recordset

            rs = New ADODB.Recordset
            ' No ORDER BY is added, so rows arrive in whatever order the data source returns them
            ' for the union.
            rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            Dim t1, t2 As Long
            Dim ReportRowNo As Integer
            ReportRowNo = 1
            t1 = -1
            t2 = -1
            ' The loop checks AppGlobals.reportAbort before each row, so the flag must be
            ' False on entry or no rows are added. This method only ever sets it to True, both at
            ' the end and on the cancel path.
            While rs.EOF = False
                ' DoEvents runs before the check, so an event that sets reportAbort is handled
                ' before this row is added.
                Application.DoEvents()
                If AppGlobals.reportAbort = True Then Exit While
                ' ReportRowNo starts at 1 and is raised after use, so the bar reaches 100 on the
                ' last row. With 3 rows the ratios are 33.3, 66.7 and 100, stored in the Integer
                ' Value as 33, 67 and 100.
                PrgressBar.Value = (ReportRowNo / rs.RecordCount) * 100
                ReportRowNo = ReportRowNo + 1
                ' Slots 0 to 15 are blanked each row so that a value from the previous row never
                ' shows in a cell this row leaves empty. The widest layout writes indices 0 to 13,
                ' and the Remarks cell reads index 14.
                MyStr(0) = ""
                MyStr(1) = ""
                MyStr(2) = ""
                MyStr(3) = ""
                MyStr(4) = ""
                MyStr(5) = ""
                MyStr(6) = ""
                MyStr(7) = ""
                MyStr(8) = ""
                MyStr(9) = ""
                MyStr(10) = ""
                MyStr(11) = ""
                MyStr(12) = ""
                MyStr(13) = ""
                MyStr(14) = ""
                MyStr(15) = ""
                ' i is the column index. Every branch below advances it by exactly one per column,
                ' whether the cell is blank or not, so later values stay under the right header.
                i = 0
                If AppGlobals.Comp_CompanyDateType = MixDateType Then
                    MyStr(i) = DateString2FormatedMixDateString(CDate(rs.Fields("dated").Value))
                Else
                    MyStr(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                i = i + 1
                MyStr(i) = Trim(rs.Fields("vchno").Value)
                i = i + 1
                MyStr(i) = AppGlobals.MasterData.Vchtype2ShortName(CLng(rs.Fields("vchtype").Value))
                i = i + 1
                MyStr(i) = rs.Fields("Iname").Value
                i = i + 1
                ' "All" fills three groups of three cells each (unit name, requested, adjusted)
                ' from the m, a and s fields. The other modes fill one group from unit and
                ' recqty1.
                If ReportFilters(5) = "All" Then
                    MyStr(i) = rs.Fields("munit").Value
                    i = i + 1
                    ' A quantity of zero or more goes to the requested column, and a negative one
                    ' goes to the adjusted column with its sign flipped; the other cell stays
                    ' blank. For recmqty1 = -4 the requested cell is empty, and the adjusted cell
                    ' and its footer total both take 4. Zero shows as requested and adds 0 to the
                    ' total.
                    If rs.Fields("recmqty1").Value >= 0 Then
                        ' The rate is recamt divided by the quantity, and it is set only when the
                        ' quantity is not zero. With recamt 500 and recmqty1 20 it is 25.
                        If rs.Fields("recmqty1").Value <> 0 Then RecvRate = rs.Fields("recamt").Value / rs.Fields("recmqty1").Value
                        MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recmqty1").Value, 2)
                        ' An empty footer slot counts as 0 before adding. The sum is stored back
                        ' as the text from NumberToWords.DecimalPoint with 2 places, so the next
                        ' row parses it again with CDbl. For example, "10" plus 2.5 gives
                        ' DecimalPoint(12.5, 2).
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recmqty1").Value), 2)
                        i = i + 1
                    Else
                        MyStr(i) = ""
                        i = i + 1
                    End If
                    If rs.Fields("recmqty1").Value < 0 Then
                        MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recmqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recmqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        MyStr(i) = ""
                        i = i + 1
                    End If
                    ' Appending "" turns a Null unit name into an empty string before it goes into
                    ' the list.
                    MyStr(i) = rs.Fields("aunit").Value & ""
                    i = i + 1
                    If rs.Fields("recaqty1").Value >= 0 Then
                        If rs.Fields("recaqty1").Value <> 0 Then UsageRate = rs.Fields("recamt").Value / rs.Fields("recaqty1").Value
                        MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recaqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recaqty1").Value), 2)
                        i = i + 1
                    Else

                        MyStr(i) = ""
                        i = i + 1
                    End If
                    If rs.Fields("recaqty1").Value < 0 Then
                        MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recaqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recaqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        MyStr(i) = ""
                        i = i + 1
                    End If
                    MyStr(i) = rs.Fields("sunit").Value & ""
                    i = i + 1
                    If rs.Fields("recsqty1").Value >= 0 Then
                        If rs.Fields("recsqty1").Value <> 0 Then AvgRate = rs.Fields("recamt").Value / rs.Fields("recsqty1").Value
                        MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recsqty1").Value), 2)
                        i = i + 1
                    Else
                        MyStr(i) = ""
                        i = i + 1
                    End If
                    If rs.Fields("recsqty1").Value < 0 Then
                        MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recsqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recsqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        MyStr(i) = ""
                        i = i + 1
                    End If

                    ' When the main quantity is negative, the amount cell is RecvRate times the
                    ' flipped quantity; otherwise it is recamt as summed. Either value also adds
                    ' to this column's footer total.
                    If ReportFilters(6) = "Y" Then
                        If rs.Fields("recmqty1").Value < 0 Then
                            MyStr(i) = NumberToWords.DecimalPoint((RecvRate * (rs.Fields("recmqty1").Value * -1)), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(RecvRate * (rs.Fields("recmqty1").Value * -1)), 2)
                            i = i + 1
                        Else
                            MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recamt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recamt").Value), 2)
                            i = i + 1
                        End If
                    End If

                Else
                    MyStr(i) = rs.Fields("unit").Value
                    i = i + 1
                    ' Applies the same sign split as the "All" branch to the single recqty1
                    ' column. RecvRate is taken from recamt here only for a positive recqty1.
                    If rs.Fields("recqty1").Value >= 0 Then
                        If rs.Fields("recqty1").Value <> 0 Then RecvRate = rs.Fields("recamt").Value / rs.Fields("recqty1").Value
                        MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recqty1").Value), 2)
                        i = i + 1
                    Else
                        MyStr(i) = ""
                        i = i + 1
                    End If
                    If rs.Fields("recqty1").Value < 0 Then
                        MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        MyStr(i) = ""
                        i = i + 1
                    End If

                    ' Follows the same amount rule as the "All" branch, keyed on recqty1.
                    If ReportFilters(6) = "Y" Then
                        If rs.Fields("recqty1").Value < 0 Then
                            MyStr(i) = NumberToWords.DecimalPoint((RecvRate * (rs.Fields("recqty1").Value * -1)), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(RecvRate * (rs.Fields("recqty1").Value * -1)), 2)
                            i = i + 1
                        Else
                            MyStr(i) = NumberToWords.DecimalPoint(rs.Fields("recamt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumberToWords.DecimalPoint(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("recamt").Value), 2)
                            i = i + 1
                        End If
                    End If
                End If


                ' The item takes the whole MyStr array, so its cells line up with the columns by
                ' index.
                Lst = New ListViewItem(MyStr)
                ' Tag joins vchcode, series and vchtype with semicolons and a trailing one. For
                ' example, vchcode 1502, series 3 and vchtype 12 give "1502;3;12;".
                Lst.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"

                MastList.Items.Add(Lst)
                rs.MoveNext()
            End While
            ' Exit While on abort still reaches this line, so the recordset is closed whether the
            ' loop finishes or is cancelled.
            rs.Close()
        End If
        ' These lines run after both the cancel path and a full load. The list is always left in
        ' details view with grid lines and full-row selection, and the progress bar is hidden.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
