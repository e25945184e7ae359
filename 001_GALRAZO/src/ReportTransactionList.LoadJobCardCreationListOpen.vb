' Fills a ListView with job card vouchers from tran1 for one fixed voucher type and series, dated
' between the from and to dates in ReportFilters. The columns and each row's cells are built under
' the same filter and inventory-setting conditions, so a cell's index always matches its column.
' Row quantities are added into the caller's Throw_Total_Footer array by column index. Each
' voucher can be followed by sub-rows: parameter-wise details from parameterconfig and
' itemparameterdetails, and process steps from tran2. Both exit paths set AppGlobals.reportAbort
' and tmpentercnt, hide the progress bar and pump messages, and a call made with ReportReload
' already True and RefreshReport checked loads nothing.
Imports ADODB
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' ReportFilters holds string entries read by index: 0 and 1 are the from and to dates, and 2
    ''' is the unit mode (All, Both, Main, Alternate or Sub). Entries 4 to 7 switch on the Party,
    ''' Bom, Process Bom and Narration columns, 8 parameter details, 9 process details and 10
    ''' cancelled rows, each when set to "Y". Throw_Total_Footer needs an entry for every quantity
    ''' column index, and it is only ever added to here, so totals carry over unless it is cleared
    ''' beforehand.
    ''' </summary>
    Sub LoadJobCardCreationListOpen(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The global lookup and settings objects are read into locals once. The inventory settings
        ' decide both which columns exist and which cells each row fills.
        Dim gobjMasterLookup As GALRAZO.MasterService = AppGlobals.MasterData
        Dim gobjMasterLoader As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim gobjSoftwareSettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim gobjInventorySettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim Itm As ListViewItem
        Dim MainLoop, SubLoop As Integer
        Dim RowValues() As String

        Dim LastVchCode As Long
        Dim rsSetting, rs1, rsTemp, rsPara As Recordset
        Dim StrSql As String
        Dim Query As String
        ' ReportReload is set True on the first pass below and is never cleared in this method. So
        ' with RefreshReport checked, any later call takes this branch and only runs the
        ' end-of-report steps, leaving the list as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Return
        Else
            ' Marks that a load has started, which arms the early return above for the next call.
            ReportReload = True
            ' GroupSeries is a String built from the number -1, so it holds "-1" unless the tag
            ' series group setting is on and master1 returns a row, in which case it takes that
            ' row's p1.
            Dim GroupSeries As String = -1
            If gobjSoftwareSettings.GeneralDetails.EnableTagSeriesGroup = True Then
                rsSetting = New ADODB.Recordset
                rsSetting.CursorLocation = CursorLocationEnum.adUseClient
                Dim strsql1 As String
                strsql1 = "select top 1 p1 from master1  where mastertype=51 and code =" & gobjSoftwareSettings.GeneralDetails.TagSeriesGroup & " "
                rsSetting = QueryExecutor.RunSqlQueryReturn(strsql1, 1)
                If rsSetting.RecordCount > 0 Then GroupSeries = rsSetting.Fields.Item("p1").Value
            End If

            ' Items and columns are both cleared before the columns are rebuilt, so each call
            ' starts from an empty grid.
            LableHading.Text = "Job Card No List Open"
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Job Card No.", 80, HorizontalAlignment.Left)
            ' The Party column needs both the filter and the TagParty setting. The row loop tests
            ' the same two conditions, nested, before filling that cell and advancing SubLoop.
            If ReportFilters(4) = "Y" And gobjInventorySettings.udtInvJobCardDet.TagParty = True Then MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Item To Be Produced", 250, HorizontalAlignment.Left)
            ' All always shows three quantity/unit pairs, Both shows Main plus whichever of Alt
            ' and Sub are enabled, and any other mode gets a single Qty./Unit pair. Example: Party
            ' off, Both, AltUnit on and SubUnit off give Date 0, Job Card No. 1, Item 2, Qty. 3,
            ' Main Unit 4, Qty. 5, Alt Unit 6.
            If ReportFilters(2) = "All" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters(2) = "Both" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                If gobjInventorySettings.AltUnit = True Then
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
                End If
                If gobjInventorySettings.SubUnit = True Then
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                End If
            Else
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Narration", 250, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" And gobjInventorySettings.udtInvJobCardDet.TagBom = True Then MastList.Columns.Add("Bom Name", 250, HorizontalAlignment.Left)
            If ReportFilters(6) = "Y" And gobjInventorySettings.udtInvJobCardDet.TagProcessBom = True Then MastList.Columns.Add("Process Bom Name", 250, HorizontalAlignment.Left)
            ' The heading shows the same from and to dates that bound the query, in the company's
            ' alternate date format or as dd-MM-yyyy. Both filter entries must convert with CDate.
            If AppGlobals.Comp_CompanyDateType = AlternateDateType Then
                Lbl_Header5.Text = "From : " & ToAlternateDate(ReportFilters(0)) & " To : " & ToAlternateDate(ReportFilters(1))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            ' RowValues is reused for every row added, and each row clears only the cells it may
            ' fill before writing. The ListViewItem constructor makes a subitem from every array
            ' element, but only those that have a column are shown.
            ReDim RowValues(200)
            MastList.GridLines = True
            rs1 = New Recordset

            ' Each correlated subselect turns a code column into its master1 name, so the loop
            ' needs no further lookups for the party, BOM, process BOM, item and three unit names.
            ' The row loop formats v10, v17 and v22 as the main, alternate and sub quantities.
            Query = "select seriescode,Dated,vchtype,vchcode,vchno,Narration1,cancelled "
            Query = Query & ",v1,(select name from master1 where code=tran1.v1) as PartyName"
            Query = Query & ",v2,(select name from master1 where code=tran1.v2) as BomName"
            Query = Query & ",v3,(select name from master1 where code=tran1.v3) as ProcessBomName"
            Query = Query & ",v5,(select name from master1 where code=tran1.v5) as ItemName"
            Query = Query & ",v8,(select name from master1 where code=tran1.v8) as MUnit"
            Query = Query & ",v11,(select name from master1 where code=tran1.v11) as AUnit"
            Query = Query & ",v12,(select name from master1 where code=tran1.v12) as SUnit"
            Query = Query & ",v10,v17,v22  from tran1 " & " where vchtype=" & 42 & " "

            ' Only one fixed series is read.
            Query = Query & " and seriescode = 1489"

            ' FormatDateForSql renders each filter date into the SQL text. The comparisons include
            ' both the from date and the to date.
            Query = Query & " and dated >= " & FormatDateForSql(CDate(ReportFilters(0)), 0, False) & " " & " and dated <= " & FormatDateForSql(CDate(ReportFilters(1)), 0, False) & " "
            ' Ordering by date, then voucher number, then code gives the list its chronological
            ' order.
            Query = Query & " order by dated,vchno,vchcode"

            rs1 = QueryExecutor.RunSqlQueryReturn(Query, 1)
            MainLoop = 1
            SubLoop = 0
            LastVchCode = 999999999999
            Dim MachineTypeStr As String
            While rs1.EOF = False
                ' The loop exits at the first row if AppGlobals.reportAbort is still True from the
                ' end of an earlier run, so the caller must clear it before calling. Leaving here
                ' skips the cleanup at the end, so the progress bar stays visible.
                If AppGlobals.reportAbort = True Then Exit Sub
                ' Progress is the share of rows reached so far. MainLoop starts at 1, so with 4
                ' rows the bar reads 25, 50, 75 and 100. An empty result never enters the loop.
                PrgressBar.Value = (MainLoop / rs1.RecordCount) * 100
                MainLoop = MainLoop + 1
                ' Cells 0 to 14 are cleared so values from the previous voucher or its detail rows
                ' do not carry into this one.
                RowValues(0) = ""
                RowValues(1) = ""
                RowValues(2) = ""
                RowValues(3) = ""
                RowValues(4) = ""
                RowValues(5) = ""
                RowValues(6) = ""
                RowValues(7) = ""
                RowValues(8) = ""
                RowValues(9) = ""
                RowValues(10) = ""
                RowValues(11) = ""
                RowValues(12) = ""
                RowValues(13) = ""
                RowValues(14) = ""
                SubLoop = 0

                ' Only rows with cancelled equal to 0 get full cells, totals and parameter
                ' details. Other rows go to the cancelled branch below.
                If rs1.Fields.Item("cancelled").Value = 0 Then
                    If IsDBNull(rs1.Fields.Item("Dated").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = AlternateDateType Then
                            RowValues(SubLoop) = ToAlternateDate(rs1.Fields.Item("dated").Value)
                        Else
                            RowValues(SubLoop) = Format(rs1.Fields.Item("dated").Value, "dd-MM-yyyy")
                        End If
                    End If
                    ' SubLoop advances after each cell whether or not the field was null. A null
                    ' therefore leaves a blank cell, and later cells stay under their own columns.
                    SubLoop = SubLoop + 1
                    If IsDBNull(rs1.Fields.Item("vchno").Value) = False Then RowValues(SubLoop) = Trim(rs1.Fields.Item("vchno").Value)
                    SubLoop = SubLoop + 1
                    If ReportFilters(4) = "Y" Then
                        If gobjInventorySettings.udtInvJobCardDet.TagParty = True Then
                            If IsDBNull(rs1.Fields.Item("PartyName").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("PartyName").Value
                            SubLoop = SubLoop + 1
                        End If
                    End If

                    ' The item cell comes after the optional Party cell, so its index is 2 or 3
                    ' depending on that column.
                    If IsDBNull(rs1.Fields.Item("ItemName").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("ItemName").Value
                    SubLoop = SubLoop + 1
                    If ReportFilters(2) = "All" Then
                        If IsDBNull(rs1.Fields.Item("v10").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v10").Value, gobjInventorySettings.QtyDecimal)
                        ' A blank footer entry is seeded with 0 so CDbl can read it, then the
                        ' field is added and rounded to 2 places. Example: a blank entry and a v10
                        ' of 2.5 give 2.5, and a next row with 1.25 gives 3.75. Totals are kept
                        ' per column index, matching the header layout.
                        If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                        If IsDBNull(rs1.Fields.Item("v10").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v10").Value), 2)
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("MUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("MUnit").Value
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("v17").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v17").Value, gobjInventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                        If IsDBNull(rs1.Fields.Item("v17").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v17").Value), 2)
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("AUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("AUnit").Value
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("v22").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v22").Value, gobjInventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                        If IsDBNull(rs1.Fields.Item("v22").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v22").Value), 2)
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("SUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("SUnit").Value
                        SubLoop = SubLoop + 1
                    ElseIf ReportFilters(2) = "Both" Then
                        If IsDBNull(rs1.Fields.Item("v10").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v10").Value, gobjInventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                        If IsDBNull(rs1.Fields.Item("v10").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v10").Value), 2)
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("MUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("MUnit").Value
                        SubLoop = SubLoop + 1
                        If gobjInventorySettings.AltUnit = True Then
                            If IsDBNull(rs1.Fields.Item("v17").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v17").Value, gobjInventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                            If IsDBNull(rs1.Fields.Item("v17").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v17").Value), 2)
                            SubLoop = SubLoop + 1
                            If IsDBNull(rs1.Fields.Item("AUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("AUnit").Value
                            SubLoop = SubLoop + 1
                        End If
                        If gobjInventorySettings.SubUnit = True Then
                            If IsDBNull(rs1.Fields.Item("v22").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v22").Value, gobjInventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                            If IsDBNull(rs1.Fields.Item("v22").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v22").Value), 2)
                            SubLoop = SubLoop + 1
                            If IsDBNull(rs1.Fields.Item("SUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("SUnit").Value
                            SubLoop = SubLoop + 1
                        End If
                    ElseIf ReportFilters(2) = "Main" Then
                        If IsDBNull(rs1.Fields.Item("v10").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v10").Value, gobjInventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                        If IsDBNull(rs1.Fields.Item("v10").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v10").Value), 2)
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("MUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("MUnit").Value
                        SubLoop = SubLoop + 1
                    ElseIf ReportFilters(2) = "Alternate" Then
                        If IsDBNull(rs1.Fields.Item("v17").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v17").Value, gobjInventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                        If IsDBNull(rs1.Fields.Item("v17").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v17").Value), 2)
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("AUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("AUnit").Value
                        SubLoop = SubLoop + 1
                    ElseIf ReportFilters(2) = "Sub" Then
                        If IsDBNull(rs1.Fields.Item("v22").Value) = False Then RowValues(SubLoop) = ValueInDecimal(rs1.Fields.Item("v22").Value, gobjInventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(SubLoop))) = 0 Then Throw_Total_Footer(SubLoop) = 0
                        If IsDBNull(rs1.Fields.Item("v22").Value) = False Then Throw_Total_Footer(SubLoop) = RoundData(CDbl(Throw_Total_Footer(SubLoop)) + CDbl(rs1.Fields.Item("v22").Value), 2)
                        SubLoop = SubLoop + 1
                        If IsDBNull(rs1.Fields.Item("SUnit").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("SUnit").Value
                        SubLoop = SubLoop + 1
                    End If
                    ' Narration, Bom and Process Bom follow in the same order and under the same
                    ' conditions as their columns.
                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(rs1.Fields.Item("Narration1").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("Narration1").Value
                        SubLoop = SubLoop + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        If gobjInventorySettings.udtInvJobCardDet.TagBom = True Then
                            If IsDBNull(rs1.Fields.Item("BomName").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("BomName").Value
                            SubLoop = SubLoop + 1
                        End If
                    End If
                    If ReportFilters(6) = "Y" Then
                        If gobjInventorySettings.udtInvJobCardDet.TagProcessBom = True Then
                            If IsDBNull(rs1.Fields.Item("ProcessBomName").Value) = False Then RowValues(SubLoop) = rs1.Fields.Item("ProcessBomName").Value
                            SubLoop = SubLoop + 1
                        End If
                    End If

                    Itm = New ListViewItem(RowValues)
                    ' The tag joins vchcode, vchtype and seriescode with semicolons and ends with
                    ' one more. Splitting on ';' gives those three values and an empty last part.
                    Itm.Tag = rs1.Fields.Item("vchcode").Value & ";" & rs1.Fields.Item("vchtype").Value & ";" & rs1.Fields.Item("seriescode").Value & ";"
                    MastList.Items.Add(Itm)
                    ' Parameter details add a green caption row, then a blue row of parameter
                    ' names, then one chocolate row for each itemparameterdetails record of this
                    ' voucher.
                    If ReportFilters(8) = "Y" Then

                        'Create Parameter list

                        If gobjMasterLoader.LoadItemGrpMaster(gobjMasterLookup.MasterCode2ParGrpCode(CLng(rs1.Fields.Item("v5").Value))).ParameterConfigType = 0 Then
                            MachineTypeStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            MachineTypeStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rs1.Fields.Item("v5").Value & ")"
                        End If

                        ' The config query was chosen from the item's group. ParameterConfigType 0
                        ' reads rows with itemgrpcode -1, and any other type reads the rows for
                        ' the parent group of the item in v5.
                        rsTemp = New Recordset
                        rsTemp = QueryExecutor.RunSqlQueryReturn(MachineTypeStr, 1)
                        Dim TotalParameter As Integer = 0
                        Dim Para1Str As String
                        Dim Para2Str As String
                        Dim Para3Str As String
                        Dim Para4Str As String
                        Dim Para5Str As String
                        ' If several config rows come back, each pass overwrites the names and the
                        ' count, so the last row wins. With no rows, TotalParameter stays 0.
                        While rsTemp.EOF = False
                            Para1Str = ""
                            Para2Str = ""
                            Para3Str = ""
                            Para4Str = ""
                            Para5Str = ""
                            ' numberofparameter decides the cell layout below. Each p1 to p5 name
                            ' becomes empty when its field is null.
                            TotalParameter = rsTemp.Fields.Item("numberofparameter").Value
                            If IsDBNull(rsTemp.Fields.Item("p1").Value) = False Then Para1Str = rsTemp.Fields.Item("p1").Value
                            If IsDBNull(rsTemp.Fields.Item("p2").Value) = False Then Para2Str = rsTemp.Fields.Item("p2").Value
                            If IsDBNull(rsTemp.Fields.Item("p3").Value) = False Then Para3Str = rsTemp.Fields.Item("p3").Value
                            If IsDBNull(rsTemp.Fields.Item("p4").Value) = False Then Para4Str = rsTemp.Fields.Item("p4").Value
                            If IsDBNull(rsTemp.Fields.Item("p5").Value) = False Then Para5Str = rsTemp.Fields.Item("p5").Value
                            rsTemp.MoveNext()
                        End While

                        ' Cells 0 to 16 are cleared, and the caption goes in column 5.
                        RowValues(0) = ""
                        RowValues(1) = ""
                        RowValues(2) = ""
                        RowValues(3) = ""
                        RowValues(4) = ""
                        RowValues(5) = ""
                        RowValues(6) = ""
                        RowValues(7) = ""
                        RowValues(8) = ""
                        RowValues(9) = ""
                        RowValues(10) = ""
                        RowValues(11) = ""
                        RowValues(12) = ""
                        RowValues(13) = ""
                        RowValues(14) = ""
                        RowValues(15) = ""
                        RowValues(16) = ""
                        RowValues(5) = "**** Parameter wise details ****"
                        Itm = New ListViewItem(RowValues)
                        Itm.ForeColor = Color.Green
                        MastList.Items.Add(Itm)
                        RowValues(0) = ""
                        RowValues(1) = ""
                        RowValues(2) = ""
                        RowValues(3) = ""
                        RowValues(4) = ""
                        RowValues(5) = ""
                        RowValues(6) = ""
                        RowValues(7) = ""
                        RowValues(8) = ""
                        RowValues(9) = ""
                        RowValues(10) = ""
                        RowValues(11) = ""
                        RowValues(12) = ""
                        RowValues(13) = ""
                        RowValues(14) = ""
                        RowValues(15) = ""
                        RowValues(16) = ""
                        ' Names start at column 3 and are followed by Qty and Unit. With five
                        ' parameters they start at column 2, so Qty and Unit land in 7 and 8, as
                        ' they do with four. Example: two parameters put names in 3 and 4, Qty in
                        ' 5 and Unit in 6. A count outside 1 to 5 leaves this row blank.
                        If TotalParameter = 1 Then
                            RowValues(3) = Para1Str
                            RowValues(4) = "Qty"
                            RowValues(5) = "Unit"
                        ElseIf TotalParameter = 2 Then
                            RowValues(3) = Para1Str
                            RowValues(4) = Para2Str
                            RowValues(5) = "Qty"
                            RowValues(6) = "Unit"
                        ElseIf TotalParameter = 3 Then
                            RowValues(3) = Para1Str
                            RowValues(4) = Para2Str
                            RowValues(5) = Para3Str
                            RowValues(6) = "Qty"
                            RowValues(7) = "Unit"
                        ElseIf TotalParameter = 4 Then
                            RowValues(3) = Para1Str
                            RowValues(4) = Para2Str
                            RowValues(5) = Para3Str
                            RowValues(6) = Para4Str
                            RowValues(7) = "Qty"
                            RowValues(8) = "Unit"
                        ElseIf TotalParameter = 5 Then
                            RowValues(2) = Para1Str
                            RowValues(3) = Para2Str
                            RowValues(4) = Para3Str
                            RowValues(5) = Para4Str
                            RowValues(6) = Para5Str
                            RowValues(7) = "Qty"
                            RowValues(8) = "Unit"
                        End If
                        Itm = New ListViewItem(RowValues)
                        Itm.ForeColor = Color.Blue
                        MastList.Items.Add(Itm)
                        ' munit is the name of the master whose code is the item's v1, found
                        ' through the item master. Detail rows are matched on this voucher's code
                        ' and the fixed voucher type.
                        StrSql = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rs1.Fields.Item("v5").Value & ")) as munit from itemparameterdetails where vchcode=" & rs1.Fields.Item("Vchcode").Value & " and vchtype=" & 42 & " "
                        rsPara = New Recordset
                        rsPara = QueryExecutor.RunSqlQueryReturn(StrSql, 1)
                        If rsPara.RecordCount > 0 Then
                            ' Each detail row writes exactly the cells its header row used, so
                            ' RowValues needs no clearing between records. Every other cell keeps
                            ' the blank the header row left.
                            While rsPara.EOF = False
                                If TotalParameter = 1 Then
                                    RowValues(3) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para1").Value)
                                    RowValues(4) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value, gobjInventorySettings.QtyDecimal)
                                    ' Negative quantities are shown as their absolute value: a
                                    ' mainqty of -3 is formatted as 3 with the configured quantity
                                    ' decimals.
                                    If rsPara.Fields.Item("mainqty").Value < 0 Then
                                        RowValues(4) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value * (-1), gobjInventorySettings.QtyDecimal)
                                    End If
                                    RowValues(5) = rsPara.Fields.Item("munit").Value
                                ElseIf TotalParameter = 2 Then
                                    RowValues(3) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para1").Value)
                                    RowValues(4) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para2").Value)
                                    RowValues(5) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value, gobjInventorySettings.QtyDecimal)
                                    If rsPara.Fields.Item("mainqty").Value < 0 Then
                                        RowValues(5) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value * (-1), gobjInventorySettings.QtyDecimal)
                                    End If
                                    RowValues(6) = rsPara.Fields.Item("munit").Value
                                ElseIf TotalParameter = 3 Then
                                    RowValues(3) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para1").Value)
                                    RowValues(4) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para2").Value)
                                    RowValues(5) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para3").Value)
                                    RowValues(6) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value, gobjInventorySettings.QtyDecimal)
                                    If rsPara.Fields.Item("mainqty").Value < 0 Then
                                        RowValues(6) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value * (-1), gobjInventorySettings.QtyDecimal)
                                    End If
                                    RowValues(7) = rsPara.Fields.Item("munit").Value
                                ElseIf TotalParameter = 4 Then
                                    RowValues(3) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para1").Value)
                                    RowValues(4) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para2").Value)
                                    RowValues(5) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para3").Value)
                                    RowValues(6) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para4").Value)
                                    RowValues(7) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value, gobjInventorySettings.QtyDecimal)
                                    If rsPara.Fields.Item("mainqty").Value < 0 Then
                                        RowValues(7) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value * (-1), gobjInventorySettings.QtyDecimal)
                                    End If
                                    RowValues(8) = rsPara.Fields.Item("munit").Value
                                ElseIf TotalParameter = 5 Then
                                    RowValues(2) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para1").Value)
                                    RowValues(3) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para2").Value)
                                    RowValues(4) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para3").Value)
                                    RowValues(5) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para4").Value)
                                    RowValues(6) = gobjMasterLookup.MasterParameterCode2Name(rsPara.Fields.Item("para5").Value)
                                    RowValues(7) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value, gobjInventorySettings.QtyDecimal)
                                    If rsPara.Fields.Item("mainqty").Value < 0 Then
                                        RowValues(7) = ValueInDecimal(rsPara.Fields.Item("mainqty").Value * (-1), gobjInventorySettings.QtyDecimal)
                                    End If
                                    RowValues(8) = rsPara.Fields.Item("munit").Value
                                End If
                                Itm = New ListViewItem(RowValues)
                                Itm.ForeColor = Color.Chocolate
                                MastList.Items.Add(Itm)
                                rsPara.MoveNext()
                            End While
                        End If
                    End If
                Else
                    ' Cancelled vouchers appear only when filter 10 is "Y". They show as a single
                    ' chocolate row with the date, the number and the word Cancelled in column 2,
                    ' with no tag, quantities or totals.
                    If ReportFilters(10) = "Y" Then
                        If AppGlobals.Comp_CompanyDateType = AlternateDateType Then
                            RowValues(0) = ToAlternateDate(rs1.Fields.Item("dated").Value)
                        Else
                            RowValues(0) = Format(rs1.Fields.Item("dated").Value, "dd-MM-yyyy")
                        End If
                        RowValues(1) = Trim(rs1.Fields.Item("vchno").Value)
                        RowValues(2) = "Cancelled"
                        RowValues(3) = ""
                        RowValues(4) = ""
                        RowValues(5) = ""
                        RowValues(6) = ""
                        RowValues(7) = ""
                        RowValues(8) = ""
                        RowValues(9) = ""
                        RowValues(10) = ""
                        RowValues(11) = ""
                        RowValues(12) = ""
                        RowValues(13) = ""
                        RowValues(14) = ""
                        RowValues(15) = ""
                        RowValues(16) = ""
                        Itm = New ListViewItem(RowValues)
                        Itm.ForeColor = Color.Chocolate
                        MastList.Items.Add(Itm)
                    End If
                End If


                ' Process details are added after every voucher read, cancelled or not: a green
                ' caption in column 5, then one blue row per tran2 line. These rows carry the
                ' voucher's tag, so selecting one resolves to the same voucher.
                If ReportFilters(9) = "Y" Then
                    RowValues(0) = ""
                    RowValues(1) = ""
                    RowValues(2) = ""
                    RowValues(3) = ""
                    RowValues(4) = ""
                    RowValues(5) = "**** Process Details ****"
                    RowValues(6) = ""
                    RowValues(7) = ""
                    RowValues(8) = ""
                    RowValues(9) = ""
                    RowValues(10) = ""
                    RowValues(11) = ""
                    RowValues(12) = ""
                    RowValues(13) = ""
                    RowValues(14) = ""
                    Itm = New ListViewItem(RowValues)
                    Itm.ForeColor = Color.Green
                    Itm.Tag = rs1.Fields.Item("vchcode").Value & ";" & rs1.Fields.Item("vchtype").Value & ";" & rs1.Fields.Item("seriescode").Value & ";"
                    MastList.Items.Add(Itm)

                    Dim rs2 As Recordset
                    rs2 = New Recordset
                    Dim ProcessQuery As String
                    ' The process name comes from master1 through mastercode1 in a subselect, and
                    ' rows follow srno order.
                    ProcessQuery = "select vchcode,mastercode1,(select name from master1 where code=tran2.mastercode1) as process from tran2 where vchcode=" & rs1.Fields.Item("vchcode").Value & " order by srno"
                    rs2 = QueryExecutor.RunSqlQueryReturn(ProcessQuery, 1)
                    While rs2.EOF = False
                        RowValues(0) = ""
                        RowValues(1) = ""
                        RowValues(2) = ""
                        RowValues(3) = ""
                        RowValues(4) = ""
                        RowValues(5) = rs2.Fields.Item("process").Value
                        RowValues(6) = ""
                        RowValues(7) = ""
                        RowValues(8) = ""
                        RowValues(9) = ""
                        RowValues(10) = ""
                        RowValues(11) = ""
                        RowValues(12) = ""
                        RowValues(13) = ""
                        RowValues(14) = ""
                        SubLoop = 0
                        Itm = New ListViewItem(RowValues)
                        Itm.ForeColor = Color.Blue
                        Itm.Tag = rs1.Fields.Item("vchcode").Value & ";" & rs1.Fields.Item("vchtype").Value & ";" & rs1.Fields.Item("seriescode").Value & ";"
                        MastList.Items.Add(Itm)
                        rs2.MoveNext()
                    End While
                End If
                rs1.MoveNext()
            End While
            ' Normal completion runs the same steps as the early return at the top. Both paths
            ' leave reportAbort and tmpentercnt True and the progress bar hidden, and DoEvents
            ' lets the UI repaint before returning.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
    End Sub

End Class
