' Builds the pending sale order statement in a ListView from ADO recordsets. One long method first
' lays out columns and header labels from the ReportFilters switches and settings. It then builds
' a two-level SQL query over VchItemRef order lines, with per-reference sums for ordered, cleared
' and planned quantities, and walks the result row by row. Each row writes its cells in exactly
' the column order laid out earlier, and numeric cells also add into Throw_Total_Footer by column
' index. Adjustment sub-rows, optional voucher fields and stock balances come from extra queries
' per row, and AppGlobals flags stop the run and are set again at the end.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' Fills MastList with the pending sale order statement. Every parameter is ByRef: the labels
    ''' get header and footer text, Throw_Total_Footer gets per-column totals and is replaced at the
    ''' end by the FitFooter result, and ReportReload is set True on every run that builds the
    ''' report. ReportFilters is read by index, with string values such as "Y", "ALL" or a master
    ''' name. SelectedMaster is only passed on to loadSalesOrderParameter.
    ''' </summary>
    Public Sub loadSalesOrder(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Holds a voucher series configuration, read twice over. It is first read for the series
        ' chosen in the filter, to get column captions. Inside the row loop it is read again for
        ' each voucher's own series, to decide how each stored option value becomes display text.
        ' Its field array is read at indices 0 to 19, so the configuration must carry at least
        ' twenty option entries.
        Dim OptionFieldValue As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Row counter for the progress bar. It is set to 1 just before the first row and raised
        ' after each progress update, so on row k it holds k when the percentage is computed.
        Dim V As Long

        ' Short exit: when the refresh box is checked and an earlier run already set ReportReload,
        ' nothing is rebuilt and the grid keeps its current rows. Control then falls through to
        ' ReportEnd, which sets the same flags once more, calls EndUpdate and hides the progress
        ' bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' With reportAbort set True, every loop that checks it stops at once. ReportEnd sets
            ' it True after every run as well, so a caller must set it back to False before the
            ' next load, or the row loop leaves on its first pass and lists nothing.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded for the caller. Because the parameter is ByRef, the next
            ' call made with RefreshReport checked takes the short exit above instead of
            ' rebuilding.
            ReportReload = True

            ' RsTemp holds the main result, one row per voucher, item, location and salesman set.
            ' RsTemp4 is reused for the Tran1 lookup of the party's order number and for the stock
            ' balance query. PRS serves the per-voucher Tran1 and VchOtherInfo reads for optional
            ' fields.
            Dim RsTemp As ADODB.Recordset
            Dim RsTemp4 As ADODB.Recordset
            Dim PRS As ADODB.Recordset
            Dim SqlStr As String
            ' Per-row text values. They are reset to empty before each row and stay empty when the
            ' query returns NULL for a name, so a missing master record shows as a blank cell
            ' rather than as the previous row's name.
            Dim LastParty As String = ""
            Dim ItemName As String = ""
            Dim MainUnitName As String = ""
            Dim AltUnitName As String = ""
            Dim SubUnitName As String = ""
            ' Order quantities in main, alternate and sub units. The main figure comes from the
            ' grouped sum of the method 1 lines themselves. The alternate and sub figures come
            ' from per-reference subqueries restricted to method 1, so all three describe the same
            ' order lines.
            Dim MainQty As Double = 0
            Dim AltQty As Double = 0
            Dim SubQty As Double = 0
            ' Planned quantities per unit after the sign flip, taken from method 3 reference
            ' lines. They feed the optional Planned Qty columns and are subtracted when the
            ' pending planned figure is derived.
            Dim PMainQty As Double = 0
            Dim PAltQty As Double = 0
            Dim PSubQty As Double = 0
            Dim TotalPrice As Double = 0
            Dim CheckPoint As Double = 0
            Dim ItemRate As Double = 0
            ' Cleared quantities per unit after the sign flip, taken from method 2 reference
            ' lines. A database sum of -4 becomes 4 here, and these values are shown and totalled
            ' as they are.
            Dim PMainQty1 As Double = 0
            Dim PAltQty1 As Double = 0
            Dim PSubQty1 As Double = 0
            ' Negated total of every reference line per unit, whatever the method. When all three
            ' are zero the order reference nets to nothing, and the pending-only mode drops the
            ' row.
            Dim TmpCheckPoint1 As Double = 0
            Dim TmpCheckPoint2 As Double = 0
            Dim TmpCheckPoint3 As Double = 0
            ' TmpCheckpoint6 and 7 are the main-unit pending and pending planned figures, and 8
            ' and 9 the alternate ones. Pending and CheckPoint below hold the same two figures for
            ' the sub unit.
            Dim TmpCheckpoint6 As Double = 0
            Dim TmpCheckpoint7 As Double = 0
            Dim TmpCheckpoint8 As Double = 0
            Dim TmpCheckpoint9 As Double = 0
            Dim pending As Double = 0
            ' Extra SQL condition on approval status. It stays empty unless unapproved vouchers
            ' are excluded, in which case it drops rows whose PostApprovalStatus is 0.
            Dim ApprCon As String = ""
            ' Voucher code of the last row written to the grid. It is compared with each row's
            ' Vchcode to decide when the optional field values must be reloaded. It starts at a
            ' fixed large number, so the first row counts as a new voucher as long as no voucher
            ' has that code.
            Dim LastVch As Long = CLng("95455855555552")
            ' Scratch SQL text for single-voucher lookups against Tran1 and VchOtherInfo. The
            ' voucher code is concatenated straight in, so it is always the numeric value from the
            ' current row.
            Dim pfc1 As String

            ''optional field
            Dim PVal11 As Boolean
            ' PVal11 to PVal30 switch optional fields 1 to 20 on or off. PVal11 is field 1
            ' (configuration index 0, column Op1) and PVal30 is field 20 (index 19, Op20). All
            ' start False, so a field gets a column only when one of the branches below sets it.
            Dim PVal12 As Boolean
            Dim PVal13 As Boolean
            Dim PVal14 As Boolean
            Dim PVal15 As Boolean
            Dim PVal16 As Boolean
            Dim PVal17 As Boolean
            Dim PVal18 As Boolean
            Dim PVal19 As Boolean
            Dim PVal20 As Boolean
            Dim PVal21 As Boolean
            Dim PVal22 As Boolean
            Dim PVal23 As Boolean
            Dim PVal24 As Boolean
            Dim PVal25 As Boolean
            Dim PVal26 As Boolean
            Dim PVal27 As Boolean
            Dim PVal28 As Boolean
            Dim PVal29 As Boolean
            Dim PVal30 As Boolean

            ' Name1 to Name20 first carry the column captions of the enabled optional fields.
            ' Inside the row loop the same variables are overwritten with each voucher's field
            ' values, and those values are written into the row.
            Dim name1 As String
            Dim name2 As String
            Dim name3 As String
            Dim name4 As String
            Dim name5 As String
            Dim name6 As String
            Dim name7 As String
            Dim name8 As String
            Dim name9 As String
            Dim Name10 As String
            Dim Name11 As String
            Dim Name12 As String
            Dim Name13 As String
            Dim Name14 As String
            Dim Name15 As String
            Dim Name16 As String
            Dim Name17 As String
            Dim Name18 As String
            Dim Name19 As String
            Dim Name20 As String
            ' Starts as a single space and gains one ",vch1.OpN " fragment per enabled optional
            ' field, in the same order as the optional columns are added.
            Dim strgrp As String = " "

            ' Series code of the current voucher, read from Tran1. It selects the optional-field
            ' configuration used to interpret that voucher's stored values.
            Dim Seriescode As Long
            ' Party's order number and date from the voucher's Tran1 row. When a lookup finds no
            ' row they keep the values from the last row that had one, and before any lookup
            ' sodate holds the default Date.
            Dim sono As String
            Dim sodate As Date
            ' Latest stock balance of the row's item. It is reset to 0 before each lookup, so an
            ' item with no ledger entries shows 0.
            Dim TotalLederUseInStock As Double
            '-----------------------
            LableHading.Text = "Pending Sale Order Statement"

            ' Items and columns are both cleared, because the column set depends on the filters
            ' and may differ from the previous run. Leftover columns would shift every cell
            ' written later.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ''------------HEADING-----------------
            ResetHeaderFields(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ''-----------------------------------------
            '--------FILTER----------------------------------
            If ReportFilters(22) = "Y" Then
                ' Variant layout: when this switch is "Y" the whole job goes to
                ' loadSalesOrderParameter with the same arguments, and the column, query and row
                ' code below is skipped. Control then reaches ReportEnd, which sets the abort
                ' flags and hides the progress bar, as on every other path.
                loadSalesOrderParameter(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
            Else

                ' The column order set from here on is the contract for the row builder. Every row
                ' writes its cells through the running index V3_H in exactly this order, so
                ' adding, removing or moving a column needs the same change in both row branches
                ' and in both adjustment sub-row builders.
                If ReportFilters(27) = "Y" Then
                    ' Narrow marker column for unapproved vouchers. Rows put "*" in it when
                    ' PostApprovalStatus is 0 and leave it empty otherwise.
                    MastList.Columns.Add("", 15, HorizontalAlignment.Center)
                End If
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)

                ' The Type column appears only when both Fixed and Open orders are listed. Rows
                ' then write "Fixed" for rectype 3 and "Open" for any other rectype.
                If ReportFilters(21) = "Both" Then
                    MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
                End If
                ' Party Name and Item Name are always present, so with no optional columns the
                ' first four cells are date, number, party and item.
                MastList.Columns.Add("Party Name", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)
                If ReportFilters(23) = "Y" Then
                    ' One, two or three salesman columns, according to the account setting. Any
                    ' other count adds none, and the rows then write no salesman cells either, so
                    ' the two stay in step.
                    If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                        MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                    End If
                    If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                        MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
                    End If
                    If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                        MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Saleman 3", 100, HorizontalAlignment.Left)
                    End If
                End If
                '--------- Main Unit Start------------
                If ReportFilters(17) = "Main" Then
                    ' Main-unit block: unit name, ordered, optional planned, cleared, pending,
                    ' optional pending planned, then optional price and amount. With planned
                    ' shown, planning enabled and prices on, that is eight columns.
                    MastList.Columns.Add(" Main Unit", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                    ' Planned Qty is a filter choice, but Pending Planned Qty below depends on an
                    ' inventory setting. Each row repeats both tests, so the two kinds of column
                    ' can appear independently.
                    If ReportFilters(25) = "Y" Then
                        MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                    End If
                    ' Cleared and pending are always present in every unit block. They are the
                    ' core of the statement.
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)

                    ' Pending Planned Qty depends on the inventory setting, not on a filter. The
                    ' row builder checks the same setting, so changing it between the header and
                    ' the rows would break alignment.
                    If InventorySettings.EnablePurchasePlanning = True Then
                        MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                    End If

                    ' Price is the amount divided by the order quantity in the chosen unit. Amount
                    ' is the summed line amount, which is the same figure whichever unit is shown.
                    If ReportFilters(18) = "Y" Then
                        MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)

                    End If
                    '--------ALternate Unit----------
                ElseIf ReportFilters(17) = "Alternate" Then
                    ' Alternate-unit block, the same shape as the main block with alternate
                    ' captions. It is filled from the alternate-unit quantities of the same row.
                    MastList.Columns.Add(" Alt Unit", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                    If ReportFilters(25) = "Y" Then
                        MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)

                    If InventorySettings.EnablePurchasePlanning = True Then
                        MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                    End If

                    If ReportFilters(18) = "Y" Then
                        MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Alt Amount", 100, HorizontalAlignment.Right)
                    End If

                    '-----------Sub unit----------
                ElseIf ReportFilters(17) = "Sub" Then
                    ' Sub-unit block, the same shape again. Its pending figures are held in
                    ' pending and CheckPoint rather than the numbered checkpoint variables.
                    MastList.Columns.Add("Sub Unit", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                    If ReportFilters(25) = "Y" Then
                        MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)

                    If InventorySettings.EnablePurchasePlanning = True Then
                        MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                    End If


                    If ReportFilters(18) = "Y" Then
                        MastList.Columns.Add("sub Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("sub Amount", 100, HorizontalAlignment.Right)
                    End If
                    '---------------BOth unit--------------------
                ElseIf ReportFilters(17) = "All" Then

                    ' All units: the main, alternate and sub blocks follow one another, each with
                    ' its own optional planned, pending planned and price columns. The widest case
                    ' is 24 columns.
                    MastList.Columns.Add(" Main Unit", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                    If ReportFilters(25) = "Y" Then
                        MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)

                    If InventorySettings.EnablePurchasePlanning = True Then
                        MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                    End If


                    If ReportFilters(18) = "Y" Then
                        MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Main Amount", 100, HorizontalAlignment.Right)
                    End If
                    ' Second block of the All layout. Its headings repeat those of the main block,
                    ' so column captions alone cannot tell the units apart except by the unit
                    ' heading.
                    MastList.Columns.Add(" Alt Unit", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                    If ReportFilters(25) = "Y" Then
                        MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)

                    If InventorySettings.EnablePurchasePlanning = True Then
                        MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                    End If


                    If ReportFilters(18) = "Y" Then
                        MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Alt Amount", 100, HorizontalAlignment.Right)
                    End If
                    ' Third block of the All layout, for the sub unit.
                    MastList.Columns.Add("Sub Unit", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Order Qty.", 100, HorizontalAlignment.Right)
                    If ReportFilters(25) = "Y" Then
                        MastList.Columns.Add("Planned Qty", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Order Qty.", 100, HorizontalAlignment.Right)
                    If InventorySettings.EnablePurchasePlanning = True Then
                        MastList.Columns.Add("Pending Planned Qty.", 100, HorizontalAlignment.Right)
                    End If


                    If ReportFilters(18) = "Y" Then
                        MastList.Columns.Add("sub Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("sub Amount", 100, HorizontalAlignment.Right)
                    End If

                End If

                ' Due date column, filled from the order line's duedate.
                If ReportFilters(26) = "Y" Then
                    MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Right)
                End If
                ' Adjustment columns, five to seven of them. The order row leaves them empty and
                ' steps over them, and the sub-rows listing each clearing voucher fill them.
                If ReportFilters(19) = "Y" Then
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Left)
                    ' Adj. Party Name depends on the open-order setting. The skip count in the
                    ' order rows and the fill in the sub-rows test the same setting.
                    If InventorySettings.udtInvSaleOrderDet.EnableSaleOrderOpenOrder = True Then
                        MastList.Columns.Add("Adj. Party Name", 100, HorizontalAlignment.Left)
                    End If

                    ' Adj. Item Name appears for Both and Open Order. With Fixed Order only it is
                    ' left out, and the rows leave it out in the same way.
                    If ReportFilters(21) = "Both" Or ReportFilters(21) = "Open Order" Then
                        MastList.Columns.Add("Adj. Item Name", 120, HorizontalAlignment.Left)
                    End If

                    ' Quantity, amount and remarks of each adjustment always appear when
                    ' adjustments are on.
                    MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
                End If

                ' Party's order number and date come from each voucher's Tran1 row.
                If ReportFilters(29) = "Y" Then
                    MastList.Columns.Add("Party's Order No.", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Party's Order Date.", 100, HorizontalAlignment.Left)
                End If

                ' Optional voucher fields. Which ones get a column is decided from the
                ' configuration of the filtered series, or of the series named "Main" when all
                ' series are listed.
                If ReportFilters(28) = "Y" Then
                    ' With all series selected, fields 1 to 10 are switched on before the
                    ' configuration is read, so at least ten optional columns appear. The OptFld
                    ' ladder below can only add more.
                    If ReportFilters(12) = "--All Series--" Then
                        PVal11 = True
                        PVal12 = True
                        PVal13 = True
                        PVal14 = True
                        PVal15 = True
                        PVal16 = True
                        PVal17 = True
                        PVal18 = True
                        PVal19 = True
                        PVal20 = True

                        ' The configuration of the series whose name is "Main" supplies captions
                        ' and the field count for all series. The value 12 passed with the name is
                        ' the voucher type used by the main query.
                        OptionFieldValue = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code("Main", 12), "OptionalWindow", 0)

                        ' OptFld is the configured field count, and each step switches on fields 1
                        ' up to that count. For OptFld 3, PVal11, PVal12 and PVal13 become True.
                        ' Values outside 1 to 20 change no flag.
                        If OptionFieldValue.OptFld = 1 Then
                            PVal11 = True
                        ElseIf OptionFieldValue.OptFld = 2 Then
                            PVal11 = True : PVal12 = True
                        ElseIf OptionFieldValue.OptFld = 3 Then
                            PVal11 = True : PVal12 = True : PVal13 = True
                        ElseIf OptionFieldValue.OptFld = 4 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True
                        ElseIf OptionFieldValue.OptFld = 5 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True
                        ElseIf OptionFieldValue.OptFld = 6 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True
                        ElseIf OptionFieldValue.OptFld = 7 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True
                        ElseIf OptionFieldValue.OptFld = 8 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True
                        ElseIf OptionFieldValue.OptFld = 9 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True
                        ElseIf OptionFieldValue.OptFld = 10 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True
                        ElseIf OptionFieldValue.OptFld = 11 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True
                        ElseIf OptionFieldValue.OptFld = 12 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True
                        ElseIf OptionFieldValue.OptFld = 13 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True
                        ElseIf OptionFieldValue.OptFld = 14 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True
                        ElseIf OptionFieldValue.OptFld = 15 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True
                        ElseIf OptionFieldValue.OptFld = 16 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True
                        ElseIf OptionFieldValue.OptFld = 17 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True : PVal27 = True
                        ElseIf OptionFieldValue.OptFld = 18 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True : PVal27 = True : PVal28 = True
                        ElseIf OptionFieldValue.OptFld = 19 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True : PVal27 = True : PVal28 = True : PVal29 = True
                        ElseIf OptionFieldValue.OptFld = 20 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True : PVal27 = True : PVal28 = True : PVal29 = True : PVal30 = True
                        End If

                        ' Captions are read by position: PVal11 reads index 0 and PVal30 reads
                        ' index 19. A field that is switched off keeps an unset caption variable.
                        If PVal11 = True Then name1 = OptionFieldValue.udtMasterOptionalFld(0).Caption
                        If PVal12 = True Then name2 = OptionFieldValue.udtMasterOptionalFld(1).Caption
                        If PVal13 = True Then name3 = OptionFieldValue.udtMasterOptionalFld(2).Caption
                        If PVal14 = True Then name4 = OptionFieldValue.udtMasterOptionalFld(3).Caption
                        If PVal15 = True Then name5 = OptionFieldValue.udtMasterOptionalFld(4).Caption
                        If PVal16 = True Then name6 = OptionFieldValue.udtMasterOptionalFld(5).Caption
                        If PVal17 = True Then name7 = OptionFieldValue.udtMasterOptionalFld(6).Caption
                        If PVal18 = True Then name8 = OptionFieldValue.udtMasterOptionalFld(7).Caption
                        If PVal19 = True Then name9 = OptionFieldValue.udtMasterOptionalFld(8).Caption
                        If PVal20 = True Then Name10 = OptionFieldValue.udtMasterOptionalFld(9).Caption
                        If PVal21 = True Then Name11 = OptionFieldValue.udtMasterOptionalFld(10).Caption
                        If PVal22 = True Then Name12 = OptionFieldValue.udtMasterOptionalFld(11).Caption
                        If PVal23 = True Then Name13 = OptionFieldValue.udtMasterOptionalFld(12).Caption
                        If PVal24 = True Then Name14 = OptionFieldValue.udtMasterOptionalFld(13).Caption
                        If PVal25 = True Then Name15 = OptionFieldValue.udtMasterOptionalFld(14).Caption
                        If PVal26 = True Then Name16 = OptionFieldValue.udtMasterOptionalFld(15).Caption
                        If PVal27 = True Then Name17 = OptionFieldValue.udtMasterOptionalFld(16).Caption
                        If PVal28 = True Then Name18 = OptionFieldValue.udtMasterOptionalFld(17).Caption
                        If PVal29 = True Then Name19 = OptionFieldValue.udtMasterOptionalFld(18).Caption
                        If PVal30 = True Then Name20 = OptionFieldValue.udtMasterOptionalFld(19).Caption
                    Else


                        ' Specific series: only the fields that its configuration counts are
                        ' switched on. The optional columns therefore number exactly OptFld when
                        ' it is 1 to 20, and there are none otherwise.
                        OptionFieldValue = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(CStr(ReportFilters(12)), 12), "OptionalWindow", 0)
                        If OptionFieldValue.OptFld = 1 Then
                            PVal11 = True
                        ElseIf OptionFieldValue.OptFld = 2 Then
                            PVal11 = True : PVal12 = True
                        ElseIf OptionFieldValue.OptFld = 3 Then
                            PVal11 = True : PVal12 = True : PVal13 = True
                        ElseIf OptionFieldValue.OptFld = 4 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True
                        ElseIf OptionFieldValue.OptFld = 5 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True
                        ElseIf OptionFieldValue.OptFld = 6 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True
                        ElseIf OptionFieldValue.OptFld = 7 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True
                        ElseIf OptionFieldValue.OptFld = 8 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True
                        ElseIf OptionFieldValue.OptFld = 9 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True
                        ElseIf OptionFieldValue.OptFld = 10 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True
                        ElseIf OptionFieldValue.OptFld = 11 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True
                        ElseIf OptionFieldValue.OptFld = 12 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True
                        ElseIf OptionFieldValue.OptFld = 13 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True
                        ElseIf OptionFieldValue.OptFld = 14 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True
                        ElseIf OptionFieldValue.OptFld = 15 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True
                        ElseIf OptionFieldValue.OptFld = 16 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True
                        ElseIf OptionFieldValue.OptFld = 17 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True : PVal27 = True
                        ElseIf OptionFieldValue.OptFld = 18 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True : PVal27 = True : PVal28 = True
                        ElseIf OptionFieldValue.OptFld = 19 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True : PVal27 = True : PVal28 = True : PVal29 = True
                        ElseIf OptionFieldValue.OptFld = 20 Then
                            PVal11 = True : PVal12 = True : PVal13 = True : PVal14 = True : PVal15 = True : PVal16 = True : PVal17 = True : PVal18 = True : PVal19 = True : PVal20 = True : PVal21 = True : PVal22 = True : PVal23 = True : PVal24 = True : PVal25 = True : PVal26 = True : PVal27 = True : PVal28 = True : PVal29 = True : PVal30 = True
                        End If

                        If PVal11 = True Then name1 = OptionFieldValue.udtMasterOptionalFld(0).Caption
                        If PVal12 = True Then name2 = OptionFieldValue.udtMasterOptionalFld(1).Caption
                        If PVal13 = True Then name3 = OptionFieldValue.udtMasterOptionalFld(2).Caption
                        If PVal14 = True Then name4 = OptionFieldValue.udtMasterOptionalFld(3).Caption
                        If PVal15 = True Then name5 = OptionFieldValue.udtMasterOptionalFld(4).Caption
                        If PVal16 = True Then name6 = OptionFieldValue.udtMasterOptionalFld(5).Caption
                        If PVal17 = True Then name7 = OptionFieldValue.udtMasterOptionalFld(6).Caption
                        If PVal18 = True Then name8 = OptionFieldValue.udtMasterOptionalFld(7).Caption
                        If PVal19 = True Then name9 = OptionFieldValue.udtMasterOptionalFld(8).Caption
                        If PVal20 = True Then Name10 = OptionFieldValue.udtMasterOptionalFld(9).Caption
                        If PVal21 = True Then Name11 = OptionFieldValue.udtMasterOptionalFld(10).Caption
                        If PVal22 = True Then Name12 = OptionFieldValue.udtMasterOptionalFld(11).Caption
                        If PVal23 = True Then Name13 = OptionFieldValue.udtMasterOptionalFld(12).Caption
                        If PVal24 = True Then Name14 = OptionFieldValue.udtMasterOptionalFld(13).Caption
                        If PVal25 = True Then Name15 = OptionFieldValue.udtMasterOptionalFld(14).Caption
                        If PVal26 = True Then Name16 = OptionFieldValue.udtMasterOptionalFld(15).Caption
                        If PVal27 = True Then Name17 = OptionFieldValue.udtMasterOptionalFld(16).Caption
                        If PVal28 = True Then Name18 = OptionFieldValue.udtMasterOptionalFld(17).Caption
                        If PVal29 = True Then Name19 = OptionFieldValue.udtMasterOptionalFld(18).Caption
                        If PVal30 = True Then Name20 = OptionFieldValue.udtMasterOptionalFld(19).Caption
                    End If

                    ' Each enabled field adds a column headed by its caption, in field order. The
                    ' fragment for strgrp is added in the same order.
                    If PVal11 = True Then
                        MastList.Columns.Add(name1, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op1 "
                    End If

                    If PVal12 = True Then
                        MastList.Columns.Add(name2, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op2 "
                    End If

                    If PVal13 = True Then
                        MastList.Columns.Add(name3, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op3 "
                    End If

                    If PVal14 = True Then
                        MastList.Columns.Add(name4, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op4 "
                    End If

                    If PVal15 = True Then
                        MastList.Columns.Add(name5, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op5 "
                    End If

                    If PVal16 = True Then
                        MastList.Columns.Add(name6, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op6 "
                    End If

                    If PVal17 = True Then
                        MastList.Columns.Add(name7, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op7 "
                    End If

                    If PVal18 = True Then
                        MastList.Columns.Add(name8, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op8 "
                    End If

                    If PVal19 = True Then
                        MastList.Columns.Add(name9, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op9 "
                    End If

                    If PVal20 = True Then
                        MastList.Columns.Add(Name10, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op10 "
                    End If


                    ' Fields 11 to 20 can be on only through the configuration ladder, because the
                    ' all-series preset stops at field 10.
                    If PVal21 = True Then
                        MastList.Columns.Add(Name11, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op11 "
                    End If

                    If PVal22 = True Then
                        MastList.Columns.Add(Name12, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op12 "
                    End If

                    If PVal23 = True Then
                        MastList.Columns.Add(Name13, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op13 "
                    End If

                    If PVal24 = True Then
                        MastList.Columns.Add(Name14, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op14 "
                    End If

                    If PVal25 = True Then
                        MastList.Columns.Add(Name15, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op15 "
                    End If

                    If PVal26 = True Then
                        MastList.Columns.Add(Name16, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op16 "
                    End If

                    If PVal27 = True Then
                        MastList.Columns.Add(Name17, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op17 "
                    End If

                    If PVal28 = True Then
                        MastList.Columns.Add(Name18, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op18 "
                    End If

                    If PVal29 = True Then
                        MastList.Columns.Add(Name19, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op19 "
                    End If

                    If PVal30 = True Then
                        MastList.Columns.Add(Name20, 100, HorizontalAlignment.Left)
                        strgrp = strgrp & ",vch1.Op20 "
                    End If


                End If

                ' Effective stock column: the latest stock-ledger balance of the row's item,
                ' looked up per row.
                If ReportFilters(30) = "Y" Then
                    MastList.Columns.Add("Effective stock", 100, HorizontalAlignment.Right)
                End If
                ' FitGrid runs once every column exists and before any rows are added.
                Call FitGrid(MastList)
                ' Header labels echo the filters. The unit label shows the raw unit choice, such
                ' as Main or All.
                Lbl_Header2.Text = "Unit : " & ReportFilters(17) & ""
                ' Party filter label. CATEGORY shows the name held at index 2, the same slot used
                ' for a single account name, and SELECTED sets no label.
                If ReportFilters(0) = "ALL" Then
                    Lbl_Header4.Text = "All Accounts"
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "ONE" Then
                    Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
                End If
                ' MC filter label. Any value other than ALL or GROUP is shown as a single MC name
                ' from index 8.
                If ReportFilters(6) = "ALL" Then
                    Lbl_Header5.Text = "All MCs"
                ElseIf ReportFilters(6) = "GROUP" Then
                    Lbl_Header5.Text = "MC Group Name : " & ReportFilters(7)
                Else
                    Lbl_Header5.Text = "MC Name : " & ReportFilters(8)
                End If

                ' Bin filter label. Any value other than ALL or Under MC is shown as a single bin
                ' name from index 11.
                If ReportFilters(9) = "ALL" Then
                    Lbl_Header3.Text = "All Bin"

                ElseIf ReportFilters(9) = "Under MC" Then
                    Lbl_Header3.Text = "Under MC Name : " & ReportFilters(10)
                Else
                    Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
                End If

                ' Legend for the marker column, shown only when unapproved vouchers are included
                ' and marked.
                If ReportFilters(27) = "Y" Then
                    Lbl_Footer3.Text = " * Unapproved Vouchers"
                    Lbl_Footer3.ForeColor = Color.Red
                End If

                ' Details view with grid lines and full-row selection makes the columns visible.
                ' SetListLSN then receives the report key "SalesOrder".
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                Call SetListLSN("SalesOrder", MastList)

                ' Cell buffer for one grid row, indices 0 to 100. The widest layout writes 64
                ' cells: marker, date, number, type, party, item, 3 salesmen, 24 unit cells, due
                ' date, 7 adjustment cells, 2 order cells, 20 option cells and stock. Those are
                ' indices 0 to 63, so clearing 0 to 67 per row covers every cell a row can write.
                Dim MasterList(100) As String
                ' A new ListViewItem is built from the buffer for each grid row, so rows do not
                ' share their cells with the buffer's later contents.
                Dim FItem As ListViewItem
                ' Decides whether a row counts as the first line shown for its voucher. The
                ' ReportFilters(24) switch in the loop sets how that choice is made.
                Dim FirstEnter As Boolean = False
                ' Voucher code of the last row added to the grid. It is -1 before the first row,
                ' so the first row shown gets full voucher cells unless its code is -1.
                Dim PVchCode As Long = -1
                ' Running write position into MasterList. Every cell written or skipped advances
                ' it by one, and that is what keeps each value under its header.
                Dim V3_H As Integer
                ' "N" excludes vouchers whose PostApprovalStatus is 0. With "Y" they are kept and
                ' marked, so no condition is added.
                If ReportFilters(27) = "N" Then
                    ApprCon = "and PostApprovalStatus <> 0 "
                End If

                ' Inner query: one row per order-line group from VchItemRef with vchtype 12 and
                ' method 1. Party and item names come from the master1 columns named in
                ' ReportFilters(15) and (16), salesmen from tran2 v84 to v86, and unit names from
                ' the item's v1, v4 and v8. For each line's refcode, subqueries sum quantities
                ' over all reference lines (balance), over method 2 (cleared) and over method 3
                ' (planned). A sum over no rows gives NULL, which the loop treats as 0.
                SqlStr = "   select dated,duedate,vchno,vchcode,vchtype,partyname,rectype,itemname,itemcode,mccode,bincode,partycode,PostApprovalStatus,sum(mordqty1) as mordqty,sum(mpenqty1) as mpenqty,sum(mclrqty1) as mclrqty,sum(apenqty1) as apenqty," &
                         "  sum(aclrqty1) as aclrqty,sum(aordqty1) as aordqty,sum(spenqty1) as spenqty,sum(sclrqty1) as sclrqty,sum(sordqty1) as sordqty,sum(amt1) as amt,munit,aunit,sunit," &
                         "  sum(plannedaqty1) as plannedaqty,sum(plannedmqty1) as plannedmqty,sum(plannedsqty1) as plannedsqty,saleman1,saleman2,saleman3 from(" &
                         "  select refcode,vchcode,vchno,vchtype,partycode,rectype,itemcode,mccode,bincode,dated,duedate,refno,PostApprovalStatus," &
                         "  (select " & ReportFilters(15) & " from master1 as m where m.code=VchItemRef.partycode) as partyname, " &
                         "  (select " & ReportFilters(16) & " from master1 as m where m.code=VchItemRef.itemcode) as itemname," &
                         "  (select top 1 name from master1 where code in  (select v84 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode " &
                         "  and t.vchcode=VchItemRef.vchcode  )) as saleman1," &
                         "  (select top 1 name from master1 where code in  (select v85 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode " &
                         "  and t.vchcode=VchItemRef.vchcode  )) as saleman2, " &
                         "  (select top 1 name from master1 where code in (select v86 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode " &
                         "  and t.vchcode=VchItemRef.vchcode  )) as saleman3," &
                         "  sum (mainqty) as mordqty1," & vbTab & "(select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as mpenqty1," &
                         "  (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as mclrqty1," &
                         "  (select sum(AltQty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as apenqty1, " &
                         "  (select sum(AltQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as aclrqty1," &
                         "  (select sum(AltQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method= 1) as aordqty1, " &
                         "  (select sum(SubQty) from VchItemRef as v where v.refcode=VchItemRef.refcode) as spenqty1, " &
                         "  (select sum(SubQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method=2) as sclrqty1," &
                         "  (select sum(SubQty) from VchItemRef as v where v.refcode=VchItemRef.refcode and method= 1) as sordqty1,sum(amount) as amt1," &
                         "  (select top 1 name from master1 as m where m.code in (select v1 from master1 as m where m.code=VchItemRef.itemcode " &
                         "  and m.mastertype=6))as munit, " &
                         "  (select top 1 name from master1 as m where m.code in (select v4 from master1 as m where m.code=VchItemRef.itemcode" &
                         "  and m.mastertype=6))as aunit," &
                         "  (select top 1 name from master1 as m where m.code in (select v8 from master1 as m where m.code=VchItemRef.itemcode" &
                         "  and m.mastertype=6))as sunit ," &
                         "  (select sum(AltQty) from vchitemref as t where t.refcode=VchItemRef.refcode and t.method=3  ) as plannedaqty1 ,  " &
                         "  (select sum(mainqty) from vchitemref as t where t.refcode=VchItemRef.refcode and t.method=3  ) as plannedmqty1 ," &
                         "  (select sum(SubQty) from vchitemref as t where t.refcode=VchItemRef.refcode and t.method=3  ) as plannedsqty1" &
                         "   from VchItemRef where vchtype=12 " & ApprCon

                ' Order type: Both keeps rectype 3 and 5, Fixed Order keeps 3, and any other
                ' value, Open Order included, keeps 5.
                If ReportFilters(21) = "Both" Then
                    SqlStr = SqlStr & " and rectype in (3,5) "
                ElseIf ReportFilters(21) = "Fixed Order" Then
                    SqlStr = SqlStr & " and rectype in (3) "
                Else
                    SqlStr = SqlStr & " and rectype in (5) "
                End If

                ' Method 1 limits the outer rows to the order lines themselves. Their clearing and
                ' planning lines are reached only through the refcode subqueries, so those are
                ' counted even when dated outside the range. The date range is inclusive at both
                ' ends, and FormatDate's output is spliced in as it is.
                SqlStr = SqlStr & " and method=1" &
                                  " and dated >= " & FormatDate(CDate(ReportFilters(13)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(14)), 0, False) & " "

                ' All series adds no condition. Otherwise the voucher must belong, in Tran1, to
                ' the chosen series code.
                If ReportFilters(12) = "--All Series--" Then
                    SqlStr = SqlStr + ""
                Else
                    SqlStr = SqlStr & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & CStr(MasterData.MasterSeriesName2Code(CStr(ReportFilters(12)), 12)) & ")  "
                End If

                ' Item filter. Modes not listed here add no condition, which lists every item.
                If ReportFilters(3) = "ALL" Then
                    SqlStr = SqlStr + ""
                ElseIf ReportFilters(3) = "GROUP" Then
                    ' The result of Fin_ItemGrp is followed by "-1" inside IN, so it must be empty
                    ' or end with a comma. For example, "4,9," gives IN (4,9,-1), and an empty
                    ' result gives IN (-1).
                    SqlStr = SqlStr & " and  itemcode in (select code from master1 where parentgrp in (" & Fin_ItemGrp(CStr(ReportFilters(4))) & "-1))"
                ElseIf ReportFilters(3) = "ONE" Then
                    ' Single item by name, looked up as master type 6.
                    SqlStr = SqlStr & " and itemcode = " & CStr(MasterData.MasterName2Code(CStr(ReportFilters(5)), 6, 0))
                ElseIf ReportFilters(3) = "SELECTED" Then
                    ' AppGlobals.TempSelectedItem goes into the SQL as is. It must hold at
                    ' least one code and be comma separated, because an empty list makes IN (
                    ' ) invalid.
                    SqlStr = SqlStr & " and itemcode in ( " + AppGlobals.TempSelectedItem + ") "
                ElseIf ReportFilters(3) = "CATEGORY" Then
                    ' Item category code from master type 121. Items are matched through
                    ' mastercategory.
                    SqlStr = SqlStr & " and itemcode in(select mastercode from mastercategory where catecode in (" & CStr(MasterData.MasterName2Code(CStr(ReportFilters(5)), 121, 0)) & "))"
                End If

                ' Party filter. It uses the same mode values as the header label above.
                If ReportFilters(0) = "ALL" Then
                    SqlStr = SqlStr + ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' Party group: the comma-plus-"-1" rule applies to Fin_SG_Hrc_Grp as well, and
                    ' only master type 2 codes qualify.
                    SqlStr = SqlStr & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & Fin_SG_Hrc_Grp(CStr(ReportFilters(1)), False) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    ' A single party is matched by name or by alias. Single quotes are doubled, so
                    ' a name containing an apostrophe stays inside the SQL string literal.
                    SqlStr = SqlStr + " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"

                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' AppGlobals.TempSelectedAccount must be a non-empty comma-separated code
                    ' list, because an empty one makes IN () invalid.
                    SqlStr = SqlStr & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' Party category, from master type 101, matched through mastercategory.
                    SqlStr = SqlStr & " and partycode in(select mastercode from mastercategory where catecode in (" & CStr(MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0)) & "))"
                End If
                ' Bin and location conditions apply only when bins are enabled in the inventory
                ' settings. Any other mode adds nothing.
                If InventorySettings.EnableBin = True Then
                    If ReportFilters(9) = "ALL" Then
                        SqlStr = SqlStr + ""
                    ElseIf ReportFilters(9) = "Under MC" Then
                        ' Under MC limits rows to one MC code (master type 11). ONE limits them to
                        ' one bin code (master type 130).
                        SqlStr = SqlStr & " and mccode = " & CStr(MasterData.MasterName2Code(CStr(ReportFilters(10)), 11, 0)) & " "
                    ElseIf ReportFilters(9) = "ONE" Then
                        SqlStr = SqlStr & " and Bincode = " & CStr(MasterData.MasterName2Code(CStr(ReportFilters(11)), 130, 0)) & " "
                    End If
                End If

                ' The MC filter applies whatever the bin setting, so together with Under MC above
                ' two conditions can stack on mccode.
                If ReportFilters(6) = "ALL" Then
                    SqlStr = SqlStr + ""
                ElseIf ReportFilters(6) = "GROUP" Then
                    ' MC group, using Fin_MCGrp with the same trailing "-1" rule.
                    SqlStr = SqlStr & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & Fin_MCGrp(CStr(ReportFilters(7))) & "-1))"
                ElseIf ReportFilters(6) = "ONE" Then
                    ' Single MC by name or alias, with quotes doubled as for the party.
                    SqlStr = SqlStr + " and mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias= '" & Replace(CStr(ReportFilters(8)), "'", "''") & "') )"
                ElseIf ReportFilters(6) = "SELECTED" Then
                    ' AppGlobals.TempSelectedMC must be a non-empty comma-separated code list
                    ' for the same reason.
                    SqlStr = SqlStr & " and mccode in (" & AppGlobals.TempSelectedMC & ")"
                End If


                ' Inner grouping includes refcode and ItemSrNo, so two lines of the same item on
                ' one voucher stay separate here, each with its own reference sums.
                SqlStr = SqlStr + "  group by refcode,vchcode,vchno,vchtype,partycode,rectype,itemcode,mccode,bincode,dated,duedate,refno,ItemSrNo,PostApprovalStatus) as v "
                ' Outer grouping drops refcode and ItemSrNo and sums the inner columns. Lines of
                ' the same item, voucher, location and salesmen therefore merge into one grid row,
                ' with combined ordered, cleared, planned and balance quantities.
                SqlStr = SqlStr & "  group by dated,vchno,vchtype,partyname,itemname,vchcode,rectype,duedate,munit,aunit,sunit,saleman1,saleman2,saleman3,itemcode,mccode,bincode,partycode, PostApprovalStatus "
                ' Sorting by date, then number, then code keeps all rows of one voucher next to
                ' each other. The voucher-change checks in the loop depend on this.
                SqlStr = SqlStr & "  order by dated,vchno,vchcode"


                ' RsTemp4 is created up front because the party's order lookup and the stock
                ' lookup both reuse it within the loop.
                RsTemp = New ADODB.Recordset
                RsTemp4 = New ADODB.Recordset
                ' The argument 1 passed with the SQL is the same for every query in this routine.
                RsTemp = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                ' V starts at 1, so the first progress value is 1/RecordCount rather than 0.
                V = 1
                ' BeginUpdate suspends repainting while rows are added. The matching EndUpdate is
                ' at ReportEnd, which every exit from the loop reaches, including the jumps out of
                ' the inner loops.
                MastList.BeginUpdate()
                ' An empty result skips the loop entirely, and FitFooter then runs on untouched
                ' totals.
                Do While RsTemp.EOF = False

                    ' The flag is checked once per row and again inside both nested adjustment
                    ' loops, so a stop request is seen within one row. The jump goes past
                    ' FitFooter.
                    If AppGlobals.reportAbort = True Then GoTo ReportEnd
                    ' The party's order lookup runs for every row, before the pending-only test,
                    ' so it also runs for rows that end up hidden.
                    If ReportFilters(29) = "Y" Then
                        pfc1 = "select * from Tran1 Where Vchcode = " & RsTemp.Fields("Vchcode").Value & ""
                        RsTemp4 = QueryExecutor.RunSqlQueryReturn(pfc1, 1)
                        ' The lookup is guarded by RecordCount greater than 0. When Tran1 has no
                        ' row for the voucher, sono, sodate and Seriescode keep their earlier
                        ' values.
                        If RsTemp4.RecordCount > 0 Then
                            sono = RsTemp4.Fields("PurcBillNo").Value
                            sodate = RsTemp4.Fields("PurcBillDate").Value
                            Seriescode = RsTemp4.Fields("seriescode").Value

                        End If
                    End If

                    ' Optional fields are reloaded only when the voucher changes. LastVch is set
                    ' only when a row is written, so after a hidden row the next row of the same
                    ' voucher reloads again.
                    If LastVch <> RsTemp.Fields("Vchcode").Value Then
                        If ReportFilters(28) = "Y" Then
                            ' All twenty values are cleared first. A voucher without a
                            ' VchOtherInfo row therefore shows empty option cells rather than the
                            ' previous voucher's values.
                            name1 = ""
                            name2 = ""
                            name3 = ""
                            name4 = ""
                            name5 = ""
                            name6 = ""
                            name7 = ""
                            name8 = ""
                            name9 = ""
                            Name10 = ""
                            Name11 = ""
                            Name12 = ""
                            Name13 = ""
                            Name14 = ""
                            Name15 = ""
                            Name16 = ""
                            Name17 = ""
                            Name18 = ""
                            Name19 = ""
                            Name20 = ""
                            ' The voucher's own series is used here, not the filter's, so each
                            ' value is read through the configuration it was entered under. When
                            ' there is no Tran1 row, the previous Seriescode is used.
                            pfc1 = "select * from Tran1 Where Vchcode = " & RsTemp.Fields("Vchcode").Value & ""
                            PRS = QueryExecutor.RunSqlQueryReturn(pfc1, 1)

                            If PRS.RecordCount > 0 Then
                                Seriescode = PRS.Fields("seriescode").Value
                            End If

                            OptionFieldValue = Configuration.LoadVoucherSeriesConfig(Seriescode, "OptionalWindow", 0)

                            ' VchOtherInfo supplies columns Op1 to Op20 for the voucher, and only
                            ' the current, first, row of the result is read.
                            pfc1 = "select * from VchOtherInfo Where Vchcode = " & RsTemp.Fields("Vchcode").Value & ""
                            PRS = QueryExecutor.RunSqlQueryReturn(pfc1, 1)

                            If PRS.RecordCount > 0 Then
                                ' Fields 1 to 11 are cleared a second time. Fields 12 to 20 rely
                                ' on the clearing above.
                                name1 = ""
                                name2 = ""
                                name3 = ""
                                name4 = ""
                                name5 = ""
                                name6 = ""
                                name7 = ""
                                name8 = ""
                                name9 = ""
                                Name10 = ""
                                Name11 = ""

                                ' Type 1 with MaintainDatabase True means the stored text is a
                                ' master code with markers. Every "#" and "@" is removed, the rest
                                ' goes through CLng and becomes a master name, so "#250@" looks up
                                ' code 250. Any other combination shows the raw text. Text that is
                                ' not numeric after stripping makes CLng throw.
                                If OptionFieldValue.udtMasterOptionalFld(0).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(0).MaintainDatabase = False Then
                                        name1 = PRS.Fields("Op1").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(0).MaintainDatabase = True Then
                                            name1 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op1").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name1 = PRS.Fields("Op1").Value
                                End If

                                ' Field 2 follows the same pattern with index 1 and column Op2.
                                ' Every field N uses configuration index N-1 and column OpN.
                                If OptionFieldValue.udtMasterOptionalFld(1).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(1).MaintainDatabase = False Then
                                        name2 = PRS.Fields("Op2").Value
                                    Else

                                        If OptionFieldValue.udtMasterOptionalFld(1).MaintainDatabase = True Then
                                            name2 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op2").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name2 = PRS.Fields("Op2").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(2).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(2).MaintainDatabase = False Then
                                        name3 = PRS.Fields("Op3").Value
                                    Else

                                        If OptionFieldValue.udtMasterOptionalFld(2).MaintainDatabase = True Then
                                            name3 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op3").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name3 = PRS.Fields("Op3").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(3).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(3).MaintainDatabase = False Then
                                        name4 = PRS.Fields("Op4").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(3).MaintainDatabase = True Then
                                            name4 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op4").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name4 = PRS.Fields("Op4").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(4).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(4).MaintainDatabase = False Then
                                        name5 = PRS.Fields("Op5").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(4).MaintainDatabase = True Then
                                            name5 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op5").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name5 = PRS.Fields("Op5").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(5).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(5).MaintainDatabase = False Then
                                        name6 = PRS.Fields("Op6").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(5).MaintainDatabase = True Then
                                            name6 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op6").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name6 = PRS.Fields("Op6").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(6).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(6).MaintainDatabase = False Then
                                        name7 = PRS.Fields("Op7").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(6).MaintainDatabase = True Then
                                            name7 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op7").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name7 = PRS.Fields("Op7").Value
                                End If


                                If OptionFieldValue.udtMasterOptionalFld(7).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(7).MaintainDatabase = False Then
                                        name8 = PRS.Fields("Op8").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(7).MaintainDatabase = True Then
                                            name8 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op8").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name8 = PRS.Fields("Op8").Value
                                End If


                                If OptionFieldValue.udtMasterOptionalFld(8).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(8).MaintainDatabase = False Then
                                        name9 = PRS.Fields("Op9").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(8).MaintainDatabase = True Then
                                            name9 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op9").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    name9 = PRS.Fields("Op9").Value
                                End If


                                If OptionFieldValue.udtMasterOptionalFld(9).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(9).MaintainDatabase = False Then
                                        Name10 = PRS.Fields("Op10").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(9).MaintainDatabase = True Then
                                            Name10 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op10").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name10 = PRS.Fields("Op10").Value
                                End If

                                ' From field 11 on the pattern is unchanged. These values were
                                ' cleared only once, at the voucher change above.
                                If OptionFieldValue.udtMasterOptionalFld(10).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(10).MaintainDatabase = False Then
                                        Name11 = PRS.Fields("Op11").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(10).MaintainDatabase = True Then
                                            Name11 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op11").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name11 = PRS.Fields("Op11").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(11).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(11).MaintainDatabase = False Then
                                        Name12 = PRS.Fields("Op12").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(11).MaintainDatabase = True Then
                                            Name12 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op12").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name12 = PRS.Fields("Op12").Value
                                End If


                                If OptionFieldValue.udtMasterOptionalFld(12).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(12).MaintainDatabase = False Then
                                        Name13 = PRS.Fields("Op13").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(12).MaintainDatabase = True Then
                                            Name13 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op13").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name13 = PRS.Fields("Op13").Value
                                End If


                                If OptionFieldValue.udtMasterOptionalFld(13).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(13).MaintainDatabase = False Then
                                        Name14 = PRS.Fields("Op14").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(13).MaintainDatabase = True Then
                                            Name14 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op14").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name14 = PRS.Fields("Op14").Value
                                End If


                                If OptionFieldValue.udtMasterOptionalFld(14).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(14).MaintainDatabase = False Then
                                        Name15 = PRS.Fields("Op15").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(14).MaintainDatabase = True Then
                                            Name15 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op15").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name15 = PRS.Fields("Op15").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(15).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(15).MaintainDatabase = False Then
                                        Name16 = PRS.Fields("Op16").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(15).MaintainDatabase = True Then
                                            Name16 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op16").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name16 = PRS.Fields("Op16").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(16).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(16).MaintainDatabase = False Then
                                        Name17 = PRS.Fields("Op17").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(16).MaintainDatabase = True Then
                                            Name17 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op17").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name17 = PRS.Fields("Op17").Value
                                End If


                                If OptionFieldValue.udtMasterOptionalFld(17).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(17).MaintainDatabase = False Then
                                        Name18 = PRS.Fields("Op18").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(17).MaintainDatabase = True Then
                                            Name18 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op18").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name18 = PRS.Fields("Op18").Value
                                End If

                                If OptionFieldValue.udtMasterOptionalFld(18).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(18).MaintainDatabase = False Then
                                        Name19 = PRS.Fields("Op19").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(18).MaintainDatabase = True Then
                                            Name19 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op19").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name19 = PRS.Fields("Op19").Value
                                End If

                                ' Field 20 is the last one read. Every index from 0 to 19 of the
                                ' configuration array is read whenever a VchOtherInfo row exists,
                                ' whatever OptFld says.
                                If OptionFieldValue.udtMasterOptionalFld(19).Type = 1 Then
                                    If OptionFieldValue.udtMasterOptionalFld(19).MaintainDatabase = False Then
                                        Name20 = PRS.Fields("Op20").Value
                                    Else
                                        If OptionFieldValue.udtMasterOptionalFld(19).MaintainDatabase = True Then
                                            Name20 = MasterData.MasterCode2Name(CLng(Replace(Replace(PRS.Fields("Op20").Value, "#", ""), "@", "")))
                                        End If
                                    End If
                                Else
                                    Name20 = PRS.Fields("Op20").Value
                                End If
                            End If
                        End If
                    Else
                    End If
                    ' Percent done: row 50 of 200 gives CInt(25), which is 25. V/RecordCount
                    ' reaches 1 on the last row, so the bar ends at 100.
                    PrgressBar.Value = CInt(((V) / RsTemp.RecordCount) * 100)
                    V = V + 1

                    ' Every cell a row can write is reset, because the same array is reused for
                    ' every row and every adjustment sub-row. Cells that V3_H steps over must read
                    ' as empty.
                    MasterList(0) = ""
                    MasterList(1) = ""
                    MasterList(2) = ""
                    MasterList(3) = ""
                    MasterList(4) = ""
                    MasterList(5) = ""
                    MasterList(6) = ""
                    MasterList(7) = ""
                    MasterList(8) = ""
                    MasterList(9) = ""
                    MasterList(10) = ""
                    MasterList(11) = ""
                    MasterList(12) = ""
                    MasterList(13) = ""
                    MasterList(14) = ""
                    MasterList(15) = ""
                    MasterList(16) = ""
                    MasterList(17) = ""
                    MasterList(18) = ""
                    MasterList(19) = ""
                    MasterList(20) = ""
                    MasterList(21) = ""
                    MasterList(22) = ""
                    MasterList(23) = ""
                    MasterList(24) = ""
                    MasterList(25) = ""
                    MasterList(26) = ""
                    MasterList(27) = ""
                    MasterList(28) = ""
                    MasterList(29) = ""
                    MasterList(30) = ""
                    MasterList(31) = ""
                    MasterList(32) = ""
                    MasterList(33) = ""
                    MasterList(34) = ""
                    MasterList(35) = ""
                    MasterList(36) = ""
                    MasterList(37) = ""
                    MasterList(38) = ""
                    MasterList(39) = ""
                    MasterList(40) = ""
                    MasterList(41) = ""
                    MasterList(42) = ""
                    MasterList(43) = ""
                    MasterList(44) = ""
                    MasterList(45) = ""
                    MasterList(46) = ""
                    MasterList(47) = ""
                    MasterList(48) = ""
                    MasterList(49) = ""
                    MasterList(50) = ""
                    MasterList(51) = ""
                    MasterList(52) = ""
                    MasterList(53) = ""
                    MasterList(54) = ""
                    MasterList(55) = ""
                    MasterList(56) = ""
                    MasterList(57) = ""
                    MasterList(58) = ""
                    MasterList(59) = ""
                    MasterList(60) = ""
                    MasterList(61) = ""
                    MasterList(62) = ""
                    MasterList(63) = ""
                    MasterList(64) = ""
                    MasterList(65) = ""
                    MasterList(66) = ""
                    MasterList(67) = ""

                    ' All per-row values return to zero or empty, so a NULL in this row cannot
                    ' leave the previous row's figure behind.
                    V3_H = 0
                    ItemRate = 0
                    LastParty = ""
                    ItemName = ""
                    MainUnitName = ""
                    AltUnitName = ""
                    SubUnitName = ""

                    MainQty = 0
                    AltQty = 0
                    SubQty = 0

                    PMainQty1 = 0
                    PAltQty1 = 0
                    PSubQty1 = 0

                    TmpCheckPoint1 = 0
                    TmpCheckPoint2 = 0
                    TmpCheckPoint3 = 0
                    TotalPrice = 0

                    PMainQty = 0
                    PAltQty = 0
                    PSubQty = 0

                    TmpCheckpoint6 = 0
                    TmpCheckpoint7 = 0
                    TmpCheckpoint8 = 0
                    TmpCheckpoint9 = 0
                    pending = 0
                    CheckPoint = 0


                    ' Names are read only when they are not NULL. A NULL leaves the empty string
                    ' set above.
                    If IsDBNull(RsTemp.Fields("partyname").Value) = False Then LastParty = RsTemp.Fields("partyname").Value
                    If IsDBNull(RsTemp.Fields("itemname").Value) = False Then ItemName = RsTemp.Fields("itemname").Value
                    If IsDBNull(RsTemp.Fields("munit").Value) = False Then MainUnitName = RsTemp.Fields("munit").Value
                    If IsDBNull(RsTemp.Fields("aunit").Value) = False Then AltUnitName = RsTemp.Fields("aunit").Value
                    If IsDBNull(RsTemp.Fields("sunit").Value) = False Then SubUnitName = RsTemp.Fields("sunit").Value

                    ' Quantities are rounded to CompanyInfo.CurrencyDecimalPlace, the same
                    ' precision used for amounts.
                    If IsDBNull(RsTemp.Fields("mordqty").Value) = False Then MainQty = RoundToDecimalPlace(RsTemp.Fields("mordqty").Value, CompanyInfo.CurrencyDecimalPlace)
                    ' Cleared sums are negated, so -4 from method 2 lines becomes 4.
                    If IsDBNull(RsTemp.Fields("mclrqty").Value) = False Then PMainQty1 = RoundToDecimalPlace((RsTemp.Fields("mclrqty").Value * -1), CompanyInfo.CurrencyDecimalPlace)
                    ' Balance over every reference line, negated. Order 10, cleared -4 and planned
                    ' -3 add up to 3, which gives -3. A fully cleared order adds up to 0.
                    If IsDBNull(RsTemp.Fields("mpenqty").Value) = False Then TmpCheckPoint1 = RoundToDecimalPlace((RsTemp.Fields("mpenqty").Value * -1), CompanyInfo.CurrencyDecimalPlace)

                    ' Alternate unit: ordered from method 1, cleared negated and balance negated,
                    ' in the same way as the main unit.
                    If IsDBNull(RsTemp.Fields("aordqty").Value) = False Then AltQty = RoundToDecimalPlace(RsTemp.Fields("aordqty").Value, CompanyInfo.CurrencyDecimalPlace)
                    If IsDBNull(RsTemp.Fields("aclrqty").Value) = False Then PAltQty1 = RoundToDecimalPlace(RsTemp.Fields("aclrqty").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                    If IsDBNull(RsTemp.Fields("apenqty").Value) = False Then TmpCheckPoint2 = RoundToDecimalPlace(RsTemp.Fields("apenqty").Value * -1, CompanyInfo.CurrencyDecimalPlace)

                    ' Sub unit, with the same three readings.
                    If IsDBNull(RsTemp.Fields("sordqty").Value) = False Then SubQty = RoundToDecimalPlace(RsTemp.Fields("sordqty").Value, CompanyInfo.CurrencyDecimalPlace)
                    If IsDBNull(RsTemp.Fields("sclrqty").Value) = False Then PSubQty1 = RoundToDecimalPlace((RsTemp.Fields("sclrqty").Value * -1), CompanyInfo.CurrencyDecimalPlace)
                    If IsDBNull(RsTemp.Fields("spenqty").Value) = False Then TmpCheckPoint3 = RoundToDecimalPlace((RsTemp.Fields("spenqty").Value * -1), CompanyInfo.CurrencyDecimalPlace)

                    ' Summed line amount of the order lines, used by every price and amount
                    ' column.
                    If IsDBNull(RsTemp.Fields("amt").Value) = False Then TotalPrice = RoundToDecimalPlace(RsTemp.Fields("amt").Value, CompanyInfo.CurrencyDecimalPlace)


                    ' Planned sums are negated in the same way as the cleared ones.
                    If IsDBNull(RsTemp.Fields("plannedmqty").Value) = False Then PMainQty = RoundToDecimalPlace(RsTemp.Fields("plannedmqty").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                    If IsDBNull(RsTemp.Fields("plannedaqty").Value) = False Then PAltQty = RoundToDecimalPlace(RsTemp.Fields("plannedaqty").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                    If IsDBNull(RsTemp.Fields("plannedsqty").Value) = False Then PSubQty = RoundToDecimalPlace(RsTemp.Fields("plannedsqty").Value * -1, CompanyInfo.CurrencyDecimalPlace)

                    ' Pending is ordered minus cleared, and pending planned is ordered minus
                    ' planned minus cleared. Order 10, cleared 4 and planned 3 give 6 and 3.
                    TmpCheckpoint6 = MainQty - PMainQty1
                    TmpCheckpoint7 = MainQty - PMainQty - PMainQty1

                    ' The same two figures in the alternate unit. Order 20, cleared 8 and planned
                    ' 5 give 12 and 7.
                    TmpCheckpoint8 = AltQty - PAltQty1
                    TmpCheckpoint9 = AltQty - PAltQty - PAltQty1


                    ' And the same two in the sub unit, kept in pending and CheckPoint.
                    pending = SubQty - PSubQty1
                    CheckPoint = SubQty - PSubQty - PSubQty1


                    ' Main-unit rate is amount divided by main order quantity, rounded: 500 over
                    ' 10 gives 50. The Main layout and the main block of the All layout both use
                    ' it.
                    ItemRate = RoundToDecimalPlace(TotalPrice / MainQty, CompanyInfo.CurrencyDecimalPlace)

                    ' "Y" lists only order lines with something left in any unit. The Else branch
                    ' further down lists every line.
                    If ReportFilters(20) = "Y" Then
                        ' A row is hidden only when the balance is 0 in all three units. A main
                        ' balance of -3 on its own keeps the row.
                        If TmpCheckPoint1 <> 0 Or TmpCheckPoint2 <> 0 Or TmpCheckPoint3 <> 0 Then
                            FirstEnter = False
                            ' With "N", every row shown counts as first, and the inner test then
                            ' blanks the voucher cells of repeat lines. With any other value, only
                            ' a voucher's first line counts as first, and repeat lines take the
                            ' Else branch, which writes the voucher cells again. So "N" hides
                            ' repeats and other values repeat them.
                            If ReportFilters(24) = "N" Then
                                FirstEnter = True
                            Else
                                If PVchCode <> RsTemp.Fields("Vchcode").Value Then
                                    FirstEnter = True
                                End If
                                If PVchCode = RsTemp.Fields("Vchcode").Value Then
                                    FirstEnter = False
                                End If
                            End If

                            ' First-line path. The PVchCode comparison inside it picks full or
                            ' blank voucher cells.
                            If FirstEnter = True Then

                                ' Marker cell: "*" when the status is 0, otherwise empty. The
                                ' position advances either way, to match the marker column.
                                If ReportFilters(27) = "Y" Then
                                    If RsTemp.Fields("PostApprovalStatus").Value = 0 Then
                                        MasterList(V3_H) = "*"
                                    End If
                                    V3_H = V3_H + 1
                                End If


                                ' New voucher: date, number, optional type and party. The date
                                ' goes through FYUDC2AD when the company date type is Eng, and is
                                ' formatted dd-MM-yyyy otherwise.
                                If PVchCode <> RsTemp.Fields("vchcode").Value Then
                                    If AppGlobals.Comp_CompanyDateType = Eng Then
                                        MasterList(V3_H) = FYUDC2AD(CDate(RsTemp.Fields("dated").Value))
                                    Else
                                        MasterList(V3_H) = Format(CDate(RsTemp.Fields("dated").Value), "dd-MM-yyyy")
                                    End If
                                    V3_H = V3_H + 1
                                    MasterList(V3_H) = Trim(RsTemp.Fields("vchno").Value)
                                    V3_H = V3_H + 1
                                    If ReportFilters(21) = "Both" Then
                                        If RsTemp.Fields("rectype").Value = 3 Then
                                            MasterList(V3_H) = "Fixed"
                                            V3_H = V3_H + 1
                                        Else
                                            MasterList(V3_H) = "Open"
                                            V3_H = V3_H + 1
                                        End If
                                    End If
                                    MasterList(V3_H) = LastParty
                                    V3_H = V3_H + 1
                                Else
                                    ' Repeat line of the same voucher: the voucher cells are left
                                    ' blank (four with the Type column, three without) so the
                                    ' voucher reads only once.
                                    MasterList(V3_H) = ""
                                    V3_H = V3_H + 1
                                    MasterList(V3_H) = ""
                                    V3_H = V3_H + 1

                                    If ReportFilters(21) = "Both" Then
                                        ' Both arms write an empty cell, so only the single step
                                        ' forward matters for alignment.
                                        If RsTemp.Fields("rectype").Value = 18 Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        Else
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If
                                    End If
                                    MasterList(V3_H) = ""
                                    V3_H = V3_H + 1
                                End If
                                ' Set only for rows that are shown, so a hidden first line does
                                ' not make the next visible line look like a repeat.
                                PVchCode = RsTemp.Fields("vchcode").Value
                            Else
                                ' Repeat line with repeats shown: the same cells as for a new
                                ' voucher, marker included.
                                If ReportFilters(27) = "Y" Then
                                    If RsTemp.Fields("PostApprovalStatus").Value = 0 Then
                                        MasterList(V3_H) = "*"
                                    End If
                                    V3_H = V3_H + 1
                                End If
                                If AppGlobals.Comp_CompanyDateType = Eng Then
                                    MasterList(V3_H) = FYUDC2AD(CDate(RsTemp.Fields("dated").Value))
                                Else
                                    MasterList(V3_H) = Format(CDate(RsTemp.Fields("dated").Value), "dd-MM-yyyy")
                                End If
                                V3_H = V3_H + 1
                                MasterList(V3_H) = Trim(RsTemp.Fields("vchno").Value)
                                V3_H = V3_H + 1
                                If ReportFilters(21) = "Both" Then
                                    If RsTemp.Fields("rectype").Value = 3 Then
                                        MasterList(V3_H) = "Fixed"
                                        V3_H = V3_H + 1
                                    Else
                                        MasterList(V3_H) = "Open"
                                        V3_H = V3_H + 1
                                    End If
                                End If
                                MasterList(V3_H) = LastParty
                                V3_H = V3_H + 1
                            End If

                            ' The item name always follows the party cell.
                            MasterList(V3_H) = ItemName
                            V3_H = V3_H + 1

                            'multiple sales man
                            If ReportFilters(23) = "Y" Then
                                ' Salesman cells match the header count. A NULL name leaves the
                                ' cell empty but still advances the position.
                                If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                                    If IsDBNull(RsTemp.Fields("saleman1").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman1").Value
                                    V3_H = V3_H + 1
                                End If
                                If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                                    If IsDBNull(RsTemp.Fields("saleman1").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman1").Value
                                    V3_H = V3_H + 1
                                    If IsDBNull(RsTemp.Fields("saleman2").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman2").Value
                                    V3_H = V3_H + 1
                                End If
                                If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                                    If IsDBNull(RsTemp.Fields("saleman1").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman1").Value
                                    V3_H = V3_H + 1
                                    If IsDBNull(RsTemp.Fields("saleman2").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman2").Value
                                    V3_H = V3_H + 1
                                    If IsDBNull(RsTemp.Fields("saleman3").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman3").Value
                                    V3_H = V3_H + 1
                                End If
                            End If

                            ''----------------------------------------------------
                            If ReportFilters(17) = "Main" Then
                                ' Main-unit cells. Each numeric cell also adds into
                                ' Throw_Total_Footer at the same index, so every total sits under
                                ' its own column.
                                MasterList(V3_H) = MainUnitName
                                V3_H = V3_H + 1

                                MasterList(V3_H) = RoundToDecimalPlace(MainQty, CompanyInfo.CurrencyDecimalPlace)
                                ' An empty footer slot is first set to 0 so that CDbl does not
                                ' fail on an empty string. The slot then holds the rounded running
                                ' sum, stored as text.
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (MainQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1


                                ' Planned quantity cell and total, present only when the Planned
                                ' Qty column was added.
                                If ReportFilters(25) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(PMainQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PMainQty), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If

                                ' The cleared quantity is always shown and totalled, even when it
                                ' is larger than the ordered quantity.
                                MasterList(V3_H) = RoundToDecimalPlace(PMainQty1, CompanyInfo.CurrencyDecimalPlace)

                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0

                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PMainQty1), CompanyInfo.CurrencyDecimalPlace)

                                V3_H = V3_H + 1

                                ' Negative pending, for an over-cleared line, shows as 0 and adds
                                ' nothing to the total. This cell and its total round to 2 places
                                ' instead of the currency setting.
                                If TmpCheckpoint6 < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, 2)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint6, 2)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint6), 2)
                                End If
                                V3_H = V3_H + 1

                                ' Pending planned cell, tied to the same inventory setting as its
                                ' header.
                                If InventorySettings.EnablePurchasePlanning = True Then

                                    ' Pending planned shows 0 when planning plus clearing exceed
                                    ' the order. Order 10, planned 8 and cleared 4 give -2, which
                                    ' is shown as 0.
                                    If TmpCheckpoint7 < 0 Then
                                        MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                    Else
                                        MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint7, CompanyInfo.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                        Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint7), CompanyInfo.CurrencyDecimalPlace)
                                    End If
                                    V3_H = V3_H + 1

                                End If


                                ' The footer adds rates row by row. Two rows priced 50 and 40 show
                                ' 90 under Price, a sum rather than an average.
                                If ReportFilters(18) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(ItemRate, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + ItemRate, CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1

                                    ' The amount is totalled as it is, and gives the value of the
                                    ' orders listed.
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If

                            ElseIf ReportFilters(17) = "Alternate" Then
                                ' The alternate block mirrors the main block cell for cell.
                                MasterList(V3_H) = AltUnitName
                                V3_H = V3_H + 1

                                MasterList(V3_H) = RoundToDecimalPlace(AltQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (AltQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1


                                If ReportFilters(25) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(PAltQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PAltQty), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If


                                MasterList(V3_H) = RoundToDecimalPlace(PAltQty1, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PAltQty1), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                ' An over-cleared alternate quantity shows 0 and is left out of
                                ' the total.
                                If TmpCheckpoint8 < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint8, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint8), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                                If InventorySettings.EnablePurchasePlanning = True Then

                                    If TmpCheckpoint9 < 0 Then
                                        MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                    Else
                                        MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint9, CompanyInfo.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                        Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint9), CompanyInfo.CurrencyDecimalPlace)
                                    End If
                                    V3_H = V3_H + 1

                                End If

                                ' Alternate rate is amount divided by AltQty, so amount 500 over
                                ' 20 gives 25.
                                If ReportFilters(18) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice / AltQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice / AltQty), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If
                            ElseIf ReportFilters(17) = "Sub" Then
                                ' The sub block mirrors the main block, with pending and
                                ' CheckPoint as its pending figures.
                                MasterList(V3_H) = SubUnitName
                                V3_H = V3_H + 1

                                MasterList(V3_H) = RoundToDecimalPlace(SubQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (SubQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                If ReportFilters(25) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(PSubQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PSubQty), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If

                                MasterList(V3_H) = RoundToDecimalPlace(PSubQty1, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PSubQty1), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                ' An over-cleared sub quantity shows 0 and is left out of the
                                ' total.
                                If pending < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(pending, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (pending), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                                If InventorySettings.EnablePurchasePlanning = True Then

                                    ' A negative sub pending planned figure is clamped in the same
                                    ' way.
                                    If CheckPoint < 0 Then
                                        MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                    Else
                                        MasterList(V3_H) = RoundToDecimalPlace(CheckPoint, CompanyInfo.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                        Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (CheckPoint), CompanyInfo.CurrencyDecimalPlace)
                                    End If
                                    V3_H = V3_H + 1

                                End If

                                If ReportFilters(18) = "Y" Then
                                    ' Sub rate is amount divided by SubQty, so 500 over 100 gives
                                    ' 5.
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice / SubQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice / SubQty), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If
                            ElseIf ReportFilters(17) = "All" Then
                                ' All units: the main block, then the alternate block, then the
                                ' sub block, each followed by its own rate and amount pair when
                                ' prices are on. The amount is the same TotalPrice in all three,
                                ' so the footer adds it three times per row.
                                MasterList(V3_H) = MainUnitName
                                V3_H = V3_H + 1

                                MasterList(V3_H) = RoundToDecimalPlace(MainQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + MainQty, CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                If ReportFilters(25) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(PMainQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PMainQty), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If

                                MasterList(V3_H) = RoundToDecimalPlace(PMainQty1, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PMainQty1), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                ' In this branch negative pending again shows 0, here rounded to
                                ' the currency places.
                                If TmpCheckpoint6 < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint6, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint6), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                                If InventorySettings.EnablePurchasePlanning = True Then

                                    If TmpCheckpoint7 < 0 Then
                                        MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                    Else
                                        MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint7, CompanyInfo.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                        Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint7), CompanyInfo.CurrencyDecimalPlace)
                                    End If
                                    V3_H = V3_H + 1

                                End If

                                If ReportFilters(18) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(ItemRate, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + ItemRate, CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1

                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If

                                ' The alternate block of the All layout starts right after the
                                ' main price pair.
                                MasterList(V3_H) = AltUnitName
                                V3_H = V3_H + 1

                                MasterList(V3_H) = RoundToDecimalPlace(AltQty, CompanyInfo.CurrencyDecimalPlace)

                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (AltQty), CompanyInfo.CurrencyDecimalPlace)

                                V3_H = V3_H + 1

                                If ReportFilters(25) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(PAltQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PAltQty), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If

                                MasterList(V3_H) = RoundToDecimalPlace(PAltQty1, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PAltQty1), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                If TmpCheckpoint8 < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint8, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint8), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                                If InventorySettings.EnablePurchasePlanning = True Then
                                    If TmpCheckpoint9 < 0 Then
                                        MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                    Else
                                        MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint9, CompanyInfo.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                        Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint9), CompanyInfo.CurrencyDecimalPlace)
                                    End If
                                    V3_H = V3_H + 1
                                End If


                                If ReportFilters(18) = "Y" Then
                                    ' A zero alternate quantity leaves the rate cell empty and
                                    ' untotalled but still advances the position, so Amount stays
                                    ' under its header.
                                    If AltQty <> 0 Then
                                        MasterList(V3_H) = RoundToDecimalPlace(TotalPrice / AltQty, CompanyInfo.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                        Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice / AltQty), CompanyInfo.CurrencyDecimalPlace)
                                    End If
                                    V3_H = V3_H + 1
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If

                                ' Sub block of the All layout.
                                MasterList(V3_H) = SubUnitName
                                V3_H = V3_H + 1

                                MasterList(V3_H) = RoundToDecimalPlace(SubQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (SubQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                If ReportFilters(25) = "Y" Then
                                    MasterList(V3_H) = RoundToDecimalPlace(PSubQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PSubQty), CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If

                                MasterList(V3_H) = RoundToDecimalPlace(PSubQty1, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PSubQty1), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                If pending < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(pending, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (pending), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                                If InventorySettings.EnablePurchasePlanning = True Then

                                    If CheckPoint < 0 Then
                                        MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                    Else
                                        MasterList(V3_H) = RoundToDecimalPlace(CheckPoint, CompanyInfo.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                        Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (CheckPoint), CompanyInfo.CurrencyDecimalPlace)
                                    End If
                                    V3_H = V3_H + 1

                                End If

                                If ReportFilters(18) = "Y" Then
                                    ' The same zero guard applies to the sub rate.
                                    If SubQty <> 0 Then
                                        MasterList(V3_H) = RoundToDecimalPlace(TotalPrice / SubQty, CompanyInfo.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                        Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice / SubQty), CompanyInfo.CurrencyDecimalPlace)
                                    End If
                                    V3_H = V3_H + 1
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                    V3_H = V3_H + 1
                                End If
                            End If

                            'due date
                            If ReportFilters(26) = "Y" Then
                                ' The due date uses the same calendar switch as the voucher date.
                                ' The non-Eng path formats the raw field value.
                                If AppGlobals.Comp_CompanyDateType = Eng Then
                                    MasterList(V3_H) = FYUDC2AD(CDate(RsTemp.Fields("duedate").Value))
                                Else
                                    MasterList(V3_H) = Format(RsTemp.Fields("duedate").Value, "dd-MM-yyyy")
                                End If
                                V3_H = V3_H + 1
                            End If


                            ' Order rows leave the adjustment cells empty: two steps for date and
                            ' Adj. By, one if open orders are enabled, one for Both or Open Order,
                            ' and three for quantity, amount and remarks. That is five to seven
                            ' steps, matching the header.
                            If ReportFilters(19) = "Y" Then
                                V3_H = V3_H + 1
                                V3_H = V3_H + 1
                                If InventorySettings.udtInvSaleOrderDet.EnableSaleOrderOpenOrder = True Then
                                    V3_H = V3_H + 1
                                End If
                                If ReportFilters(21) = "Both" Or ReportFilters(21) = "Open Order" Then
                                    V3_H = V3_H + 1
                                End If
                                V3_H = V3_H + 1
                                V3_H = V3_H + 1
                                V3_H = V3_H + 1
                            End If

                            ' The party's order cells use sono and sodate from the lookup at the
                            ' top of the loop.
                            If ReportFilters(29) = "Y" Then
                                MasterList(V3_H) = sono

                                V3_H = V3_H + 1
                                MasterList(V3_H) = Format(sodate, "dd-MM-yyyy")
                                V3_H = V3_H + 1
                            End If

                            ' All twenty option values are written in field order whenever this
                            ' switch is on.
                            If ReportFilters(28) = "Y" Then

                                MasterList(V3_H) = name1
                                V3_H = V3_H + 1

                                MasterList(V3_H) = name2
                                V3_H = V3_H + 1

                                MasterList(V3_H) = name3
                                V3_H = V3_H + 1

                                MasterList(V3_H) = name4
                                V3_H = V3_H + 1

                                MasterList(V3_H) = name5
                                V3_H = V3_H + 1

                                MasterList(V3_H) = name6
                                V3_H = V3_H + 1

                                MasterList(V3_H) = name7
                                V3_H = V3_H + 1

                                MasterList(V3_H) = name8
                                V3_H = V3_H + 1

                                MasterList(V3_H) = name9
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name10
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name11
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name12
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name13
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name14
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name15
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name16
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name17
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name18
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name19
                                V3_H = V3_H + 1

                                MasterList(V3_H) = Name20
                                V3_H = V3_H + 1
                            End If

                            ' Stock cell: the TB_StockLedger row for the item with the latest
                            ' date, and its BalQty, or 0 when no row exists. One query runs per
                            ' row shown.
                            If ReportFilters(30) = "Y" Then
                                TotalLederUseInStock = 0
                                SqlStr = "select Top 1 BalQty  from TB_StockLedger where mastercode1 = " & RsTemp.Fields("itemcode").Value & " order by date desc"
                                RsTemp4 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                                If RsTemp4.RecordCount > 0 Then TotalLederUseInStock = RsTemp4.Fields("BalQty").Value
                                MasterList(V3_H) = RoundToDecimalPlace(TotalLederUseInStock, CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            ' LastVch moves only here, after a row has been emitted.
                            LastVch = RsTemp.Fields("Vchcode").Value
                            ' AddItemToGrid receives the finished cell array, the voucher code and
                            ' the item code before the ListViewItem is built from the same array.
                            AddItemToGrid(MastList, MasterList, RsTemp.Fields("Vchcode").Value, 1, 1, 1, RsTemp.Fields("itemcode").Value)
                            FItem = New ListViewItem(MasterList)
                            ' The Tag holds semicolon-separated context for the row: the literal
                            ' SalesOrderParadet1, then party, item, MC and bin names looked up
                            ' from their codes, the voucher code, the date range from indexes 13
                            ' and 14, and the values at 15, 17 and 18, with a trailing semicolon.
                            ' Any code that splits it relies on this order.
                            FItem.Tag = "SalesOrderParadet1;" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("partycode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("itemcode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("mccode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("bincode").Value)) & ";" & RsTemp.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";"
                            ' Unapproved lines are also shown in maroon when the marker column is
                            ' in use.
                            If ReportFilters(27) = "Y" And RsTemp.Fields("PostApprovalStatus").Value = 0 Then
                                FItem.ForeColor = Color.Maroon
                            End If
                            ' The order row is added before its adjustment sub-rows, so those
                            ' appear directly beneath it.
                            MastList.Items.Add(FItem)

                            ' Adjustment sub-rows: for the order row just added, each method 1
                            ' reference of that voucher and item is found, then every non-order
                            ' line pointing at it.
                            If ReportFilters(19) = "Y" Then

                                ' The match is by voucher and item only. When the outer row merged
                                ' several lines of the item, the references of all of them are
                                ' listed under it.
                                SqlStr = "    Select RefCode,vchcode,itemcode,vchno"
                                SqlStr = SqlStr & " from VchItemRef where vchcode=" & RsTemp.Fields("vchcode").Value & " and itemcode =" & RsTemp.Fields("itemcode").Value & " and method=1"

                                Dim ADOVchAdjRef As ADODB.Recordset = New ADODB.Recordset
                                ADOVchAdjRef = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                                ' One pass per order reference. An order row can therefore gain
                                ' sub-rows from several references.
                                Do While ADOVchAdjRef.EOF = False
                                    If AppGlobals.reportAbort = True Then GoTo ReportEnd
                                    ' Non-order lines of one reference, grouped per clearing
                                    ' voucher, item, narration and party, with summed main
                                    ' quantity and amount. Method 2 and method 3 lines both
                                    ' qualify, as does any method other than 1.
                                    SqlStr = "     select dated,vchtype,vchcode,Narration,PartyCode,vchno,sum(mainqty) as mainqty1, sum(amount) as amt1 "

                                    SqlStr = SqlStr & "   , (select name from master1 where code = VchItemRef.itemcode) as Itmname  "
                                    SqlStr = SqlStr & "    from VchItemRef where   method <>1 and refcode=" & ADOVchAdjRef.Fields("refcode").Value & "  group by dated,vchtype,vchcode,itemcode,narration,vchno,PartyCode"

                                    Dim ADOVchAdjRef1 As ADODB.Recordset = New ADODB.Recordset
                                    ADOVchAdjRef1 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                                    ' Each adjustment line becomes a grid row of its own.
                                    Do While ADOVchAdjRef1.EOF = False
                                        If AppGlobals.reportAbort = True Then GoTo ReportEnd
                                        ' Cells 0 to 67 are cleared here. The cells
                                        ' before the adjustment columns get "" one by one
                                        ' below.
                                        MasterList(0) = ""
                                        MasterList(1) = ""
                                        MasterList(2) = ""
                                        MasterList(3) = ""
                                        MasterList(4) = ""
                                        MasterList(5) = ""
                                        MasterList(6) = ""
                                        MasterList(7) = ""
                                        MasterList(8) = ""
                                        MasterList(9) = ""
                                        MasterList(10) = ""
                                        MasterList(11) = ""
                                        MasterList(12) = ""
                                        MasterList(13) = ""
                                        MasterList(14) = ""
                                        MasterList(15) = ""
                                        MasterList(16) = ""
                                        MasterList(17) = ""
                                        MasterList(18) = ""
                                        MasterList(19) = ""
                                        MasterList(20) = ""
                                        MasterList(21) = ""
                                        MasterList(22) = ""
                                        MasterList(23) = ""
                                        MasterList(24) = ""
                                        MasterList(25) = ""
                                        MasterList(26) = ""
                                        MasterList(27) = ""
                                        MasterList(28) = ""
                                        MasterList(29) = ""
                                        MasterList(30) = ""
                                        For ClearIdx As Integer = 31 To 67
                                            MasterList(ClearIdx) = ""
                                        Next

                                        ' The position restarts at 0 and walks over every column
                                        ' before the adjustment block, writing empty cells, so the
                                        ' adjustment values land under their headers.
                                        V3_H = 0
                                        If ReportFilters(27) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        ' The date and number cells stay blank in sub-rows.
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        ' The Type blank appears only when the Type column exists.
                                        If ReportFilters(21) = "Both" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        ' The party and item cells are blank in sub-rows.
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        ' Salesman blanks follow the same count rule as the
                                        ' header.
                                        If ReportFilters(23) = "Y" Then
                                            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If
                                            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If
                                            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If
                                        End If
                                        ' Unit blanks mirror the unit columns of the chosen
                                        ' layout, including the planned, pending planned and price
                                        ' options.
                                        If ReportFilters(17) = "Main" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If ReportFilters(25) = "Y" Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If


                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If InventorySettings.EnablePurchasePlanning = True Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            If ReportFilters(18) = "Y" Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1

                                            End If

                                        ElseIf ReportFilters(17) = "Alternate" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If ReportFilters(25) = "Y" Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If


                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If InventorySettings.EnablePurchasePlanning = True Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            If ReportFilters(18) = "Y" Then

                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1

                                            End If
                                        ElseIf ReportFilters(17) = "Sub" Then

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If ReportFilters(25) = "Y" Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If InventorySettings.EnablePurchasePlanning = True Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            If ReportFilters(18) = "Y" Then

                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                        ElseIf ReportFilters(17) = "All" Then
                                            ' The All layout needs three blank unit blocks in
                                            ' sub-rows too.
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If ReportFilters(25) = "Y" Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If InventorySettings.EnablePurchasePlanning = True Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            If ReportFilters(18) = "Y" Then

                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If


                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If ReportFilters(25) = "Y" Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If


                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If InventorySettings.EnablePurchasePlanning = True Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If


                                            If ReportFilters(18) = "Y" Then

                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If ReportFilters(25) = "Y" Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1

                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            If InventorySettings.EnablePurchasePlanning = True Then
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                            If ReportFilters(18) = "Y" Then

                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                                MasterList(V3_H) = ""
                                                V3_H = V3_H + 1
                                            End If

                                        End If

                                        ' Due date blank, then the adjustment cells.
                                        If ReportFilters(26) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If
                                        ' Sub-rows are built only when adjustments are on, so this
                                        ' test always passes here. It keeps the block under the
                                        ' same condition as the header.
                                        If ReportFilters(19) = "Y" Then
                                            If AppGlobals.Comp_CompanyDateType = Eng Then
                                                MasterList(V3_H) = FYUDC2AD(CDate(ADOVchAdjRef1.Fields("dated").Value))
                                            Else
                                                MasterList(V3_H) = Format(ADOVchAdjRef1.Fields("dated").Value, "dd-MM-yyyy")
                                            End If
                                            V3_H = V3_H + 1
                                            ' Adj. By shows the voucher type short name and the
                                            ' voucher number, joined by " \ ".
                                            MasterList(V3_H) = MasterData.Vchtype2ShortName(CLng(ADOVchAdjRef1.Fields("vchtype").Value)) & " \ " & Trim(ADOVchAdjRef1.Fields("vchno").Value)
                                            V3_H = V3_H + 1
                                            ' Party of the adjusting voucher, present only when
                                            ' open orders are enabled.
                                            If InventorySettings.udtInvSaleOrderDet.EnableSaleOrderOpenOrder = True Then
                                                MasterList(V3_H) = MasterData.MasterCode2Name(CLng(ADOVchAdjRef1.Fields("PartyCode").Value))
                                                V3_H = V3_H + 1
                                            End If
                                            ' Item of the adjusting line, for Both or Open Order.
                                            If ReportFilters(21) = "Both" Or ReportFilters(21) = "Open Order" Then
                                                MasterList(V3_H) = ADOVchAdjRef1.Fields("Itmname").Value
                                                V3_H = V3_H + 1
                                            End If
                                            ' Quantity and amount are shown as magnitudes, so -4
                                            ' and 4 both show as 4.
                                            If ADOVchAdjRef1.Fields("mainqty1").Value < 0 Then
                                                MasterList(V3_H) = RoundToDecimalPlace(ADOVchAdjRef1.Fields("mainqty1").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                                                V3_H = V3_H + 1
                                            Else
                                                MasterList(V3_H) = RoundToDecimalPlace(ADOVchAdjRef1.Fields("mainqty1").Value, CompanyInfo.CurrencyDecimalPlace)
                                                V3_H = V3_H + 1
                                            End If
                                            If ADOVchAdjRef1.Fields("amt1").Value < 0 Then
                                                MasterList(V3_H) = RoundToDecimalPlace(ADOVchAdjRef1.Fields("amt1").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                                                V3_H = V3_H + 1
                                            Else
                                                MasterList(V3_H) = RoundToDecimalPlace(ADOVchAdjRef1.Fields("amt1").Value, CompanyInfo.CurrencyDecimalPlace)
                                                V3_H = V3_H + 1
                                            End If

                                            ' The narration fills the Remarks column.
                                            MasterList(V3_H) = ADOVchAdjRef1.Fields("Narration").Value
                                            V3_H = V3_H + 1
                                        End If

                                        ' Sub-rows get the Tag, colour rule and AddItemToGrid
                                        ' arguments of their order row, not of the adjusting
                                        ' voucher.
                                        AddItemToGrid(MastList, MasterList, RsTemp.Fields("Vchcode").Value, 1, 1, 1, RsTemp.Fields("itemcode").Value)
                                        FItem = New ListViewItem(MasterList)
                                        FItem.Tag = "SalesOrderParadet1;" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("partycode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("itemcode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("mccode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("bincode").Value)) & ";" & RsTemp.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";"
                                        If ReportFilters(27) = "Y" And RsTemp.Fields("PostApprovalStatus").Value = 0 Then
                                            FItem.ForeColor = Color.Maroon
                                        End If

                                        MastList.Items.Add(FItem)

                                        ' On to the next adjustment line, and after the last one,
                                        ' on to the next reference.
                                        ADOVchAdjRef1.MoveNext()
                                    Loop
                                    ADOVchAdjRef.MoveNext()
                                Loop
                            End If
                        End If

                    Else
                        ' Same layout as the pending-only branch above, applied to every
                        ' order line.
                        FirstEnter = False
                        If ReportFilters(24) = "N" Then
                            FirstEnter = True
                        Else
                            If PVchCode <> RsTemp.Fields("Vchcode").Value Then
                                FirstEnter = True
                            End If
                            If PVchCode = RsTemp.Fields("Vchcode").Value Then
                                FirstEnter = False
                            End If
                        End If

                        ' In this mode lines are shown whatever their balance, so fully cleared
                        ' orders appear with zero pending.
                        If FirstEnter = True Then

                            If ReportFilters(27) = "Y" Then
                                If RsTemp.Fields("PostApprovalStatus").Value = 0 Then
                                    MasterList(V3_H) = "*"
                                End If
                                V3_H = V3_H + 1
                            End If


                            ' New-voucher cells here are the same date, number, type and party
                            ' sequence as in the pending-only branch.
                            If PVchCode <> RsTemp.Fields("vchcode").Value Then
                                If AppGlobals.Comp_CompanyDateType = Eng Then
                                    MasterList(V3_H) = FYUDC2AD(CDate(RsTemp.Fields("dated").Value))
                                Else
                                    MasterList(V3_H) = Format(CDate(RsTemp.Fields("dated").Value), "dd-MM-yyyy")
                                End If
                                V3_H = V3_H + 1
                                MasterList(V3_H) = Trim(RsTemp.Fields("vchno").Value)
                                V3_H = V3_H + 1
                                If ReportFilters(21) = "Both" Then
                                    If RsTemp.Fields("rectype").Value = 3 Then
                                        MasterList(V3_H) = "Fixed"
                                        V3_H = V3_H + 1
                                    Else
                                        MasterList(V3_H) = "Open"
                                        V3_H = V3_H + 1
                                    End If
                                End If
                                MasterList(V3_H) = LastParty
                                V3_H = V3_H + 1
                            Else
                                ' Blank voucher cells for a repeat line when the switch is "N".
                                MasterList(V3_H) = ""
                                V3_H = V3_H + 1
                                MasterList(V3_H) = ""
                                V3_H = V3_H + 1

                                If ReportFilters(21) = "Both" Then
                                    If RsTemp.Fields("rectype").Value = 18 Then
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                    Else
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                    End If
                                End If
                                MasterList(V3_H) = ""
                                V3_H = V3_H + 1
                            End If
                            ' Updated for every row in this branch, since every row is shown.
                            PVchCode = RsTemp.Fields("vchcode").Value
                        Else
                            If ReportFilters(27) = "Y" Then
                                If RsTemp.Fields("PostApprovalStatus").Value = 0 Then
                                    MasterList(V3_H) = "*"
                                End If
                                V3_H = V3_H + 1
                            End If
                            If AppGlobals.Comp_CompanyDateType = Eng Then
                                MasterList(V3_H) = FYUDC2AD(CDate(RsTemp.Fields("dated").Value))
                            Else
                                MasterList(V3_H) = Format(CDate(RsTemp.Fields("dated").Value), "dd-MM-yyyy")
                            End If
                            V3_H = V3_H + 1
                            MasterList(V3_H) = Trim(RsTemp.Fields("vchno").Value)
                            V3_H = V3_H + 1
                            If ReportFilters(21) = "Both" Then
                                If RsTemp.Fields("rectype").Value = 3 Then
                                    MasterList(V3_H) = "Fixed"
                                    V3_H = V3_H + 1
                                Else
                                    MasterList(V3_H) = "Open"
                                    V3_H = V3_H + 1
                                End If
                            End If
                            MasterList(V3_H) = LastParty
                            V3_H = V3_H + 1
                        End If

                        ' Item name follows the voucher cells.
                        MasterList(V3_H) = ItemName
                        V3_H = V3_H + 1

                        'multiple sales man
                        If ReportFilters(23) = "Y" Then
                            ' Salesman cells, with the same count rule as the header.
                            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                                If IsDBNull(RsTemp.Fields("saleman1").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman1").Value
                                V3_H = V3_H + 1
                            End If
                            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                                If IsDBNull(RsTemp.Fields("saleman1").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman1").Value
                                V3_H = V3_H + 1
                                If IsDBNull(RsTemp.Fields("saleman2").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman2").Value
                                V3_H = V3_H + 1
                            End If
                            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                                If IsDBNull(RsTemp.Fields("saleman1").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman1").Value
                                V3_H = V3_H + 1
                                If IsDBNull(RsTemp.Fields("saleman2").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman2").Value
                                V3_H = V3_H + 1
                                If IsDBNull(RsTemp.Fields("saleman3").Value) = False Then MasterList(V3_H) = RsTemp.Fields("saleman3").Value
                                V3_H = V3_H + 1
                            End If
                        End If

                        ''----------------------------------------------------
                        If ReportFilters(17) = "Main" Then
                            ' A fully cleared line still appears here. Order 10 and cleared 10
                            ' give pending 0, shown as 0 and adding 0 to the footer.
                            MasterList(V3_H) = MainUnitName
                            V3_H = V3_H + 1

                            MasterList(V3_H) = RoundToDecimalPlace(MainQty, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (MainQty), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1


                            If ReportFilters(25) = "Y" Then
                                MasterList(V3_H) = RoundToDecimalPlace(PMainQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PMainQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            MasterList(V3_H) = RoundToDecimalPlace(PMainQty1, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PMainQty1), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            ' Over-cleared pending, for example order 10 and cleared 12 giving -2,
                            ' shows 0 and is not totalled.
                            If TmpCheckpoint6 < 0 Then
                                MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                            Else
                                MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint6, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint6), CompanyInfo.CurrencyDecimalPlace)
                            End If
                            V3_H = V3_H + 1

                            If InventorySettings.EnablePurchasePlanning = True Then

                                If TmpCheckpoint7 < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint7, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint7), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                            End If

                            ' Main rate and amount, with the rate totalled as a sum of rates.
                            If ReportFilters(18) = "Y" Then
                                MasterList(V3_H) = RoundToDecimalPlace(ItemRate, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + ItemRate, CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                        ElseIf ReportFilters(17) = "Alternate" Then
                            ' Alternate block for the all-lines mode.
                            MasterList(V3_H) = AltUnitName
                            V3_H = V3_H + 1

                            MasterList(V3_H) = RoundToDecimalPlace(AltQty, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (AltQty), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If ReportFilters(25) = "Y" Then
                                MasterList(V3_H) = RoundToDecimalPlace(PAltQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PAltQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            MasterList(V3_H) = RoundToDecimalPlace(PAltQty1, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PAltQty1), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If TmpCheckpoint8 < 0 Then
                                MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                            Else
                                MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint8, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint8), CompanyInfo.CurrencyDecimalPlace)
                            End If
                            V3_H = V3_H + 1

                            If InventorySettings.EnablePurchasePlanning = True Then

                                If TmpCheckpoint9 < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint9, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint9), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                            End If

                            If ReportFilters(18) = "Y" Then
                                ' Alternate rate example: amount 300 and AltQty 15 give 20.
                                MasterList(V3_H) = RoundToDecimalPlace(TotalPrice / AltQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice / AltQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                                MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                        ElseIf ReportFilters(17) = "Sub" Then
                            ' Sub block for the all-lines mode.
                            MasterList(V3_H) = SubUnitName
                            V3_H = V3_H + 1

                            MasterList(V3_H) = RoundToDecimalPlace(SubQty, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (SubQty), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If ReportFilters(25) = "Y" Then
                                MasterList(V3_H) = RoundToDecimalPlace(PSubQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PSubQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            MasterList(V3_H) = RoundToDecimalPlace(PSubQty1, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PSubQty1), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If pending < 0 Then
                                MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                            Else
                                MasterList(V3_H) = RoundToDecimalPlace(pending, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (pending), CompanyInfo.CurrencyDecimalPlace)
                            End If
                            V3_H = V3_H + 1

                            If InventorySettings.EnablePurchasePlanning = True Then

                                If CheckPoint < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(CheckPoint, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (CheckPoint), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                            End If

                            If ReportFilters(18) = "Y" Then
                                ' The sub rate, the sub amount and their totals round to 2 places
                                ' here, not to the currency setting.
                                MasterList(V3_H) = RoundToDecimalPlace(TotalPrice / SubQty, 2)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice / SubQty), 2)
                                V3_H = V3_H + 1
                                MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, 2)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, 2)
                                V3_H = V3_H + 1
                            End If
                        ElseIf ReportFilters(17) = "All" Then
                            ' All-units layout for the all-lines mode.
                            MasterList(V3_H) = MainUnitName
                            V3_H = V3_H + 1

                            MasterList(V3_H) = RoundToDecimalPlace(MainQty, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + MainQty, CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If ReportFilters(25) = "Y" Then
                                MasterList(V3_H) = RoundToDecimalPlace(PMainQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PMainQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            MasterList(V3_H) = RoundToDecimalPlace(PMainQty1, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PMainQty1), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If TmpCheckpoint6 < 0 Then
                                MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                            Else
                                MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint6, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint6), CompanyInfo.CurrencyDecimalPlace)
                            End If
                            V3_H = V3_H + 1

                            If InventorySettings.EnablePurchasePlanning = True Then

                                If TmpCheckpoint7 < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint7, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint7), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                            End If

                            If ReportFilters(18) = "Y" Then
                                MasterList(V3_H) = RoundToDecimalPlace(ItemRate, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + ItemRate, CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1

                                MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            MasterList(V3_H) = AltUnitName
                            V3_H = V3_H + 1

                            MasterList(V3_H) = RoundToDecimalPlace(AltQty, CompanyInfo.CurrencyDecimalPlace)

                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (AltQty), CompanyInfo.CurrencyDecimalPlace)

                            V3_H = V3_H + 1

                            If ReportFilters(25) = "Y" Then
                                MasterList(V3_H) = RoundToDecimalPlace(PAltQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PAltQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            MasterList(V3_H) = RoundToDecimalPlace(PAltQty1, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PAltQty1), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If TmpCheckpoint8 < 0 Then
                                MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                            Else
                                MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint8, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint8), CompanyInfo.CurrencyDecimalPlace)
                            End If
                            V3_H = V3_H + 1

                            If InventorySettings.EnablePurchasePlanning = True Then


                                If TmpCheckpoint9 < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(TmpCheckpoint9, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TmpCheckpoint9), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                            End If

                            If ReportFilters(18) = "Y" Then
                                ' With a zero alternate quantity the rate cell stays empty and the
                                ' position still advances.
                                If AltQty <> 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice / AltQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice / AltQty), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1
                                MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            MasterList(V3_H) = SubUnitName
                            V3_H = V3_H + 1

                            MasterList(V3_H) = RoundToDecimalPlace(SubQty, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (SubQty), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If ReportFilters(25) = "Y" Then
                                MasterList(V3_H) = RoundToDecimalPlace(PSubQty, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PSubQty), CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If

                            MasterList(V3_H) = RoundToDecimalPlace(PSubQty1, CompanyInfo.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                            Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (PSubQty1), CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1

                            If pending < 0 Then
                                MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                            Else
                                MasterList(V3_H) = RoundToDecimalPlace(pending, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (pending), CompanyInfo.CurrencyDecimalPlace)
                            End If
                            V3_H = V3_H + 1

                            If InventorySettings.EnablePurchasePlanning = True Then

                                If CheckPoint < 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(0, CompanyInfo.CurrencyDecimalPlace)
                                Else
                                    MasterList(V3_H) = RoundToDecimalPlace(CheckPoint, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (CheckPoint), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1

                            End If

                            ' Sub rate guard in the All layout.
                            If ReportFilters(18) = "Y" Then
                                If SubQty <> 0 Then
                                    MasterList(V3_H) = RoundToDecimalPlace(TotalPrice / SubQty, CompanyInfo.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                    Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + (TotalPrice / SubQty), CompanyInfo.CurrencyDecimalPlace)
                                End If
                                V3_H = V3_H + 1
                                MasterList(V3_H) = RoundToDecimalPlace(TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(V3_H))) = 0 Then Throw_Total_Footer(V3_H) = 0
                                Throw_Total_Footer(V3_H) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(V3_H)) + TotalPrice, CompanyInfo.CurrencyDecimalPlace)
                                V3_H = V3_H + 1
                            End If
                        End If

                        'due date
                        If ReportFilters(26) = "Y" Then
                            ' Due date, with the same calendar switch.
                            If AppGlobals.Comp_CompanyDateType = Eng Then
                                MasterList(V3_H) = FYUDC2AD(CDate(RsTemp.Fields("duedate").Value))
                            Else
                                MasterList(V3_H) = Format(RsTemp.Fields("duedate").Value, "dd-MM-yyyy")
                            End If
                            V3_H = V3_H + 1
                        End If


                        ' The adjustment cells are skipped with the same five to seven steps as in
                        ' the pending-only branch.
                        If ReportFilters(19) = "Y" Then
                            V3_H = V3_H + 1
                            V3_H = V3_H + 1
                            If InventorySettings.udtInvSaleOrderDet.EnableSaleOrderOpenOrder = True Then
                                V3_H = V3_H + 1
                            End If
                            If ReportFilters(21) = "Both" Or ReportFilters(21) = "Open Order" Then
                                V3_H = V3_H + 1
                            End If
                            V3_H = V3_H + 1
                            V3_H = V3_H + 1
                            V3_H = V3_H + 1
                        End If

                        ' Party's order number and date, carried over from the last successful
                        ' lookup when Tran1 has no row.
                        If ReportFilters(29) = "Y" Then
                            MasterList(V3_H) = sono
                            V3_H = V3_H + 1
                            MasterList(V3_H) = Format(sodate, "dd-MM-yyyy")
                            V3_H = V3_H + 1
                        End If

                        ' Option values of the current voucher, all twenty in field order.
                        If ReportFilters(28) = "Y" Then

                            MasterList(V3_H) = name1
                            V3_H = V3_H + 1

                            MasterList(V3_H) = name2
                            V3_H = V3_H + 1

                            MasterList(V3_H) = name3
                            V3_H = V3_H + 1

                            MasterList(V3_H) = name4
                            V3_H = V3_H + 1

                            MasterList(V3_H) = name5
                            V3_H = V3_H + 1

                            MasterList(V3_H) = name6
                            V3_H = V3_H + 1

                            MasterList(V3_H) = name7
                            V3_H = V3_H + 1

                            MasterList(V3_H) = name8
                            V3_H = V3_H + 1

                            MasterList(V3_H) = name9
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name10
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name11
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name12
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name13
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name14
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name15
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name16
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name17
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name18
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name19
                            V3_H = V3_H + 1

                            MasterList(V3_H) = Name20
                            V3_H = V3_H + 1
                        End If

                        ' Stock balance, fetched per row from the latest ledger entry.
                        If ReportFilters(30) = "Y" Then
                            TotalLederUseInStock = 0
                            SqlStr = "select Top 1 BalQty  from TB_StockLedger where mastercode1 = " & RsTemp.Fields("itemcode").Value & " order by date desc"
                            RsTemp4 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                            If RsTemp4.RecordCount > 0 Then TotalLederUseInStock = RsTemp4.Fields("BalQty").Value
                            MasterList(V3_H) = RoundToDecimalPlace(TotalLederUseInStock, CompanyInfo.CurrencyDecimalPlace)
                            V3_H = V3_H + 1
                        End If

                        ' Voucher tracking, the grid helper, the Tag and the colour work as in the
                        ' pending-only branch.
                        LastVch = RsTemp.Fields("Vchcode").Value
                        AddItemToGrid(MastList, MasterList, RsTemp.Fields("Vchcode").Value, 1, 1, 1, RsTemp.Fields("itemcode").Value)
                        FItem = New ListViewItem(MasterList)
                        FItem.Tag = "SalesOrderParadet1;" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("partycode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("itemcode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("mccode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("bincode").Value)) & ";" & RsTemp.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";"
                        If ReportFilters(27) = "Y" And RsTemp.Fields("PostApprovalStatus").Value = 0 Then
                            FItem.ForeColor = Color.Maroon
                        End If
                        MastList.Items.Add(FItem)

                        If ReportFilters(19) = "Y" Then

                            ' Only RefCode, vchcode and itemcode are selected for the references
                            ' here.
                            SqlStr = "    Select RefCode,vchcode,itemcode"
                            SqlStr = SqlStr & " from VchItemRef where vchcode=" & RsTemp.Fields("vchcode").Value & " and itemcode =" & RsTemp.Fields("itemcode").Value & " and method=1"
                            Dim ADOVchAdjRef As ADODB.Recordset = New ADODB.Recordset
                            ADOVchAdjRef = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                            Do While ADOVchAdjRef.EOF = False
                                If AppGlobals.reportAbort = True Then GoTo ReportEnd
                                ' This detail query selects no vchno, so the Adj. By cell below
                                ' shows only the voucher type short name.
                                SqlStr = "     select dated,vchtype,vchcode,Narration,PartyCode,sum(mainqty) as mainqty1, sum(amount) as amt1 "

                                SqlStr = SqlStr & "   , (select name from master1 where code = VchItemRef.itemcode) as Itmname  "
                                ' Groups per date, voucher type, voucher, item, narration and
                                ' party, so one adjusting voucher with two narrations gives two
                                ' sub-rows.
                                SqlStr = SqlStr & "    from VchItemRef where   method <>1 and refcode=" & ADOVchAdjRef.Fields("refcode").Value & "  group by dated,vchtype,vchcode,itemcode,narration,PartyCode"
                                Dim ADOVchAdjRef1 As ADODB.Recordset = New ADODB.Recordset
                                ADOVchAdjRef1 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                                Do While ADOVchAdjRef1.EOF = False
                                    If AppGlobals.reportAbort = True Then GoTo ReportEnd
                                    MasterList(0) = ""
                                    MasterList(1) = ""
                                    MasterList(2) = ""
                                    MasterList(3) = ""
                                    MasterList(4) = ""
                                    MasterList(5) = ""
                                    MasterList(6) = ""
                                    MasterList(7) = ""
                                    MasterList(8) = ""
                                    MasterList(9) = ""
                                    MasterList(10) = ""
                                    MasterList(11) = ""
                                    MasterList(12) = ""
                                    MasterList(13) = ""
                                    MasterList(14) = ""
                                    MasterList(15) = ""
                                    MasterList(16) = ""
                                    MasterList(17) = ""
                                    MasterList(18) = ""
                                    MasterList(19) = ""
                                    MasterList(20) = ""
                                    MasterList(21) = ""
                                    MasterList(22) = ""
                                    MasterList(23) = ""
                                    MasterList(24) = ""
                                    MasterList(25) = ""
                                    MasterList(26) = ""
                                    MasterList(27) = ""
                                    MasterList(28) = ""
                                    MasterList(29) = ""
                                    MasterList(30) = ""
                                    For ClearIdx As Integer = 31 To 67
                                        MasterList(ClearIdx) = ""
                                    Next

                                    ' Sub-row layout from here to the adjustment block matches the
                                    ' order row's columns.
                                    V3_H = 0
                                    If ReportFilters(27) = "Y" Then
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                    End If

                                    MasterList(V3_H) = ""
                                    V3_H = V3_H + 1
                                    MasterList(V3_H) = ""
                                    V3_H = V3_H + 1

                                    If ReportFilters(21) = "Both" Then
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                    End If

                                    MasterList(V3_H) = ""
                                    V3_H = V3_H + 1
                                    MasterList(V3_H) = ""
                                    V3_H = V3_H + 1

                                    If ReportFilters(23) = "Y" Then
                                        If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If
                                        If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If
                                        If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If
                                    End If
                                    ' Blank unit cells for the chosen unit layout.
                                    If ReportFilters(17) = "Main" Then
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If ReportFilters(25) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If


                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If InventorySettings.EnablePurchasePlanning = True Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        If ReportFilters(18) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                    ElseIf ReportFilters(17) = "Alternate" Then
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If ReportFilters(25) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If InventorySettings.EnablePurchasePlanning = True Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        If ReportFilters(18) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                    ElseIf ReportFilters(17) = "Sub" Then
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If ReportFilters(25) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If


                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If InventorySettings.EnablePurchasePlanning = True Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        If ReportFilters(18) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                    ElseIf ReportFilters(17) = "All" Then
                                        ' Three blank unit blocks for the All layout.
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If ReportFilters(25) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1

                                        If InventorySettings.EnablePurchasePlanning = True Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        If ReportFilters(18) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If ReportFilters(25) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If InventorySettings.EnablePurchasePlanning = True Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        If ReportFilters(18) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If ReportFilters(25) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                        If InventorySettings.EnablePurchasePlanning = True Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                        If ReportFilters(18) = "Y" Then
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                            MasterList(V3_H) = ""
                                            V3_H = V3_H + 1
                                        End If

                                    End If

                                    ' Due date blank.
                                    If ReportFilters(26) = "Y" Then
                                        MasterList(V3_H) = ""
                                        V3_H = V3_H + 1
                                    End If


                                    ' Adjustment values, in the same order as the header.
                                    If ReportFilters(19) = "Y" Then
                                        If AppGlobals.Comp_CompanyDateType = Eng Then
                                            MasterList(V3_H) = FYUDC2AD(CDate(ADOVchAdjRef1.Fields("dated").Value))
                                        Else
                                            MasterList(V3_H) = Format(ADOVchAdjRef1.Fields("dated").Value, "dd-MM-yyyy")
                                        End If

                                        V3_H = V3_H + 1
                                        ' Short name of the voucher type only.
                                        MasterList(V3_H) = MasterData.Vchtype2ShortName(CLng(ADOVchAdjRef1.Fields("vchtype").Value))
                                        V3_H = V3_H + 1
                                        If InventorySettings.udtInvSaleOrderDet.EnableSaleOrderOpenOrder = True Then
                                            MasterList(V3_H) = MasterData.MasterCode2Name(CLng(ADOVchAdjRef1.Fields("PartyCode").Value))
                                            V3_H = V3_H + 1
                                        End If
                                        If ReportFilters(21) = "Both" Or ReportFilters(21) = "Open Order" Then
                                            MasterList(V3_H) = ADOVchAdjRef1.Fields("Itmname").Value
                                            V3_H = V3_H + 1
                                        End If
                                        ' Magnitudes again: the sign of the summed quantity is
                                        ' dropped.
                                        If ADOVchAdjRef1.Fields("mainqty1").Value < 0 Then
                                            MasterList(V3_H) = RoundToDecimalPlace(ADOVchAdjRef1.Fields("mainqty1").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                                            V3_H = V3_H + 1
                                        Else
                                            MasterList(V3_H) = RoundToDecimalPlace(ADOVchAdjRef1.Fields("mainqty1").Value, CompanyInfo.CurrencyDecimalPlace)
                                            V3_H = V3_H + 1
                                        End If
                                        If ADOVchAdjRef1.Fields("amt1").Value < 0 Then
                                            MasterList(V3_H) = RoundToDecimalPlace(ADOVchAdjRef1.Fields("amt1").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                                            V3_H = V3_H + 1
                                        Else
                                            MasterList(V3_H) = RoundToDecimalPlace(ADOVchAdjRef1.Fields("amt1").Value, CompanyInfo.CurrencyDecimalPlace)
                                            V3_H = V3_H + 1
                                        End If

                                        MasterList(V3_H) = ADOVchAdjRef1.Fields("Narration").Value
                                        V3_H = V3_H + 1
                                    End If

                                    ' Added under the order row, carrying that row's Tag.
                                    AddItemToGrid(MastList, MasterList, RsTemp.Fields("Vchcode").Value, 1, 1, 1, RsTemp.Fields("itemcode").Value)
                                    FItem = New ListViewItem(MasterList)
                                    FItem.Tag = "SalesOrderParadet1;" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("partycode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("itemcode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("mccode").Value)) & ";" & MasterData.MasterCode2Name(CLng(RsTemp.Fields("bincode").Value)) & ";" & RsTemp.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";"
                                    If ReportFilters(27) = "Y" And RsTemp.Fields("PostApprovalStatus").Value = 0 Then
                                        FItem.ForeColor = Color.Maroon
                                    End If

                                    MastList.Items.Add(FItem)
                                    ADOVchAdjRef1.MoveNext()
                                Loop
                                ADOVchAdjRef.MoveNext()
                            Loop
                        End If
                    End If
                    ' On to the next order row. The nested adjustment loops for this row have
                    ' already run.
                    RsTemp.MoveNext()
                Loop
                ' Reached only after every row. FitFooter gets the accumulated totals, and its
                ' return value replaces the caller's array. A stop request jumps past this and
                ' leaves the running totals as they were.
                Throw_Total_Footer = FitFooter(MastList, Throw_Total_Footer)

            End If
        End If
' Common exit for normal completion, the short exit, the variant layout and every stop request.
ReportEnd:
        ' Closes the BeginUpdate from before the row loop so the grid repaints.
        MastList.EndUpdate()
        ' Both flags are left True after any run, so the caller must reset reportAbort before the
        ' next load.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The progress bar is hidden, and DoEvents lets the form repaint before control returns.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
