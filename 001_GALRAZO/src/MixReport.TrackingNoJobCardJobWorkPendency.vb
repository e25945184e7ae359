' Two report loaders fill a shared ListView, and row Tags link them.
' loadTrackingNoJobCardJobWorkPedency lists job card vouchers within a date range, narrowed by
' parameter, process, item and voucher filters taken from ReportFilters. Each of its rows carries
' a Tag made of the other method's name and the vchcode.
' loadTrackingNoJobCardJobWorkPedencyProcess takes one vchcode in ReportFilters(0) and lists its
' distinct process and tracking pairs. Both methods skip loading when Refresh is ticked and
' ReportReload is already True. Both set the caller's ReportReload to True, and on every exit they
' set AppGlobals.reportAbort to True and hide the progress bar.
Imports System.Data.SqlClient
Imports GALRAZO.ModGlobal
Imports GALRAZO.MasterService
Imports GALRAZO.General
Imports GALRAZO.Master_Vch_Common


Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters(0) is placed unquoted into the SQL as vchcode, so it must hold a numeric
    ''' voucher code. Rows are grouped by t1, v4, vchcode and vchno, so each distinct tracking value
    ''' and process pair appears once.
    ''' </summary>
    Public Sub loadTrackingNoJobCardJobWorkPedencyProcess(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim kk As Long
        Dim TmpStr() As String
        Dim LstMaxRow As ListViewItem
        Dim reportsql As String
        Dim TmpRs As ADODB.Recordset

        'If Report Already Loaded Then its A Refresh Call Exit Instead of Reloading Report
        If RefreshReport.Checked = True And ReportReload = True Then
            ' When the report has already been loaded and Refresh is ticked, the list is left as
            ' it is. Control jumps straight to the shared exit at nextStage.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo nextStage
        End If

        ' ReportReload is ByRef, so this sets the caller's flag. The next call with Refresh ticked
        ' then takes the guard above.
        ReportReload = True


        LableHading.Text = "Tracking No. Parameter Wise Job Card Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        LoadOneHading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Process Name", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Tracking ID", 200, HorizontalAlignment.Left)
        ' The same display-column key is used here and in the other loader. It is applied after
        ' the two fixed columns have been added.
        LoadUserDispCols("TrackingNoJobCardJobWorkPedency", MastList)

        ' The array has 41 slots, numbered 0 to 40, and is reused for every row. Only slots 0 and
        ' 1 carry data in this report.
        ReDim TmpStr(40)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        Dim conditionStr As String = " "

        ' The inner query resolves v4 to its master1 name as pbom. Wrapping it in an outer select
        ' lets the ordering use that alias, so rows sort by process name and then by tracking
        ' value.
        reportsql = "select * from ( select vchcode,vchno,t1,v4"
        reportsql &= ",(select name from master1 where code=vchitemref.v4) as pbom from vchitemref where vchcode= " & ReportFilters(0) & ""
        reportsql &= " group by t1,v4,vchcode,vchno ) as v order by pbom,t1"


        TmpRs = New ADODB.Recordset
        TmpRs = QueryExecutor.RunSqlQueryReturn(reportsql, 1)

        kk = 1
        While TmpRs.EOF = False
            If AppGlobals.reportAbort Then Exit While
            ' Progress is the share of rows reached, scaled to 100. For example, row 1 of 4 gives
            ' 25 and row 4 of 4 gives 100. This depends on RecordCount returning the real row
            ' count.
            PrgressBar.Value = CInt((kk / TmpRs.RecordCount) * 100)
            kk = kk + 1

            For TmpI As Integer = 0 To 39
                TmpStr(TmpI) = ""
            Next


            ' The header is rewritten on every row, so after the loop it shows the vchno of the
            ' last row read.
            If Not IsDBNull(TmpRs.Fields("vchno").Value) Then Lbl_Header2.Text = "Job Card No : " & Trim(CStr(TmpRs.Fields("vchno").Value))

            If Not IsDBNull(TmpRs.Fields("pbom").Value) Then TmpStr(0) = CStr(TmpRs.Fields("pbom").Value)
            If Not IsDBNull(TmpRs.Fields("t1").Value) Then TmpStr(1) = CStr(TmpRs.Fields("t1").Value)


            LstMaxRow = New ListViewItem(TmpStr)
            ' The Tag has the form name;vchcode;v4;t1; and a null v4 becomes an empty field. For
            ' example, vchcode 120, v4 7 and tracking T-5 give
            ' "TrackingNoJobCardJobWorkPedencyProcessDetails;120;7;T-5;".
            LstMaxRow.Tag = "TrackingNoJobCardJobWorkPedencyProcessDetails;" & Trim(TmpRs.Fields("vchcode").Value) & ";" & If(IsDBNull(TmpRs.Fields("v4").Value), "", Trim(CStr(TmpRs.Fields("v4").Value))) & ";" & Trim(TmpStr(1)) & ";"
            MastList.Items.Add(LstMaxRow)

            TmpRs.MoveNext()

        End While
        TmpRs.Close()


' Both the refresh guard and the normal load end here. As a result, reportAbort is always True
' when this method returns.
nextStage:


        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' The query selects vouchers of vchtype 30 with method 1 whose dated falls within
    ''' ReportFilters(6) to ReportFilters(7), with both bounds inclusive. Each row's Tag is the
    ''' other loader's name followed by the vchcode.
    ''' </summary>
    Public Sub loadTrackingNoJobCardJobWorkPedency(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The company date type is compared with this constant. A match formats dates with
        ' ConvertDateinDDMMYY, and anything else uses Format with dd-MM-yyyy.
        Const DB_DATEFORMAT_DMY As String = CompanyDateTypeAD
        Dim gInvSettingObj As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim gMasterObj As GALRAZO.MasterService = AppGlobals.MasterData
        Dim kk As Long
        Dim TmpStr() As String
        Dim LstMaxRow As ListViewItem
        Dim reportsql As String
        Dim TmpRs As ADODB.Recordset

        'If Report Already Loaded Then its A Refresh Call Exit Instead of Reloading Report
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo nextStage
        End If

        ReportReload = True


        LableHading.Text = "Tracking No. Parameter Wise Job Card Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        LoadOneHading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("WO. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Process Bom", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Item To Be Produce", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        LoadUserDispCols("TrackingNoJobCardJobWorkPedency", MastList)

        ReDim TmpStr(40)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        'here we have to load master parameters if exists condition  
        Dim conditionStr As String = " "

        ' Each active parameter appends a label ending in a comma. For example, with P1 = Red and
        ' P2 = Large the header reads "P1 : Red,P2 : Large,".
        Lbl_Header3.Text = ""
        'for paramenter 1 =================================================
        If ReportFilters(14) = "Y" Then
            ' When Predefine1 is 0, the value is free text and is matched as a quoted literal with
            ' each single quote doubled, so O'Neil becomes 'O''Neil'. Otherwise the filter must
            ' hold a name and a group joined by Æ. A group of "Default" gives the parent code -1,
            ' and any other group is looked up as master type 5. The match value is then "@#@#@#"
            ' followed by the parameter code.
            If gInvSettingObj.udtInvParameterDet.udtInvParameterSettingDet.Predefine1 = 0 Then
                conditionStr &= " and para1 = '" & Replace(CStr(ReportFilters(15)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P1 : " & ReportFilters(15) & ","
            Else
                ' Element 0 of the split is the parameter name and element 1 is its group. A value
                ' without Æ has no element 1.
                Dim TmpSplit() As String = Split(ReportFilters(15), "Æ")

                Dim TmpParaCode1 As Long
                If Trim(TmpSplit(1)) = "Default" Then
                    TmpParaCode1 = -1
                Else
                    TmpParaCode1 = gMasterObj.MasterName2Code(Trim(TmpSplit(1)), 5, 0)
                End If

                Dim TmpUIDPara1 As String = "@#@#@#" & gMasterObj.MasterParaName2Code(Trim(TmpSplit(0)), 1, 0, TmpParaCode1)
                conditionStr &= " and para1 = '" & TmpUIDPara1 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P1 : " & Trim(TmpSplit(0)) & ","
            End If
        End If
        'for paramenter 2 =================================================
        If ReportFilters(16) = "Y" Then
            ' Parameters 2 to 5 follow the same steps as parameter 1. Only the filter indexes
            ' (16/17, 18/19, 20/21, 22/23), the Predefine setting, the column paraN and the number
            ' passed to MasterParaName2Code change.
            If gInvSettingObj.udtInvParameterDet.udtInvParameterSettingDet.Predefine2 = 0 Then
                conditionStr &= " and para2 = '" & Replace(CStr(ReportFilters(17)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P2 : " & ReportFilters(17) & ","
            Else
                Dim TmpSplit() As String = Split(ReportFilters(17), "Æ")
                Dim TmpParaCode2 As Long
                If Trim(TmpSplit(1)) = "Default" Then
                    TmpParaCode2 = -1
                Else
                    TmpParaCode2 = gMasterObj.MasterName2Code(Trim(TmpSplit(1)), 5, 0)
                End If
                Dim TmpUIDPara2 As String = "@#@#@#" & gMasterObj.MasterParaName2Code(Trim(TmpSplit(0)), 2, 0, TmpParaCode2)
                conditionStr &= " and para2 = '" & TmpUIDPara2 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P2 : " & Trim(TmpSplit(0)) & ","
            End If
        End If
        'for paramenter 3 =================================================
        If ReportFilters(18) = "Y" Then
            If gInvSettingObj.udtInvParameterDet.udtInvParameterSettingDet.Predefine3 = 0 Then
                conditionStr &= " and para3 = '" & Replace(CStr(ReportFilters(19)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P3 : " & ReportFilters(19) & ","
            Else
                Dim TmpSplit() As String = Split(ReportFilters(19), "Æ")
                Dim TmpParaCode3 As Long
                If Trim(TmpSplit(1)) = "Default" Then
                    TmpParaCode3 = -1
                Else
                    TmpParaCode3 = gMasterObj.MasterName2Code(Trim(TmpSplit(1)), 5, 0)
                End If
                Dim TmpUIDPara3 As String = "@#@#@#" & gMasterObj.MasterParaName2Code(Trim(TmpSplit(0)), 3, 0, TmpParaCode3)
                conditionStr &= " and para3 = '" & TmpUIDPara3 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P3 : " & Trim(TmpSplit(0)) & ","
            End If
        End If
        'for paramenter 4 =================================================
        If ReportFilters(20) = "Y" Then
            If gInvSettingObj.udtInvParameterDet.udtInvParameterSettingDet.Predefine4 = 0 Then
                conditionStr &= " and para4 = '" & Replace(CStr(ReportFilters(21)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P4 : " & ReportFilters(21) & ","
            Else
                Dim TmpSplit() As String = Split(ReportFilters(21), "Æ")
                Dim TmpParaCode4 As Long
                If Trim(TmpSplit(1)) = "Default" Then
                    TmpParaCode4 = -1
                Else
                    TmpParaCode4 = gMasterObj.MasterName2Code(Trim(TmpSplit(1)), 5, 0)
                End If
                Dim TmpUIDPara4 As String = "@#@#@#" & gMasterObj.MasterParaName2Code(Trim(TmpSplit(0)), 4, 0, TmpParaCode4)
                conditionStr &= " and para4 = '" & TmpUIDPara4 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P4 : " & Trim(TmpSplit(0)) & ","
            End If
        End If
        'for paramenter 5 =================================================
        If ReportFilters(22) = "Y" Then
            If gInvSettingObj.udtInvParameterDet.udtInvParameterSettingDet.Predefine5 = 0 Then
                conditionStr &= " and para5 = '" & Replace(CStr(ReportFilters(23)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P5 : " & ReportFilters(23) & ","
            Else
                Dim TmpSplit() As String = Split(ReportFilters(23), "Æ")
                Dim TmpParaCode5 As Long
                If Trim(TmpSplit(1)) = "Default" Then
                    TmpParaCode5 = -1
                Else
                    TmpParaCode5 = gMasterObj.MasterName2Code(Trim(TmpSplit(1)), 5, 0)
                End If
                Dim TmpUIDPara5 As String = "@#@#@#" & gMasterObj.MasterParaName2Code(Trim(TmpSplit(0)), 5, 0, TmpParaCode5)
                conditionStr &= " and para5 = '" & TmpUIDPara5 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P5 : " & Trim(TmpSplit(0)) & ","
            End If
        End If


        If AppGlobals.Comp_CompanyDateType = DB_DATEFORMAT_DMY Then
            Lbl_Header2.Text = "Date From : " & ConvertDateinDDMMYY(CDate(ReportFilters(6))) & " To : " & ConvertDateinDDMMYY(CDate(ReportFilters(7)))
        Else
            Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If
        '======================================================
        'For Header 4 ALL Item One or GROUP Check
        If ReportFilters(0) = "ALL" Then Lbl_Header4.Text = "All Items"
        ' The header shows the item scope from ReportFilters(0). The matching SQL filter for that
        ' scope is added further down.
        If ReportFilters(0) = "SELECTED" Then Lbl_Header4.Text = "Selected Items"

        If ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Item GROUP : " & ReportFilters(1)
        End If

        If ReportFilters(0) = "ONE" Then Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        If ReportFilters(0) = "CATEGORY" Then Lbl_Header4.Text = "Item Category : " & ReportFilters(2)
        '======================================================
        'For Header 5 ALL Process One or GROUP Check
        If ReportFilters(3) = "ALL" Then Lbl_Header5.Text = "All Process"
        ' ReportFilters(3) sets the process scope. GROUP reads its name from ReportFilters(4), and
        ' ONE reads it from ReportFilters(5).
        If ReportFilters(3) = "GROUP" Then Lbl_Header5.Text = "Process GROUP : " & ReportFilters(4)
        If ReportFilters(3) = "ONE" Then Lbl_Header5.Text = "Process Name : " & ReportFilters(5)
        '======================================================


        reportsql = "select distinct vchcode,dated,vchno,vchtype"
        ' Each column is a subquery on tran1 for the same vchcode. v35 gives the process BOM, v36
        ' the quantity and v37 the unit. The item to produce is the master1 name of the BOM's own
        ' V1.
        reportsql &= ",(select name from master1 where code in (select v35 from tran1 where vchcode=vchitemref.vchcode)) as ProcessBom"
        reportsql &= ",(select v36 from tran1 where vchcode=vchitemref.vchcode) as Qty"
        reportsql &= ",(select name from master1 where code in (select v37 from tran1 where vchcode=vchitemref.vchcode)) as Unit"
        reportsql &= ",(select name from master1 where code in (select V1 from master1 where code in (select v35 from tran1 where vchcode=vchitemref.vchcode))) as ItmToProduce"
        ' conditionStr begins as a single space. With no parameter filters active, the query has
        ' nothing extra at this point.
        reportsql &= " from vchitemref where vchtype=30 and method=1 " & conditionStr & " "


        reportsql &= "  and dated >= " & GetSQLDateNoEnclose(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & GetSQLDateNoEnclose(CDate(ReportFilters(7)), 0, False) & "  "


        ' Leading spaces are stripped from the stored vchno before the comparison. The entered
        ' number is quoted with its single quotes doubled.
        If ReportFilters(12) = "Y" Then reportsql &= " and ltrim(vchno) = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"

        If ReportFilters(3) = "ALL" Then reportsql &= "" & ""

        ' GROUP keeps vouchers whose v4 is a direct child of the named process group. ONE keeps
        ' vouchers whose v4 equals the named process's code.
        If ReportFilters(3) = "GROUP" Then reportsql &= " and v4 in (select code from master1 as m where m.parentgrp=" & gMasterObj.MasterName2Code(CStr(ReportFilters(4)), eMasterType.ProcessGroup, 0) & ")"
        If ReportFilters(3) = "ONE" Then reportsql &= " and v4 = " & gMasterObj.MasterName2Code(CStr(ReportFilters(5)), eMasterType.ProcessMaster, 0) & "" & ""

        If ReportFilters(0) = "ALL" Then reportsql &= "" & ""

        ' The -1 after the group list closes it. If GetGroupsDown returns an empty string, the
        ' filter becomes in (-1).
        If ReportFilters(0) = "GROUP" Then reportsql &= "    and  itemcode in (select code from master1 where parentgrp in (" & GetGroupsDown(ReportFilters(1)) & "-1))"

        If ReportFilters(0) = "ONE" Then reportsql &= "      and  itemcode = " & gMasterObj.MasterName2Code(CStr(ReportFilters(2)), eMasterType.Item, 0) & "" & ""

        If ReportFilters(0) = "SELECTED" Then
            ' AppGlobals.TempSelectedItem is inserted as written. It must already hold a
            ' comma-separated list of item codes before this report runs.
            reportsql &= " and  itemcode in ( " & AppGlobals.TempSelectedItem & ") "
        End If

        ' The category name is resolved with the RateLocation master type. Items are then matched
        ' through mastercategory.
        If ReportFilters(0) = "CATEGORY" Then reportsql &= " and  itemcode in (select mastercode from mastercategory where catecode in (" & gMasterObj.MasterName2Code(CStr(ReportFilters(2)), eMasterType.RateLocation, 0) & "))"

        ' Rows are sorted by date, then voucher number, then vchcode. Vouchers with the same
        ' number on one date therefore keep a stable order.
        reportsql &= " order by dated,vchno,vchcode"

        TmpRs = New ADODB.Recordset
        TmpRs = QueryExecutor.RunSqlQueryReturn(reportsql, 1)

        kk = 1
        While TmpRs.EOF = False
            If AppGlobals.reportAbort Then Exit While
            PrgressBar.Value = CInt((kk / TmpRs.RecordCount) * 100)
            kk = kk + 1

            For TmpI As Integer = 0 To 39
                TmpStr(TmpI) = ""
            Next

            ' The row date uses the same format choice as the header. A null dated value would
            ' fail in CDate on this branch.
            If AppGlobals.Comp_CompanyDateType = DB_DATEFORMAT_DMY Then
                TmpStr(0) = ConvertDateinDDMMYY(CDate(TmpRs.Fields("dated").Value))
            Else
                TmpStr(0) = Format(TmpRs.Fields("dated").Value, "dd-MM-yyyy")
            End If

            If Not IsDBNull(TmpRs.Fields("vchno").Value) Then TmpStr(1) = Trim(TmpRs.Fields("vchno").Value)

            If Not IsDBNull(TmpRs.Fields("ProcessBom").Value) Then TmpStr(2) = CStr(TmpRs.Fields("ProcessBom").Value)
            If Not IsDBNull(TmpRs.Fields("ItmToProduce").Value) Then TmpStr(3) = CStr(TmpRs.Fields("ItmToProduce").Value)
            If Not IsDBNull(TmpRs.Fields("Unit").Value) Then TmpStr(4) = CStr(TmpRs.Fields("Unit").Value)
            ' The quantity is shown with 2 decimal places. A null quantity leaves the cell empty.
            If Not IsDBNull(TmpRs.Fields("Qty").Value) Then TmpStr(5) = FormatNum(CDbl(TmpRs.Fields("Qty").Value), 2)


            LstMaxRow = New ListViewItem(TmpStr)
            LstMaxRow.Tag = "TrackingNoJobCardJobWorkPedencyProcess;" & Trim(TmpRs.Fields("vchcode").Value) & ";"
            MastList.Items.Add(LstMaxRow)

            TmpRs.MoveNext()

        End While
        TmpRs.Close()


' Both the refresh guard and the normal load end here. They hide the progress bar and leave
' reportAbort set to True.
nextStage:


        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()

    End Sub


End Class
