' Builds the duplicate serial number stock report in a ListView. One SQL query finds serial
' numbers that ItemSerialNumer records under more than one item code and sums each serial's
' quantities up to the as-on date, and a loop turns each result row into a list row. The columns
' are chosen first from the "Y"/"N" switches and the inventory settings. The SQL and the
' row-filling code then test the same switches in the same order, so each cell lands under its
' header. Quantity cells add into Throw_Total_Footer by column index as rows are built, and shared
' AppGlobals flags together with the ByRef ReportReload decide whether a call rebuilds the report
' or leaves it as it is.
Imports ADODB
Partial Public Class SerialNoRepModule

    ''' <summary>
    ''' Fills MastList with one row per serial number that is recorded under more than one item, as
    ''' of the date in ReportFilters(3). ReportFilters is read by position. 0 is the filter mode
    ''' (ALL, GROUP, ONE, SELECTED or CATEGORY), 1 is the group name, and 2 is the item or category
    ''' name. 4 to 13 are "Y"/"N" switches for location, main qty, alt qty, sub qty, MRP, sale
    ''' prices, descriptions, value, bin and supplier. Throw_Total_Footer slot n belongs to column
    ''' n, so it needs a slot for every column index that can carry a quantity.
    ''' AppGlobals.reportAbort must be False on entry: the loop stops at its first row while it is
    ''' True, and this method only ever sets it to True.
    ''' </summary>
    Public Sub loadItemSerialNoDuplicate(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Several columns depend on these inventory settings as well as on the switches: supplier,
        ' MRP, the sale price columns and the descriptions. The header code and the row code both
        ' read the same bc fields. Any setting that adds a header must also add exactly one
        ' matching cell in the loop, or every later cell in that row shifts under the wrong
        ' column.
        Dim bc As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Counts the rows read so far, plus one, and serves as the numerator of the progress
        ' percentage. It is set to 1 just before the loop, so the first row already shows a
        ' non-zero share.
        Dim GetSlNo As Long
        ' Holds a vchtype condition that is glued straight after an alias and a dot, as in "s1." &
        ' filtersql, so it must begin with the bare column name. It is used only in the ISMQty,
        ' ISAQty and ISSQty lookups and never in the summed totals.
        Dim filtersql As String
        ' When the refresh box is ticked and ReportReload is already True, this call does no work
        ' and the list keeps what it shows. ReportReload is True after any run of this method that
        ' gets past this test. Any other combination of the two values goes on to a full rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These are the same two global flags that a normal finish sets at the end, so a
            ' skipped refresh leaves the globals in the same state as a completed run.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents handles pending window messages, so the hidden progress bar is repainted
            ' before control goes back to the caller.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' This is set before any other work, so a later call with the refresh box ticked takes the
        ' early return above. Because the parameter is ByRef, the caller's own variable changes.
        ' This method never sets it back to False.
        ReportReload = True
        ' The heading is written before the query runs, so it is already shown if the query or the
        ' loop stops early.
        LableHading.Text = "Item Duplicate Serial Number Stock"
        ' The list is rebuilt from nothing on each run. Rows and columns are removed, and Refresh
        ' repaints the empty control at once, before the slow query starts.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The footer array goes in together with the labels. The loop later turns an empty or
        ' blank slot into 0 before adding to it, so the totals start from whatever state this call
        ' leaves the slots in.
        ClearReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The two vchtype lists differ only in 39. It is excluded when the job-work setting is off
        ' and kept when the setting is on. The choice affects only the places where filtersql is
        ' inserted.
        If bc.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            filtersql = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            filtersql = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        ' Columns are added in a fixed order, and the loop fills SQ in that same order, so SQ(n)
        ' is shown under column n. Item Name is always column 0, and each optional column shown
        ' shifts every later one by one. Adding, removing or moving a column here needs the same
        ' change in the row code and, for a quantity column, in the footer slot it adds into.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        ' Location comes first among the optional columns and Bin comes after it. In every branch,
        ' the row code writes MCName before BinName to match this order.
        If ReportFilters(4) = "Y" Then MastList.Columns.Add("Location", 200, HorizontalAlignment.Left)
        If ReportFilters(12) = "Y" Then MastList.Columns.Add("Bin Name", 200, HorizontalAlignment.Left)
        ' This first quantity set shows the looked-up figures ISMQty, ISAQty and ISSQty. The row
        ' code fills them only when the item, v4, location or bin differs from the previous row,
        ' and leaves them blank otherwise. The second set, after Serial No, shows the per-serial
        ' sums on every row.
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(6) = "Y" Then MastList.Columns.Add("Alt. Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
        ' The column needs both the switch and the MaintainNameofSupplier setting. The row code
        ' tests the same pair before it writes SupplierName, so the number of cells matches the
        ' number of headers.
        If ReportFilters(13) = "Y" Then
            If bc.udtInvSerialNoDet.MaintainNameofSupplier = True Then
                MastList.Columns.Add("Supplier Name", 150, HorizontalAlignment.Left)
            End If
        End If
        ' Serial No always appears. It comes after all the location, bin, first-set quantity and
        ' supplier columns, so its index is 1 plus the number of those columns shown. For example,
        ' with only location and main qty shown, Serial No is column 3.
        MastList.Columns.Add("Serial No", 200, HorizontalAlignment.Left)

        ' This is the second quantity set, filled on every row from the sums SMQty, SAQty and
        ' SSQty over the serial's dated rows.
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
        ' Value appears only together with Main Qty, directly after it. The row code fills it from
        ' SAmt under the same pair of switches, but the loop adds nothing for it to any footer
        ' slot.
        If ReportFilters(5) = "Y" And ReportFilters(11) = "Y" Then MastList.Columns.Add("Value", 100, HorizontalAlignment.Right)
        If ReportFilters(6) = "Y" Then MastList.Columns.Add("Alt. Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)

        ' MRP needs the switch and the MaintainMRP setting together. The row code reads mrp under
        ' the same two conditions.
        If ReportFilters(8) = "Y" Then
            If bc.udtInvSerialNoDet.MaintainMRP = True Then
                MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
            End If
        End If
        ' NumberofPriceFld 1 gives one price column and 2 gives two. Any other value, 0 included,
        ' gives three. The header texts come from the configured price names, and the row code
        ' branches the same way to read saleprice1 through saleprice3.
        If ReportFilters(9) = "Y" Then
            If bc.udtInvSerialNoDet.NumberofPriceFld = 1 Then
                MastList.Columns.Add(bc.udtInvSerialNoDet.SerialNoSalePriceName1, 100, HorizontalAlignment.Right)
            ElseIf bc.udtInvSerialNoDet.NumberofPriceFld = 2 Then
                MastList.Columns.Add(bc.udtInvSerialNoDet.SerialNoSalePriceName1, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(bc.udtInvSerialNoDet.SerialNoSalePriceName2, 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(bc.udtInvSerialNoDet.SerialNoSalePriceName1, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(bc.udtInvSerialNoDet.SerialNoSalePriceName2, 100, HorizontalAlignment.Right)
                MastList.Columns.Add(bc.udtInvSerialNoDet.SerialNoSalePriceName3, 100, HorizontalAlignment.Right)
            End If
        End If

        ' Description columns need the MaintainDescription setting and the switch. A
        ' DescriptionNumber from 1 to 20 adds that many columns, Desc 1 up to Desc n, and any
        ' other value adds none. The row code reads des1 to desn under the same tests. For
        ' example, DescriptionNumber 3 gives Desc 1 to Desc 3, filled from des1, des2 and des3.
        If bc.udtInvSerialNoDet.MaintainDescription = True Then
            If ReportFilters(10) = "Y" Then
                If bc.udtInvSerialNoDet.DescriptionNumber = 1 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 2 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 3 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 4 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 5 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 6 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 7 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 8 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 9 Then
                    MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 10 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 11 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 12 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 13 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 14 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 15 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 16 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 17 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 18 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 19 Then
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
                ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 20 Then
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
        End If
        ' This is called only after the last column has been added, so it sees the complete header
        ' set for this run.
        ApplyListviewheader(MastList)
        ' Details view is the view that shows columns and subitems. Grid lines and full-row
        ' selection take effect in that view.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The second clear comes after the columns are built and before the header labels below
        ' are written, so the text set next is the only header text for this run.
        ClearReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Header4 names the item filter. A mode other than the five listed leaves the label as the
        ' clear above left it, and the query below adds no item condition for such a mode either.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Items "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Items"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If
        ' CDate reads ReportFilters(3) with the current culture's rules. The same conversion feeds
        ' every date bound in the query, so text it cannot parse raises an exception here, before
        ' any SQL is built or run.
        If AppGlobals.Comp_CompanyDateType = CompDtTypeCurrDt Then
            Lbl_Header5.Text = "Report as on : " & FormatDisplayDate(CDate(ReportFilters(3)))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        ' SQ holds one row's cell texts, with slot n for column n. The most columns this method
        ' can add is 36: Item Name, Location, Bin, three quantities, Supplier, Serial No, three
        ' quantities, Value, MRP, three prices and 20 descriptions. A row therefore writes at most
        ' slots 0 to 35, and the loop blanks slots 0 to 37 before each row.
        Dim SQ(39) As String
        GetProcessList("ItemSerialNoDuplicate", MastList)
        Dim LstRow As ListViewItem
        ' The summed columns carry no table prefix. rpt selects no mainqty, altqty, subqty or v3,
        ' so these sums come from the its3 rows joined below. SMQty, SAQty and SSQty feed the
        ' second quantity set, and SAmt feeds the Value column.
        Dim sql As String = "select DISTINCT rpt.serialno,rpt.itemcode,rpt.mrp,rpt.mccode,rpt.v4,rpt.bincode,rpt.supplier,sum(mainqty) as SMQty,sum(altqty) as SAQty,sum(Subqty) as SSQty,sum(v3) as  SAmt "
        ' Each name is fetched by a correlated subquery on master1 by code, and the column is NULL
        ' when no master1 row matches. The loop writes a NULL SupplierName as empty text.
        sql = sql & " , (select name from master1 as m1 where m1.code=rpt.itemcode) as IName "
        sql = sql & ",(select name from master1 as m1 where m1.code=rpt.supplier) as SupplierName"
        sql = sql & ",(select name from master1 as m2 where m2.code=rpt.mccode) as MCName"
        sql = sql & ",(select name from master1 as m2 where m2.code=rpt.BinCode) as BinName"
        ' Sale prices and descriptions are selected only under their switches. rpt and the GROUP
        ' BY add the same columns under the same switches, and the loop reads prices and
        ' descriptions only under those switches too, so these fields are never read unless they
        ' were selected.
        If ReportFilters(9) = "Y" Then
            sql = sql & "  ,rpt.saleprice1, rpt.saleprice2, rpt.saleprice3"
        End If
        ' All twenty description columns are selected whenever the switch is on, whatever
        ' DescriptionNumber is. The loop reads only the first DescriptionNumber of them.
        If ReportFilters(10) = "Y" Then
            sql = sql & " ,rpt.des1, rpt.des2, rpt.des3, rpt.des4, rpt.des5, rpt.des6, rpt.des7, rpt.des8, rpt.des9, rpt.des10, rpt.des11, rpt.des12, rpt.des13, rpt.des14, rpt.des15, rpt.des16,rpt.des17,rpt.des18, rpt.des19, rpt.des20"
        End If
        ' The ISMQty, ISAQty and ISSQty subqueries come in four forms, chosen by the Location and
        ' Bin switches. The match always includes item code and v4, and adds mccode or BinCode
        ' only when that column is shown. None of them matches on serial number, so the figure
        ' belongs to the row's item, v4 and shown location or bin, not to the serial. The loop
        ' picks its branch by the same two switches.
        If ReportFilters(4) = "Y" And ReportFilters(12) = "Y" Then
            If ReportFilters(5) = "Y" Then
                ' TOP 1 returns one quantity from one matching row, not a sum. No ORDER BY is
                ' given, so which matching row supplies the figure is left to the database. The
                ' row must pass the filtersql vchtype test, must not belong to a tran2 voucher
                ' with V65 = 0 and TRANTYPE = 1, and must be dated on or before the as-on date.
                sql = sql & ",(select top 1 mainqty from itemserialnumer as s1 where s1." & filtersql & " and s1.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s1.itemcode=rpt.itemcode and s1.mccode=rpt.mccode and s1.BinCode=rpt.BinCode and s1.v4=rpt.v4 "
                ' funcDateValue's result goes straight after "<=" with no quotes added here, so it
                ' must come back as a complete SQL date literal.
                sql = sql & " and s1.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISMQty"
            End If
            If ReportFilters(6) = "Y" Then
                sql = sql & ",(select top 1 altqty from itemserialnumer as s2 where s2." & filtersql & " and s2.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s2.itemcode=rpt.itemcode and s2.mccode=rpt.mccode and s2.BinCode=rpt.BinCode and s2.v4=rpt.v4 "
                sql = sql & " and s2.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISAQty"
            End If
            If ReportFilters(7) = "Y" Then
                sql = sql & ",(select top 1 subqty from itemserialnumer as s3 where s3." & filtersql & " and s3.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s3.itemcode=rpt.itemcode and s3.mccode=rpt.mccode and s3.BinCode=rpt.BinCode and s3.v4=rpt.v4 "
                sql = sql & " and s3.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISSQty"
            End If
        ElseIf ReportFilters(4) = "N" And ReportFilters(12) = "Y" Then
            If ReportFilters(5) = "Y" Then
                sql = sql & ",(select top 1 mainqty from itemserialnumer as s1 where s1." & filtersql & " and s1.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s1.itemcode=rpt.itemcode and s1.BinCode=rpt.BinCode and s1.v4=rpt.v4 "
                sql = sql & " and s1.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISMQty"
            End If
            If ReportFilters(6) = "Y" Then
                sql = sql & ",(select top 1 altqty from itemserialnumer as s2 where s2." & filtersql & " and s2.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s2.itemcode=rpt.itemcode and s2.BinCode=rpt.BinCode and s2.v4=rpt.v4 "
                sql = sql & " and s2.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISAQty"
            End If
            If ReportFilters(7) = "Y" Then
                sql = sql & ",(select top 1 subqty from itemserialnumer as s3 where s3." & filtersql & " and s3.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s3.itemcode=rpt.itemcode and s3.BinCode=rpt.BinCode and s3.v4=rpt.v4 "
                sql = sql & " and s3.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISSQty"
            End If
        ElseIf ReportFilters(4) = "Y" And ReportFilters(12) = "N" Then
            If ReportFilters(5) = "Y" Then
                sql = sql & ",(select top 1 mainqty from itemserialnumer as s1 where s1." & filtersql & " and s1.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and  s1.itemcode=rpt.itemcode and s1.mccode=rpt.mccode and s1.v4=rpt.v4 "
                sql = sql & " and s1.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISMQty"
            End If
            If ReportFilters(6) = "Y" Then
                sql = sql & ",(select top 1 altqty from itemserialnumer as s2 where s2." & filtersql & " and s2.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s2.itemcode=rpt.itemcode and s2.mccode=rpt.mccode and s2.v4=rpt.v4 "
                sql = sql & " and s2.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISAQty"
            End If
            If ReportFilters(7) = "Y" Then
                sql = sql & ",(select top 1 subqty from itemserialnumer as s3 where s3." & filtersql & " and s3.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s3.itemcode=rpt.itemcode and s3.mccode=rpt.mccode and s3.v4=rpt.v4 "
                sql = sql & " and s3.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISSQty"
            End If
        Else
            If ReportFilters(5) = "Y" Then
                sql = sql & ",(select top 1 mainqty from itemserialnumer as s1 where s1." & filtersql & " and s1.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s1.itemcode=rpt.itemcode and s1.v4=rpt.v4 "
                sql = sql & " and s1.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISMQty"
            End If
            If ReportFilters(6) = "Y" Then
                sql = sql & ",(select top 1 altqty from itemserialnumer as s2 where s2." & filtersql & " and s2.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and s2.itemcode=rpt.itemcode and s2.v4=rpt.v4 "
                sql = sql & " and s2.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISAQty"
            End If
            If ReportFilters(7) = "Y" Then
                sql = sql & ",(select top 1 subqty from itemserialnumer as s3 where s3." & filtersql & " and s3.vchcode not in(select vchcode from tran2 as t where V65 = 0 AND TRANTYPE = 1) and  s3.itemcode=rpt.itemcode and s3.v4=rpt.v4 "
                sql = sql & " and s3.dated <=" & funcDateValue(CDate(ReportFilters(3)), 0, False) & ""
                sql = sql & ") as ISSQty"
            End If
        End If
        ' rpt is the set of serial-number rows whose serial also appears under another item. The
        ' item filter is applied inside rpt, not to the outer its3 rows. DISTINCT folds the rows of
        ' a serial that agree in every selected column into one, so each its3 row below is summed
        ' once in its group, not once per voucher row and partner of the serial.
        sql = sql & "  from( select distinct its1.serialno,its1.ItemCode,its1.mccode,its1.v4,its1.supplier,its1.BinCode,its1.mrp"
        sql = sql & " "
        sql = sql & " "
        ' rpt must carry every column that the outer SELECT and GROUP BY name through rpt, so the
        ' prices are added here under the same switch as in the outer list.
        If ReportFilters(9) = "Y" Then
            sql = sql & " ,its1.saleprice1, its1.saleprice2, its1.saleprice3"
        End If
        ' For the same reason, the twenty description columns are added here under the same
        ' switch.
        If ReportFilters(10) = "Y" Then
            sql = sql & ",its1.des1, its1.des2, its1.des3, its1.des4, its1.des5, its1.des6, its1.des7, its1.des8, its1.des9, its1.des10, its1.des11, its1.des12, its1.des13, its1.des14, its1.des15, its1.des16, its1.des17, its1.des18, its1.des19, its1.des20"
        End If

        sql = sql & "    from ItemSerialNumer as its1 "
        ' The self-join pairs each serial-number row with every row that has the same serial
        ' number. The WHERE keeps a pair only when the two item codes differ, so a serial recorded
        ' under one item only drops out. That is what makes this a duplicate list. The test is in
        ' WHERE on its2, so a row with no partner is removed as well, and this LEFT JOIN returns
        ' the same rows an inner join would. An its1 row comes back once per partner row under
        ' another item, and the DISTINCT above folds these repeats into one.
        sql = sql & " left join ItemSerialNumer as its2 on its2.serialno = its1.serialno"
        sql = sql & " where its2.ItemCode <> its1.ItemCode"

        ' The item filter narrows its1, so only rows of the chosen items are listed. The partner
        ' row in its2 may belong to any item, so a serial of a chosen item that also sits under an
        ' unchosen item is still reported.
        If ReportFilters(0) = "ALL" Then
            ' ALL appends an empty string and adds no condition, so every item with a duplicated
            ' serial qualifies.
            sql = sql & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' getNewGroup's text is placed straight before the closing -1 of the IN list. Any
            ' codes it returns must therefore end with a comma to stay separate from -1. The -1
            ' keeps the list from being empty.
            sql = sql & " and  its1.itemcode in (select code from master1 where parentgrp in (" & getNewGroup(ReportFilters(1)) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            ' The item and category names are turned into codes by MasterData.MasterName2Code, and
            ' the code is inserted as text into the query.
            sql = sql & " and its1.itemcode = " & MasterData.MasterName2Code(ReportFilters(2), eMasterType.Item, 0) & " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedItem is inserted as it stands between the brackets, so it must hold a
            ' comma-separated list of item codes with at least one entry. It is a shared global
            ' that this method reads but never fills.
            sql = sql & " and its1.itemcode in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' The category code selects mastercode values from mastercategory, and these are
            ' matched against its1.itemcode.
            sql = sql & " and its1.itemcode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), eMasterType.ItemCategory, 0) & ")"

        End If

        ' This closes the derived table. From here on, the outer query refers to it only through
        ' the alias rpt.
        sql = sql & " )   as rpt"

        ' This join condition, which continues on the next string, admits an its3 row only when
        ' its3.serialno = rpt.serialno AND rpt.serialno is not null AND its3.ItemCode =
        ' rpt.itemCode AND its3.dated is on or before the as-on date. SMQty, SAQty, SSQty and SAmt
        ' are summed over every its3 row this condition admits, so changing it changes
        ' those per-serial totals.
        sql = sql & " left join ItemSerialNumer as its3 on (its3.serialno = rpt.serialno)   and (rpt.serialno is not null) "

        sql = sql & "and (its3.ItemCode = rpt.itemCode)  and  its3.dated <= " & SqlFormatter.funcDateValue(CDate(ReportFilters(3)), 0, False) & "  "

        ' These tests are on its3. An rpt row whose join found no its3 row has a NULL vchtype,
        ' which fails vchtype<>9, so that row is dropped. Only serials with at least one admitted
        ' its3 row dated on or before the as-on date appear.
        sql = sql & "    where "
        sql = sql & "  "

        ' The same tran2 voucher exclusion used in the quantity lookups applies to the rows that
        ' are summed.
        sql = sql & " its3.vchcode not in(select vchcode from tran2 as t where v65 = 0 and trantype = 1) "
        ' The sums exclude vchtype 9 here and do not apply the filtersql list. The summed set and
        ' the looked-up first set are therefore filtered on different vchtype values.
        sql = sql & " and  its3.vchtype<>9   "

        ' Every rpt column the SELECT lists appears here, including mccode, BinCode, v4 and
        ' supplier, which the correlated subqueries use. Any new non-summed column in the SELECT
        ' needs a matching entry. The sums are therefore per distinct combination of these rpt
        ' columns.
        sql = sql & " group by  rpt.serialno,rpt.itemcode,rpt.mccode,rpt.v4,rpt.mrp,rpt.v4,rpt.bincode,rpt.supplier"
        If ReportFilters(9) = "Y" Then
            sql = sql & " ,rpt.saleprice1, rpt.saleprice2, rpt.saleprice3"
        End If
        ' Through the join condition, its3.itemcode and its3.serialno always equal rpt.itemcode
        ' and rpt.serialno, so grouping on them splits no group.
        sql = sql & " ,its3.itemcode,its3.serialno"
        If ReportFilters(10) = "Y" Then
            sql = sql & " ,rpt.des1, rpt.des2, rpt.des3, rpt.des4, rpt.des5, rpt.des6, rpt.des7, rpt.des8, rpt.des9, rpt.des10, rpt.des11, rpt.des12, rpt.des13, rpt.des14, rpt.des15, rpt.des16,rpt.des17,rpt.des18, rpt.des19, rpt.des20"
        End If


        ' The object created with New here is replaced by the recordset returned on the next line.
        Dim rsserialno As New Recordset
        ' The full SQL runs once. The loop reads fields by name: itemcode, IName, v4, mccode,
        ' BinCode, MCName, BinName, SupplierName, the lookup and sum columns, serialno, mrp,
        ' prices and descriptions. Renaming an alias in the SQL needs the same change in the loop.
        rsserialno = QueryExecutor.RunSqlQueryReturn(sql, 1)
        GetSlNo = 1
        Dim i As Integer = 0
        ' These trackers hold the previous row's itemcode, v4, mccode and BinCode and are updated
        ' at the end of each row. The starting value of -1 means there is no previous row, so the
        ' first row counts as a change for every code other than -1.
        Dim lastNamecompare As Long = -1
        Dim LastMCCompare As Long = -1
        Dim LastBinCompare As Long = -1
        Dim LastVchCode As Long = -1

        ' BeginUpdate stops the list from repainting as each row is added. The abort exit and the
        ' normal end both call EndUpdate to resume painting.
        MastList.BeginUpdate()
        ' The loop reads from the first record to EOF and builds one list row per record. MoveNext
        ' at the end of the body advances the recordset.
        Do While rsserialno.EOF = False
            ' Checked once per row. Returning here skips the footer totals and the final flag
            ' reset, after repainting is resumed, the progress bar hidden and the recordset
            ' closed. Rows already added stay in the list.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                rsserialno.Close()
                Exit Sub
            End If
            ' Progress is GetSlNo out of RecordCount as a percentage, taken before the increment.
            ' With 4 rows the bar shows 25, 50, 75 and 100. With 3 rows the first value is 33.33,
            ' which becomes 33 when stored in the Integer property. This needs the recordset to
            ' report its real row count.
            PrgressBar.Value = (GetSlNo / rsserialno.RecordCount) * 100
            GetSlNo = GetSlNo + 1
            ' Every slot this method can write is reset to empty text, so a cell that a branch
            ' skips shows blank instead of the previous row's value.
            SQ(0) = ""
            SQ(1) = ""
            SQ(2) = ""
            SQ(3) = ""
            SQ(4) = ""
            SQ(5) = ""
            SQ(6) = ""
            SQ(7) = ""
            SQ(8) = ""
            SQ(9) = ""
            SQ(10) = ""
            SQ(11) = ""
            SQ(12) = ""
            SQ(13) = ""
            SQ(14) = ""
            SQ(15) = ""
            SQ(16) = ""
            SQ(17) = ""
            SQ(18) = ""
            SQ(19) = ""
            SQ(20) = ""
            SQ(21) = ""
            SQ(22) = ""
            SQ(23) = ""
            SQ(24) = ""
            SQ(25) = ""
            SQ(26) = ""
            SQ(27) = ""
            SQ(28) = ""
            SQ(29) = ""
            SQ(30) = ""
            SQ(31) = ""
            SQ(32) = ""
            SQ(33) = ""
            SQ(34) = ""
            SQ(35) = ""
            SQ(36) = ""
            SQ(37) = ""
            ' i starts at 1 because slot 0 is the item name cell, which each branch below sets.
            i = 1

            ' On the first row of a new item, meaning the itemcode differs from the previous
            ' row's, the name is shown and the v4 tracker is reset. A repeat of the same item goes
            ' to the Else further down, where SQ(0) stays blank. The name therefore shows once per
            ' run of consecutive rows for an item, and these runs follow the order in which the
            ' query returns rows.
            If lastNamecompare <> rsserialno("itemcode").Value Then
                SQ(0) = rsserialno("IName").Value
                ' Resetting LastVchCode to -1 makes the test on the next line true for any v4
                ' other than -1. For a new item, the Else branch further down is reached only when
                ' v4 itself is -1.
                LastVchCode = -1
                If LastVchCode <> rsserialno("v4").Value Then
                    ' LastMCCompare is reset so the location cell is written for the first row
                    ' under a new item or v4, unless mccode is -1.
                    LastMCCompare = -1
                    ' Location and bin are both shown. Each path below writes the location cell,
                    ' then the bin cell, then the first-set quantities, filled or blank. i
                    ' therefore advances by 2 plus one per quantity switch on every path, which
                    ' keeps the later cells under the right columns.
                    If ReportFilters(4) = "Y" And ReportFilters(12) = "Y" Then
                        If LastMCCompare <> rsserialno("mccode").Value Then
                            SQ(i) = rsserialno("MCName").Value
                            i = i + 1
                            ' The bin tracker is reset so the bin cell is written together with a
                            ' new location, unless BinCode is -1.
                            LastBinCompare = -1
                            If LastBinCompare <> rsserialno("BinCode").Value Then
                                SQ(i) = rsserialno("BinName").Value
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    ' The looked-up quantity goes into the cell through Str2Dbl
                                    ' with 2. The same raw value is then added into footer slot i,
                                    ' which is this cell's column.
                                    SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                    ' A blank footer slot is set to 0 first because CDbl cannot
                                    ' convert empty text.
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    ' The running total is the old slot plus this row's quantity,
                                    ' passed through Str2Dbl with 2 and stored back in the slot.
                                    ' For example, a slot holding 3 and an ISMQty of 2.5 gives
                                    ' Str2Dbl of 5.5.
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                    i = i + 1
                                End If
                            Else
                                ' This is reached only when BinCode is -1, because LastBinCompare
                                ' was just reset to -1. The bin and quantity cells stay blank and
                                ' nothing goes into the footer, but i still steps past each cell.
                                SQ(i) = ""
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                            End If
                        Else
                            ' This is reached when mccode equals LastMCCompare, which here is -1
                            ' after the reset above. The location cell is left blank, and the bin
                            ' is compared with the previous row's bin instead.
                            SQ(i) = ""
                            i = i + 1
                            If LastBinCompare <> rsserialno("BinCode").Value Then
                                SQ(i) = rsserialno("BinName").Value
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                    i = i + 1
                                End If
                            Else
                                SQ(i) = ""
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                            End If
                        End If
                    ElseIf ReportFilters(4) = "N" And ReportFilters(12) = "Y" Then
                        ' Bin is shown without location. The bin tracker is reset, so the bin and
                        ' its quantities are written unless BinCode is -1.
                        LastBinCompare = -1
                        If LastBinCompare <> rsserialno("BinCode").Value Then
                            SQ(i) = rsserialno("BinName").Value
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                i = i + 1
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                        End If
                    ElseIf ReportFilters(4) = "Y" And ReportFilters(12) = "N" Then
                        ' Location is shown without bin. LastMCCompare was reset above, so the
                        ' location and quantities are written unless mccode is -1.
                        If LastMCCompare <> rsserialno("mccode").Value Then
                            SQ(i) = rsserialno("MCName").Value
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                i = i + 1
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                        End If
                    Else
                        ' Neither location nor bin is shown, so the first-set quantities are
                        ' written directly. With all three quantity switches off, this adds no
                        ' cells.
                        If ReportFilters(5) = "Y" Then
                            SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                            i = i + 1
                        End If
                        If ReportFilters(6) = "Y" Then
                            SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                            i = i + 1
                        End If
                    End If
                    ' The supplier cell is written on every row that shows the column, in every
                    ' branch, with a NULL name shown as empty text. It comes after the first-set
                    ' quantities to match the header order.
                    If ReportFilters(13) = "Y" And bc.udtInvSerialNoDet.MaintainNameofSupplier = True Then
                        If IsDBNull(rsserialno("SupplierName").Value) = True Then
                            SQ(i) = ""
                            i = i + 1
                        Else
                            SQ(i) = rsserialno("SupplierName").Value
                            i = i + 1
                        End If
                    Else
                    End If
                Else
                    ' This is the same v4 as the tracker under a new item. Because LastVchCode was
                    ' just set to -1, only a v4 of -1 leads here. Location and bin are compared
                    ' with the previous row's codes.
                    If ReportFilters(4) = "Y" And ReportFilters(12) = "Y" Then
                        If LastMCCompare <> rsserialno("mccode").Value Then
                            SQ(i) = rsserialno("MCName").Value
                            i = i + 1
                            LastBinCompare = -1
                            If LastBinCompare <> rsserialno("BinCode").Value Then
                                SQ(i) = rsserialno("BinName").Value
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                    i = i + 1
                                End If
                            Else
                                SQ(i) = ""
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If LastBinCompare <> rsserialno("BinCode").Value Then
                                SQ(i) = rsserialno("BinName").Value
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                    i = i + 1
                                End If
                            Else
                                SQ(i) = ""
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                            End If
                        End If
                    ElseIf ReportFilters(4) = "N" And ReportFilters(12) = "Y" Then
                        If LastBinCompare <> rsserialno("BinCode").Value Then
                            SQ(i) = rsserialno("BinName").Value
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                i = i + 1
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                        End If
                    ElseIf ReportFilters(4) = "Y" And ReportFilters(12) = "N" Then
                        If LastMCCompare <> rsserialno("mccode").Value Then
                            SQ(i) = rsserialno("MCName").Value
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                i = i + 1
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                        End If
                    Else
                        ' Neither location nor bin is shown, and no tracker was reset on this
                        ' path. The first-set quantities stay blank, and i steps past each one.
                        If ReportFilters(5) = "Y" Then
                            SQ(i) = ""
                            i = i + 1
                        End If
                        If ReportFilters(6) = "Y" Then
                            SQ(i) = ""
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            SQ(i) = ""
                            i = i + 1
                        End If
                    End If
                    If ReportFilters(13) = "Y" And bc.udtInvSerialNoDet.MaintainNameofSupplier = True Then
                        If IsDBNull(rsserialno("SupplierName").Value) = True Then
                            SQ(i) = ""
                            i = i + 1
                        Else
                            SQ(i) = rsserialno("SupplierName").Value
                            i = i + 1
                        End If
                    Else
                    End If
                End If
            Else
                ' The item is the same as the previous row's, so the name cell stays blank. The
                ' remaining cells depend on whether v4 changed.
                SQ(0) = ""
                ' A new v4 under the same item resets the location tracker. The location, bin and
                ' first-set quantities are then written again, just as for a new item.
                If LastVchCode <> rsserialno("v4").Value Then
                    LastMCCompare = -1
                    If ReportFilters(4) = "Y" And ReportFilters(12) = "Y" Then
                        If LastMCCompare <> rsserialno("mccode").Value Then
                            SQ(i) = rsserialno("MCName").Value
                            i = i + 1
                            LastBinCompare = -1
                            If LastBinCompare <> rsserialno("BinCode").Value Then
                                SQ(i) = rsserialno("BinName").Value
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                    i = i + 1
                                End If
                            Else
                                SQ(i) = ""
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If LastBinCompare <> rsserialno("BinCode").Value Then
                                SQ(i) = rsserialno("BinName").Value
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                    i = i + 1
                                End If
                            Else
                                SQ(i) = ""
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                            End If
                        End If
                    ElseIf ReportFilters(4) = "N" And ReportFilters(12) = "Y" Then
                        ' In the bin-only case under a new v4, the bin tracker is reset so the bin
                        ' and its quantities are written unless BinCode is -1.
                        LastBinCompare = -1
                        If LastBinCompare <> rsserialno("BinCode").Value Then
                            SQ(i) = rsserialno("BinName").Value
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                i = i + 1
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                        End If
                    ElseIf ReportFilters(4) = "Y" And ReportFilters(12) = "N" Then
                        ' In the location-only case under a new v4, LastMCCompare was reset at the
                        ' top of this branch, so the location and quantities are written unless
                        ' mccode is -1.
                        If LastMCCompare <> rsserialno("mccode").Value Then
                            SQ(i) = rsserialno("MCName").Value
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                i = i + 1
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                        End If
                    Else
                        ' Neither location nor bin is shown and v4 is new. The first-set
                        ' quantities are written and added to the footer, because their lookup
                        ' depends on v4.
                        If ReportFilters(5) = "Y" Then
                            SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                            i = i + 1
                        End If
                        If ReportFilters(6) = "Y" Then
                            SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                            i = i + 1
                        End If
                    End If
                    If ReportFilters(13) = "Y" And bc.udtInvSerialNoDet.MaintainNameofSupplier = True Then
                        If IsDBNull(rsserialno("SupplierName").Value) = True Then
                            SQ(i) = ""
                            i = i + 1
                        Else
                            SQ(i) = rsserialno("SupplierName").Value
                            i = i + 1
                        End If
                    Else
                    End If
                Else
                    If ReportFilters(4) = "Y" And ReportFilters(12) = "Y" Then
                        ' A location change inside the same item and v4 resets the bin tracker, so
                        ' the bin is written together with the new location.
                        If LastMCCompare <> rsserialno("mccode").Value Then
                            SQ(i) = rsserialno("MCName").Value
                            i = i + 1
                            LastBinCompare = -1
                            If LastBinCompare <> rsserialno("BinCode").Value Then
                                SQ(i) = rsserialno("BinName").Value
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                    i = i + 1
                                End If
                            Else
                                SQ(i) = ""
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                            End If
                        Else
                            ' The location is unchanged, so its cell is blank, and the bin is
                            ' compared with the previous row's bin to decide whether the bin and
                            ' quantities are written.
                            SQ(i) = ""
                            i = i + 1
                            If LastBinCompare <> rsserialno("BinCode").Value Then
                                SQ(i) = rsserialno("BinName").Value
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                    i = i + 1
                                End If
                            Else
                                SQ(i) = ""
                                i = i + 1
                                If ReportFilters(5) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(6) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                                If ReportFilters(7) = "Y" Then
                                    SQ(i) = ""
                                    i = i + 1
                                End If
                            End If
                        End If
                    ElseIf ReportFilters(4) = "N" And ReportFilters(12) = "Y" Then
                        ' In the bin-only case, the bin and quantities are written only when the
                        ' bin differs from the previous row's.
                        If LastBinCompare <> rsserialno("BinCode").Value Then
                            SQ(i) = rsserialno("BinName").Value
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                i = i + 1
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                        End If
                    ElseIf ReportFilters(4) = "Y" And ReportFilters(12) = "N" Then
                        ' In the location-only case, the location and quantities are written only
                        ' when mccode differs from the previous row's.
                        If LastMCCompare <> rsserialno("mccode").Value Then
                            SQ(i) = rsserialno("MCName").Value
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISMQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISMQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISAQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISAQty").Value), 2)
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = Str2Dbl(rsserialno("ISSQty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("ISSQty").Value), 2)
                                i = i + 1
                            End If
                        Else
                            SQ(i) = ""
                            i = i + 1
                            If ReportFilters(5) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                SQ(i) = ""
                                i = i + 1
                            End If
                        End If
                    Else
                        ' Neither location nor bin is shown, and item and v4 are both unchanged,
                        ' so the first-set quantities are left blank. By contrast, the new-v4 case
                        ' above fills them.
                        If ReportFilters(5) = "Y" Then
                            SQ(i) = ""
                            i = i + 1
                        End If
                        If ReportFilters(6) = "Y" Then
                            SQ(i) = ""
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            SQ(i) = ""
                            i = i + 1
                        End If
                    End If
                    If ReportFilters(13) = "Y" And bc.udtInvSerialNoDet.MaintainNameofSupplier = True Then
                        If IsDBNull(rsserialno("SupplierName").Value) = True Then
                            SQ(i) = ""
                            i = i + 1
                        Else
                            SQ(i) = rsserialno("SupplierName").Value
                            i = i + 1
                        End If
                    Else
                    End If
                End If
            End If

            ' The trackers take this row's codes only after its cells are built, so every
            ' comparison above saw the previous row. They are updated on every row, whether its
            ' cells were blank or filled.
            lastNamecompare = rsserialno("itemcode").Value
            LastVchCode = rsserialno("v4").Value
            LastMCCompare = rsserialno("mccode").Value
            LastBinCompare = rsserialno("BinCode").Value
            ' This is the Serial No cell. Its position follows all the optional cells written
            ' above, so i here equals the Serial No column index.
            SQ(i) = rsserialno("serialno").Value
            i = i + 1
            If ReportFilters(5) = "Y" Then
                ' The second quantity set writes the per-serial sums on every row and adds them to
                ' their own footer slots. These are separate from the first set's slots because
                ' the sums sit in different columns.
                SQ(i) = Str2Dbl(rsserialno("SMQty").Value, 2)
                ' The slot index is the Serial No column plus one. In the earlier example with
                ' location and Main Qty shown, Serial No is column 3, SMQty adds into slot 4, and
                ' SAmt sits in column 5.
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("SMQty").Value), 2)
                i = i + 1
            End If
            If ReportFilters(5) = "Y" And ReportFilters(11) = "Y" Then
                ' SAmt is the sum of its3.v3 for this serial. It is shown, but nothing is added to
                ' a footer slot for it in this loop.
                SQ(i) = Str2Dbl(rsserialno("SAmt").Value, 2)
                i = i + 1
            End If
            ' The Alt and Sub sums follow Value when it is shown, so their cells and footer slots
            ' move one to the right when switch 11 is on together with Main Qty.
            If ReportFilters(6) = "Y" Then
                SQ(i) = Str2Dbl(rsserialno("SAQty").Value, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("SAQty").Value), 2)
                i = i + 1
            End If
            If ReportFilters(7) = "Y" Then
                SQ(i) = Str2Dbl(rsserialno("SSQty").Value, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = Str2Dbl(CDbl(Throw_Total_Footer(i)) + CDbl(rsserialno("SSQty").Value), 2)
                i = i + 1
            End If

            ' MRP, prices and descriptions come from this row's rpt columns. Their tests mirror
            ' the header code exactly, so the number of cells matches the number of columns.
            If ReportFilters(8) = "Y" And bc.udtInvSerialNoDet.MaintainMRP = True Then
                SQ(i) = Str2Dbl(rsserialno("mrp").Value, 2)
                i = i + 1
            End If
            ' Any NumberofPriceFld other than 1 or 2 reads all three prices, matching the header
            ' code, which adds three columns in that case.
            If ReportFilters(9) = "Y" Then
                If bc.udtInvSerialNoDet.NumberofPriceFld = 1 Then
                    SQ(i) = Str2Dbl(rsserialno("saleprice1").Value, 2)
                    i = i + 1
                ElseIf bc.udtInvSerialNoDet.NumberofPriceFld = 2 Then
                    SQ(i) = Str2Dbl(rsserialno("saleprice1").Value, 2)
                    i = i + 1
                    SQ(i) = Str2Dbl(rsserialno("saleprice2").Value, 2)
                    i = i + 1
                Else
                    SQ(i) = Str2Dbl(rsserialno("saleprice1").Value, 2)
                    i = i + 1
                    SQ(i) = Str2Dbl(rsserialno("saleprice2").Value, 2)
                    i = i + 1
                    SQ(i) = Str2Dbl(rsserialno("saleprice3").Value, 2)
                    i = i + 1
                End If
            End If
            ' DescriptionNumber n reads des1 to desn in order. Values outside 1 to 20 read none,
            ' as in the header code.
            If bc.udtInvSerialNoDet.MaintainDescription = True Then
                If ReportFilters(10) = "Y" Then
                    If bc.udtInvSerialNoDet.DescriptionNumber = 1 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 2 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 3 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 4 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 5 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 6 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 7 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 8 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 9 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 10 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 11 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 12 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 13 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                        SQ(i) = rsserialno("des13").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 14 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                        SQ(i) = rsserialno("des13").Value
                        i = i + 1
                        SQ(i) = rsserialno("des14").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 15 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                        SQ(i) = rsserialno("des13").Value
                        i = i + 1
                        SQ(i) = rsserialno("des14").Value
                        i = i + 1
                        SQ(i) = rsserialno("des15").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 16 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                        SQ(i) = rsserialno("des13").Value
                        i = i + 1
                        SQ(i) = rsserialno("des14").Value
                        i = i + 1
                        SQ(i) = rsserialno("des15").Value
                        i = i + 1
                        SQ(i) = rsserialno("des16").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 17 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                        SQ(i) = rsserialno("des13").Value
                        i = i + 1
                        SQ(i) = rsserialno("des14").Value
                        i = i + 1
                        SQ(i) = rsserialno("des15").Value
                        i = i + 1
                        SQ(i) = rsserialno("des16").Value
                        i = i + 1
                        SQ(i) = rsserialno("des17").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 18 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                        SQ(i) = rsserialno("des13").Value
                        i = i + 1
                        SQ(i) = rsserialno("des14").Value
                        i = i + 1
                        SQ(i) = rsserialno("des15").Value
                        i = i + 1
                        SQ(i) = rsserialno("des16").Value
                        i = i + 1
                        SQ(i) = rsserialno("des17").Value
                        i = i + 1
                        SQ(i) = rsserialno("des18").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 19 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                        SQ(i) = rsserialno("des13").Value
                        i = i + 1
                        SQ(i) = rsserialno("des14").Value
                        i = i + 1
                        SQ(i) = rsserialno("des15").Value
                        i = i + 1
                        SQ(i) = rsserialno("des16").Value
                        i = i + 1
                        SQ(i) = rsserialno("des17").Value
                        i = i + 1
                        SQ(i) = rsserialno("des18").Value
                        i = i + 1
                        SQ(i) = rsserialno("des19").Value
                        i = i + 1
                    ElseIf bc.udtInvSerialNoDet.DescriptionNumber = 20 Then
                        SQ(i) = rsserialno("des1").Value
                        i = i + 1
                        SQ(i) = rsserialno("des2").Value
                        i = i + 1
                        SQ(i) = rsserialno("des3").Value
                        i = i + 1
                        SQ(i) = rsserialno("des4").Value
                        i = i + 1
                        SQ(i) = rsserialno("des5").Value
                        i = i + 1
                        SQ(i) = rsserialno("des6").Value
                        i = i + 1
                        SQ(i) = rsserialno("des7").Value
                        i = i + 1
                        SQ(i) = rsserialno("des8").Value
                        i = i + 1
                        SQ(i) = rsserialno("des9").Value
                        i = i + 1
                        SQ(i) = rsserialno("des10").Value
                        i = i + 1
                        SQ(i) = rsserialno("des11").Value
                        i = i + 1
                        SQ(i) = rsserialno("des12").Value
                        i = i + 1
                        SQ(i) = rsserialno("des13").Value
                        i = i + 1
                        SQ(i) = rsserialno("des14").Value
                        i = i + 1
                        SQ(i) = rsserialno("des15").Value
                        i = i + 1
                        SQ(i) = rsserialno("des16").Value
                        i = i + 1
                        SQ(i) = rsserialno("des17").Value
                        i = i + 1
                        SQ(i) = rsserialno("des18").Value
                        i = i + 1
                        SQ(i) = rsserialno("des19").Value
                        i = i + 1
                        SQ(i) = rsserialno("des20").Value
                        i = i + 1
                    End If
                End If
            End If

            AddToListView(MastList, SQ, 0, 1, 1, 1, 0)
            ' The ListViewItem takes SQ(0) as its text and the following slots, in order, as
            ' subitems, so slot n of SQ lands under column n.
            LstRow = New ListViewItem(SQ)
            ' The tag is a ';'-separated string read by position. Field 0 is ItemSerialNoHis, 1 is
            ' the getvalueinsql result, 2 the as-on date text, 3 Y, 4 the item name, 5 ONE, 6
            ' empty, 7 the location name, 8 the serial number, 9 to 15 switches 5 to 11, and 16 Y,
            ' followed by a trailing ';'. Nothing is escaped, so a ';' inside a name or serial
            ' shifts every later field.
            LstRow.Tag = "ItemSerialNoHis;" & getvalueinsql("") & ";" & ReportFilters(3) & ";" & "Y" & ";" & rsserialno("IName").Value & ";" & "ONE" & ";;" & rsserialno("MCName").Value & ";" & rsserialno("SerialNo").Value & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "Y" & ";"
            ' The row is added while BeginUpdate is in force, so the list repaints once at
            ' EndUpdate instead of once per row.
            MastList.Items.Add(LstRow)
            ' MoveNext runs before the EOF test at the top of the loop. Without it, the same
            ' record would be read again on every pass.
            rsserialno.MoveNext()
        Loop
        ' The recordset is closed before the totals are taken, because everything the totals need
        ' is already in the list and the footer array.
        rsserialno.Close()
        ' GetListViewTotal receives the list and the array filled during the loop, and its result
        ' replaces the array. Because the parameter is ByRef, the caller sees the new array.
        Throw_Total_Footer = GetListViewTotal(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        ' A normal finish sets the same two global flags as the early return at the top. The abort
        ' exit inside the loop sets neither flag and leaves reportAbort as it found it.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents processes pending window messages, so the hidden bar and the filled list
        ' repaint before control returns.
        System.Windows.Forms.Application.DoEvents()


    End Sub

End Class
