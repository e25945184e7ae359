' Builds a batch-wise stock report in a ListView. It lays out the columns from the report filters
' and the inventory batch settings, then runs one aggregate query over BatchDetails from the
' books-from date up to the report date. Each result row becomes a list item, while running column
' totals are added into the caller's Throw_Total_Footer array by column position. Control passes
' through a re-entry guard, header and column setup, and two lookups that collect voucher codes to
' leave out. It then builds the main query with the item and MC filters and runs a per-record loop
' that may call costing helpers and a description query. The order in which columns are added and
' the order in which cells are filled must stay identical, because both cells and footer totals
' are placed purely by running index.
Imports ADODB

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by fixed index. 0 is the report date. 1 is the item filter mode, with
    ''' 2 the group name and 3 the item or category name. 4 is the Location column. 5 is the MC
    ''' filter mode, with 6 the group and 7 the name. 8 and 9 are alt and sub quantities, 10 MRP, 11
    ''' sale prices, 12 amounts, 13 narration, 14 manufacturer, 15 bin, 16 supplier, 17 descriptions
    ''' and 18 item-cell repetition. Flags are compared with "Y" (and 18 with "N"), so any other
    ''' value turns the option off.
    ''' </summary>
    Sub loadItemBatchNoStk(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label,
                            ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label,
                            ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                            ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the record being drawn; it feeds only the progress percentage.
        Dim RptRowCount As Long
        Dim ExcludeVchtypes As String
        ' Re-entry guard. ReportReload is ByRef and is set True in the caller's variable further
        ' down. While it stays True, a call with the refresh box ticked runs no query and leaves
        ' the list as it is. It only raises the abort flags, hides the progress bar and pumps
        ' messages. Any run of the record loop that checks reportAbort after this stops at its
        ' next record.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            ' exitnow repeats these same flag settings and also calls EndUpdate on the list.
            GoTo exitnow
        End If
        ' Set before any work, so the caller sees True even when this run is later aborted. A
        ' caller that wants a refresh-ticked call to rebuild the report must first put it back to
        ' False; with the box unticked, the guard above is skipped whatever this flag holds.
        ReportReload = True

        ExcludeVchtypes = ""
        LableHading.Text = "Item Batch Number Stock"
        ' Both items and columns are cleared, because the column set depends on filters and
        ' settings that can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call setfootervisible(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim MaintainMfg As Boolean
        Dim MaintainExp As Boolean
        ' The two batch date settings are copied once, so the column setup and every row's cells
        ' test the same values. If one test changed without the other, every later cell in the row
        ' would move one column.
        If InventorySettings.udtInvBatchDet.MaintainManuFacturingDate Then
            MaintainMfg = True
        Else
            MaintainMfg = False
        End If
        If InventorySettings.udtInvBatchDet.MaintainExpDate Then
            MaintainExp = True
        Else
            MaintainExp = False
        End If
        ' The two exclusion lists differ only in 39. With the job-work-out transfer quantity
        ' setting on, BatchDetails rows of vchtype 39 are counted; otherwise they are left out
        ' with the rest. The same list is pasted into the b2, tq, bt and pr subqueries, so all
        ' four see the same vouchers.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
            ExcludeVchtypes = "12,13,26,27,30,31,32,36"
        Else
            ExcludeVchtypes = "12,13,26,27,30,31,32,39,36"
        End If


        ' This column order is the contract for the row builder below, which writes Row by a
        ' running index in exactly this sequence. Example: filters 4 and 8 are "Y", every other
        ' flag is off and both date settings are off. The columns are 0 Item Name, 1 Location, 2
        ' Total Main Qty, 3 Total Alt. Qty, 4 Batch No, 5 Batch Main Qty, 6 Batch Alt. Qty, and
        ' the row builder fills indices 0 to 6 the same way.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        ' The Location column is filled from MCName, the master1 name joined on MasterCode1.
        If ReportFilters(4) = "Y" Then MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        If ReportFilters(15) = "Y" Then MastList.Columns.Add("Bin Name", 100, HorizontalAlignment.Left)
        ' Item Name, Total Main Qty, Batch No and Batch Main Qty are added unconditionally; every
        ' other column depends on a flag or a setting.
        MastList.Columns.Add("Total Main Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Total Alt. Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Total Sub Qty", 100, HorizontalAlignment.Right)
        ' Filter 12 adds two columns: this item-level total and the per-batch Amount further on.
        ' Both are filled with costing values worked out per record in the loop, not with the
        ' summed amounts the query returns.
        If ReportFilters(12) = "Y" Then MastList.Columns.Add("Total Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Batch No", 100, HorizontalAlignment.Left)
        If MaintainMfg = True Then MastList.Columns.Add("Mfg. Dated", 100, HorizontalAlignment.Left)
        If MaintainExp = True Then MastList.Columns.Add("Exp. Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Batch Main Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Batch Alt. Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Batch Sub Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
        ' PriceFld decides how many sale price columns appear. 1 gives one and 2 gives two; any
        ' other value, 0 included, gives three. The row builder repeats this exact test, so the
        ' price cells stay under these headers.
        If ReportFilters(11) = "Y" Then
            If InventorySettings.udtInvBatchDet.PriceFld = 1 Then
                MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.PriceFld = 2 Then
                MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName2, 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName2, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName3, 100, HorizontalAlignment.Right)
            End If
        End If
        ' Narration comes before Amount here, and the row builder writes the two cells in the same
        ' order.
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Narration", 100, HorizontalAlignment.Left)
        If ReportFilters(12) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        If ReportFilters(14) = "Y" Then MastList.Columns.Add("Manufacture Name", 150, HorizontalAlignment.Left)
        If ReportFilters(16) = "Y" Then MastList.Columns.Add("Supplier Name", 150, HorizontalAlignment.Left)


        ' One description column is added per configured description, Desc1 up to DescN in order.
        ' A NoOfDescription outside 1 to 20 adds none, and the row builder then writes no
        ' description cells either. These are the last columns, so their count never moves an
        ' earlier one.
        If ReportFilters(17) = "Y" Then
            If InventorySettings.udtInvBatchDet.NoOfDescription = 1 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 2 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 3 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 4 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 5 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 6 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 7 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 8 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 9 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 10 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 11 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 12 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 13 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc13", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 14 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc14", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 15 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc15", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 16 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc16", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 17 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc17", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 18 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc18", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 19 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc19", 100, HorizontalAlignment.Right)
            ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 20 Then
                MastList.Columns.Add("Desc1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc19", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Desc20", 100, HorizontalAlignment.Right)
            End If
        End If


        ' Columns and headers are only shown in Details view. FullRowSelect lets a click on any
        ' cell select the whole row.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Holds the previous record's item code for the once-per-item mode. The first record
        ' prints its item cells as long as no real MasterCode2 equals -1.
        Dim Curmastercode2 As Long = -1
        Dim CurBinCode As Long = -1
        Dim CurSupplierName As Long = -1

        ' Per-record holders. They are all reset at the top of every pass, so a NULL field shows
        ' as empty text or 0 rather than the value carried over from the previous record.
        Dim MasterName1 As String = ""
        Dim MasterName2 As String = ""
        Dim MasterName3 As String = ""
        Dim TotQty As Double = 0
        Dim TotAltQty As Double = 0
        Dim Totsubqty As Double = 0
        Dim TotAmount As Double = 0
        Dim Batchno As String = ""
        Dim MfgDate As String = ""
        Dim Expdate As String = ""
        Dim BatchQty As Double = 0
        Dim BatchAltQty As Double = 0
        Dim BatchSubQty As Double = 0
        Dim BatchMrp As Double = 0
        Dim BatchSalPrice1 As Double = 0
        Dim BatchSalPrice2 As Double = 0
        Dim BatchSalPrice3 As Double = 0
        Dim narration1 As String = ""
        Dim Batchamt As Double = 0
        Dim manufacturename As String = ""
        Dim suppliername As String = ""
        Dim Sno As Integer = 0
        Dim DRC As String
        Dim Tempamt As Double = 0
        ' ReportFilters(0) is converted to Date implicitly here and with CDate further down. It
        ' must hold something that converts to a date, or the method throws before any row is
        ' drawn.
        Dim SDate As Date = ReportFilters(0)

        Call setfootervisible(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The header echoes the item filter. A mode string not listed here leaves Lbl_Header4
        ' untouched. The same strings choose the SQL item filter later, so a new mode needs a
        ' branch in both places.
        If ReportFilters(1) = "ALL" Then
            Lbl_Header4.Text = "All Items "
        ElseIf ReportFilters(1) = "GROUP" Then
            Lbl_Header4.Text = "Items Group : " & ReportFilters(2)
        ElseIf ReportFilters(1) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(3)
        ElseIf ReportFilters(1) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Item"
        ElseIf ReportFilters(1) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(3)
        End If
        ' The MC filter header follows the same pattern. Mode strings here must match the ones
        ' tested when the MC condition is added to the query.
        If ReportFilters(5) = "ALL" Then
            Lbl_Header2.Text = "All MC"
        ElseIf ReportFilters(5) = "GROUP" Then
            Lbl_Header2.Text = "MC Group : " & ReportFilters(6)
        ElseIf ReportFilters(5) = "ONE" Then
            Lbl_Header2.Text = "MC Name : " & ReportFilters(7)
        ElseIf ReportFilters(5) = "SELECTED" Then
            Lbl_Header2.Text = "Selected MC"
        End If

        ' The same ReportFilters(0) is also the upper date bound in every dated subquery below.
        Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy")

        Dim LvItem As ListViewItem
        ' Row has 51 slots, and the widest row uses 41 of them. That is 7 item-level cells, 7
        ' batch cells up to MRP, 3 prices, narration, amount, manufacturer, supplier and 20
        ' descriptions. New ListViewItem(Row) makes one subitem per slot; slots beyond the last
        ' column are not displayed.
        Dim Row(50) As String

        Call CreateBatchCurrStock("ItemBatchNoStk", MastList)

        Dim tmpsql As String
        Dim Temptran1 As String
        Dim Temptran2 As String
        ' Rs is reused for both exclusion lookups and then for the main query; each assignment
        ' replaces the recordset it held before.
        Dim Rs As New Recordset
        ' Both exclusion lists start with -999, so "not in (...)" is still valid SQL when a lookup
        ' returns nothing. Each vchcode found is appended after a comma; for example, codes 5 and
        ' 7 give "-999,5,7". Each list is inlined into four subqueries, so its length adds to the
        ' main query text four times over.
        Temptran1 = "-999"
        Temptran2 = "-999"
        ' SQL binds AND tighter than OR. This lookup therefore returns rows that match both the
        ' adjrectype list and the vchtype list, plus every row whose SeriesCode is in the last
        ' list, whatever its types.
        Rs = QueryExecutor.RunSqlQueryReturn("select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2,3,10)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)", 1)
        ' The loop only runs when RecordCount reports a positive count. It reads vchcode by field
        ' name and stops at EOF.
        If Rs.RecordCount > 0 Then
            While Rs.EOF = False
                Temptran1 = Temptran1 & "," & Rs.Fields("vchcode").Value
                Rs.MoveNext()
            End While
        End If
        ' The tran2 lookup uses the same adjrectype set and the same vchtype set, without the
        ' SeriesCode branch. Its codes go into a separate list, and a vchcode found in either list
        ' is left out of every dated subquery.
        Rs = QueryExecutor.RunSqlQueryReturn("select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3)", 1)
        If Rs.RecordCount > 0 Then
            While Rs.EOF = False
                Temptran2 = Temptran2 & "," & Rs.Fields("vchcode").Value
                Rs.MoveNext()
            End While
        End If

        ' The main query returns one row per distinct batch combination from b2, with names and
        ' aggregates attached by left joins. A missing master or an absent aggregate row therefore
        ' comes back as NULL, which the loop reads as empty text or 0.
        tmpsql = " Select b2.expdated,b2.mfgdated,b2.MasterCode1,b2.BinCode,b2.ManufactureName,b2.SupplierName, " 'Fields
        tmpsql = tmpsql & "  mc1.Name AS MCName, b2.MasterCode2, bn.narration1 As n1, mc2.Name As IName, mc3.Name As MName, " 'Fields
        tmpsql = tmpsql & " mc4.Name AS SName, mc5.Name As BinName, tq.tqty, tq.tqty1, tq.tqty2, tq.tAmt, b2.batchno, bt.m1,"
        tmpsql = tmpsql & " bt.a1, bt.s1, bt.amt, pr.mrp1 As mrp, pr.SalePrice11 As SalePrice1, pr.SalePrice22 As SalePrice2,"
        ' The nine parentheses opened after FROM are closed once after b2 and once after each join
        ' except the last. Adding or removing a join needs a matching change to this count.
        tmpsql = tmpsql & " pr.SalePrice33 AS SalePrice3 FROM ((((((((("
        ' b2 has no aggregates, so GROUP BY over all eight columns acts as a distinct list. Only
        ' rows with nonzero mainqty feed it. Batches that differ in expiry date, manufacture date,
        ' manufacturer or supplier become separate report rows.
        tmpsql = tmpsql & " Select  expdated,mfgdated,MasterCode1,BinCode,ManufactureName,SupplierName,MasterCode2,batchno"
        tmpsql = tmpsql & " From BatchDetails"
        ' Only rows dated from the company's books-from date up to the report date, and outside
        ' both excluded voucher lists, are counted. The tq, bt and pr subqueries repeat these
        ' limits.
        tmpsql = tmpsql & " Where vchtype Not In (" & ExcludeVchtypes & " ) And   vchcode not in (" & Temptran1 & ") And   vchcode not in (" & Temptran2 & ")  And mainqty <> 0"
        tmpsql = tmpsql & " And dated >=" & DateToSqlString(AppGlobals.Comp_BooksFrom_Roman, 0, False) & " AND dated <=" & DateToSqlString(CDate(ReportFilters(0)), 0, False)
        tmpsql = tmpsql & " GROUP BY expdated, mfgdated, MasterCode1, BinCode, ManufactureName, SupplierName, MasterCode2, batchno"
        tmpsql = tmpsql & " ) AS b2"
        ' Five joins to master1 turn codes into names. MasterCode1 gives MCName, MasterCode2 gives
        ' IName, ManufactureName gives MName, SupplierName gives SName and BinCode gives BinName.
        ' ManufactureName and SupplierName are thus matched against master1.code rather than
        ' holding display text.
        tmpsql = tmpsql & " Left Join master1 AS mc1 ON mc1.code = b2.MasterCode1)"
        tmpsql = tmpsql & " Left Join master1 AS mc2 ON mc2.code = b2.MasterCode2)"
        tmpsql = tmpsql & " Left Join master1 AS mc3 ON mc3.code = b2.ManufactureName)"
        tmpsql = tmpsql & " Left Join master1 AS mc4 ON mc4.code = b2.SupplierName)"
        tmpsql = tmpsql & " Left Join master1 AS mc5 ON mc5.code = b2.BinCode)"
        ' tq totals per item and bin across all MasterCode1 values and all batches, without the
        ' mainqty <> 0 test, with v3 summed as its amount. Every b2 row of the same item and bin
        ' therefore carries the same Total quantities.
        tmpsql = tmpsql & " Left Join( SELECT mastercode2, BinCode, SUM(mainqty) As tqty, SUM(altqty) As tqty1, SUM(subqty) As tqty2, SUM(v3) AS tAmt FROM BatchDetails"
        tmpsql = tmpsql & " WHERE vchtype Not In (" & ExcludeVchtypes & " ) And   vchcode not in (" & Temptran1 & ") And   vchcode not in (" & Temptran2 & ") And dated >=" & DateToSqlString(AppGlobals.Comp_BooksFrom_Roman, 0, False)
        tmpsql = tmpsql & "   And dated  <=" & DateToSqlString(CDate(ReportFilters(0)), 0, False) & " GROUP BY mastercode2,BinCode"
        tmpsql = tmpsql & " " & vbTab & ") AS tq ON tq.mastercode2 = b2.mastercode2 And tq.BinCode = b2.BinCode)"
        ' bt sums per item, supplier, bin and batch number, with v5 summed as its amount. It is
        ' not split by MasterCode1 or by the two dates, so b2 rows that differ only in those
        ' columns get the same batch quantities.
        tmpsql = tmpsql & " Left Join( SELECT mastercode2, SupplierName, BinCode, batchno, SUM(mainqty) As m1, SUM(altqty) As a1,"
        tmpsql = tmpsql & "     SUM(subqty) As s1, SUM(v5) As amt FROM BatchDetails"
        tmpsql = tmpsql & " WHERE vchtype Not In (" & ExcludeVchtypes & " ) And   vchcode not in (" & Temptran1 & ") And   vchcode not in (" & Temptran2 & ")  And dated >=" & DateToSqlString(AppGlobals.Comp_BooksFrom_Roman, 0, False)
        tmpsql = tmpsql & "     And dated <=" & DateToSqlString(CDate(ReportFilters(0)), 0, False) & " GROUP BY mastercode2,SupplierName,BinCode,batchno) AS bt"
        tmpsql = tmpsql & " On bt.mastercode2 = b2.mastercode2 And bt.SupplierName = b2.SupplierName And bt.BinCode = b2.BinCode "
        tmpsql = tmpsql & " And bt.batchno = b2.batchno)"
        ' pr takes the highest MRP and the highest of each sale price per item, MasterCode1 and
        ' batch number within the date and voucher limits. The aliases ending in 11, 22 and 33 are
        ' renamed back to SalePrice1 to SalePrice3 in the outer select list.
        tmpsql = tmpsql & " Left Join( SELECT mastercode2, mastercode1, batchno, max(mrp) As mrp1, max(saleprice1) As SalePrice11,"
        tmpsql = tmpsql & " max(saleprice2) As SalePrice22,max(SalePrice3) As SalePrice33 FROM BatchDetails"
        tmpsql = tmpsql & " WHERE vchtype Not In (" & ExcludeVchtypes & " ) And   vchcode not in (" & Temptran1 & ") And   vchcode not in (" & Temptran2 & ")  And dated>=" & DateToSqlString(AppGlobals.Comp_BooksFrom_Roman, 0, False)
        tmpsql = tmpsql & " And dated <=" & DateToSqlString(CDate(ReportFilters(0)), 0, False) & " GROUP BY mastercode2,mastercode1,batchno ) AS pr"
        tmpsql = tmpsql & "  On pr.mastercode2 = b2.mastercode2 And pr.mastercode1 = b2.mastercode1 And pr.batchno = b2.batchno)"
        ' bn has no date or voucher filter. The narration shown is therefore the greatest
        ' narration text, in string order, among all BatchDetails rows for that item, MasterCode1
        ' and batch number.
        tmpsql = tmpsql & "  Left Join(SELECT mastercode1, mastercode2, batchno, max(narration) AS narration1 FROM BatchDetails"
        tmpsql = tmpsql & "  GROUP BY mastercode1, mastercode2, batchno) AS bn"
        ' where 1=1 lets each optional condition below begin with " and", whichever of them apply.
        tmpsql = tmpsql & "  On bn.mastercode1 = b2.mastercode1 And bn.mastercode2 = b2.mastercode2 And bn.batchno = b2.batchno where 1=1 "
        ' ALL adds no MC condition, and a mode string not matched here adds none either, so the
        ' query then covers every MasterCode1.
        If ReportFilters(5) = "ALL" Then
        ElseIf ReportFilters(5) = "GROUP" Then
            ' MCGroupCodes' result is followed directly by -1, so it has to be empty or end in a
            ' comma. For example, "4,9," gives "in (4,9,-1)", and an empty result gives "in (-1)".
            tmpsql = tmpsql + " and b2.MasterCode1 in (select code from master1 where parentgrp in (" & MCGroupCodes(ReportFilters(6)) & "-1))"
        ElseIf ReportFilters(5) = "ONE" Then
            ' The MC name from ReportFilters(7) is turned into a code by
            ' MasterData.MasterName2Code, and that result is inserted unquoted.
            tmpsql = tmpsql + " and b2.MasterCode1= " & MasterData.MasterName2Code(ReportFilters(7), 11, 0) & ""
        ElseIf ReportFilters(5) = "SELECTED" Then
            ' AppGlobals.TempSelectedMC is inserted as is and must be a non-empty comma-separated
            ' list of codes. An empty value leaves "in ( )", which SQL rejects.
            tmpsql = tmpsql & " and b2.MasterCode1 in ( " & AppGlobals.TempSelectedMC & ") "
        End If
        ' The item filter works the same way as the MC filter, but on b2.mastercode2; ALL and any
        ' unmatched mode add nothing.
        If ReportFilters(1) = "ALL" Then
            tmpsql = tmpsql & ""
        ElseIf ReportFilters(1) = "GROUP" Then
            ' ItemGroupCodes' result has to follow the same comma rule as MCGroupCodes, because -1
            ' is appended directly after it.
            tmpsql = tmpsql + " and  b2.mastercode2 in (select code from master1 where parentgrp in (" & ItemGroupCodes(ReportFilters(2)) & "-1))"
        ElseIf ReportFilters(1) = "ONE" Then
            ' MasterName2Code gets a different second argument here than in the MC filter; both
            ' results are inserted unquoted.
            tmpsql = tmpsql + " and b2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(3), 6, 0) & " "
        ElseIf ReportFilters(1) = "SELECTED" Then
            ' AppGlobals.TempSelectedItem follows the same rule as the selected location list.
            tmpsql = tmpsql & " and b2.mastercode2 in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(1) = "CATEGORY" Then
            ' Category mode matches items through mastercategory rows whose catecode equals the
            ' code found for ReportFilters(3). This is the same index the ONE mode uses for an
            ' item name.
            tmpsql = tmpsql + " and b2.mastercode2 in (select mastercode from mastercategory where " & " catecode = " & MasterData.MasterName2Code(ReportFilters(3), 121, 0) & ")"
        End If
        ' Sorting by MasterCode1 and then MasterCode2 keeps each item's batch rows next to each
        ' other within an MC, which the once-per-item mode depends on. The order among one item's
        ' batches is left to the database.
        tmpsql = tmpsql & "  ORDER BY b2.MasterCode1, b2.MasterCode2 "

        Rs = QueryExecutor.RunSqlQueryReturn(tmpsql, 1)
        ' Starting at 1 makes the progress reach exactly 100 on the last record rather than one
        ' step short.
        RptRowCount = 1

        ' BeginUpdate suspends repainting while items are added. Its EndUpdate is at exitnow,
        ' which both the normal end and the abort jump reach.
        MastList.BeginUpdate()
        While Rs.EOF = False

            ' Callers must set AppGlobals.reportAbort to False before calling. Every exit through
            ' exitnow leaves it True, so a stale True ends the run on the first record and leaves
            ' an empty list under fresh columns.
            If AppGlobals.reportAbort Then GoTo exitnow
            ' The Double percentage is converted to the bar's Integer on assignment, rounding to
            ' the nearest value. Example with 3 records: 1/3*100 = 33.3 gives 33, 66.7 gives 67,
            ' and the last record gives 100.
            PrgressBar.Value = (RptRowCount / Rs.RecordCount) * 100
            RptRowCount = RptRowCount + 1

            Row(0) = "" : Row(1) = "" : Row(2) = "" : Row(3) = "" : Row(4) = "" : Row(5) = "" : Row(6) = "" : Row(7) = "" : Row(8) = "" : Row(9) = "" : Row(10) = "" : Row(11) = "" : Row(12) = "" : Row(13) = "" : Row(14) = ""
            ' Tempamt is reset too, because the costing loop adds into it. Without the reset,
            ' amounts would pile up across records whenever filter 12 is on.
            Sno = 0 : MasterName1 = "" : MasterName2 = "" : MasterName3 = "" : TotQty = 0 : TotAltQty = 0 : Totsubqty = 0 : TotAmount = 0 : Batchno = "" : MfgDate = "" : Expdate = "" : BatchQty = 0
            BatchAltQty = 0 : BatchSubQty = 0 : BatchMrp = 0 : BatchSalPrice1 = 0 : BatchSalPrice2 = 0 : BatchSalPrice3 = 0 : narration1 = "" : Batchamt = 0 : manufacturename = "" : suppliername = "" : Tempamt = 0

            ' Each value is copied only when the field is not NULL, so names or aggregates missing
            ' from a left join show as empty text or 0.
            If IsDBNull(Rs.Fields("Iname").Value) = False Then MasterName1 = Rs.Fields("Iname").Value
            If IsDBNull(Rs.Fields("MCName").Value) = False Then MasterName2 = Rs.Fields("MCName").Value
            If IsDBNull(Rs.Fields("BinName").Value) = False Then MasterName3 = Rs.Fields("BinName").Value
            If IsDBNull(Rs.Fields("tqty").Value) = False Then TotQty = Rs.Fields("tqty").Value
            If IsDBNull(Rs.Fields("tqty1").Value) = False Then TotAltQty = Rs.Fields("tqty1").Value
            If IsDBNull(Rs.Fields("tqty2").Value) = False Then Totsubqty = Rs.Fields("tqty2").Value
            If IsDBNull(Rs.Fields("tAmt").Value) = False Then TotAmount = Rs.Fields("tAmt").Value
            If IsDBNull(Rs.Fields("batchno").Value) = False Then Batchno = Rs.Fields("batchno").Value
            ' Manufacture and expiry dates are formatted dd-MM-yyyy, and a NULL date leaves its
            ' cell empty.
            If IsDBNull(Rs.Fields("mfgdated").Value) = False Then MfgDate = Format(Rs.Fields("mfgdated").Value, "dd-MM-yyyy")
            If IsDBNull(Rs.Fields("expdated").Value) = False Then Expdate = Format(Rs.Fields("expdated").Value, "dd-MM-yyyy")
            If IsDBNull(Rs.Fields("m1").Value) = False Then BatchQty = Rs.Fields("m1").Value
            If IsDBNull(Rs.Fields("a1").Value) = False Then BatchAltQty = Rs.Fields("a1").Value
            If IsDBNull(Rs.Fields("s1").Value) = False Then BatchSubQty = Rs.Fields("s1").Value
            If IsDBNull(Rs.Fields("MRP").Value) = False Then BatchMrp = Rs.Fields("MRP").Value
            If IsDBNull(Rs.Fields("SalePrice1").Value) = False Then BatchSalPrice1 = Rs.Fields("SalePrice1").Value
            If IsDBNull(Rs.Fields("SalePrice2").Value) = False Then BatchSalPrice2 = Rs.Fields("SalePrice2").Value
            If IsDBNull(Rs.Fields("SalePrice3").Value) = False Then BatchSalPrice3 = Rs.Fields("SalePrice3").Value
            If IsDBNull(Rs.Fields("n1").Value) = False Then narration1 = Rs.Fields("n1").Value
            If IsDBNull(Rs.Fields("amt").Value) = False Then Batchamt = Rs.Fields("amt").Value
            If IsDBNull(Rs.Fields("MName").Value) = False Then manufacturename = Rs.Fields("MName").Value
            If IsDBNull(Rs.Fields("SName").Value) = False Then suppliername = Rs.Fields("SName").Value
            ' Batchamt is cleared after being read from amt. The Amount cell then shows the sum of
            ' the ItemBatchCostingValue results gathered below, or 0 when nothing is gathered.
            Batchamt = 0
            If ReportFilters(12) = "Y" Then
                ' tmpsql can be reused here because Rs already holds the main query's results. The
                ' master1 lookup runs again for every record and returns the same code list each
                ' time.
                tmpsql = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                Dim rs1 As New Recordset
                rs1 = QueryExecutor.RunSqlQueryReturn(tmpsql, 1)
                If rs1.RecordCount > 0 Then
                    While rs1.EOF = False
                        ' For each code returned, the item's costing value as of SDate is added to
                        ' Tempamt, and the batch's value for Batchno is added to Batchamt.
                        ' Example: two codes returning 100 and 50 give a Tempamt of 150. With no
                        ' codes, both stay 0. Batchno is the holder set above, so it is empty when
                        ' the field was NULL.
                        Tempamt = Tempamt + MasterData.ItemCostingValue(Rs.Fields("MasterCode2").Value, rs1.Fields("code").Value, SDate)
                        Batchamt = Batchamt + MasterData.ItemBatchCostingValue(Rs.Fields("MasterCode2").Value, rs1.Fields("code").Value, SDate, 0, Batchno, 0)
                        rs1.MoveNext()
                    End While
                End If
            End If

            ' When filter 18 is "N", the item-level cells (name, location, bin and totals) are
            ' filled only on the first record of a run with the same MasterCode2. Blank cells keep
            ' the later cells in their columns. Footer totals are added only when the cells are
            ' filled, so a run of batches counts the item totals once.
            If ReportFilters(18) = "N" Then
                ' Only MasterCode2 is compared. An item that comes next under a different
                ' MasterCode1 or bin still continues the run and gets blank item cells.
                If Curmastercode2 <> Rs.Fields("MasterCode2").Value Then 'Print item info only 1 row

                    Row(Sno) = MasterName1
                    Sno = Sno + 1
                    If ReportFilters(4) = "Y" Then
                        Row(Sno) = MasterName2
                        Sno = Sno + 1
                    End If
                    If ReportFilters(15) = "Y" Then
                        Row(Sno) = MasterName3
                        Sno = Sno + 1
                    End If
                    ' Throw_Total_Footer is indexed by the same column position as Row, so each
                    ' total sits under its column. An empty entry is seeded with 0 before adding.
                    ' The running total is stored back as FormatNum text and converted to Double
                    ' again on the next row; for example, 12.5 and then 7.5 give 20.
                    Row(Sno) = FormatNum(TotQty, 2)
                    If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                    Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + TotQty, 2)
                    Sno = Sno + 1
                    If ReportFilters(8) = "Y" Then
                        Row(Sno) = FormatNum(TotAltQty, 2)
                        If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                        Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + TotAltQty, 2)
                        Sno = Sno + 1
                    End If
                    If ReportFilters(9) = "Y" Then
                        Row(Sno) = FormatNum(Totsubqty, 2)
                        If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                        Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + Totsubqty, 2)
                        Sno = Sno + 1
                    End If
                    If ReportFilters(12) = "Y" Then
                        ' Tempamt, the summed item costing value, fills the Total Amt column; it
                        ' is footer-totalled like the quantities.
                        Row(Sno) = FormatNum(Tempamt, 2)
                        If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                        Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + Tempamt, 2)
                        Sno = Sno + 1
                    End If
                Else 'Skip item only display Batch information
                    ' This blank branch has to produce exactly as many cells as the filled branch.
                    ' A flag handled in one branch but not the other would move every batch cell
                    ' after it.
                    Row(Sno) = ""
                    Sno = Sno + 1
                    If ReportFilters(4) = "Y" Then
                        Row(Sno) = ""
                        Sno = Sno + 1
                    End If
                    If ReportFilters(15) = "Y" Then
                        Row(Sno) = ""
                        Sno = Sno + 1
                    End If
                    Row(Sno) = ""
                    Sno = Sno + 1
                    If ReportFilters(8) = "Y" Then
                        Row(Sno) = ""
                        Sno = Sno + 1
                    End If
                    If ReportFilters(9) = "Y" Then
                        Row(Sno) = ""
                        Sno = Sno + 1
                    End If
                    If ReportFilters(12) = "Y" Then
                        Row(Sno) = ""
                        Sno = Sno + 1
                    End If
                End If
                ' Stored after the cells are written, so the next record compares its item code
                ' against this one.
                Curmastercode2 = CLng(Rs.Fields("MasterCode2").Value)
            Else
                ' Repeat mode writes the same item cells as the filled branch on every row and
                ' adds the item totals to the footer each time. An item with three batch rows
                ' therefore adds its Total quantities three times.
                Row(Sno) = MasterName1
                Sno = Sno + 1
                If ReportFilters(4) = "Y" Then
                    Row(Sno) = MasterName2
                    Sno = Sno + 1
                End If
                If ReportFilters(15) = "Y" Then
                    Row(Sno) = MasterName3
                    Sno = Sno + 1
                End If
                Row(Sno) = FormatNum(TotQty, 2)
                If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + TotQty, 2)
                Sno = Sno + 1
                If ReportFilters(8) = "Y" Then
                    Row(Sno) = FormatNum(TotAltQty, 2)
                    If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                    Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + TotAltQty, 2)
                    Sno = Sno + 1
                End If
                If ReportFilters(9) = "Y" Then
                    Row(Sno) = FormatNum(Totsubqty, 2)
                    If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                    Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + Totsubqty, 2)
                    Sno = Sno + 1
                End If
                If ReportFilters(12) = "Y" Then
                    Row(Sno) = FormatNum(Tempamt, 2)
                    If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                    Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + Tempamt, 2)
                    Sno = Sno + 1
                End If
            End If

            ' Batch cells follow straight after the item-level cells, starting at index 2 when
            ' filters 4, 15, 8, 9 and 12 are all off. They keep the column order: batch number,
            ' the optional dates, quantities, MRP and then prices.
            Row(Sno) = Batchno
            Sno = Sno + 1
            If MaintainMfg = True Then
                Row(Sno) = MfgDate
                Sno = Sno + 1
            End If
            If MaintainExp = True Then
                Row(Sno) = Expdate
                Sno = Sno + 1
            End If
            ' Batch quantities are footer-totalled on every row, whichever mode filter 18 selects.
            Row(Sno) = FormatNum(BatchQty, 2)
            If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
            Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + BatchQty, 2)
            Sno = Sno + 1
            If ReportFilters(8) = "Y" Then
                Row(Sno) = FormatNum(BatchAltQty, 2)
                If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + BatchAltQty, 2)
                Sno = Sno + 1
            End If
            If ReportFilters(9) = "Y" Then
                Row(Sno) = FormatNum(BatchSubQty, 2)
                If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + BatchSubQty, 2)
                Sno = Sno + 1
            End If
            If ReportFilters(10) = "Y" Then
                ' MRP goes through CStr rather than FormatNum, so a value of 45 shows as 45 with
                ' no decimal padding.
                Row(Sno) = CStr(BatchMrp)
                Sno = Sno + 1
            End If
            If ReportFilters(11) = "Y" Then
                ' This is the same PriceFld test as the column setup. Any value other than 1 or 2
                ' writes all three prices.
                If InventorySettings.udtInvBatchDet.PriceFld = 1 Then
                    Row(Sno) = FormatNum(BatchSalPrice1, 2)
                    Sno = Sno + 1
                ElseIf InventorySettings.udtInvBatchDet.PriceFld = 2 Then
                    Row(Sno) = FormatNum(BatchSalPrice1, 2)
                    Sno = Sno + 1
                    Row(Sno) = FormatNum(BatchSalPrice2, 2)
                    Sno = Sno + 1
                Else
                    Row(Sno) = FormatNum(BatchSalPrice1, 2)
                    Sno = Sno + 1
                    Row(Sno) = FormatNum(BatchSalPrice2, 2)
                    Sno = Sno + 1
                    Row(Sno) = FormatNum(BatchSalPrice3, 2)
                    Sno = Sno + 1
                End If
            End If
            If ReportFilters(13) = "Y" Then
                Row(Sno) = narration1
                Sno = Sno + 1
            End If
            ' With every option on, Amount is at index 18: 7 item cells, 7 batch cells, 3 prices
            ' and narration come before it. It is the highest totalled index, so
            ' Throw_Total_Footer then needs at least 19 entries, or this line throws
            ' IndexOutOfRangeException.
            If ReportFilters(12) = "Y" Then
                Row(Sno) = FormatNum(Batchamt, 2)
                If Len(Trim(Throw_Total_Footer(Sno))) = 0 Then Throw_Total_Footer(Sno) = CStr(0)
                Throw_Total_Footer(Sno) = FormatNum(CType(Throw_Total_Footer(Sno), Double) + Batchamt, 2)
                Sno = Sno + 1
            End If
            If ReportFilters(14) = "Y" Then
                Row(Sno) = manufacturename
                Sno = Sno + 1
            End If
            If ReportFilters(16) = "Y" Then
                Row(Sno) = suppliername
                Sno = Sno + 1
            End If
            ' Descriptions come from one more query per record: the first BatchDetails row
            ' matching the item, MC, bin, batch number, manufacturer and supplier. It has no date
            ' or voucher filter and no ORDER BY, so which matching row supplies the texts is left
            ' to the database.
            If ReportFilters(17) = "Y" Then
                DRC = "select top 1 * from  batchdetails where "
                DRC = DRC & "   Mastercode2=" & Rs.Fields("Mastercode2").Value & " and MasterCode1=" & Rs.Fields("MasterCode1").Value & " "
                ' Apostrophes in the batch number are doubled so the value fits inside the quoted
                ' literal; for example, O'12 becomes 'O''12'. Appending "" turns a NULL batch
                ' number into empty text first.
                DRC = DRC & " and  BinCode=" & Rs.Fields("BinCode").Value & " and batchno='" & Replace(Rs.Fields("batchno").Value & "", "'", "''") & "' "
                ' ManufactureName and SupplierName are inserted unquoted, as the same values that
                ' were joined to master1.code.
                DRC = DRC & " and  ManufactureName=" & Rs.Fields("ManufactureName").Value & " and SupplierName=" & Rs.Fields("SupplierName").Value & ""
                Dim rs1 As New Recordset
                rs1 = QueryExecutor.RunSqlQueryReturn(DRC, 1)
                ' If the lookup finds no row, no description cells are written. They are the last
                ' cells, so no other column moves.
                If rs1.RecordCount > 0 Then
                    ' The branch taken here must match the one that built the description columns.
                    ' A NoOfDescription of N reads desc1 to descN, so batchdetails needs that many
                    ' desc fields. Appending "" turns each NULL into empty text.
                    If InventorySettings.udtInvBatchDet.NoOfDescription = 1 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 2 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 3 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 4 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 5 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 6 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 7 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 8 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 9 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 10 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 11 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 12 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 13 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc13").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 14 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc13").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc14").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 15 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc13").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc14").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc15").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 16 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc13").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc14").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc15").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc16").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 17 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc13").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc14").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc15").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc16").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc17").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 18 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc13").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc14").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc15").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc16").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc17").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc18").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 19 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc13").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc14").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc15").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc16").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc17").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc18").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc19").Value & ""
                        Sno = Sno + 1
                    ElseIf InventorySettings.udtInvBatchDet.NoOfDescription = 20 Then
                        Row(Sno) = rs1.Fields("desc1").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc2").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc3").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc4").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc5").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc6").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc7").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc8").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc9").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc10").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc11").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc12").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc13").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc14").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc15").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc16").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc17").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc18").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc19").Value & ""
                        Sno = Sno + 1
                        Row(Sno) = rs1.Fields("desc20").Value & ""
                        Sno = Sno + 1
                    End If
                End If
            End If

            LvItem = New ListViewItem(Row)
            ' Tag holds ';'-separated text. It starts with the "BatchRefDtl" marker, the FY begin
            ' date, the report date as passed and "Y". Then come item name, MC name, batch number
            ' and "Y", followed by filters 8 to 13 and a trailing ';'. Values are not escaped, so
            ' a name containing ';' adds a field and shifts every later one.
            LvItem.Tag = "BatchRefDtl" & ";" & Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") & ";" & ReportFilters(0) & ";" & "Y" & ";" & Rs.Fields.Item("IName").Value & ";" & Rs.Fields.Item("MCName").Value & ";" & Rs.Fields.Item("BatchNo").Value & ";" & "Y" & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
            MastList.Items.Add(LvItem)
            ' This is the only place the main recordset advances; each pass draws exactly one
            ' result row.
            Rs.MoveNext()
        End While
' Reached after the last record and from both abort jumps. EndUpdate lets the list repaint with
' whatever rows were added: all of them, or only those drawn before an abort.
exitnow:
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form process pending messages, including the hidden progress bar's
        ' repaint, before control returns to the caller.
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
