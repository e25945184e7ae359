' Fills a list view with the lines of one work order voucher, one row per line showing process,
' item, location, consumed or generated quantity and unit, with work area, mode, worker and
' machine columns added only when report filters 6 to 9 are "Y". The same filter flags decide both
' which headers are added and how far the cell index moves while a row is built, which keeps cells
' under their headers. Quantities are also summed into the footer array by that cell index. When
' filter 10 is "Y", each line is followed by a caption row and one row per parameter detail record
' of that item. Both the early exit and the normal end leave the same abort and progress state.
Imports VB = Microsoft.VisualBasic

Partial Public Class MixReport


    Public Sub loadWorkOrderListDetail(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim AcName As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim BaseProcess As Long
        Dim GrpInvDefault As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim InvParaConfig As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim ItemGrpConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim ParaMaster As GALRAZO.MasterService = AppGlobals.MasterData
        ' When the refresh box is ticked and this report was already loaded, the list is left as
        ' it is and only the end-of-report flags are set.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Marks the report as loaded, so a later call with refresh ticked takes the early exit
        ' above.
        ReportReload = True

        LableHading.Text = "List of Work Order Vouchers"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The order of these headers must match the order in which cells are filled in the loop
        ' below; adding or moving a column here needs the same change there.
        MastList.Columns.Add("Process", 250, HorizontalAlignment.Left)
        If ReportFilters(6) = "Y" Then MastList.Columns.Add("Work Area", 250, HorizontalAlignment.Left)
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Mode Type", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Location", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Consumed Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Generated Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Worker", 250, HorizontalAlignment.Left)
        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Machine", 250, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        Call FormatListView("WorkOrderListDetail", MastList)

        ' One buffer is reused for every row; a line row uses at most ten cells, so blanking
        ' indexes 0 to 19 per row clears everything a row can write.
        Dim WrkAreaDetails(30) As String
        Call FillReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header2.Text = "Work Order No : " & ReportFilters(2)

        Dim LvItm As System.Windows.Forms.ListViewItem

        Dim ProcessRS As New ADODB.Recordset
        Dim ProcessRM As New ADODB.Recordset
        Dim ProcessCnt As String
        Dim ColStart As Double
        Dim udtPara As ConfigurationInfo.udtInvParameterSetting

        ' Filters 3 and 4 are put into the SQL text as column names of master1 for the item and
        ' process names. Only trantype 1 lines of the voucher given by filter 0 are read, in srno
        ' order; Mastercode2 gives the Location cell, v4 the unit, v25 the worker, v26 the machine
        ' and v12 the process.
        ProcessCnt = "select  SeriesCode,dated,vchtype,vchcode,vchno,v1,v13,v14,srno,Mastercode1, "
        ProcessCnt = ProcessCnt & "(select Parentgrp from master1 where code=tran2.Mastercode1) as ItmGrp,"
        ProcessCnt = ProcessCnt & "(select " & ReportFilters(3) & " from master1 where code=tran2.Mastercode1) as Itmname,"
        ProcessCnt = ProcessCnt & "(select name from master1 where code=tran2.Mastercode2) as MCname,"
        ProcessCnt = ProcessCnt & "(select name from master1 where code=tran2.v4) as Uname,"
        ProcessCnt = ProcessCnt & "(select name from master1 where code=tran2.v25) as Workername,"
        ProcessCnt = ProcessCnt & "(select name from master1 where code=tran2.v26) as Machinename,"
        ProcessCnt = ProcessCnt & "(select " & ReportFilters(4) & " from master1 where code=tran2.v12) as Processname"
        ProcessCnt = ProcessCnt & " from tran2 where vchcode=" & ReportFilters(0) & " and trantype=1 order by srno"
        ProcessRS = AcName.RunSqlQueryReturn(ProcessCnt, 1)

        BaseProcess = 1
        ' ADO reports -1 when it cannot count the rows, so in that case, as with no rows, nothing
        ' is listed.
        If ProcessRS.RecordCount > 0 Then
            Do While Not (ProcessRS.EOF = True)
                ' The abort flag is checked before each line, so a line and its parameter rows are
                ' never split by an abort at this point.
                If ReportState.reportAbort = True Then Exit Do
                ' Progress is the share of lines reached; e.g. the 2nd of 8 lines gives 2 / 8 *
                ' 100 = 25.
                PrgressBar.Value = (BaseProcess / ProcessRS.RecordCount) * 100
                BaseProcess = BaseProcess + 1
                WrkAreaDetails(0) = ""
                WrkAreaDetails(1) = ""
                WrkAreaDetails(2) = ""
                WrkAreaDetails(3) = ""
                WrkAreaDetails(4) = ""
                WrkAreaDetails(5) = ""
                WrkAreaDetails(6) = ""
                WrkAreaDetails(7) = ""
                WrkAreaDetails(8) = ""
                WrkAreaDetails(9) = ""
                WrkAreaDetails(10) = ""
                WrkAreaDetails(11) = ""
                WrkAreaDetails(12) = ""
                WrkAreaDetails(13) = ""
                WrkAreaDetails(14) = ""
                WrkAreaDetails(15) = ""
                WrkAreaDetails(16) = ""
                WrkAreaDetails(17) = ""
                WrkAreaDetails(18) = ""
                WrkAreaDetails(19) = ""
                ' ColStart is both the cell index and the footer index, so each total lands under
                ' the column its values are shown in.
                ColStart = 0
                If IsDBNull(ProcessRS.Fields("Processname").Value) = False Then WrkAreaDetails(ColStart) = ProcessRS.Fields("Processname").Value
                ColStart = ColStart + 1
                ' A v13 value other than 1, 2 or 3 leaves the Work Area cell blank while the index
                ' still moves on.
                If ReportFilters(6) = "Y" Then
                    If ProcessRS.Fields("v13").Value = 1 Then WrkAreaDetails(ColStart) = "In-House"
                    If ProcessRS.Fields("v13").Value = 2 Then WrkAreaDetails(ColStart) = "OS Job Work"
                    If ProcessRS.Fields("v13").Value = 3 Then WrkAreaDetails(ColStart) = "Open Area"
                    ColStart = ColStart + 1
                End If
                If ReportFilters(7) = "Y" Then
                    If ProcessRS.Fields("v14").Value = 1 Then WrkAreaDetails(ColStart) = "Output Goods"
                    If ProcessRS.Fields("v14").Value = 2 Then WrkAreaDetails(ColStart) = "Input Goods"
                    If ProcessRS.Fields("v14").Value = 3 Then WrkAreaDetails(ColStart) = "Issued"
                    If ProcessRS.Fields("v14").Value = 4 Then WrkAreaDetails(ColStart) = "Received"
                    ColStart = ColStart + 1
                End If
                If IsDBNull(ProcessRS.Fields("Itmname").Value) = False Then WrkAreaDetails(ColStart) = ProcessRS.Fields("Itmname").Value
                ColStart = ColStart + 1
                If IsDBNull(ProcessRS.Fields("MCname").Value) = False Then WrkAreaDetails(ColStart) = ProcessRS.Fields("MCname").Value
                ColStart = ColStart + 1
                ' Lines with v14 of 2 or 4 (shown as Input Goods and Received) put v1 under
                ' Consumed Qty; v14 of 1 or 3 (Output Goods and Issued) put it under Generated Qty
                ' below.
                If (ProcessRS.Fields("v14").Value = 2 Or ProcessRS.Fields("v14").Value = 4) Then
                    WrkAreaDetails(ColStart) = FromatCurrancyReport(ProcessRS.Fields("v1").Value, GrpInvDefault.QtyDecimal)
                    ' An empty footer slot starts at 0 so CDbl does not fail on an empty string.
                    ' The cell uses the quantity decimals from settings, but the total is rounded
                    ' to 2 places; e.g. a total of 12.5 plus 3.25 becomes 15.75.
                    If Len(Trim(Throw_Total_Footer(ColStart))) = 0 Then Throw_Total_Footer(ColStart) = 0
                    Throw_Total_Footer(ColStart) = RoundFigure(CDbl(Throw_Total_Footer(ColStart)) + CDbl(ProcessRS.Fields("v1").Value), 2)
                    ColStart = ColStart + 1
                    WrkAreaDetails(ColStart) = ""
                    ColStart = ColStart + 1
                End If
                If (ProcessRS.Fields("v14").Value = 1 Or ProcessRS.Fields("v14").Value = 3) Then
                    WrkAreaDetails(ColStart) = ""
                    ColStart = ColStart + 1
                    WrkAreaDetails(ColStart) = FromatCurrancyReport(ProcessRS.Fields("v1").Value, GrpInvDefault.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(ColStart))) = 0 Then Throw_Total_Footer(ColStart) = 0
                    Throw_Total_Footer(ColStart) = RoundFigure(CDbl(Throw_Total_Footer(ColStart)) + CDbl(ProcessRS.Fields("v1").Value), 2)
                    ColStart = ColStart + 1
                End If
                If IsDBNull(ProcessRS.Fields("Uname").Value) = False Then WrkAreaDetails(ColStart) = ProcessRS.Fields("Uname").Value
                ColStart = ColStart + 1
                If ReportFilters(8) = "Y" Then
                    If IsDBNull(ProcessRS.Fields("Workername").Value) = False Then WrkAreaDetails(ColStart) = ProcessRS.Fields("Workername").Value
                    ColStart = ColStart + 1
                End If
                If ReportFilters(9) = "Y" Then
                    If IsDBNull(ProcessRS.Fields("Machinename").Value) = False Then WrkAreaDetails(ColStart) = ProcessRS.Fields("Machinename").Value
                    ColStart = ColStart + 1
                End If
                LvItm = New System.Windows.Forms.ListViewItem(WrkAreaDetails)
                ' The tag holds "vchcode;series;30;" with the voucher type fixed at 30 rather than
                ' read from the row.
                LvItm.Tag = ProcessRS.Fields("vchcode").Value & ";" & ProcessRS.Fields("SeriesCode").Value & ";" & 30 & ";"
                MastList.Items.Add(LvItm)
                ' Parameter detail rows are listed only when filter 10 is "Y".
                If ReportFilters(10) = "Y" Then
                    'To change the Parameterconfigtype according to what item has been selected
                    Dim itmGrp As New MasterConfig.udtMasterItemGrp
                    Dim ITmgrpv13 As Long
                    ' The item's parent group is loaded; when its ParameterConfigType is 0, -1 is
                    ' passed to LoadConfigParameter in place of the group code, so the captions
                    ' come from that setting instead.
                    ITmgrpv13 = ProcessRS.Fields("ItmGrp").Value
                    itmGrp = ItemGrpConfig.LoadItemGrpMaster(ITmgrpv13)
                    If itmGrp.ParameterConfigType = 0 Then
                        ITmgrpv13 = -1
                    End If
                    udtPara = InvParaConfig.LoadConfigParameter(ITmgrpv13)
                    ' Detail records are matched on the voucher, this line's srno and its item
                    ' code, so each line shows only its own records.
                    ProcessCnt = "select Para1,Para2,Para3,Para4,Para5,MainQty,LotNo  from ItemParameterDetails where vchcode=" & ReportFilters(0) & " and ItemSrno =" & ProcessRS.Fields("srno").Value & " and ItemCode =" & ProcessRS.Fields("Mastercode1").Value & " order by srno"
                    ProcessRM = AcName.RunSqlQueryReturn(ProcessCnt, 1)
                    ' The blue caption row is added only when at least one detail record exists;
                    ' blank parameter captions leave their cells empty.
                    If ProcessRM.RecordCount > 0 Then
                        WrkAreaDetails(0) = ""
                        WrkAreaDetails(1) = ""
                        WrkAreaDetails(2) = ""
                        WrkAreaDetails(3) = ""
                        WrkAreaDetails(4) = ""
                        WrkAreaDetails(5) = ""
                        WrkAreaDetails(6) = ""
                        WrkAreaDetails(7) = ""
                        WrkAreaDetails(8) = ""
                        WrkAreaDetails(9) = ""
                        WrkAreaDetails(10) = ""
                        WrkAreaDetails(11) = ""
                        WrkAreaDetails(12) = ""
                        WrkAreaDetails(13) = ""
                        WrkAreaDetails(14) = ""
                        WrkAreaDetails(15) = ""
                        WrkAreaDetails(16) = ""
                        WrkAreaDetails(17) = ""
                        WrkAreaDetails(18) = ""
                        WrkAreaDetails(19) = ""
                        ' The lot number of each detail record is shown under this "Tracking ID"
                        ' caption in column 0.
                        WrkAreaDetails(0) = "Tracking ID"
                        If Len(Trim(udtPara.ParaCaption1)) > 0 Then WrkAreaDetails(1) = udtPara.ParaCaption1
                        If Len(Trim(udtPara.ParaCaption2)) > 0 Then WrkAreaDetails(2) = udtPara.ParaCaption2
                        If Len(Trim(udtPara.ParaCaption3)) > 0 Then WrkAreaDetails(3) = udtPara.ParaCaption3
                        If Len(Trim(udtPara.ParaCaption4)) > 0 Then WrkAreaDetails(4) = udtPara.ParaCaption4
                        If Len(Trim(udtPara.ParaCaption5)) > 0 Then WrkAreaDetails(5) = udtPara.ParaCaption5
                        WrkAreaDetails(6) = "Qty."
                        LvItm = New System.Windows.Forms.ListViewItem(WrkAreaDetails)
                        LvItm.ForeColor = Drawing.Color.Blue
                        MastList.Items.Add(LvItm)
                        ' Only cells 0 to 6 are blanked per detail row, as cells 7 to 19 were
                        ' already cleared for the caption row and detail rows never write past
                        ' cell 6.
                        Do While Not (ProcessRM.EOF = True)
                            ' An abort here ends the detail rows of the current line; the outer
                            ' loop then stops at its own check on the next line.
                            If ReportState.reportAbort = True Then Exit Do
                            WrkAreaDetails(0) = ""
                            WrkAreaDetails(1) = ""
                            WrkAreaDetails(2) = ""
                            WrkAreaDetails(3) = ""
                            WrkAreaDetails(4) = ""
                            WrkAreaDetails(5) = ""
                            WrkAreaDetails(6) = ""
                            If IsDBNull(ProcessRM.Fields("LotNo").Value) = False Then WrkAreaDetails(0) = ProcessRM.Fields("LotNo").Value
                            ' Parameter codes are turned into names before display; null codes
                            ' leave their cells blank.
                            If IsDBNull(ProcessRM.Fields("Para1").Value) = False Then WrkAreaDetails(1) = ParaMaster.MasterParameterCode2Name(ProcessRM.Fields("Para1").Value)
                            If IsDBNull(ProcessRM.Fields("Para2").Value) = False Then WrkAreaDetails(2) = ParaMaster.MasterParameterCode2Name(ProcessRM.Fields("Para2").Value)
                            If IsDBNull(ProcessRM.Fields("Para3").Value) = False Then WrkAreaDetails(3) = ParaMaster.MasterParameterCode2Name(ProcessRM.Fields("Para3").Value)
                            If IsDBNull(ProcessRM.Fields("Para4").Value) = False Then WrkAreaDetails(4) = ParaMaster.MasterParameterCode2Name(ProcessRM.Fields("Para4").Value)
                            If IsDBNull(ProcessRM.Fields("Para5").Value) = False Then WrkAreaDetails(5) = ParaMaster.MasterParameterCode2Name(ProcessRM.Fields("Para5").Value)
                            WrkAreaDetails(6) = FromatCurrancyReport(ProcessRM.Fields("MainQty").Value, GrpInvDefault.QtyDecimal)
                            ' Detail rows are coloured to set them apart from the line row and
                            ' carry no Tag.
                            LvItm = New System.Windows.Forms.ListViewItem(WrkAreaDetails)
                            LvItm.ForeColor = Drawing.Color.Chocolate
                            MastList.Items.Add(LvItm)
                            ProcessRM.MoveNext()
                        Loop
                    End If
                End If
                ProcessRS.MoveNext()
            Loop
        End If

        ' The same flag state as the early exit is left once all lines are loaded.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
