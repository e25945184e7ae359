' Builds a job-work statement in a ListView for one job, item and party within a date range. Each
' delivery entry of the job becomes a row. The clearing entries that share its refcode follow it,
' drawn in red. The routine reads the report filters by position, lays out the columns, runs one
' query for the deliveries and, for each delivery, a second query for that job's clearing entries.
' Quantity cells are summed into Throw_Total_Footer by column index as rows are added. When filter
' 8 is "Y", the item group's parameter configuration adds up to five parameter columns; otherwise
' the plain column set is used. ReportReload and AppGlobals.reportAbort link repeated calls and
' cancellation with the calling form.
Imports ADODB
Imports BlwFsh
Imports excel = Microsoft.Office.Interop.Excel

Partial Public Class ProdRepModule

    ''' <summary>
    ''' Fills MastList with the statement. ReportFilters is read by position: 0 party name, 1 item
    ''' name, 2 and 3 the from and to dates, 5 "Y" for a Unit column, 6 "Y" for a Tracking ID
    ''' column, 7 the job id, and 8 "Y" for the parameter layout. Throw_Total_Footer is indexed by
    ''' column position and keeps running totals across every row added, so it needs at least one
    ''' entry per column. Each entry holds text, either blank or a formatted number.
    ''' </summary>
    Public Sub LoadPending_job_charges_statement_sale1(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Comp_CompanyDateType is compared with this constant to choose how every date is printed:
        ' through getdatebyCode when they match, or as dd-MM-yyyy otherwise.
        Const vbYrCnt As String = CompanyDateTypeAD
        Dim RowCount As Long
        Dim query, query1, query2 As String
        Dim RS, RS1 As ADODB.Recordset
        Dim RecordUpdated As Long
        Dim Expression As Integer
        Dim cnt As Integer
        Dim MasterNameCode As Double
        Dim i1 As Integer
        Dim txtArr() As String
        Dim newListItem As Windows.Forms.ListViewItem
        Dim Total_qty, totalpending_qty As Double
        Dim str As String
        Dim d_qty, pending_qty, clear_qty As Double
        Dim g_d_qty, g_pending_qty, g_clear_qty, g_total_qty As Double
        Dim RS2 As ADODB.Recordset
        Dim norow As Integer
        Dim coldisplay As Integer
        Dim param_name As String
        Dim p1_sur, p2_sur, p3_sur, p4_sur, p5_sur, dc_qty, rc_qty, vched As Double
        Dim RS3 As ADODB.Recordset
        ' When the refresh box is checked and ReportReload is already True, nothing is loaded. The
        ' call only sets the same global flags as a finished run, hides the progress bar and lets
        ' pending UI messages run.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Setting this flag before loading makes the next call with the refresh box checked take
        ' the early exit above. Only the caller can set the flag back to False, because it is
        ' passed ByRef and this routine never clears it.
        ReportReload = True

        LableHading.Text = "Job Work Statement (In-house FG)"
        ' Both items and columns are cleared because the column set changes with the layout and
        ' with filters 5 and 6. Leftover columns would shift every cell written below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The header and footer labels and the footer array are handed over before any row exists.
        ' The loops below then add to Throw_Total_Footer in place.
        Call MakeReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Filter 8 selects the parameter layout. It inserts one column per configured parameter
        ' between Item Name and the optional Unit column, so every later cell index moves right by
        ' the parameter count.
        If (ReportFilters.Item(8) = "Y") Then

            Dim MastItemCode As MasterConfig.udtMasterItemGrp
            ' The item name in filter 1 is turned into a master code with type 6, then into its
            ' parent group code. That group's settings are loaded to read ParameterConfigType.
            MastItemCode = MasterSettings.LoadItemGrpMaster(g_MasterService.MasterCode2ParGrpCode(g_MasterService.MasterName2Code(ReportFilters.Item(1), 6)))

            ' A ParameterConfigType of 0 reads the parameterconfig row stored under group code -1.
            ' Any other value reads the row for the item's parent group, found again through
            ' master1 with the same item code.
            If MastItemCode.ParameterConfigType = 0 Then
                query = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                query = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & g_MasterService.MasterName2Code(ReportFilters.Item(1), 6) & ")"
            End If

            RS = New ADODB.Recordset
            ' RS stays on its current row during the whole listing below. Every delivery and
            ' clearing row reads RS numberofparameter, so each row writes as many parameter cells
            ' as columns were added.
            RS = QueryExecutor.RunSqlQueryReturn(query, 1)

            ' The column set and the whole delivery listing are built once for each
            ' parameterconfig row returned. If the query returns no row, no columns or rows are
            ' added and only the closing block runs.
            Do While RS.EOF = False
                MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Vch. No./Type", 100, Windows.Forms.HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 100, Windows.Forms.HorizontalAlignment.Left)
                ' A numberofparameter from 1 to 5 adds that many P columns, each headed with its
                ' configured name; for example, 2 with p1 Size and p2 Colour gives "P1(Size)" and
                ' "P2(Colour)". Any other value adds no parameter column, and the row code below
                ' then writes no parameter cell either.
                If (RS.Fields("numberofparameter").Value = 1) Then
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                ElseIf (RS.Fields("numberofparameter").Value = 2) Then
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                ElseIf (RS.Fields("numberofparameter").Value = 3) Then
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                ElseIf (RS.Fields("numberofparameter").Value = 4) Then
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                ElseIf (RS.Fields("numberofparameter").Value = 5) Then
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                End If

                ' The Unit and Tracking ID columns are optional. Each one that is on shifts every
                ' later cell position in the rows, and the matching footer index, by one.
                If ReportFilters.Item(5) = "Y" Then
                    MastList.Columns.Add("Unit", 100, Windows.Forms.HorizontalAlignment.Left)
                End If
                MastList.Columns.Add("Delivery Qty.", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty.", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty.", 100, Windows.Forms.HorizontalAlignment.Right)
                If (ReportFilters.Item(6) = "Y") Then
                    MastList.Columns.Add("Tracking ID", 100, Windows.Forms.HorizontalAlignment.Left)
                End If

                MastList.View = Windows.Forms.View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' This is called only after all columns exist, with the key for this layout.
                Call ProcessEmployeesReturnToListView("Pending_job_charges_statement_sale1", MastList)
                ' The header shows the date range from filters 2 and 3 in the same format the rows
                ' use.
                If (AppGlobals.Comp_CompanyDateType = vbYrCnt) Then
                    Lbl_Header3.Text = "From : " & getdatebyCode(ReportFilters.Item(2)) & " To : " & getdatebyCode(ReportFilters.Item(3))
                Else
                    Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
                End If

                ' The array has 41 slots, while the widest row here uses 14: four fixed cells,
                ' five parameters, unit, three quantities and tracking ID. The same array is
                ' reused for every row added below.
                ReDim txtArr(40)
                ' This is the delivery query. Each row is a method 1 entry of voucher type 4 or 9
                ' for the job in filter 7, the item in filter 1 and the party in filter 0. Its
                ' voucher in tran1 must fall between the two filter dates inclusive. Correlated
                ' subqueries add the voucher number, the item, party and unit names, the five
                ' parameter codes for the same voucher, line and type, and three sums over all
                ' entries that share the row's refcode.
                query1 = " select dated,jobid,vchcode,method,vchtype,seriescode,itemcode,Partycode,processcode,refcode,trackid,"
                query1 = query1 & "    (select vchno from tran1 as t where t.vchcode=TrackFinishGoods.vchcode) as tempvchno,"
                query1 = query1 & " (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
                query1 = query1 & "  (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
                query1 = query1 & "   (select para1 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter1,"
                query1 = query1 & "  (select para2 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter2,"
                query1 = query1 & "  (select para3 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter3,"
                query1 = query1 & "  (select para4 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter4,"
                query1 = query1 & "   (select para5 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter5,"
                ' totalqty sums v1 of method 1 entries with the same refcode. The extra vchtype=4
                ' test narrows the (4,11,9) list to type 4 alone, so a type 9 delivery row gets
                ' only the type 4 amounts for its refcode.
                query1 = query1 & "   (select sum(t.v1) from TrackFinishGoods as t where t.vchtype in (4,11,9) and t.method=1 and t.refcode= TrackFinishGoods.refcode and t.vchtype=4) as totalqty, "
                ' clear_qty sums v1 of the method 2 entries that share the refcode, across types
                ' 4, 11 and 9.
                query1 = query1 & "  (select sum(t.v1) from TrackFinishGoods as t where  t.vchtype in (4,11,9) and t.method=2 and   t.refcode= TrackFinishGoods.refcode ) as clear_qty, "
                ' pending_qty sums both methods together. For example, a delivery v1 of 100 and
                ' clearings of -30 and -20 give totalqty 100, clear_qty -50 and pending_qty 50.
                query1 = query1 & "  (select sum(t.v1) from TrackFinishGoods as t where t.vchtype in (4,11,9) and t.method in (1,2) and   t.refcode= TrackFinishGoods.refcode ) as pending_qty ,"
                query1 = query1 & " v8, (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit"

                ' Single quotes in the job id are doubled so the value stays one SQL string
                ' literal; for example, A'1 becomes A''1. Appending "" turns a Nothing filter into
                ' an empty string before Replace runs.
                query1 = query1 & "  from TrackFinishGoods where method=1 and vchtype in (4,9) and jobid='" & Replace(ReportFilters.Item(7) & "", "'", "''") & "'"
                ' Item and party are matched by numeric master code, looked up with types 6 and 2.
                ' The codes are joined into the SQL without quotes.
                query1 = query1 & " and itemcode=" & g_MasterService.MasterName2Code(ReportFilters.Item(1), 6) & " and Partycode=" & g_MasterService.MasterName2Code(ReportFilters.Item(0), 2) & " "
                query1 = query1 & "  and vchcode in  (select vchcode from tran1 where vchtype in(4,9)  "

                ' Both bounds are inclusive and apply to the voucher date in tran1, taken through
                ' getDateForDB.
                query1 = query1 & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & " "
                query1 = query1 & "    )"
                query1 = query1 & "  order by dated,jobid,vchcode,refcode"

                ' These are reset once before the delivery loop; only d_qty is reset again for each delivery.
                total_qty = 0
                d_qty = 0
                g_d_qty = 0
                pending_qty = 0
                g_pending_qty = 0
                clear_qty = 0
                g_clear_qty = 0

                RS1 = New ADODB.Recordset
                RS1 = QueryExecutor.RunSqlQueryReturn(query1, 1)

                ' The progress value is RowCount divided by RecordCount times 100. For example,
                ' the first of four rows shows 25 and the last shows 100, so this depends on
                ' RecordCount being the real number of rows.
                RowCount = 1
                Do While RS1.EOF = False

                    ' An abort set elsewhere ends the load at once. Rows already added stay in the
                    ' list, and the closing block at the end is skipped.
                    If (AppGlobals.reportAbort = True) Then
                        Exit Sub
                    End If

                    PrgressBar.Value = RowCount / RS1.RecordCount * 100
                    RowCount = RowCount + 1
                    ' Only the first 16 cells are blanked for each delivery row. The clearing rows
                    ' below overwrite cells in place without blanking, so any cell they skip keeps
                    ' the value from the row written before it.
                    txtArr(0) = ""
                    txtArr(1) = ""
                    txtArr(2) = ""
                    txtArr(3) = ""
                    txtArr(4) = ""
                    txtArr(5) = ""
                    txtArr(6) = ""
                    txtArr(7) = ""
                    txtArr(8) = ""
                    txtArr(9) = ""
                    txtArr(10) = ""
                    txtArr(11) = ""
                    txtArr(12) = ""
                    txtArr(13) = ""
                    txtArr(14) = ""
                    txtArr(15) = ""

                    cnt = 0
                    MasterNameCode = 0

                    ' A null date leaves cell 0 empty, because the cell was just blanked.
                    If Not IsDBNull(RS1.Fields("Dated").Value) Then
                        If AppGlobals.Comp_CompanyDateType = vbYrCnt Then
                            txtArr(cnt) = getdatebyCode(RS1.Fields("Dated").Value)
                        Else
                            txtArr(cnt) = Format(RS1.Fields("Dated").Value, "dd-MM-yyyy")
                        End If
                    End If

                    cnt = cnt + 1
                    ' Cell 1 joins the trimmed voucher number and the short name of the voucher
                    ' type with " ; " between them.
                    txtArr(cnt) = Trim(RS1.Fields("tempvchno").Value) & " ; " & g_MasterService.Vchtype2ShortName(RS1.Fields("vchtype").Value)

                    cnt = cnt + 1
                    txtArr(cnt) = RS1.Fields("Partyname").Value

                    cnt = cnt + 1
                    txtArr(cnt) = RS1.Fields("Itemname").Value

                    cnt = cnt + 1
                    ' The parameter cells follow RS numberofparameter exactly as the columns did,
                    ' so afterwards cnt lands on the Unit or Delivery Qty. column. Each parameter
                    ' code is passed through MasterParameterCode2Name to get the text shown.
                    If RS.Fields("numberofparameter").Value = 1 Then
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                        cnt = cnt + 1
                    ElseIf RS.Fields("numberofparameter").Value = 2 Then
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter2").Value))
                        cnt = cnt + 1
                    ElseIf RS.Fields("numberofparameter").Value = 3 Then
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter2").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter3").Value))
                        cnt = cnt + 1
                    ElseIf RS.Fields("numberofparameter").Value = 4 Then
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter2").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter3").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter4").Value))
                        cnt = cnt + 1
                    ElseIf RS.Fields("numberofparameter").Value = 5 Then
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter2").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter3").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter4").Value))
                        cnt = cnt + 1
                        txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter5").Value))
                        cnt = cnt + 1
                    End If

                    ' The unit cell is written only when its column exists, which keeps the
                    ' quantity cells under their own headers.
                    If ReportFilters.Item(5) = "Y" Then
                        txtArr(cnt) = RS1.Fields("mainunit").Value
                        cnt = cnt + 1
                    End If

                    ' A null total leaves the cell blank and the footer unchanged, but cnt still
                    ' advances so later cells stay aligned. A blank footer entry is first set to
                    ' 0, then the sum is stored back through FormatQty; for example, a blank entry
                    ' followed by totals of 100 and 40 ends at 140.
                    If Not IsDBNull(RS1.Fields("totalqty").Value) Then
                        txtArr(cnt) = FormatQty(RS1.Fields("totalqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatQty(CDbl(Throw_Total_Footer(cnt)) + CDbl(RS1.Fields("totalqty").Value), 2)
                    End If
                    cnt = cnt + 1
                    If Not IsDBNull(RS1.Fields("clear_qty").Value) Then
                        If RS1.Fields("clear_qty").Value > 0 Then
                            txtArr(cnt) = 0
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = FormatQty(Throw_Total_Footer(cnt) + 0, 2)
                        Else
                            txtArr(cnt) = 0
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = FormatQty(Throw_Total_Footer(cnt) + 0, 2)
                        End If
                    End If
                    cnt = cnt + 1
                    ' The pending cell and its footer use the sum of both methods for the refcode,
                    ' as returned by the query.
                    If Not IsDBNull(RS1.Fields("pending_qty").Value) Then
                        txtArr(cnt) = FormatQty(RS1.Fields("pending_qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatQty(CDbl(Throw_Total_Footer(cnt)) + CDbl(RS1.Fields("pending_qty").Value), 2)
                    End If
                    cnt = cnt + 1

                    ' The tracking id is written only when filter 6 adds its column, as the last
                    ' cell of the row.
                    If (ReportFilters.Item(6) = "Y") Then
                        txtArr(cnt) = RS1.Fields("trackid").Value
                        cnt = cnt + 1
                    End If

                    newListItem = New System.Windows.Forms.ListViewItem(txtArr)
                    ' The Tag holds the voucher code, type and series code, each followed by ";".
                    ' For example, voucher 120, type 4 and series 3 give "120;4;3;".
                    newListItem.Tag = RS1.Fields("vchcode").Value & ";" & RS1.Fields("vchtype").Value & ";" & RS1.Fields("seriescode").Value & ";"
                    MastList.Items.Add(newListItem)


                    ' Clearing entries are fetched by jobid, and only those with the refcode of the
                    ' delivery row above are listed. Item, party and date are not matched.
                    query2 = "   select dated,refcode,vchcode,vchtype,jobid,seriescode,trackid,"
                    query2 = query2 & "     (select vchno from tran1 as t where t.vchcode=TrackFinishGoods.vchcode) as tempvchno,"
                    query2 = query2 & "  (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
                    query2 = query2 & "  (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
                    query1 = query1 & "   (select para1 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter1,"
                    query1 = query1 & "  (select para2 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter2,"
                    query1 = query1 & "  (select para3 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter3,"
                    query1 = query1 & "  (select para4 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter4,"
                    query1 = query1 & "   (select para5 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter5,"
                    query2 = query2 & "   (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit,v1,v8,"
                    ' d_qty is the v1 of the type 4 method 1 entry that has the same refcode and
                    ' rectype as the clearing entry. It is the delivered amount that the running
                    ' balance below starts from.
                    query2 = query2 & "   (select v1 from TrackFinishGoods as t where t.vchtype=4 and t.method=1 and t.refcode= TrackFinishGoods.refcode and t.rectype=TrackFinishGoods.rectype  ) as d_qty"
                    query2 = query2 & "  from TrackFinishGoods where  vchtype in (4,11,9) and method=2 "
                    ' The delivery row's job id is quoted the same way as filter 7, so each
                    ' delivery gets its own clearing query.
                    query2 = query2 & "  and jobid='" & Replace(RS1.Fields("jobid").Value & "", "'", "''") & "' "

                    query1 = query1 & "  and t.vchcode in  (select vchcode from tran1 where vchtype in(4)  "

                    query1 = query1 & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & " "
                    query1 = query1 & "    )"

                    query2 = query2 & "   order by dated,vchcode,refcode"

                    d_qty = 0
                    RS2 = New ADODB.Recordset
                    RS2 = QueryExecutor.RunSqlQueryReturn(query2, 1)

                    Do While RS2.EOF = False

                        If (AppGlobals.reportAbort = True) Then
                            Exit Sub
                        End If

                        ' Clearing entries with a zero v1 or a different refcode are passed over
                        ' without adding a row. Because v1 goes through CDbl, a null v1 raises an
                        ' error here.
                        If CDbl(RS2.Fields("v1").Value) <> 0 And RS2.Fields("refcode").Value & "" = RS1.Fields("refcode").Value & "" Then
                            ' cnt restarts at 0 so the clearing row fills the same column
                            ' positions as its delivery row.
                            cnt = 0
                            coldisplay = 0
                            dc_qty = 0
                            rc_qty = 0

                            ' A null date skips cell 0, which then keeps the date of the row
                            ' written before.
                            If Not IsDBNull(RS2.Fields("Dated").Value) Then
                                If AppGlobals.Comp_CompanyDateType = vbYrCnt Then
                                    txtArr(cnt) = getdatebyCode(RS2.Fields("Dated").Value)
                                Else
                                    txtArr(cnt) = Format(RS2.Fields("Dated").Value, "dd-MM-yyyy")
                                End If
                            End If
                            cnt = cnt + 1
                            txtArr(cnt) = Trim(RS2.Fields("tempvchno").Value) & " ; " & g_MasterService.Vchtype2ShortName(RS2.Fields("vchtype").Value)
                            cnt = cnt + 1
                            txtArr(cnt) = RS2.Fields("Partyname").Value
                            cnt = cnt + 1
                            txtArr(cnt) = RS2.Fields("Itemname").Value

                            cnt = cnt + 1
                            ' The parameter cells of a clearing row are read from the delivery row
                            ' in RS1, not from the clearing entry, so both rows show the same
                            ' parameter names.
                            If RS.Fields("numberofparameter").Value = 1 Then
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                                cnt = cnt + 1
                            ElseIf RS.Fields("numberofparameter").Value = 2 Then
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter2").Value))
                                cnt = cnt + 1
                            ElseIf RS.Fields("numberofparameter").Value = 3 Then
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter2").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter3").Value))
                                cnt = cnt + 1
                            ElseIf RS.Fields("numberofparameter").Value = 4 Then
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter2").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter3").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter4").Value))
                                cnt = cnt + 1
                            ElseIf RS.Fields("numberofparameter").Value = 5 Then
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter1").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter2").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter3").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter4").Value))
                                cnt = cnt + 1
                                txtArr(cnt) = g_MasterService.MasterParameterCode2Name(g_MasterService.MasterParameterCode2Name(RS1.Fields("parameter5").Value))
                                cnt = cnt + 1
                            End If

                            ' The unit here comes from the clearing entry's own v4, not from the
                            ' delivery row.
                            If ReportFilters.Item(5) = "Y" Then
                                txtArr(cnt) = RS2.Fields("mainunit").Value
                                cnt = cnt + 1
                            End If

                            ' A clearing row shows 0 in Delivery Qty. Its Cleared Qty. cell is v1
                            ' negated, so a v1 of -30 shows 30 and adds 30 to that column's footer
                            ' entry.
                            txtArr(cnt) = FormatQty(0, 2)
                            cnt = cnt + 1
                            txtArr(cnt) = FormatQty(RS2.Fields("v1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            Throw_Total_Footer(cnt) = FormatQty(CDbl(Throw_Total_Footer(cnt)) + CDbl(RS2.Fields("v1").Value * (-1)), 2)
                            cnt = cnt + 1

                            ' A missing delivery entry gives a d_qty of 0, so the balance then
                            ' starts from the first v1 alone.
                            If (IsDBNull(RS2.Fields("d_qty").Value)) Then
                                g_d_qty = 0
                            Else
                                g_d_qty = RS2.Fields("d_qty").Value
                            End If

                            ' d_qty works as a flag here. The first clearing entry under each
                            ' delivery seeds the balance from its delivery quantity plus v1. Every
                            ' later entry under that delivery adds its v1 to that same balance.
                            ' With d_qty 100 and v1 values of -30 then -20, the cell shows 70 then
                            ' 50.
                            If (d_qty = 0) Then
                                total_qty = g_d_qty + RS2.Fields("v1").Value
                                d_qty = 1
                            Else
                                g_total_qty = total_qty + RS2.Fields("v1").Value
                                total_qty = g_total_qty
                            End If

                            ' A negative balance is shown as its magnitude, and total_qty itself
                            ' keeps the flipped sign. The next entry therefore adds to the
                            ' positive value: d_qty 10 with v1 -30 shows 20, and a following v1 of
                            ' -5 shows 15.
                            If (total_qty < 0) Then
                                total_qty = total_qty * (-1)
                                txtArr(cnt) = FormatQty(total_qty, 2)
                                cnt = cnt + 1
                            Else
                                txtArr(cnt) = FormatQty(total_qty, 2)
                                cnt = cnt + 1
                            End If
                            If (ReportFilters.Item(6) <> "Y") Then
                                txtArr(cnt) = FormatQty(clear_qty, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatQty(Throw_Total_Footer(cnt) + clear_qty, 2)
                                cnt = cnt + 1
                            End If

                            pending_qty = pending_qty + clear_qty

                            ' The tracking id on a clearing row is taken from its delivery row in
                            ' RS1.
                            If (ReportFilters.Item(6) = "Y") Then
                                txtArr(cnt) = RS1.Fields("trackid").Value
                                cnt = cnt + 1
                            End If
                            newListItem = New System.Windows.Forms.ListViewItem(txtArr)

                            ' The Tag here points to the clearing voucher, not to the delivery, in
                            ' the same "code;type;series;" form.
                            newListItem.Tag = RS2.Fields("vchcode").Value & ";" & RS2.Fields("vchtype").Value & ";" & RS2.Fields("seriescode").Value & ";"
                            ' Red text is the only mark that separates clearing rows from the
                            ' delivery rows above them.
                            newListItem.ForeColor = System.Drawing.Color.Red
                            MastList.Items.Add(newListItem)

                        End If
                        RS2.MoveNext()
                    Loop


                    RS1.MoveNext()
                Loop
                ' This moves to the next parameterconfig row, which repeats the column set and the
                ' listing with that row's parameter count.
                RS.MoveNext()
            Loop
        Else
            ' The plain layout has no parameter columns. With Unit and Tracking ID off, the cells
            ' are Date 0, Vch 1, Party 2, Item 3, Delivery 4, Cleared 5 and Pending 6, so the
            ' footer totals land at indexes 4, 5 and 6; turning Unit on moves each of these up by
            ' one.
            MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Vch. No./Type", 100, Windows.Forms.HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 100, Windows.Forms.HorizontalAlignment.Left)

            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Unit", 100, Windows.Forms.HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Delivery Qty.", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty.", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty.", 100, Windows.Forms.HorizontalAlignment.Right)
            If (ReportFilters.Item(6) = "Y") Then
                MastList.Columns.Add("Tracking ID", 100, Windows.Forms.HorizontalAlignment.Left)
            End If

            MastList.View = Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' A separate key is used for this layout's column set.
            Call ProcessEmployeesReturnToListView("job_work_statementfg2", MastList)
            If (AppGlobals.Comp_CompanyDateType = vbYrCnt) Then
                Lbl_Header3.Text = "From : " & getdatebyCode(ReportFilters.Item(2)) & " To : " & getdatebyCode(ReportFilters.Item(3))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If

            ReDim txtArr(40)
            ' This is the same delivery query as the parameter layout, without the five parameter
            ' subqueries.
            query1 = " select dated,jobid,vchcode,method,vchtype,seriescode,itemcode,Partycode,processcode,refcode,trackid,"
            query1 = query1 & "   (select vchno from tran1 as t where t.vchcode=TrackFinishGoods.vchcode) as tempvchno,"
            query1 = query1 & " (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
            query1 = query1 & "  (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
            query1 = query1 & "   (select sum(t.v1) from TrackFinishGoods as t where t.vchtype in (4,11,9) and t.method=1 and t.refcode= TrackFinishGoods.refcode and t.vchtype=4) as totalqty, "
            query1 = query1 & "  (select sum(t.v1) from TrackFinishGoods as t where t.vchtype in (4,11,9) and t.method=2 and   t.refcode= TrackFinishGoods.refcode ) as clear_qty, "
            query1 = query1 & "  (select sum(t.v1) from TrackFinishGoods as t where t.vchtype in (4,11,9) and t.method in (1,2) and   t.refcode= TrackFinishGoods.refcode ) as pending_qty ,"
            query1 = query1 & "  v8, (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit"
            query1 = query1 & "  from TrackFinishGoods where method=1 and vchtype in (4,9) and jobid='" & Replace(ReportFilters.Item(7) & "", "'", "''") & "' "
            query1 = query1 & " and itemcode=" & g_MasterService.MasterName2Code(ReportFilters.Item(1), 6) & " and Partycode=" & g_MasterService.MasterName2Code(ReportFilters.Item(0), 2) & " "
            query1 = query1 & "  and vchcode in  (select vchcode from tran1 where vchtype in(4,9)  "

            query1 = query1 & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & " "
            query1 = query1 & "    )"
            query1 = query1 & "  order by dated,jobid,vchcode,refcode"

            ' These are reset once before the delivery loop; only d_qty is reset again for each
            ' delivery, just before its clearing query runs.
            total_qty = 0
            d_qty = 0
            g_d_qty = 0
            pending_qty = 0
            g_pending_qty = 0
            clear_qty = 0
            g_clear_qty = 0

            RS1 = New ADODB.Recordset
            RS1 = QueryExecutor.RunSqlQueryReturn(query1, 1)

            RowCount = 1
            Do While RS1.EOF = False

                If (AppGlobals.reportAbort = True) Then
                    Exit Sub
                End If

                ' The progress percentage is computed the same way as in the parameter layout,
                ' from RowCount and RecordCount.
                PrgressBar.Value = RowCount / RS1.RecordCount * 100
                RowCount = RowCount + 1
                ' Only cells 0 to 15 are blanked here; the clearing rows below reuse this array
                ' without blanking it.
                txtArr(0) = ""
                txtArr(1) = ""
                txtArr(2) = ""
                txtArr(3) = ""
                txtArr(4) = ""
                txtArr(5) = ""
                txtArr(6) = ""
                txtArr(7) = ""
                txtArr(8) = ""
                txtArr(9) = ""
                txtArr(10) = ""
                txtArr(11) = ""
                txtArr(12) = ""
                txtArr(13) = ""
                txtArr(14) = ""
                txtArr(15) = ""

                cnt = 0
                MasterNameCode = 0

                If Not IsDBNull(RS1.Fields("Dated").Value) Then
                    If AppGlobals.Comp_CompanyDateType = vbYrCnt Then
                        txtArr(cnt) = getdatebyCode(RS1.Fields("Dated").Value)
                    Else
                        txtArr(cnt) = Format(RS1.Fields("Dated").Value, "dd-MM-yyyy")
                    End If
                End If
                cnt = cnt + 1
                txtArr(cnt) = Trim(RS1.Fields("tempvchno").Value) & " ; " & g_MasterService.Vchtype2ShortName(RS1.Fields("vchtype").Value)
                cnt = cnt + 1
                txtArr(cnt) = RS1.Fields("Partyname").Value
                cnt = cnt + 1
                txtArr(cnt) = RS1.Fields("Itemname").Value
                cnt = cnt + 1
                If ReportFilters.Item(5) = "Y" Then
                    txtArr(cnt) = RS1.Fields("mainunit").Value
                    cnt = cnt + 1
                End If
                ' A null total leaves the cell blank and the footer unchanged, while cnt still
                ' advances to the Cleared Qty. position.
                If Not IsDBNull(RS1.Fields("totalqty").Value) Then
                    txtArr(cnt) = FormatQty(RS1.Fields("totalqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatQty(CDbl(Throw_Total_Footer(cnt)) + CDbl(RS1.Fields("totalqty").Value), 2)
                End If
                cnt = cnt + 1
                If Not IsDBNull(RS1.Fields("clear_qty").Value) Then
                    ' In this layout the delivery row shows the cleared amount as a positive
                    ' number. A clear_qty of -50 is negated to 50, a positive value is shown as it
                    ' is, and the footer adds the same positive value.
                    If RS1.Fields("clear_qty").Value > 0 Then
                        txtArr(cnt) = FormatQty(RS1.Fields("clear_qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatQty(CDbl(Throw_Total_Footer(cnt)) + CDbl(RS1.Fields("clear_qty").Value), 2)
                    Else
                        txtArr(cnt) = FormatQty(RS1.Fields("clear_qty").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatQty(CDbl(Throw_Total_Footer(cnt)) + CDbl(RS1.Fields("clear_qty").Value * (-1)), 2)
                    End If
                End If
                cnt = cnt + 1
                ' The pending cell is the combined sum of method 1 and method 2 entries for the
                ' refcode, e.g. 100 delivered and -50 cleared give 50.
                If Not IsDBNull(RS1.Fields("pending_qty").Value) Then
                    txtArr(cnt) = FormatQty(RS1.Fields("pending_qty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatQty(CDbl(Throw_Total_Footer(cnt)) + CDbl(RS1.Fields("pending_qty").Value), 2)
                End If
                cnt = cnt + 1

                If (ReportFilters.Item(6) = "Y") Then
                    txtArr(cnt) = RS1.Fields("trackid").Value
                    cnt = cnt + 1
                End If

                newListItem = New System.Windows.Forms.ListViewItem(txtArr)
                newListItem.Tag = RS1.Fields("vchcode").Value & ";" & RS1.Fields("vchtype").Value & ";" & RS1.Fields("seriescode").Value & ";"
                MastList.Items.Add(newListItem)


                ' This is the clearing query without parameter columns. It fetches every method 2
                ' entry of types 4, 11 and 9 for this delivery's job id, with no item, party or
                ' date filter.
                query2 = "   select dated,refcode,vchcode,vchtype,jobid,seriescode,trackid,"
                query2 = query2 & "    (select vchno from tran1 as t where t.vchcode=TrackFinishGoods.vchcode) as tempvchno,"
                query2 = query2 & "  (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
                query2 = query2 & "  (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
                query2 = query2 & "   (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit,v1,v8,"
                ' d_qty is the v1 of the type 4 method 1 entry that has the same refcode and
                ' rectype, used as the starting balance.
                query2 = query2 & "   (select v1 from TrackFinishGoods as t where t.vchtype=4 and t.method=1 and t.refcode= TrackFinishGoods.refcode and t.rectype=TrackFinishGoods.rectype  ) as d_qty"
                query2 = query2 & "  from TrackFinishGoods where  vchtype in (4,11,9) and method=2 "
                query2 = query2 & "  and jobid= '" & Replace(RS1.Fields("jobid").Value & "", "'", "''") & "' "

                query1 = query1 & "  and t.vchcode in  (select vchcode from tran1 where vchtype in(4)  "

                query1 = query1 & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & " "
                query1 = query1 & "    )"

                query2 = query2 & "   order by dated,vchcode,refcode"

                d_qty = 0
                RS2 = New ADODB.Recordset
                RS2 = QueryExecutor.RunSqlQueryReturn(query2, 1)

                Do While RS2.EOF = False

                    If (AppGlobals.reportAbort = True) Then
                        Exit Sub
                    End If

                    ' Entries with another refcode are skipped with their own MoveNext before
                    ' Continue Do, because the MoveNext at the bottom would otherwise be bypassed
                    ' and the loop would never end. Unlike the parameter layout, entries with a
                    ' zero v1 are still listed.
                    If RS2.Fields("refcode").Value & "" <> RS1.Fields("refcode").Value & "" Then
                        RS2.MoveNext()
                        Continue Do
                    End If

                    cnt = 0
                    coldisplay = 0
                    dc_qty = 0
                    rc_qty = 0

                    ' A null date skips cell 0, which then keeps the date of the row written
                    ' before.
                    If Not IsDBNull(RS2.Fields("Dated").Value) Then
                        If AppGlobals.Comp_CompanyDateType = vbYrCnt Then
                            txtArr(cnt) = getdatebyCode(RS2.Fields("Dated").Value)
                        Else
                            txtArr(cnt) = Format(RS2.Fields("Dated").Value, "dd-MM-yyyy")
                        End If
                    End If
                    cnt = cnt + 1
                    txtArr(cnt) = Trim(RS2.Fields("tempvchno").Value) & " ; " & g_MasterService.Vchtype2ShortName(RS2.Fields("vchtype").Value)
                    cnt = cnt + 1
                    txtArr(cnt) = RS2.Fields("Partyname").Value
                    cnt = cnt + 1
                    txtArr(cnt) = RS2.Fields("Itemname").Value
                    cnt = cnt + 1
                    If ReportFilters.Item(5) = "Y" Then
                        txtArr(cnt) = RS2.Fields("mainunit").Value
                        cnt = cnt + 1
                    End If
                    ' Delivery Qty. shows 0. Cleared Qty. shows v1 negated and adds it to that
                    ' column's footer, so a v1 of -20 shows 20.
                    txtArr(cnt) = FormatQty(0, 2)
                    cnt = cnt + 1
                    txtArr(cnt) = FormatQty(RS2.Fields("v1").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = FormatQty(CDbl(Throw_Total_Footer(cnt)) + CDbl(RS2.Fields("v1").Value * (-1)), 2)
                    cnt = cnt + 1

                    ' A missing delivery entry gives 0, and the balance then starts from v1 alone.
                    If (IsDBNull(RS2.Fields("d_qty").Value)) Then
                        g_d_qty = 0
                    Else
                        g_d_qty = RS2.Fields("d_qty").Value
                    End If

                    ' This is the same running balance as in the parameter layout: seeded once per
                    ' delivery from d_qty, then extended by each v1.
                    If (d_qty = 0) Then
                        total_qty = g_d_qty + RS2.Fields("v1").Value
                        d_qty = 1
                    Else
                        g_total_qty = total_qty + RS2.Fields("v1").Value
                        total_qty = g_total_qty
                    End If

                    ' As in the parameter layout, a negative balance is shown and kept as its
                    ' magnitude, so later entries add to the flipped value.
                    If (total_qty < 0) Then
                        total_qty = total_qty * (-1)
                        txtArr(cnt) = FormatQty(total_qty, 2)
                        cnt = cnt + 1
                    Else
                        txtArr(cnt) = FormatQty(total_qty, 2)
                        cnt = cnt + 1
                    End If

                    If (ReportFilters.Item(6) <> "Y") Then
                        txtArr(cnt) = FormatQty(pending_qty, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatQty(Throw_Total_Footer(cnt) + pending_qty, 2)
                        cnt = cnt + 1
                    End If

                    g_pending_qty = pending_qty + g_pending_qty

                    ' The tracking id is taken from the delivery row, not from the clearing entry.
                    If (ReportFilters.Item(6) = "Y") Then
                        txtArr(cnt) = RS1.Fields("trackid").Value
                        cnt = cnt + 1
                    End If

                    newListItem = New System.Windows.Forms.ListViewItem(txtArr)
                    ' The Tag identifies the clearing voucher, so selecting a red row points to
                    ' the clearing entry, not to its delivery.
                    newListItem.Tag = RS2.Fields("vchcode").Value & ";" & RS2.Fields("vchtype").Value & ";" & RS2.Fields("seriescode").Value & ";"
                    newListItem.ForeColor = System.Drawing.Color.Red
                    MastList.Items.Add(newListItem)

                    RS2.MoveNext()
                Loop

                RS1.MoveNext()
            Loop
        End If

        ' A finished run ends with the same three steps as the early exit at the top: both global
        ' flags are set to True, the progress bar is hidden, and DoEvents lets the form repaint
        ' before control returns.
        AppGlobals.tmpentercnt = True

        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
