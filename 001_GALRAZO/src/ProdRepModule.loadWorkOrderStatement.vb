' Builds a work-order statement in a ListView from the filter slots in ReportFilters. It lays out
' the columns, builds one SQL query over vchitemref and writes one row per matching work-order
' line, with generated, consumed, cleared and pending quantities in the chosen units. When
' adjustment detail is on, each row is followed by red child rows, one per clearing voucher, read
' by a second query for that row. The column builder and the row builder stay in step by repeating
' the same filter tests in the same order. The running index k names the current column and also
' addresses the footer totals in Throw_Total_Footer. AppGlobals.reportAbort and
' AppGlobals.tmpentercnt are shared flags: the method sets both when a run finishes or a stop is
' requested, and it stops between rows once reportAbort is set.
Imports System.Management
Imports System.Data.OleDb
Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class ProdRepModule


    ''' <summary>
    ''' Works as a toggle. With the refresh box checked and ReportReload already True, it only
    ''' raises the stop flags; otherwise it rebuilds the list and sets ReportReload to True.
    ''' ReportFilters is read by fixed slot: 0 item scope, 1 group name, 2 item or category name, 3
    ''' process scope, 4 and 5 process group and name, 6 and 7 the inclusive date range, 8 the item
    ''' name column, 9 unit mode, 10 adjustment detail, 12 parameter columns, 13 pending-only, 14 to
    ''' 17 optional columns, 18 to 27 parameter filters, 28 direction.
    ''' </summary>
    Public Sub loadWorkOrderStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the company date type equals this constant, dates are shown through as_DvpToOth;
        ' otherwise they are formatted dd-MM-yyyy. The From/To header, the parent row dates and
        ' the child row dates all use this same test.
        Const OtherCalendar As String = CompanyDateTypeAD
        ' Holds the parameter count SrNo and the captions for the chosen item group. SrNo values 1
        ' to 5 decide how many P columns and cells appear; any other value adds none in both the
        ' column builder and the row builder, so the two still agree.
        Dim tempConfigParameter As ConfigurationInfo.udtInvParameterSetting
        ' One-based counter of records read, used only to drive the progress bar.
        Dim tmprowcnt As Long

        ' Stop branch: nothing is cleared or queried. Both shared flags are raised and the bar is
        ' hidden. ReportReload is left True, so repeated calls with the box checked keep landing
        ' here until the box is cleared.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run before returning, so the hidden progress bar is
            ' repainted at once.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before any work so that the next call made with the refresh box checked takes
            ' the stop branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Work Order Statement"

            ' Items and columns are both dropped because the column set depends on this run's
            ' filters. Columns left over from an earlier run would shift every index k used below,
            ' and Columns.Count for the last column.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before any footer total is added, so Throw_Total_Footer and the header and
            ' footer labels start from the state this call leaves, not from the previous run's
            ' sums.
            Call blankValue2HeadFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim udtMasterItemGrp As MasterConfig.udtMasterItemGrp
            ' -1 selects the default parameter configuration. It is kept for ALL, SELECTED and
            ' CATEGORY, and whenever the group found for GROUP or ONE uses the default parameter
            ' set.
            Dim MasterItemGrpCode As Long = -1

            If ReportFilters.Item(0) = "ONE" Then
                ' For a single item, the code of the item's parent group is used, so the parameter
                ' captions follow the group that item belongs to.
                MasterItemGrpCode = as_MasterCache.MasterCode2ParGrpCode(as_MasterCache.MasterName2Code(ReportFilters.Item(2), eMasterType.Items, 0))
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' For a group scope, the group named in slot 1 is used directly.
                MasterItemGrpCode = as_MasterCache.MasterName2Code(ReportFilters.Item(1), eMasterType.ItemGroup, 0)
            End If

            ' Loaded even when the code is still -1. Only its ParameterConfigType is read here, to
            ' decide whether a group-specific configuration applies.
            udtMasterItemGrp = as_CoreInitiate.LoadItemGrpMaster(MasterItemGrpCode)

            If udtMasterItemGrp.ParameterConfigType = MasterConfig.ParameterConfigurationType.DefaultParameter Then
                ' A group that uses the default parameter set falls back to -1, so it shares the
                ' default captions.
                MasterItemGrpCode = -1
            End If

            ' Runs after the group check, so these three scopes use the default configuration
            ' whatever the lookup above returned.
            If ReportFilters.Item(0) = "ALL" Or ReportFilters.Item(0) = "SELECTED" Or ReportFilters.Item(0) = "CATEGORY" Then
                MasterItemGrpCode = -1
            End If
            ' The code chosen above picks the captions and the count. Slot 0 ONE, for an item
            ' whose group has its own configuration, loads that group's set; ALL always loads the
            ' -1 set.
            tempConfigParameter = as_ParaConfig.LoadConfigParameter(MasterItemGrpCode)


            ' Column order here is the contract for the row builder further down. Every optional
            ' column is added under the same filter tests, in the same order, that later advance
            ' k. Changing one side without the other misplaces every later cell and footer total.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Job Card No.", 100, HorizontalAlignment.Left)
            ' Slot 17 Y adds a tracking column filled from T1.
            If ReportFilters.Item(17) = "Y" Then
                MastList.Columns.Add("Tracking No", 100, HorizontalAlignment.Left)
            End If
            ' Slots 14 and 15 share one column. Both Y gives a combined column, a single Y gives a
            ' single column, and both N or any other value adds no column; the row builder then
            ' skips that k step too.
            If ReportFilters.Item(14) = "Y" And ReportFilters.Item(15) = "Y" Then
                MastList.Columns.Add("Process/Work Area", 200, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(14) = "Y" And ReportFilters.Item(15) = "N" Then
                MastList.Columns.Add("Process", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(14) = "N" And ReportFilters.Item(15) = "Y" Then
                MastList.Columns.Add("Work Area", 100, HorizontalAlignment.Left)
            End If
            ' Slot 16 Y adds an MC column here and an MC Stock column inside each unit block
            ' below.
            If ReportFilters.Item(16) = "Y" Then
                MastList.Columns.Add("MC", 150, HorizontalAlignment.Left)
            End If

            ' The item column is always present. Its text comes from the master1 column named in
            ' slot 8.
            MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)

            ' Parameter headers take their captions from tempConfigParameter. With SrNo 3 the
            ' headers are P1, P2 and P3, each followed by its caption in brackets.
            If ReportFilters.Item(12) = "Y" Then
                If tempConfigParameter.SrNo = 1 Then
                    MastList.Columns.Add("P1(" & tempConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                ElseIf tempConfigParameter.SrNo = 2 Then
                    MastList.Columns.Add("P1(" & tempConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & tempConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                ElseIf tempConfigParameter.SrNo = 3 Then
                    MastList.Columns.Add("P1(" & tempConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & tempConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & tempConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                ElseIf tempConfigParameter.SrNo = 4 Then
                    MastList.Columns.Add("P1(" & tempConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & tempConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & tempConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & tempConfigParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                ElseIf tempConfigParameter.SrNo = 5 Then
                    MastList.Columns.Add("P1(" & tempConfigParameter.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & tempConfigParameter.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & tempConfigParameter.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & tempConfigParameter.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & tempConfigParameter.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                End If
            End If

            ' All adds the main, alt and sub blocks whatever InventorySettings.AltUnit and SubUnit say;
            ' Both adds alt and sub only when those settings are on. Main, Alternate and Sub fall
            ' to Else and get one Unit block. Slot 9 must be one of these five values, the only
            ' ones the row builder handles.
            If ReportFilters.Item(9) = "All" Then
                ' Each unit block is the unit name, an optional MC Stock, then Generated,
                ' Consumed, Cleared and Pending. That is six columns with slot 16 Y and five
                ' without, so All with MC takes 18 columns.
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                If ReportFilters.Item(16) = "Y" Then
                    MastList.Columns.Add("MC Stock", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                ' The alt and sub blocks repeat the main layout; only the row builder's fields and
                ' decimal settings differ.
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                If ReportFilters.Item(16) = "Y" Then
                    MastList.Columns.Add("MC Stock", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                If ReportFilters.Item(16) = "Y" Then
                    MastList.Columns.Add("MC Stock", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(9) = "Both" Then
                ' Both always starts with the main block.
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                If ReportFilters.Item(16) = "Y" Then
                    MastList.Columns.Add("MC Stock", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                ' The alt and sub blocks appear only when the inventory settings enable those
                ' units. The row builder tests the same two flags, so the cells stay aligned.
                If InventorySettings.AltUnit = True Then
                    MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                    If ReportFilters.Item(16) = "Y" Then
                        MastList.Columns.Add("MC Stock", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
                If InventorySettings.SubUnit = True Then
                    MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                    If ReportFilters.Item(16) = "Y" Then
                        MastList.Columns.Add("MC Stock", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Main, Alternate and Sub share this single block; the header reads just Unit
                ' whichever of them is chosen.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                If ReportFilters.Item(16) = "Y" Then
                    MastList.Columns.Add("MC Stock", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If
            ' Adjustment columns stay blank on work-order rows and are filled only by the red
            ' child rows. The quantity columns per unit mode mirror the unit blocks: three for
            ' All, one to three for Both, one otherwise.
            If ReportFilters.Item(10) = "Y" Then
                ' Date and Adj. By come first, so the child rows can write them right after the
                ' unit blocks.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                If ReportFilters.Item(9) = "All" Then
                    MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(9) = "Both" Then
                    MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                    If InventorySettings.AltUnit = True Then
                        MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                    End If
                    If InventorySettings.SubUnit = True Then
                        MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                    End If
                Else
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Always the last column. The row builder writes it by jumping k to Columns.Count - 1
            ' rather than counting. The widest layout has 6 leading columns, 5 parameters, 18 unit
            ' columns and 5 adjustment columns, 34 in all; with this one it is 35, within
            ' BuildValue's 41 slots.
            MastList.Columns.Add("Short Close Ref.", 100, HorizontalAlignment.Right)

            ' Called only once the column set is final for this run, with the report key.
            Call setListViewHeader("WorkOrderStatement", MastList)

            '**Setting Report Output Header line
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(9) & ""
            ' The date header uses the same calendar test as the rows. Slots 6 and 7 must be text
            ' that CDate can parse, because the same values are converted again for the query.
            If AppGlobals.Comp_CompanyDateType = OtherCalendar Then
                Lbl_Header3.Text = "From : " & as_DvpToOth(CDate(ReportFilters.Item(6))) & " To : " & as_DvpToOth(CDate(ReportFilters.Item(7)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
            End If
            ' The item-scope header is built from the same slots the query uses. At most one of
            ' these tests can match; if slot 0 holds none of them, Lbl_Header4 keeps what
            ' blankValue2HeadFoot left.
            If ReportFilters.Item(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            End If
            If ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = "Item GROUP : " & ReportFilters.Item(1)
            End If
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            End If
            If ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters.Item(2)
            End If
            If ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header4.Text = "Selected Items"
            End If
            ' The process-scope header works the same way for slot 3. A value other than the three
            ' listed adds no header, but the query below treats it as ONE.
            If ReportFilters.Item(3) = "ALL" Then
                Lbl_Header5.Text = "All Process"
            End If
            If ReportFilters.Item(3) = "GROUP" Then
                Lbl_Header5.Text = "Process GROUP : " & ReportFilters.Item(4)
            End If
            If ReportFilters.Item(3) = "ONE" Then
                Lbl_Header5.Text = "Process Name : " & ReportFilters.Item(5)
            End If

            ' k is the running column index, shared by cell writing and the footer totals.
            ' BuildValue holds one row's cells, indexes 0 to 40.
            Dim k As Integer = 0
            Dim BuildValue(40) As String
            ' Collects extra ' and paraN = ...' conditions. It starts as a single space, so it can
            ' be appended to the query as is when no parameter filter is on.
            Dim lvstr As String = " "
            ' Each of the five parameter filters follows one pattern: flag slots 18, 20, 22, 24
            ' and 26 enable it, and the slot after each flag holds its value. A free-text
            ' parameter, one whose Predefine setting is NA, is compared as text with single quotes
            ' doubled, so 5'x becomes '5''x'.
            If ReportFilters.Item(18) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine1 = Predefined.NA Then
                    lvstr = lvstr & " and para1 = '" & Replace(CStr(ReportFilters.Item(19)), "'", "''") & "' "
                Else
                    Dim strArr() As String
                    ' A predefined value is expected as the parameter name and a group name joined
                    ' by Æ. Without the separator strArr has one element, and strArr(1) raises
                    ' IndexOutOfRangeException.
                    strArr = Split(CStr(ReportFilters.Item(19)), "Æ")
                    Dim Para1ParentGrpCode As Long
                    ' The group part 'Default', after trimming, maps to -1. Any other name is
                    ' resolved to an item-group code, which scopes the name lookup below.
                    If Trim(strArr(1)) = "Default" Then
                        Para1ParentGrpCode = -1
                    Else
                        Para1ParentGrpCode = as_MasterCache.MasterName2Code(Trim(strArr(1)), eMasterType.ItemGroup, 0)
                    End If
                    ' The value compared with para1 is the literal prefix followed by the code
                    ' that MasterParaName2Code returns for this name, parameter number 1 and
                    ' parent group.
                    Dim Pdgwpara1 = "@#@#@#" & as_MasterCache.MasterParaName2Code(Trim(strArr(0)), 1, 0, Para1ParentGrpCode)
                    lvstr = lvstr & " and para1 = '" & Pdgwpara1 & "' "
                End If
            End If
            ' Same pattern as para1, using slots 20 and 21, Predefine2 and parameter number 2.
            If ReportFilters.Item(20) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine2 = Predefined.NA Then
                    lvstr = lvstr & " and para2 = '" & Replace(CStr(ReportFilters.Item(21)), "'", "''") & "' "
                Else
                    Dim strArr() As String
                    strArr = Split(CStr(ReportFilters.Item(21)), "Æ")
                    Dim Para2ParentGrpCode As Long
                    If Trim(strArr(1)) = "Default" Then
                        Para2ParentGrpCode = -1
                    Else
                        Para2ParentGrpCode = as_MasterCache.MasterName2Code(Trim(strArr(1)), eMasterType.ItemGroup, 0)
                    End If
                    Dim Pdgwpara2 = "@#@#@#" & as_MasterCache.MasterParaName2Code(Trim(strArr(0)), 2, 0, Para2ParentGrpCode)
                    lvstr = lvstr & " and para2 = '" & Pdgwpara2 & "' "
                End If
            End If
            ' Same pattern, using slots 22 and 23, Predefine3 and parameter number 3.
            If ReportFilters.Item(22) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine3 = Predefined.NA Then
                    lvstr = lvstr & " and para3 = '" & Replace(CStr(ReportFilters.Item(23)), "'", "''") & "' "
                Else
                    Dim strArr() As String
                    strArr = Split(CStr(ReportFilters.Item(23)), "Æ")
                    Dim Para3ParentGrpCode As Long
                    If Trim(strArr(1)) = "Default" Then
                        Para3ParentGrpCode = -1
                    Else
                        Para3ParentGrpCode = as_MasterCache.MasterName2Code(Trim(strArr(1)), eMasterType.ItemGroup, 0)
                    End If
                    Dim Pdgwpara3 = "@#@#@#" & as_MasterCache.MasterParaName2Code(Trim(strArr(0)), 3, 0, Para3ParentGrpCode)
                    lvstr = lvstr & " and para3 = '" & Pdgwpara3 & "' "
                End If
            End If
            ' Same pattern, using slots 24 and 25, Predefine4 and parameter number 4.
            If ReportFilters.Item(24) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine4 = Predefined.NA Then
                    lvstr = lvstr & " and para4 = '" & Replace(CStr(ReportFilters.Item(25)), "'", "''") & "' "
                Else
                    Dim strArr() As String
                    strArr = Split(CStr(ReportFilters.Item(25)), "Æ")
                    Dim Para4ParentGrpCode As Long
                    If Trim(strArr(1)) = "Default" Then
                        Para4ParentGrpCode = -1
                    Else
                        Para4ParentGrpCode = as_MasterCache.MasterName2Code(Trim(strArr(1)), eMasterType.ItemGroup, 0)
                    End If
                    Dim Pdgwpara4 = "@#@#@#" & as_MasterCache.MasterParaName2Code(Trim(strArr(0)), 4, 0, Para4ParentGrpCode)
                    lvstr = lvstr & " and para4 = '" & Pdgwpara4 & "' "
                End If
            End If
            ' Same pattern, using slots 26 and 27, Predefine5 and parameter number 5. All enabled
            ' filters are joined with and, so a row must match every one.
            If ReportFilters.Item(26) = "Y" Then
                If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine5 = Predefined.NA Then
                    lvstr = lvstr & " and para5 = '" & Replace(CStr(ReportFilters.Item(27)), "'", "''") & "' "
                Else
                    Dim strArr() As String
                    strArr = Split(CStr(ReportFilters.Item(27)), "Æ")
                    Dim Para5ParentGrpCode As Long
                    If Trim(strArr(1)) = "Default" Then
                        Para5ParentGrpCode = -1
                    Else
                        Para5ParentGrpCode = as_MasterCache.MasterName2Code(Trim(strArr(1)), eMasterType.ItemGroup, 0)
                    End If
                    Dim Pdgwpara5 = "@#@#@#" & as_MasterCache.MasterParaName2Code(Trim(strArr(0)), 5, 0, Para5ParentGrpCode)
                    lvstr = lvstr & " and para5 = '" & Pdgwpara5 & "' "
                End If
            End If

            Dim Main_Querry As String

            ' One result row per vchitemref line. Correlated subqueries add names, unit names and
            ' per-reference sums without joins, so each line yields exactly one row whatever the
            ' lookups find; a missing lookup gives null, which the row builder shows as a blank
            ' cell.
            Main_Querry = " select refcode,vchcode,vchno,vchtype,dated,refno,para1,para2,para3,para4,para5,T1, "
            ' The series code feeds only the row Tag, together with vchcode and vchtype.
            Main_Querry = Main_Querry & " (select seriescode from tran1 where vchcode=vchitemref.vchcode) as scode,"
            ' Slot 8 chooses which master1 column supplies the item text. QuoteColumnName brackets
            ' it so that it is read as a column name.
            Main_Querry = Main_Querry & " itemcode,(select " & QuoteColumnName(CStr(ReportFilters.Item(8))) & " from master1 where code=vchitemref.itemcode) as IName,"

            Main_Querry = Main_Querry & " mccode,(select name from master1 where code=vchitemref.mccode) as MName,"

            Main_Querry = Main_Querry & " bincode,(select name from master1 where code=vchitemref.bincode) as BinName,"
            ' Unit names come from the item's master1 V1, V4 and V8 codes, for main, alt and sub
            ' in that order.
            Main_Querry = Main_Querry & " (select M1.name from master1 as M1 where M1.code=(select V1 from master1 where code=vchitemref.itemcode)) as MUnit,"
            Main_Querry = Main_Querry & " mainqty,"
            ' For each unit, AdjQty sums the lines of the same refcode that have method 2, and
            ' PendingQty sums every line of that refcode. If those lines carry mainqty 100, -30
            ' and -20, and the last two have method 2, MAdjQty is -50, shown as Cleared 50, and
            ' MPendingQty is 50.
            Main_Querry = Main_Querry & " (select sum(mainqty) from vchitemref as v1 where v1.refcode=vchitemref.refcode and method=2) as MAdjQty,"
            Main_Querry = Main_Querry & " (select sum(mainqty) from vchitemref as v1 where v1.refcode=vchitemref.refcode) as MPendingQty,"

            Main_Querry = Main_Querry & " (select M1.name from master1 as M1 where M1.code=(select V4 from master1 where code=vchitemref.itemcode)) as AUnit,"
            Main_Querry = Main_Querry & " altqty,"
            Main_Querry = Main_Querry & " (select sum(altqty) from vchitemref as v1 where v1.refcode=vchitemref.refcode and method=2) as AAdjQty,"
            Main_Querry = Main_Querry & " (select sum(altqty) from vchitemref as v1 where v1.refcode=vchitemref.refcode) as APendingQty,"

            Main_Querry = Main_Querry & " (select M1.name from master1 as M1 where M1.code=(select V8 from master1 where code=vchitemref.itemcode)) as SUnit,"
            Main_Querry = Main_Querry & " subqty,"
            Main_Querry = Main_Querry & " (select sum(subqty) from vchitemref as v1 where v1.refcode=vchitemref.refcode and method=2) as SAdjQty,"
            Main_Querry = Main_Querry & " (select sum(subqty) from vchitemref as v1 where v1.refcode=vchitemref.refcode) as SPendingQty,"

            ' v2, v3 and v4 are resolved to names. Only ProcessName is displayed; v5 and v6 are
            ' read raw by the row builder.
            Main_Querry = Main_Querry & " v2,(select name from master1 where code=vchitemref.v2) as WorkerName,"

            Main_Querry = Main_Querry & " v3,(select name from master1 where code=vchitemref.v3) as MachineName,"
            Main_Querry = Main_Querry & " v4,(select name from master1 where code=vchitemref.v4) as ProcessName,v5,v6"

            ' The latest stock-ledger balance for this item and MC on or before the To date; top 1
            ' with order by date desc picks the newest entry. The three aliases run the same
            ' subquery, so each unit block shows the same balance, formatted with that unit's
            ' decimal setting.
            Main_Querry = Main_Querry & ",(select top 1 BalQty from TB_StockLedger as v1 where   v1.Mastercode1=vchitemref.ItemCode and v1.Mastercode2=vchitemref.MCCode   " & _
                " and date <=  " & as_DvpToDbp(CDate(ReportFilters.Item(7)), 0, False) & " order by date desc ) as Mmcstock"

            Main_Querry = Main_Querry & ",(select top 1 BalQty from TB_StockLedger as v1 where   v1.Mastercode1=vchitemref.ItemCode and v1.Mastercode2=vchitemref.MCCode   " & _
                " and date <=  " & as_DvpToDbp(CDate(ReportFilters.Item(7)), 0, False) & " order by date desc ) as Amcstock"

            Main_Querry = Main_Querry & ",(select top 1 BalQty from TB_StockLedger as v1 where   v1.Mastercode1=vchitemref.ItemCode and v1.Mastercode2=vchitemref.MCCode   " & _
                " and date <=  " & as_DvpToDbp(CDate(ReportFilters.Item(7)), 0, False) & " order by date desc ) as Smcstock"

            ' Only lines of voucher type 30 with an empty t3 are read. The child query uses the
            ' same t3 test.
            Main_Querry = Main_Querry & " from vchitemref where vchtype=30 and t3='' "
            ' Slot 28 narrows by v6: Output keeps v6 = 1, Input keeps v6 = 2, and any other value
            ' keeps both. The row builder puts v6 = 1 quantities under Generated and v6 = 2
            ' quantities under Consumed.
            If ReportFilters.Item(28) = "Output" Then
                Main_Querry = Main_Querry & " and v6 = 1 "
            ElseIf ReportFilters.Item(28) = "Input" Then
                Main_Querry = Main_Querry & " and v6 = 2 "
            End If
            ' Both ends of the date range are inclusive. as_DvpToDbp produces the text placed into
            ' the query for each date.
            Main_Querry = Main_Querry & "  and dated >= " & as_DvpToDbp(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & as_DvpToDbp(CDate(ReportFilters.Item(7)), 0, False) & "  "

            ' Appended after the date range; when no parameter filter is on it adds only spaces.
            Main_Querry = Main_Querry & " " & lvstr

            ' Process scope filters v4. ALL adds nothing, and GROUP keeps processes whose
            ' parentgrp is the code of the slot 4 name. Any other value is treated as ONE and
            ' matches the code of the slot 5 name.
            If ReportFilters.Item(3) = "ALL" Then
                Main_Querry = Main_Querry & ""

            ElseIf ReportFilters.Item(3) = "GROUP" Then
                Main_Querry = Main_Querry & " and  v4 in (select code from master1 as m where m.parentgrp=" & as_MasterCache.MasterName2Code(ReportFilters.Item(4), eMasterType.Parameter1, 0) & ")"

            Else
                Main_Querry = Main_Querry & " and  v4 = " & as_MasterCache.MasterName2Code(ReportFilters.Item(5), eMasterType.Parameter2, 0) & ""
            End If

            If ReportFilters.Item(0) = "ALL" Then
                Main_Querry = Main_Querry & ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' SubMaster's result sits right before -1 inside the IN list, so it must be empty
                ' or end with a comma. '12,15,' gives in (12,15,-1), and an empty result gives in
                ' (-1), which matches nothing unless -1 is a parent code.
                Main_Querry = Main_Querry & " and  itemcode in (select code from master1 where parentgrp in (" & SubMaster(ReportFilters.Item(1)) & "-1))"
            ElseIf ReportFilters.Item(0) = "ONE" Then
                Main_Querry = Main_Querry & " and  itemcode = " & as_MasterCache.MasterName2Code(ReportFilters.Item(2), eMasterType.Items, 0) & ""
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedItem is inserted as it stands. It must hold a
                ' comma-separated list of item codes before this call.
                Main_Querry = Main_Querry & " and  itemcode in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                ' The category scope keeps items linked to the category code through
                ' mastercategory.
                Main_Querry = Main_Querry & " and  itemcode in(select mastercode from mastercategory where catecode in (" & as_MasterCache.MasterName2Code(ReportFilters.Item(2), eMasterType.ItemCategory, 0) & "))"
            End If

            ' Fixes the row order of the statement. Child rows are added right after their parent,
            ' so they follow this order too.
            Main_Querry = Main_Querry & " order by dated,vchno,vchcode,itemsrno"

            Dim MainTempRs As New ADODB.Recordset
            ' An empty result skips the loop entirely, so the progress division never runs with
            ' zero rows; only the end-of-run steps run and the list keeps its headers.
            MainTempRs = QueryExecutor.RunSqlQueryReturn(Main_Querry, 1)
            ' Starting at 1 means the first row already shows progress. With 4 rows the bar reads
            ' 25, 50, 75 and 100.
            tmprowcnt = 1
            Dim ChildTempRs As New ADODB.Recordset
            Dim ChildTempRs1 As New ADODB.Recordset
            Dim StrChile As String
            Dim EmptyLine As Boolean = False
            With MainTempRs
                Do While .EOF = False
                    ' Checked before each row. Once reportAbort is True the method returns at
                    ' once, keeping the rows already added and skipping the end-of-run steps.
                    ' Nothing in this method sets it to False, so it must be False when the loop
                    ' starts, or no row is shown.
                    If AppGlobals.reportAbort = True Then
                        Exit Sub
                    End If

                    ' The ratio is computed before the counter moves on, so the last of n rows
                    ' sets exactly 100.
                    PrgressBar.Value = (tmprowcnt / MainTempRs.RecordCount) * 100
                    tmprowcnt += 1

                    ' Every slot is cleared, not only those under current columns. Cells left
                    ' unwritten for this row, such as null fields or an unmatched v5, would
                    ' otherwise keep the previous row's text.
                    For i = 0 To UBound(BuildValue)
                        BuildValue(i) = ""
                    Next i

                    ' EmptyLine True means the row is shown. With slot 13 Pending, only rows whose
                    ' main-unit pending sum is above zero are shown; alt and sub pending are not
                    ' checked. CDbl here needs MPendingQty to be non-null.
                    If ReportFilters(13) <> "Pending" Then
                        EmptyLine = True
                    Else
                        If CDbl(.Fields("MPendingQty").Value) > 0 Then
                            EmptyLine = True
                        Else
                            EmptyLine = False
                        End If
                    End If

                    k = 0

                    If EmptyLine = False Then
                        ' Hidden rows jump to the MoveNext at recordsetnext before any cell or
                        ' footer total is written, so the footers sum only the rows shown. Their
                        ' adjustment child rows are skipped as well.
                        GoTo recordsetnext
                    End If

                    ' Cells are written in the order the columns were added. k advances once per
                    ' column even when the value is null, leaving that cell blank.
                    If IsDBNull(.Fields("dated").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = OtherCalendar Then
                            BuildValue(k) = as_DvpToOth(CDate(.Fields("dated").Value))
                        Else
                            BuildValue(k) = Format(.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                    End If
                    k = k + 1

                    If IsDBNull(.Fields("vchno").Value) = False Then
                        BuildValue(k) = Trim(.Fields("vchno").Value)
                    End If
                    k = k + 1

                    ' Index example: with slots 17 N, 14 Y, 15 N, 16 N and 12 N, and unit mode
                    ' Main, the cells land at Date 0, Job Card 1, Process 2, Item 3, Unit 4,
                    ' Generated 5, Consumed 6, Cleared 7 and Pending 8.
                    If ReportFilters.Item(17) = "Y" Then
                        If IsDBNull(.Fields("T1").Value) = False Then
                            BuildValue(k) = Trim(.Fields("T1").Value)

                        End If
                        k = k + 1
                    End If

                    ' v5 picks the work-area text: 1 In-House, 2 Out-House, 3 Open-Area. Any other
                    ' value adds nothing, so the combined cell shows only the process name. A null
                    ' process name with v5 = 2 gives ' / Out-House'.
                    If ReportFilters.Item(14) = "Y" And ReportFilters.Item(15) = "Y" Then
                        If IsDBNull(.Fields("ProcessName").Value) = False Then
                            BuildValue(k) = .Fields("ProcessName").Value
                        End If

                        If .Fields("v5").Value = 1 Then
                            BuildValue(k) = BuildValue(k) & " / In-House"
                        End If
                        If .Fields("v5").Value = 2 Then
                            BuildValue(k) = BuildValue(k) & " / Out-House"
                        End If
                        If .Fields("v5").Value = 3 Then
                            BuildValue(k) = BuildValue(k) & " / Open-Area"
                        End If
                        k = k + 1

                    ElseIf ReportFilters.Item(14) = "Y" And ReportFilters.Item(15) = "N" Then
                        If IsDBNull(.Fields("ProcessName").Value) = False Then
                            BuildValue(k) = .Fields("ProcessName").Value

                        End If
                        k = k + 1

                    ElseIf ReportFilters.Item(14) = "N" And ReportFilters.Item(15) = "Y" Then
                        ' Work area only: the same three v5 codes, written without the separator.
                        ' Other codes leave the cell blank.
                        If .Fields("v5").Value = 1 Then
                            BuildValue(k) = "In-House"
                        End If
                        If .Fields("v5").Value = 2 Then
                            BuildValue(k) = "Out-House"
                        End If
                        If .Fields("v5").Value = 3 Then
                            BuildValue(k) = "Open-Area"
                        End If
                        k = k + 1

                    End If

                    ' The MC name cell exists only under slot 16 Y, matching the MC column.
                    If ReportFilters.Item(16) = "Y" Then
                        If IsDBNull(.Fields("MName").Value) = False Then
                            BuildValue(k) = .Fields("MName").Value
                        End If
                        k = k + 1
                    End If

                    If IsDBNull(.Fields("IName").Value) = False Then
                        BuildValue(k) = .Fields("IName").Value
                    End If
                    k = k + 1

                    ' Parameter values are stored as codes, and MasterParameterCode2Name turns
                    ' each into its display name. The SrNo branch here must match the one used for
                    ' the columns, or the unit cells that follow shift.
                    If ReportFilters.Item(12) = "Y" Then
                        If tempConfigParameter.SrNo = 1 Then
                            If IsDBNull(.Fields("para1").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para1").Value)
                            End If
                            k = k + 1
                        ElseIf tempConfigParameter.SrNo = 2 Then
                            If IsDBNull(.Fields("para1").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para1").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para2").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para2").Value)
                            End If
                            k = k + 1
                        ElseIf tempConfigParameter.SrNo = 3 Then
                            If IsDBNull(.Fields("para1").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para1").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para2").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para2").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para3").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para3").Value)
                            End If
                            k = k + 1
                        ElseIf tempConfigParameter.SrNo = 4 Then
                            If IsDBNull(.Fields("para1").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para1").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para2").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para2").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para3").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para3").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para4").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para4").Value)
                            End If
                            k = k + 1
                        ElseIf tempConfigParameter.SrNo = 5 Then
                            If IsDBNull(.Fields("para1").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para1").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para2").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para2").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para3").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para3").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para4").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para4").Value)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("para5").Value) = False Then
                                BuildValue(k) = as_MasterCache.MasterParameterCode2Name(.Fields("para5").Value)
                            End If
                            k = k + 1
                        End If
                    End If

                    ' Unit mode All writes three blocks every time, matching the column builder.
                    ' Only in this mode are the MC Stock cells also added to the footer totals;
                    ' the other modes show them without totalling.
                    If ReportFilters.Item(9) = "All" Then
                        If IsDBNull(.Fields("MUnit").Value) = False Then
                            BuildValue(k) = .Fields("MUnit").Value
                        End If
                        k = k + 1

                        If ReportFilters.Item(16) = "Y" Then
                            If IsDBNull(.Fields("Mmcstock").Value) = False Then
                                ' Throw_Total_Footer is indexed by column, so k is both the cell
                                ' index and the footer slot; the array must be longer than the
                                ' last column index used.
                                BuildValue(k) = GTSTQ(CStr(.Fields("Mmcstock").Value), InventorySettings.QtyDecimal)
                                ' A blank or unset slot is first set to 0 so that CDbl never sees
                                ' an empty string; Trim and Len treat Nothing as empty. The sum is
                                ' stored back as text, rounded by RoundValue to 2 places, so after
                                ' cells 10.5 and 4.25 the slot holds 14.75.
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("Mmcstock").Value), 2)
                            Else
                                ' A null balance is shown as a formatted zero and is not added to
                                ' the footer.
                                BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.QtyDecimal)
                            End If
                            k = k + 1
                        End If

                        ' v6 decides which quantity column gets the value: 1 fills Generated and
                        ' leaves Consumed blank, 2 leaves Generated blank and fills Consumed. Each
                        ' branch advances k by two; the cells after this point line up with their
                        ' headers only when v6 is 1 or 2.
                        If .Fields("v6").Value = 1 Then
                            If IsDBNull(.Fields("mainqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("mainqty").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("mainqty").Value), 2)
                            End If
                            k = k + 1

                            BuildValue(k) = ""
                            k = k + 1

                        ElseIf .Fields("v6").Value = 2 Then

                            BuildValue(k) = ""
                            k = k + 1

                            If IsDBNull(.Fields("mainqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("mainqty").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("mainqty").Value), 2)
                            End If
                            k = k + 1
                        End If
                        ' Cleared is the method-2 sum with its sign flipped, so clearing lines
                        ' stored as negatives show as positives. MAdjQty -50 appears as 50 and
                        ' adds 50 to its footer.
                        If IsDBNull(.Fields("MAdjQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("MAdjQty").Value * -1), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("MAdjQty").Value * -1), 2)
                        End If
                        k = k + 1
                        ' Pending is shown as stored. With the lines from the example above, 100,
                        ' -30 and -20, it reads 50, which is also what the Pending filter tests.
                        If IsDBNull(.Fields("MPendingQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("MPendingQty").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("MPendingQty").Value), 2)
                        End If
                        k = k + 1

                        ' The alt block repeats the main layout with the A-prefixed fields and
                        ' AltQtyDecimal. Footer sums still round to 2 places whatever the display
                        ' decimals are.
                        If IsDBNull(.Fields("AUnit").Value) = False Then
                            BuildValue(k) = .Fields("AUnit").Value
                        End If
                        k = k + 1

                        If ReportFilters.Item(16) = "Y" Then
                            If IsDBNull(.Fields("Amcstock").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("Amcstock").Value), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("Amcstock").Value), 2)
                            Else
                                BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.AltQtyDecimal)
                            End If
                            k = k + 1
                        End If

                        If .Fields("v6").Value = 1 Then
                            If IsDBNull(.Fields("altqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("altqty").Value), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("altqty").Value), 2)
                            End If
                            k = k + 1

                            BuildValue(k) = ""
                            k = k + 1
                        ElseIf .Fields("v6").Value = 2 Then


                            BuildValue(k) = ""
                            k = k + 1

                            If IsDBNull(.Fields("altqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("altqty").Value), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("altqty").Value), 2)
                            End If
                            k = k + 1
                        End If

                        If IsDBNull(.Fields("AAdjQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("AAdjQty").Value * -1), InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("AAdjQty").Value * -1), 2)
                        End If
                        k = k + 1
                        If IsDBNull(.Fields("APendingQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("APendingQty").Value), InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("APendingQty").Value), 2)
                        End If
                        k = k + 1

                        ' The sub block repeats the layout with the S-prefixed fields and
                        ' SubUnitDecimal.
                        If IsDBNull(.Fields("SUnit").Value) = False Then
                            BuildValue(k) = .Fields("SUnit").Value
                        End If
                        k = k + 1

                        If ReportFilters.Item(16) = "Y" Then
                            If IsDBNull(.Fields("Smcstock").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("Smcstock").Value), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("Smcstock").Value), 2)
                            Else
                                BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.SubUnitDecimal)
                            End If
                            k = k + 1
                        End If


                        If .Fields("v6").Value = 1 Then
                            If IsDBNull(.Fields("subqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("subqty").Value), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("subqty").Value), 2)
                            End If
                            k = k + 1

                            BuildValue(k) = ""
                            k = k + 1

                        ElseIf .Fields("v6").Value = 2 Then

                            BuildValue(k) = ""
                            k = k + 1

                            If IsDBNull(.Fields("subqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("subqty").Value), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("subqty").Value), 2)
                            End If
                            k = k + 1
                        End If

                        If IsDBNull(.Fields("SAdjQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("SAdjQty").Value * -1), InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("SAdjQty").Value * -1), 2)
                        End If
                        k = k + 1

                        If IsDBNull(.Fields("SPendingQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("SPendingQty").Value), InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("SPendingQty").Value), 2)
                        End If
                        k = k + 1

                    ElseIf ReportFilters.Item(9) = "Both" Then


                        ' Both writes the main block always, then alt and sub only when
                        ' InventorySettings enables them, matching the column builder's tests.
                        If IsDBNull(.Fields("MUnit").Value) = False Then
                            BuildValue(k) = .Fields("MUnit").Value
                        End If
                        k = k + 1

                        ' Here MC Stock is formatted but not added to Throw_Total_Footer, unlike
                        ' in the All branch; the same holds for the Main, Alternate and Sub
                        ' branches.
                        If ReportFilters.Item(16) = "Y" Then
                            If IsDBNull(.Fields("Mmcstock").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("Mmcstock").Value), InventorySettings.QtyDecimal)
                            Else
                                BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.QtyDecimal)
                            End If
                            k = k + 1
                        End If

                        If .Fields("v6").Value = 1 Then
                            If IsDBNull(.Fields("mainqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("mainqty").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("mainqty").Value), 2)
                            End If
                            k = k + 1
                            BuildValue(k) = ""
                            k = k + 1
                        ElseIf .Fields("v6").Value = 2 Then
                            BuildValue(k) = ""
                            k = k + 1
                            If IsDBNull(.Fields("mainqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("mainqty").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("mainqty").Value), 2)
                            End If
                            k = k + 1
                        End If
                        If IsDBNull(.Fields("MAdjQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("MAdjQty").Value * -1), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("MAdjQty").Value * -1), 2)
                        End If
                        k = k + 1
                        If IsDBNull(.Fields("MPendingQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("MPendingQty").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("MPendingQty").Value), 2)
                        End If
                        k = k + 1
                        ' The same AltUnit test as the column builder; without it this row would
                        ' write cells under columns that do not exist.
                        If InventorySettings.AltUnit = True Then


                            If IsDBNull(.Fields("AUnit").Value) = False Then
                                BuildValue(k) = .Fields("AUnit").Value
                            End If
                            k = k + 1

                            If ReportFilters.Item(16) = "Y" Then
                                If IsDBNull(.Fields("Amcstock").Value) = False Then
                                    BuildValue(k) = GTSTQ(CStr(.Fields("Amcstock").Value), InventorySettings.AltQtyDecimal)
                                Else
                                    BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.AltQtyDecimal)
                                End If
                                k = k + 1
                            End If

                            If .Fields("v6").Value = 1 Then
                                If IsDBNull(.Fields("altqty").Value) = False Then
                                    BuildValue(k) = GTSTQ(CStr(.Fields("altqty").Value), InventorySettings.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                        Throw_Total_Footer(k) = 0
                                    End If
                                    Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("altqty").Value), 2)
                                End If
                                k = k + 1
                                BuildValue(k) = ""
                                k = k + 1
                            ElseIf .Fields("v6").Value = 2 Then
                                BuildValue(k) = ""
                                k = k + 1
                                If IsDBNull(.Fields("altqty").Value) = False Then
                                    BuildValue(k) = GTSTQ(CStr(.Fields("altqty").Value), InventorySettings.AltQtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                        Throw_Total_Footer(k) = 0
                                    End If
                                    Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("altqty").Value), 2)
                                End If
                                k = k + 1
                            End If
                            If IsDBNull(.Fields("AAdjQty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("AAdjQty").Value * -1), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("AAdjQty").Value * -1), 2)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("APendingQty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("APendingQty").Value), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("APendingQty").Value), 2)
                            End If
                            k = k + 1


                        End If
                        ' The same SubUnit test as the column builder.
                        If InventorySettings.SubUnit = True Then

                            If IsDBNull(.Fields("SUnit").Value) = False Then
                                BuildValue(k) = .Fields("SUnit").Value
                            End If
                            k = k + 1

                            If ReportFilters.Item(16) = "Y" Then
                                If IsDBNull(.Fields("Smcstock").Value) = False Then
                                    BuildValue(k) = GTSTQ(CStr(.Fields("Smcstock").Value), InventorySettings.SubUnitDecimal)
                                Else
                                    BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.SubUnitDecimal)
                                End If
                                k = k + 1
                            End If

                            If .Fields("v6").Value = 1 Then
                                If IsDBNull(.Fields("subqty").Value) = False Then
                                    BuildValue(k) = GTSTQ(CStr(.Fields("subqty").Value), InventorySettings.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                        Throw_Total_Footer(k) = 0
                                    End If
                                    Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("subqty").Value), 2)
                                End If
                                k = k + 1
                                BuildValue(k) = ""
                                k = k + 1
                            ElseIf .Fields("v6").Value = 2 Then
                                BuildValue(k) = ""
                                k = k + 1
                                If IsDBNull(.Fields("subqty").Value) = False Then
                                    BuildValue(k) = GTSTQ(CStr(.Fields("subqty").Value), InventorySettings.SubUnitDecimal)
                                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                        Throw_Total_Footer(k) = 0
                                    End If
                                    Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("subqty").Value), 2)
                                End If
                                k = k + 1
                            End If
                            If IsDBNull(.Fields("SAdjQty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("SAdjQty").Value * -1), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("SAdjQty").Value * -1), 2)
                            End If
                            k = k + 1
                            If IsDBNull(.Fields("SPendingQty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("SPendingQty").Value), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("SPendingQty").Value), 2)
                            End If
                            k = k + 1
                        End If

                    ElseIf ReportFilters.Item(9) = "Main" Then

                        ' Main, Alternate and Sub each fill the single Unit block with their own
                        ' fields and decimal setting. Only the slot 9 value, not the header text,
                        ' decides which fields are used.
                        If IsDBNull(.Fields("MUnit").Value) = False Then
                            BuildValue(k) = .Fields("MUnit").Value
                        End If
                        k = k + 1
                        If ReportFilters.Item(16) = "Y" Then
                            If IsDBNull(.Fields("Mmcstock").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("Mmcstock").Value), InventorySettings.QtyDecimal)
                            Else
                                BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.QtyDecimal)
                            End If
                            k = k + 1
                        End If



                        If .Fields("v6").Value = 1 Then
                            If IsDBNull(.Fields("mainqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("mainqty").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("mainqty").Value), 2)
                            End If
                            k = k + 1
                            BuildValue(k) = ""
                            k = k + 1
                        ElseIf .Fields("v6").Value = 2 Then
                            BuildValue(k) = ""
                            k = k + 1
                            If IsDBNull(.Fields("mainqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("mainqty").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("mainqty").Value), 2)
                            End If
                            k = k + 1
                        End If

                        If IsDBNull(.Fields("MAdjQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("MAdjQty").Value * -1), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("MAdjQty").Value * -1), 2)
                        End If
                        k = k + 1
                        If IsDBNull(.Fields("MPendingQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("MPendingQty").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("MPendingQty").Value), 2)
                        End If
                        k = k + 1

                    ElseIf ReportFilters.Item(9) = "Alternate" Then


                        ' Alternate mode reads the A-prefixed fields with AltQtyDecimal.
                        If IsDBNull(.Fields("AUnit").Value) = False Then
                            BuildValue(k) = .Fields("AUnit").Value
                        End If
                        k = k + 1
                        If ReportFilters.Item(16) = "Y" Then
                            If IsDBNull(.Fields("Amcstock").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("Amcstock").Value), InventorySettings.AltQtyDecimal)
                            Else
                                BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.AltQtyDecimal)
                            End If
                            k = k + 1
                        End If

                        If .Fields("v6").Value = 1 Then
                            If IsDBNull(.Fields("altqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("altqty").Value), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("altqty").Value), 2)
                            End If
                            k = k + 1
                            BuildValue(k) = ""
                            k = k + 1
                        ElseIf .Fields("v6").Value = 2 Then
                            BuildValue(k) = ""
                            k = k + 1
                            If IsDBNull(.Fields("altqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("altqty").Value), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("altqty").Value), 2)
                            End If
                            k = k + 1
                        End If

                        If IsDBNull(.Fields("AAdjQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("AAdjQty").Value * -1), InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("AAdjQty").Value * -1), 2)
                        End If
                        k = k + 1
                        If IsDBNull(.Fields("APendingQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("APendingQty").Value), InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("APendingQty").Value), 2)
                        End If
                        k = k + 1


                    ElseIf ReportFilters.Item(9) = "Sub" Then
                        ' Sub mode reads the S-prefixed fields with SubUnitDecimal.
                        If IsDBNull(.Fields("SUnit").Value) = False Then
                            BuildValue(k) = .Fields("SUnit").Value
                        End If
                        k = k + 1
                        If ReportFilters.Item(16) = "Y" Then
                            If IsDBNull(.Fields("Smcstock").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("Smcstock").Value), InventorySettings.SubUnitDecimal)
                            Else
                                BuildValue(k) = GTSTQ(CStr("0"), InventorySettings.SubUnitDecimal)
                            End If
                            k = k + 1
                        End If


                        If .Fields("v6").Value = 1 Then
                            If IsDBNull(.Fields("subqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("subqty").Value), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("subqty").Value), 2)
                            End If
                            k = k + 1
                            BuildValue(k) = ""
                            k = k + 1
                        ElseIf .Fields("v6").Value = 2 Then
                            BuildValue(k) = ""
                            k = k + 1
                            If IsDBNull(.Fields("subqty").Value) = False Then
                                BuildValue(k) = GTSTQ(CStr(.Fields("subqty").Value), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                    Throw_Total_Footer(k) = 0
                                End If
                                Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("subqty").Value), 2)
                            End If
                            k = k + 1
                        End If

                        If IsDBNull(.Fields("SAdjQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("SAdjQty").Value * -1), InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("SAdjQty").Value * -1), 2)
                        End If
                        k = k + 1
                        If IsDBNull(.Fields("SPendingQty").Value) = False Then
                            BuildValue(k) = GTSTQ(CStr(.Fields("SPendingQty").Value), InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                Throw_Total_Footer(k) = 0
                            End If
                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(.Fields("SPendingQty").Value), 2)
                        End If
                        k = k + 1

                    End If

                    ' A VB local declared inside a loop keeps its value from the previous pass, so
                    ' the explicit reset below is what stops one row's manual-clear total from
                    ' leaking into the next.
                    Dim tmpbaladjqty As Double

                    tmpbaladjqty = 0
                    ' Sums the main-unit quantities of this refcode entered with method 2 and
                    ' narration 'Manual Clear'. The sign is flipped for display, so -12 shows as
                    ' 12. The refcode value is placed into the SQL directly.
                    StrChile = "select sum(MainQty) as A1 from vchitemref where refcode = " & .Fields("refcode").Value & " and method=2  and Narration = 'Manual Clear'"
                    ChildTempRs1 = QueryExecutor.RunSqlQueryReturn(StrChile, 1)
                    ' An aggregate query returns one row even when nothing matches. A1 is then
                    ' null, and tmpbaladjqty stays 0.
                    If ChildTempRs1.RecordCount > 0 Then
                        If IsDBNull(ChildTempRs1.Fields("A1").Value) = False Then
                            tmpbaladjqty = ChildTempRs1.Fields("A1").Value * -1
                        End If
                    End If

                    ' Jumps to the last column, Short Close Ref., wherever k ended, so any
                    ' adjustment columns in between stay blank on this row. The value uses the
                    ' main-unit decimals in every unit mode.
                    k = MastList.Columns.Count - 1
                    If tmpbaladjqty <> 0 Then
                        BuildValue(k) = GTSTQ(CStr(tmpbaladjqty), InventorySettings.QtyDecimal)
                        k = k + 1
                    Else

                        ' Zero is written as a formatted 0 rather than left blank, so every
                        ' work-order row has a value in this column.
                        BuildValue(k) = GTSTQ(CStr(0), InventorySettings.QtyDecimal)
                        k = k + 1
                    End If

                    ' The ListViewItem takes the first string as its text and the rest as
                    ' subitems. Later changes to BuildValue's elements do not alter it, so the
                    ' array can be reused for the child rows. The Tag packs vchcode, vchtype and
                    ' series code, each followed by a semicolon.
                    Dim ChildItm As New ListViewItem(BuildValue)
                    ChildItm.Tag = .Fields("vchcode").Value & ";" & .Fields("vchtype").Value & ";" & .Fields("scode").Value & ";"
                    MastList.Items.Add(ChildItm)
                    ' Adjustment detail: for each shown work-order row, a second query lists its
                    ' method-2 clearing lines. Each one is added as a red row directly under the
                    ' parent.
                    If ReportFilters.Item(10) = "Y" Then
                        StrChile = "select dated,vchcode,vchtype,vchno,"
                        StrChile = StrChile & "(select seriescode from tran1 where vchcode=vchitemref.vchcode) as scode,"
                        ' The per-voucher sums are limited to the same refcode and the listed
                        ' line's vchcode. Each child row therefore shows the total cleared by that
                        ' voucher against this work order, for main, alt and sub.
                        StrChile = StrChile & "(select sum(mainqty) from vchitemref as v1 where v1.refcode=" & .Fields("refcode").Value & " and v1.vchcode=vchitemref.vchcode and method=2) as MAdjQty,"
                        StrChile = StrChile & "(select sum(altqty) from vchitemref as v1 where v1.refcode=" & .Fields("refcode").Value & " and v1.vchcode=vchitemref.vchcode and method=2) as AAdjQty,"
                        StrChile = StrChile & "(select sum(subqty) from vchitemref as v1 where v1.refcode=" & .Fields("refcode").Value & " and v1.vchcode=vchitemref.vchcode and method=2) as SAdjQty"
                        ' The parent's refcode is concatenated directly. The t3 test matches the
                        ' parent query, and the order matches the parent sort by date and voucher
                        ' number.
                        StrChile = StrChile & " from vchitemref where refcode=" & .Fields("refcode").Value & " and t3='' and method=2   order by dated,vchno,vchcode "

                        ChildTempRs = QueryExecutor.RunSqlQueryReturn(StrChile, 1)

                        ' Inside this With block, .Fields and .MoveNext refer to ChildTempRs, not
                        ' to the outer recordset; the outer ones apply again after End With.
                        With ChildTempRs
                            Do While .EOF = False

                                ' Child rows reuse BuildValue, so it is cleared again. Short Close
                                ' Ref. therefore stays blank on child rows.
                                For i = 0 To UBound(BuildValue)
                                    BuildValue(i) = ""
                                Next i

                                ' The leading and unit-block cells are skipped with blanks in
                                ' exactly the column builder's order, so Date and Adj. By land
                                ' under the adjustment columns. Any change to the column layout
                                ' has to be copied here as well.
                                k = 0

                                BuildValue(k) = ""
                                k = k + 1

                                BuildValue(k) = ""
                                k = k + 1

                                If ReportFilters.Item(17) = "Y" Then
                                    BuildValue(k) = ""
                                    k = k + 1
                                End If

                                If ReportFilters.Item(14) = "Y" And ReportFilters.Item(15) = "Y" Then


                                    BuildValue(k) = ""
                                    k = k + 1

                                ElseIf ReportFilters.Item(14) = "Y" And ReportFilters.Item(15) = "N" Then

                                    BuildValue(k) = ""
                                    k = k + 1
                                ElseIf ReportFilters.Item(14) = "N" And ReportFilters.Item(15) = "Y" Then

                                    BuildValue(k) = ""
                                    k = k + 1

                                End If

                                If ReportFilters.Item(16) = "Y" Then
                                    BuildValue(k) = ""
                                    k = k + 1
                                End If

                                BuildValue(k) = ""
                                k = k + 1

                                ' The parameter cells are skipped by the same SrNo branches as the
                                ' columns.
                                If ReportFilters.Item(12) = "Y" Then
                                    If tempConfigParameter.SrNo = 1 Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                    ElseIf tempConfigParameter.SrNo = 2 Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                    ElseIf tempConfigParameter.SrNo = 3 Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                    ElseIf tempConfigParameter.SrNo = 4 Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                    ElseIf tempConfigParameter.SrNo = 5 Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If
                                End If


                                ' The unit-block skips mirror the column builder: three blocks for
                                ' All, alt and sub under the inventory settings for Both, one
                                ' block otherwise.
                                If ReportFilters.Item(9) = "All" Then

                                    BuildValue(k) = ""
                                    k = k + 1

                                    If ReportFilters.Item(16) = "Y" Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1


                                    If ReportFilters.Item(16) = "Y" Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    If ReportFilters.Item(16) = "Y" Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                ElseIf ReportFilters.Item(9) = "Both" Then

                                    BuildValue(k) = ""
                                    k = k + 1

                                    If ReportFilters.Item(16) = "Y" Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If


                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    If InventorySettings.AltUnit = True Then

                                        BuildValue(k) = ""
                                        k = k + 1

                                        If ReportFilters.Item(16) = "Y" Then
                                            BuildValue(k) = ""
                                            k = k + 1
                                        End If

                                        BuildValue(k) = ""
                                        k = k + 1

                                        BuildValue(k) = ""
                                        k = k + 1

                                        BuildValue(k) = ""
                                        k = k + 1

                                        BuildValue(k) = ""
                                        k = k + 1

                                    End If
                                    If InventorySettings.SubUnit = True Then


                                        BuildValue(k) = ""
                                        k = k + 1

                                        If ReportFilters.Item(16) = "Y" Then
                                            BuildValue(k) = ""
                                            k = k + 1
                                        End If

                                        BuildValue(k) = ""
                                        k = k + 1

                                        BuildValue(k) = ""
                                        k = k + 1

                                        BuildValue(k) = ""
                                        k = k + 1

                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If

                                ElseIf ReportFilters.Item(9) = "Main" Then

                                    BuildValue(k) = ""
                                    k = k + 1

                                    If ReportFilters.Item(16) = "Y" Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If


                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                ElseIf ReportFilters.Item(9) = "Alternate" Then


                                    BuildValue(k) = ""
                                    k = k + 1

                                    If ReportFilters.Item(16) = "Y" Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1


                                ElseIf ReportFilters.Item(9) = "Sub" Then
                                    BuildValue(k) = ""
                                    k = k + 1

                                    If ReportFilters.Item(16) = "Y" Then
                                        BuildValue(k) = ""
                                        k = k + 1
                                    End If

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                    BuildValue(k) = ""
                                    k = k + 1

                                End If

                                ' The first filled cell is the adjusting voucher's date, under the
                                ' same calendar test as the parent rows.
                                If IsDBNull(ChildTempRs.Fields("dated").Value) = False Then
                                    If AppGlobals.Comp_CompanyDateType = OtherCalendar Then
                                        BuildValue(k) = as_DvpToOth(CDate(ChildTempRs.Fields("dated").Value))
                                    Else
                                        BuildValue(k) = Format(ChildTempRs.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                End If
                                k = k + 1

                                If IsDBNull(ChildTempRs.Fields("vchno").Value) = False Then
                                    ' Adj. By joins the voucher number with the short name
                                    ' Vchtype2ShortName gives for its type, for example 57
                                    ' followed by ' / ' and that short name.
                                    BuildValue(k) = Trim(ChildTempRs.Fields("vchno").Value) & " / " & as_MasterCache.Vchtype2ShortName(ChildTempRs.Fields("vchtype").Value)
                                End If
                                k = k + 1

                                ' Adjustment quantities are negated like Cleared and added to the
                                ' footer slots under the adjustment columns, so those footers
                                ' total all the clearing shown in red.
                                If ReportFilters.Item(9) = "All" Then
                                    If IsDBNull(ChildTempRs.Fields("MAdjQty").Value) = False Then
                                        BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("MAdjQty").Value * -1), InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("MAdjQty").Value * -1), 2)
                                    End If
                                    k = k + 1

                                    If IsDBNull(ChildTempRs.Fields("AAdjQty").Value) = False Then
                                        BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("AAdjQty").Value * -1), InventorySettings.AltQtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("AAdjQty").Value * -1), 2)
                                    End If
                                    k = k + 1

                                    If IsDBNull(ChildTempRs.Fields("SAdjQty").Value) = False Then
                                        BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("SAdjQty").Value * -1), InventorySettings.SubUnitDecimal)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("SAdjQty").Value * -1), 2)
                                    End If
                                    k = k + 1

                                ElseIf ReportFilters.Item(9) = "Both" Then


                                    ' Both gives main always, then alt and sub under the same
                                    ' InventorySettings tests that created the adjustment columns.
                                    If IsDBNull(ChildTempRs.Fields("MAdjQty").Value) = False Then
                                        BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("MAdjQty").Value * -1), InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("MAdjQty").Value * -1), 2)
                                    End If
                                    k = k + 1
                                    If InventorySettings.AltUnit = True Then

                                        If IsDBNull(ChildTempRs.Fields("AAdjQty").Value) = False Then
                                            BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("AAdjQty").Value * -1), InventorySettings.AltQtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                                Throw_Total_Footer(k) = 0
                                            End If
                                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("AAdjQty").Value * -1), 2)
                                        End If
                                        k = k + 1


                                    End If
                                    If InventorySettings.SubUnit = True Then
                                        If IsDBNull(ChildTempRs.Fields("SAdjQty").Value) = False Then
                                            BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("SAdjQty").Value * -1), InventorySettings.SubUnitDecimal)
                                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                                Throw_Total_Footer(k) = 0
                                            End If
                                            Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("SAdjQty").Value * -1), 2)
                                        End If
                                        k = k + 1
                                    End If

                                ElseIf ReportFilters.Item(9) = "Main" Then

                                    If IsDBNull(ChildTempRs.Fields("MAdjQty").Value) = False Then
                                        BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("MAdjQty").Value * -1), InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("MAdjQty").Value * -1), 2)
                                    End If

                                    k = k + 1

                                ElseIf ReportFilters.Item(9) = "Alternate" Then

                                    If IsDBNull(ChildTempRs.Fields("AAdjQty").Value) = False Then
                                        BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("AAdjQty").Value * -1), InventorySettings.AltQtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("AAdjQty").Value * -1), 2)
                                    End If

                                    k = k + 1

                                ElseIf ReportFilters.Item(9) = "Sub" Then

                                    If IsDBNull(ChildTempRs.Fields("SAdjQty").Value) = False Then
                                        BuildValue(k) = GTSTQ(CStr(ChildTempRs.Fields("SAdjQty").Value * -1), InventorySettings.SubUnitDecimal)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = RoundValue(CDbl(Throw_Total_Footer(k)) + CDbl(ChildTempRs.Fields("SAdjQty").Value * -1), 2)
                                    End If

                                    k = k + 1

                                End If

                                Dim ChildItm1 As New ListViewItem(BuildValue)
                                ' Red marks these as adjustment detail rather than work-order
                                ' lines.
                                ChildItm1.ForeColor = System.Drawing.Color.Red
                                ' Because this line is inside With ChildTempRs, the Tag carries
                                ' the adjusting voucher's vchcode, vchtype and series code, not
                                ' those of the work order.
                                ChildItm1.Tag = .Fields("vchcode").Value & ";" & .Fields("vchtype").Value & ";" & .Fields("scode").Value & ";"
                                MastList.Items.Add(ChildItm1)

                                ' Advances the child recordset; the inner loop ends at its EOF.
                                .MoveNext()
                            Loop

                        End With

                    End If
' Target of the skip for hidden rows. The move to the next record here is shared by shown and
' hidden rows.
recordsetnext:
                    .MoveNext()
                Loop

                ' Reached only after the last record; an abort exit returns before this point.
                ' Both shared flags are set as in the stop branch, and the bar is hidden.
                AppGlobals.tmpentercnt = True
                AppGlobals.reportAbort = True
                PrgressBar.Visible = False
                System.Windows.Forms.Application.DoEvents()

            End With

        End If
    End Sub

    ''' <summary>
    ''' Wraps the caller-supplied column name in square brackets after trimming it, doubling any ]
    ''' so the name cannot end the bracket early. ' Name ' gives [Name] and a]b gives [a]]b].
    ''' </summary>
    Private Function QuoteColumnName(ByVal columnName As String) As String
        Return "[" & Replace(Trim(columnName), "]", "]]") & "]"
    End Function



End Class
