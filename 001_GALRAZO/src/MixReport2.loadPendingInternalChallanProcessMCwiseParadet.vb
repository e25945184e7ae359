' Builds a pending-quantity report in a ListView for one job, item and party. It lays out the
' columns, then composes one SQL text that unions ordered rows (method 1) with adjustment rows
' (method 2), runs it through REP_QUERY and turns each row into a list item. Ordered rows show the
' aggregate ordered quantity and amount. Adjustment rows show the adjusted quantity and a pending
' balance that starts from the ordered total and is carried from row to row. Column totals
' accumulate into Throw_Total_Footer at the same index as the list column, and
' AppGlobals.reportAbort governs the row loop.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' All input comes from ReportFilters by position. Index 0 is a name resolved as master type 11
    ''' and matched to partycode (also shown as MC Name), 1 the job id, 2 the item name (master type
    ''' 6), 3 and 4 the period, and 5 "Due" to filter on due date. Index 6 is the unit mode ("All",
    ''' "Main", "Alternate" or "Sub"), 7 is "Y" for price and value columns, 8 refcode, 9 rectype,
    ''' and 10 to 14 the five parameter names.
    ''' </summary>
    Public Sub loadPendingInternalChallanProcessMCwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Count of rows read so far, starting at 1; it drives the progress bar percentage.
        Dim ipcnt As Integer

        ' When the refresh box is ticked and a load has already happened, the rebuild is skipped.
        ' The flags are set, the bar is hidden and control jumps to dk, so the list keeps its
        ' current rows and only its display settings are reapplied.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo dk
        Else
            ' Marking ReportReload here means the next call with RefreshReport ticked takes the
            ' skip path above; the caller has to set it back to False to force a fresh load.
            ReportReload = True
        End If

        Dim vchlist1, parafilter, qrystr, xud As String
        Dim msrno, pargrpcode, mastertype, newgroup As Long
        Dim master() As String
        Dim lvwitm As ListViewItem
        ' noy receives the code returned by each parameter-name lookup, and y is the running
        ' column index used while a row is filled.
        Dim noy, y, y1 As Integer
        Dim REP_MASTER_CONFIG As MasterConfig.udtMasterItemGrp

        ' Running-balance state for adjustment rows. pmtlqty1, patlqty1, psatlqty1 and pqty11 hold
        ' the pending balance for the main, alternate, sub and single-unit layouts. mtlqty1,
        ' aatlqty1, satlqty1 and qty1 are used as 0/1 flags recording whether the first adjustment
        ' row has already seeded that balance.
        Dim pqty11, qty1, tlaqty11, tlqty1, tlamt, amt, pmtlqty1, mtlqty1, atlqty1, tlmqty1, patlqty1, aatlqty1, paqty11, tlaqty1, psatlqty1, satlqty1, patlqty11, tlsqty1 As Double
        ' Voucher types accepted for the outer rows of the ordered half of the query; the
        ' adjustment half applies no voucher-type list.
        vchlist1 = "11,4,39"
        ' CLng forces refcode and rectype to whole numbers before they are written into the SQL
        ' text. A non-numeric filter therefore raises a conversion error here instead of producing
        ' a malformed query.
        Dim refcodeval As String = CStr(CLng(ReportFilters.Item(8)))
        Dim rectypeval As String = CStr(CLng(ReportFilters.Item(9)))
        LableHading.Text = "Pending Internal Challan MC wise Parameters details"

        ' Both the items and the columns are cleared, because the column layout built below
        ' depends on the unit mode and the price flag and can differ between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        Call MastList.Refresh()
        ' Throw_Total_Footer is indexed by list column further down, and each total is added onto
        ' whatever value this call leaves in the array.
        Call ReshMastHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call ReshMastHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

#Region "Heading Setting"

        ' The item's parameter-group configuration decides below whether parameter names are
        ' looked up with or without the item's parameter group code.
        REP_MASTER_CONFIG = mastconfig.LoadItemGrpMaster(msmaster.MasterCode2ParGrpCode(msmaster.MasterName2Code(ReportFilters.Item(2), 6)))
        ' The first seven columns (indexes 0 to 6) are the same in every mode. Quantity columns
        ' start at index 7, and the row-filling code relies on this fixed order.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Process", 150, HorizontalAlignment.Left)

        ' In "All" mode each of the three units gets unit, ordered, adjusted and pending columns.
        ' With price on, a Price column follows each unit and v11 comes last: indexes 7–11 main,
        ' 12–16 alternate, 17–21 sub and 22 for v11, 23 columns in all. Without price the columns
        ' end at index 18.
        If ReportFilters.Item(6) = "All" Then

            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)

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
                MastList.Columns.Add("v11", 100, HorizontalAlignment.Right)
            End If

        Else
            ' Every other mode shows one set: unit at 7, ordered at 8, adjusted at 9 and pending
            ' at 10, plus Price at 11 and v11 at 12 when price is on.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("v11", 100, HorizontalAlignment.Right)
            End If
        End If

        ' The header shows the display name of each of the five parameter filters, taken from the
        ' same entries 10 to 14 that filter the query below.
        Lbl_Header3.Text = "Para 1 : " & msmaster.MasterParameterCode2Name(ReportFilters.Item(10)) & ",Para 2 : " & msmaster.MasterParameterCode2Name(ReportFilters.Item(11)) & ",Para 3 : " & msmaster.MasterParameterCode2Name(ReportFilters.Item(12)) & ",Para 4 : " & msmaster.MasterParameterCode2Name(ReportFilters.Item(13)) & ",Para 5 : " & msmaster.MasterParameterCode2Name(ReportFilters.Item(14))

        ' Dates are shown through datefinyear when the company uses fiscal-year dating, otherwise
        ' as day-month-year; each row's dates follow the same choice.
        If AppGlobals.Comp_CompanyDateType = fiscalYear Then
            Lbl_Header2.Text = "From : " & datefinyear(CDate(ReportFilters.Item(3))) & " To : " & datefinyear(CDate(ReportFilters.Item(4)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If


        ' The name shown here is the same entry that is resolved to partycode in the query filter.
        Lbl_Header4.Text = "MC Name : " & ReportFilters.Item(0)

#End Region

        ' xud is appended to the quantity and amount subqueries. It restricts the inner rows
        ' (alias ip) to the report period, on due date when filter 5 is "Due" and on voucher date
        ' otherwise. It also ties them to the outer row's five parameter values, so each aggregate
        ' is per parameter combination.
        If ReportFilters.Item(5) = "Due" Then
            xud = " and ip.duedate>=" & datesep(CDate(ReportFilters.Item(3))) & " and ip.duedate<=" & datesep(CDate(ReportFilters.Item(4))) & " and ip.para1=trackfinishgoods.para1 and ip.para2=trackfinishgoods.para2 and ip.para3=trackfinishgoods.para3 and ip.para4=trackfinishgoods.para4 and ip.para5=trackfinishgoods.para5"
        Else
            xud = " and ip.dated>=" & datesep(CDate(ReportFilters.Item(3))) & " and ip.dated<=" & datesep(CDate(ReportFilters.Item(4))) & " and ip.para1=trackfinishgoods.para1 and ip.para2=trackfinishgoods.para2 and ip.para3=trackfinishgoods.para3 and ip.para4=trackfinishgoods.para4 and ip.para5=trackfinishgoods.para5"
        End If
        ' Each row later blanks indexes 0 to 37; the widest layout writes 23 cells.
        master = New String(40) {} 'This size of array is fix Now  : If not fix can take Ultimate array size 
        msrno = -1
        parafilter = ""
        ' First half of the union: ordered rows (method 1). Iname and pname are names looked up in
        ' master1 for the row's mccode and partycode.
        qrystr = "select dated,refcode,jobid,duedate,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,processcode,seriescode as series,(select name from master1 as m where m.code=trackfinishgoods.mccode)as Iname,"
        qrystr = qrystr & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
        ' In this half each quantity subquery sums v1, v2 or v3 over all method 1 rows sharing the
        ' outer mccode and parameters in the period, with any voucher type other than 0, not just
        ' the outer voucher. The tl and p columns are constant 0 so this half has the same column
        ' list as the second half, as UNION ALL requires.
        If ReportFilters.Item(6) = "All" Then
            qrystr = qrystr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' Unit names come from master1. The unit code sits in v1, v4 or v8 of the mastertype 6
            ' record for mccode, and the name is then fetched by that code. Main, alternate and
            ' sub units pair with quantity fields v1, v2 and v3.
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as munit, "
            qrystr = qrystr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as aqty1,0 as tlaqty1,0 as paqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as aunit, "
            qrystr = qrystr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as sqty1,0 as tlsqty1,0 as psqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as sunit, "
        ElseIf ReportFilters.Item(6) = "Main" Then
            qrystr = qrystr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as qty1,0 as tlqty1,0 as pqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as unit, "
        ElseIf ReportFilters.Item(6) = "Alternate" Then
            qrystr = qrystr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as qty1,0 as tlqty1,0 as pqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as unit, "
        ElseIf ReportFilters.Item(6) = "Sub" Then
            qrystr = qrystr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as qty1,0 as tlqty1,0 as pqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as unit, "
        End If
        ' amt is the v11 total of the ordered rows; the row code derives a price as amt divided by
        ' quantity.
        qrystr = qrystr & " (select sum(v11) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as amt,0 as tlamt"
        ' Outer filter for the ordered half: method 1, the given rectype, voucher types from
        ' vchlist1, and the period on the same date basis as xud.
        If ReportFilters.Item(5) = "Due" Then
            qrystr = qrystr & "  from trackfinishgoods where  method=1 and rectype = " & rectypeval & "  and vchtype in(" & vchlist1 & ")  and duedate>=" & datesep(CDate(ReportFilters.Item(3))) & "  and duedate<=" & datesep(CDate(ReportFilters.Item(4))) & ""


        Else
            qrystr = qrystr & "  from trackfinishgoods where  method=1 and rectype = " & rectypeval & "  and vchtype in(" & vchlist1 & ")  and dated>=" & datesep(CDate(ReportFilters.Item(3))) & "  and dated<=" & datesep(CDate(ReportFilters.Item(4))) & ""
        End If
        ' Item and party names are turned into codes with master types 6 and 11. jobid is quoted
        ' with each embedded single quote doubled, so A'B becomes A''B inside the SQL literal.
        qrystr = qrystr & " and itemcode = " & msmaster.MasterName2Code(ReportFilters.Item(2), 6) & "  "
        qrystr = qrystr & " and partycode = " & msmaster.MasterName2Code(ReportFilters.Item(0), 11) & ""
        qrystr = qrystr & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & refcodeval & " " & " and rectype = " & rectypeval & ""

        ' ParameterConfigType 0 looks parameter names up without a group; any other value resolves
        ' them within the item's parameter group.
        If REP_MASTER_CONFIG.ParameterConfigType = 0 Then

            ' An empty filter adds no condition. A lookup result of 0 means the name is not a
            ' known parameter, so the column is compared with the typed text. Otherwise the column
            ' is compared with the coded form: the literal prefix followed by the parameter code.
            If ReportFilters.Item(10) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(10), 1)
                If noy = 0 Then
                    parafilter = parafilter & " and para1 = '" & ReportFilters.Item(10) & "'"
                Else
                    parafilter = parafilter & " and para1 = '@#@#@#" & noy & "'"
                End If
            End If


            ' Same pattern for parameter 2; the second argument of MasterParaName2Code is the
            ' parameter slot, 1 to 5, matching the para column being filtered.
            If ReportFilters.Item(11) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(11), 2)
                If noy = 0 Then
                    parafilter = parafilter & " and para2 = '" & ReportFilters.Item(11) & "'"
                Else
                    parafilter = parafilter & " and para2 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(12) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(12), 3)
                If noy = 0 Then
                    parafilter = parafilter & " and para3 = '" & ReportFilters.Item(12) & "'"
                Else
                    parafilter = parafilter & " and para3 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(13) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(13), 4)
                If noy = 0 Then
                    parafilter = parafilter & " and para4 = '" & ReportFilters.Item(13) & "'"
                Else
                    parafilter = parafilter & " and para4 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(14) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(14), 5)
                If noy = 0 Then
                    parafilter = parafilter & " and para5 = '" & ReportFilters.Item(14) & "'"
                Else
                    parafilter = parafilter & " and para5 = '@#@#@#" & noy & "'"
                End If
            End If

        Else
            ' pargrpcode is the item's parameter group, passed as the fourth argument so that
            ' names are matched within that group.
            pargrpcode = msmaster.MasterCode2ParGrpCode(msmaster.MasterName2Code(ReportFilters.Item(2), 6))
            If ReportFilters.Item(10) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(10), 1, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para1 = '" & ReportFilters.Item(10) & "'"
                Else
                    parafilter = parafilter & " and para1 = '@#@#@#" & noy & "'"
                End If
            End If


            If ReportFilters.Item(11) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(11), 2, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para2 = '" & ReportFilters.Item(11) & "'"
                Else
                    parafilter = parafilter & " and para2 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(12) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(12), 3, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para3 = '" & ReportFilters.Item(12) & "'"
                Else
                    parafilter = parafilter & " and para3 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(13) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(13), 4, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para4 = '" & ReportFilters.Item(13) & "'"
                Else
                    parafilter = parafilter & " and para4 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(14) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(14), 5, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para5 = '" & ReportFilters.Item(14) & "'"
                Else
                    parafilter = parafilter & " and para5 = '@#@#@#" & noy & "'"
                End If
            End If
        End If

        ' Every non-aggregate column of the select list is grouped on, so identical ordered rows
        ' collapse into one list line.
        qrystr = qrystr & parafilter & " group by dated,refcode,jobid,duedate,mccode,method,partycode,processcode,seriescode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
        'Pending Qty 
        qrystr = qrystr & " union all "
        ' Second half: adjustment rows (method 2), with exactly the same column order and aliases
        ' as the first half.
        qrystr = qrystr & " select dated,refcode,jobid,duedate,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,processcode,seriescode as series,(select name from master1 as m where m.code=trackfinishgoods.mccode)as Iname,"
        qrystr = qrystr & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
        If ReportFilters.Item(6) = "All" Then


            ' For each adjustment row, mqty1 is minus the v1 total of method 2 rows for this
            ' mccode and this voucher (vchcode) in the period, so v1 of -30 gives 30. tlmqty1 is
            ' the ordered total, computed exactly as mqty1 in the first half. pmqty1 sums v1 for
            ' this voucher with no method or period filter.
            qrystr = qrystr & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=2 " & xud & ") as mqty1,"
            qrystr = qrystr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as tlmqty1,"
            qrystr = qrystr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & ") as pmqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as munit, "
            ' The alternate block repeats the main-unit triple on v2, and the sub block below
            ' repeats it on v3.
            qrystr = qrystr & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=2 " & xud & ") as aqty1,"
            qrystr = qrystr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as tlaqty1,"
            qrystr = qrystr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & ") as paqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as aunit, "
            qrystr = qrystr & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=2 " & xud & ") as sqty1,"
            qrystr = qrystr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as tlsqty1,"
            qrystr = qrystr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & ") as psqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as sunit, "
        ElseIf ReportFilters.Item(6) = "Main" Then
            ' Single-unit modes build the same three aggregates under the names qty1, tlqty1 and
            ' pqty1.
            qrystr = qrystr & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=2 " & xud & ") as qty1,"
            qrystr = qrystr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as tlqty1,"
            qrystr = qrystr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & ") as pqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as unit, "
        ElseIf ReportFilters.Item(6) = "Alternate" Then

            qrystr = qrystr & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=2 " & xud & ") as qty1,"
            qrystr = qrystr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as tlqty1,"
            qrystr = qrystr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & ") as pqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as unit, "
        ElseIf ReportFilters.Item(6) = "Sub" Then

            qrystr = qrystr & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=2 " & xud & ") as qty1,"
            qrystr = qrystr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as tlqty1,"
            qrystr = qrystr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & ") as pqty1,"
            qrystr = qrystr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.mccode " & " and m.mastertype=6))" & "as unit, "
        End If
        ' amt here is minus the v11 total of the voucher's adjustment rows. tlamt is the v11 total
        ' of the ordered rows, which the row code divides by the ordered quantity to get a price.
        qrystr = qrystr & " (select sum(v11)*-1 from trackfinishgoods as ip where ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=2 " & xud & ") as amt,"
        qrystr = qrystr & " (select sum(v11) from trackfinishgoods as ip where  ip.rectype = " & rectypeval & " " & " and ip.mccode=trackfinishgoods.mccode " & " and ip.vchtype<>0" & "     and ip.refcode=" & refcodeval & " " & " and ip.method=1 " & xud & ") as tlamt"
        ' Outer filter for the adjustment half: method 2 and rectype in the period, with no
        ' voucher-type list.
        If ReportFilters.Item(5) = "Due" Then
            qrystr = qrystr & "  from trackfinishgoods where method=2 and rectype = " & rectypeval & "  and duedate>=" & datesep(CDate(ReportFilters.Item(3))) & "  and duedate<=" & datesep(CDate(ReportFilters.Item(4))) & ""
        Else
            qrystr = qrystr & "  from trackfinishgoods where method=2 and rectype = " & rectypeval & " and dated>=" & datesep(CDate(ReportFilters.Item(3))) & "  and dated<=" & datesep(CDate(ReportFilters.Item(4))) & ""
        End If



        ' Same item, party, job, refcode and rectype filters as the first half.
        qrystr = qrystr & " and itemcode = " & msmaster.MasterName2Code(ReportFilters.Item(2), 6) & "  "
        qrystr = qrystr & " and partycode = " & msmaster.MasterName2Code(ReportFilters.Item(0), 11) & ""
        qrystr = qrystr & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & refcodeval & " " & " and rectype = " & rectypeval & ""


        ' parafilter is not cleared before this block, so it still holds the first half's
        ' conditions and each one is appended again. An equality repeated under AND selects the
        ' same rows, so both halves are filtered on the same parameters.
        If REP_MASTER_CONFIG.ParameterConfigType = 0 Then

            If ReportFilters.Item(10) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(10), 1)
                If noy = 0 Then
                    parafilter = parafilter & " and para1 = '" & ReportFilters.Item(10) & "'"
                Else
                    parafilter = parafilter & " and para1 = '@#@#@#" & noy & "'"
                End If
            End If


            If ReportFilters.Item(11) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(11), 2)
                If noy = 0 Then
                    parafilter = parafilter & " and para2 = '" & ReportFilters.Item(11) & "'"
                Else
                    parafilter = parafilter & " and para2 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(12) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(12), 3)
                If noy = 0 Then
                    parafilter = parafilter & " and para3 = '" & ReportFilters.Item(12) & "'"
                Else
                    parafilter = parafilter & " and para3 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(13) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(13), 4)
                If noy = 0 Then
                    parafilter = parafilter & " and para4 = '" & ReportFilters.Item(13) & "'"
                Else
                    parafilter = parafilter & " and para4 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(14) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(14), 5)
                If noy = 0 Then
                    parafilter = parafilter & " and para5 = '" & ReportFilters.Item(14) & "'"
                Else
                    parafilter = parafilter & " and para5 = '@#@#@#" & noy & "'"
                End If
            End If

        Else
            pargrpcode = msmaster.MasterCode2ParGrpCode(msmaster.MasterName2Code(ReportFilters.Item(2), 6))
            If ReportFilters.Item(10) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(10), 1, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para1 = '" & ReportFilters.Item(10) & "'"
                Else
                    parafilter = parafilter & " and para1 = '@#@#@#" & noy & "'"
                End If
            End If


            If ReportFilters.Item(11) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(11), 2, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para2 = '" & ReportFilters.Item(11) & "'"
                Else
                    parafilter = parafilter & " and para2 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(12) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(12), 3, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para3 = '" & ReportFilters.Item(12) & "'"
                Else
                    parafilter = parafilter & " and para3 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(13) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(13), 4, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para4 = '" & ReportFilters.Item(13) & "'"
                Else
                    parafilter = parafilter & " and para4 = '@#@#@#" & noy & "'"
                End If
            End If

            If ReportFilters.Item(14) <> "" Then
                noy = msmaster.MasterParaName2Code(ReportFilters.Item(14), 5, 0, pargrpcode)
                If noy = 0 Then
                    parafilter = parafilter & " and para5 = '" & ReportFilters.Item(14) & "'"
                Else
                    parafilter = parafilter & " and para5 = '@#@#@#" & noy & "'"
                End If
            End If

        End If
        ' Rows come back by date, then job, then method, so ordered rows precede adjustment rows
        ' of the same date and job. The carried pending balance follows this order.
        qrystr = qrystr & parafilter & " group by dated,refcode,jobid,duedate,mccode,method,partycode,processcode,seriescode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"

        ' All balances and flags start at zero, so the first adjustment row of each unit seeds its
        ' balance from the ordered total.
        pqty11 = 0
        qty1 = 0
        tlaqty11 = 0
        tlqty1 = 0
        tlamt = 0
        amt = 0
        pmtlqty1 = 0
        mtlqty1 = 0
        atlqty1 = 0
        tlmqty1 = 0
        patlqty1 = 0
        aatlqty1 = 0
        paqty11 = 0
        tlaqty1 = 0
        psatlqty1 = 0
        satlqty1 = 0
        patlqty11 = 0
        tlsqty1 = 0


        ' RunSqlQueryReturn hands back the recordset read below, which replaces the New instance
        ' created on this line.
        Dim rs = New ADODB.Recordset
        rs = REP_QUERY.RunSqlQueryReturn(qrystr)
        ipcnt = 1
        ' Each record becomes one list item; the method field chooses between the ordered-row and
        ' adjustment-row layouts.
        Do While Not rs.EOF
            ' This loop only runs while AppGlobals.reportAbort is False, and this method sets it
            ' True on every exit, so the caller has to clear it before each load or no rows are
            ' added.
            If AppGlobals.reportAbort = True Then
                Exit Do
            End If
            ' The percentage uses ipcnt before it is incremented. With 4 records the bar shows 25,
            ' 50, 75 and 100.
            PrgressBar.Value = ((ipcnt / rs.RecordCount) * 100)
            ipcnt = ipcnt + 1

            ' Cells are reset so that columns a row leaves blank, including price cells skipped
            ' when a total is null, do not show the previous row's values.
            master(0) = ""
            master(1) = ""
            master(2) = ""
            master(3) = ""
            master(4) = ""
            master(5) = ""
            master(6) = ""
            master(7) = ""
            master(8) = ""
            master(9) = ""
            master(10) = ""
            master(11) = ""
            master(12) = ""
            master(13) = ""
            master(14) = ""
            master(15) = ""
            master(16) = ""
            master(17) = ""
            master(18) = ""
            master(19) = ""
            master(20) = ""
            master(21) = ""
            master(22) = ""
            master(23) = ""
            master(24) = ""
            master(25) = ""
            master(26) = ""
            master(27) = ""
            master(28) = ""
            master(29) = ""
            master(30) = ""
            master(31) = ""
            master(32) = ""
            master(33) = ""
            master(34) = ""
            master(35) = ""
            master(36) = ""
            master(37) = ""
            ' Each write is followed by y = y + 1, so the order of writes below must match the
            ' order in which columns were added. Throw_Total_Footer(y) totals that same column.
            y = 0

            ' Ordered rows fill the ordered-quantity column and leave the adjusted and pending
            ' columns blank.
            If rs.Fields("method").Value = 1 Then

                ' amt is made non-negative: a null total becomes 0 and a negative total is
                ' flipped, so -500 becomes 500.
                If IsDBNull(rs.Fields("amt").Value) Then
                    amt = 0
                Else
                    If rs.Fields("amt").Value < 0 Then
                        amt = rs.Fields("amt").Value * -1
                    Else
                        amt = rs.Fields("amt").Value
                    End If
                End If

                ' Ref. No. shows the job id, followed by date and due date in the display format
                ' chosen above.
                master(y) = rs.Fields("jobid").Value
                y = y + 1
                If (AppGlobals.Comp_CompanyDateType = fiscalYear) Then
                    master(y) = datefinyear(CDate(rs.Fields("dated").Value))
                Else
                    master(y) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                y = y + 1
                If (AppGlobals.Comp_CompanyDateType = fiscalYear) Then
                    master(y) = datefinyear(CDate(rs.Fields("duedate").Value))
                Else
                    master(y) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                End If
                y = y + 1
                master(y) = Trim(rs.Fields("vchno").Value)
                y = y + 1
                ' The Type column shows the voucher type's short name, and Process shows the name
                ' of processcode.
                master(y) = msmaster.Vchtype2ShortName(rs.Fields("vchtype").Value)
                y = y + 1
                master(y) = rs.Fields("pname").Value
                y = y + 1
                master(y) = msmaster.MasterCode2Name(rs.Fields("processcode").Value)
                y = y + 1

                If ReportFilters.Item(6) = "All" Then

                    master(y) = rs.Fields("munit").Value
                    y = y + 1

                    ' The ordered quantity is written and added to the footer for this column. A
                    ' blank footer entry is set to 0 first so that CDbl receives a number rather
                    ' than an empty string.
                    master(y) = ccur(rs.Fields("mqty1").Value)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                        Throw_Total_Footer(y) = 0
                    End If
                    Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("mqty1").Value))
                    y = y + 1

                    master(y) = ""
                    y = y + 1

                    master(y) = ""
                    y = y + 1
                    If ReportFilters.Item(7) = "Y" Then
                        ' Price is amount over ordered quantity: amt 500 with mqty1 20 gives 25.
                        ' The alternate and sub prices divide the same amt by their own
                        ' quantities.
                        master(y) = ccur(amt / rs.Fields("mqty1").Value)
                        y = y + 1
                    End If

                    master(y) = rs.Fields("aunit").Value
                    y = y + 1

                    master(y) = ccur(rs.Fields("aqty1").Value)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                        Throw_Total_Footer(y) = 0
                    End If
                    Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("aqty1").Value))
                    y = y + 1

                    master(y) = ""
                    y = y + 1

                    master(y) = ""
                    y = y + 1
                    If ReportFilters.Item(7) = "Y" Then
                        master(y) = ccur(amt / rs.Fields("aqty1").Value)
                        y = y + 1
                    End If
                    master(y) = rs.Fields("sunit").Value
                    y = y + 1

                    master(y) = ccur(rs.Fields("sqty1").Value)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                        Throw_Total_Footer(y) = 0
                    End If
                    Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("sqty1").Value))
                    y = y + 1

                    master(y) = ""
                    y = y + 1

                    master(y) = ""
                    y = y + 1
                    If ReportFilters.Item(7) = "Y" Then
                        master(y) = ccur(amt / rs.Fields("sqty1").Value)
                        y = y + 1

                        ' The v11 column shows amt and adds it to the footer at index 22.
                        master(y) = ccur(amt)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + amt)
                        y = y + 1
                    End If

                Else
                    ' Single-unit layout: unit at 7, ordered quantity at 8 and blanks at 9 and 10.
                    ' With price on, price goes at 11 and amount at 12.
                    master(y) = rs.Fields("unit").Value
                    y = y + 1

                    master(y) = ccur(rs.Fields("qty1").Value)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                        Throw_Total_Footer(y) = 0
                    End If
                    Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("qty1").Value))
                    y = y + 1

                    master(y) = ""
                    y = y + 1

                    master(y) = ""
                    y = y + 1
                    If ReportFilters.Item(7) = "Y" Then
                        master(y) = ccur(amt / rs.Fields("qty1").Value)
                        y = y + 1
                        master(y) = ccur(amt)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + amt)
                        y = y + 1
                    End If

                End If

                ' The tag packs vchcode, series and vchtype separated by semicolons, with a
                ' trailing semicolon, so the three values can be split back out of a selected
                ' item.
                lvwitm = New ListViewItem(master)
                lvwitm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvwitm)
            Else
                ' Adjustment rows use tlamt, the ordered amount, made non-negative the same way as
                ' amt above.
                If IsDBNull(rs.Fields("tlamt").Value) Then
                    tlamt = 0
                Else
                    If rs.Fields("tlamt").Value < 0 Then
                        tlamt = rs.Fields("tlamt").Value * -1
                    Else
                        tlamt = rs.Fields("tlamt").Value
                    End If
                End If

                master(y) = rs.Fields("jobid").Value
                y = y + 1
                If (AppGlobals.Comp_CompanyDateType = fiscalYear) Then
                    master(y) = datefinyear(CDate(rs.Fields("dated").Value))
                Else
                    master(y) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                y = y + 1
                If (AppGlobals.Comp_CompanyDateType = fiscalYear) Then
                    master(y) = datefinyear(CDate(rs.Fields("duedate").Value))
                Else
                    master(y) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                End If
                y = y + 1
                master(y) = Trim(rs.Fields("vchno").Value)
                y = y + 1
                master(y) = msmaster.Vchtype2ShortName(rs.Fields("vchtype").Value)
                y = y + 1
                master(y) = rs.Fields("pname").Value
                y = y + 1
                master(y) = msmaster.MasterCode2Name(rs.Fields("processcode").Value)
                y = y + 1

                If ReportFilters.Item(6) = "All" Then

                    master(y) = rs.Fields("munit").Value
                    y = y + 1


                    ' The ordered column is left blank on adjustment rows.
                    master(y) = ""
                    y = y + 1

                    ' The adjusted quantity is shown and totalled as a positive number whatever
                    ' its sign.
                    If rs.Fields("mqty1").Value < 0 Then
                        master(y) = ccur(rs.Fields("mqty1").Value * -1)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("mqty1").Value * -1))
                        y = y + 1
                    Else
                        master(y) = ccur(rs.Fields("mqty1").Value)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("mqty1").Value))
                        y = y + 1
                    End If

                    ' A null ordered total counts as 0, so the balance then starts from the
                    ' adjustment alone.
                    If IsDBNull(rs.Fields("tlmqty1").Value) Then
                        tlmqty1 = 0
                    Else
                        tlmqty1 = rs.Fields("tlmqty1").Value
                    End If

                    ' The sign-flipped value is written back into the recordset field. From here
                    ' on, mqty1 holds the plain v1 total of the voucher's adjustments, for example
                    ' -30 rather than 30.
                    rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1

                    ' The first adjustment row seeds the balance as ordered total plus that v1
                    ' total, and later rows add their own v1 total. Example: ordered 100, then
                    ' adjustments of -30 and -20, give pending 70 and then 50. The flag is never
                    ' reset in the loop, so one balance runs across all rows.
                    If mtlqty1 = 0 Then
                        pmtlqty1 = tlmqty1 + rs.Fields("mqty1").Value
                        mtlqty1 = 1
                    Else
                        atlqty1 = pmtlqty1 + rs.Fields("mqty1").Value
                        pmtlqty1 = atlqty1
                    End If

                    ' The pending column shows the balance without its sign.
                    If pmtlqty1 < 0 Then
                        master(y) = ccur((pmtlqty1 * -1))
                        y = y + 1
                    Else
                        master(y) = ccur(pmtlqty1)
                        y = y + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        ' Price is the ordered amount over the ordered quantity. When tlmqty1 is
                        ' null the cell stays blank, but y still advances so the following columns
                        ' keep their place.
                        If Not IsDBNull(rs.Fields("tlmqty1").Value) Then master(y) = ccur(tlamt / rs.Fields("tlmqty1").Value)
                        y = y + 1
                    End If

                    ' The alternate unit repeats the main-unit steps with aqty1 and tlaqty1,
                    ' keeping its own balance in patlqty1 and its own first-row flag in aatlqty1.
                    master(y) = rs.Fields("aunit").Value
                    y = y + 1

                    master(y) = ""
                    y = y + 1

                    If rs.Fields("aqty1").Value < 0 Then
                        master(y) = ccur(rs.Fields("aqty1").Value * -1)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("aqty1").Value * -1))
                        y = y + 1
                    Else
                        master(y) = ccur(rs.Fields("aqty1").Value)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("aqty1").Value))
                        y = y + 1
                    End If

                    If IsDBNull(rs.Fields("tlaqty1").Value) Then
                        tlaqty1 = 0
                    Else
                        tlaqty1 = rs.Fields("tlaqty1").Value
                    End If

                    ' Flipping aqty1 back to the plain v2 total before it is added keeps the
                    ' alternate balance on the same sign rule as the main one.
                    rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1

                    If aatlqty1 = 0 Then
                        patlqty1 = tlaqty1 + rs.Fields("aqty1").Value
                        aatlqty1 = 1
                    Else
                        paqty11 = patlqty1 + rs.Fields("aqty1").Value
                        patlqty1 = paqty11
                    End If

                    If patlqty1 < 0 Then
                        master(y) = ccur((patlqty1 * -1))
                        y = y + 1
                    Else
                        master(y) = ccur((patlqty1))
                        y = y + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        If Not IsDBNull(rs.Fields("tlaqty1").Value) Then master(y) = ccur(tlamt / rs.Fields("tlaqty1").Value)
                        y = y + 1
                    End If

                    ' The sub unit repeats the steps once more with sqty1 and tlsqty1, keeping its
                    ' balance in psatlqty1 and its flag in satlqty1.
                    master(y) = rs.Fields("sunit").Value
                    y = y + 1

                    master(y) = ""
                    y = y + 1

                    If rs.Fields("sqty1").Value < 0 Then
                        master(y) = ccur(rs.Fields("sqty1").Value * -1)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("sqty1").Value * -1))
                        y = y + 1
                    Else
                        master(y) = ccur(rs.Fields("sqty1").Value)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("sqty1").Value))
                        y = y + 1
                    End If

                    If IsDBNull(rs.Fields("tlsqty1").Value) Then
                        tlsqty1 = 0
                    Else
                        tlsqty1 = rs.Fields("tlsqty1").Value
                    End If
                    rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1

                    If satlqty1 = 0 Then
                        psatlqty1 = tlsqty1 + rs.Fields("sqty1").Value
                        satlqty1 = 1
                    Else
                        patlqty11 = psatlqty1 + rs.Fields("sqty1").Value
                        psatlqty1 = patlqty11
                    End If

                    If psatlqty1 < 0 Then
                        master(y) = ccur((psatlqty1 * -1))
                        y = y + 1
                    Else
                        master(y) = ccur(psatlqty1)
                        y = y + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        If Not IsDBNull(rs.Fields("tlsqty1").Value) Then master(y) = ccur(tlamt / rs.Fields("tlsqty1").Value)
                        y = y + 1
                    End If

                    ' The v11 cell values the remaining main-unit balance at the ordered price.
                    ' With tlamt 500, tlmqty1 20 and pmtlqty1 12 it gives 25 × 12 = 300, which is
                    ' also added to the footer. It multiplies the signed balance, not the absolute
                    ' value shown.
                    If ReportFilters.Item(7) = "Y" Then
                        If Not IsDBNull(rs.Fields("tlmqty1").Value) Then master(y) = ccur((tlamt / rs.Fields("tlmqty1").Value) * pmtlqty1)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        If Not IsDBNull(rs.Fields("tlmqty1").Value) Then Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl((tlamt / rs.Fields("tlmqty1").Value) * pmtlqty1))
                        y = y + 1
                    End If

                Else
                    ' Single-unit adjustment rows follow the main-unit steps with qty1, tlqty1 and
                    ' the balance in pqty11. The local variable qty1 is the first-row flag and is
                    ' separate from the recordset field of the same name.
                    master(y) = rs.Fields("unit").Value
                    y = y + 1

                    master(y) = ""
                    y = y + 1

                    If rs.Fields("qty1").Value < 0 Then
                        master(y) = ccur(rs.Fields("qty1").Value * -1)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("qty1").Value * -1))
                        y = y + 1
                    Else
                        master(y) = ccur(rs.Fields("qty1").Value)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl(rs.Fields("qty1").Value))
                        y = y + 1
                    End If

                    If IsDBNull(rs.Fields("tlqty1").Value) Then
                        tlqty1 = 0
                    Else
                        tlqty1 = rs.Fields("tlqty1").Value
                    End If

                    rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1

                    If qty1 = 0 Then
                        pqty11 = tlqty1 + rs.Fields("qty1").Value
                        qty1 = 1
                    Else
                        tlaqty11 = pqty11 + rs.Fields("qty1").Value
                        pqty11 = tlaqty11
                    End If

                    If pqty11 < 0 Then
                        master(y) = ccur((pqty11 * -1))
                        y = y + 1
                    Else
                        master(y) = ccur(pqty11)
                        y = y + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        ' Price sits at index 11. The value cell at 12 is that price times the
                        ' signed pending balance and is totalled in the footer.
                        If Not IsDBNull(rs.Fields("tlqty1").Value) Then master(y) = ccur(tlamt / rs.Fields("tlqty1").Value)
                        y = y + 1
                        If Not IsDBNull(rs.Fields("tlqty1").Value) Then master(y) = ccur((tlamt / rs.Fields("tlqty1").Value) * pqty11)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then
                            Throw_Total_Footer(y) = 0
                        End If
                        If Not IsDBNull(rs.Fields("tlqty1").Value) Then Throw_Total_Footer(y) = ccur(CDbl(Throw_Total_Footer(y)) + CDbl((tlamt / rs.Fields("tlqty1").Value) * pqty11))
                        y = y + 1
                    End If

                End If

                ' The tag has the same semicolon-separated layout as on ordered rows, so selection
                ' handling treats both row kinds alike.
                lvwitm = New ListViewItem(master)
                lvwitm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvwitm)
            End If
            ' Advance to the next record; without it the loop would keep reading the same row.
            rs.MoveNext()
        Loop
        ' The recordset is closed only on this path; the skip path jumps past it because it never
        ' opens one.
        rs.Close()

' dk is the common exit reached after loading and from the skip path. It reapplies detail view,
' grid lines and full-row select, sets tmpentercnt and reportAbort to True, hides the progress bar
' and lets pending window messages run so the list repaints.
dk:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
