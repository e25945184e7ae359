' Builds a job card list report in a ListView: one row per transaction of voucher type 42 within a
' date range, optionally followed by process rows and item parameter rows, and sets header labels,
' a progress bar and running quantity totals in the caller's footer array. ReportFilters drives
' the layout. Index 0 is the series name, 1 and 2 are the dates, 3 is the unit mode, and 4 to 12
' are "Y"/"N" switches for columns, sections and approval handling. Columns are built first; each
' data row is then filled by moving the position counter AddRow through Col_List under the same
' conditions, in the same order, so both halves must change together. Quantity totals go into
' Throw_Total_Footer at the same index as their column, and AppGlobals.reportAbort both stops the
' loop and marks the run as finished.
Partial Public Class ReportTransactionList

    Sub LoadJobCardCreationList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The shared AppGlobals objects are held in locals and used for the series configuration,
        ' master code and name lookups, item group settings and the user's tag series group
        ' setting.
        Dim ObjVoucherSeries As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim ObjMasterFunctions As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ObjItemGroupMaster As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim Comp_Master_Details As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' Loaded only when a single series is chosen, and read for column captions only in that
        ' same case, so it is never read while unset.
        Dim VchSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim SeriesGroupCodes As String
        ' Display_OPABC_1 to Display_OPABC_20 start False and record which of the series'
        ' optional-field captions get a column; flag n maps to caption index n - 1.
        Dim Display_OPABC_1 As Boolean
        Dim Display_OPABC_2 As Boolean
        Dim Display_OPABC_3 As Boolean
        Dim Display_OPABC_4 As Boolean
        Dim Display_OPABC_5 As Boolean
        Dim Display_OPABC_6 As Boolean
        Dim Display_OPABC_7 As Boolean
        Dim Display_OPABC_8 As Boolean
        Dim Display_OPABC_9 As Boolean
        Dim Display_OPABC_10 As Boolean
        Dim Display_OPABC_11 As Boolean
        Dim Display_OPABC_12 As Boolean
        Dim Display_OPABC_13 As Boolean
        Dim Display_OPABC_14 As Boolean
        Dim Display_OPABC_15 As Boolean
        Dim Display_OPABC_16 As Boolean
        Dim Display_OPABC_17 As Boolean
        Dim Display_OPABC_18 As Boolean
        Dim Display_OPABC_19 As Boolean
        Dim Display_OPABC_20 As Boolean
        ' Holds the cell texts of the row being built, indexed by column position; it is reused
        ' for every row, so each row type clears the slots it depends on before filling them.
        Dim Col_List() As String
        Dim LVItm As ListViewItem
        Dim SQLQuery As String
        Dim rsHeader As ADODB.Recordset
        Dim VchCode As Long
        Dim rs1, rs4 As ADODB.Recordset
        Dim Chk_Process_Option As String
        Dim SqlItm As String
        Dim rsItm As ADODB.Recordset
        ' Counts records read so far and starts at 1, so the progress bar reaches 100 on the last
        ' record.
        Dim CNT As Integer
        Dim ParaNO As Integer
        Dim JOC_Para1Desc As String
        Dim JoC_Para2Desc As String
        Dim JoC_Para3Desc As String
        Dim JoC_Para4Desc As String
        Dim JoC_Para5Desc As String
        ' Next column position to fill for the current card; it is restarted at 0 for each card
        ' and advanced once per column, even when the value is null.
        Dim AddRow As Integer
        Dim SqlODI As String
        Dim KODI As ADODB.Recordset
        Dim tmp_rs As ADODB.Recordset
        Dim Sql As String

        ' Early return: ReportReload is set True further down once a report has been built, so a
        ' later call with the refresh box ticked only resets the flags and hides the progress bar,
        ' leaving MastList untouched. The first call with ReportReload False always builds the
        ' report. DoEvents lets the hidden bar repaint before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Default code list, kept when tag series groups are off or the lookup finds no row. The
        ' value is spliced into an SQL IN list further down, so p1 must hold codes in a form that
        ' is valid inside IN ( ).
        SeriesGroupCodes = "-1"
        If Comp_Master_Details.GeneralDetails.EnableTagSeriesGroup = True Then
            tmp_rs = New ADODB.Recordset
            tmp_rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Reads p1 from the master1 row whose code is the user's tag series group; top 1
            ' limits the result to at most one row.
            Sql = "select top 1 p1 from master1  where mastertype=51 and code =" & Comp_Master_Details.GeneralDetails.TagSeriesGroup & " "
            tmp_rs = QueryExecutor.RunSqlQueryReturn(Sql, 1)
            ' RecordCount guards against an empty result, in which case the "-1" default stays.
            If tmp_rs.RecordCount > 0 Then
                SeriesGroupCodes = tmp_rs.Fields("p1").Value
            End If
        End If

        ' Single-series case: the name is turned into its code for voucher type 42, the same
        ' conversion the main query uses, and that series' configuration is loaded. OptFld then
        ' sets how many leading optional-field flags are on. For example, OptFld 3 turns on flags
        ' 1 to 3, which later add columns headed by captions 0, 1 and 2. Any value outside 1 to 20
        ' leaves every flag False, so no optional column is added for the series.
        If ReportFilters(0) <> "--All Series--" Then
            VchSeriesConfig = ObjVoucherSeries.LoadVoucherSeriesConfig(ObjMasterFunctions.MasterSeriesName2Code(ReportFilters(0), 42), "OptionalWindow", 0)
            If VchSeriesConfig.OptFld = 1 Then
                Display_OPABC_1 = True
            ElseIf VchSeriesConfig.OptFld = 2 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
            ElseIf VchSeriesConfig.OptFld = 3 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
            ElseIf VchSeriesConfig.OptFld = 4 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
            ElseIf VchSeriesConfig.OptFld = 5 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
            ElseIf VchSeriesConfig.OptFld = 6 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
            ElseIf VchSeriesConfig.OptFld = 7 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
            ElseIf VchSeriesConfig.OptFld = 8 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
            ElseIf VchSeriesConfig.OptFld = 9 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
            ElseIf VchSeriesConfig.OptFld = 10 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
            ElseIf VchSeriesConfig.OptFld = 11 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
            ElseIf VchSeriesConfig.OptFld = 12 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
            ElseIf VchSeriesConfig.OptFld = 13 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
                Display_OPABC_13 = True
            ElseIf VchSeriesConfig.OptFld = 14 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
                Display_OPABC_13 = True
                Display_OPABC_14 = True
            ElseIf VchSeriesConfig.OptFld = 15 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
                Display_OPABC_13 = True
                Display_OPABC_14 = True
                Display_OPABC_15 = True
            ElseIf VchSeriesConfig.OptFld = 16 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
                Display_OPABC_13 = True
                Display_OPABC_14 = True
                Display_OPABC_15 = True
                Display_OPABC_16 = True
            ElseIf VchSeriesConfig.OptFld = 17 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
                Display_OPABC_13 = True
                Display_OPABC_14 = True
                Display_OPABC_15 = True
                Display_OPABC_16 = True
                Display_OPABC_17 = True
            ElseIf VchSeriesConfig.OptFld = 18 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
                Display_OPABC_13 = True
                Display_OPABC_14 = True
                Display_OPABC_15 = True
                Display_OPABC_16 = True
                Display_OPABC_17 = True
                Display_OPABC_18 = True
            ElseIf VchSeriesConfig.OptFld = 19 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
                Display_OPABC_13 = True
                Display_OPABC_14 = True
                Display_OPABC_15 = True
                Display_OPABC_16 = True
                Display_OPABC_17 = True
                Display_OPABC_18 = True
                Display_OPABC_19 = True
            ElseIf VchSeriesConfig.OptFld = 20 Then
                Display_OPABC_1 = True
                Display_OPABC_2 = True
                Display_OPABC_3 = True
                Display_OPABC_4 = True
                Display_OPABC_5 = True
                Display_OPABC_6 = True
                Display_OPABC_7 = True
                Display_OPABC_8 = True
                Display_OPABC_9 = True
                Display_OPABC_10 = True
                Display_OPABC_11 = True
                Display_OPABC_12 = True
                Display_OPABC_13 = True
                Display_OPABC_14 = True
                Display_OPABC_15 = True
                Display_OPABC_16 = True
                Display_OPABC_17 = True
                Display_OPABC_18 = True
                Display_OPABC_19 = True
                Display_OPABC_20 = True
            End If
        End If

        ' Marks the report as loaded, so the next call with the refresh box ticked takes the early
        ' return above.
        ReportReload = True
        LableHading.Text = "Job Card No List"
        ' Items and columns are both cleared before rebuilding, so no row or column from an
        ' earlier report mixes with the new layout.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ' The order of the Columns.Add calls fixes the positions that rows fill later: Date at 0
        ' and Job Card No. at 1, then Party, Bom and Process Bom. Each of those three needs both
        ' its filter set to "Y" and the matching InventorySettings tag flag, exactly as the row
        ' code checks.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Job Card No.", 80, HorizontalAlignment.Left)
        If ReportFilters(4) = "Y" And InventorySettings.udtInvJobCardDet.TagParty = True Then
            MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
        End If
        If ReportFilters(5) = "Y" And InventorySettings.udtInvJobCardDet.TagBom = True Then
            MastList.Columns.Add("Bom Name", 250, HorizontalAlignment.Left)
        End If
        If ReportFilters(6) = "Y" And InventorySettings.udtInvJobCardDet.TagProcessBom = True Then
            MastList.Columns.Add("Process Bom Name", 250, HorizontalAlignment.Left)
        End If
        ' Example: with filters 4 to 6 off, Item To Be Produced sits at position 2 and the first
        ' Qty. at 3. With all three on and tagged, the item moves to 5 and the first Qty. to 6,
        ' and the footer total indexes move with them.
        MastList.Columns.Add("Item To Be Produced", 250, HorizontalAlignment.Left)

        ' Unit mode: "All" always adds three Qty./unit pairs, and "Both" adds the main pair plus
        ' the alternate and sub pairs only when those units are enabled. Any other value adds one
        ' generic Qty./Unit pair. Rows fill that single pair only for "Main", "Alternate" and
        ' "Sub", so another value leaves the pair blank.
        If ReportFilters(3) = "All" Then
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(3) = "Both" Then
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
            If InventorySettings.AltUnit = True Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
            End If
            If InventorySettings.SubUnit = True Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            End If
        Else
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        End If
        ' The Narration column comes after all unit columns, and the row code fills it at the same
        ' point under the same filter.
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Narration", 250, HorizontalAlignment.Left)
        End If

        ' Optional-field columns, shown only when filter 11 is "Y". For a single series there is
        ' one column per flag that is set, headed by that series' captions in order. For all
        ' series there are twenty fixed headings Op1 to Op20, because VchSeriesConfig is not
        ' loaded in that case.
        If ReportFilters(11) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If Display_OPABC_1 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_2 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_3 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_4 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_5 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_6 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_7 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_8 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_9 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_10 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_11 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_12 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_13 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_14 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_15 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_16 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_17 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_18 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_19 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If Display_OPABC_20 = True Then
                    MastList.Columns.Add(VchSeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
            End If
        End If

        ' Header labels show the chosen series and the date range. The dates are parsed from the
        ' filter strings with CDate and shown with DisplayDate when the company date type is
        ' DateType_AD, otherwise as dd-MM-yyyy, the same rule used for row dates.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        If AppGlobals.Comp_CompanyDateType = DateType_AD Then
            Lbl_Header5.Text = "From : " & DisplayDate(CDate(ReportFilters(1))) & " To : " & DisplayDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If


        ' Gives 201 slots (0 to 200), well beyond the number of columns, so AddRow can pass every
        ' column without running out. A ListView shows only as many subitems as it has columns, so
        ' any extra slots stay hidden.
        ReDim Col_List(200)

        ' Runs only after the full column set exists, and passes the report key
        ' "JobCardCreationList" together with the finished list.
        Call AdjustColumnOrder("JobCardCreationList", MastList)
        MastList.GridLines = True

        ' Header query: one row per transaction. Each master code (v1, v2, v3, v5, v8, v11, v12)
        ' is resolved to its name by a correlated subquery on master1. v10, v17 and v22 are the
        ' quantities shown below with the main, alternate and sub decimal settings, and v40 is
        ' returned as approval.
        rsHeader = New ADODB.Recordset
        SQLQuery = "select seriescode,Dated,vchtype,vchcode,vchno,Narration1,cancelled , v40  as approval"
        SQLQuery = SQLQuery + ",v1,(select name from master1 where code=tran1.v1) as PartyName"
        SQLQuery = SQLQuery + ",v2,(select name from master1 where code=tran1.v2) as BomName"
        SQLQuery = SQLQuery + ",v3,(select name from master1 where code=tran1.v3) as ProcessBomName"
        SQLQuery = SQLQuery + ",v5,(select name from master1 where code=tran1.v5) as ItemName"
        SQLQuery = SQLQuery + ",v8,(select name from master1 where code=tran1.v8) as MUnit"
        SQLQuery = SQLQuery + ",v11,(select name from master1 where code=tran1.v11) as AUnit"
        SQLQuery = SQLQuery + ",v12,(select name from master1 where code=tran1.v12) as SUnit"
        SQLQuery = SQLQuery + ",v10,v17,v22  from tran1 " & _
                 " where vchtype=" & 42 & " "
        ' With filter 12 set to "N", only rows with a nonzero v40 or an approvalstatus of 0 are
        ' kept. With "Y", every row is kept, and those whose v40 is 0 are coloured maroon further
        ' down.
        If ReportFilters(12) = "N" Then
            SQLQuery = SQLQuery + " and (v40 <> 0 or approvalstatus=0) "
        End If
        ' All series: the query is limited to the tag series group list only when that setting is
        ' on; otherwise there is no series condition at all. A single series is matched by its
        ' code.
        If ReportFilters(0) = "--All Series--" Then
            If Comp_Master_Details.GeneralDetails.EnableTagSeriesGroup = True Then
                SQLQuery = SQLQuery + " and seriescode in (" & SeriesGroupCodes & ") "
            End If
        Else
            SQLQuery = SQLQuery + " and seriescode = " & ObjMasterFunctions.MasterSeriesName2Code(ReportFilters(0), 42) & "  "
        End If
        ' Series code 1489 is excluded in every case, whichever series branch above ran.
        SQLQuery = SQLQuery + " and seriescode <> 1489"
        ' Both bounds are inclusive, so a card dated on either boundary day is listed. Both dates
        ' go through FormatDate before being placed in the SQL text.
        SQLQuery = SQLQuery + " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) +
            "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
        ' Sorting by date, then number, then code gives a fixed row order when several cards share
        ' a date or a number.
        SQLQuery = SQLQuery + " order by dated,vchno,vchcode"

        rsHeader = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)

        ' CNT and AddRow are set before the loop. If the query returns no rows, the loop never
        ' runs, and the list ends with only its column headers.
        CNT = 1
        AddRow = 0
        VchCode = 999999999999

        While Not rsHeader.EOF
            ' Checked once per record. When set, the method returns at once: rows already added
            ' stay, the progress bar stays visible, and the flags are not touched. The method sets
            ' reportAbort True itself on both exits and never clears it, so a caller must reset it
            ' before each run; otherwise the loop stops before the first row.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If

            ' Example: with 8 records, the third gives CInt(3 / 8 * 100) = CInt(37.5) = 38 under
            ' banker's rounding, and the eighth gives 100. The division happens only inside the
            ' loop, so an empty result never divides by zero.
            PrgressBar.Value = CInt(CNT / rsHeader.RecordCount * 100)
            CNT = CNT + 1

            ' Every slot is blanked per card, and AddRow restarts at 0 so each card's cells start at
            ' the Date column.
            Col_List(0) = ""
            Col_List(1) = ""
            Col_List(2) = ""
            Col_List(3) = ""
            Col_List(4) = ""
            Col_List(5) = ""
            Col_List(6) = ""
            Col_List(7) = ""
            Col_List(8) = ""
            Col_List(9) = ""
            Col_List(10) = ""
            Col_List(11) = ""
            Col_List(12) = ""
            Col_List(13) = ""
            Col_List(14) = ""
            For ClearIndex As Integer = 15 To UBound(Col_List)
                Col_List(ClearIndex) = ""
            Next
            AddRow = 0

            ' Only cards whose cancelled value is 0 get a full row, quantity totals and the
            ' optional detail sections; cancelled cards go to the Else branch.
            If rsHeader.Fields("cancelled").Value = 0 Then
                ' A null date leaves cell 0 blank, but AddRow still advances. Every later field
                ' follows the same pattern, so each cell stays under its own column whatever is
                ' null.
                If Not IsDBNull(rsHeader.Fields("Dated").Value) Then
                    If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                        Col_List(AddRow) = DisplayDate(rsHeader.Fields("dated").Value)
                    Else
                        Col_List(AddRow) = Format(rsHeader.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                End If
                AddRow = AddRow + 1
                If Not IsDBNull(rsHeader.Fields("vchno").Value) Then
                    Col_List(AddRow) = Trim(rsHeader.Fields("vchno").Value)
                End If
                AddRow = AddRow + 1
                ' Party, Bom and Process Bom advance AddRow only under the same two conditions
                ' that added their columns. Advancing without the column, or the reverse, would
                ' shift every later cell, and every footer total index, by one place.
                If ReportFilters(4) = "Y" Then
                    If InventorySettings.udtInvJobCardDet.TagParty = True Then
                        If Not IsDBNull(rsHeader.Fields("PartyName").Value) Then
                            Col_List(AddRow) = rsHeader.Fields("PartyName").Value
                        End If
                        AddRow = AddRow + 1
                    End If
                End If
                If ReportFilters(5) = "Y" Then
                    If InventorySettings.udtInvJobCardDet.TagBom = True Then
                        If Not IsDBNull(rsHeader.Fields("BomName").Value) Then
                            Col_List(AddRow) = rsHeader.Fields("BomName").Value
                        End If
                        AddRow = AddRow + 1
                    End If
                End If
                If ReportFilters(6) = "Y" Then
                    If InventorySettings.udtInvJobCardDet.TagProcessBom = True Then
                        If Not IsDBNull(rsHeader.Fields("ProcessBomName").Value) Then
                            Col_List(AddRow) = rsHeader.Fields("ProcessBomName").Value
                        End If
                        AddRow = AddRow + 1
                    End If
                End If
                If Not IsDBNull(rsHeader.Fields("ItemName").Value) Then
                    Col_List(AddRow) = rsHeader.Fields("ItemName").Value
                End If
                AddRow = AddRow + 1
                ' Each quantity cell is formatted with its own decimal setting and added into
                ' Throw_Total_Footer at that same position; the unit name goes in the next slot.
                If ReportFilters(3) = "All" Then
                    If Not IsDBNull(rsHeader.Fields("v10").Value) Then
                        Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v10").Value, InventorySettings.QtyDecimal)
                    End If
                    ' Footer slots come in blank from the caller and are set to 0 so CDbl can read
                    ' them. Example: slot "" becomes 0, a card with v10 12.5 makes it 12.5, and a
                    ' next card with 7.25 makes it 19.75. The array is passed ByRef and only blank
                    ' slots are reset, so totals build up across calls unless the caller clears
                    ' them.
                    If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                        Throw_Total_Footer(AddRow) = 0
                    End If
                    Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(rsHeader.Fields("v10").Value), 2)
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("MUnit").Value) Then
                        Col_List(AddRow) = rsHeader.Fields("MUnit").Value
                    End If
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("v17").Value) Then
                        Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v17").Value, InventorySettings.AltQtyDecimal)
                    End If
                    If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                        Throw_Total_Footer(AddRow) = 0
                    End If
                    ' A null v17 counts as 0 in the total, while its cell above stays blank.
                    Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(If(IsDBNull(rsHeader.Fields("v17").Value), 0, rsHeader.Fields("v17").Value)), 2)
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("AUnit").Value) Then
                        Col_List(AddRow) = rsHeader.Fields("AUnit").Value
                    End If
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("v22").Value) Then
                        Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v22").Value, InventorySettings.SubUnitDecimal)
                    End If
                    If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                        Throw_Total_Footer(AddRow) = 0
                    End If
                    ' A null v22 is likewise counted as 0 in the total and left blank in its cell.
                    Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(If(IsDBNull(rsHeader.Fields("v22").Value), 0, rsHeader.Fields("v22").Value)), 2)
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("SUnit").Value) Then
                        Col_List(AddRow) = rsHeader.Fields("SUnit").Value
                    End If
                    AddRow = AddRow + 1
                ElseIf ReportFilters(3) = "Both" Then
                    If Not IsDBNull(rsHeader.Fields("v10").Value) Then
                        Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v10").Value, InventorySettings.QtyDecimal)
                    End If
                    If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                        Throw_Total_Footer(AddRow) = 0
                    End If
                    Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(rsHeader.Fields("v10").Value), 2)
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("MUnit").Value) Then
                        Col_List(AddRow) = rsHeader.Fields("MUnit").Value
                    End If
                    AddRow = AddRow + 1
                    ' These checks must match the InventorySettings.AltUnit and InventorySettings.SubUnit checks
                    ' used when the "Both" headers were built.
                    If InventorySettings.AltUnit = True Then
                        If Not IsDBNull(rsHeader.Fields("v17").Value) Then
                            Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v17").Value, InventorySettings.AltQtyDecimal)
                        End If
                        If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                            Throw_Total_Footer(AddRow) = 0
                        End If
                        Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(rsHeader.Fields("v17").Value), 2)
                        AddRow = AddRow + 1
                        If Not IsDBNull(rsHeader.Fields("AUnit").Value) Then
                            Col_List(AddRow) = rsHeader.Fields("AUnit").Value
                        End If
                        AddRow = AddRow + 1
                    End If
                    If InventorySettings.SubUnit = True Then
                        If Not IsDBNull(rsHeader.Fields("v22").Value) Then
                            Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v22").Value, InventorySettings.SubUnitDecimal)
                        End If
                        If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                            Throw_Total_Footer(AddRow) = 0
                        End If
                        Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(rsHeader.Fields("v22").Value), 2)
                        AddRow = AddRow + 1
                        If Not IsDBNull(rsHeader.Fields("SUnit").Value) Then
                            Col_List(AddRow) = rsHeader.Fields("SUnit").Value
                        End If
                        AddRow = AddRow + 1
                    End If
                ElseIf ReportFilters(3) = "Main" Then
                    If Not IsDBNull(rsHeader.Fields("v10").Value) Then
                        Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v10").Value, InventorySettings.QtyDecimal)
                    End If
                    If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                        Throw_Total_Footer(AddRow) = 0
                    End If
                    Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(rsHeader.Fields("v10").Value), 2)
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("MUnit").Value) Then
                        Col_List(AddRow) = rsHeader.Fields("MUnit").Value
                    End If
                    AddRow = AddRow + 1
                ElseIf ReportFilters(3) = "Alternate" Then
                    If Not IsDBNull(rsHeader.Fields("v17").Value) Then
                        Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v17").Value, InventorySettings.AltQtyDecimal)
                    End If
                    If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                        Throw_Total_Footer(AddRow) = 0
                    End If
                    Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(rsHeader.Fields("v17").Value), 2)
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("AUnit").Value) Then
                        Col_List(AddRow) = rsHeader.Fields("AUnit").Value
                    End If
                    AddRow = AddRow + 1
                ElseIf ReportFilters(3) = "Sub" Then
                    If Not IsDBNull(rsHeader.Fields("v22").Value) Then
                        Col_List(AddRow) = Format_Decimal(rsHeader.Fields("v22").Value, InventorySettings.SubUnitDecimal)
                    End If
                    If Len(Trim(Throw_Total_Footer(AddRow))) = 0 Then
                        Throw_Total_Footer(AddRow) = 0
                    End If
                    Throw_Total_Footer(AddRow) = ValueWithoutExponential(CDbl(Throw_Total_Footer(AddRow)) + CDbl(rsHeader.Fields("v22").Value), 2)
                    AddRow = AddRow + 1
                    If Not IsDBNull(rsHeader.Fields("SUnit").Value) Then
                        Col_List(AddRow) = rsHeader.Fields("SUnit").Value
                    End If
                    AddRow = AddRow + 1
                End If
                ' Narration is filled only under filter 7, the same condition that added its
                ' column, so it stays right after the unit cells.
                If ReportFilters(7) = "Y" Then
                    If Not IsDBNull(rsHeader.Fields("Narration1").Value) Then
                        Col_List(AddRow) = rsHeader.Fields("Narration1").Value
                    End If
                    AddRow = AddRow + 1
                End If

                ' Optional-field cells come from this card's vchotherinfo row. When a row exists,
                ' op1 to op20 are copied in order from the current AddRow, with nulls turned into
                ' "" by Convert.ToString. With no row, AddRow does not move and nothing is
                ' written. For a single series, only the first OptFld of these twenty cells fall
                ' under headed columns; the rest land past the last column and are not shown.
                If ReportFilters(11) = "Y" Then
                    Sql = "select * from vchotherinfo where vchcode=" & rsHeader.Fields("vchcode").Value & ""
                    rs1 = New ADODB.Recordset
                    rs1 = QueryExecutor.RunSqlQueryReturn(Sql, 1)
                    If rs1.RecordCount > 0 Then
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op1").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op2").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op3").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op4").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op5").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op6").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op7").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op8").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op9").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op10").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op11").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op12").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op13").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op14").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op15").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op16").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op17").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op18").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op19").Value)
                        AddRow = AddRow + 1
                        Col_List(AddRow) = Convert.ToString(rs1.Fields("op20").Value)
                        AddRow = AddRow + 1
                    End If
                End If

                ' The card row carries a Tag of the form "vchcode;vchtype;seriescode;", for
                ' example "1057;42;7;", which identifies the card. Process rows reuse the same
                ' Tag; parameter rows and cancelled rows get none.
                LVItm = New ListViewItem(Col_List)
                LVItm.Tag = rsHeader.Fields("vchcode").Value & ";" & rsHeader.Fields("vchtype").Value & ";" & rsHeader.Fields("seriescode").Value & ";"
                ' Maroon marks cards whose approval (v40) is 0, but only when filter 12 is "Y".
                ' Under "N", rows kept because approvalstatus is 0 keep the default colour.
                If ReportFilters(12) = "Y" And rsHeader.Fields("approval").Value = 0 Then
                    LVItm.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(LVItm)
                ' Process section: a green caption row with its text in column 2, then one blue
                ' row per tran2 line of this card, ordered by srno, with the process name in
                ' column 2. Only slots 0 to 14 are reset for these rows, so higher slots keep the
                ' text written for the card row.
                If ReportFilters(9) = "Y" Then
                    Col_List(0) = ""
                    Col_List(1) = ""
                    Col_List(2) = "**** Process Details ****"
                    Col_List(3) = ""
                    Col_List(4) = ""
                    Col_List(5) = ""
                    Col_List(6) = ""
                    Col_List(7) = ""
                    Col_List(8) = ""
                    Col_List(9) = ""
                    Col_List(10) = ""
                    Col_List(11) = ""
                    Col_List(12) = ""
                    Col_List(13) = ""
                    Col_List(14) = ""
                    LVItm = New ListViewItem(Col_List)
                    LVItm.ForeColor = Color.Green
                    LVItm.Tag = rsHeader.Fields("vchcode").Value & ";" & rsHeader.Fields("vchtype").Value & ";" & rsHeader.Fields("seriescode").Value & ";"
                    MastList.Items.Add(LVItm)
                    rs4 = New ADODB.Recordset
                    Chk_Process_Option = "select vchcode,mastercode1,(select name from master1 where code=tran2.mastercode1) as process from tran2 where vchcode=" & rsHeader.Fields("vchcode").Value & " order by srno"
                    rs4 = QueryExecutor.RunSqlQueryReturn(Chk_Process_Option, 1)
                    While rs4.EOF = False
                        Col_List(0) = ""
                        Col_List(1) = ""
                        Col_List(2) = rs4.Fields("process").Value
                        Col_List(3) = ""
                        Col_List(4) = ""
                        Col_List(5) = ""
                        Col_List(6) = ""
                        Col_List(7) = ""
                        Col_List(8) = ""
                        Col_List(9) = ""
                        Col_List(10) = ""
                        Col_List(11) = ""
                        Col_List(12) = ""
                        Col_List(13) = ""
                        Col_List(14) = ""
                        AddRow = 0
                        LVItm = New ListViewItem(Col_List)
                        LVItm.ForeColor = Color.Blue
                        LVItm.Tag = rsHeader.Fields("vchcode").Value & ";" & rsHeader.Fields("vchtype").Value & ";" & rsHeader.Fields("seriescode").Value & ";"
                        MastList.Items.Add(LVItm)
                        rs4.MoveNext()
                    End While
                End If
                ' Parameter section: the item group's ParameterConfigType picks the configuration.
                ' Type 0 uses the rows with itemgrpcode -1; any other type uses the rows for the
                ' item's parent group in master1.
                If ReportFilters(8) = "Y" Then
                    If ObjItemGroupMaster.LoadItemGrpMaster(ObjMasterFunctions.MasterCode2ParGrpCode(CLng(rsHeader.Fields("v5").Value))).ParameterConfigType = 0 Then
                        SqlItm = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        SqlItm = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsHeader.Fields("v5").Value & ")"
                    End If
                    rsItm = New ADODB.Recordset
                    rsItm = QueryExecutor.RunSqlQueryReturn(SqlItm, 1)
                    ' The loop keeps overwriting ParaNO and the five descriptions, so they end
                    ' with the last configuration row's values. With no row, ParaNO stays 0 and
                    ' the descriptions stay unset from earlier cards or empty.
                    ParaNO = 0
                    While rsItm.EOF = False
                        JOC_Para1Desc = ""
                        JoC_Para2Desc = ""
                        JoC_Para3Desc = ""
                        JoC_Para4Desc = ""
                        JoC_Para5Desc = ""
                        ParaNO = rsItm.Fields("numberofparameter").Value
                        If Not IsDBNull(rsItm.Fields("p1").Value) Then
                            JOC_Para1Desc = rsItm.Fields("p1").Value
                        End If
                        If Not IsDBNull(rsItm.Fields("p2").Value) Then
                            JoC_Para2Desc = rsItm.Fields("p2").Value
                        End If
                        If Not IsDBNull(rsItm.Fields("p3").Value) Then
                            JoC_Para3Desc = rsItm.Fields("p3").Value
                        End If
                        If Not IsDBNull(rsItm.Fields("p4").Value) Then
                            JoC_Para4Desc = rsItm.Fields("p4").Value
                        End If
                        If Not IsDBNull(rsItm.Fields("p5").Value) Then
                            JoC_Para5Desc = rsItm.Fields("p5").Value
                        End If
                        rsItm.MoveNext()
                    End While
                    ' Slots 0 to 16 are cleared before the green "Parameter wise details" caption
                    ' row, with the caption in column 2.
                    Col_List(0) = ""
                    Col_List(1) = ""
                    Col_List(2) = ""
                    Col_List(3) = ""
                    Col_List(4) = ""
                    Col_List(5) = ""
                    Col_List(6) = ""
                    Col_List(7) = ""
                    Col_List(8) = ""
                    Col_List(9) = ""
                    Col_List(10) = ""
                    Col_List(11) = ""
                    Col_List(12) = ""
                    Col_List(13) = ""
                    Col_List(14) = ""
                    Col_List(15) = ""
                    Col_List(16) = ""
                    Col_List(2) = "**** Parameter wise details ****"
                    LVItm = New ListViewItem(Col_List)
                    LVItm.ForeColor = Color.Green
                    MastList.Items.Add(LVItm)
                    Col_List(0) = ""
                    Col_List(1) = ""
                    Col_List(2) = ""
                    Col_List(3) = ""
                    Col_List(4) = ""
                    Col_List(5) = ""
                    Col_List(6) = ""
                    Col_List(7) = ""
                    Col_List(8) = ""
                    Col_List(9) = ""
                    Col_List(10) = ""
                    Col_List(11) = ""
                    Col_List(12) = ""
                    Col_List(13) = ""
                    Col_List(14) = ""
                    Col_List(15) = ""
                    Col_List(16) = ""
                    ' Label row for the parameter data: ParaNO n places n descriptions, then "Qty"
                    ' and "Unit", with "LotNo" joined to the first description by ";". For 1 to 4
                    ' the labels start at column 1. For 5 they start at column 0 and fill 0 to 6.
                    ' A ParaNO of 0 or above 5 sets nothing, so the row is blank.
                    If ParaNO = 1 Then
                        Col_List(1) = JOC_Para1Desc & ";" & "LotNo"
                        Col_List(2) = "Qty"
                        Col_List(3) = "Unit"
                    ElseIf ParaNO = 2 Then
                        Col_List(1) = JOC_Para1Desc & ";" & "LotNo"
                        Col_List(2) = JoC_Para2Desc
                        Col_List(3) = "Qty"
                        Col_List(4) = "Unit"
                    ElseIf ParaNO = 3 Then
                        Col_List(1) = JOC_Para1Desc & ";" & "LotNo"
                        Col_List(2) = JoC_Para2Desc
                        Col_List(3) = JoC_Para3Desc
                        Col_List(4) = "Qty"
                        Col_List(5) = "Unit"
                    ElseIf ParaNO = 4 Then
                        Col_List(1) = JOC_Para1Desc & ";" & "LotNo"
                        Col_List(2) = JoC_Para2Desc
                        Col_List(3) = JoC_Para3Desc
                        Col_List(4) = JoC_Para4Desc
                        Col_List(5) = "Qty"
                        Col_List(6) = "Unit"
                    ElseIf ParaNO = 5 Then
                        Col_List(0) = JOC_Para1Desc & ";" & "LotNo"
                        Col_List(1) = JoC_Para2Desc
                        Col_List(2) = JoC_Para3Desc
                        Col_List(3) = JoC_Para4Desc
                        Col_List(4) = JoC_Para5Desc
                        Col_List(5) = "Qty"
                        Col_List(6) = "Unit"
                    End If
                    LVItm = New ListViewItem(Col_List)
                    LVItm.ForeColor = Color.Blue
                    MastList.Items.Add(LVItm)
                    ' Detail query: the itemparameterdetails rows for this card and voucher type
                    ' 42. munit is the name of the master whose code is the v1 of the item's own
                    ' master1 row.
                    SqlODI = "Select para1,para2,para3,para4,para5, mainqty,LotNo,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsHeader.Fields("v5").Value & ")) as munit from itemparameterdetails where vchcode=" & rsHeader.Fields("Vchcode").Value & " and vchtype=" & 42 & " "
                    KODI = New ADODB.Recordset
                    KODI = QueryExecutor.RunSqlQueryReturn(SqlODI, 1)
                    ' Each detail row follows the layout of the label row. Parameter codes become
                    ' names through MasterParameterCode2Name, LotNo is joined to the first with
                    ' ";", and mainqty is formatted with QtyDecimal and shown without its sign
                    ' (for example -4.5 shows as 4.5). These rows add nothing to the footer totals
                    ' and are drawn in chocolate.
                    If KODI.RecordCount > 0 Then
                        While KODI.EOF = False
                            If ParaNO = 1 Then
                                Col_List(1) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para1").Value) & ";" & KODI.Fields("LotNo").Value
                                Col_List(2) = Format_Decimal(KODI.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If KODI.Fields("mainqty").Value < 0 Then
                                    Col_List(2) = Format_Decimal(KODI.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                Col_List(3) = KODI.Fields("munit").Value
                            ElseIf ParaNO = 2 Then
                                Col_List(1) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para1").Value) & ";" & KODI.Fields("LotNo").Value
                                Col_List(2) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para2").Value)
                                Col_List(3) = Format_Decimal(KODI.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If KODI.Fields("mainqty").Value < 0 Then
                                    Col_List(3) = Format_Decimal(KODI.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                Col_List(4) = KODI.Fields("munit").Value
                            ElseIf ParaNO = 3 Then
                                Col_List(1) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para1").Value) & ";" & KODI.Fields("LotNo").Value
                                Col_List(2) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para2").Value)
                                Col_List(3) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para3").Value)
                                Col_List(4) = Format_Decimal(KODI.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If KODI.Fields("mainqty").Value < 0 Then
                                    Col_List(4) = Format_Decimal(KODI.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                Col_List(5) = KODI.Fields("munit").Value
                            ElseIf ParaNO = 4 Then
                                Col_List(1) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para1").Value) & ";" & KODI.Fields("LotNo").Value
                                Col_List(2) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para2").Value)
                                Col_List(3) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para3").Value)
                                Col_List(4) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para4").Value)
                                Col_List(5) = Format_Decimal(KODI.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If KODI.Fields("mainqty").Value < 0 Then
                                    Col_List(5) = Format_Decimal(KODI.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                Col_List(6) = KODI.Fields("munit").Value
                            ElseIf ParaNO = 5 Then
                                Col_List(0) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para1").Value) & ";" & KODI.Fields("LotNo").Value
                                Col_List(1) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para2").Value)
                                Col_List(2) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para3").Value)
                                Col_List(3) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para4").Value)
                                Col_List(4) = ObjMasterFunctions.MasterParameterCode2Name(KODI.Fields("para5").Value)
                                Col_List(5) = Format_Decimal(KODI.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If KODI.Fields("mainqty").Value < 0 Then
                                    Col_List(5) = Format_Decimal(KODI.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                Col_List(6) = KODI.Fields("munit").Value
                            End If
                            LVItm = New ListViewItem(Col_List)
                            LVItm.ForeColor = Color.Chocolate
                            MastList.Items.Add(LVItm)
                            KODI.MoveNext()
                        End While
                    End If
                End If
            Else
                ' A cancelled card gets a row only when filter 10 is "Y": the date, the number and
                ' "Cancelled" in column 2. It gets no totals, no detail sections and no Tag. Slots
                ' beyond 16 are already blank from the reset at the top of the loop.
                If ReportFilters(10) = "Y" Then
                    If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                        Col_List(0) = DisplayDate(rsHeader.Fields("dated").Value)
                    Else
                        Col_List(0) = Format(rsHeader.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Col_List(1) = Trim(rsHeader.Fields("vchno").Value)
                    Col_List(2) = "Cancelled"
                    Col_List(3) = ""
                    Col_List(4) = ""
                    Col_List(5) = ""
                    Col_List(6) = ""
                    Col_List(7) = ""
                    Col_List(8) = ""
                    Col_List(9) = ""
                    Col_List(10) = ""
                    Col_List(11) = ""
                    Col_List(12) = ""
                    Col_List(13) = ""
                    Col_List(14) = ""
                    Col_List(15) = ""
                    Col_List(16) = ""
                    LVItm = New ListViewItem(Col_List)
                    LVItm.ForeColor = Color.Chocolate
                    MastList.Items.Add(LVItm)
                End If
            End If

            ' Every path through the record reaches this line except the abort exit, so the loop
            ' always advances.
            rsHeader.MoveNext()
        End While

        ' Normal completion leaves the same state as the early return at the top: tmpentercnt and
        ' reportAbort are True and the progress bar is hidden. This state is also reached when the
        ' query returns no rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
