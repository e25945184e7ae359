' Fills a ListView with a batch-number stock report as of one date. Column headers come from the
' report flags and inventory settings. One SQL query over BatchDetails then returns a row per
' batch group, carrying names, item-level totals and per-batch figures as correlated subqueries. A
' loop turns each row into cells written by a running index and adds figures into
' Throw_Total_Footer at the same index. It can blank item, location and bin cells that repeat the
' previous listed row. The headers, the query's fields and the cell loop follow the same flags and
' must stay in step.
Imports ADODB
Partial Public Class BatchRepModule

    ''' <summary>
    ''' Every argument is ByRef, but only ReportReload and the entries of Throw_Total_Footer are
    ''' assigned; the controls change through their members. ReportFilters is read by position: 0
    ''' as-on date, 1 item scope, 2 group name, 3 item or category name, 4 MasterCode1 flag, 5 its
    ''' name, 6 to 8 main, alt and sub quantity flags, 9 MRP, 10 sale prices, 11 amounts, 12
    ''' narration, 13 manufacturer, 14 bin, 15 supplier, 16 location column. Flags are compared with
    ''' "Y", and items 4 and 14 also with "N".
    ''' </summary>
    Public Sub loadItemBatchNoStk1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Holds a bare "vchtype not in(...)" clause. Each use puts an alias and a dot in front of
        ' it, so "s1." plus this text gives "s1.vchtype not in(...)"; the text has to keep
        ' starting with the column name for that to work.
        Dim VchTypeFilter As String
        Dim tmpI As Long
        ' Cell buffer for one list row, indexed by column position. It is sized to 37 slots (0 to
        ' 36) before the loop, and Store1 is the write cursor into it.
        Dim CrDr() As String
        Dim objRow As ListViewItem

        ' A VB declaration list with a single As clause gives every name that type, so both are
        ' Double. CostValue is the item-level costing value shown in the Total Amt. cells.
        ' CostValue1, the batch-level figure, is read only by the test in front of the new-item
        ' batch amount cell.
        Dim CostValue, CostValue1 As Double
        ' The query is built by plain concatenation. Codes, dates and flags go in as text, so each
        ' piece must supply the space between itself and its neighbour; most pieces start or end
        ' with one for that reason.
        Dim QryStr, QryStrItm As String

        ' ReportReload is set True as soon as a build starts, so a call made while RefreshReport
        ' is checked and the flag is still True lands here. That call does no work: it raises
        ' tmpentercnt and reportAbort, the flag the row loop checks before each row, and hides the
        ' progress bar. The same four steps then run again after End If, since those lines sit
        ' outside the If.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            ReportVars.tmpentercnt = True
            ReportVars.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form handle its pending messages, so the hidden progress bar is
            ' painted before the method goes on.
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Set before any work, so a later call with RefreshReport checked takes the abort
            ' branch above instead of rebuilding. Nothing in this method sets it back to False.
            ReportReload = True
            LableHading.Text = "Item Batch Number Stock"

            ' Columns are rebuilt as well as items because the column set depends on the current
            ' flags and settings. Columns left over from a run with other flags would put every
            ' cell under the wrong header.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            GetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The two clauses differ only in vchtype 39. With EnableJobWorkOut_JobTranfQty on,
            ' entries of that type are counted; with it off, they are left out. The same clause
            ' goes into every subquery and into the outer WHERE, so the choice changes the list of
            ' groups and every sum alike.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' Header order is the cell order. The loop writes cells by a running index, not by
            ' column name, so adding, removing or moving a column here needs the same change at
            ' the matching place in the loop. Where the value comes from the query, the SELECT
            ' list needs a matching field under the same flag. Item Name is always column 0.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

            'Add columns for Grouped by Master1 Code 
            If ReportFilters.Item(16) = "Y" Then
                ' Location holds MCName, the master1 name for the row's MasterCode1. The loop
                ' writes it only when item 16 is Y, and only in the layout branches that have a
                ' location slot.
                MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
            End If

            ' The loop fills this slot with BinName, the master1 name looked up for the row's
            ' BinCode.
            If (InventorySettings.EnableBin And ReportFilters.Item(14) = "Y") Then
                MastList.Columns.Add("Bin Name", 100, HorizontalAlignment.Left)
            End If

            ' The Total columns hold item-level sums from tqty, tqty1 and tqty2. Items 4 and 14
            ' set how far those sums reach over MasterCode1 values and bins. The Batch columns
            ' further right hold the per-batch figures.
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Total Main Qty", 100, HorizontalAlignment.Right)
            End If

            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Total Alt. Qty", 100, HorizontalAlignment.Right)
            End If

            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Total Sub Qty", 100, HorizontalAlignment.Right)
            End If

            ' Total Amt. shows CostValue, which MasterData.ItemCostingValue works out for the
            ' row's item, its MasterCode1 and the as-on date.
            If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Total Amt.", 100, HorizontalAlignment.Right)
            End If

            ' Batch No marks where the per-batch part of each row starts. Its cell is written on
            ' every listed row, whether the row starts a new item or repeats one.
            MastList.Columns.Add("Batch No", 100, HorizontalAlignment.Left)

            ' These two date columns depend on settings alone, and the loop tests the same two
            ' settings. A setting change therefore moves all later cells together with their
            ' headers.
            If InventorySettings.udtInvBatchDet.MaintainManuFacturingDate Then
                MastList.Columns.Add("Mfg. Dated", 100, HorizontalAlignment.Left)
            End If

            If InventorySettings.udtInvBatchDet.MaintainExpDate Then
                MastList.Columns.Add("Exp. Dated", 100, HorizontalAlignment.Left)
            End If

            ' Batch quantity cells show the magnitude of m1, a1 and sq1. A batch whose main
            ' quantity sums to -5 shows 5 here; see the sign tests in the loop.
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Batch Main Qty", 100, HorizontalAlignment.Right)
            End If

            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Batch Alt. Qty", 100, HorizontalAlignment.Right)
            End If

            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Batch Sub Qty", 100, HorizontalAlignment.Right)
            End If

            If ReportFilters.Item(9) = "Y" Then
                ' The loop takes this value from the mrp field, which is one value picked with top
                ' 1 rather than a sum.
                If InventorySettings.udtInvBatchDet.MaintainMRP Then
                    MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
                End If
            End If

            ' PriceFld sets how many sale price columns appear: 1 gives one, 2 gives two, and any
            ' other value, 0 or 4 included, gives three. The loop repeats this three-way test. The
            ' query selects SalePrice1 to 3 whenever item 10 is Y, so every field the loop may
            ' read is present.
            If ReportFilters.Item(10) = "Y" Then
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

            ' The loop fills this from n1, a narration taken with top 1 from entries of the same
            ' item, MasterCode1 and batch. That subquery has neither a date bound nor the voucher
            ' filters.
            If InventorySettings.udtInvBatchDet.MaintainNarration And ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Narration", 100, HorizontalAlignment.Left)
            End If
            ' Amount is the per-batch value column. The query adds its amt field, and the loop
            ' writes it, only when items 6 and 11 are both Y.
            If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' The manufacturer cell shows MName, the master1 name for the row's ManufactureName
            ' code. It is blank when that lookup is null.
            If InventorySettings.udtInvBatchDet.MaintainManufactureName Then
                If ReportFilters.Item(13) = "Y" Then
                    'ManufactureName
                    MastList.Columns.Add("Manufacture Name", 150, HorizontalAlignment.Left)
                End If
            End If
            ' The supplier cell shows SName only on a row that starts a new item, and later rows
            ' of the same item get a blank cell. The loop decides this by comparing Store2 with
            ' the item code.
            If InventorySettings.udtInvBatchDet.MaintainSupplier Then
                If ReportFilters.Item(15) = "Y" Then
                    'SupplierName
                    MastList.Columns.Add("Supplier Name", 150, HorizontalAlignment.Left)
                End If
            End If
            ' Details view is what displays the columns and subitems. GridLines draws cell
            ' borders, and FullRowSelect makes a click highlight the whole row.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' GetHeaderFooter runs a second time now that the columns exist. The label texts set
            ' below then replace whatever it put in Lbl_Header4 for the five known scopes, in
            ' Lbl_Header5 always, and in Lbl_Header2 when item 4 is Y.
            GetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Item 1 selects the item scope: ALL, GROUP (group name in item 2), ONE or CATEGORY
            ' (name in item 3), or SELECTED (codes in AppGlobals.TempSelectedItem). Any other
            ' value leaves this header untouched and adds no item filter below, so every item is
            ' listed.
            If ReportFilters.Item(1) = "ALL" Then
                ' The GROUP header uses item 2, and the ONE and CATEGORY headers use item 3. These
                ' are the same items the item filter at the end of the query reads.
                Lbl_Header4.Text = "All Items "
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                Lbl_Header4.Text = "Items Group : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(1) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(3)
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                ' SELECTED shows no names here. The chosen codes reach the query through
                ' ReportVars.TempSelectedItem.
                Lbl_Header4.Text = "Selected Item"
            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters.Item(3)
            End If

            If ReportFilters.Item(4) = "Y" Then
                ' Lbl_Header2 changes only when item 4 is Y. Otherwise it keeps the text the
                ' earlier calls left.
                Lbl_Header2.Text = "MC Name : " & ReportFilters.Item(5)
            End If

            ' CDate raises InvalidCastException when item 0 is not a date string. The query below
            ' converts the same item for every date bound, so a bad value fails here before any
            ' SQL is built.
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy")
            ' Sized well beyond the widest row the loop writes. ReDim leaves every slot Nothing
            ' until the per-row reset and the cell writes fill it.
            ReDim CrDr(36)

            ' Receives the finished ListView under the key ItemBatchNoStk, after the last column
            ' is added and before any row exists.
            LoadColumnSettings("ItemBatchNoStk", MastList)

            ' Both values are recomputed at the top of each row, so these resets only matter
            ' before the first row.
            CostValue = 0
            CostValue1 = 0

            ' One SELECT over BatchDetails aliased b2, grouped at the end so that each result row
            ' is one combination of item, batch, MasterCode1, bin, manufacturer, supplier, expiry
            ' and mfg date. Every further field is a scalar subquery correlated on b2's grouped
            ' columns. Here they are master1 name lookups; further on they are sums and single
            ' values. n1 takes one narration for the item, MasterCode1 and batch.
            QryStr = "Select expdated,mfgdated,MasterCode1,BinCode,ManufactureName,SupplierName,(select name from master1 where code=b2.MasterCode1) as MCName, MasterCode2,(select top 1 narration  from batchdetails where mastercode2=b2.MasterCode2 and mastercode1 = b2.MasterCode1 and batchno =b2.batchno) as n1,  "
            ' Iname is the item name the loop writes in cell 0 of each new-item row and puts into
            ' the row's Tag.
            QryStr = QryStr & " (select name from master1 where code=b2.MasterCode2) as Iname,    "
            QryStr = QryStr & "(select name from master1 where code=b2.ManufactureName) as MName,"
            QryStr = QryStr & "(select name from master1 where code=b2.SupplierName) as SName,"
            ' Each lookup matches one code column against master1. A code with no master1 row, or
            ' a null code, yields null. The loop tests MName, SName and n1 with IsDBNull before
            ' using them.
            QryStr = QryStr & "(select name from master1 as m2 where m2.code=b2.BinCode) as BinName,"

            ' Next come the item-level totals tqty, tqty1, tqty2 and tAmt. Items 4 and 14 choose
            ' how far each sum reaches, and within one branch the four subqueries share their
            ' conditions apart from the summed column. tqty and tAmt are always added; tqty1 and
            ' tqty2 are added only under items 7 and 8. The loop reads tqty1 and tqty2 only under
            ' the same flags, since ADO raises an error for a field name missing from the result.
            If ReportFilters.Item(4) = "Y" And ReportFilters.Item(14) = "Y" Then
                ' In these subqueries the bare vchcode before the tran1 not in resolves to the
                ' subquery's own BatchDetails alias, not to b2. So the exclusion tests each summed
                ' entry.
                'Main Qty
                QryStr = QryStr & "(select sum(mainqty) from BatchDetails as s1 where s1." & VchTypeFilter & _
                                    " and s1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                    " and t.vchtype in(9,2))" & _
                                    " and s1.mastercode2=b2.mastercode2 and s1.MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s1.BinCode=b2.BinCode and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                ' Each sum stops at the as-on date, so the totals are the stock as of that day.
                ' This is the same bound the outer WHERE uses for the rows themselves.
                QryStr = QryStr & " and s1.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                ' The closing parenthesis and the alias follow the date bound. The loop finds each
                ' value by this alias, so renaming an alias means renaming its Fields lookup too.
                QryStr = QryStr & ") as tqty,"
                ' In this branch the sums also match b2.BinCode. An SQL equality with NULL is
                ' never true, so for a row whose BinCode is NULL the bin-matched sums find no
                ' entries and return NULL.
                If ReportFilters.Item(7) = "Y" Then
                    'Alt Qty
                    QryStr = QryStr & "(select sum(altqty) from BatchDetails as s2 where s2." & VchTypeFilter & _
                                        " and s2.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s2.mastercode2=b2.mastercode2 and s2.MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s2.BinCode=b2.BinCode and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    QryStr = QryStr & " and s2.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & " ) as tqty1,"
                End If
                If ReportFilters.Item(8) = "Y" Then
                    'Sub Qty
                    QryStr = QryStr & "(select sum(subqty) from BatchDetails as s3 where s3." & VchTypeFilter & _
                                        " and s3.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s3.mastercode2=b2.mastercode2 and s3.MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s3.BinCode=b2.BinCode and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s3.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as tqty2,"
                End If
                'Amt
                QryStr = QryStr & "(select sum(v3) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                    " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                    " and t.vchtype in(9,2))" & _
                                    " and s4.mastercode2=b2.mastercode2 and s4.MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s4.BinCode=b2.BinCode and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                ' tAmt sums v3 over the same entries as tqty and is returned with each row.
                QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & " ) as tAmt,"
            ElseIf ReportFilters.Item(4) = "N" And ReportFilters.Item(14) = "Y" Then
                ' Without the MasterCode1 filter but with bins, totals cover the item in the row's
                ' bin across every MasterCode1.
                'Main Qty
                QryStr = QryStr & "(select sum(mainqty) from BatchDetails as s1 where s1." & VchTypeFilter & _
                                    " and s1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                    " and t.vchtype in(9,2))" & _
                                    " and s1.mastercode2=b2.mastercode2 and s1.BinCode=b2.BinCode and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                ' Example with item 4 "N" and item 14 "Y": a row for item 10 in bin 3 gets a tqty
                ' equal to the sum of mainqty over all entries of item 10 in bin 3 dated up to
                ' item 0. The sum runs across every MasterCode1 and batch, after the tran1 and
                ' tran2 exclusions.
                QryStr = QryStr & " and s1.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as tqty,"
                If ReportFilters.Item(7) = "Y" Then
                    'Alt Qty
                    QryStr = QryStr & "(select sum(altqty) from BatchDetails as s2 where s2." & VchTypeFilter & _
                                        " and s2.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s2.mastercode2=b2.mastercode2 and s2.BinCode=b2.BinCode and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s2.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as tqty1,"
                End If
                If ReportFilters.Item(8) = "Y" Then
                    'Sub Qty
                    QryStr = QryStr & "(select sum(subqty) from BatchDetails as s3 where s3." & VchTypeFilter & _
                                        " and s3.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s3.mastercode2=b2.mastercode2 and s3.BinCode=b2.BinCode  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s3.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as tqty2,"
                End If
                'Amt
                QryStr = QryStr & "(select sum(v3) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                    " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8" & _
                                    ") and t.vchtype in(9,2))" & _
                                    " and s4.mastercode2=b2.mastercode2 and s4.BinCode=b2.BinCode  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as tAmt,"
            ElseIf ReportFilters.Item(4) = "Y" And ReportFilters.Item(14) = "N" Then
                ' With the MasterCode1 filter and no bins, totals cover the item in the chosen
                ' MasterCode1 across all bins and batches.
                'Main Qty
                QryStr = QryStr & "(select sum(mainqty) from BatchDetails as s1 where s1." & VchTypeFilter & _
                                    " and s1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))" & _
                                    " and s1.mastercode2=b2.mastercode2 and s1.MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                ' Example with item 4 "Y" and item 14 "N": for the MasterCode1 code taken from
                ' item 5, a row of item 10 gets the mainqty of item 10 under that code, summed
                ' over all bins and batches. Every row of that item therefore carries the same
                ' tqty.
                QryStr = QryStr & " and s1.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as tqty,"
                If ReportFilters.Item(7) = "Y" Then
                    'Alt Qty
                    QryStr = QryStr & "(select sum(altqty) from BatchDetails as s2 where s2." & VchTypeFilter & _
                                        " and s2.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s2.mastercode2=b2.mastercode2 and s2.MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & "and s2.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & " ) as tqty1,"
                End If
                If ReportFilters.Item(8) = "Y" Then
                    'Sub Qty
                    QryStr = QryStr & "(select sum(subqty) from BatchDetails as s3 where s3." & VchTypeFilter & _
                                        " and s3.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s3.mastercode2=b2.mastercode2 and s3.MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    QryStr = QryStr & " and s3.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as tqty2,"
                End If
                'Amt
                QryStr = QryStr & "(select sum(v3) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                    " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8" & _
                                    ") and t.vchtype in(9,2))" & _
                                    " and s4.mastercode2=b2.mastercode2 and s4.MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & "  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & " ) as tAmt,"
            Else
                ' In every other case, including flag values other than "Y" and "N", totals follow
                ' the row's own MasterCode1.
                'Main Qty
                QryStr = QryStr & "(select sum(mainqty) from BatchDetails as s1 where s1." & VchTypeFilter & _
                                    " and s1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                    " and t.vchtype in(9,2))" & _
                                    " and s1.mastercode2=b2.mastercode2 and s1.mastercode1=b2.mastercode1  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                ' Example with items 4 and 14 both "N": a row of item 10 under MasterCode1 2 sums
                ' item 10's entries under 2 across all bins and batches. A row of item 10 under
                ' MasterCode1 3 gets its own, separate sum.
                QryStr = QryStr & " and s1.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as tqty,"
                If ReportFilters.Item(7) = "Y" Then
                    'Alt Qty
                    QryStr = QryStr & "(select sum(altqty) from BatchDetails as s2 where s2." & VchTypeFilter & _
                                        " and s2.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s2.mastercode2=b2.mastercode2 and s2.mastercode1=b2.mastercode1  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s2.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as tqty1,"
                End If
                If ReportFilters.Item(8) = "Y" Then
                    'Sub Qty
                    QryStr = QryStr & "(select sum(subqty) from BatchDetails as s3 where s3." & VchTypeFilter & _
                                        " and s3.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s3.mastercode2=b2.mastercode2 and s3.mastercode1=b2.mastercode1  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s3.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as tqty2,"
                End If
                'Amt
                QryStr = QryStr & "(select sum(v3) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                    " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8" & _
                                    ") and t.vchtype in(9,2))" & _
                                    " and s4.mastercode2=b2.mastercode2 and s4.mastercode1=b2.mastercode1  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as tAmt,"
            End If
            ' batchno is the last field of the first block. Each total subquery before it
            ' therefore ends with a comma, and every field added after it begins with one.
            QryStr = QryStr & "batchno"
            ' Now come the per-batch figures m1, amt, a1 and sq1. Each uses the scope of the
            ' matching totals branch plus b2.batchno, and item 15 adds a SupplierName match. Rows
            ' are grouped by supplier too, so a batch received from suppliers 5 and 6 gives two
            ' rows. With item 15 "Y" each row shows its own supplier's sum; otherwise both rows
            ' show the combined sum.
            If ReportFilters.Item(4) = "Y" And ReportFilters.Item(14) = "Y" Then
                If ReportFilters.Item(15) = "Y" Then
                    'Add Group By Supplier
                    'Main Qty
                    QryStr = QryStr & ",(select sum(mainqty) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                        " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s4.mastercode2=b2.mastercode2 and s4.SupplierName=b2.SupplierName and s4.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s4.BinCode=b2.BinCode and s4.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as m1"

                    ' amt sums v5 and joins the SELECT only when items 6 and 11 are both Y. The
                    ' loop reads amt under exactly that test, so the two conditions must change
                    ' together.
                    If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                        'Amt
                        QryStr = QryStr & ",(select sum(v5) from BatchDetails as s7 where s7." & VchTypeFilter & _
                                            " and s7.mastercode2=b2.mastercode2  and s7.SupplierName=b2.SupplierName and s7.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s7.BinCode=b2.BinCode and s7.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s7.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as amt"
                    End If
                    ' Aliases recur across subqueries: s4 serves both tAmt and m1, and s6 serves
                    ' sq1, MRP and the sale prices. Each alias is scoped to its own subquery, so
                    ' the reuse does not clash.
                    If ReportFilters.Item(7) = "Y" Then
                        'Alt Qty
                        QryStr = QryStr & ",(select sum(altqty) from BatchDetails as s5 where s5." & VchTypeFilter & _
                                            " and s5.mastercode2=b2.mastercode2 and s5.SupplierName=b2.SupplierName  and s5.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s5.BinCode=b2.BinCode and s5.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s5.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as a1"
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        'Sub Qty
                        QryStr = QryStr & ",(select sum(subqty) from BatchDetails as s6 where s6." & VchTypeFilter & _
                                            " and s6.mastercode2=b2.mastercode2 and s6.SupplierName=b2.SupplierName  and s6.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s6.BinCode=b2.BinCode and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as sq1"
                    End If
                Else
                    'Main Qty
                    QryStr = QryStr & ",(select sum(mainqty) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                        " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s4.mastercode2=b2.mastercode2 and s4.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s4.BinCode=b2.BinCode and s4.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as m1"

                    If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                        'Amt
                        QryStr = QryStr & ",(select sum(v5) from BatchDetails as s7 where s7." & VchTypeFilter & _
                                            " and s7.mastercode2=b2.mastercode2 and s7.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s7.BinCode=b2.BinCode and s7.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s7.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as amt"
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        'Alt Qty
                        QryStr = QryStr & ",(select sum(altqty) from BatchDetails as s5 where s5." & VchTypeFilter & _
                                            " and s5.mastercode2=b2.mastercode2 and s5.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s5.BinCode=b2.BinCode and s5.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s5.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as a1"
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        'Sub Qty
                        QryStr = QryStr & ",(select sum(subqty) from BatchDetails as s6 where s6." & VchTypeFilter & _
                                            " and s6.mastercode2=b2.mastercode2 and s6.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s6.BinCode=b2.BinCode and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as sq1"
                    End If
                End If
            ElseIf ReportFilters.Item(4) = "N" And ReportFilters.Item(14) = "Y" Then
                ' Item 4 "N" and item 14 "Y": the batch figures match item, bin and batch across
                ' every MasterCode1. Rows are still grouped by MasterCode1, so one batch in one
                ' bin held under two MasterCode1 values gives two rows that show the same m1.
                If ReportFilters.Item(15) = "Y" Then
                    'Add Group By Supplier
                    'Main Qty
                    QryStr = QryStr & ",(select sum(mainqty) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                        " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s4.mastercode2=b2.mastercode2 and s4.SupplierName=b2.SupplierName and s4.BinCode=b2.BinCode and s4.batchno=b2.batchno and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as m1"

                    If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                        'Amt
                        QryStr = QryStr & ",(select sum(v5) from BatchDetails as s7 where s7." & VchTypeFilter & _
                                            " and s7.mastercode2=b2.mastercode2  and s7.SupplierName=b2.SupplierName and s7.BinCode=b2.BinCode and s7.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s7.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as amt"
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        'Alt Qty
                        QryStr = QryStr & ",(select sum(altqty) from BatchDetails as s5 where s5." & VchTypeFilter & _
                                            " and s5.mastercode2=b2.mastercode2 and s5.SupplierName=b2.SupplierName and s5.BinCode=b2.BinCode and s5.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s5.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as a1"
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        'Sub Qty
                        QryStr = QryStr & ",(select sum(subqty) from BatchDetails as s6 where s6." & VchTypeFilter & _
                                            " and s6.mastercode2=b2.mastercode2 and s6.SupplierName=b2.SupplierName and s6.BinCode=b2.BinCode and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & " ) as sq1"
                    End If
                Else
                    'Main Qty
                    QryStr = QryStr & ",(select sum(mainqty) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                        " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s4.mastercode2=b2.mastercode2 and s4.BinCode=b2.BinCode and s4.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    ' Without item 15 the supplier match is dropped. Every supplier's entries of
                    ' this batch in this bin are summed, across every MasterCode1, and each
                    ' supplier row of the batch shows that sum.
                    QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as m1"

                    If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                        'Amt
                        QryStr = QryStr & ",(select sum(v5) from BatchDetails as s7 where s7." & VchTypeFilter & _
                                            " and s7.mastercode2=b2.mastercode2 and s7.BinCode=b2.BinCode and s7.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s7.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as amt"
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        'Alt Qty
                        QryStr = QryStr & ",(select sum(altqty) from BatchDetails as s5 where s5." & VchTypeFilter & _
                                            " and s5.mastercode2=b2.mastercode2 and s5.BinCode=b2.BinCode and s5.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & "and s5.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as a1"
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        'Sub Qty
                        QryStr = QryStr & ",(select sum(subqty) from BatchDetails as s6 where s6." & VchTypeFilter & _
                                            " and s6.mastercode2=b2.mastercode2 and s6.BinCode=b2.BinCode and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as sq1"
                    End If
                End If
            ElseIf ReportFilters.Item(4) = "Y" And ReportFilters.Item(14) = "N" Then
                ' Item 4 "Y" and item 14 "N": the figures cover the batch under the chosen
                ' MasterCode1 in every bin. Rows are still grouped by BinCode, so a batch kept in
                ' two bins gives two rows carrying the same m1.
                If ReportFilters.Item(15) = "Y" Then
                    'Add Group By Supplier
                    'Main Qty
                    QryStr = QryStr & ",(select sum(mainqty) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                        " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s4.mastercode2=b2.mastercode2 and s4.SupplierName=b2.SupplierName and s4.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s4.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & " ) as m1"

                    If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                        'Amt
                        QryStr = QryStr & ",(select sum(v5) from BatchDetails as s7 where s7." & VchTypeFilter & _
                                            " and s7.mastercode2=b2.mastercode2  and s7.SupplierName=b2.SupplierName and s7.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s7.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s7.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as amt"
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        'Alt Qty
                        QryStr = QryStr & ",(select sum(altqty) from BatchDetails as s5 where s5." & VchTypeFilter & _
                                            " and s5.mastercode2=b2.mastercode2 and s5.SupplierName=b2.SupplierName  and s5.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s5.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s5.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as a1"
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        'Sub Qty
                        QryStr = QryStr & ",(select sum(subqty) from BatchDetails as s6 where s6." & VchTypeFilter & _
                                            " and s6.mastercode2=b2.mastercode2 and s6.SupplierName=b2.SupplierName  and s6.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s6.batchno=b2.batchno and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as sq1"
                    End If
                Else
                    'Main Qty
                    QryStr = QryStr & ",(select sum(mainqty) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                        " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s4.mastercode2=b2.mastercode2 and s4.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s4.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as m1"
                    If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                        'Amt
                        QryStr = QryStr & ",(select sum(v5) from BatchDetails as s7 where s7." & VchTypeFilter & _
                                            " and s7.mastercode2=b2.mastercode2 and s7.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s7.batchno=b2.batchno and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s7.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as amt"
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        'Alt Qty
                        QryStr = QryStr & ",(select sum(altqty) from BatchDetails as s5 where s5." & VchTypeFilter & _
                                            " and s5.mastercode2=b2.mastercode2 and s5.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s5.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s5.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as a1"
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        'Sub Qty
                        QryStr = QryStr & ",(select sum(subqty) from BatchDetails as s6 where s6." & VchTypeFilter & _
                                            " and s6.mastercode2=b2.mastercode2 and s6.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as sq1"
                    End If
                End If
            Else
                ' Default case: the figures follow the row's own MasterCode1 and batch, summed
                ' over all bins, with the supplier match added when item 15 is Y. Rows split by
                ' BinCode again repeat the same values.
                If ReportFilters.Item(15) = "Y" Then
                    'Add Group By Supplier
                    'Main Qty
                    QryStr = QryStr & ",(select sum(mainqty) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                        " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s4.mastercode2=b2.mastercode2 and s4.mastercode1=b2.mastercode1 and s4.SupplierName=b2.SupplierName and s4.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as m1"

                    If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                        'Amt
                        QryStr = QryStr & ",(select sum(v5) from BatchDetails as s7 where s7." & VchTypeFilter & _
                                            " and s7.mastercode2=b2.mastercode2  and s7.mastercode1=b2.mastercode1  and s7.SupplierName=b2.SupplierName and s7.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s7.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as amt"
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        'Alt Qty
                        QryStr = QryStr & ",(select sum(altqty) from BatchDetails as s5 where s5." & VchTypeFilter & _
                                            " and s5.mastercode2=b2.mastercode2 and s5.mastercode1=b2.mastercode1  and s5.SupplierName=b2.SupplierName and s5.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s5.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as a1"
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        'Sub Qty
                        QryStr = QryStr & ",(select sum(subqty) from BatchDetails as s6 where s6." & VchTypeFilter & _
                                            " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.SupplierName=b2.SupplierName and s6.batchno=b2.batchno and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                        QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as sq1"
                    End If
                Else
                    'Main Qty
                    QryStr = QryStr & ",(select sum(mainqty) from BatchDetails as s4 where s4." & VchTypeFilter & _
                                        " and s4.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8)" & _
                                        " and t.vchtype in(9,2))" & _
                                        " and s4.mastercode2=b2.mastercode2 and s4.mastercode1=b2.mastercode1  and s4.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    ' Example: for item 10, MasterCode1 2 and batch B, m1 sums mainqty over every
                    ' entry with those three values up to the as-on date. The sum ignores bin,
                    ' supplier, manufacturer and the expiry and mfg dates, and applies the tran1
                    ' and tran2 exclusions.
                    QryStr = QryStr & " and s4.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                    QryStr = QryStr & ") as m1"
                    If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                        'Amt
                        QryStr = QryStr & ",(select sum(v5) from BatchDetails as s7 where s7." & VchTypeFilter & _
                                            " and s7.mastercode2=b2.mastercode2 and s7.mastercode1=b2.mastercode1  and s7.batchno=b2.batchno and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                        QryStr = QryStr & " and s7.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as amt"
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        'Alt Qty
                        QryStr = QryStr & ",(select sum(altqty) from BatchDetails as s5 where s5." & VchTypeFilter & _
                                            " and s5.mastercode2=b2.mastercode2  and s5.mastercode1=b2.mastercode1 and s5.batchno=b2.batchno and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s5.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & " ) as a1"
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        'Sub Qty
                        QryStr = QryStr & ",(select sum(subqty) from BatchDetails as s6 where s6." & VchTypeFilter & _
                                           " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                        QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                        QryStr = QryStr & ") as sq1"
                    End If
                End If
            End If
            'MRP & Sale Price
            If ReportFilters.Item(9) = "Y" Then
                ' MRP is one value, not a sum. top 1 with no ORDER BY returns whichever matching
                ' entry the database yields first, so a batch whose entries carry different MRP
                ' values may show any of them. The match always uses b2.mastercode1, whatever item
                ' 4 says.
                QryStr = QryStr & ",(select top 1 mrp from BatchDetails as s6 where s6." & VchTypeFilter & _
                                    " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as mrp"
            End If
            ' All three sale prices are selected whenever item 10 is Y. Each has its own top 1
            ' subquery with the same entry conditions as MRP, and PriceFld only decides how many
            ' of them the loop shows.
            If ReportFilters.Item(10) = "Y" Then
                QryStr = QryStr & ",(select top 1 SalePrice1 from BatchDetails as s6 where s6." & VchTypeFilter & _
                                    " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as SalePrice1"
                QryStr = QryStr & ",(select top 1 SalePrice2 from BatchDetails as s6 where s6." & VchTypeFilter & _
                                    " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as SalePrice2"
                QryStr = QryStr & ",(select top 1 SalePrice3 from BatchDetails as s6 where s6." & VchTypeFilter & _
                                   " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno  and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                QryStr = QryStr & " and s6.dated <=" & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & ""
                QryStr = QryStr & ") as SalePrice3 "
            End If
            ' The outer FROM names only b2, so the unqualified vchcode, dated, MasterCode1 and
            ' mastercode2 in the conditions below all refer to b2.
            QryStr = QryStr & " from BatchDetails as b2  "
            ' In "adjrectype in (25,8) and vchtype in (9,2) or SeriesCode in (...)", AND binds
            ' tighter than OR. A voucher is excluded when it passes both of the first two tests,
            ' or when its SeriesCode is in the list whatever its other fields hold. The outer
            ' WHERE carries only this tran1 test. The tran2 test in the tqty and m1 subqueries can
            ' therefore leave a returned group with no entries to sum, and SQL gives NULL for such
            ' a sum.
            QryStr = QryStr & " where b2." & VchTypeFilter & "  and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            ' Entries after the as-on date form no groups, so a batch first entered after that
            ' date gives no row at all.
            QryStr = QryStr & " and dated <= " & DateToDbFormat(CDate(ReportFilters.Item(0)), 0, False) & " "

            ' With item 4 "Y" every row belongs to the one MasterCode1 named in item 5.
            ' MasterName2Code turns that name into a code, which is spliced in unquoted.
            If ReportFilters.Item(4) = "Y" Then
                QryStr = QryStr & " and MasterCode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & ""
            End If
            ' This is the item scope filter on mastercode2. For GROUP, the text from
            ' FindUnderGroups is placed right before -1 inside parentgrp in (...): a return of
            ' "5,7," gives "in (5,7,-1)", and an empty return gives "in (-1)". ONE and CATEGORY
            ' look up the name in item 3, each with a different second argument to
            ' MasterName2Code.
            If ReportFilters.Item(1) = "ALL" Then
                QryStr = QryStr & ""

            ElseIf ReportFilters.Item(1) = "GROUP" Then
                'GroupName
                QryStr = QryStr & " and  mastercode2 in (select code from master1 where parentgrp in (" & FindUnderGroups(ReportFilters.Item(2)) & "-1))"
            ElseIf ReportFilters.Item(1) = "ONE" Then
                'Single Master
                QryStr = QryStr & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(3), 6, 0) & " "
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                ' ReportVars.TempSelectedItem goes straight into the IN list, so it must already
                ' hold comma-separated item codes.
                QryStr = QryStr & " and mastercode2 in ( " & ReportVars.TempSelectedItem & ") "
            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                ' Items are matched through mastercategory rows whose catecode is the category
                ' code taken from item 3.
                QryStr = QryStr & " and mastercode2 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters.Item(3), 121, 0) & ")"
            End If

            ' Grouping on all eight columns makes each result row one distinct item, batch,
            ' MasterCode1, bin, manufacturer, supplier, expiry and mfg date. The ORDER BY keeps
            ' the rows of one MasterCode1 together, and within it the rows of one item. The loop's
            ' change tests on Store2 and Store3 rely on that. The order of batches inside an item
            ' is not fixed.
            QryStr = QryStr & " group by Mastercode2,batchno,MasterCode1,BinCode,ManufactureName,SupplierName, expdated,mfgdated order by MasterCode1,Mastercode2"

            ' New creates a Recordset that the next line replaces with the one the query returns.
            Dim RsItmLoc As New ADODB.Recordset
            ' The whole query text is passed to QueryExecutor.RunSqlQueryReturn. The loop then
            ' reads the result only forward, one MoveNext per row.
            RsItmLoc = QueryExecutor.RunSqlQueryReturn(QryStr, 1)

            ' tmpI counts rows read and starts at 1, so the first row already advances the bar.
            tmpI = 1
            ' All four are Integer. Store1 is the cell cursor; its starting 1 is replaced by 0 at
            ' the first row. Store2, Store3 and Store4 hold the item code, MasterCode1 and BinCode
            ' of the last listed row, and are 0 until a row is listed.
            Dim Store1, Store2, Store3, Store4 As Integer
            Store1 = 1
            Store2 = 0
            Store3 = 0
            Store4 = 0

            ' EOF is tested first, so an empty result skips the loop and the RecordCount division
            ' never runs with no rows.
            While RsItmLoc.EOF = False

                ' Checked before each row. Once it is set, rows already added stay in the list and
                ' the remaining rows are skipped.
                If ReportVars.reportAbort = True Then
                    Exit While
                End If

                ' VB's / returns a Double, so this is the share of rows read as a percentage, and
                ' CInt rounds it to a whole number. With 3 rows the bar shows 33, 67 and 100.
                PrgressBar.Value = CInt((tmpI / RsItmLoc.RecordCount) * 100)
                tmpI = tmpI + 1

                ' Slots 0 to 14 are blanked for each row. Every slot the row uses is assigned
                ' again below, except the supplier cell when SName is null; there only the cursor
                ' moves.
                CrDr(0) = ""
                CrDr(1) = ""
                CrDr(2) = ""
                CrDr(3) = ""
                CrDr(4) = ""
                CrDr(5) = ""
                CrDr(6) = ""
                CrDr(7) = ""
                CrDr(8) = ""
                CrDr(9) = ""
                CrDr(10) = ""
                CrDr(11) = ""
                CrDr(12) = ""
                CrDr(13) = ""
                CrDr(14) = ""

                ' Store1 restarts at 0, so the item name, or its blank, lands under Item Name.
                Store1 = 0
                ' Both costing calls run for every fetched row, before the visibility test, with
                ' the row's item, MasterCode1 and the as-on date. The batch call also gets the
                ' batch number.
                CostValue = MasterData.ItemCostingValue(RsItmLoc.Fields("mastercode2").Value, RsItmLoc.Fields("mastercode1").Value, CDate(ReportFilters.Item(0)))
                CostValue1 = MasterData.ItemBatchCosting(RsItmLoc.Fields("mastercode2").Value, RsItmLoc.Fields("mastercode1").Value, CDate(ReportFilters.Item(0)), 0, RsItmLoc.Fields("BatchNo").Value, 0)

                ' A row is listed only when both the total tqty and the batch figure m1 are
                ' non-zero. A batch whose own main quantity nets to zero is hidden even if the
                ' item still holds stock, and the reverse also holds. Both fields are selected
                ' whatever ReportFilters item 6 says, because this test reads them on every row.
                If RsItmLoc.Fields("tqty").Value <> 0 And RsItmLoc.Fields("m1").Value <> 0 Then

                    ' New-item path: the item code differs from the last listed row's, so its name
                    ' goes in cell 0. Store2 compares with the previous listed row only. If the
                    ' last listed row under MasterCode1 2 and the first under MasterCode1 3 are
                    ' both item 10, the second row takes the repeat path below.
                    If Store2 <> RsItmLoc.Fields("Mastercode2").Value Then
                        CrDr(Store1) = RsItmLoc.Fields("Iname").Value
                        Store1 = Store1 + 1
                        ' Items 4 and 14 choose one of four layouts for the location, bin and
                        ' total cells, mirroring the four branches that built tqty. Each cell
                        ' written advances Store1. A branch writing more or fewer cells than the
                        ' header has for this block would shift every later cell into the wrong
                        ' column.
                        If ReportFilters.Item(4) = "Y" And ReportFilters.Item(14) = "Y" Then
                            ' Store3 is set to -1 just before the comparison, so the test is true
                            ' for any MasterCode1 other than -1. A new item in this layout always
                            ' shows its location (when item 16 is Y), its bin and its totals. The
                            ' Else arm runs only for a MasterCode1 of -1.
                            Store3 = -1
                            If Store3 <> RsItmLoc.Fields("Mastercode1").Value Then

                                ' The location cell is written only when item 16 is Y, matching
                                ' the Location header.
                                If ReportFilters.Item(16) = "Y" Then
                                    CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                    Store1 = Store1 + 1
                                End If

                                ' Store4 is likewise set to -1 before its test, so the bin name
                                ' and the totals follow for any BinCode other than -1. The blank
                                ' arm covers a BinCode of -1.
                                Store4 = -1
                                If Store4 <> RsItmLoc.Fields("BinCode").Value Then
                                    CrDr(Store1) = RsItmLoc.Fields("BinName").Value
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        ' The cell shows tqty through FormatQty with the quantity
                                        ' decimal setting, while the footer adds the raw tqty.
                                        ' Rounding in the cells therefore does not build up in the
                                        ' total.
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                        ' An empty or Nothing slot is set to "0" first, because
                                        ' CDbl of an empty string throws. VB's Trim and Len treat
                                        ' Nothing as an empty string, so both cases pass this
                                        ' test.
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        ' Only rows that show a total add it to the footer. In
                                        ' this layout a new item adds its tqty here, and later
                                        ' rows of that item add again only when their bin changes,
                                        ' each time with that bin's own total.
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        ' The cell shows CostValue rounded with the currency
                                        ' decimal setting; the footer adds the raw CostValue.
                                        ' There is no CDbl here, but VB still adds numerically: it
                                        ' converts the string slot to Double because the other
                                        ' operand is a number.
                                        CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                        Store1 = Store1 + 1
                                    End If
                                Else
                                    ' Reached only for a BinCode of -1. It writes one empty cell
                                    ' for the bin and one for each total the other arm fills, so
                                    ' later cells keep their columns.
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                End If
                            Else
                                ' Reached only for a MasterCode1 of -1. An empty cell takes the
                                ' location slot. BinCode is then compared with Store4, which here
                                ' still holds the last listed row's bin.
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                                If Store4 <> RsItmLoc.Fields("BinCode").Value Then
                                    CrDr(Store1) = RsItmLoc.Fields("BinName").Value
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                        Store1 = Store1 + 1
                                    End If
                                Else
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                End If
                            End If
                        ElseIf ReportFilters.Item(4) = "N" And ReportFilters.Item(14) = "Y" Then
                            ' This layout has no location cell. Store4 is set to -1 before the
                            ' test, here and on the repeat path. The bin name and totals are
                            ' therefore written on every listed row, new item or not, unless
                            ' BinCode is -1.
                            Store4 = -1
                            If Store4 <> RsItmLoc.Fields("BinCode").Value Then
                                CrDr(Store1) = RsItmLoc.Fields("BinName").Value
                                Store1 = Store1 + 1
                                If ReportFilters.Item(6) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    ' Because this layout writes totals on every listed row, an
                                    ' item with three listed batch rows in one bin adds that bin's
                                    ' tqty to this footer slot three times.
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                    CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                    Store1 = Store1 + 1
                                End If
                            Else
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                                If ReportFilters.Item(6) = "Y" Then
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                End If
                                If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                End If
                            End If
                        ElseIf ReportFilters.Item(4) = "Y" And ReportFilters.Item(14) = "N" Then

                            ' Store3 still holds the last listed row's MasterCode1 here. Whether
                            ' or not it matches, the Store2 test in the Else also sees a new item
                            ' on this path. The location and totals are therefore written either
                            ' way.
                            If Store3 <> RsItmLoc.Fields("Mastercode1").Value Then
                                If ReportFilters.Item(16) = "Y" Then
                                    CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                    Store1 = Store1 + 1
                                End If
                                ' This layout has no bin cell. After the optional location cell,
                                ' the totals follow at once.
                                If ReportFilters.Item(6) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                    CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                    Store1 = Store1 + 1
                                End If
                            Else
                                If Store2 <> RsItmLoc.Fields("Mastercode2").Value Then
                                    If ReportFilters.Item(16) = "Y" Then
                                        CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                        Store1 = Store1 + 1
                                    End If
                                Else
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                End If
                            End If
                        Else
                            ' Default layout, for example items 4 and 14 both "N". It writes the
                            ' location from MCName when item 16 is Y, then the totals, with no bin
                            ' cell, following the same path as the fixed-MasterCode1 layout.
                            If Store3 <> RsItmLoc.Fields("Mastercode1").Value Then
                                If ReportFilters.Item(16) = "Y" Then
                                    CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(6) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                    CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                    Store1 = Store1 + 1
                                End If
                            Else
                                If Store2 <> RsItmLoc.Fields("Mastercode2").Value Then
                                    If ReportFilters.Item(16) = "Y" Then
                                        CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                        Store1 = Store1 + 1
                                    End If
                                Else
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                End If
                            End If
                        End If

                        ' On every listed row the batch number follows the item-level block,
                        ' matching the Batch No header.
                        CrDr(Store1) = RsItmLoc.Fields("BatchNo").Value
                        Store1 = Store1 + 1

                        'Mfg. Date
                        If InventorySettings.udtInvBatchDet.MaintainManuFacturingDate Then
                            ' Both dates are formatted day-month-year, like the report date in
                            ' Lbl_Header5.
                            CrDr(Store1) = Format(RsItmLoc.Fields("mfgdated").Value, "dd-MM-yyyy")
                            Store1 = Store1 + 1
                        End If

                        'Exp. Date
                        If InventorySettings.udtInvBatchDet.MaintainExpDate Then
                            CrDr(Store1) = Format(RsItmLoc.Fields("expdated").Value, "dd-MM-yyyy")
                            Store1 = Store1 + 1
                        End If

                        ' Batch quantities are shown and totalled as magnitudes: an m1 of -5 shows
                        ' 5 and adds 5 to the footer, and an m1 of 3 shows 3. Zero cannot reach
                        ' this test for m1, since the visibility test needs m1 to be non-zero.
                        ' This cell uses GF2DBRND with 2 rather than FormatQty, unlike the total
                        ' cells.
                        If ReportFilters.Item(6) = "Y" Then
                            If RsItmLoc.Fields("m1").Value > 0 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("m1").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                ' CDbl converts both the string slot and the field value. The
                                ' footer adds the same magnitude the cell shows.
                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("m1").Value), 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("m1").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("m1").Value * -1), 2)
                                Store1 = Store1 + 1
                            End If
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' a1 and sq1 are not part of the visibility test, so they can be zero
                            ' here. A zero takes the Else arm, where multiplying by -1 leaves it
                            ' zero.
                            If RsItmLoc.Fields("a1").Value > 0 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("a1").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("a1").Value), 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("a1").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("a1").Value * -1), 2)
                                Store1 = Store1 + 1
                            End If
                        End If
                        If ReportFilters.Item(8) = "Y" Then
                            If RsItmLoc.Fields("sq1").Value > 0 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("sq1").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("sq1").Value), 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("sq1").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("sq1").Value * -1), 2)
                                Store1 = Store1 + 1
                            End If
                        End If
                        ' MRP is read under item 9 alone, the same flag that added mrp to the
                        ' query. ADO looks up fields by name without regard to case, so "MRP"
                        ' finds the mrp alias, just as "Iname" and "IName" find the same field.
                        If ReportFilters.Item(9) = "Y" Then
                            CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("MRP").Value, 2)
                            Store1 = Store1 + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            ' Same three-way test as the header: 1 writes SalePrice1, 2 writes the
                            ' first two, and anything else writes all three.
                            If InventorySettings.udtInvBatchDet.PriceFld = 1 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice1").Value, 2)
                                Store1 = Store1 + 1
                            ElseIf InventorySettings.udtInvBatchDet.PriceFld = 2 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice1").Value, 2)
                                Store1 = Store1 + 1
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice2").Value, 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice1").Value, 2)
                                Store1 = Store1 + 1
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice2").Value, 2)
                                Store1 = Store1 + 1
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice3").Value, 2)
                                Store1 = Store1 + 1
                            End If
                        End If

                        If ReportFilters.Item(12) = "Y" Then
                            ' n1 is null when the top 1 subquery finds no entry for this item,
                            ' MasterCode1 and batch, or finds a null narration. The cell is then
                            ' blank.
                            If IsDBNull(RsItmLoc.Fields("n1").Value) = False Then
                                CrDr(Store1) = RsItmLoc.Fields("n1").Value
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                            End If
                        End If

                        ' On this new-item path, amt is written and added to the footer with the
                        ' sign the query returns, in either arm of the CostValue1 test.
                        If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                            If CostValue1 > 0 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If
                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("amt").Value), 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If
                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("amt").Value), 2)
                                Store1 = Store1 + 1
                            End If
                        End If

                        ' MName is null when ManufactureName is null or has no master1 row. The
                        ' cell is then blank.
                        If ReportFilters.Item(13) = "Y" Then
                            If IsDBNull(RsItmLoc.Fields("MName").Value) = True Then
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = RsItmLoc.Fields("MName").Value
                                Store1 = Store1 + 1
                            End If
                        End If
                        ' Store2 has not yet been updated for this row. On this new-item path the
                        ' test is therefore true, and the supplier cell shows SName.
                        If Store2 <> RsItmLoc.Fields("Mastercode2").Value Then
                            If ReportFilters.Item(15) = "Y" Then
                                If IsDBNull(RsItmLoc.Fields("SName").Value) = False Then
                                    CrDr(Store1) = RsItmLoc.Fields("SName").Value
                                End If
                                Store1 = Store1 + 1
                            End If
                        Else
                            If ReportFilters.Item(15) = "Y" Then
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                            End If
                        End If

                        Store2 = RsItmLoc.Fields("Mastercode2").Value
                    Else
                        ' Repeat path: the row has the same item as the last listed row, so the
                        ' item name cell is blank. The layout branches below then use changes in
                        ' MasterCode1 and BinCode to decide which location, bin and total cells to
                        ' fill.
                        CrDr(Store1) = ""
                        Store1 = Store1 + 1
                        ' Store3 is not reset on this path. Item 4 "Y" limits all rows to one
                        ' MasterCode1, so Store3 matches and the Else below runs. That arm writes
                        ' an empty location slot, then the bin and totals only if BinCode differs
                        ' from the last listed row's.
                        If ReportFilters.Item(4) = "Y" And ReportFilters.Item(14) = "Y" Then
                            If Store3 <> RsItmLoc.Fields("Mastercode1").Value Then
                                If ReportFilters.Item(16) = "Y" Then
                                    CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                    Store1 = Store1 + 1
                                End If
                                Store4 = -1
                                If Store4 <> RsItmLoc.Fields("BinCode").Value Then
                                    CrDr(Store1) = RsItmLoc.Fields("BinName").Value
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                        Store1 = Store1 + 1
                                    End If
                                Else
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                End If
                            Else
                                ' Example: batches B1 and B2 of item 10, in the same MasterCode1
                                ' and both in bin 3, are listed one after the other. B1's row
                                ' shows the bin and totals, and B2's row gets blanks in those
                                ' cells.
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                                If Store4 <> RsItmLoc.Fields("BinCode").Value Then
                                    CrDr(Store1) = RsItmLoc.Fields("BinName").Value
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                        Store1 = Store1 + 1
                                    End If
                                Else
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                End If
                            End If
                        ElseIf ReportFilters.Item(4) = "N" And ReportFilters.Item(14) = "Y" Then
                            ' Store4 is set to -1 here too. In this layout the bin and totals
                            ' therefore repeat on every listed row of an item, each adding to the
                            ' footer again.
                            Store4 = -1
                            If Store4 <> RsItmLoc.Fields("BinCode").Value Then
                                CrDr(Store1) = RsItmLoc.Fields("BinName").Value
                                Store1 = Store1 + 1
                                If ReportFilters.Item(6) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                    CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                    Store1 = Store1 + 1
                                End If
                            Else
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                                If ReportFilters.Item(6) = "Y" Then
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                End If
                                If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                End If
                            End If
                        ElseIf ReportFilters.Item(4) = "Y" And ReportFilters.Item(14) = "N" Then
                            ' The outer WHERE keeps only the MasterCode1 from item 5, so Store3
                            ' always matches here. As the item matches too, the blank arm fills
                            ' this block on every repeat row.
                            If Store3 <> RsItmLoc.Fields("Mastercode1").Value Then
                                If ReportFilters.Item(16) = "Y" Then
                                    CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(6) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                    CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                    Store1 = Store1 + 1
                                End If
                            Else
                                If Store2 <> RsItmLoc.Fields("Mastercode2").Value Then
                                    If ReportFilters.Item(16) = "Y" Then
                                        CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                        Store1 = Store1 + 1
                                    End If
                                Else
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                End If
                            End If
                        Else
                            ' Default layout on a repeat row: the location and totals are written
                            ' again when MasterCode1 has changed since the last listed row, and
                            ' blanked when it has not.
                            If Store3 <> RsItmLoc.Fields("Mastercode1").Value Then
                                If ReportFilters.Item(16) = "Y" Then
                                    CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(6) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                    Store1 = Store1 + 1
                                End If
                                If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                    CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                        Throw_Total_Footer(Store1) = 0
                                    End If
                                    Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                    Store1 = Store1 + 1
                                End If
                            Else
                                If Store2 <> RsItmLoc.Fields("Mastercode2").Value Then
                                    If ReportFilters.Item(16) = "Y" Then
                                        CrDr(Store1) = RsItmLoc.Fields("MCName").Value
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty1").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty1").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = FormatQty(RsItmLoc.Fields("tqty2").Value, InventorySettings.QtyDecimal)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("tqty2").Value), 2)
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = GF2DBRND(CostValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                            Throw_Total_Footer(Store1) = 0
                                        End If
                                        Throw_Total_Footer(Store1) = GF2DBRND(Throw_Total_Footer(Store1) + CostValue, 2)
                                        Store1 = Store1 + 1
                                    End If
                                Else
                                    CrDr(Store1) = ""
                                    Store1 = Store1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(7) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If ReportFilters.Item(8) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                    If (ReportFilters.Item(6) = "Y" Or ReportFilters.Item(7) = "Y" Or ReportFilters.Item(8) = "Y") And ReportFilters.Item(11) = "Y" Then
                                        CrDr(Store1) = ""
                                        Store1 = Store1 + 1
                                    End If
                                End If
                            End If
                        End If

                        ' From here the repeat path writes the same cells as the new-item path.
                        ' Only the amount sign handling and the supplier outcome differ.
                        CrDr(Store1) = RsItmLoc.Fields("BatchNo").Value
                        Store1 = Store1 + 1

                        'Mfg. Date
                        If InventorySettings.udtInvBatchDet.MaintainManuFacturingDate Then
                            CrDr(Store1) = Format(RsItmLoc.Fields("mfgdated").Value, "dd-MM-yyyy")
                            Store1 = Store1 + 1
                        End If

                        'Exp. Date
                        If InventorySettings.udtInvBatchDet.MaintainExpDate Then
                            CrDr(Store1) = Format(RsItmLoc.Fields("expdated").Value, "dd-MM-yyyy")
                            Store1 = Store1 + 1
                        End If

                        If ReportFilters.Item(6) = "Y" Then
                            If RsItmLoc.Fields("m1").Value > 0 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("m1").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("m1").Value), 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("m1").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("m1").Value * -1), 2)
                                Store1 = Store1 + 1
                            End If
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If RsItmLoc.Fields("a1").Value > 0 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("a1").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("a1").Value), 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("a1").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("a1").Value * -1), 2)
                                Store1 = Store1 + 1
                            End If
                        End If
                        If ReportFilters.Item(8) = "Y" Then
                            If RsItmLoc.Fields("sq1").Value > 0 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("sq1").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("sq1").Value), 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("sq1").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If

                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("sq1").Value * -1), 2)
                                Store1 = Store1 + 1
                            End If
                        End If
                        If ReportFilters.Item(9) = "Y" Then
                            CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("MRP").Value, 2)
                            Store1 = Store1 + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            If InventorySettings.udtInvBatchDet.PriceFld = 1 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice1").Value, 2)
                                Store1 = Store1 + 1
                            ElseIf InventorySettings.udtInvBatchDet.PriceFld = 2 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice1").Value, 2)
                                Store1 = Store1 + 1
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice2").Value, 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice1").Value, 2)
                                Store1 = Store1 + 1
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice2").Value, 2)
                                Store1 = Store1 + 1
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("SalePrice3").Value, 2)
                                Store1 = Store1 + 1
                            End If
                        End If

                        If ReportFilters.Item(12) = "Y" Then
                            If IsDBNull(RsItmLoc.Fields("n1").Value) = False Then
                                CrDr(Store1) = RsItmLoc.Fields("n1").Value
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                            End If
                        End If

                        ' On the repeat path a negative amt is shown and totalled as its
                        ' magnitude, like the quantities: an amt of -120.5 shows 120.5.
                        If ReportFilters.Item(6) = "Y" And ReportFilters.Item(11) = "Y" Then
                            If RsItmLoc.Fields("amt").Value >= 0 Then
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If
                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("amt").Value), 2)
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = GF2DBRND(RsItmLoc.Fields("amt").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(Store1))) = 0 Then
                                    Throw_Total_Footer(Store1) = 0
                                End If
                                Throw_Total_Footer(Store1) = GF2DBRND(CDbl(Throw_Total_Footer(Store1)) + CDbl(RsItmLoc.Fields("amt").Value * -1), 2)
                                Store1 = Store1 + 1
                            End If
                        End If

                        If ReportFilters.Item(13) = "Y" Then
                            If IsDBNull(RsItmLoc.Fields("MName").Value) = True Then
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                            Else
                                CrDr(Store1) = RsItmLoc.Fields("MName").Value
                                Store1 = Store1 + 1
                            End If
                        End If
                        ' Store2 already equals this row's item code on the repeat path, so the
                        ' Else runs and the supplier cell is blank when item 15 is Y.
                        If Store2 <> RsItmLoc.Fields("Mastercode2").Value Then
                            If ReportFilters.Item(15) = "Y" Then
                                If IsDBNull(RsItmLoc.Fields("SName").Value) = False Then
                                    CrDr(Store1) = RsItmLoc.Fields("SName").Value
                                End If
                                Store1 = Store1 + 1
                            End If
                        Else
                            If ReportFilters.Item(15) = "Y" Then
                                CrDr(Store1) = ""
                                Store1 = Store1 + 1
                            End If
                        End If

                        Store2 = RsItmLoc.Fields("Mastercode2").Value
                    End If

                    ' Store2, Store3 and Store4 change only for listed rows. A row hidden by the
                    ' non-zero test never becomes the previous row that the next one is compared
                    ' with.
                    Store2 = RsItmLoc.Fields("Mastercode2").Value
                    Store3 = RsItmLoc.Fields("Mastercode1").Value
                    Store4 = RsItmLoc.Fields("BinCode").Value

                    ' The ListViewItem takes CrDr's first entry as its text and the rest as
                    ' subitems. Cell 0 appears under Item Name, and each later cell under the
                    ' column at its index.
                    objRow = New ListViewItem(CrDr)

                    'Add Date Criteria Also
                    objRow.Tag = "BatchRefDtl;" & Format(ReportVars.Comp_FYBegin, "dd-MM-yyyy") & ";" & ReportFilters.Item(0) & ";" & "Y" & ";" & RsItmLoc.Fields("IName").Value & ";" & RsItmLoc.Fields("MCName").Value & ";" & RsItmLoc.Fields("BatchNo").Value & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(10) & ";" & ReportFilters.Item(11) & ";" & ReportFilters.Item(12) & ";"
                    ' The Tag set just above is one semicolon-joined string: the BatchRefDtl
                    ' marker, then ReportVars.Comp_FYBegin formatted dd-MM-yyyy, then item 0 as
                    ' given, then "Y". The item name, MCName and batch number follow, and then
                    ' items 6 to 12. Each field ends with a semicolon, so a name that itself
                    ' contains a semicolon adds a field.
                    MastList.Items.Add(objRow)
                End If

                ' MoveNext sits outside the visibility test and runs for hidden and listed rows
                ' alike, so the loop always advances toward EOF.
                RsItmLoc.MoveNext()

            End While
        End If

        ' Runs after both paths: a finished or stopped build, and the abort branch at the top.
        ' reportAbort and tmpentercnt are True and the bar is hidden whenever the method returns
        ' normally.
        ReportVars.tmpentercnt = True
        ReportVars.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
