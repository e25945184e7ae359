' Builds a job work statement for finished goods in a ListView for one party, one item and one job
' ID. Each issue row (method 1, voucher type 11 or 39) is followed by its return rows (method 2,
' same refcode) in red, with a running pending quantity and per-column totals in
' Throw_Total_Footer. When ReportFilters(8) is "Y", item parameter columns from parameterconfig
' are added and quantities come from v3. Otherwise a plainer layout reads them from v1. Both paths
' fill a reused string buffer whose slot index equals the column index, and every path ends at
' ExitThisReport, which raises the abort and Enter flags, hides the progress bar and closes
' recordsets through CloseJobWorkRs.
Imports ADODB
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Partial Public Class AdvInvRepModule

    ''' <summary>
    ''' Arguments are ByRef, so ReportReload and the footer totals changed here reach the caller.
    ''' ReportFilters is read by position: 0 party name, 1 item name, 2 and 3 from and to dates, 5
    ''' unit column flag, 6 tracking ID flag, 7 job ID, 8 parameter mode, 10 date filter mode.
    ''' Throw_Total_Footer needs slots up to the highest column index used, and a blank slot counts
    ''' as zero.
    ''' </summary>
    Sub Loadjob_work_statementfg2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts rows of the current issue recordset, starting from 1, for the progress bar. It is
        ' set back to 1 before each issue query.
        Dim roworder As Long

        ' In parameter mode this holds the parameterconfig rows. It stays open through the whole
        ' outer loop because the cell-filling code reads numberofparameter from it, and it is
        ' closed only at ExitThisReport.
        Dim Rsmain As ADODB.Recordset
        ' Holds the return rows of one issue at a time. It is replaced for each issue, closed
        ' after each inner loop and closed again at exit, which CloseJobWorkRs allows.
        Dim RsTemp As ADODB.Recordset
        Dim LItem As ListViewItem
        Dim RF As Integer
        ' SQLStr1 carries the issue query and SQLStr2 the return query for the current issue.
        Dim SQLStr1 As String
        Dim SQLStr2 As String

        ' When the refresh box is checked and an earlier call already set ReportReload, the list
        ' is not rebuilt. The call only raises the abort and Enter flags, hides the progress bar
        ' and leaves through the shared exit. A first call with ReportReload False falls through
        ' and sets it below, so with the box checked the list is built once and later calls leave
        ' it as it is.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True      '''force the report list to check enter key
            AppGlobals.reportAbort = True  ''set report force abort
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint the hidden progress bar before the exit path runs.
            Application.DoEvents()
            GoTo ExitThisReport
        End If
        ' Because this argument is ByRef, the True reaches the caller and arms the guard above for
        ' the next call.
        ReportReload = True

        LableHading.Text = "Job Work Statement (FG)"

        ' Columns.Add appends, so both items and columns are cleared first. Without this, a rerun
        ' would show every header twice.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The header and footer labels are handed over together with the footer total array before
        ' any totals are added below.
        AssignHeadingFooterLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2,
                           Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' In parameter mode there is one column per configured item parameter, and quantities come
        ' from v3. The Else branch is the same listing without parameters and reads v1.
        If ReportFilters(8) = "Y" Then
            SQLStr1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in("

            Dim tmpProcess As MasterConfig.udtMasterItemGrp
            ' The item name in ReportFilters(1) becomes an item code (master type 6) and then its
            ' parent group code. That group's master record decides how parameters are configured.
            tmpProcess = enttmaster.LoadItemGrpMaster(oMs1.MasterCode2ParGrpCode(oMs1.MasterName2Code(ReportFilters(1), 6, 0)))
            '' 6 is Item
            If tmpProcess.ParameterConfigType = 0 Then
                ' With ParameterConfigType 0 the IN list holds only -1, so the lookup returns only
                ' config rows stored under group code -1.
                SQLStr1 = SQLStr1 & "-1)"
            Else
                ' Otherwise the IN list is a subquery that gives the item's parent group from
                ' master1, so the config of the item's own group is read.
                SQLStr1 = SQLStr1 & "select parentgrp from master1 as m where m.code=" & oMs1.MasterName2Code(ReportFilters(1), 6, 0) & ")"
            End If

            Rsmain = New ADODB.Recordset()
            ' Each row returned drives one full pass of the listing below. If no row is found,
            ' parameter mode adds no columns and no rows.
            Rsmain = ExecuteQuery.RunSqlQueryReturn(SQLStr1, 1)
            ' The column setup, the header text and the whole issue and return listing sit inside
            ' this loop. With more than one config row they run again for each row and append to
            ' the same list and footer totals.
            While Not Rsmain.EOF
                ' The four fixed columns come first, and buffer slots 0 to 3 fill them in the same
                ' order on every row.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Vch. No./Type", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)

                ' numberofparameter sets how many P columns are added, each titled with its label
                ' from p1 to p5. For example, 2 with a p1 of "Size" gives "P1(Size)" followed by a
                ' P2 header. A value outside 1 to 5 adds none. The cell code below uses the same
                ' test, which keeps cells under their headers.
                If Rsmain.Fields("numberofparameter").Value = 1 Then
                    MastList.Columns.Add("P1(" & Rsmain.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rsmain.Fields("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1(" & Rsmain.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & Rsmain.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rsmain.Fields("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1(" & Rsmain.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & Rsmain.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & Rsmain.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rsmain.Fields("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1(" & Rsmain.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & Rsmain.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & Rsmain.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & Rsmain.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rsmain.Fields("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1(" & Rsmain.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & Rsmain.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & Rsmain.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & Rsmain.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & Rsmain.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)

                End If

                ' The optional Unit column sits between the parameters and the quantities. The row
                ' code checks the same flag, so slot positions match the headers.
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                End If

                ' Totals for these three quantity columns are kept at the matching indexes of
                ' Throw_Total_Footer.
                MastList.Columns.Add("Delivery Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                ' When shown, Tracking ID is the last column and has no footer total.
                If ReportFilters(6) = "Y" Then
                    MastList.Columns.Add("Tracking ID", 100, HorizontalAlignment.Left)
                End If

                ' Details view is needed for the columns and subitems to appear.
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' Alignment is adjusted only after every column exists, using this report's key.
                Call AdjustColumnAlignment("job_work_statementfg2", MastList)

                Lbl_Header3.Text = "From : " & ReportFilters(2) & " To : " & ReportFilters(3)


                ' The date range header follows the company date setting: ToIndianDate for the
                ' Indian type, otherwise dd-MM-yyyy. ReportFilters(2) and (3) must parse with
                ' CDate, or this line throws.
                If AppGlobals.Comp_CompanyDateType = IndianDateType Then
                    Lbl_Header3.Text = "From : " & ToIndianDate(CDate(ReportFilters(2))) & " To : " & ToIndianDate(CDate(ReportFilters(3)))
                Else
                    Lbl_Header3.Text = "From : " & VB.Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(3)), "dd-MM-yyyy")

                End If

                Dim Throw_Vch_Rcds() As String, SignOnce As Boolean
                ' The row buffer. ReDim(40) gives slots 0 to 40, and each slot index is the column
                ' index of the cell it fills.
                ReDim Throw_Vch_Rcds(40)
                ' SignOnce is cleared again for each issue row, so the first return row under each
                ' issue seeds totdelivery from d_qty. Later return rows under it add to that value.
                SignOnce = False

                Dim itemamt As Double

                ' totdelivery carries the running pending quantity across the return rows of one
                ' issue.
                Dim totdelivery As Double
                Dim totadjusted As Double

                '''''CHANGING SIGN FOR BACK SIDE 

                'Carefull method 1 means job work issue, method 2 means its return 
                SQLStr1 = " select dated,duedated,jobid,vchcode,method,vchtype,seriescode,itemcode,Partycode,processcode,refcode,trackid,"
                SQLStr1 = SQLStr1 & " (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
                SQLStr1 = SQLStr1 & "   (select vchno from tran1 as t where t.vchcode=TrackFinishGoods.vchcode) as tempvchno,"
                SQLStr1 = SQLStr1 & "  (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
                SQLStr1 = SQLStr1 & "   (select para1 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter1,"
                SQLStr1 = SQLStr1 & "  (select para2 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter2,"
                SQLStr1 = SQLStr1 & "  (select para3 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter3,"
                SQLStr1 = SQLStr1 & "  (select para4 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter4,"
                SQLStr1 = SQLStr1 & "   (select para5 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter5,"
                SQLStr1 = SQLStr1 & " v3 as totalqty,v8, (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit"
                ' Only issue rows (method 1) of voucher type 11 or 39 for the chosen job ID are
                ' listed. Single quotes in the job ID are doubled so the SQL literal stays valid,
                ' and appending "" turns Nothing into an empty string.
                SQLStr1 = SQLStr1 & "  from TrackFinishGoods where method=1 and vchtype in (11,39) and jobid='" & Replace(ReportFilters(7) & "", "'", "''") & "'"
                ' The item and party filters use codes looked up from the names in
                ' ReportFilters(1) and (0). The party is resolved with master type 2.
                SQLStr1 = SQLStr1 & " and itemcode=" & oMs1.MasterName2Code(ReportFilters(1), 6, 0)
                SQLStr1 = SQLStr1 & " and Partycode=" & oMs1.MasterName2Code(ReportFilters(0), 2, 0) & " "
                ' The voucher must also appear in tran1 with type 11 or 39. The optional date
                ' conditions below are placed inside this subquery.
                SQLStr1 = SQLStr1 & "  and vchcode in  (select vchcode from tran1 where vchtype in(11,39)  "
                ' "Due" filters on duedated. "Pending" and "Both" both filter on dated over the
                ' same range. Any other value adds no date condition, so every matching issue is
                ' listed.
                If ReportFilters(10) = "Due" Then   ''' Due Date Pending
                    SQLStr1 = SQLStr1 & "  and duedated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and duedated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                ElseIf ReportFilters(10) = "Pending" Then  ''' Posting Date Pending
                    SQLStr1 = SQLStr1 & "  and dated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and dated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                ElseIf ReportFilters(10) = "Both" Then  ''' ALl Pending
                    SQLStr1 = SQLStr1 & "  and dated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and dated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                End If
                ' Closes the tran1 subquery and must come after the optional date conditions.
                SQLStr1 = SQLStr1 & "    )"
                ' Issues are ordered by date, then job, voucher and refcode, so they appear in
                ' time order and each one is followed directly by its returns.
                SQLStr1 = SQLStr1 & "  order by dated,jobid,vchcode,refcode"

                ' cum_total_delivery briefly holds the new running sum for a later return row
                ' before it is copied back into totdelivery.
                Dim cum_total_delivery As Double
                Dim cum_total_adjusted As Double
                Dim cum_total_pending As Double


                Dim running_delivery As Double
                Dim running_adjusted As Double

                cum_total_delivery = 0
                cum_total_adjusted = 0
                cum_total_pending = 0

                ' For the current return row, this is the original issue quantity d_qty, or 0 when
                ' the subquery finds no issue.
                Dim Delivery_found As Double
                Dim Back_side_qty As Double


                Dim RSDispatch As New ADODB.Recordset
                RSDispatch = ExecuteQuery.RunSqlQueryReturn(SQLStr1, 1)
                ' Starting at 1 makes the last of N rows give a progress value of exactly 100.
                roworder = 1

                ' Outer loop: for each issue, one issue row in the default colour, then its return
                ' rows in red.
                While Not RSDispatch.EOF


                    ' reportAbort is polled on every issue row so a long listing can be stopped
                    ' from outside. The issue recordset is closed before the jump, and the shared
                    ' exit closes the rest.
                    If AppGlobals.reportAbort = True Then
                        CloseJobWorkRs(RSDispatch)
                        GoTo ExitThisReport
                    End If

                    ' Progress is roworder divided by RecordCount, times 100. For example, the
                    ' third of four rows gives 75. This depends on RecordCount reporting the real
                    ' row count.
                    PrgressBar.Value = ((roworder / RSDispatch.RecordCount) * 100)
                    roworder = roworder + 1

                    ' Only slots 0 to 15 are blanked for each issue. A row fills at most 14 slots
                    ' (four fixed, five parameters, unit, three quantities and one more), so this
                    ' covers every cell used.
                    For i1 = 0 To 15
                        Throw_Vch_Rcds(i1) = ""
                    Next

                    ' fillindex walks the columns from left to right. It must advance exactly once
                    ' per column, even when a value is null, so later cells land under the right
                    ' header.
                    Dim fillindex As Integer = 0
                    itemamt = 0

                    ' A null date leaves slot 0 blank, but the index still advances.
                    If IsDBNull(RSDispatch.Fields("Dated").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = IndianDateType Then
                            Throw_Vch_Rcds(fillindex) = ToIndianDate(RSDispatch.Fields("Dated").Value)
                        Else
                            Throw_Vch_Rcds(fillindex) = VB.Format(RSDispatch.Fields("Dated").Value, "dd-MM-yyyy")

                        End If
                    End If
                    fillindex = fillindex + 1

                    ' The voucher cell is the trimmed voucher number from tran1, then " ; ", then
                    ' the short name of the voucher type.
                    Throw_Vch_Rcds(fillindex) = Trim(RSDispatch.Fields("tempvchno").Value) & " ; " & oMs1.Vchtype2ShortName(RSDispatch.Fields("vchtype").Value)
                    fillindex = fillindex + 1

                    ' Party and item names come from master1 subqueries in the issue query.
                    Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("Partyname").Value
                    fillindex = fillindex + 1


                    Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("Itemname").Value
                    fillindex = fillindex + 1

                    ' The parameter cells use the same numberofparameter test as the headers. A
                    ' null parameter leaves its slot blank, but fillindex still moves on.
                    If Rsmain.Fields("numberofparameter").Value = 1 Then
                        If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                        End If
                        fillindex = fillindex + 1
                    ElseIf Rsmain.Fields("numberofparameter").Value = 2 Then
                        If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter2").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter2").Value))
                        End If
                        fillindex = fillindex + 1
                    ElseIf Rsmain.Fields("numberofparameter").Value = 3 Then
                        If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter2").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter2").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter3").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter3").Value))
                        End If
                        fillindex = fillindex + 1
                    ElseIf Rsmain.Fields("numberofparameter").Value = 4 Then
                        If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter2").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter2").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter3").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter3").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter4").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter4").Value))
                        End If
                        fillindex = fillindex + 1
                    ElseIf Rsmain.Fields("numberofparameter").Value = 5 Then
                        If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter2").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter2").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter3").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter3").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter4").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter4").Value))
                        End If
                        fillindex = fillindex + 1
                        If IsDBNull(RSDispatch.Fields("parameter5").Value) = False Then
                            Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter5").Value))
                        End If
                        fillindex = fillindex + 1
                    End If

                    ' The unit is the master name of v4. Appending an empty string turns a null
                    ' into a blank cell.
                    If ReportFilters(5) = "Y" Then
                        Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("mainunit").Value & ""
                        fillindex = fillindex + 1
                    End If


                    ' Delivery Qty. on the issue row is totalqty (v3 in this mode). A blank footer
                    ' slot is set to 0 first, then the running sum is stored back. For example,
                    ' 12.5 and then 7.25 leave 19.75.
                    Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(RSDispatch.Fields("totalqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(fillindex))) = 0 Then
                        Throw_Total_Footer(fillindex) = 0
                    End If
                    Throw_Total_Footer(fillindex) = ToTwoDigitRounded(Throw_Total_Footer(fillindex) + CDbl(RSDispatch.Fields("totalqty").Value), 2)
                    fillindex = fillindex + 1

                    ' v8 goes under Cleared Qty. on the issue row and is summed into the next
                    ' footer slot in the same way.
                    Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(RSDispatch.Fields("v8").Value, 2)
                    If Len(Trim(Throw_Total_Footer(fillindex))) = 0 Then
                        Throw_Total_Footer(fillindex) = 0
                    End If
                    Throw_Total_Footer(fillindex) = ToTwoDigitRounded(Throw_Total_Footer(fillindex) + CDbl(RSDispatch.Fields("v8").Value), 2)
                    fillindex = fillindex + 1

                    ' Pending Qty. on the issue row is always 0. Pending values appear only on the
                    ' return rows that follow.
                    Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(0, 2)
                    fillindex = fillindex + 1

                    If ReportFilters(6) = "Y" Then
                        Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("trackid").Value
                        fillindex = fillindex + 1
                    End If

                    ' The ListViewItem is built from the whole 41-slot buffer. The first slot
                    ' becomes the item text and the rest become subitems.
                    LItem = New ListViewItem(Throw_Vch_Rcds)
                    ' Tag keeps the voucher code, voucher type and series code, each followed by a
                    ' semicolon.
                    LItem.Tag = RSDispatch.Fields("vchcode").Value & ";" & RSDispatch.Fields("vchtype").Value & ";" & RSDispatch.Fields("seriescode").Value & ";"
                    MastList.Items.Add(LItem)

                    ''''INNER LOOP ---will give records on back side 
                    SQLStr2 = "   select dated,duedated,refcode,vchcode,vchtype,jobid,seriescode,trackid,"
                    SQLStr2 = SQLStr2 & "  (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
                    SQLStr2 = SQLStr2 & "   (select vchno from tran1 as t where t.vchcode=TrackFinishGoods.vchcode) as tempvchno,"
                    SQLStr2 = SQLStr2 & "  (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
                    SQLStr1 = SQLStr1 & "   (select para1 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter1,"
                    SQLStr1 = SQLStr1 & "  (select para2 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter2,"
                    SQLStr1 = SQLStr1 & "  (select para3 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter3,"
                    SQLStr1 = SQLStr1 & "  (select para4 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter4,"
                    SQLStr1 = SQLStr1 & "   (select para5 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter5,"
                    SQLStr2 = SQLStr2 & "   (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit,v3,v8,"
                    ' Scalar subquery. It must find at most one issue row per refcode and rectype,
                    ' or the statement fails. Issues of vchtype 11 and 39 both match, as in the
                    ' outer query.
                    SQLStr2 = SQLStr2 & "   (select v3 from TrackFinishGoods as t where t.vchtype in (11,39) and t.method=1 and t.refcode= TrackFinishGoods.refcode and t.rectype=TrackFinishGoods.rectype  ) as d_qty"
                    ' Return rows are method 2 rows that share the issue's refcode and job ID. No
                    ' item, party, voucher type or date filter applies here. refcode is inserted
                    ' without quotes, so it must be numeric.
                    SQLStr2 = SQLStr2 & "  from TrackFinishGoods where method=2 and refcode= " & RSDispatch.Fields("refcode").Value & " and jobid='" & Replace(ReportFilters(7) & "", "'", "''") & "' "

                    SQLStr1 = SQLStr1 & "  and t.vchcode in  (select vchcode from tran1 where vchtype in(11)  "
                    If ReportFilters(10) = "Due" Then   ''' Due Date Pending
                        SQLStr1 = SQLStr1 & "  and duedated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and duedated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                    ElseIf ReportFilters(10) = "Pending" Then  ''' Posting Date Pending
                        SQLStr1 = SQLStr1 & "  and dated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and dated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                    ElseIf ReportFilters(10) = "Both" Then  ''' ALl Pending
                        SQLStr1 = SQLStr1 & "  and dated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and dated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                    End If
                    SQLStr1 = SQLStr1 & "    )"
                    ' Returns are ordered by date and voucher so the running pending below builds
                    ' up in time order.
                    SQLStr2 = SQLStr2 & "   order by dated,vchcode,refcode"

                    SignOnce = False
                    RsTemp = New ADODB.Recordset()
                    ' A fresh recordset for this issue's returns. An empty result adds no red
                    ' rows.
                    RsTemp = ExecuteQuery.RunSqlQueryReturn(SQLStr2, 1)


                    ' Inner loop: one red row for each return of the current issue.
                    While Not RsTemp.EOF


                        ' On abort inside the returns loop, only the issue recordset is closed
                        ' here. RsTemp and Rsmain are closed at ExitThisReport.
                        If AppGlobals.reportAbort = True Then
                            CloseJobWorkRs(RSDispatch)
                            GoTo ExitThisReport
                        End If

                        ' The return row reuses the issue row's buffer. Writing starts again at
                        ' slot 0, and the slots are overwritten from the left rather than blanked
                        ' first.
                        Back_side_qty = 0
                        fillindex = 0
                        Delivery_found = 0
                        running_delivery = 0
                        running_adjusted = 0

                        fillindex = 0

                        ' The return row's date, voucher, party and item come from RsTemp and fill
                        ' slots 0 to 3, just as on the issue row.
                        If IsDBNull(RsTemp.Fields("Dated").Value) = False Then
                            If AppGlobals.Comp_CompanyDateType = IndianDateType Then
                                Throw_Vch_Rcds(fillindex) = ToIndianDate(RsTemp.Fields("Dated").Value)
                            Else
                                Throw_Vch_Rcds(fillindex) = VB.Format(RsTemp.Fields("Dated").Value, "dd-MM-yyyy")

                            End If

                        End If
                        fillindex = fillindex + 1

                        Throw_Vch_Rcds(fillindex) = Trim(RsTemp.Fields("tempvchno").Value) & " ; " & oMs1.Vchtype2ShortName(RsTemp.Fields("vchtype").Value)
                        fillindex = fillindex + 1

                        Throw_Vch_Rcds(fillindex) = RsTemp.Fields("Partyname").Value
                        fillindex = fillindex + 1


                        Throw_Vch_Rcds(fillindex) = RsTemp.Fields("Itemname").Value
                        fillindex = fillindex + 1

                        ' The parameter slots advance under the same numberofparameter test as the
                        ' headers, so the quantity cells that follow stay under their columns.
                        If Rsmain.Fields("numberofparameter").Value = 1 Then
                            If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                            End If
                            fillindex = fillindex + 1
                        ElseIf Rsmain.Fields("numberofparameter").Value = 2 Then
                            If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter2").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter2").Value))
                            End If
                            fillindex = fillindex + 1
                        ElseIf Rsmain.Fields("numberofparameter").Value = 3 Then
                            If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter2").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter2").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter3").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter3").Value))
                            End If
                            fillindex = fillindex + 1
                        ElseIf Rsmain.Fields("numberofparameter").Value = 4 Then
                            If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter2").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter2").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter3").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter3").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter4").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter4").Value))
                            End If
                            fillindex = fillindex + 1
                        ElseIf Rsmain.Fields("numberofparameter").Value = 5 Then
                            If IsDBNull(RSDispatch.Fields("parameter1").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter1").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter2").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter2").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter3").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter3").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter4").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter4").Value))
                            End If
                            fillindex = fillindex + 1
                            If IsDBNull(RSDispatch.Fields("parameter5").Value) = False Then
                                Throw_Vch_Rcds(fillindex) = oMs1.MasterParameterCode2Name(oMs1.MasterParameterCode2Name(RSDispatch.Fields("parameter5").Value))
                            End If
                            fillindex = fillindex + 1
                        End If

                        ' The unit comes from the return row's own v4 name.
                        If ReportFilters(5) = "Y" Then
                            Throw_Vch_Rcds(fillindex) = RsTemp.Fields("mainunit").Value & ""
                            fillindex = fillindex + 1
                        End If


                        ' A return row shows 0 under Delivery Qty.
                        Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(0, 2)
                        fillindex = fillindex + 1

                        ' Cleared Qty. is v3 negated, so a return stored as -3 shows as 3.
                        Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(RsTemp.Fields("v3").Value * (-1), 2)

                        If Len(Trim(Throw_Total_Footer(fillindex))) = 0 Then
                            Throw_Total_Footer(fillindex) = 0
                        End If

                        ' The Cleared Qty. footer adds the same negated value, for example 3, on
                        ' top of the v8 values added by the issue rows.
                        Throw_Total_Footer(fillindex) = ToTwoDigitRounded(Throw_Total_Footer(fillindex) + CDbl(RsTemp.Fields("v3").Value * (-1)), 2)

                        fillindex = fillindex + 1
                        ''' Delivery part will come here 


                        If IsDBNull(RsTemp.Fields("d_qty").Value) = True Then
                            ' With no matching issue, pending starts from 0 and grows only through
                            ' the return quantities.
                            Delivery_found = 0
                        Else
                            Delivery_found = RsTemp.Fields("d_qty").Value
                        End If

                        ' For example, d_qty 10 with returns of v3 -4 and then -2 shows a pending
                        ' of 6 and then 4.
                        If SignOnce = False Then
                            totdelivery = Delivery_found + RsTemp.Fields("v3").Value
                            SignOnce = True

                        Else
                            cum_total_delivery = totdelivery + RsTemp.Fields("v3").Value
                            totdelivery = cum_total_delivery

                        End If

                        ' A negative running value is flipped to positive and also stored that
                        ' way, which changes the base for later rows. For example, d_qty 2 with v3
                        ' -5 gives -3, which is shown and kept as 3. A next v3 of -1 then gives 2.
                        If totdelivery < 0 Then
                            totdelivery = totdelivery * -1
                            Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(totdelivery, 2)
                            fillindex = fillindex + 1
                        Else
                            Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(totdelivery, 2)
                            fillindex = fillindex + 1

                        End If


                        ' Without tracking IDs, the slot after pending gets totadjusted and its
                        ' footer slot is summed. With tracking IDs, that same slot gets the
                        ' issue's tracking ID instead.
                        If ReportFilters(6) <> "Y" Then
                            Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(totadjusted, 2)
                            If Len(Trim(Throw_Total_Footer(fillindex))) = 0 Then
                                Throw_Total_Footer(fillindex) = 0
                            End If

                            Throw_Total_Footer(fillindex) = ToTwoDigitRounded(Throw_Total_Footer(fillindex) + totadjusted, 2)
                            fillindex = fillindex + 1
                        End If
                        cum_total_adjusted = cum_total_adjusted + totadjusted


                        If ReportFilters(6) = "Y" Then
                            Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("trackid").Value
                            fillindex = fillindex + 1
                        End If


                        LItem = New ListViewItem(Throw_Vch_Rcds)
                        LItem.Tag = RsTemp.Fields("vchcode").Value & ";" & RsTemp.Fields("vchtype").Value & ";" & RsTemp.Fields("seriescode").Value & ";"

                        ' Red text sets the return rows apart from the issue row above them.
                        LItem.ForeColor = Color.Red
                        MastList.Items.Add(LItem)


                        RsTemp.MoveNext()
                    End While

                    ''''INNER LOOP 1 end
                    CloseJobWorkRs(RsTemp)

                    ' The issue recordset moves on only after all of its returns are listed.
                    RSDispatch.MoveNext()


                End While
                ' Closed after each config row, because RSDispatch is opened again on the next
                ' pass.
                CloseJobWorkRs(RSDispatch)

                ' Next config row. The same list and footer array are reused, so the totals keep
                ' growing across passes.
                Rsmain.MoveNext()

            End While
        Else
            ' Without parameter mode the P columns are left out. Every other column keeps the same
            ' order, and the row code below fills them in that order.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Vch. No./Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)

            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            End If


            MastList.Columns.Add("Delivery Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Tracking ID", 100, HorizontalAlignment.Left)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Call AdjustColumnAlignment("job_work_statementfg2", MastList)

            ' Same date header rule as in the parameter branch: the Indian format or dd-MM-yyyy,
            ' with both dates parsed by CDate.
            If AppGlobals.Comp_CompanyDateType = IndianDateType Then
                Lbl_Header3.Text = "From : " & ToIndianDate(CDate(ReportFilters(2))) & " To : " & ToIndianDate(CDate(ReportFilters(3)))
            Else
                Lbl_Header3.Text = "From : " & VB.Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(3)), "dd-MM-yyyy")

            End If

            ' Dim inside an If block is scoped to that block, so the buffer and running variables
            ' are declared again for this branch.
            Dim Throw_Vch_Rcds() As String, SignOnce As Boolean
            ReDim Throw_Vch_Rcds(40)
            SignOnce = False

            Dim itemamt As Double

            Dim totdelivery As Double
            Dim totadjusted As Double


            '''''CHANGING SIGN FOR BACK SIDE 

            'Carefull method 1 means job work issue, method 2 means its return 
            SQLStr1 = " select dated,duedated,jobid,vchcode,method,vchtype,seriescode,itemcode,Partycode,processcode,refcode,trackid,"
            SQLStr1 = SQLStr1 & " (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
            SQLStr1 = SQLStr1 & "  (select vchno from tran1 as t where t.vchcode=TrackFinishGoods.vchcode) as tempvchno,"
            SQLStr1 = SQLStr1 & "  (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
            ' Here the issue quantity comes from v1, not v3, and no parameter subqueries are
            ' selected.
            SQLStr1 = SQLStr1 & " v1 as totalqty,v8, (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit"
            ' The issue filter matches the parameter branch: method 1, type 11 or 39, the job ID
            ' with doubled quotes, the item and party codes, and the date mode inside the tran1
            ' subquery.
            SQLStr1 = SQLStr1 & "  from TrackFinishGoods where method=1 and vchtype in (11,39) and jobid='" & Replace(ReportFilters(7) & "", "'", "''") & "'"
            SQLStr1 = SQLStr1 & " and itemcode=" & oMs1.MasterName2Code(ReportFilters(1), 6, 0)
            SQLStr1 = SQLStr1 & " and Partycode=" & oMs1.MasterName2Code(ReportFilters(0), 2, 0) & " "
            SQLStr1 = SQLStr1 & "  and vchcode in  (select vchcode from tran1 where vchtype in(11,39)  "
            If ReportFilters(10) = "Due" Then   ''' Due Date Pending
                SQLStr1 = SQLStr1 & "  and duedated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and duedated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
            ElseIf ReportFilters(10) = "Pending" Then  ''' Posting Date Pending
                SQLStr1 = SQLStr1 & "  and dated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and dated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
            ElseIf ReportFilters(10) = "Both" Then  ''' ALl Pending
                SQLStr1 = SQLStr1 & "  and dated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and dated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
            End If
            SQLStr1 = SQLStr1 & "    )"
            SQLStr1 = SQLStr1 & "  order by dated,jobid,vchcode,refcode"

            Dim cum_total_delivery As Double
            Dim cum_total_adjusted As Double
            Dim cum_total_pending As Double


            Dim running_delivery As Double
            Dim running_adjusted As Double

            cum_total_delivery = 0
            cum_total_adjusted = 0
            cum_total_pending = 0

            Dim Delivery_found As Double
            Dim Back_side_qty As Double


            ' Rsmain is never assigned in this branch, so it is still Nothing when the exit code
            ' closes it.
            Dim RSDispatch As New ADODB.Recordset
            RSDispatch = ExecuteQuery.RunSqlQueryReturn(SQLStr1, 1)
            roworder = 1

            ' One issue row in the default colour, then its red return rows, for each issue.
            While Not RSDispatch.EOF

                ' An abort at the issue level leaves the loop instead of jumping. RSDispatch is
                ' then closed by the call after the loop, and control falls through to
                ' ExitThisReport.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' Progress is computed as in the parameter branch. For example, row 2 of 8 gives
                ' 25.
                PrgressBar.Value = ((roworder / RSDispatch.RecordCount) * 100)
                roworder = roworder + 1

                For i1 = 0 To 15
                    Throw_Vch_Rcds(i1) = ""
                Next

                Dim fillindex As Integer = 0
                itemamt = 0

                If IsDBNull(RSDispatch.Fields("Dated").Value) = False Then
                    If AppGlobals.Comp_CompanyDateType = IndianDateType Then
                        Throw_Vch_Rcds(fillindex) = ToIndianDate(RSDispatch.Fields("Dated").Value)
                    Else
                        Throw_Vch_Rcds(fillindex) = VB.Format(RSDispatch.Fields("Dated").Value, "dd-MM-yyyy")

                    End If
                End If

                fillindex = fillindex + 1

                Throw_Vch_Rcds(fillindex) = Trim(RSDispatch.Fields("tempvchno").Value) & " ; " & oMs1.Vchtype2ShortName(RSDispatch.Fields("vchtype").Value)
                fillindex = fillindex + 1

                Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("Partyname").Value
                fillindex = fillindex + 1

                Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("Itemname").Value
                fillindex = fillindex + 1

                If ReportFilters(5) = "Y" Then
                    Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("mainunit").Value & ""
                    fillindex = fillindex + 1
                End If

                ' Delivery Qty. and its footer sum use v1 in this mode.
                Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(RSDispatch.Fields("totalqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(fillindex))) = 0 Then
                    Throw_Total_Footer(fillindex) = 0
                End If

                Throw_Total_Footer(fillindex) = ToTwoDigitRounded(Throw_Total_Footer(fillindex) + CDbl(RSDispatch.Fields("totalqty").Value), 2)
                fillindex = fillindex + 1

                ' v8 fills Cleared Qty. on the issue row and is summed into the next footer slot.
                Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(RSDispatch.Fields("v8").Value, 2)
                If Len(Trim(Throw_Total_Footer(fillindex))) = 0 Then
                    Throw_Total_Footer(fillindex) = 0
                End If

                Throw_Total_Footer(fillindex) = ToTwoDigitRounded(Throw_Total_Footer(fillindex) + CDbl(RSDispatch.Fields("v8").Value), 2)
                fillindex = fillindex + 1

                ' An issue row always shows 0 pending. Pending values come only on its return
                ' rows.
                Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(0, 2)
                fillindex = fillindex + 1

                If ReportFilters(6) = "Y" Then
                    Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("trackid").Value
                    fillindex = fillindex + 1
                End If


                ' Tag keeps the voucher code, type and series, each followed by a semicolon, as in
                ' the parameter branch.
                LItem = New ListViewItem(Throw_Vch_Rcds)
                LItem.Tag = RSDispatch.Fields("vchcode").Value & ";" & RSDispatch.Fields("vchtype").Value & ";" & RSDispatch.Fields("seriescode").Value & ";"
                MastList.Items.Add(LItem)

                ''''INNER LOOP ---will give records on back side 
                SQLStr2 = "   select dated,duedated,refcode,vchcode,vchtype,jobid,seriescode,trackid,"
                SQLStr2 = SQLStr2 & "  (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
                SQLStr2 = SQLStr2 & "    (select vchno from tran1 as t where t.vchcode=TrackFinishGoods.vchcode) as tempvchno,"
                SQLStr2 = SQLStr2 & "  (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
                ' Returns read v1 and v8. Only v1 feeds the Cleared and Pending cells below.
                SQLStr2 = SQLStr2 & "   (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit,v1,v8,"
                ' d_qty is the original issue quantity (v1 in this mode). It must be unique per
                ' refcode and rectype; issues of vchtype 11 and 39 are matched, as in the outer query.
                SQLStr2 = SQLStr2 & "   (select v1 from TrackFinishGoods as t where t.vchtype in (11,39) and t.method=1 and t.refcode= TrackFinishGoods.refcode and t.rectype=TrackFinishGoods.rectype  ) as d_qty"
                ' Returns share the issue's refcode and job ID, with no other filter. refcode is
                ' inserted without quotes and must be numeric.
                SQLStr2 = SQLStr2 & "  from TrackFinishGoods where method=2 and refcode= " & RSDispatch.Fields("refcode").Value & " and jobid='" & Replace(ReportFilters(7) & "", "'", "''") & "' "

                SQLStr1 = SQLStr1 & "  and t.vchcode in  (select vchcode from tran1 where vchtype in(11)  "
                If ReportFilters(10) = "Due" Then   ''' Due Date Pending
                    SQLStr1 = SQLStr1 & "  and duedated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and duedated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                ElseIf ReportFilters(10) = "Pending" Then  ''' Posting Date Pending
                    SQLStr1 = SQLStr1 & "  and dated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and dated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                ElseIf ReportFilters(10) = "Both" Then  ''' ALl Pending
                    SQLStr1 = SQLStr1 & "  and dated>=" & StrWrap(CDate(ReportFilters(2)), enumObjectType.DtType, False) & "  and dated<=" & StrWrap(CDate(ReportFilters(3)), enumObjectType.DtType, False) & ""
                End If
                SQLStr1 = SQLStr1 & "    )"
                SQLStr2 = SQLStr2 & "   order by dated,vchcode,refcode"

                SignOnce = False
                RsTemp = New ADODB.Recordset()
                ' One recordset of returns per issue. It is closed after the inner loop.
                RsTemp = ExecuteQuery.RunSqlQueryReturn(SQLStr2, 1)


                While Not RsTemp.EOF


                    ' As in the parameter branch, an abort inside the returns loop jumps straight
                    ' to the exit, and RsTemp is closed there.
                    If AppGlobals.reportAbort = True Then
                        CloseJobWorkRs(RSDispatch)
                        GoTo ExitThisReport
                    End If

                    Back_side_qty = 0
                    ' Slots are overwritten from 0 over the issue row's values rather than blanked
                    ' first.
                    fillindex = 0
                    Delivery_found = 0
                    running_delivery = 0
                    running_adjusted = 0

                    fillindex = 0

                    If IsDBNull(RsTemp.Fields("Dated").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = IndianDateType Then
                            Throw_Vch_Rcds(fillindex) = ToIndianDate(RsTemp.Fields("Dated").Value)
                        Else
                            Throw_Vch_Rcds(fillindex) = VB.Format(RsTemp.Fields("Dated").Value, "dd-MM-yyyy")

                        End If

                    End If
                    fillindex = fillindex + 1

                    Throw_Vch_Rcds(fillindex) = Trim(RsTemp.Fields("tempvchno").Value) & " ; " & oMs1.Vchtype2ShortName(RsTemp.Fields("vchtype").Value)
                    fillindex = fillindex + 1

                    Throw_Vch_Rcds(fillindex) = RsTemp.Fields("Partyname").Value
                    fillindex = fillindex + 1

                    Throw_Vch_Rcds(fillindex) = RsTemp.Fields("Itemname").Value
                    fillindex = fillindex + 1

                    If ReportFilters(5) = "Y" Then
                        Throw_Vch_Rcds(fillindex) = RsTemp.Fields("mainunit").Value & ""
                        fillindex = fillindex + 1
                    End If

                    ' A return row shows 0 under Delivery Qty.
                    Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(0, 2)
                    fillindex = fillindex + 1

                    ' Cleared Qty. is v1 negated, so a v1 of -3 shows as 3.
                    Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(RsTemp.Fields("v1").Value * (-1), 2)


                    If Len(Trim(Throw_Total_Footer(fillindex))) = 0 Then
                        Throw_Total_Footer(fillindex) = 0
                    End If

                    ' The Cleared footer adds the same negated v1 on top of the issue rows' v8
                    ' sums.
                    Throw_Total_Footer(fillindex) = ToTwoDigitRounded(Throw_Total_Footer(fillindex) + CDbl(RsTemp.Fields("v1").Value * (-1)), 2)

                    fillindex = fillindex + 1
                    ''' Delivery part will come here 


                    If IsDBNull(RsTemp.Fields("d_qty").Value) = True Then
                        ' With no matching issue, pending starts from 0.
                        Delivery_found = 0
                    Else
                        Delivery_found = RsTemp.Fields("d_qty").Value
                    End If

                    ' Same running pending as the parameter branch, built from v1. For example,
                    ' d_qty 10 with v1 = -3 gives 7, and a next v1 of -2 gives 5. SignOnce is
                    ' cleared for each issue, as in the parameter branch.
                    If SignOnce = False Then
                        totdelivery = Delivery_found + RsTemp.Fields("v1").Value
                        SignOnce = True

                    Else
                        cum_total_delivery = totdelivery + RsTemp.Fields("v1").Value
                        totdelivery = cum_total_delivery

                    End If

                    ' A negative running pending is shown and stored as positive, which also sets
                    ' the base for the next return of the same issue.
                    If totdelivery < 0 Then
                        totdelivery = totdelivery * -1
                        Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(totdelivery, 2)
                        fillindex = fillindex + 1
                    Else
                        Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(totdelivery, 2)
                        fillindex = fillindex + 1

                    End If


                    ' Without tracking IDs this slot gets totadjusted and a footer sum. With
                    ' tracking IDs it gets the issue's tracking ID instead.
                    If ReportFilters(6) <> "Y" Then
                        Throw_Vch_Rcds(fillindex) = ToTwoDigitRounded(totadjusted, 2)
                        If Len(Trim(Throw_Total_Footer(fillindex))) = 0 Then
                            Throw_Total_Footer(fillindex) = 0
                        End If

                        Throw_Total_Footer(fillindex) = ToTwoDigitRounded(Throw_Total_Footer(fillindex) + totadjusted, 2)
                        fillindex = fillindex + 1
                    End If
                    cum_total_adjusted = cum_total_adjusted + totadjusted


                    If ReportFilters(6) = "Y" Then
                        Throw_Vch_Rcds(fillindex) = RSDispatch.Fields("trackid").Value
                        fillindex = fillindex + 1
                    End If


                    LItem = New ListViewItem(Throw_Vch_Rcds)
                    LItem.Tag = RsTemp.Fields("vchcode").Value & ";" & RsTemp.Fields("vchtype").Value & ";" & RsTemp.Fields("seriescode").Value & ";"

                    ' Red text marks the return rows under their issue.
                    LItem.ForeColor = Color.Red
                    MastList.Items.Add(LItem)


                    RsTemp.MoveNext()
                End While

                ''''INNER LOOP 1 end
                CloseJobWorkRs(RsTemp)

                ' The issue recordset moves on only after all of its returns are listed.
                RSDispatch.MoveNext()

            End While
            ' Closes the issue recordset after normal completion and after an issue-level abort.
            CloseJobWorkRs(RSDispatch)

        End If

' Every path ends here, including normal completion. Because reportAbort is left True, the caller
' must clear it before the next run, or the first issue row of that run stops the listing.
ExitThisReport:
        AppGlobals.tmpentercnt = True      '''force the report list to check enter key
        AppGlobals.reportAbort = True  ''set report force abort
        ' The progress bar is hidden, and DoEvents lets the form repaint before control returns.
        PrgressBar.Visible = False
        Application.DoEvents()
        ' RsTemp and Rsmain may be Nothing or already closed at this point. CloseJobWorkRs handles
        ' both cases.
        CloseJobWorkRs(RsTemp)
        CloseJobWorkRs(Rsmain)

    End Sub

    ''' <summary>
    ''' Closes a recordset only when it exists and is open. It can be called on Nothing, or on one
    ''' already closed, without ADO raising an error.
    ''' </summary>
    Private Sub CloseJobWorkRs(ByVal rs As ADODB.Recordset)
        ' AndAlso short-circuits, so State is never read on a Nothing reference.
        If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then
            rs.Close()
        End If
    End Sub

End Class
