' Builds a running stock ledger for one bundled item in a ListView: one row per bundle voucher
' line, optionally followed by green parameter-detail rows. Filter values arrive by position in
' ReportFilters, and the same positions drive the column set, the header labels, the SQL and the
' cell layout, so all four must change together. Rows come from a single union query ordered by
' date and voucher. Each row adds its signed quantity to running balances and adds its In, Out and
' amount cells into the caller's Throw_Total_Footer array at the matching column index. Shared
' AppGlobals flags stop the read loop and are set again when the method returns.
Imports BasePL.clsReportHeadingFormat

Partial Public Class MixReport
    ''' <summary>
    ''' Works as a toggle driven by ReportReload. When the refresh box is ticked and a report has
    ''' already been loaded, the call only winds down the current run; otherwise it rebuilds the
    ''' whole list. The footer array and ReportReload are ByRef because both are changed for the
    ''' caller.
    ''' </summary>
    Public Sub loadBundlingItemsStockledger(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Shared instances from AppGlobals: the query executor runs all three kinds of query in
        ' this method, and the master settings supply the item group's parameter configuration
        ' type.
        Dim RsGroup As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim MasterSetting As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        ' Counts the rows read, starting at one, and is used only for the progress bar percentage.
        Dim tmprepcnt As Long
        ' This branch runs no query. It sets the same shared flags as the common tail, so a loop
        ' that is polling reportAbort during DoEvents stops, and it hides the progress bar.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            Dim LineItem As ListViewItem, rowindex As Integer = 0
            ' Running balances for the three units start at zero and are never reset inside the
            ' loop, so each balance cell is the signed sum of every row shown so far, with no
            ' opening stock. Example: rows with MainQty 5, then -3, then 4 show balances 5, 2 and
            ' 6.
            Dim TotalMainQty As Double = 0
            Dim TotalAltQty As Double = 0, TotalSubQty As Double = 0
            ' Set before loading, so that a later call with RefreshReport ticked takes the
            ' wind-down branch instead of reloading.
            ReportReload = True
            LableHading.Text = "General Items Stock Ledger"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ReportLED_SetHeadingFont(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first four columns are fixed, so cell indexes 0 to 3 are always date, voucher
            ' type, voucher number and party name. Every later index depends on filters 12, 10 and
            ' 11 in exactly the order the columns are added here, and the row-building code below
            ' must produce its cells in the same order.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 240, HorizontalAlignment.Left)
            ' Filter 12 equal to "N" adds an item column at index 4 and shifts every later cell
            ' and footer index up by one. With "Y" the query keeps only the bundle item named in
            ' filter 13, so the column is not added.
            If ReportFilters.Item(12) = "N" Then MastList.Columns.Add("Item Name", 240, HorizontalAlignment.Left)
            ' Filter 10 picks the unit view. "All" adds three blocks (main, alternate, sub), each
            ' with In, Out and a balance, giving 9 columns, or 21 when filter 11 is "Y" and each
            ' In and Out also carries an average and an amount column. Any other value adds a
            ' single block of 3 or 7 columns.
            If ReportFilters.Item(10) = "All" Then
                MastList.Columns.Add("Main Qty. In", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(11) = "Y" Then
                    MastList.Columns.Add("Main Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Amt. In", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Qty. Out", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(11) = "Y" Then
                    MastList.Columns.Add("Main Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Amt. Out", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Daily Main Balance", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Qty. In", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(11) = "Y" Then
                    MastList.Columns.Add("Alt. Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Amt. In", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Qty. Out", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(11) = "Y" Then
                    MastList.Columns.Add("Alt. Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Amt. Out", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Daily Alt. Balance", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Qty. In", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(11) = "Y" Then
                    MastList.Columns.Add("Sub Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Amt. In", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Qty. Out", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(11) = "Y" Then
                    MastList.Columns.Add("Sub Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Amt. Out", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Daily Sub Balance", 100, HorizontalAlignment.Right)


            Else
                ' The single block is shared by "Main", "Alternate" and "Sub". The row code fills
                ' it from the quantity of the chosen unit, so only the headings stay generic.
                MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(11) = "Y" Then
                    MastList.Columns.Add("Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(11) = "Y" Then
                    MastList.Columns.Add("Avg. Amt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Daily Balance", 100, HorizontalAlignment.Right)
            End If
            ' The Details view is what makes the added columns and the item subitems visible.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Filter 0 is the bundle item; its code is also the griditemcode every query row must
            ' match.
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(0)
            ' Follows the same filter 12 choice as the item column above.
            If ReportFilters.Item(12) = "N" Then
                Lbl_Header3.Text = "Bundle Name : All"
            Else
                Lbl_Header3.Text = "Bundle Name : " & ReportFilters.Item(13)
            End If
            ' Dates are formatted the same way here and in each row's first cell: ProperDateFormat
            ' when the company date type equals DateTypeNone, otherwise the fixed dd-MM-yyyy
            ' pattern.
            If AppGlobals.Comp_CompanyDateType = DateTypeNone Then
                Lbl_Header4.Text = "Date From : " & ProperDateFormat(CDate(ReportFilters.Item(7))) & " To : " & ProperDateFormat(CDate(ReportFilters.Item(8)))
            Else
                Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy")
            End If
            ' Filter 1 chooses the MC scope. The header text here and the mccode condition added
            ' to both halves of the query below are keyed on the same values.
            If ReportFilters.Item(1) = "ALL" Then
                Lbl_Header5.Text = "All MC"
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(1) = "ONE" Then
                Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(3)
            Else
                Lbl_Header5.Text = "Selected MC"
            End If
            ' Holds one row's cell texts by column index and is reused for every ledger and
            ' parameter row. Its 31 slots exceed the widest layout, which is 26 cells (5 fixed
            ' plus 21).
            Dim cmd1(30) As String
            ' Two SELECTs joined by UNION ALL are wrapped in an outer select so that one ORDER BY
            ' sorts the combined rows. Both halves read the same columns from masterbundle with
            ' the same filters and differ only in their vchtype condition, so any filter change
            ' has to be made in both.
            Dim SQuery As String = " select * from ( "
            SQuery += " select  vchcode,vchtype,vchno,dated,VchItemSrno"
            ' Party name, party code and series code are read from the tran1 row with the same
            ' vchcode. Pcode and seriescode are scalar subqueries, which in SQL need at most one
            ' tran1 row per vchcode.
            SQuery += ",(select name from master1 where code in  (select v1 from tran1 where vchcode=masterbundle.vchcode)) as Pname"
            SQuery += ",(select v1 from tran1 where vchcode=masterbundle.vchcode) as Pcode"
            SQuery += ",(select seriescode from tran1 where vchcode=masterbundle.vchcode) as seriescode"
            ' Iname fills the item column when filter 12 is "N".
            SQuery += ",itemcode,(select name from master1 where code=masterbundle.itemcode) as Iname"
            SQuery += ",mccode,(select name from master1 where code=masterbundle.itemcode) as MCName"
            SQuery += ",bincode,(select name from master1 where code=masterbundle.itemcode) as BinName"
            SQuery += ",griditemcode,(select name from master1 where code=masterbundle.itemcode) as BundleItem"
            SQuery += ",MainUnit,(select name from master1 where code=masterbundle.itemcode) as MUnit"
            SQuery += ",AltUnit,(select name from master1 where code=masterbundle.itemcode) as AUnit"
            SQuery += ",SubUnit,(select name from master1 where code=masterbundle.itemcode) as SUnit"
            SQuery += ",MainQty,AltQty,SubQty,GrdTag_GrdAmount"
            ' Filter 0 is turned into its code with MasterName2Code and compared with
            ' griditemcode. The same conversion is repeated in the second half and in the
            ' parameter queries.
            SQuery += " from masterbundle where griditemcode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 6, 0) & " "
            ' With filter 12 "Y", only the bundle item named in filter 13 is kept, matched on
            ' itemcode.
            If ReportFilters.Item(12) = "Y" Then SQuery += " and itemcode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(13)), 6, 0) & " "
            If ReportFilters.Item(1) = "ALL" Then
                SQuery += ""
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                ' MastGrpStr's text is placed directly before -1 inside the IN list, so it has to
                ' leave a well-formed list with -1 as the last entry. mastertype=11 uses the same
                ' value that the ONE branch passes to MasterName2Code for MC names.
                SQuery += " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & MastGrpStr(ReportFilters.Item(2)) & "-1))"
            ElseIf ReportFilters.Item(1) = "ONE" Then
                SQuery += " and mccode in (" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ")"
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC is inserted unchanged inside the IN list, so it must
                ' already be a comma-separated list of codes with at least one entry.
                SQuery += " and mccode in (" & AppGlobals.TempSelectedMC & ")"
            End If
            ' Bin filters apply only when bins are enabled in inventory settings. "Under MC" adds
            ' an mccode equality from filter 5, joined with AND to any scope from filter 1; "ONE"
            ' limits rows to the bin named in filter 6.
            If InventorySettings.EnableBin Then
                If ReportFilters.Item(4) = "ALL" Then
                    SQuery += ""
                ElseIf ReportFilters.Item(4) = "Under MC" Then
                    SQuery += " and mccode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " "
                ElseIf ReportFilters.Item(4) = "ONE" Then
                    SQuery += " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " "
                End If
            End If

            ' Both date bounds are inclusive. Filters 7 and 8 pass through CDate and then
            ' FromDateFormat, so they must hold text that CDate accepts.
            SQuery += " and dated>=" & FromDateFormat(CDate(ReportFilters.Item(7)), 0, False) & " and dated<=" & FromDateFormat(CDate(ReportFilters.Item(8)), 0, False) & ""
            ' The first half keeps every voucher type except those listed, and 9 and 2 are in that
            ' list; the second half takes only types 9 and 2.
            SQuery += " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36)     "
            ' Vouchers are dropped when their tran1 row matches this subquery. SQL evaluates AND
            ' before OR, so the test reads as (adjrectype in the list AND vchtype 9 or 2) OR
            ' series code in the list, which excludes the listed series for every voucher type.
            SQuery += " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2) "
            SQuery += " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            ' UNION ALL keeps every row from both halves. Their vchtype conditions do not overlap,
            ' so no row can appear twice.
            SQuery += " union all "
            SQuery += " select  vchcode,vchtype,vchno,dated,VchItemSrno"
            SQuery += ",(select name from master1 where code in  (select v1 from tran1 where vchcode=masterbundle.vchcode)) as Pname"
            SQuery += ",(select v1 from tran1 where vchcode=masterbundle.vchcode) as Pcode"
            SQuery += ",(select seriescode from tran1 where vchcode=masterbundle.vchcode) as seriescode"
            SQuery += ",itemcode,(select name from master1 where code=masterbundle.itemcode) as Iname"
            SQuery += ",mccode,(select name from master1 where code=masterbundle.itemcode) as MCName"
            SQuery += ",bincode,(select name from master1 where code=masterbundle.itemcode) as BinName"
            SQuery += ",griditemcode,(select name from master1 where code=masterbundle.itemcode) as BundleItem"
            SQuery += ",MainUnit,(select name from master1 where code=masterbundle.itemcode) as MUnit"
            SQuery += ",AltUnit,(select name from master1 where code=masterbundle.itemcode) as AUnit"
            SQuery += ",SubUnit,(select name from master1 where code=masterbundle.itemcode) as SUnit"
            SQuery += ",MainQty,AltQty,SubQty,GrdTag_GrdAmount"
            SQuery += " from masterbundle where griditemcode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 6, 0) & " "
            If ReportFilters.Item(12) = "Y" Then SQuery += " and itemcode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(13)), 6, 0) & " "

            If ReportFilters.Item(1) = "ALL" Then
                SQuery += ""
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                SQuery += " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & MastGrpStr(ReportFilters.Item(2)) & "-1))"
            ElseIf ReportFilters.Item(1) = "ONE" Then
                SQuery += " and mccode in (" & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ")"
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                SQuery += " and mccode in (" & AppGlobals.TempSelectedMC & ")"
            End If
            If InventorySettings.EnableBin Then
                If ReportFilters.Item(4) = "ALL" Then
                    SQuery += ""
                ElseIf ReportFilters.Item(4) = "Under MC" Then
                    SQuery += " and mccode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " "
                ElseIf ReportFilters.Item(4) = "ONE" Then
                    SQuery += " and Bincode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 130, 0) & " "
                End If
            End If
            SQuery += " and dated>=" & FromDateFormat(CDate(ReportFilters.Item(7)), 0, False) & " and dated<=" & FromDateFormat(CDate(ReportFilters.Item(8)), 0, False) & ""
            ' The complement of the 9 and 2 exclusion above, with the same tran1-based exclusion
            ' applied again.
            SQuery += " and vchtype in (9,2)     "
            SQuery += " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2) "
            SQuery += " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            ' Sorting by date, voucher number, voucher code and item serial is what makes the
            ' running balances chronological. The alias v is needed because SQL requires a derived
            ' table to be named.
            SQuery += " ) as v order by dated,vchno,vchcode,VchItemSrno"
            Dim rsListing As New ADODB.Recordset
            ' The RecordCount of this recordset drives the progress bar below, so the recordset
            ' needs a real count, not -1.
            rsListing = RsGroup.RunSqlQueryReturn(SQuery, 1)
            tmprepcnt = 1
            ' Declared once outside the loop, so it keeps the parameter count of the last config
            ' row read.
            Dim Paracnt As Object = 0
            While rsListing.EOF() = False
                Application.DoEvents()
                ' DoEvents keeps the form responsive and lets other handlers set
                ' AppGlobals.reportAbort. The flag is checked once per row, so a stop takes effect
                ' before the next row is added.
                If AppGlobals.reportAbort Then
                    Exit While
                End If

                ' Gives the percentage of rows read, counted from one. With 200 rows, the 50th row
                ' sets 25 and the last sets 100. Assigning the Double result to the integer Value
                ' rounds it.
                PrgressBar.Value = tmprepcnt / rsListing.RecordCount * 100 : tmprepcnt = tmprepcnt + 1
                For i = 0 To 29
                    cmd1(i) = ""
                Next
                ' The column index of the next cell. Every branch below advances it once per cell
                ' written, so it also selects which Throw_Total_Footer slot receives a total.
                rowindex = 0
                ' Per-row values default to 0, so null fields in the next lines count as zero.
                Dim MainQty As Double = 0
                Dim AltQty As Double = 0
                Dim SubQty As Double = 0
                Dim MainAvgRate As Double = 0
                Dim AltAvgRate As Double = 0
                Dim SubAvgRate As Double = 0
                Dim GrdTag_GrdAmount As Double = 0
                If Not IsDBNull(rsListing.Fields("MainQty").Value) Then MainQty = rsListing.Fields("MainQty").Value
                If Not IsDBNull(rsListing.Fields("AltQty").Value) Then AltQty = rsListing.Fields("AltQty").Value
                If Not IsDBNull(rsListing.Fields("SubQty").Value) Then SubQty = rsListing.Fields("SubQty").Value
                If Not IsDBNull(rsListing.Fields("GrdTag_GrdAmount").Value) Then GrdTag_GrdAmount = rsListing.Fields("GrdTag_GrdAmount").Value
                ' Each unit's average rate is the line amount divided by that unit's quantity, and
                ' stays 0 when the quantity is 0. Example: amount 250 with MainQty 5 gives 50.
                If MainQty <> 0 Then MainAvgRate = GrdTag_GrdAmount / MainQty
                If AltQty <> 0 Then AltAvgRate = GrdTag_GrdAmount / AltQty
                If SubQty <> 0 Then SubAvgRate = GrdTag_GrdAmount / SubQty
                ' The running totals take the signed quantity before the row is formatted, so the
                ' balance shown on this row already includes the row itself.
                TotalMainQty = TotalMainQty + MainQty
                TotalAltQty = TotalAltQty + AltQty
                TotalSubQty = TotalSubQty + SubQty
                If AppGlobals.Comp_CompanyDateType = DateTypeNone Then
                    cmd1(rowindex) = ProperDateFormat(rsListing.Fields("dated").Value)
                Else
                    cmd1(rowindex) = Format(rsListing.Fields("dated").Value, "dd-MM-yyyy")
                End If
                rowindex = rowindex + 1
                ' Vchtype2ShortName turns the voucher type code into the Type column text; the
                ' voucher number is trimmed before display.
                cmd1(rowindex) = MasterData.Vchtype2ShortName(rsListing.Fields("vchtype").Value)
                rowindex = rowindex + 1
                cmd1(rowindex) = Trim(rsListing.Fields("vchno").Value)
                rowindex = rowindex + 1
                ' Index 3, the Party Name column, is also where the parameter rows below put their
                ' text.
                cmd1(rowindex) = rsListing.Fields("Pname").Value
                rowindex = rowindex + 1
                If ReportFilters.Item(12) = "N" Then
                    cmd1(rowindex) = rsListing.Fields("iname").Value
                    rowindex = rowindex + 1
                End If
                ' The branch taken here must match the column set built for filter 10 above. Each
                ' block writes In, an optional average and amount, Out, an optional average and
                ' amount, and then the running balance; filter 11 "Y" widens each In and Out from
                ' one cell to three.
                If ReportFilters.Item(10) = "All" Then
                    ' A positive quantity is an inward movement: it fills the In cells and leaves
                    ' the Out cells blank. Zero or negative goes to Out with its sign flipped, so
                    ' a zero quantity shows 0 under Out. Example: MainQty -3 writes 3 under Main
                    ' Qty. Out and adds 3 to that column's footer.
                    If MainQty > 0 Then
                        cmd1(rowindex) = Common_ProperCheckNo2(MainQty, 2)
                        ' Footer slots may arrive empty; a blank one is set to 0 first so the
                        ' addition has a number to start from. The slot then holds the formatted
                        ' new total, and the next row's + converts that text back to a number, so
                        ' the slot stays the running sum of its column across all rows.
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + MainQty, 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            ' The average rate cell gets no footer total; only the amount cell
                            ' that follows is added to the footer at its own index.
                            cmd1(rowindex) = Common_ProperCheckNo2(MainAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                        ' On the In side, the Out cell and its two optional cells are written
                        ' blank, so later indexes stay aligned with the column headers.
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                    Else
                        ' Mirror of the In side: the In cells are written blank first, so the Out
                        ' value lands at the index of the Out column.
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                        ' The quantity is negated for display, and the footer receives the same
                        ' positive value, so Out totals are positive sums.
                        cmd1(rowindex) = Common_ProperCheckNo2(MainQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + (MainQty * -1), 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(MainAvgRate, 2) : rowindex = rowindex + 1
                            ' The amount is added to the footer as read, on the Out side just as
                            ' on the In side.
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                    End If
                    ' Balance cells show the running total and are never added to the footer, so
                    ' the footer slot at a balance index is not touched by this loop.
                    cmd1(rowindex) = Common_ProperCheckNo2(TotalMainQty, 2)
                    rowindex = rowindex + 1
                    ' This block repeats the Main pattern with AltQty, AltAvgRate and TotalAltQty.
                    ' Example: with filter 12 "N" and filter 11 "Y", Main fills indexes 5 to 11,
                    ' this block 12 to 18 and Sub 19 to 25.
                    If AltQty > 0 Then
                        cmd1(rowindex) = Common_ProperCheckNo2(AltQty, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + AltQty, 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(AltAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                    Else
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = Common_ProperCheckNo2(AltQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + (AltQty * -1), 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(AltAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                    End If
                    cmd1(rowindex) = Common_ProperCheckNo2(TotalAltQty, 2)
                    rowindex = rowindex + 1
                    ' Same pattern again for the sub unit, ending with the TotalSubQty balance in
                    ' the last cell of the row.
                    If SubQty > 0 Then
                        cmd1(rowindex) = Common_ProperCheckNo2(SubQty, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + SubQty, 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(SubAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                    Else
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = Common_ProperCheckNo2(SubQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + (SubQty * -1), 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(SubAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                    End If
                    cmd1(rowindex) = Common_ProperCheckNo2(TotalSubQty, 2)
                    rowindex = rowindex + 1
                ElseIf ReportFilters.Item(10) = "Main" Then

                    If MainQty > 0 Then
                        cmd1(rowindex) = Common_ProperCheckNo2(MainQty, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + MainQty, 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(MainAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                    Else
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = Common_ProperCheckNo2(MainQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + (MainQty * -1), 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(MainAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                    End If
                    cmd1(rowindex) = Common_ProperCheckNo2(TotalMainQty, 2)
                    rowindex = rowindex + 1
                ElseIf ReportFilters.Item(10) = "Alternate" Then
                    If AltQty > 0 Then
                        cmd1(rowindex) = Common_ProperCheckNo2(AltQty, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + AltQty, 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(AltAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                    Else
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = Common_ProperCheckNo2(AltQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + (AltQty * -1), 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(AltAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                    End If
                    cmd1(rowindex) = Common_ProperCheckNo2(TotalAltQty, 2)
                    rowindex = rowindex + 1
                ElseIf ReportFilters.Item(10) = "Sub" Then
                    If SubQty > 0 Then
                        cmd1(rowindex) = Common_ProperCheckNo2(SubQty, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + SubQty, 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(SubAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                    Else
                        cmd1(rowindex) = ""
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                            cmd1(rowindex) = ""
                            rowindex = rowindex + 1
                        End If
                        cmd1(rowindex) = Common_ProperCheckNo2(SubQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                        Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + (SubQty * -1), 2)
                        rowindex = rowindex + 1
                        If ReportFilters.Item(11) = "Y" Then
                            cmd1(rowindex) = Common_ProperCheckNo2(SubAvgRate, 2) : rowindex = rowindex + 1
                            cmd1(rowindex) = Common_ProperCheckNo2(GrdTag_GrdAmount, 2)
                            If Len(Trim(Throw_Total_Footer(rowindex))) = 0 Then : Throw_Total_Footer(rowindex) = 0 : End If
                            Throw_Total_Footer(rowindex) = Common_ProperCheckNo2(Throw_Total_Footer(rowindex) + GrdTag_GrdAmount, 2)
                            rowindex = rowindex + 1
                        End If
                    End If
                    cmd1(rowindex) = Common_ProperCheckNo2(TotalSubQty, 2)
                    rowindex = rowindex + 1
                End If
                ' The row is built from the whole cmd1 array; in Details view, only cells that
                ' have a matching column are shown.
                LineItem = New ListViewItem(cmd1)
                ' Tag carries vchcode, seriescode and vchtype joined by semicolons, in that order,
                ' for code that acts on a selected row. The parameter rows added below get no Tag.
                LineItem.Tag = rsListing.Fields("Vchcode").Value & ";" & rsListing.Fields("seriescode").Value & ";" & rsListing.Fields("vchtype").Value
                MastList.Items.Add(LineItem)
                ' Parameter rows are added only when parameter details are enabled in inventory
                ' settings and filter 14 is "Y". They go directly under their ledger row and do
                ' not change balances or footer totals.
                If InventorySettings.ParameterDetails Then
                    If ReportFilters(14) = "Y" Then
                        Dim LimitType As Integer
                        ' The item group's ParameterConfigType picks which parameterconfig rows
                        ' apply: 0 reads the rows stored under itemgrpcode -1, and any other value
                        ' reads the rows of the item's parent group. This lookup and the config
                        ' query run again for every ledger row.
                        LimitType = MasterSetting.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 6, 0))).ParameterConfigType
                        Dim Paracntquery As String
                        If LimitType = 0 Then
                            Paracntquery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            Paracntquery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 6, 0) & ")"
                        End If
                        Dim ParaCntsrs As New ADODB.Recordset
                        ParaCntsrs = RsGroup.RunSqlQueryReturn(Paracntquery, 1)
                        ' Each config row supplies a parameter count and up to five labels, p1 to
                        ' p5, and runs its own detail query for the current ledger row.
                        While ParaCntsrs.EOF() = False

                            For i = 0 To 29
                                cmd1(i) = ""
                            Next
                            ' Compared with 1 to 5 below; any other count leaves the text cell
                            ' empty on each detail row.
                            Paracnt = ParaCntsrs.Fields("numberofparameter").Value

                            ' The detail query is keyed to the ledger row's voucher code, voucher
                            ' type and item serial number, with itemcode taken from filter 0.
                            ' munit is the name of the master whose code is stored in v1 of the
                            ' item's master1 record.
                            Dim q1 As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in (select v1 from master1 as m where m.code=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 6, 0) & ")) as munit"
                            q1 = q1 + " from VchBundleParameterDetails where itemcode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 6, 0) & " "
                            q1 = q1 + " and vchcode=" & rsListing.Fields("Vchcode").Value & " and vchtype=" & rsListing.Fields("vchtype").Value & " and ItemSrno=" & rsListing.Fields("VchItemSrno").Value & " "
                            q1 = q1 + " and dated >= " & FromDateFormat(CDate(ReportFilters.Item(7)), 0, False) & "  and dated <= " & FromDateFormat(CDate(ReportFilters.Item(8)), 0, False) & " "
                            ' The MC scope is applied again here against mastercode1, keyed on the
                            ' same filter 1 values as the main query.
                            If ReportFilters.Item(1) = "ALL" Then
                                q1 += ""
                            ElseIf ReportFilters.Item(1) = "GROUP" Then
                                q1 += " and  mastercode1 in (select code from master1 where parentgrp in (" & MastGrpStr(ReportFilters.Item(2)) & "-1))"
                            ElseIf ReportFilters.Item(1) = "ONE" Then
                                q1 += " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & " "
                            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                                q1 += " and mastercode1 in ( " & AppGlobals.TempSelectedMC & ") "
                            End If
                            Dim rs1 As New ADODB.Recordset
                            rs1 = RsGroup.RunSqlQueryReturn(q1, 1)

                            ' The heading row is added only when at least one detail row exists,
                            ' and its text sits in index 3, the Party Name column.
                            If rs1.RecordCount > 0 Then
                                For i = 0 To 29
                                    cmd1(i) = ""
                                Next
                                cmd1(3) = "***** Parameter wise details *****"
                                LineItem = New ListViewItem(cmd1)
                                LineItem.ForeColor = Color.Green
                                MastList.Items.Add(LineItem)
                                While rs1.EOF() = False
                                    For i = 0 To 29
                                        cmd1(i) = ""
                                    Next
                                    ' Each detail line shows as many labeled parameter values as
                                    ' Paracnt gives, turned into names by
                                    ' MasterParameterCode2Name, then the quantity and its unit in
                                    ' brackets. Negative quantities are multiplied by -1, so the
                                    ' direction of movement is visible only on the ledger row
                                    ' above. Example: Paracnt 2 and mainqty -4 give the P1 and P2
                                    ' pairs followed by Qty with the formatted 4.
                                    If rs1.Fields("mainqty").Value >= 0 Then
                                        If Paracnt = 1 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        ElseIf Paracnt = 2 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & ParaCntsrs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para2").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        ElseIf Paracnt = 3 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & ParaCntsrs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & ParaCntsrs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para3").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        ElseIf Paracnt = 4 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & ParaCntsrs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & ParaCntsrs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para3").Value) & " , P4(" & ParaCntsrs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para4").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        ElseIf Paracnt = 5 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & ParaCntsrs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & ParaCntsrs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para3").Value) & " , P4(" & ParaCntsrs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para4").Value) & " , P5(" & ParaCntsrs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para5").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        End If
                                    Else
                                        If Paracnt = 1 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        ElseIf Paracnt = 2 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & ParaCntsrs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para2").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        ElseIf Paracnt = 3 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & ParaCntsrs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & ParaCntsrs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para3").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        ElseIf Paracnt = 4 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & ParaCntsrs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & ParaCntsrs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para3").Value) & " , P4(" & ParaCntsrs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para4").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        ElseIf Paracnt = 5 Then
                                            cmd1(3) = "P1(" & ParaCntsrs.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & ParaCntsrs.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & ParaCntsrs.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para3").Value) & " , P4(" & ParaCntsrs.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para4").Value) & " , P5(" & ParaCntsrs.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs1.Fields("para5").Value) & " , Qty : " & Common_ProperCheckNo2(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                        End If
                                    End If
                                    ' Detail rows share the heading's green color, which sets them
                                    ' apart from the ledger rows.
                                    LineItem = New ListViewItem(cmd1)
                                    LineItem.ForeColor = Color.Green
                                    MastList.Items.Add(LineItem)
                                    rs1.MoveNext()
                                End While
                            End If
                            ' rs1 is closed for each config row, and the config recordset after
                            ' its loop, so each ledger row opens and closes its own recordsets.
                            rs1.Close()
                            ParaCntsrs.MoveNext()
                        End While
                        ParaCntsrs.Close()
                    End If
                End If
                ' The move comes last in the loop body, so an abort exit leaves the current row as
                ' the last one added.
                rsListing.MoveNext()
            End While
            ' Closed after the loop, whether it ended at EOF or through the abort check.
            rsListing.Close()
        End If

        ' Common tail for both paths: set both shared flags to True, hide the progress bar, then
        ' call DoEvents so the change is painted before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
