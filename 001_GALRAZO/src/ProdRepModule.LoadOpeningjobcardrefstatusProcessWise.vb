' Builds the open job card reference status report into a ListView, one row per OpenJobCardRef
' record within the chosen date range. It first decides from the refresh checkbox whether to run
' at all. It then builds the columns from the report filters and the parameter configuration,
' queries the records, and fills each row in the same column order. Each row's quantity is added
' into the footer totals, and each list item is tagged with its reference code and status. The
' filter list is read by position: 0 and 1 are the date range, 2 is the unit mode, 3, 4, 5 and 7
' are "Y" switches for the optional columns, and 6 is the status filter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class ProdRepModule
	
    Public Sub LoadOpeningjobcardrefstatusProcessWise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Const CddMMyyyy As String = CompanyDateTypeAD
        Dim udtConfigParameter As ConfigurationInfo.udtInvParameterSetting
        ' When refresh is checked and an earlier call has already set ReportReload, the method
        ' only resets the globals and hides the progress bar, then leaves. Otherwise it marks
        ' ReportReload so the next refresh-checked call takes that early exit.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Open job card Reference Status"
        MastList.Items.Clear()

        MastList.Columns.Clear() : MastList.Refresh()
        Call SetHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim mainrowcnt As Double = 0
        Dim MasterParGrpCode As Long = -1
        ' The parameter group code comes from the master named by filter 2. When that item group's
        ' ParameterConfigType is 0, the code falls back to -1 before loading the configuration
        ' parameters.
        MasterParGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0))
        Dim udtMasterItemGrp As MasterConfig.udtMasterItemGrp = MasterConfigServ.LoadItemGrpMaster(MasterParGrpCode)
        If udtMasterItemGrp.ParameterConfigType = 0 Then MasterParGrpCode = -1
        udtConfigParameter = ConfigParameterServ.LoadConfigParameter(MasterParGrpCode)

        Dim AllowPara1 As Boolean
        Dim AllowPara2 As Boolean, AllowPara3 As Boolean, AllowPara4 As Boolean, AllowPara5 As Boolean
        ' SrNo enables the first N parameter columns; for example, SrNo 3 enables P1 to P3. Any
        ' value outside 1 to 5 leaves all five off.
        If udtConfigParameter.SrNo = 1 Then
            AllowPara1 = True
        ElseIf udtConfigParameter.SrNo = 2 Then
            AllowPara1 = True : AllowPara2 = True
        ElseIf udtConfigParameter.SrNo = 3 Then
            AllowPara1 = True : AllowPara2 = True : AllowPara3 = True
        ElseIf udtConfigParameter.SrNo = 4 Then
            AllowPara1 = True : AllowPara2 = True : AllowPara3 = True : AllowPara4 = True
        ElseIf udtConfigParameter.SrNo = 5 Then
            AllowPara1 = True : AllowPara2 = True : AllowPara3 = True : AllowPara4 = True : AllowPara5 = True
        End If


        ' The column order here must match the order in which the loop fills RowData, because each
        ' cell is placed by its running index mainrowcnt. Adding a column here means adding its
        ' value at the same position below.
        MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Process", 160, HorizontalAlignment.Left)
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Party Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
        If ReportFilters.Item(4) = "Y" And InventorySettings.udtInvJobCardDet.TagBom Then MastList.Columns.Add("BOM", 150, HorizontalAlignment.Left)
        If ReportFilters.Item(5) = "Y" And InventorySettings.udtInvJobCardDet.TagProcessBom Then MastList.Columns.Add("Process BOM", 150, HorizontalAlignment.Left)
        ' Only one of the Main, Alternate or Sub blocks can add columns, because filter 2 holds a
        ' single value. Alternate and Sub also depend on their inventory setting being on.
        If ReportFilters.Item(2) = "Main" Then MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        If ReportFilters.Item(2) = "Alternate" Then
            If InventorySettings.AltUnit = True Then MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            If InventorySettings.AltUnit = True Then MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(2) = "Sub" Then
            If InventorySettings.SubUnit = True Then MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            If InventorySettings.SubUnit = True Then MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(7) = "Y" Then
            If AllowPara1 Then MastList.Columns.Add("P1(" & udtConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            If AllowPara2 Then MastList.Columns.Add("P2(" & udtConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            If AllowPara3 Then MastList.Columns.Add("P3(" & udtConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            If AllowPara4 Then MastList.Columns.Add("P4(" & udtConfigParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            If AllowPara5 Then MastList.Columns.Add("P5(" & udtConfigParameter.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Status", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Status Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Remark", 100, HorizontalAlignment.Left)
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' Saved widths for this report are applied only after every column exists, so the width
        ' lookup sees the final column set.
        Call SetReportWidth("OpeningjobcardrefstatusProcessWise", MastList)


        Dim RowData(50) As String, para1Caption As String = "", para2Caption As String = "", para3Caption As String = "", _
            para4Caption As String = "", para5Caption As String = "", obj_ListItem As System.Windows.Forms.ListViewItem, _
            SaveSrNo As Double = -1, strsql As String, rst As ADODB.Recordset

        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        Lbl_Footer1.Text = "To Closed Ref (F4)" : Lbl_Footer1.ForeColor = Color.Red : Lbl_Footer3.ForeColor = Color.Red

        ' Each correlated subquery turns a code into its Master1 name. A code with no match comes
        ' back as DBNull, which the loop checks for the BOM, process BOM and unit fields.
        strsql = " select dated,vchno,statustype,refcode,statusdate,remarks,srno,ProcessCode,para1,para2,para3,para4,para5,"
        strsql = strsql & " (select name from Master1 as m where Code=OpenJobCardRef.ItemCode) as item_name, "
        strsql = strsql & " (select name from Master1 as m where Code=OpenJobCardRef.PartyCode) as party_name, "
        strsql = strsql & " (select name from Master1 as m where Code=OpenJobCardRef.BOMCode) as bom, "
        strsql = strsql & " (select name from Master1 as m where Code=OpenJobCardRef.ProcessBOMCode) as process_bom, "
        strsql = strsql & " (select name from Master1 as m where Code=OpenJobCardRef.ProcessCode) as process, "
        strsql = strsql & " (select name from Master1 as m where Code=OpenJobCardRef.MainUnit) as main_unit,"
        strsql = strsql & "  MainQty,AltQty,SubQty,(select name from Master1 as m where Code=OpenJobCardRef.AltUnit ) as alt_unit, "
        strsql = strsql & " (select name from Master1 as m where Code=OpenJobCardRef.SubUnit ) as sub_unit "
        strsql = strsql & " from OpenJobCardRef where  "
        ' Both date bounds are inclusive. A status filter of "ALL", or any other value besides
        ' "Pending" and "Completed", adds no condition, so every status is listed.
        strsql = strsql & " dated >= " & funMakeDate(ReportFilters.Item(0), 0, False) & _
    "  and dated <= " & funMakeDate(ReportFilters.Item(1), 0, False) & " "
        If ReportFilters.Item(6) = "ALL" Then
            strsql = strsql & " "
        ElseIf ReportFilters.Item(6) = "Pending" Then
            strsql = strsql & " and statustype=0 "
        ElseIf ReportFilters.Item(6) = "Completed" Then
            strsql = strsql & " and statustype=1 "
        End If
        ' The sort keeps rows that share a voucher together, which the srno grouping in the loop
        ' relies on to blank repeated cells.
        strsql = strsql & " order by dated,vchno,ProcessCode"

        rst = New ADODB.Recordset
        rst = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        tmpentercnt = 1

        While rst.EOF = False
            ' Progress is the current record count over RecordCount; for example, the 3rd of 12
            ' records gives 25. On abort the method leaves at once, so rows already added stay in
            ' the list.
            If AppGlobals.reportAbort = True Then Exit Sub Else PrgressBar.Value = (tmpentercnt / rst.RecordCount) * 100 : tmpentercnt = tmpentercnt + 1
            ' Clearing indices 0 to 17 covers the largest layout, which has 16 columns. Cells from
            ' the previous row therefore never carry over into an optional column that this row
            ' leaves empty.
            RowData(0) = "" : RowData(1) = "" : RowData(2) = "" : RowData(3) = "" : RowData(4) = "" : RowData(5) = ""
            RowData(6) = "" : RowData(7) = "" : RowData(8) = "" : RowData(9) = "" : RowData(10) = ""
            RowData(11) = "" : RowData(12) = "" : RowData(13) = "" : RowData(14) = "" : RowData(15) = ""
            RowData(16) = "" : RowData(17) = ""

            mainrowcnt = 0
            para1Caption = "" : para2Caption = "" : para3Caption = "" : para4Caption = "" : para5Caption = ""
            ' Each parameter code is turned into its display name only when it is present. A null
            ' parameter shows as an empty cell.
            If Not IsDBNull(rst.Fields("para1").Value) Then para1Caption = MasterData.MasterParameterCode2Name(rst.Fields("para1").Value)
            If Not IsDBNull(rst.Fields("para2").Value) Then para2Caption = MasterData.MasterParameterCode2Name(rst.Fields("para2").Value)
            If Not IsDBNull(rst.Fields("para3").Value) Then para3Caption = MasterData.MasterParameterCode2Name(rst.Fields("para3").Value)
            If Not IsDBNull(rst.Fields("para4").Value) Then para4Caption = MasterData.MasterParameterCode2Name(rst.Fields("para4").Value)
            If Not IsDBNull(rst.Fields("para5").Value) Then para5Caption = MasterData.MasterParameterCode2Name(rst.Fields("para5").Value)

            ' SaveSrNo starts at -1, so the first record always prints its reference fields. Later
            ' consecutive records with the same srno show blank reference, process, party and item
            ' cells, so a group reads as one block.
            If SaveSrNo <> rst.Fields("srno").Value Then
                RowData(mainrowcnt) = Trim(rst.Fields("vchno").Value) : mainrowcnt = mainrowcnt + 1
                RowData(mainrowcnt) = rst.Fields("process").Value : mainrowcnt = mainrowcnt + 1
                If ReportFilters.Item(3) = "Y" Then RowData(mainrowcnt) = rst.Fields("party_name").Value : mainrowcnt = mainrowcnt + 1
                RowData(mainrowcnt) = rst.Fields("item_name").Value : mainrowcnt = mainrowcnt + 1
            Else
                ' The blank branch still advances mainrowcnt once for each cell the other branch
                ' fills, so later columns stay aligned.
                RowData(mainrowcnt) = "" : mainrowcnt = mainrowcnt + 1
                RowData(mainrowcnt) = "" : mainrowcnt = mainrowcnt + 1
                If ReportFilters.Item(3) = "Y" Then RowData(mainrowcnt) = "" : mainrowcnt = mainrowcnt + 1
                RowData(mainrowcnt) = "" : mainrowcnt = mainrowcnt + 1
            End If
            SaveSrNo = rst.Fields("srno").Value

            If ReportFilters.Item(4) = "Y" Then
                If InventorySettings.udtInvJobCardDet.TagBom = True Then
                    ' The index advances even when the BOM is null, which keeps the column in
                    ' place with an empty cell.
                    If Not IsDBNull(rst.Fields("bom").Value) Then RowData(mainrowcnt) = rst.Fields("bom").Value
                    mainrowcnt = mainrowcnt + 1
                End If
            End If

            If ReportFilters.Item(5) = "Y" Then
                If InventorySettings.udtInvJobCardDet.TagProcessBom = True Then
                    If Not IsDBNull(rst.Fields("process_bom").Value) Then RowData(mainrowcnt) = rst.Fields("process_bom").Value
                    mainrowcnt = mainrowcnt + 1
                End If
            End If

            If ReportFilters.Item(2) = "Main" Then
                RowData(mainrowcnt) = rst.Fields("MainQty").Value
                ' Throw_Total_Footer is indexed by column position, and an empty entry starts at
                ' 0. For example, quantities 12.5 and 7.25 in the Main Qty. column leave "19.75"
                ' at that column's footer index.
                If Len(Trim(Throw_Total_Footer(mainrowcnt))) = 0 Then Throw_Total_Footer(mainrowcnt) = CStr(0)
                Throw_Total_Footer(mainrowcnt) = PubToRound(CDbl(Throw_Total_Footer(mainrowcnt)) + CDbl(rst.Fields("MainQty").Value), 2)
                mainrowcnt = mainrowcnt + 1
                If Not IsDBNull(rst.Fields("main_unit").Value) Then RowData(mainrowcnt) = rst.Fields("main_unit").Value
                mainrowcnt = mainrowcnt + 1
            End If

            If ReportFilters.Item(2) = "Alternate" Then
                If InventorySettings.AltUnit = True Then
                    RowData(mainrowcnt) = rst.Fields("AltQty").Value
                    If Len(Trim(Throw_Total_Footer(mainrowcnt))) = 0 Then Throw_Total_Footer(mainrowcnt) = CStr(0)
                    Throw_Total_Footer(mainrowcnt) = PubToRound(CDbl(Throw_Total_Footer(mainrowcnt)) + CDbl(rst.Fields("AltQty").Value), 2)
                    mainrowcnt = mainrowcnt + 1
                    If Not IsDBNull(rst.Fields("alt_unit").Value) Then RowData(mainrowcnt) = rst.Fields("alt_unit").Value
                    mainrowcnt = mainrowcnt + 1
                End If
            End If

            If ReportFilters.Item(2) = "Sub" Then
                If InventorySettings.SubUnit = True Then
                    RowData(mainrowcnt) = rst.Fields("SubQty").Value
                    If Len(Trim(Throw_Total_Footer(mainrowcnt))) = 0 Then Throw_Total_Footer(mainrowcnt) = CStr(0)
                    Throw_Total_Footer(mainrowcnt) = PubToRound(CDbl(Throw_Total_Footer(mainrowcnt)) + CDbl(rst.Fields("SubQty").Value), 2)
                    mainrowcnt = mainrowcnt + 1
                    If Not IsDBNull(rst.Fields("sub_unit").Value) Then RowData(mainrowcnt) = Trim(rst.Fields("sub_unit").Value)
                    mainrowcnt = mainrowcnt + 1
                End If
            End If

            If ReportFilters.Item(7) = "Y" Then
                If AllowPara1 Then RowData(mainrowcnt) = para1Caption : mainrowcnt = mainrowcnt + 1
                If AllowPara2 Then RowData(mainrowcnt) = para2Caption : mainrowcnt = mainrowcnt + 1
                If AllowPara3 Then RowData(mainrowcnt) = para3Caption : mainrowcnt = mainrowcnt + 1
                If AllowPara4 Then RowData(mainrowcnt) = para4Caption : mainrowcnt = mainrowcnt + 1
                If AllowPara5 Then RowData(mainrowcnt) = para5Caption : mainrowcnt = mainrowcnt + 1
            End If

            ' A statustype of 0 shows as Pending, and any other value shows as Completed.
            If rst.Fields("statustype").Value = 0 Then
                RowData(mainrowcnt) = "Pending"
            Else
                RowData(mainrowcnt) = "Completed"
            End If

            mainrowcnt = mainrowcnt + 1

            ' When no status date is stored, the record's own date is shown in its place. Both are
            ' formatted according to the company date type.
            If Not IsDBNull(rst.Fields("statusdate").Value) Then
                If AppGlobals.Comp_CompanyDateType = CddMMyyyy Then
                    RowData(mainrowcnt) = funFromDateString(rst.Fields("statusdate").Value)
                Else
                    RowData(mainrowcnt) = Format((rst.Fields("statusdate").Value), "dd-MM-yyyy")
                End If
            Else
                If AppGlobals.Comp_CompanyDateType = CddMMyyyy Then
                    RowData(mainrowcnt) = funFromDateString(rst.Fields("dated").Value)
                Else
                    RowData(mainrowcnt) = Format((rst.Fields("dated").Value), "dd-MM-yyyy")
                End If
            End If
            mainrowcnt = mainrowcnt + 1
            ' Remarks go in the last cell, so after this line mainrowcnt equals the number of
            ' filled columns.
            RowData(mainrowcnt) = Trim(rst.Fields("remarks").Value) : mainrowcnt = mainrowcnt + 1

            ' The header is written inside the loop, so this code sets the date-range label only
            ' when at least one record is found.
            If AppGlobals.Comp_CompanyDateType = CddMMyyyy Then
                Lbl_Header5.Text = "From : " & funFromDateString(ReportFilters.Item(0)) & " To : " & funFromDateString(ReportFilters.Item(1))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
            End If
            ' The item is built from the whole 51-slot array. Columns are filled from index 0 in
            ' header order, and slots past the last header column stay empty.
            obj_ListItem = New System.Windows.Forms.ListViewItem(RowData)
            ' The tag packs the source name, reference code and status, separated by semicolons,
            ' so that code handling a selected row can recover them without reading the visible
            ' cells.
            obj_ListItem.Tag = "OpenJobCard;" & rst.Fields("refcode").Value & ";" & rst.Fields("statustype").Value & ";"
            MastList.Items.Add(obj_ListItem)

            rst.MoveNext()
        End While

        ' After a complete pass the same globals are reset and the progress bar is hidden, as in
        ' the early exit at the top.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents()
        Exit Sub
    End Sub
End Class
