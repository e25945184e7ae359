' Fills a ListView supplied by the caller with a tracking-number statement built from vchitemref
' records of voucher type 30. ReportFilters(24) picks one of two layouts: "Detailed" or "Voucher
' Wise". For each layout the method adds the column headers, sets the header labels, builds one
' SQL string from entries of ReportFilters read by position, runs it through QueryExecutor, and
' adds one ListViewItem per record with a semicolon-separated Tag. In the detailed layout a second
' query per row can add blue job-work rows under their parent. AppGlobals.reportAbort is checked
' on every record and, together with tmpentercnt, is set True when the method ends. ReportReload,
' passed by reference, makes the next call stop at once while RefreshReport is checked.
Partial Public Class ProdRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 is the item scope (ALL, SELECTED, GROUP, ONE,
    ''' CATEGORY), with 1 and 2 holding its group or name. Entry 3 is the process scope, with 4 and
    ''' 5. Entries 6 and 7 are the date range, 8 the item-name column, 9 the unit choice, 10 the
    ''' machine flag and 11 the pending-only flag. Entries 12 and 13 are the voucher filter, 14 to
    ''' 23 are five flag/value pairs for parameter filters, 24 is the layout and 25 the job-work
    ''' flag.
    ''' </summary>
    Sub loadTrackingnoParameterwiseStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                        ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                         ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                         ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between DateFormatConversionE_B
        ' and a plain dd-MM-yyyy format. The choice applies to the date header in both layouts and
        ' to each row's date cell in the voucher-wise layout.
        Const CompanyDateType_E As String = CompanyDateTypeAD
        ' Assigned only in the detailed branch. Its SrNo decides both the parameter headers and
        ' the parameter cells, so the two stay the same width.
        Dim ConfigParameter As ConfigurationInfo.udtInvParameterSetting
        ' One-based record counter that feeds only the progress bar percentage.
        Dim tCnt As Long
        ' Acts as a stop switch. Every run that gets past this check sets ReportReload to True,
        ' and the caller sees that through ByRef. While RefreshReport stays checked, the next call
        ' only raises both global flags, hides the progress bar and returns, leaving the list
        ' untouched. The caller has to set ReportReload back to False before such a call can load
        ' again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work starts, so even a run that later exits early through reportAbort
        ' counts as loaded for the check above.
        ReportReload = True
        LableHading.Text = "Tracking No. Parameter Wise Job Card Statement"
        ' Columns are cleared together with the items because each layout adds its own column set.
        ' Without this, headers from the previous run would pile up in front of the new ones.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        RemoveGridFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The detailed layout produces one row per group of tracking ID, v6, item, work area,
        ' process, parameter codes, optional machine and unit names. Each row carries generated,
        ' consumed, adjusted and pending quantities per selected unit, plus optional job-work
        ' rows.
        If ReportFilters(24) = "Detailed" Then
            Dim SearchAllunit As Boolean = False
            Dim SearchAltunit As Boolean = False
            Dim SearchSubunit As Boolean = False
            Dim OnMc As Boolean = False
            ' -1 is the group code handed to LoadConfigParameter whenever no single item group
            ' decides the parameter set. It stays -1 if ReportFilters(0) holds none of the scopes
            ' tested below.
            Dim CondiParGrpCode As Long = -1
            ' For a single item, the item's code is looked up from its name and then mapped to its
            ' parameter group code. For a group scope, the named group's own code is used
            ' directly.
            If ReportFilters(0) = "ONE" Then
                CondiParGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0))
            ElseIf ReportFilters(0) = "GROUP" Then
                CondiParGrpCode = MasterData.MasterName2Code(CStr(ReportFilters(1)), 5, 0)
            End If
            ' Loaded for every scope, including those that are forced to -1 just below.
            Dim ItemGrpMasterDet As MasterConfig.udtMasterItemGrp = ProdMaster.LoadItemGrpMaster(CondiParGrpCode)
            ' A group whose ParameterConfigType is 0 falls back to -1, so the -1 parameter
            ' configuration is loaded instead of the group's own.
            If ItemGrpMasterDet.ParameterConfigType = 0 Then
                CondiParGrpCode = -1
            End If
            ' Multi-item scopes always use -1, overriding the lookup above. This way the parameter
            ' columns do not depend on any one item's group.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                CondiParGrpCode = -1
            End If
            ' The configuration loaded here supplies SrNo and the five captions used in the
            ' parameter headers.
            ConfigParameter = ProdConfig.LoadConfigParameter(CondiParGrpCode)
            ' The order of columns added here is the order in which cells are written later
            ' through the rtst cursor. Adding, removing or moving a column needs the same change
            ' in the main row fill and in the job-work row fill, or values land under the wrong
            ' headers.
            MastList.Columns.Add("Process", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Work Area", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Tracking ID", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
            ' The machine column and OnMc are set together. OnMc later adds mccode and MCName to
            ' the inner select, outer select and group-by list, and reserves one machine cell in
            ' every row, including job-work rows.
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("MC", 150, HorizontalAlignment.Left)
                OnMc = True
            End If
            ' SrNo from 1 to 5 adds that many parameter columns, P1 to Pn, each headed with its
            ' configured caption in brackets. Example: SrNo 3 adds P1, P2 and P3. Any other SrNo
            ' adds none, and the cell fill below then also writes no parameter cells.
            If ConfigParameter.SrNo = 1 Then
                MastList.Columns.Add("P1" & "(" & ConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            ElseIf ConfigParameter.SrNo = 2 Then
                MastList.Columns.Add("P1" & "(" & ConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & ConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            ElseIf ConfigParameter.SrNo = 3 Then
                MastList.Columns.Add("P1" & "(" & ConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & ConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & ConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            ElseIf ConfigParameter.SrNo = 4 Then
                MastList.Columns.Add("P1" & "(" & ConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & ConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & ConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4" & "(" & ConfigParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            ElseIf ConfigParameter.SrNo = 5 Then
                MastList.Columns.Add("P1" & "(" & ConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & ConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & ConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4" & "(" & ConfigParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5" & "(" & ConfigParameter.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            End If
            ' "All" shows main, alternate and sub unit blocks whatever the company settings are.
            ' "Both" always shows main, and shows alternate or sub only when Company.AltUnit or
            ' Company.SubUnit is on. Each block is five columns: unit name, generated, consumed,
            ' adjusted and pending.
            If ReportFilters(9) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                ' The three search flags must match the blocks added here. They switch on the unit
                ' columns in the SQL and the matching cells in each row.
                SearchAllunit = True
                SearchAltunit = True
                SearchSubunit = True
            ElseIf ReportFilters(9) = "Both" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                SearchAllunit = True
                If Company.AltUnit = True Then
                    MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    SearchAltunit = True
                End If
                If Company.SubUnit = True Then
                    MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    SearchSubunit = True
                End If
            Else
                ' Any other unit choice gets one block headed Unit. The checks just below decide
                ' which unit's quantities fill it.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If
            ' "Main", "Alternate" and "Sub" each turn on exactly one quantity source for the
            ' single Unit block, so that block shows the main, alternate or sub quantities and
            ' unit name.
            If ReportFilters(9) = "Main" Then
                SearchAllunit = True
            End If
            If ReportFilters(9) = "Alternate" Then
                SearchAltunit = True
            End If
            If ReportFilters(9) = "Sub" Then
                SearchSubunit = True
            End If
            ' Called with the report's key only after every column has been added.
            AddRowSelectedColumn("TrackingnoParameterwiseStatement", MastList)
            ' One cell buffer reused for every row, with indexes 0 to 40. Slots 0 to 39 are
            ' blanked before each row. The widest detailed row needs 4 fixed cells, 1 machine
            ' cell, 5 parameter cells and 15 unit cells, 25 in all.
            Dim SelectedColumns(40) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Collects extra SQL conditions on para1 to para5. It starts as a single space so it
            ' can be spliced straight into the WHERE clause whether or not any filter was added.
            Dim Addstring As String = " "
            Lbl_Header3.Text = ""
            ' Parameter filter slot 1: flag at ReportFilters(14), value at 15. When Predefine1 is
            ' 0, the value is matched as typed, with apostrophes doubled for the SQL literal.
            ' Otherwise the value holds a parameter name and a group name joined by Æ, and the
            ' name is turned into a code within that group. Slots 2 to 5 below repeat this with
            ' the next index pairs and Predefine settings.
            If ReportFilters(14) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine1 = 0 Then
                    Addstring = Addstring & " and para1 = '" & Replace(CStr(ReportFilters(15)), "'", "''") & "' "
                    ' Each active filter appends "Pn : value," to Lbl_Header3. Two filters
                    ' therefore read "P1 : a,P2 : b," with a trailing comma.
                    Lbl_Header3.Text = Lbl_Header3.Text & "P1" & " : " & ReportFilters(15) & ","
                Else
                    ' The value must contain the Æ separator. Without it, Sptdata(1) does not
                    ' exist and reading it raises an exception.
                    Dim Sptdata() As String = Split(ReportFilters(15), "Æ")
                    Dim ParaGrpCode As Long
                    ' A group name of Default maps to group code -1 instead of being looked up by
                    ' name.
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    ' The looked-up code, with the fixed prefix in front, is the form compared
                    ' against para1. It is built from a code rather than typed text, so it is
                    ' quoted without doubling apostrophes.
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 1, 0, ParaGrpCode)
                    Addstring = Addstring & " and para1 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P1" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            ' Slot 2 uses ReportFilters(16) and (17), Predefine2 and parameter number 2 in the
            ' name lookup.
            If ReportFilters(16) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine2 = 0 Then
                    Addstring = Addstring & " and para2 = '" & Replace(CStr(ReportFilters(17)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P2" & " : " & ReportFilters(17) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(17), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 2, 0, ParaGrpCode)
                    Addstring = Addstring & " and para2 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P2" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            ' Slot 3 uses ReportFilters(18) and (19), Predefine3 and parameter number 3.
            If ReportFilters(18) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine3 = 0 Then
                    Addstring = Addstring & " and para3 = '" & Replace(CStr(ReportFilters(19)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P3" & " : " & ReportFilters(19) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(19), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 3, 0, ParaGrpCode)
                    Addstring = Addstring & " and para3 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P3" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            ' Slot 4 uses ReportFilters(20) and (21), Predefine4 and parameter number 4.
            If ReportFilters(20) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine4 = 0 Then
                    Addstring = Addstring & " and para4 = '" & Replace(CStr(ReportFilters(21)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P4" & " : " & ReportFilters(21) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(21), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 4, 0, ParaGrpCode)
                    Addstring = Addstring & " and para4 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P4" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            ' Slot 5 uses ReportFilters(22) and (23), Predefine5 and parameter number 5.
            If ReportFilters(22) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine5 = 0 Then
                    Addstring = Addstring & " and para5 = '" & Replace(CStr(ReportFilters(23)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P5" & " : " & ReportFilters(23) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(23), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 5, 0, ParaGrpCode)
                    Addstring = Addstring & " and para5 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P5" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            ' The header shows the date range either through DateFormatConversionE_B or as
            ' day-month-year with dashes, depending on the company date type. The raw filter
            ' strings are passed in both cases.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_E Then
                Lbl_Header2.Text = "From : " & DateFormatConversionE_B(ReportFilters(6)) & " To : " & DateFormatConversionE_B(ReportFilters(7))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If
            ' Lbl_Header4 states the item scope. CATEGORY shows ReportFilters(2), the same slot
            ' that holds the item name for ONE. An unknown scope leaves the label as it was.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            End If
            If ReportFilters(0) = "SELECTED" Then
                Lbl_Header4.Text = "Selected Items"
            End If
            If ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Item GROUP" & " : " & ReportFilters(1)
            End If
            If ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name" & " : " & ReportFilters(2)
            End If
            If ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category" & " : " & ReportFilters(2)
            End If
            ' Lbl_Header5 states the process scope for ALL, GROUP and ONE. Any other value leaves
            ' it unset here.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All Process"
            End If
            If ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "Process GROUP" & " : " & ReportFilters(4)
            End If
            If ReportFilters(3) = "ONE" Then
                Lbl_Header5.Text = "Process Name" & " : " & ReportFilters(5)
            End If
            Dim query As String
            ' The query has two levels. The inner select gives one row per vchitemref record and
            ' attaches names and per-refcode quantity totals through correlated subqueries. The
            ' outer select sums those totals over all rows that share tracking ID (t1), v6, item,
            ' work area (v5), process (v4), parameters and the optional machine and unit names.
            query = "select t1,v6,itemcode,IName,v5,v4,ProcessName,ProcessSrno"
            query = query & ",para1,para2,para3,para4,para5"
            If OnMc = True Then
                query = query & ",mccode,MCName"
            End If
            ' Each unit block selects its unit name and three sums. Generated and Consumed both
            ' come from the Act sum; the row fill splits them by v6.
            If SearchAllunit = True Then
                query = query & ",Munit,sum(MActQty) as MActQty1,sum(MAdjQty) as MAdjQty1,sum(MPenQty) as MPenQty1 "
            End If
            If SearchAltunit = True Then
                query = query & ",Aunit,sum(AActQty) as AActQty1,sum(AAdjQty) as AAdjQty1,sum(APenQty) as APenQty1 "
            End If
            If SearchSubunit = True Then
                query = query & ",Sunit,sum(SActQty) as SActQty1,sum(SAdjQty) as SAdjQty1,sum(SPenQty) as SPenQty1 "
            End If
            query = query & " from ("
            query = query & "select refcode,t1,v6,method"
            ' ReportFilters(8) chooses which master1 column supplies the item name.
            ' QuoteItemNameColumn brackets it, so the text cannot end the identifier early.
            query = query & ",itemcode,(select " & QuoteItemNameColumn(CStr(ReportFilters(8))) & " from master1 as m where m.code=vchitemref.itemcode) as IName"
            query = query & ",v5,v4,(select name from master1 as m where m.code=vchitemref.v4) as ProcessName"
            ' The process serial number, taken from the process master's V1, becomes the first
            ' sort key.
            query = query & ",(select V1 from master1 as m where m.code=vchitemref.v4) as ProcessSrno"
            query = query & ",para1,para2,para3,para4,para5"
            If OnMc = True Then
                query = query & ",mccode,(select name from master1 as m where m.code=vchitemref.mccode) as MCName"
            End If
            If SearchAllunit = True Then
                ' Unit names come from the master whose code is stored in the item's record: v1
                ' for main, v4 for alternate, v8 for sub. Per refcode, Act sums method 1 rows, Adj
                ' sums method 2 rows and Pen sums both, so Pen equals Act plus Adj. Example:
                ' method 1 rows of 100 and a method 2 row of -30 give Act 100, Adj -30 and Pen 70.
                query = query & ",(select name from master1 as m where m.code in (select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)) as Munit"
                query = query & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=1) as MActQty"
                query = query & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=2) as MAdjQty"
                query = query & ",(select sum(V.mainqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method in (1,2)) as MPenQty"
            End If
            If SearchAltunit = True Then
                ' Same three per-refcode sums over Altqty, using the alternate unit stored in the
                ' item's v4.
                query = query & ",(select name from master1 as m where m.code in (select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)) as Aunit"
                query = query & ",(select sum(V.Altqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=1) as AActQty"
                query = query & ",(select sum(V.Altqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=2) as AAdjQty"
                query = query & ",(select sum(V.Altqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method in (1,2)) as APenQty"
            End If
            If SearchSubunit = True Then
                ' Same three per-refcode sums over Subqty, using the sub unit stored in the item's
                ' v8.
                query = query & ",(select name from master1 as m where m.code in (select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)) as Sunit"
                query = query & ",(select sum(V.Subqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=1) as SActQty"
                query = query & ",(select sum(V.Subqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method=2) as SAdjQty"
                query = query & ",(select sum(V.Subqty) from vchitemref as V where V.refcode=vchitemref.refcode and V.method in (1,2)) as SPenQty"
            End If
            ' The base rows are vchtype 30, method 1, v6 of 1 or 2 and t3 other than '1'. The
            ' parameter conditions from Addstring follow. Because only v6 of 1 or 2 passes, every
            ' outer row lands in one of the two v6 branches of the row fill.
            query = query & " from vchitemref where t3<>'1' and  method=1 and v6 In (1,2) and vchtype=30 " & Addstring & " "
            ' Both ends of the date range are inclusive. GetSeprated_Date turns each filter date
            ' into the literal compared with dated.
            query = query & "  and dated >= " & GetSeprated_Date(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & GetSeprated_Date(CDate(ReportFilters(7)), 0, False) & "  "
            If ReportFilters(12) = "Y" Then
                ' ltrim lets a stored voucher number with leading spaces match the typed number,
                ' whose apostrophes are doubled.
                query = query & " and ltrim(vchno) = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
            End If
            If ReportFilters(3) = "ALL" Then
                query = query & ""
            End If
            ' GROUP keeps processes whose master row's parentgrp is the named process group. ONE
            ' keeps the single named process code.
            If ReportFilters(3) = "GROUP" Then
                query = query & " and v4 in (select code from master1 as m where m.parentgrp=" & MasterData.MasterName2Code(ReportFilters(4), 207, 0) & ")"
            End If
            If ReportFilters(3) = "ONE" Then
                query = query & " and v4 = " & MasterData.MasterName2Code(ReportFilters(5), 206, 0) & ""
            End If
            If ReportFilters(0) = "ALL" Then
                query = query & ""
            End If
            If ReportFilters(0) = "GROUP" Then
                ' -1 is appended after whatever MakeGroupCode returns and closes the IN list of
                ' parent groups.
                query = query & "    and  itemcode in (select code from master1 where parentgrp in (" & MakeGroupCode(ReportFilters(1)) & "-1))"
            End If
            If ReportFilters(0) = "ONE" Then
                query = query & "      and  itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
            End If
            If ReportFilters(0) = "SELECTED" Then
                ' TempSelectedItem is spliced in as it is. It must already hold a comma-separated
                ' list of item codes before the report runs.
                query = query & " and  itemcode in ( " & AppGlobals.TempSelectedItem & ") "
            End If
            If ReportFilters(0) = "CATEGORY" Then
                ' Category scope keeps items listed in mastercategory under the named category's
                ' code.
                query = query & " and  itemcode in (select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
            End If
            ' The group-by list must repeat every non-aggregated column of the outer select,
            ' including the optional machine and unit-name columns. Any field added to the outer
            ' select needs adding here as well, or the query fails.
            query = query & " ) as v group by t1,v6,itemcode,IName,v5,v4,ProcessName,ProcessSrno "
            query = query & ",para1,para2,para3,para4,para5"
            If OnMc = True Then
                query = query & ",mccode,MCName"
            End If
            If SearchAllunit = True Then
                query = query & ",Munit"
            End If
            If SearchAltunit = True Then
                query = query & ",Aunit"
            End If
            If SearchSubunit = True Then
                query = query & ",Sunit"
            End If
            ' Sorts by process serial, then process code, then v6 descending. Within one process,
            ' v6 = 2 rows come before v6 = 1 rows.
            query = query & " order by ProcessSrno,v4,v6 desc"
            Dim rsMastList As New ADODB.Recordset
            rsMastList = QueryExecutor.RunSqlQueryReturn(query, 1)
            tCnt = 1
            Dim rtst As Integer = 0
            ' An empty result skips the loop, leaving only headers and label texts before the
            ' final flag reset.
            While rsMastList.EOF = False
                ' The method never sets reportAbort back to False, so the caller must clear it
                ' before a run; otherwise the first record ends the method. Leaving here keeps the
                ' rows already added but skips the final flag reset and the hiding of the progress
                ' bar.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                ' Percent done from the running counter. With 4 records the bar shows 25, 50, 75
                ' and 100. With 3 records the first value is 33.3, stored as 33 in the integer
                ' Value.
                PrgressBar.Value = (tCnt / rsMastList.RecordCount) * 100
                tCnt = tCnt + 1
                Dim Sl As Integer = 0
                ' Blanks slots 0 to 39 so no value from the previous row, or from a job-work row,
                ' carries into this one.
                Do
                    SelectedColumns(Sl) = ""
                    Sl = Sl + 1
                Loop Until Sl > 39
                rtst = 0
                ' PenQty decides whether the row appears when ReportFilters(11) is Y, and also its
                ' colour. For All and Both the main-unit pending is used. For a single unit
                ' choice, that unit's own sum and decimal setting are used. A null sum leaves it
                ' at 0.
                Dim PenQty As Double = 0
                If ReportFilters(9) = "All" Or ReportFilters(9) = "Both" Then
                    If Not IsDBNull(rsMastList("MPenQty1").Value) Then
                        PenQty = GetAdaptedValue(rsMastList("MPenQty1").Value, Company.QtyDecimal)
                    End If
                ElseIf ReportFilters(9) = "Main" Then
                    If Not IsDBNull(rsMastList("MPenQty1").Value) Then
                        PenQty = GetAdaptedValue(rsMastList("MPenQty1").Value, Company.QtyDecimal)
                    End If
                ElseIf ReportFilters(9) = "Alternate" Then
                    If Not IsDBNull(rsMastList("APenQty1").Value) Then
                        PenQty = GetAdaptedValue(rsMastList("APenQty1").Value, Company.AltQtyDecimal)
                    End If
                ElseIf ReportFilters(9) = "Sub" Then
                    If Not IsDBNull(rsMastList("SPenQty1").Value) Then
                        PenQty = GetAdaptedValue(rsMastList("SPenQty1").Value, Company.SubUnitDecimal)
                    End If
                End If

                Dim UpdateData As Boolean = False
                ' Pending-only mode drops rows whose pending is zero or negative. Otherwise every
                ' record becomes a row.
                If ReportFilters(11) = "Y" Then
                    If PenQty > 0 Then
                        UpdateData = True
                    End If
                Else
                    UpdateData = True
                End If
                If UpdateData = True Then
                    ' Raw parameter codes and tracking number for this row. They stay empty when
                    ' the column is null and feed both the Tag and the job-work lookup.
                    Dim Para1 As String = ""
                    Dim Para2 As String = ""
                    Dim Para3 As String = ""
                    Dim Para4 As String = ""
                    Dim Para5 As String = ""
                    Dim Tracno As String = ""
                    ' Fills the four fixed cells in header order: process, work area, tracking ID
                    ' and item name. rtst advances past each cell even when nothing is written.
                    If Not IsDBNull(rsMastList("ProcessName").Value) Then
                        SelectedColumns(rtst) = rsMastList("ProcessName").Value
                    End If
                    rtst = rtst + 1
                    ' v5 values 1, 2 and 3 become the work-area text. Any other value leaves the
                    ' cell blank but still uses it.
                    If rsMastList("v5").Value = 1 Then
                        SelectedColumns(rtst) = "In-House"
                    End If
                    If rsMastList("v5").Value = 2 Then
                        SelectedColumns(rtst) = "Out-House"
                    End If
                    If rsMastList("v5").Value = 3 Then
                        SelectedColumns(rtst) = "Open Area"
                    End If
                    rtst = rtst + 1
                    If Not IsDBNull(rsMastList("t1").Value) Then
                        SelectedColumns(rtst) = rsMastList("t1").Value
                        Tracno = rsMastList("t1").Value
                    End If
                    rtst = rtst + 1
                    If Not IsDBNull(rsMastList("IName").Value) Then
                        SelectedColumns(rtst) = rsMastList("IName").Value
                    End If
                    rtst = rtst + 1
                    ' The machine cell is used only when the machine column exists, keeping later
                    ' cells under the right headers.
                    If OnMc = True Then
                        If Not IsDBNull(rsMastList("MCName").Value) Then
                            SelectedColumns(rtst) = rsMastList("MCName").Value
                        End If
                        rtst = rtst + 1
                    End If
                    ' Writes as many parameter cells as SrNo added headers. Each stored code is
                    ' shown through MasterParameterCode2Name, and the raw code is kept for the Tag
                    ' and the job-work query.
                    If ConfigParameter.SrNo = 1 Then
                        If Not IsDBNull(rsMastList("para1").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para1").Value)
                            Para1 = rsMastList("para1").Value
                        End If
                        rtst = rtst + 1
                    ElseIf ConfigParameter.SrNo = 2 Then
                        If Not IsDBNull(rsMastList("para1").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para1").Value)
                            Para1 = rsMastList("para1").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para2").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para2").Value)
                            Para2 = rsMastList("para2").Value
                        End If
                        rtst = rtst + 1
                    ElseIf ConfigParameter.SrNo = 3 Then
                        If Not IsDBNull(rsMastList("para1").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para1").Value)
                            Para1 = rsMastList("para1").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para2").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para2").Value)
                            Para2 = rsMastList("para2").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para3").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para3").Value)
                            Para3 = rsMastList("para3").Value
                        End If
                        rtst = rtst + 1
                    ElseIf ConfigParameter.SrNo = 4 Then
                        If Not IsDBNull(rsMastList("para1").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para1").Value)
                            Para1 = rsMastList("para1").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para2").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para2").Value)
                            Para2 = rsMastList("para2").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para3").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para3").Value)
                            Para3 = rsMastList("para3").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para4").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para4").Value)
                            Para4 = rsMastList("para4").Value
                        End If
                        rtst = rtst + 1
                    ElseIf ConfigParameter.SrNo = 5 Then
                        If Not IsDBNull(rsMastList("para1").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para1").Value)
                            Para1 = rsMastList("para1").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para2").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para2").Value)
                            Para2 = rsMastList("para2").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para3").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para3").Value)
                            Para3 = rsMastList("para3").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para4").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para4").Value)
                            Para4 = rsMastList("para4").Value
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("para5").Value) Then
                            SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(rsMastList("para5").Value)
                            Para5 = rsMastList("para5").Value
                        End If
                        rtst = rtst + 1
                    End If
                    ' v6 routes the summed Act quantity. A value of 1 fills Generated and blanks
                    ' Consumed; a value of 2 blanks Generated and fills Consumed. Either way two
                    ' cells are used, so the Adjusted and Pending cells stay aligned.
                    If SearchAllunit = True Then
                        If Not IsDBNull(rsMastList("Munit").Value) Then
                            SelectedColumns(rtst) = rsMastList("Munit").Value
                        End If
                        rtst = rtst + 1
                        If rsMastList("v6").Value = 1 Then
                            If Not IsDBNull(rsMastList("MActQty1").Value) Then
                                SelectedColumns(rtst) = GetAdaptedValue(rsMastList("MActQty1").Value, Company.QtyDecimal)
                            End If
                            rtst = rtst + 1
                            SelectedColumns(rtst) = ""
                            rtst = rtst + 1
                        ElseIf rsMastList("v6").Value = 2 Then
                            SelectedColumns(rtst) = ""
                            rtst = rtst + 1
                            If Not IsDBNull(rsMastList("MActQty1").Value) Then
                                SelectedColumns(rtst) = GetAdaptedValue(rsMastList("MActQty1").Value, Company.QtyDecimal)
                            End If
                            rtst = rtst + 1
                        End If
                        ' Adjusted is shown with its sign flipped. A method 2 sum of -30 shows as
                        ' 30.
                        If Not IsDBNull(rsMastList("MAdjQty1").Value) Then
                            SelectedColumns(rtst) = GetAdaptedValue(rsMastList("MAdjQty1").Value * -1, Company.QtyDecimal)
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("MPenQty1").Value) Then
                            SelectedColumns(rtst) = GetAdaptedValue(rsMastList("MPenQty1").Value, Company.QtyDecimal)
                        End If
                        rtst = rtst + 1
                    End If
                    ' Alternate-unit block, the same five cells as the main block, rounded with
                    ' Company.AltQtyDecimal.
                    If SearchAltunit = True Then
                        If Not IsDBNull(rsMastList("Aunit").Value) Then
                            SelectedColumns(rtst) = rsMastList("Aunit").Value
                        End If
                        rtst = rtst + 1
                        If rsMastList("v6").Value = 1 Then
                            If Not IsDBNull(rsMastList("AActQty1").Value) Then
                                SelectedColumns(rtst) = GetAdaptedValue(rsMastList("AActQty1").Value, Company.AltQtyDecimal)
                            End If
                            rtst = rtst + 1
                            SelectedColumns(rtst) = ""
                            rtst = rtst + 1
                        ElseIf rsMastList("v6").Value = 2 Then
                            SelectedColumns(rtst) = ""
                            rtst = rtst + 1
                            If Not IsDBNull(rsMastList("AActQty1").Value) Then
                                SelectedColumns(rtst) = GetAdaptedValue(rsMastList("AActQty1").Value, Company.AltQtyDecimal)
                            End If
                            rtst = rtst + 1
                        End If
                        If Not IsDBNull(rsMastList("AAdjQty1").Value) Then
                            SelectedColumns(rtst) = GetAdaptedValue(rsMastList("AAdjQty1").Value * -1, Company.AltQtyDecimal)
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("APenQty1").Value) Then
                            SelectedColumns(rtst) = GetAdaptedValue(rsMastList("APenQty1").Value, Company.AltQtyDecimal)
                        End If
                        rtst = rtst + 1
                    End If
                    ' Sub-unit block, the same five cells, rounded with Company.SubUnitDecimal.
                    If SearchSubunit = True Then
                        If Not IsDBNull(rsMastList("Sunit").Value) Then
                            SelectedColumns(rtst) = rsMastList("Sunit").Value
                        End If
                        rtst = rtst + 1
                        If rsMastList("v6").Value = 1 Then
                            If Not IsDBNull(rsMastList("SActQty1").Value) Then
                                SelectedColumns(rtst) = GetAdaptedValue(rsMastList("SActQty1").Value, Company.SubUnitDecimal)
                            End If
                            rtst = rtst + 1
                            SelectedColumns(rtst) = ""
                            rtst = rtst + 1
                        ElseIf rsMastList("v6").Value = 2 Then
                            SelectedColumns(rtst) = ""
                            rtst = rtst + 1
                            If Not IsDBNull(rsMastList("SActQty1").Value) Then
                                SelectedColumns(rtst) = GetAdaptedValue(rsMastList("SActQty1").Value, Company.SubUnitDecimal)
                            End If
                            rtst = rtst + 1
                        End If
                        If Not IsDBNull(rsMastList("SAdjQty1").Value) Then
                            SelectedColumns(rtst) = GetAdaptedValue(rsMastList("SAdjQty1").Value * -1, Company.SubUnitDecimal)
                        End If
                        rtst = rtst + 1
                        If Not IsDBNull(rsMastList("SPenQty1").Value) Then
                            SelectedColumns(rtst) = GetAdaptedValue(rsMastList("SPenQty1").Value, Company.SubUnitDecimal)
                        End If
                        rtst = rtst + 1
                    End If
                    Dim itemx As System.Windows.Forms.ListViewItem
                    itemx = New System.Windows.Forms.ListViewItem(SelectedColumns)
                    ' Rows with pending above zero are black; zero or negative pending shows red.
                    If PenQty > 0 Then
                        itemx.ForeColor = Color.Black
                    Else
                        itemx.ForeColor = Color.Red
                    End If
                    ' The Tag's fields are positional: the row kind, tracking number, item code,
                    ' process V4, work area V5, the two dates, and filters 8, 9 and 10. Next comes
                    ' a machine slot, then Y and the five parameter codes. Code that splits this
                    ' Tag on semicolons relies on these positions.
                    itemx.Tag = "TrackingnowiseStatementParadet" & ";" & Tracno & ";" & rsMastList("itemcode").Value & ";" & rsMastList("V4").Value & ";" & rsMastList("V5").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";"
                    itemx.Tag = itemx.Tag & ReportFilters(10) & ";"
                    If OnMc = True Then
                        itemx.Tag = itemx.Tag & rsMastList("mccode").Value & ";"
                    End If
                    ' The machine slot is always written, empty without the machine column, so the
                    ' fields after it keep the same positions.
                    If OnMc = False Then
                        itemx.Tag = itemx.Tag & "" & ";"
                    End If
                    itemx.Tag = itemx.Tag & "Y" & ";" & Para1 & ";" & Para2 & ";" & Para3 & ";" & Para4 & ";" & Para5 & ";"
                    ' The row is added before the job-work lookup reuses SelectedColumns, rtst and
                    ' query. Its job-work rows therefore follow it directly in the list.
                    MastList.Items.Add(itemx)
                    ' With the job-work flag on, a second query runs for every row that passed the
                    ' pending filter. It looks for TrackFinishGoods entries that match this row's
                    ' tracking number, item, process and parameter codes.
                    If ReportFilters(25) = "Y" Then
                        query = " select  vchcode,vchtype,scode,itemcode,IName,Processcode,ProcessName"
                        If SearchAllunit = True Then
                            query = query & ",Munit,sum(MActQty) as MActQty1,sum(MAdjQty) as MAdjQty1,sum(MPenQty) as MPenQty1"
                        End If
                        If SearchAltunit = True Then
                            query = query & ",Aunit,sum(AActQty) as AActQty1,sum(AAdjQty) as AAdjQty1,sum(APenQty) as APenQty1"
                        End If
                        If SearchSubunit = True Then
                            query = query & ",Sunit,sum(SActQty) as SActQty1,sum(SAdjQty) as SAdjQty1,sum(SPenQty) as SPenQty1"
                        End If
                        ' Inner level of the job-work query. It attaches the voucher's series code
                        ' from tran1, item and process names, and per-refcode sums of v1, v2 and
                        ' v3 for method 1, method 2 and both. Unit names come from v4, v5 and v6
                        ' of the TrackFinishGoods row itself.
                        query = query & "  from ( select vchcode,vchtype,(select seriescode from tran1 where vchcode=TrackFinishGoods.vchcode) as scode,refcode"
                        query = query & " ,itemcode,(select Name from master1 as m where m.code=TrackFinishGoods.itemcode) as IName"
                        query = query & " ,Processcode,(select Name from master1 as m where m.code=TrackFinishGoods.Processcode) as ProcessName"
                        If SearchAllunit = True Then
                            query = query & " , (select Name from master1 as m where m.code=TrackFinishGoods.v4) as Munit"
                            query = query & ",(select sum(vjd.v1) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method=1)  as MActQty"
                            query = query & ",(select sum(vjd.v1) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method=2)  as MAdjQty"
                            query = query & ",(select sum(vjd.v1) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method in (1,2))  as MPenQty"
                        End If
                        If SearchAltunit = True Then
                            query = query & ", (select Name from master1 as m where m.code=TrackFinishGoods.v5) as Aunit"
                            query = query & ",(select sum(vjd.v2) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method=1)  as AActQty"
                            query = query & ",(select sum(vjd.v2) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method=2)  as AAdjQty"
                            query = query & ",(select sum(vjd.v2) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method in (1,2))  as APenQty"
                        End If
                        If SearchSubunit = True Then
                            query = query & ", (select Name from master1 as m where m.code=TrackFinishGoods.v6) as Sunit"
                            query = query & ",(select sum(vjd.v3) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method=1)  as SActQty"
                            query = query & ",(select sum(vjd.v3) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method=2)  as SAdjQty"
                            query = query & ",(select sum(vjd.v3) from TrackFinishGoods as vjd where vjd.refcode=TrackFinishGoods.refcode and vjd.method in (1,2))  as SPenQty"
                        End If
                        ' Vouchers are matched through FGParameterDetails on item, all five
                        ' parameter codes and the tracking ID. The remaining conditions require
                        ' method 1, the same process and item, and the same trackid. Text values
                        ' have apostrophes doubled; item and process codes are inserted as
                        ' numbers.
                        query = query & " from TrackFinishGoods where vchcode in (select vchcode from FGParameterDetails  where "
                        query = query & " itemcode=" & rsMastList("itemcode").Value & " and para1='" & Replace(Para1, "'", "''") & "' and para2= '" & Replace(Para2, "'", "''") & "' and para3='" & Replace(Para3, "'", "''") & "' and para4='" & Replace(Para4, "'", "''") & "' and para5='" & Replace(Para5, "'", "''") & "' and TrackingID = '" & Replace(Tracno, "'", "''") & "')"
                        ' Grouping by voucher code, type and series, item and process gives one
                        ' job-work row per voucher. The unit names follow in the group-by list
                        ' below.
                        query = query & " and method=1 and Processcode = " & rsMastList("v4").Value & " and itemcode=" & rsMastList("itemcode").Value & " and trackid = '" & Replace(Tracno, "'", "''") & "') as v group by vchcode,vchtype,scode,itemcode,IName,Processcode,ProcessName"
                        If SearchAllunit = True Then
                            query = query & ",Munit"
                        End If
                        If SearchAltunit = True Then
                            query = query & ",aunit"
                        End If
                        If SearchSubunit = True Then
                            query = query & ",sunit"
                        End If
                        Dim rsMastList1 As New ADODB.Recordset
                        rsMastList1 = QueryExecutor.RunSqlQueryReturn(query, 1)
                        ' Each voucher found becomes one blue row directly under its parent.
                        While rsMastList1.EOF = False
                            Dim Sl1 As Integer = 0
                            Do
                                SelectedColumns(Sl1) = ""
                                Sl1 = Sl1 + 1
                            Loop Until Sl1 > 39
                            rtst = 0
                            If Not IsDBNull(rsMastList1("ProcessName").Value) Then
                                SelectedColumns(rtst) = rsMastList1("ProcessName").Value
                            End If
                            rtst = rtst + 1
                            ' The fixed text "(Job Work)" fills the work-area cell of these rows.
                            SelectedColumns(rtst) = "(Job Work)"
                            rtst = rtst + 1
                            If Not IsDBNull(Tracno) Then
                                SelectedColumns(rtst) = Tracno
                            End If
                            rtst = rtst + 1
                            If Not IsDBNull(rsMastList1("IName").Value) Then
                                SelectedColumns(rtst) = rsMastList1("IName").Value
                            End If
                            rtst = rtst + 1
                            ' The machine cell stays blank but is still used, so the parameter and
                            ' unit cells line up with the headers.
                            If OnMc = True Then
                                SelectedColumns(rtst) = ""
                                rtst = rtst + 1
                            End If
                            ' The parameter cells repeat the parent row's codes. The job-work
                            ' query does not return parameters.
                            If ConfigParameter.SrNo = 1 Then
                                If Not IsDBNull(Para1) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para1)
                                End If
                                rtst = rtst + 1
                            ElseIf ConfigParameter.SrNo = 2 Then
                                If Not IsDBNull(Para1) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para1)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para2) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para2)
                                End If
                                rtst = rtst + 1
                            ElseIf ConfigParameter.SrNo = 3 Then
                                If Not IsDBNull(Para1) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para1)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para2) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para2)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para3) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para3)
                                End If
                                rtst = rtst + 1
                            ElseIf ConfigParameter.SrNo = 4 Then
                                If Not IsDBNull(Para1) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para1)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para2) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para2)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para3) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para3)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para4) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para4)
                                End If
                                rtst = rtst + 1
                            ElseIf ConfigParameter.SrNo = 5 Then
                                If Not IsDBNull(Para1) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para1)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para2) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para2)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para3) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para3)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para4) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para4)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(Para5) Then
                                    SelectedColumns(rtst) = MasterData.MasterParameterCode2Name(Para5)
                                End If
                                rtst = rtst + 1
                            End If
                            If SearchAllunit = True Then
                                If Not IsDBNull(rsMastList1("Munit").Value) Then
                                    SelectedColumns(rtst) = rsMastList1("Munit").Value
                                End If
                                rtst = rtst + 1
                                ' Job-work quantities always go into Generated with Consumed
                                ' blank, unlike the parent row, which routes them by v6.
                                If Not IsDBNull(rsMastList1("MActQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("MActQty1").Value, Company.QtyDecimal)
                                End If
                                rtst = rtst + 1
                                SelectedColumns(rtst) = ""
                                rtst = rtst + 1
                                If Not IsDBNull(rsMastList1("MAdjQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("MAdjQty1").Value * -1, Company.QtyDecimal)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(rsMastList1("MPenQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("MPenQty1").Value, Company.QtyDecimal)
                                End If
                                rtst = rtst + 1
                            End If
                            If SearchAltunit = True Then
                                If Not IsDBNull(rsMastList1("aunit").Value) Then
                                    SelectedColumns(rtst) = rsMastList1("aunit").Value
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(rsMastList1("AActQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("AActQty1").Value, Company.AltQtyDecimal)
                                End If
                                rtst = rtst + 1
                                SelectedColumns(rtst) = ""
                                rtst = rtst + 1
                                If Not IsDBNull(rsMastList1("AAdjQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("AAdjQty1").Value * -1, Company.AltQtyDecimal)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(rsMastList1("APenQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("APenQty1").Value, Company.AltQtyDecimal)
                                End If
                                rtst = rtst + 1
                            End If
                            If SearchSubunit = True Then
                                If Not IsDBNull(rsMastList1("sunit").Value) Then
                                    SelectedColumns(rtst) = rsMastList1("sunit").Value
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(rsMastList1("SActQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("SActQty1").Value, Company.SubUnitDecimal)
                                End If
                                rtst = rtst + 1
                                SelectedColumns(rtst) = ""
                                rtst = rtst + 1
                                If Not IsDBNull(rsMastList1("SAdjQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("SAdjQty1").Value * -1, Company.SubUnitDecimal)
                                End If
                                rtst = rtst + 1
                                If Not IsDBNull(rsMastList1("SPenQty1").Value) Then
                                    SelectedColumns(rtst) = GetAdaptedValue(rsMastList1("SPenQty1").Value, Company.SubUnitDecimal)
                                End If
                                rtst = rtst + 1
                            End If
                            Dim itemx1 As System.Windows.Forms.ListViewItem
                            itemx1 = New System.Windows.Forms.ListViewItem(SelectedColumns)
                            ' Blue marks job-work rows apart from the black or red parent rows.
                            itemx1.ForeColor = Color.Blue

                            ' The JobWork Tag carries the voucher code, voucher type and the
                            ' series code taken from tran1.
                            itemx1.Tag = "JobWork;" & rsMastList1("vchcode").Value & ";" & rsMastList1("vchtype").Value & ";" & rsMastList1("scode").Value & ";"
                            MastList.Items.Add(itemx1)
                            rsMastList1.MoveNext()
                        End While
                    End If
                End If
                ' Advances the outer recordset even when the row was filtered out, so the loop
                ' always ends.
                rsMastList.MoveNext()
            End While
        ElseIf ReportFilters(24) = "Voucher Wise" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("WO. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Process Bom", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Item To Be Produce", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            ' Called, as in the detailed layout, only after all six columns exist.
            AddRowSelectedColumn("TrackingnoParameterwiseStatement", MastList)
            Dim SelectedColumns(40) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Builds the parameter conditions and Lbl_Header3 exactly as the detailed layout does.
            Dim Addstring As String = " "
            Lbl_Header3.Text = ""
            If ReportFilters(14) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine1 = 0 Then
                    Addstring = Addstring & " and para1 = '" & Replace(CStr(ReportFilters(15)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P1" & " : " & ReportFilters(15) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(15), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 1, 0, ParaGrpCode)
                    Addstring = Addstring & " and para1 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P1" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            If ReportFilters(16) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine2 = 0 Then
                    Addstring = Addstring & " and para2 = '" & Replace(CStr(ReportFilters(17)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P2" & " : " & ReportFilters(17) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(17), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 2, 0, ParaGrpCode)
                    Addstring = Addstring & " and para2 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P2" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            If ReportFilters(18) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine3 = 0 Then
                    Addstring = Addstring & " and para3 = '" & Replace(CStr(ReportFilters(19)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P3" & " : " & ReportFilters(19) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(19), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 3, 0, ParaGrpCode)
                    Addstring = Addstring & " and para3 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P3" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            If ReportFilters(20) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine4 = 0 Then
                    Addstring = Addstring & " and para4 = '" & Replace(CStr(ReportFilters(21)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P4" & " : " & ReportFilters(21) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(21), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 4, 0, ParaGrpCode)
                    Addstring = Addstring & " and para4 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P4" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            If ReportFilters(22) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine5 = 0 Then
                    Addstring = Addstring & " and para5 = '" & Replace(CStr(ReportFilters(23)), "'", "''") & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P5" & " : " & ReportFilters(23) & ","
                Else
                    Dim Sptdata() As String = Split(ReportFilters(23), "Æ")
                    Dim ParaGrpCode As Long
                    If Trim(Sptdata(1)) = "Default" Then
                        ParaGrpCode = -1
                    Else
                        ParaGrpCode = MasterData.MasterName2Code(Trim(Sptdata(1)), 5, 0)
                    End If
                    Dim vItemCode As String = "@#@#@#" & MasterData.MasterParaName2Code(Trim(Sptdata(0)), 5, 0, ParaGrpCode)
                    Addstring = Addstring & " and para5 = '" & vItemCode & "' "
                    Lbl_Header3.Text = Lbl_Header3.Text & "P5" & " : " & Trim(Sptdata(0)) & ","
                End If
            End If
            ' The date header uses the same rule as the detailed layout.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_E Then
                Lbl_Header2.Text = "From : " & DateFormatConversionE_B(ReportFilters(6)) & " To : " & DateFormatConversionE_B(ReportFilters(7))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            End If
            If ReportFilters(0) = "SELECTED" Then
                Lbl_Header4.Text = "Selected Items"
            End If
            If ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Item GROUP" & " : " & ReportFilters(1)
            End If
            If ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name" & " : " & ReportFilters(2)
            End If
            If ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category" & " : " & ReportFilters(2)
            End If
            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All Process"
            End If
            If ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "Process GROUP" & " : " & ReportFilters(4)
            End If
            If ReportFilters(3) = "ONE" Then
                Lbl_Header5.Text = "Process Name" & " : " & ReportFilters(5)
            End If
            Dim query As String
            ' distinct gives one row per voucher, even though vchitemref holds many rows per
            ' voucher. From the voucher's tran1 row, v35 names the process BOM, v36 gives the
            ' quantity and v37 names the unit. The item to produce is the master whose code sits
            ' in the BOM master's V1.
            query = "select distinct vchcode,dated,vchno,vchtype"
            query = query & ",(select name from master1 where code in (select v35 from tran1 where vchcode=vchitemref.vchcode)) as ProcessBom"
            query = query & ",(select v36 from tran1 where vchcode=vchitemref.vchcode) as Qty"
            query = query & ",(select name from master1 where code in (select v37 from tran1 where vchcode=vchitemref.vchcode)) as Unit"
            query = query & ",(select name from master1 where code in (select V1 from master1 where code in (select v35 from tran1 where vchcode=vchitemref.vchcode))) as ItmToProduce"
            ' Only vchtype 30 and method 1 rows are searched, plus the parameter conditions. The
            ' date, voucher, process and item conditions below are the same as in the detailed
            ' query.
            query = query & " from vchitemref where vchtype=30 and method=1 " & Addstring & " "
            query = query & "  and dated >= " & GetSeprated_Date(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & GetSeprated_Date(CDate(ReportFilters(7)), 0, False) & "  "
            If ReportFilters(12) = "Y" Then
                query = query & " and ltrim(vchno) = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
            End If
            If ReportFilters(3) = "ALL" Then
                query = query & ""
            End If
            If ReportFilters(3) = "GROUP" Then
                query = query & " and v4 in (select code from master1 as m where m.parentgrp=" & MasterData.MasterName2Code(ReportFilters(4), 207, 0) & ")"
            End If
            If ReportFilters(3) = "ONE" Then
                query = query & " and v4 = " & MasterData.MasterName2Code(ReportFilters(5), 206, 0) & ""
            End If
            If ReportFilters(0) = "ALL" Then
                query = query & ""
            End If
            If ReportFilters(0) = "GROUP" Then
                ' Appending -1 closes the IN list after whatever MakeGroupCode returns, as in the
                ' detailed query.
                query = query & "    and  itemcode in (select code from master1 where parentgrp in (" & MakeGroupCode(ReportFilters(1)) & "-1))"
            End If
            If ReportFilters(0) = "ONE" Then
                query = query & "      and  itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
            End If
            ' TempSelectedItem must already hold a comma-separated list of item codes.
            If ReportFilters(0) = "SELECTED" Then
                query = query & " and  itemcode in ( " & AppGlobals.TempSelectedItem & ") "
            End If
            If ReportFilters(0) = "CATEGORY" Then
                query = query & " and  itemcode in (select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
            End If
            ' Sorted by date, then voucher number, then voucher code.
            query = query & " order by dated,vchno,vchcode"
            Dim rsMastList As New ADODB.Recordset
            rsMastList = QueryExecutor.RunSqlQueryReturn(query, 1)
            tCnt = 1
            While rsMastList.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                PrgressBar.Value = (tCnt / rsMastList.RecordCount) * 100
                tCnt = tCnt + 1
                Dim Sl As Integer = 0
                Do
                    SelectedColumns(Sl) = ""
                    Sl = Sl + 1
                Loop Until Sl > 39
                ' Formats the row's date the same way as the header.
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_E Then
                    SelectedColumns(0) = DateFormatConversionE_B(rsMastList("dated").Value)
                Else
                    SelectedColumns(0) = Format(rsMastList("dated").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(rsMastList("vchno").Value) Then
                    ' The voucher number is trimmed for display, and again when it is stored in
                    ' the Tag.
                    SelectedColumns(1) = Trim(rsMastList("vchno").Value)
                End If
                If Not IsDBNull(rsMastList("ProcessBom").Value) Then
                    SelectedColumns(2) = rsMastList("ProcessBom").Value
                End If
                If Not IsDBNull(rsMastList("ItmToProduce").Value) Then
                    SelectedColumns(3) = rsMastList("ItmToProduce").Value
                End If
                If Not IsDBNull(rsMastList("Unit").Value) Then
                    SelectedColumns(4) = rsMastList("Unit").Value
                End If
                If Not IsDBNull(rsMastList("Qty").Value) Then
                    ' The quantity is rounded with the main-unit decimal setting.
                    SelectedColumns(5) = GetAdaptedValue(rsMastList("Qty").Value, Company.QtyDecimal)
                End If
                Dim itemx As System.Windows.Forms.ListViewItem
                itemx = New System.Windows.Forms.ListViewItem(SelectedColumns)
                ' The Tag rebuilds a filter list for the detailed layout. After the leading name,
                ' field k+1 holds ReportFilters(k) for k from 0 to 11. Next come the voucher
                ' filter turned on with this voucher number, all five parameter filters off with
                ' empty values, the layout "Detailed" and the current job-work flag. Splitting on
                ' semicolons thus gives ReportFilters positions shifted by one.
                itemx.Tag = "TrackingnoParameterwiseStatement" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                itemx.Tag = itemx.Tag & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";"
                itemx.Tag = itemx.Tag & "Y;" & Trim(rsMastList("vchno").Value) & ";"
                itemx.Tag = itemx.Tag & "N" & ";" & "" & ";" & "N" & ";" & "" & ";" & "N" & ";" & "" & ";" & "N" & ";" & "" & ";" & "N" & ";" & "" & ";"
                itemx.Tag = itemx.Tag & "Detailed;" & ReportFilters(25) & ";"
                MastList.Items.Add(itemx)
                rsMastList.MoveNext()
            End While
        End If
        ' Every completed run ends by raising both flags and hiding the bar, the same state the
        ' stop path at the top leaves behind.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Processes pending window messages so the hidden progress bar and the filled list are
        ' drawn before control returns.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Trims the column name, doubles any closing bracket and wraps the result in square brackets.
    ''' Example: Alias gives [Alias], and a]b gives [a]]b]. The result is placed in the SQL as a
    ''' column identifier of master1.
    ''' </summary>
    Private Shared Function QuoteItemNameColumn(ByVal columnName As String) As String
        Return "[" & Replace(Trim(columnName), "]", "]]") & "]"
    End Function

End Class
