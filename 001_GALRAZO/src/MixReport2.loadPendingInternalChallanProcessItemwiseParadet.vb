' Builds a pending internal challan report for one item, party and job into a ListView. It lays
' out columns for the chosen unit mode and assembles one UNION ALL query: the first half yields
' method-1 issue rows and the second half method-2 rows, whose quantities go in the Adj. Qty
' columns. It then walks the ordered rows once. Issue rows show their ordered quantity and rate.
' Each method-2 row shows its own quantity and a pending balance that starts from the total issued
' and is moved by every later method-2 row. The index upc moves column, ord slot and
' Throw_Total_Footer slot in step, and ReportReload with the RefreshReport box decides whether
' anything is rebuilt.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job id, 2 item name, 3 and 4 the date
    ''' range, 5 "Due" to filter on due date instead of voucher date, 6 the unit mode ("All",
    ''' "Main", "Alternate" or "Sub"), 7 "Y" to add price and amount columns, 8 the ref code, 9 the
    ''' record type, and 10 to 14 the five parameter values, where an empty string adds no condition
    ''' for that parameter. Throw_Total_Footer is indexed by list column and holds each column's
    ''' running total as text.
    ''' </summary>
    Public Sub loadPendingInternalChallanProcessItemwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCount As Integer
        Dim VchStr As String
        Dim MG As MasterConfig.udtMasterItemGrp

        ' When the box is ticked and a report was already loaded, no query runs and the existing
        ' rows stay; only the shared flags are set and the bar is hidden, here and again at the
        ' end. Otherwise ReportReload is set True. It is ByRef, so the caller's variable changes,
        ' and the next call with the box ticked skips the rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' Voucher types accepted by the outer query of the issue half; the method-2 half has
            ' no voucher-type condition at all.
            VchStr = "11,4,39"

            ' The heading is fixed text; the headers set below carry the filters actually used.
            LableHading.Text = "Pending Internal Challan Item wise Parameters details"
            Dim msglst As ListViewItem
            Dim A As Integer, Para As Integer
            Dim ord() As String
            Dim Itmcode, ledcode, ParCode, GrpCode As Long
            Dim Filter1, strFilter As String
            Dim OrdQty1, OrdQty2, OrdQty3, tst As Double
            Dim AdjQty1, AdjQty2, AdjQty3 As Double
            Dim mTotOrdQty1, mTotOrdQty2, mTotOrdQty3, mTotOrdQty4, mTotOrdQty5, mOrdQty1, mOrdQty2, mOrdQty3, mOrdQty4, mOrdQty5 As Double
            Dim mTotOrder As Double
            Dim upc As Integer
            ' CLng converts the ref code and record type once, so they can be pasted as plain
            ' numbers into every subquery and outer condition below.
            Dim RefCodeNo As Long = CLng(ReportFilters(8))
            Dim RecTypeNo As Long = CLng(ReportFilters(9))
            ' Items and columns are both removed first, so the column set added below alone fixes
            ' the layout. Leftover columns would shift every index that upc writes to and that the
            ' footer totals are kept under.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' MG is loaded from the item group master of the item's parameter group. Only its
            ' ParameterConfigType is read, to choose whether parameter names are resolved globally
            ' or within that group.
            MG = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0)))
            ' Seven fixed columns, indices 0 to 6, match the first seven values written to ord for
            ' every row of either kind.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Process", 150, HorizontalAlignment.Left)
            ' In "All" mode each of the three units gets unit, ordered, adjusted and pending
            ' columns plus an optional price. With prices on, the layout is 7 Main Unit, 8 to 10
            ' main quantities, 11 Price, 12 Alt Unit, 13 to 15, 16 Price, 17 Sub Unit, 18 to 20,
            ' 21 Price and 22 the v11 amount: 23 columns. Without prices the same sequence drops
            ' every Price and the v11 column and ends at 18.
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
                    ' The amount column appears only once, after the last unit's price, and the
                    ' row loop writes and totals it only at that position.
                    MastList.Columns.Add("v11", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("v11", 100, HorizontalAlignment.Right)
                End If
            End If
            ' MasterParameterCode2Name receives the raw filter strings, including empty ones, to
            ' show all five parameter filters in one header.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(14))
            ' The header and every date cell follow the company date type. SpecialDateType goes
            ' through Convert2Dmy, and any other type is CDate-converted and shown as
            ' day-month-year with dashes.
            If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                Lbl_Header2.Text = "From : " & Convert2Dmy(ReportFilters(3)) & " To : " & Convert2Dmy(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

            ' Filter1 is appended inside every correlated subquery on the alias ip. It keeps the
            ' summed rows within the report range, on the same date column the outer query
            ' filters, and ties them to the outer row's five parameter values. The sums therefore
            ' cover one voucher and parameter set, or one parameter set across vouchers for the tl
            ' columns.
            If ReportFilters(5) = "Due" Then
                Filter1 = " and ip.duedate>=" & Convert2YMD(CDate(ReportFilters(3)), 0, False) & " and ip.duedate<=" & Convert2YMD(CDate(ReportFilters(4)), 0, False) & " and ip.para1=trackfinishgoods.para1 and ip.para2=trackfinishgoods.para2 and ip.para3=trackfinishgoods.para3 and ip.para4=trackfinishgoods.para4 and ip.para5=trackfinishgoods.para5"
            Else
                Filter1 = " and ip.dated>=" & Convert2YMD(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & Convert2YMD(CDate(ReportFilters(4)), 0, False) & " and ip.para1=trackfinishgoods.para1 and ip.para2=trackfinishgoods.para2 and ip.para3=trackfinishgoods.para3 and ip.para4=trackfinishgoods.para4 and ip.para5=trackfinishgoods.para5"
            End If

            ' ord gets 41 slots, more than the widest layout of 23 columns; each row writes from
            ' slot 0 upward.
            ReDim ord(40)

            Itmcode = -1
            ' strFilter is emptied only here, once for both halves of the query, and is not
            ' cleared between them.
            strFilter = ""
            Dim tstr As String
            ' Each half begins with the same seventeen plain columns followed by the item and
            ' party names, read from master1 by code.
            tstr = "select dated,refcode,jobid,duedate,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,processcode,seriescode as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            tstr = tstr & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            ' The unit mode decides which quantity fields each half returns. "All" gives three
            ' quantity triples with three unit names, and the single modes give one qty1 triple
            ' with one unit name.
            If ReportFilters(6) = "All" Then
                ' In the issue half, mqty1 sums v1 over the method=1 rows of the item and this
                ' voucher in the range with the same five parameters, so each issue row shows its
                ' own quantity. The tl and p columns are zero placeholders. UNION ALL
                ' pairs columns by position, so both halves must list the same columns in the same
                ' order.
                tstr = tstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is found through the item's own master1 row (master type 6). Its
                ' v1, v4 and v8 fields hold the codes used for munit, aunit and sunit, and those
                ' codes are looked up in master1 again for the names.
                tstr = tstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                ' trackfinishgoods keeps the three unit quantities in v1, v2 and v3, so the same
                ' voucher-level sum is taken on each in turn.
                tstr = tstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                tstr = tstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes give every row the same shape, qty1 plus unit, and differ
                ' only in the quantity field and unit-code field chosen. The loop below can
                ' therefore handle Main, Alternate and Sub with one branch.
                tstr = tstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                tstr = tstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                tstr = tstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums v11 over the voucher's method-1 rows. tlamt is a zero placeholder here,
            ' since only method-2 rows derive a rate from a total amount.
            tstr = tstr & " (select sum(v11) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as amt,0 as tlamt"
            ' The outer WHERE keeps method-1 rows of the listed voucher types within the range, on
            ' due date or voucher date as ReportFilters(5) chooses. This matches the choice
            ' Filter1 made for the subqueries.
            If ReportFilters(5) = "Due" Then
                tstr = tstr & "  from trackfinishgoods where  method=1 and rectype = " & RecTypeNo & "  and vchtype in(" & VchStr & ")  and duedate>=" & Convert2YMD(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & Convert2YMD(CDate(ReportFilters(4)), 0, False) & ""
            Else
                tstr = tstr & "  from trackfinishgoods where  method=1 and rectype = " & RecTypeNo & "  and vchtype in(" & VchStr & ")  and dated>=" & Convert2YMD(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & Convert2YMD(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Item and party names are turned into codes with master types 6 and 11. If a name
            ' matches nothing, whatever code MasterName2Code returns becomes the condition.
            tstr = tstr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            tstr = tstr & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""

            ' The job id is quoted with each single quote doubled, so a quote inside it stays part
            ' of the compared value.
            tstr = tstr & " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode = " & RefCodeNo & "  and rectype = " & RecTypeNo & ""


            ' Each non-empty parameter filter becomes an equality on its para column.
            ' MasterParaName2Code looks up the value's code, in global scope (-1) when
            ' ParameterConfigType is 0 and within the item's parameter group otherwise. A result
            ' of 0 compares the column with the typed text. A non-zero code is compared in its
            ' stored form: the fixed prefix followed by the code, so code 17 gives para1 =
            ' '@#@#@#17'.
            If MG.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        ' The coded form has to match exactly how parameter values are stored in
                        ' trackfinishgoods; any change here must be made in all twenty branches of
                        ' both halves.
                        strFilter = strFilter & " and para1 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        strFilter = strFilter & " and para2 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        strFilter = strFilter & " and para3 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        strFilter = strFilter & " and para4 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        strFilter = strFilter & " and para5 = '@#@#@#" & Para & "'"
                    End If
                End If
            Else
                ' GrpCode is the same parameter group MG was loaded from, so names are resolved
                ' only among that group's values.
                GrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        strFilter = strFilter & " and para1 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        strFilter = strFilter & " and para2 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        strFilter = strFilter & " and para3 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        strFilter = strFilter & " and para4 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        strFilter = strFilter & " and para5 = '@#@#@#" & Para & "'"
                    End If
                End If
            End If

            ' Grouping on every plain column collapses detail rows sharing voucher, date, process
            ' and parameter set into one report line. Because of this, the correlated sums repeat
            ' the voucher and parameter matches instead of relying on the grouping.
            tstr = tstr & strFilter & " group by dated,refcode,jobid,duedate,itemcode,method,partycode,processcode,seriescode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
            tstr = tstr & " union all "
            ' The second half yields method-2 rows in exactly the same column order, so the row
            ' loop reads both kinds by the same field names.
            tstr = tstr & " select dated,refcode,jobid,duedate,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,processcode,seriescode as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            tstr = tstr & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"

            If ReportFilters(6) = "All" Then
                ' Here mqty1 is the negated sum of v1 over the voucher's method-2 rows. The row
                ' loop flips the sign back before adding it to the pending balance.
                tstr = tstr & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & Filter1 & ") as mqty1,"
                ' tlmqty1 drops the voucher match: it totals v1 over all method-1 rows of the item
                ' with this parameter set in the range. It is the same on every method-2 row of
                ' that set and seeds the pending balance.
                tstr = tstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as tlmqty1,"
                tstr = tstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as pmqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                tstr = tstr & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & Filter1 & ") as aqty1,"
                tstr = tstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as tlaqty1,"
                tstr = tstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as paqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                tstr = tstr & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & Filter1 & ") as sqty1,"
                tstr = tstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as tlsqty1,"
                tstr = tstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as psqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit modes return the same three values under the names qty1, tlqty1 and
                ' pqty1.
                tstr = tstr & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & Filter1 & ") as qty1,"
                tstr = tstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as tlqty1,"
                tstr = tstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as pqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                tstr = tstr & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & Filter1 & ") as qty1,"
                tstr = tstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as tlqty1,"
                tstr = tstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as pqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                tstr = tstr & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & Filter1 & ") as qty1,"
                tstr = tstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as tlqty1,"
                tstr = tstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & ") as pqty1,"
                tstr = tstr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated v11 sum of the voucher's method-2 rows. tlamt totals v11 over all
            ' method-1 rows of the item and parameter set; divided by a tl quantity it gives the
            ' average rate shown in the Price columns.
            tstr = tstr & " (select sum(v11)*-1 from trackfinishgoods as ip where ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=2 " & Filter1 & ") as amt,"
            tstr = tstr & " (select sum(v11) from trackfinishgoods as ip where  ip.rectype = " & RecTypeNo & "  and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeNo & "  and ip.method=1 " & Filter1 & ") as tlamt"

            If ReportFilters(5) = "Due" Then
                ' Unlike the first half, no voucher-type condition is added, so method-2 rows of
                ' any voucher type within the range qualify.
                tstr = tstr & "  from trackfinishgoods where method=2 and rectype = " & RecTypeNo & "  and duedate>=" & Convert2YMD(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & Convert2YMD(CDate(ReportFilters(4)), 0, False) & ""
            Else
                tstr = tstr & "  from trackfinishgoods where method=2 and rectype = " & RecTypeNo & " and dated>=" & Convert2YMD(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & Convert2YMD(CDate(ReportFilters(4)), 0, False) & ""
            End If
            tstr = tstr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            tstr = tstr & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""

            tstr = tstr & " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode = " & RefCodeNo & "  and rectype = " & RecTypeNo & ""


            ' strFilter still holds the first half's conditions, so the same conditions are
            ' appended again after them; repeating an identical AND condition does not change
            ' which rows match.
            If MG.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        strFilter = strFilter & " and para1 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        strFilter = strFilter & " and para2 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        strFilter = strFilter & " and para3 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        strFilter = strFilter & " and para4 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If Para = 0 Then
                        strFilter = strFilter & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        strFilter = strFilter & " and para5 = '@#@#@#" & Para & "'"
                    End If
                End If
            Else
                GrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        strFilter = strFilter & " and para1 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        strFilter = strFilter & " and para2 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        strFilter = strFilter & " and para3 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        strFilter = strFilter & " and para4 = '@#@#@#" & Para & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    Para = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, GrpCode)
                    If Para = 0 Then
                        strFilter = strFilter & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        strFilter = strFilter & " and para5 = '@#@#@#" & Para & "'"
                    End If
                End If
            End If

            ' The ORDER BY applies to the whole union. Since job id is fixed by the filter, rows
            ' run by date and then method, so a date's issues come before its method-2 rows. The
            ' pending balances below accumulate in exactly this order.
            tstr = tstr & strFilter & " group by dated,refcode,jobid,duedate,itemcode,method,partycode,processcode,seriescode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"

            ' Loop-wide running state, set only here and never reset between rows. OrdQty1,
            ' mOrdQty1, mOrdQty3 and mTotOrdQty2 carry the pending balance for main, alternate,
            ' sub and the single unit. OrdQty2, AdjQty1, mOrdQty4 and mTotOrdQty1 act as 0/1 flags
            ' showing whether each balance has been seeded.
            mTotOrdQty2 = 0
            mTotOrdQty1 = 0
            mTotOrdQty4 = 0
            mTotOrdQty3 = 0
            mTotOrder = 0
            tst = 0
            OrdQty1 = 0
            OrdQty2 = 0
            OrdQty3 = 0
            mTotOrdQty5 = 0
            mOrdQty1 = 0
            AdjQty1 = 0
            mOrdQty2 = 0
            AdjQty2 = 0
            mOrdQty3 = 0
            mOrdQty4 = 0
            mOrdQty5 = 0
            AdjQty3 = 0

            Dim RS5 As New ADODB.Recordset
            ' The progress bar divides by RS5.RecordCount, so the returned recordset must report
            ' its actual row count.
            RS5 = QueryExecutor.RunSqlQueryReturn(tstr, 1)
            ' Counting from 1 means that with 4 rows the bar reads 25, 50, 75 and 100.
            ReportRowCount = 1
            Do While RS5.EOF = False

                ' The abort flag is checked before each row and stops the loop, keeping rows
                ' already added. This method sets it True on exit, so it must be False when a run
                ' starts or no row is listed.
                If AppGlobals.reportAbort Then
                    Exit Do
                End If
                PrgressBar.Value = ((ReportRowCount / RS5.RecordCount) * 100)
                ReportRowCount += 1
                ' Slots 0 to 37 are emptied each row because a row fills only the cells of its own
                ' kind. Without this, a method-2 row would show the previous issue row's ordered
                ' quantity and price.
                ord(0) = ""
                ord(1) = ""
                ord(2) = ""
                ord(3) = ""
                ord(4) = ""
                ord(5) = ""
                ord(6) = ""
                ord(7) = ""
                ord(8) = ""
                ord(9) = ""
                ord(10) = ""
                ord(11) = ""
                ord(12) = ""
                ord(13) = ""
                ord(14) = ""
                ord(15) = ""
                ord(16) = ""
                ord(17) = ""
                ord(18) = ""
                ord(19) = ""
                ord(20) = ""
                ord(21) = ""
                ord(22) = ""
                ord(23) = ""
                ord(24) = ""
                ord(25) = ""
                ord(26) = ""
                ord(27) = ""
                ord(28) = ""
                ord(29) = ""
                ord(30) = ""
                ord(31) = ""
                ord(32) = ""
                ord(33) = ""
                ord(34) = ""
                ord(35) = ""
                ord(36) = ""
                ord(37) = ""
                ' upc is the running column index. Each value written to ord(upc) lands in the
                ' column of that index, and Throw_Total_Footer(upc) holds that column's total.
                upc = 0
                If RS5.Fields("method").Value = 1 Then
                    ' tst is the absolute amount of the issue voucher, with a null sum read as 0;
                    ' it feeds the price cells and the amount column.
                    If IsDBNull(RS5.Fields("amt").Value) Then
                        tst = 0
                    ElseIf RS5.Fields("amt").Value < 0 Then
                        tst = RS5.Fields("amt").Value * -1
                    Else
                        tst = RS5.Fields("amt").Value
                    End If
                    ' The seven fixed cells are filled identically for both row kinds; process and
                    ' voucher type are turned from codes into names.
                    ord(upc) = RS5.Fields("jobid").Value
                    upc = upc + 1
                    If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                        ord(upc) = Convert2Dmy(RS5.Fields("dated").Value)
                    Else
                        ord(upc) = Format(RS5.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    upc = upc + 1
                    If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                        ord(upc) = Convert2Dmy(RS5.Fields("duedate").Value)
                    Else
                        ord(upc) = Format(RS5.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    upc = upc + 1
                    ord(upc) = Trim(RS5.Fields("vchno").Value)
                    upc = upc + 1
                    ord(upc) = MasterData.Vchtype2ShortName(RS5.Fields("vchtype").Value)
                    upc = upc + 1
                    ord(upc) = RS5.Fields("pname").Value
                    upc = upc + 1
                    ord(upc) = MasterData.MasterCode2Name(RS5.Fields("processcode").Value)
                    upc = upc + 1
                    If ReportFilters(6) = "All" Then
                        ord(upc) = RS5.Fields("munit").Value
                        upc = upc + 1
                        ' The ordered main quantity goes in Ord. Qty (index 8) and is added to
                        ' that column's footer, while the adjusted and pending cells stay empty on
                        ' issue rows.
                        ord(upc) = FormatQty(RS5.Fields("mqty1").Value, 2)
                        ' A blank footer slot is set to 0 first. The slot holds text, and with a
                        ' numeric operand + adds numerically, so "120.00" + 30 gives 150, which
                        ' FormatQty turns back into text.
                        If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                            Throw_Total_Footer(upc) = 0
                        End If
                        Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("mqty1").Value), 2)
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the amount per ordered unit: amt 5000 with mqty1 100 shows
                            ' 50.00. The alternate and sub price cells divide the same amount by
                            ' their own quantities.
                            ord(upc) = FormatQty(tst / RS5.Fields("mqty1").Value, 2)
                            upc = upc + 1
                        End If
                        ' The alternate group repeats the main steps at the next indices: unit,
                        ' ordered quantity with footer, two blanks and the optional price.
                        ord(upc) = RS5.Fields("aunit").Value
                        upc = upc + 1
                        ord(upc) = FormatQty(RS5.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                            Throw_Total_Footer(upc) = 0
                        End If
                        Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("aqty1").Value), 2)
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        If ReportFilters(7) = "Y" Then
                            ord(upc) = FormatQty(tst / RS5.Fields("aqty1").Value, 2)
                            upc = upc + 1
                        End If
                        ord(upc) = RS5.Fields("sunit").Value
                        upc = upc + 1
                        ord(upc) = FormatQty(RS5.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                            Throw_Total_Footer(upc) = 0
                        End If
                        Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("sqty1").Value), 2)

                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        If ReportFilters(7) = "Y" Then
                            ord(upc) = FormatQty(tst / RS5.Fields("sqty1").Value, 2)
                            upc = upc + 1
                            ' The v11 amount cell is written only after the last price. It shows
                            ' tst and adds it to that column's footer.
                            ord(upc) = FormatQty(tst, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + tst, 2)
                            upc = upc + 1
                        End If

                    Else
                        ' A single-unit issue row puts its quantity at 8, blanks at 9 and 10, and,
                        ' with prices on, the rate at 11 and the amount at 12.
                        ord(upc) = RS5.Fields("unit").Value
                        upc = upc + 1
                        ord(upc) = FormatQty(RS5.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                            Throw_Total_Footer(upc) = 0
                        End If
                        Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("qty1").Value), 2)
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        If ReportFilters(7) = "Y" Then
                            ord(upc) = FormatQty(tst / RS5.Fields("qty1").Value, 2)
                            upc = upc + 1
                            ord(upc) = FormatQty(tst, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + tst, 2)
                            upc = upc + 1
                        End If
                    End If

                    msglst = New ListViewItem(ord)
                    ' The Tag joins voucher code, series and voucher type as
                    ' "vchcode;series;vchtype;", each value followed by a semicolon.
                    msglst.Tag = RS5.Fields("vchcode").Value & ";" & RS5.Fields("series").Value & ";" & RS5.Fields("vchtype").Value & ";"

                    MastList.Items.Add(msglst)
                Else

                    ' mTotOrder is the absolute amount of all issues of the item and parameter
                    ' set, with null read as 0. It is divided by the total issued quantity to give
                    ' an average rate.
                    If IsDBNull(RS5.Fields("tlamt").Value) Then
                        mTotOrder = 0
                    ElseIf RS5.Fields("tlamt").Value < 0 Then
                        mTotOrder = RS5.Fields("tlamt").Value * -1
                    Else
                        mTotOrder = RS5.Fields("tlamt").Value
                    End If
                    ord(upc) = RS5.Fields("jobid").Value
                    upc = upc + 1
                    If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                        ord(upc) = Convert2Dmy(RS5.Fields("dated").Value)
                    Else
                        ord(upc) = Format(RS5.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    upc = upc + 1
                    If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                        ord(upc) = Convert2Dmy(RS5.Fields("duedate").Value)
                    Else
                        ord(upc) = Format(RS5.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    upc = upc + 1
                    ord(upc) = Trim(RS5.Fields("vchno").Value)
                    upc = upc + 1
                    ord(upc) = MasterData.Vchtype2ShortName(RS5.Fields("vchtype").Value)
                    upc = upc + 1
                    ord(upc) = RS5.Fields("pname").Value
                    upc = upc + 1
                    ord(upc) = MasterData.MasterCode2Name(RS5.Fields("processcode").Value)
                    upc = upc + 1
                    If ReportFilters(6) = "All" Then
                        ord(upc) = RS5.Fields("munit").Value
                        upc = upc + 1
                        ' On method-2 rows the Ord. Qty cell stays empty and the quantity goes in
                        ' Adj. Qty as an absolute value. Its footer adds that absolute value too,
                        ' so both signs raise the total.
                        ord(upc) = ""
                        upc = upc + 1
                        If RS5.Fields("mqty1").Value < 0 Then
                            ord(upc) = FormatQty(RS5.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("mqty1").Value * -1), 2)
                            upc = upc + 1
                        Else
                            ord(upc) = FormatQty(RS5.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("mqty1").Value), 2)
                            upc = upc + 1
                        End If
                        ' tlmqty1 is null when no issue matched the parameter set; it is then
                        ' taken as 0, so the balance starts from this row's quantity alone.
                        If IsDBNull(RS5.Fields("tlmqty1").Value) Then
                            mTotOrdQty5 = 0
                        Else
                            mTotOrdQty5 = RS5.Fields("tlmqty1").Value
                        End If
                        ' The sign is flipped in the recordset field itself, undoing the query's
                        ' *-1, so the balance adds the raw v1 sum of the method-2 rows.
                        RS5.Fields("mqty1").Value = RS5.Fields("mqty1").Value * -1
                        ' The first method-2 row seeds the balance from the total issued; later
                        ' rows add to the carried balance and their own total is not read.
                        ' Example: tlmqty1 100 and mqty1 30 make the field -30 and the balance 70,
                        ' and a next row with mqty1 20 brings it to 50.
                        If OrdQty2 = 0 Then
                            OrdQty1 = mTotOrdQty5 + RS5.Fields("mqty1").Value
                            OrdQty2 = 1
                        Else
                            OrdQty3 = OrdQty1 + RS5.Fields("mqty1").Value
                            OrdQty1 = OrdQty3
                        End If
                        ' Pending is shown without a sign, while OrdQty1 keeps its sign for the
                        ' next row and for the amount cell.
                        If OrdQty1 < 0 Then
                            ord(upc) = FormatQty(OrdQty1 * -1, 2)
                            upc = upc + 1
                        Else
                            ord(upc) = FormatQty(OrdQty1, 2)
                            upc = upc + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price is the average issue rate per main unit: 5000 over 100 shows
                            ' 50.00. With no issues the cell stays empty, but upc still advances
                            ' so later cells stay under their columns.
                            If Not IsDBNull(RS5.Fields("tlmqty1").Value) Then ord(upc) = FormatQty(mTotOrder / RS5.Fields("tlmqty1").Value, 2)
                            upc = upc + 1
                        End If
                        ord(upc) = RS5.Fields("aunit").Value
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        If RS5.Fields("aqty1").Value < 0 Then
                            ord(upc) = FormatQty(RS5.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("aqty1").Value * -1), 2)
                            upc = upc + 1
                        Else
                            ord(upc) = FormatQty(RS5.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("aqty1").Value), 2)
                            upc = upc + 1
                        End If
                        If IsDBNull(RS5.Fields("tlaqty1").Value) Then
                            AdjQty2 = 0
                        Else
                            AdjQty2 = RS5.Fields("tlaqty1").Value
                        End If
                        RS5.Fields("aqty1").Value = RS5.Fields("aqty1").Value * -1
                        ' Alternate balance: AdjQty1 is the seed flag, AdjQty2 the total issued
                        ' and mOrdQty1 the running balance, traced exactly like the main unit.
                        If AdjQty1 = 0 Then
                            mOrdQty1 = AdjQty2 + RS5.Fields("aqty1").Value
                            AdjQty1 = 1
                        Else
                            mOrdQty2 = mOrdQty1 + RS5.Fields("aqty1").Value
                            mOrdQty1 = mOrdQty2
                        End If
                        If mOrdQty1 < 0 Then
                            ord(upc) = FormatQty(mOrdQty1 * -1, 2)
                            upc = upc + 1
                        Else
                            ord(upc) = FormatQty(mOrdQty1, 2)
                            upc = upc + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The alternate rate divides the same total amount by the total
                            ' alternate quantity issued.
                            If Not IsDBNull(RS5.Fields("tlaqty1").Value) Then ord(upc) = FormatQty(mTotOrder / RS5.Fields("tlaqty1").Value, 2)
                            upc = upc + 1
                        End If
                        ord(upc) = RS5.Fields("sunit").Value
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        If RS5.Fields("sqty1").Value < 0 Then

                            ord(upc) = FormatQty(RS5.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("sqty1").Value * -1), 2)
                            upc = upc + 1
                        Else
                            ord(upc) = FormatQty(RS5.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("sqty1").Value), 2)
                            upc = upc + 1
                        End If
                        If IsDBNull(RS5.Fields("tlsqty1").Value) Then
                            AdjQty3 = 0
                        Else
                            AdjQty3 = RS5.Fields("tlsqty1").Value
                        End If
                        RS5.Fields("sqty1").Value = RS5.Fields("sqty1").Value * -1
                        ' Sub balance: mOrdQty4 is the seed flag and mOrdQty3 the running balance,
                        ' seeded from tlsqty1.
                        If mOrdQty4 = 0 Then
                            mOrdQty3 = AdjQty3 + RS5.Fields("sqty1").Value
                            mOrdQty4 = 1
                        Else
                            mOrdQty5 = mOrdQty3 + RS5.Fields("sqty1").Value
                            mOrdQty3 = mOrdQty5
                        End If
                        If mOrdQty3 < 0 Then
                            ord(upc) = FormatQty(mOrdQty3 * -1, 2)
                            upc = upc + 1
                        Else
                            ord(upc) = FormatQty(mOrdQty3, 2)
                            upc = upc + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(RS5.Fields("tlsqty1").Value) Then ord(upc) = FormatQty(mTotOrder / RS5.Fields("tlsqty1").Value, 2)
                            upc = upc + 1
                            ' The amount cell values what is still pending at the average main
                            ' rate, using the signed main balance OrdQty1 rather than the sub
                            ' balance. A rate of 50 with a balance of 70 gives 3500.00, which is
                            ' also added to the footer.
                            If Not IsDBNull(RS5.Fields("tlmqty1").Value) Then ord(upc) = FormatQty(mTotOrder / RS5.Fields("tlmqty1").Value * OrdQty1, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            If Not IsDBNull(RS5.Fields("tlmqty1").Value) Then Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(mTotOrder / RS5.Fields("tlmqty1").Value * OrdQty1), 2)
                            upc = upc + 1
                        End If
                    Else
                        ' A single-unit method-2 row follows the same steps as one unit group of
                        ' "All" mode. mTotOrdQty1 is the seed flag, mTotOrdQty3 the total issued
                        ' and mTotOrdQty2 the running balance.
                        ord(upc) = RS5.Fields("unit").Value
                        upc = upc + 1
                        ord(upc) = ""
                        upc = upc + 1
                        If RS5.Fields("qty1").Value < 0 Then
                            ord(upc) = FormatQty(RS5.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("qty1").Value * -1), 2)
                            upc = upc + 1
                        Else
                            ord(upc) = FormatQty(RS5.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(RS5.Fields("qty1").Value), 2)
                            upc = upc + 1
                        End If
                        If IsDBNull(RS5.Fields("tlqty1").Value) Then
                            mTotOrdQty3 = 0
                        Else
                            mTotOrdQty3 = RS5.Fields("tlqty1").Value
                        End If
                        ' Flipping qty1 back gives the raw v1, v2 or v3 sum of the method-2 rows,
                        ' which is added to the balance.
                        RS5.Fields("qty1").Value = RS5.Fields("qty1").Value * -1
                        If mTotOrdQty1 = 0 Then
                            mTotOrdQty2 = mTotOrdQty3 + RS5.Fields("qty1").Value
                            mTotOrdQty1 = 1
                        Else
                            mTotOrdQty4 = mTotOrdQty2 + RS5.Fields("qty1").Value
                            mTotOrdQty2 = mTotOrdQty4
                        End If
                        If mTotOrdQty2 < 0 Then
                            ord(upc) = FormatQty(mTotOrdQty2 * -1, 2)
                            upc = upc + 1
                        Else
                            ord(upc) = FormatQty(mTotOrdQty2, 2)
                            upc = upc + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(RS5.Fields("tlqty1").Value) Then ord(upc) = FormatQty(mTotOrder / RS5.Fields("tlqty1").Value, 2)
                            upc = upc + 1
                            ' The amount cell is the rate times the signed pending balance, e.g.
                            ' 5000/100 × 50 = 2500.00, and is added to the amount column's footer.
                            If Not IsDBNull(RS5.Fields("tlqty1").Value) Then ord(upc) = FormatQty(mTotOrder / RS5.Fields("tlqty1").Value * mTotOrdQty2, 2)
                            If Len(Trim(Throw_Total_Footer(upc))) = 0 Then
                                Throw_Total_Footer(upc) = 0
                            End If
                            If Not IsDBNull(RS5.Fields("tlqty1").Value) Then Throw_Total_Footer(upc) = FormatQty(Throw_Total_Footer(upc) + CDbl(mTotOrder / RS5.Fields("tlqty1").Value * mTotOrdQty2), 2)
                            upc = upc + 1
                        End If
                    End If
                    msglst = New ListViewItem(ord)
                    msglst.Tag = RS5.Fields("vchcode").Value & ";" & RS5.Fields("series").Value & ";" & RS5.Fields("vchtype").Value & ";"
                    MastList.Items.Add(msglst)
                End If

                RS5.MoveNext()
            Loop
        End If
        ' These closing steps run on both branches. The list shows in details view with grid lines
        ' and whole-row selection, both shared flags are set True, the bar is hidden, and DoEvents
        ' lets the form repaint before returning.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
