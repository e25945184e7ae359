' Fills a details-view ListView with the movement history of one serial number, one row per
' grouped ItemSerialNumer record, showing in and out quantities, a running balance and optional
' price, amount, warranty and description columns. loadItemSerialNoHis first lays out the columns
' and header labels from the ReportFilters flags and inventory settings. When a from-date is
' given, it then sums everything before that date into an opening figure. A second query returns
' the rows in range, and the loop turns each one into a string array whose cells must follow the
' column order, adding footer totals at the same index. It finishes with closing figures in
' Lbl_Footer2 and a footer row built by SetFooterValue4View1.
Imports ADODB
Partial Public Class SerialNoRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 from-date (blank means an as-on report with no
    ''' opening), 1 to-date, 2 "Y" to limit to the item named in 3, 4 the mccode mode with 5 and 6
    ''' as its inputs, 7 the serial number, 8/9/10 "Y" for main, alt and sub quantity columns, 11
    ''' MRP, 12 sale prices, 13 descriptions, 14 amounts, 15 item name. Throw_Total_Footer and
    ''' ReportReload are the only ByRef arguments given new values, so they are the ones whose
    ''' changes reach the caller.
    ''' </summary>
    Public Sub loadItemSerialNoHis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' RowCounter drives only the progress bar. i is the running cell index shared by the
        ' column layout, tmpLine and Throw_Total_Footer within one row.
        Dim RowCounter As Long
        Dim VchCondition As String
        Dim i As Integer
        Dim CrPartyCode As Double
        ' With the refresh box checked, a call made while ReportReload is already True does no
        ' work. It sets the same completion flags as the normal end, hides the progress bar and
        ' returns, leaving the previous list in place. A full load sets ReportReload to True, so
        ' the caller has to set it back to False to get a rebuild while the box is checked.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar is repainted before
            ' control goes back to the caller.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so this marks the caller's copy as loaded before any query runs.
        ' An abort partway through the rows still leaves it True.
        ReportReload = True
        LableHading.Text = "Item Serial Number History"
        ' Both items and columns are cleared because the column set differs with the filters and
        ' settings. Columns left over from an earlier run would shift every cell built below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' CLearLabels receives every header and footer label plus the footer total array. It runs
        ' here and again once the columns are set up, both times before any header text is
        ' written.
        CLearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' VchCondition is a voucher-type exclusion list in SQL WHERE form. With the job-work
        ' transfer quantity setting on, type 39 stays out of the list; with it off, 39 is excluded
        ' along with the others.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            VchCondition = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            VchCondition = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        ' The column order laid out here is the contract for the row loop. Cells are written into
        ' tmpLine by a running index in exactly this order, and Throw_Total_Footer uses the same
        ' index. Adding, removing or reordering a column means changing the matching block in the
        ' loop, or every later cell lands under the wrong header and its total is summed into the
        ' wrong slot.
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("VchNo", 70, HorizontalAlignment.Left)
        MastList.Columns.Add("VchType", 70, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 120, HorizontalAlignment.Left)
        ' Item Name appears only with ReportFilters(15) = "Y", so every column after it moves one
        ' place right when it is on.
        If ReportFilters(15) = "Y" Then MastList.Columns.Add("Item Name", 120, HorizontalAlignment.Left)
        ' The In columns for main, alt and sub come first as a group and the Out columns follow as
        ' a second group, each pair controlled by one flag. Example with flags 8, 9 and 10 on and
        ' 15 off: Main In is column 4, Alt In 5, Sub In 6, Main Out 7, Alt Out 8, Sub Out 9 and
        ' Balance 10.
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Main Qty In", 100, HorizontalAlignment.Right)
        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Alt Qty In", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("Sub Qty In", 100, HorizontalAlignment.Right)
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Main Qty Out", 100, HorizontalAlignment.Right)
        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Alt Qty Out", 100, HorizontalAlignment.Right)
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("Sub Qty Out", 100, HorizontalAlignment.Right)
        ' Balance is always present and shows the running main quantity, whatever flag 8 says.
        MastList.Columns.Add("Balance", 100, HorizontalAlignment.Right)
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
        ' The warranty column depends on an inventory setting rather than a report filter. The
        ' same setting adds warrantydate to the SQL and fills the cell, so all three places must
        ' change together.
        If InventorySettings.udtInvSerialNoDet.MaintainItemSerialWarranty = True Then MastList.Columns.Add("Warranty date", 100, HorizontalAlignment.Left)
        ' Three sale price columns come as a block under one flag. In the loop they are filled in
        ' the same order, saleprice1 to saleprice3.
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("SalePrice1", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("SalePrice2", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("SalePrice3", 100, HorizontalAlignment.Right)
        End If
        ' Amount In and Amount Out sit after the sale prices and before the descriptions. In the
        ' loop both are driven by the sign of the row's main quantity.
        If ReportFilters(14) = "Y" Then
            MastList.Columns.Add("Amount In", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount Out", 100, HorizontalAlignment.Right)
        End If
        ' With ReportFilters(13) on, DescriptionNumber decides how many description columns
        ' appear, counting from Desc 1; a value of 3 gives Desc 1 to Desc 3. A value outside 1 to
        ' 20 adds none, and the row loop then writes no description cells either. The two ladders
        ' must keep the same cases.
        If ReportFilters(13) = "Y" Then
            If InventorySettings.udtInvSerialNoDet.DescriptionNumber = 1 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 2 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 3 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 4 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 5 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 6 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 7 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 8 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 9 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 10 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 11 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 12 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 13 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 14 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 14", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 15 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 14", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 15", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 16 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 14", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 15", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 16", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 17 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 14", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 15", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 16", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 17", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 18 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 14", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 15", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 16", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 17", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 18", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 19 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 14", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 15", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 16", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 17", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 18", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 19", 200, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 20 Then
                MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 14", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 15", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 16", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 17", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 18", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 19", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Desc 20", 200, HorizontalAlignment.Left)
            End If
        End If

        SetCellDesign(MastList)
        ' Column headers and subitems are displayed only in Details view, so this has to be set
        ' for the report to show as a grid.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        CLearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Header 2 shows the serial number as given in ReportFilters(7), before the quote doubling
        ' used for the SQL.
        Lbl_Header2.Text = "Serial No : " & ReportFilters(7)
        ' When item filtering is on, header 4 names the item from ReportFilters(3); otherwise it
        ' reads All Items. The same flag adds the ItemCode condition to the main query.
        If ReportFilters(2) = "Y" Then
            Lbl_Header4.Text = "Iname Name : " & ReportFilters(3)
        Else
            Lbl_Header4.Text = "All Items"
        End If

        ' A non-blank from-date selects a ranged report: header 5 gets the range and the opening
        ' query below runs. A blank from-date gives an as-on report up to the to-date with no
        ' opening figures, so the running balance starts from zero.
        If Len(Trim(ReportFilters(0))) > 0 Then
            Lbl_Header5.Text = "From : " & getdatefrom(ReportFilters(0)) & " To : " & getdatefrom(ReportFilters(1))
        Else
            Lbl_Header3.Text = "Report as on : " & getdatefrom(ReportFilters(1))
        End If
        ' These hold the opening quantities and amounts. They stay zero unless the opening query
        ' runs and returns non-NULL sums, so an as-on report starts every total at zero.
        Dim OPJobMainIn As Double = 0
        Dim OPJobAltIn As Double = 0
        Dim OPJobSubIn As Double = 0
        Dim OPJobMainInAMT As Double = 0
        Dim OPJobAltInAMT As Double = 0
        Dim OPJobSubInAMT As Double = 0
        ' AndConditionOP limits later conditions to dates on or after the from-date. It stays
        ' empty for an as-on report, so the only date condition then is the upper bound.
        Dim AndConditionOP As String = ""
        If Len(Trim(ReportFilters(0))) > 0 Then
            AndConditionOP = " and dated >=" & Getdate4Master(CDate(ReportFilters(0)), 0, False)
        End If
        ' Single quotes are doubled so the serial number can sit inside the quoted SQL literals
        ' used in both queries; for example AB'12 becomes AB''12. Every condition on SerialNo
        ' below uses this value rather than ReportFilters(7).
        Dim SerialNoSql As String = Replace(CStr(ReportFilters(7)), "'", "''")

        ' tmpLine holds one row's cell texts, indices 0 to 36. It is reused for every row, and
        ' only slots 0 to 16 are blanked at the start of each row.
        Dim tmpLine(36) As String
        Dim Item As ListViewItem
        ' Called once with the report key and the list before any data row is added.
        Insert_listview_blankitem("ItemSerialNoHis", MastList)
        ' srqty carries the running main-quantity balance from row to row. mainqty holds the
        ' current row's main quantity total.
        Dim srqty, mainqty, subqty, INALT As Double
        Dim SQLString As String
        Dim rs As Recordset
        Dim al As Long
        Dim totno As Long
        srqty = 0
        mainqty = 0
        subqty = 0
        INALT = -9.9999
        SQLString = ""
        rs = New ADODB.Recordset
        If Len(Trim(ReportFilters(0))) > 0 Then
            ' The opening query wraps an aggregate in a derived table so the amount columns can
            ' multiply each summed quantity by its summed price. With a single matching row of
            ' quantity 2 and price 15, opmain is 2, opMprice is 15 and MAmt is 30.
            SQLString = " Select rpt.*,(opmain * opMprice ) as MAmt,(opAlt * opAprice ) as AAmt,(opSub * opSprice ) as SAmt from ("
            SQLString = SQLString & " Select sum(mainqty) as opmain,sum(MainPrice) as opMprice,sum(altqty) as opalt,sum(altPrice) as opAprice,sum(subqty) as opsub,sum(subPrice) as opSprice "
            ' Rows count toward the opening if they are dated before the from-date, or if they
            ' have vchtype 0 and are dated up to the to-date. Such a vchtype 0 row inside the
            ' range is therefore folded into the opening figure. Only the serial number limits
            ' this query; item and mccode filters are not applied to it.
            SQLString = SQLString & " from ItemSerialNumer where SerialNo ='" & SerialNoSql & "' and (dated < " & Getdate4Master(CDate(ReportFilters(0)), 0, False) & " or (vchtype = 0 and dated <= " & Getdate4Master(CDate(ReportFilters(1)), 0, False) & "))) as rpt"

            ' An aggregate with no GROUP BY yields one row even when nothing matches, with NULL
            ' sums. That is why each field is tested with IsDBNull before use.
            rs = QueryExecutor.RunSqlQueryReturn(SQLString, 1)
            If rs.RecordCount > 0 Then

                OPJobMainIn = 0
                OPJobAltIn = 0
                OPJobSubIn = 0
                OPJobMainInAMT = 0
                OPJobAltInAMT = 0
                OPJobSubInAMT = 0
                ' Header 3's text is replaced by an opening summary built from Main, Alt and Sub
                ' parts for the enabled flags, each followed by its amount when flag 14 is on. A
                ' semicolon follows a part only when the next flag in order is on, so with main
                ' and sub on but alt off no separator appears.
                Lbl_Header3.Text = "Opening .: "

                If ReportFilters(8) = "Y" Then
                    ' A NULL sum leaves the opening value at zero, so the balance starts from 0
                    ' for a serial with no earlier movements.
                    If IsDBNull(rs.Fields("opmain").Value) = False Then OPJobMainIn = rs.Fields("opmain").Value
                    ' Quantities use the inventory decimal setting for their unit and amounts use
                    ' the currency decimal places. The amount is appended straight after the
                    ' quantity text with no label or space.
                    Lbl_Header3.Text = Lbl_Header3.Text & " Main :" & GetFormat(CStr(OPJobMainIn), InventorySettings.QtyDecimal)
                    If ReportFilters(14) = "Y" Then
                        If IsDBNull(rs.Fields("MAmt").Value) = False Then OPJobMainInAMT = rs.Fields("MAmt").Value
                        Lbl_Header3.Text = Lbl_Header3.Text & FormatDouble(OPJobMainInAMT, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If ReportFilters(9) = "Y" Then
                        Lbl_Header3.Text = Lbl_Header3.Text & ";"
                    End If
                End If

                If ReportFilters(9) = "Y" Then
                    ' The alt part mirrors the main part, using the alt quantity decimals and the
                    ' AAmt product.
                    If IsDBNull(rs.Fields("opAlt").Value) = False Then OPJobAltIn = rs.Fields("opAlt").Value
                    Lbl_Header3.Text = Lbl_Header3.Text & " Alt :" & GetFormat(CStr(OPJobAltIn), InventorySettings.AltQtyDecimal)
                    If ReportFilters(14) = "Y" Then
                        If IsDBNull(rs.Fields("AAmt").Value) = False Then OPJobAltInAMT = rs.Fields("AAmt").Value
                        Lbl_Header3.Text = Lbl_Header3.Text & FormatDouble(OPJobAltInAMT, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If ReportFilters(10) = "Y" Then
                        Lbl_Header3.Text = Lbl_Header3.Text & ";"
                    End If
                End If

                If ReportFilters(10) = "Y" Then

                    ' The sub part mirrors the others, using the sub-unit decimals and the SAmt
                    ' product; no separator follows it because it is the last part.
                    If IsDBNull(rs.Fields("opSub").Value) = False Then OPJobSubIn = rs.Fields("opSub").Value
                    Lbl_Header3.Text = Lbl_Header3.Text & " Sub :" & GetFormat(CStr(OPJobSubIn), InventorySettings.SubUnitDecimal)
                    Lbl_Header3.Text = Lbl_Header3.Text
                    If ReportFilters(14) = "Y" Then
                        If IsDBNull(rs.Fields("SAmt").Value) = False Then OPJobSubInAMT = rs.Fields("SAmt").Value
                        Lbl_Header3.Text = Lbl_Header3.Text & FormatDouble(OPJobSubInAMT, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                End If
            End If
            ' The opening recordset is closed here, and rs is then reused for the main query.
            rs.Close()
        End If
        ' OPJobMainAmt, OPJobAltAmt and OPJobSubAmt start from the opening quantities and gain
        ' each row's quantity, so after the loop they hold closing quantities, not amounts. The
        ' Closing…AMT values start from the opening amounts. Example: opening main 5, then rows of
        ' +3 and -2, gives a closing main of 6.
        Dim OPJobMainAmt As Double
        Dim OPJobAltAmt As Double
        Dim OPJobSubAmt As Double
        Dim ClosingMainInAMT As Double
        Dim ClosingAltInAMT As Double
        Dim ClosingSubInAMT As Double
        OPJobMainAmt = OPJobMainIn
        OPJobAltAmt = OPJobAltIn
        OPJobSubAmt = OPJobSubIn
        ClosingMainInAMT = OPJobMainInAMT
        ClosingAltInAMT = OPJobAltInAMT
        ClosingSubInAMT = OPJobSubInAMT
        ' Dat is the voucher date from tran1 and is what the Dated column shows. ItemSerialNumer's
        ' own dated field is used only for filtering and grouping.
        SQLString = "select (select dated from tran1 where vchcode = ItemSerialNumer.VchCode ) as Dat, dated,VchCode,VchType, VchNo, ItemCode,"
        If InventorySettings.udtInvSerialNoDet.MaintainItemSerialWarranty = True Then
            ' The warranty date is the latest wardated among rows with the same item and mccode
            ' and a positive MainQty; it is not limited to this serial number. This field exists
            ' only when the setting is on, and the loop reads it under the same test.
            SQLString = SQLString & "(select max(wardated)   from ItemSerialNumer as isn where isn.ItemCode = ItemSerialNumer.itemcode and isn.mccode=ItemSerialNumer.mccode and MainQty >0 )as warrantydate ,"
        End If
        ' Iname and pname are looked up per row. pname is the master name whose code appears in
        ' tran1.v1 for the voucher, and it fills the Particulars column.
        SQLString = SQLString & "(select name from master1 where code=ItemSerialNumer.ItemCode) as Iname, "
        SQLString = SQLString & "(select name from master1 as m where m.code in (select v1 from tran1 as t where t.vchcode=ItemSerialNumer.vchcode)) as pname, "

        ' inqty, altinqty, subinqty and Inamt are totals for this serial within the same voucher,
        ' item, mccode and bincode. Every grouped row that shares those four values therefore
        ' carries the same totals. The loop uses these totals, not the row's own mainqty, for the
        ' quantity cells and the balance.
        SQLString = SQLString & " (select sum(mainqty) from ItemSerialNumer as i where i.vchcode=ItemSerialNumer.vchcode  and i.itemcode=ItemSerialNumer.itemcode"
        SQLString = SQLString & " and i.mccode=ItemSerialNumer.mccode and i.bincode=ItemSerialNumer.bincode and SerialNo ='" & SerialNoSql & "') as inqty,"
        SQLString = SQLString & " (select sum(altqty) from ItemSerialNumer as i where i.vchcode=ItemSerialNumer.vchcode  and i.itemcode=ItemSerialNumer.itemcode"
        SQLString = SQLString & "  and i.mccode=ItemSerialNumer.mccode and i.bincode=ItemSerialNumer.bincode and SerialNo ='" & SerialNoSql & "') as altinqty,"
        SQLString = SQLString & " (select sum(subqty) from ItemSerialNumer as i where i.vchcode=ItemSerialNumer.vchcode  and i.itemcode=ItemSerialNumer.itemcode"
        SQLString = SQLString & " and i.mccode=ItemSerialNumer.mccode and i.bincode=ItemSerialNumer.bincode and SerialNo ='" & SerialNoSql & "' ) as subinqty,"

        SQLString = SQLString & "(select sum(v1) from ItemSerialNumer as i where i.vchcode=ItemSerialNumer.vchcode  and i.itemcode=ItemSerialNumer.itemcode"
        SQLString = SQLString & " and i.mccode=ItemSerialNumer.mccode and i.bincode=ItemSerialNumer.bincode and SerialNo ='" & SerialNoSql & "') as Inamt,"
        ' scode takes one series code from a tran2 line for the item. It is used only in the
        ' item's Tag.
        SQLString = SQLString & "(select top 1 seriescode from tran2 as t where t.mastercode1=itemserialnumer.ItemCode) as scode,"
        SQLString = SQLString & "SerialNo, mrp, saleprice1, saleprice2, saleprice3, "
        ' All 20 description fields are selected when flag 13 is on, whatever DescriptionNumber
        ' is. The GROUP BY gets the same list, because every plain selected column has to appear
        ' there.
        If ReportFilters(13) = "Y" Then
            SQLString = SQLString & "des1, des2, des3, des4, des5, des6, des7, des8, des9, des10, des11, des12, des13, des14, des15, des16, des17, des18, des19, des20,"
        End If
        ' Each result row is one group of identical ItemSerialNumer values. The plain quantity and
        ' v columns are part of the grouping key.
        SQLString = SQLString & "mainqty, altqty,subqty,sum(mainqty) as mqty,v1,sum(v3)as Amt,v2,v3 from ItemSerialNumer "
        ' Only vouchers with a tran2 line whose trantype is 1 and whose v65 is nonzero, dated
        ' inside the range, qualify. The range is applied twice: once to tran2 inside the subquery
        ' and once to the ItemSerialNumer row. Both bounds come from Getdate4Master, and its
        ' result is placed as-is after the comparison operator.
        SQLString = SQLString & "where   vchcode  in(select vchcode from tran2 as t where trantype = 1 and v65 <> 0  " & AndConditionOP & "  and dated <=" & Getdate4Master(CDate(ReportFilters(1)), 0, False) & " ) " & AndConditionOP & "   and dated <=" & Getdate4Master(CDate(ReportFilters(1)), 0, False) & ""
        If ReportFilters(2) = "Y" Then
            ' The item name in ReportFilters(3) is turned into its code by
            ' MasterData.MasterName2Code and joined in as an unquoted value.
            SQLString = SQLString & " and  ItemCode =" & MasterData.MasterName2Code(ReportFilters(3), 6, 0) & ""
        End If
        ' The serial filter uses the quote-doubled text, so it matches only this exact serial
        ' number.
        SQLString = SQLString & " and SerialNo ='" & SerialNoSql & "'"

        ' ReportFilters(4) selects the mccode filter: ALL adds nothing, GROUP uses the groups in
        ' ReportFilters(5), ONE uses the name in ReportFilters(6), and SELECTED uses the code list
        ' in AppGlobals.TempSelectedMC. Any other value adds no mccode filter.
        If ReportFilters(4) = "ALL" Then
            SQLString = SQLString & ""
        ElseIf ReportFilters(4) = "GROUP" Then
            ' GetGroupCodesStr's text is followed directly by -1 inside the IN list, so it must
            ' either be empty or end with a comma for the SQL to parse. An empty result gives
            ' parentgrp in (-1).
            SQLString = SQLString & " and  MCCode in (select code from master1 where parentgrp in (" & GetGroupCodesStr(ReportFilters(5)) & "-1))"
        ElseIf ReportFilters(4) = "ONE" Then
            ' The single mccode name in ReportFilters(6) is converted to its code and compared
            ' with equality.
            SQLString = SQLString & " and MCCode = " & MasterData.MasterName2Code(ReportFilters(6), 11, 0) & " "
        ElseIf ReportFilters(4) = "SELECTED" Then
            ' AppGlobals.TempSelectedMC is placed inside the IN list as it stands, so it must be a
            ' non-empty, comma-separated list of codes.
            SQLString = SQLString & " and MCCode in ( " & AppGlobals.TempSelectedMC & ") "
        End If

        ' The grouping keys include mccode and bincode, which are not selected. Two rows with the
        ' same voucher and values but different locations therefore stay separate rows.
        SQLString = SQLString & " group by  dated,VchCode,VchType, VchNo,ItemCode,SerialNo,mrp,saleprice1, saleprice2, saleprice3, mainqty, altqty,subqty,v1,v2,v3,mccode,bincode"
        If ReportFilters(13) = "Y" Then
            SQLString = SQLString & ",des1, des2, des3, des4, des5, des6, des7, des8, des9, des10, des11, des12, des13, des14, des15, des16, des17, des18, des19, des20"
        End If
        ' No ORDER BY is given, so rows arrive in whatever order the database returns them, and
        ' the running balance follows that order.
        rs = QueryExecutor.RunSqlQueryReturn(SQLString, 1)
        RowCounter = 1
        i = 0
        al = -1
        totno = -1
        ' The balance starts from the opening main quantity, which is 0 for an as-on report.
        srqty = OPJobMainIn
        If rs.RecordCount > 0 Then

            Do While rs.EOF = False
                ' AppGlobals.reportAbort must be False on entry for any row to be added. This method
                ' sets it to True on both of its exits and never resets it, so the caller has to
                ' clear it before each new load; while the loop runs, setting it to True elsewhere
                ' stops the load after the current row.
                If AppGlobals.reportAbort = True Then rs.Close() : Exit Sub
                ' Value is RowCounter over RecordCount as a percentage, taken before RowCounter is
                ' incremented, so with 4 rows the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (RowCounter / rs.RecordCount) * 100
                RowCounter += 1
                ' Slots 0 to 16 are blanked each row. Branches further down that advance i without
                ' writing rely on this to leave an empty cell when their slot falls in that range.
                tmpLine(0) = ""
                tmpLine(1) = ""
                tmpLine(2) = ""
                tmpLine(3) = ""
                tmpLine(4) = ""
                tmpLine(5) = ""
                tmpLine(6) = ""
                tmpLine(7) = ""
                tmpLine(8) = ""

                tmpLine(9) = ""
                tmpLine(10) = ""
                tmpLine(11) = ""
                tmpLine(12) = ""
                tmpLine(13) = ""
                tmpLine(14) = ""
                tmpLine(15) = ""
                tmpLine(16) = ""
                ' i restarts at 0 for each row because cells are placed purely by position.
                i = 0
                ' mainqty comes from inqty, the voucher-level total for this serial. A NULL leaves
                ' it at 0, which blanks both the Main In and Main Out cells.
                mainqty = 0
                INALT = 0
                If IsDBNull(rs.Fields("inqty").Value) = False Then mainqty = rs.Fields("inqty").Value
                ' srqty gains the quantity whether or not the main quantity columns are shown, so
                ' Balance is always the running main total.
                srqty = srqty + mainqty

                ' When the company date type matches the system type, the date goes through
                ' getdatefrom; otherwise it is formatted as dd-MM-yyyy.
                If AppGlobals.Comp_CompanyDateType = SystemDateType Then
                    tmpLine(i) = getdatefrom((rs.Fields("Dat").Value))
                Else
                    tmpLine(i) = Format((rs.Fields("Dat").Value), "dd-MM-yyyy")
                End If
                i += 1

                '------------ voucher No
                If IsDBNull(rs.Fields("VchNo").Value) = False Then tmpLine(i) = rs.Fields("VchNo").Value
                i += 1

                '------------- voucher type
                If (rs.Fields("VchType").Value) = 0 Then
                    ' Voucher type 0 rows show Opn; every other type gets its short name from
                    ' MasterData.Vchtype2ShortName.
                    tmpLine(i) = "Opn"
                Else
                    tmpLine(i) = MasterData.Vchtype2ShortName((rs.Fields("VchType").Value))
                End If
                i += 1
                '------------ Party Name
                If IsDBNull(rs.Fields("pname").Value) = False Then tmpLine(i) = rs.Fields("pname").Value
                i += 1
                If ReportFilters(15) = "Y" Then
                    ' The Iname value is assigned straight to the cell only when the Item Name
                    ' column exists, which keeps the index in step with the header.
                    tmpLine(i) = rs.Fields("Iname").Value
                    i += 1
                End If
                '----------- main qty in
                If ReportFilters(8) = "Y" Then

                    ' A positive total goes to Main In and a negative one to Main Out, shown as
                    ' its absolute value; zero leaves both blank. Example: inqty -2 gives an empty
                    ' Main In and 2.00 in Main Out.
                    If mainqty > 0 Then
                        tmpLine(i) = FormatDouble(mainqty, 2)
                        ' Footer totals are kept as formatted strings at the same index as the
                        ' cell. A blank slot is first set to 0, and the string is converted back
                        ' to a number for the addition, so "12.50" plus 3 becomes "15.50".
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDouble(Throw_Total_Footer(i) + mainqty, 2)
                        i += 1
                    Else
                        tmpLine(i) = ""
                        i += 1
                    End If
                End If
                '----------- alt qty in
                If ReportFilters(9) = "Y" Then

                    ' Alt In follows the main rule using altinqty. On a value that is not
                    ' positive, the cell is set empty and the index still moves on.
                    If rs.Fields("altinqty").Value > 0 Then
                        If IsDBNull(rs.Fields("altinqty").Value) = False Then
                            tmpLine(i) = FormatDouble(rs.Fields("altinqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDouble(Throw_Total_Footer(i) + rs.Fields("altinqty").Value, 2)
                        End If
                        i += 1
                    Else
                        tmpLine(i) = ""
                        i += 1
                    End If
                End If
                '----------- sub qty in
                If ReportFilters(10) = "Y" Then
                    ' Sub In follows the same rule as Alt In, using subinqty.
                    If rs.Fields("subinqty").Value > 0 Then
                        If IsDBNull(rs.Fields("subinqty").Value) = False Then
                            tmpLine(i) = FormatDouble(rs.Fields("subinqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDouble(Throw_Total_Footer(i) + rs.Fields("subinqty").Value, 2)
                        End If
                        i += 1
                    Else
                        tmpLine(i) = ""
                        i += 1
                    End If
                End If

                ' In the Out section OPJobMainAmt gains the signed main quantity, so it tracks the
                ' closing main quantity only while flag 8 is on. The closing label also needs flag
                ' 8, so the two agree.
                If ReportFilters(8) = "Y" Then
                    OPJobMainAmt += mainqty
                    If mainqty < 0 Then
                        tmpLine(i) = FormatDouble(mainqty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDouble(Throw_Total_Footer(i) + (mainqty * -1), 2)
                        i += 1
                    Else
                        tmpLine(i) = ""
                        i += 1
                    End If
                End If
                If ReportFilters(9) = "Y" Then
                    ' When altinqty is NULL, the index still advances so later cells keep their
                    ' columns; nothing is written to the slot and the closing alt quantity is
                    ' unchanged.
                    If IsDBNull(rs.Fields("altinqty").Value) = False Then
                        OPJobAltAmt += rs.Fields("altinqty").Value
                        If rs.Fields("altinqty").Value < 0 Then
                            tmpLine(i) = FormatDouble(rs.Fields("altinqty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDouble(Throw_Total_Footer(i) + (rs.Fields("altinqty").Value * -1), 2)
                            i += 1
                        Else
                            tmpLine(i) = ""
                            i += 1
                        End If
                    Else
                        i += 1
                    End If
                End If
                ' Sub Out follows the alt pattern: it adds subinqty to OPJobSubAmt and shows
                ' negatives as absolute values.
                If ReportFilters(10) = "Y" Then
                    If IsDBNull(rs.Fields("subinqty").Value) = False Then
                        OPJobSubAmt += rs.Fields("subinqty").Value
                        If rs.Fields("subinqty").Value < 0 Then
                            tmpLine(i) = FormatDouble(rs.Fields("subinqty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDouble(Throw_Total_Footer(i) + (rs.Fields("subinqty").Value * -1), 2)
                            i += 1
                        Else
                            tmpLine(i) = ""
                            i += 1
                        End If
                    Else
                        i += 1
                    End If
                End If
                ' Balance shows srqty after this row; for example, an opening of 5 followed by
                ' rows of 3 and -2 shows 8.00 and then 6.00. Quantities in cells and footers use
                ' two decimals, while the opening and closing labels use the inventory decimal
                ' settings.
                tmpLine(i) = FormatDouble(srqty, 2)
                i += 1
                If ReportFilters(11) = "Y" Then

                    ' MRP and the three sale prices are read straight from the row and formatted
                    ' to two decimals, under the same flags that added their headers.
                    tmpLine(i) = FormatDouble(rs.Fields("mrp").Value, 2)
                    i += 1
                End If

                If InventorySettings.udtInvSerialNoDet.MaintainItemSerialWarranty = True Then

                    ' Warrantydate is the field added to the SQL under the same setting; the date
                    ' is always shown as dd-MM-yyyy.
                    tmpLine(i) = Format((rs.Fields("Warrantydate").Value), "dd-MM-yyyy")
                    i += 1
                End If
                If ReportFilters(12) = "Y" Then

                    tmpLine(i) = FormatDouble(rs.Fields("saleprice1").Value, 2)
                    i += 1
                    tmpLine(i) = FormatDouble(rs.Fields("saleprice2").Value, 2)
                    i += 1
                    tmpLine(i) = FormatDouble(rs.Fields("saleprice3").Value, 2)
                    i += 1
                End If
                ' Amounts come from Inamt, the voucher-level sum of v1 for this serial. The side
                ' is chosen by the sign of mainqty, not of the amount, and the amount is shown
                ' with its stored sign. All three closing amounts add the same Inamt whenever it
                ' is not NULL.
                If ReportFilters(14) = "Y" Then
                    If IsDBNull(rs.Fields("Inamt").Value) = False Then

                        ClosingMainInAMT += rs.Fields("Inamt").Value
                        ClosingAltInAMT += rs.Fields("Inamt").Value
                        ClosingSubInAMT += rs.Fields("Inamt").Value
                        If mainqty > 0 Then

                            ' A positive quantity puts the amount under Amount In and adds it to
                            ' that column's footer total.
                            tmpLine(i) = FormatDouble(rs.Fields("Inamt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDouble(Throw_Total_Footer(i) + rs.Fields("Inamt").Value, 2)
                            i += 1
                        Else
                            tmpLine(i) = ""
                            i += 1
                        End If
                    Else
                        i += 1
                    End If
                    ' With a zero mainqty both amount cells are blank, though the closing amounts
                    ' still include Inamt.
                    If mainqty < 0 Then

                        If IsDBNull(rs.Fields("Inamt").Value) = False Then
                            tmpLine(i) = FormatDouble(rs.Fields("Inamt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDouble(Throw_Total_Footer(i) + rs.Fields("Inamt").Value, 2)
                        End If
                        i += 1
                    Else
                        tmpLine(i) = ""
                        i += 1
                    End If
                End If

                ' Cells are filled from des1 up to DescriptionNumber, matching the header ladder
                ' case for case. Each value is assigned straight to a String, so a NULL
                ' description field raises a conversion error here.
                If ReportFilters(13) = "Y" Then
                    If InventorySettings.udtInvSerialNoDet.DescriptionNumber = 1 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 2 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 3 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 4 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 5 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 6 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 7 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 8 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 9 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 10 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 11 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 12 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 13 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des13").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 14 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des13").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des14").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 15 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des13").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des14").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des15").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 16 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des13").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des14").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des15").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des16").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 17 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des13").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des14").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des15").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des16").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des17").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 18 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des13").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des14").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des15").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des16").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des17").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des18").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 19 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des13").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des14").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des15").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des16").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des17").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des18").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des19").Value
                        i += 1
                    ElseIf InventorySettings.udtInvSerialNoDet.DescriptionNumber = 20 Then
                        tmpLine(i) = rs.Fields("des1").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des2").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des3").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des4").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des5").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des6").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des7").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des8").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des9").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des10").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des11").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des12").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des13").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des14").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des15").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des16").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des17").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des18").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des19").Value
                        i += 1
                        tmpLine(i) = rs.Fields("des20").Value
                        i += 1
                    End If
                End If
                ' Insert_listview_Alternateitem is given the finished cell array before the
                ' ListViewItem is created and added.
                Insert_listview_Alternateitem(MastList, tmpLine, 0, 1, 1, 1, 0)
                ' The ListViewItem is built from the whole 37-slot array: the first slot becomes
                ' its text and the rest become subitems. Slots past the last column are not
                ' displayed.
                Item = New ListViewItem(tmpLine)

                ' Rows where the running main balance has gone below zero are drawn in red.
                If srqty < 0 Then
                    Item.ForeColor = Color.Red
                End If
                ' The Tag holds three fields, each ending in a semicolon: a code, the voucher type
                ' and scode. For vchtype 0 rows the code is the ItemCode; for every other row it
                ' is the VchCode.
                If rs.Fields("VchType").Value = 0 Then
                    Item.Tag = rs.Fields("ItemCode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("scode").Value & ";"
                Else
                    Item.Tag = rs.Fields("VchCode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("scode").Value & ";"
                End If
                MastList.Items.Add(Item)
                rs.MoveNext()
            Loop
            ' The closing line is built like the opening header, with closing quantities from the
            ' OPJob…Amt values and closing amounts from the Closing…AMT values. It is written only
            ' when the main query returned rows.
            If ReportFilters(8) = "Y" Then
                Lbl_Footer2.Text = "Closing .: "
                Lbl_Footer2.Text = Lbl_Footer2.Text & " Main :" & GetFormat(CStr(OPJobMainAmt), InventorySettings.QtyDecimal)
                If ReportFilters(14) = "Y" Then
                    Lbl_Footer2.Text = Lbl_Footer2.Text & FormatDouble(ClosingMainInAMT, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If ReportFilters(9) = "Y" Then
                    Lbl_Footer2.Text = Lbl_Footer2.Text & ";"
                End If
            End If
            If ReportFilters(9) = "Y" Then
                ' The alt part gets a trailing semicolon only when the sub flag is also on, so the
                ' last enabled part never ends with a separator.
                Lbl_Footer2.Text = Lbl_Footer2.Text & " Alt :" & GetFormat(CStr(OPJobAltAmt), InventorySettings.AltQtyDecimal)
                If ReportFilters(14) = "Y" Then
                    Lbl_Footer2.Text = Lbl_Footer2.Text & FormatDouble(ClosingAltInAMT, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If ReportFilters(10) = "Y" Then
                    Lbl_Footer2.Text = Lbl_Footer2.Text & ";"
                End If
            End If
            If ReportFilters(10) = "Y" Then
                ' The sub part is always last and formats the closing sub quantity with the
                ' sub-unit decimals.
                Lbl_Footer2.Text = Lbl_Footer2.Text & " Sub :" & GetFormat(CStr(OPJobSubAmt), InventorySettings.SubUnitDecimal)
                Lbl_Footer2.Text = Lbl_Footer2.Text
                If ReportFilters(14) = "Y" Then
                    Lbl_Footer2.Text = Lbl_Footer2.Text & FormatDouble(ClosingSubInAMT, DefaultInfoSettings.CurrencyDecimalPlace)
                End If
            End If

        End If
        ' Closed whether or not any rows came back; an abort inside the loop closes it there
        ' instead.
        rs.Close()

        ' The array returned by SetFooterValue4View1 replaces the caller's footer totals through
        ' the ByRef parameter.
        Throw_Total_Footer = SetFooterValue4View1(MastList, Throw_Total_Footer)

        ' On this normal end, the flags are set and the progress bar is hidden just as in the
        ' early return at the top. An abort inside the loop leaves without these steps, so the bar
        ' stays visible and no footer or closing line is written.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
