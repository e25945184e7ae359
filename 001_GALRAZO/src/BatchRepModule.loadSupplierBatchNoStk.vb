' Builds a supplier-wise batch stock listing in a ListView as of a report date, with item,
' main-company, bin, batch, quantity, price, narration, amount and manufacturer columns switched
' on by flags in ReportFilters and by inventory settings. The method clears the list and labels,
' then adds the columns. It writes the header captions and composes one SQL statement over
' BatchDetails whose correlated subqueries total quantities and value for each grouped batch. It
' then walks the recordset once, filling a fixed string array per row and adding quantity and
' amount figures into a footer array indexed by column. Three things must stay in step: the column
' list, the SQL aliases and the order the loop fills slots. State is shared with the caller
' through the ByRef controls, the ReportReload flag and AppGlobals.
Imports ADODB

Partial Public Class BatchRepModule
    ''' <summary>
    ''' Fills MastList as of ReportFilters(0), with one row per item, batch, supplier, location
    ''' and bin group. Quantity and amount totals are added into Throw_Total_Footer by column
    ''' index. ReportFilters positions: 0 date, 1-3 account mode, group and name, 4-6 item mode,
    ''' group and name, 7-8 MC flag and name, 9-16 column flags, 17 bin flag.
    ''' </summary>
    Public Sub loadSupplierBatchNoStk(ByRef LableHading As Label, _
                               ByRef PrgressBar As ProgressBar, _
                               ByRef MastList As ListView, _
                               ByRef ReportFilters As ArrayList, _
                               ByRef Throw_Total_Footer() As String, _
                               ByRef Lbl_Header2 As Label, _
                               ByRef Lbl_Header3 As Label, _
                               ByRef Lbl_Header4 As Label, _
                               ByRef Lbl_Header5 As Label, _
                               ByRef Lbl_Footer1 As Label, _
                               ByRef Lbl_Footer2 As Label, _
                               ByRef Lbl_Footer3 As Label, _
                               ByRef Lbl_Footer4 As Label, _
                               ByRef SelectedMaster() As String, _
                               ByRef RefreshReport As CheckBox, _
                               ByRef ReportReload As Boolean)
        Dim MasterNo As Long
        Dim pEntryNatureFilter As String


        Dim RepCol() As String
        Dim item As ListViewItem
        Dim SQLQuery As String
        Dim AccMastrec As Recordset
        Dim i As Integer
        ' These four hold the keys of the row written just before the current one: supplier, item,
        ' main company and bin. The loop compares the current row against them to decide which
        ' name columns are printed and which are left blank, and overwrites them after every row.
        Dim pmastercodeold As Integer
        Dim pmaincode As Integer
        Dim paccountcode As Integer
        Dim pbincodeold As Integer

        ' A second call made while RefreshReport is checked and ReportReload is already True
        ' rebuilds nothing. It only runs the same closing steps as a finished build. On any other
        ' call the report is rebuilt from scratch.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the flag here means that the next call skips the rebuild if the caller
            ' leaves RefreshReport checked and passes the flag back unchanged.
            ReportReload = True

            LableHading.Text = "Supplier Batch Number Stock"
            ' Columns.Add appends to the existing collection, so clearing items and columns first
            ' keeps a rebuild from doubling every header and from leaving rows of the previous run
            ' under the new layout.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The footer array is passed in here. The loop below adds to each footer entry and
            ' treats a blank entry as 0, so its totals start from whatever state this call leaves
            ' the array in.
            Call ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ''''''To Avoide Return Adjust Entry
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                ' The text is appended right after an alias and a dot in every subquery, as in
                ' "s4." & filter, so it qualifies vchtype there. It is also used unqualified in
                ' the outer WHERE. The two lists differ only in 39, which is kept out of the
                ' report unless the job-work transfer setting is on.
                pEntryNatureFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                pEntryNatureFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If


            ' Columns are added in the order the loop fills RepCol: supplier, item, location, bin,
            ' batch, quantities, MRP, sale prices, narration, amount, manufacturer. Adding,
            ' removing or moving a column here needs the matching change in the loop and in the
            ' subquery that feeds it. The footer indexes shift along with it.
            ' Without bins in the company the bin flag is off for the sums and the rows too.
            If InventorySettings.EnableBin = False Then ReportFilters(17) = "N"
            ' The header order here is the slot order of RepCol in the loop: supplier at 0, item
            ' at 1, location at 2, then bin at 3 when bins are shown, so batch falls at 4 with
            ' bins and at 3 without.
            With MastList
                .Columns.Add("Supplier Name", 150, HorizontalAlignment.Left)
                .Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                .Columns.Add("Location", 100, HorizontalAlignment.Left)
                ' ReportFilters(17) has already been forced to "N" when the company has no bins.
                ' The EnableBin test therefore agrees with it, and only the flag decides both here
                ' and in the loop.
                If InventorySettings.EnableBin = True And ReportFilters(17) = "Y" Then
                    .Columns.Add("Bin Name", 100, HorizontalAlignment.Left)
                End If
                .Columns.Add("Batch No", 100, HorizontalAlignment.Left)
                ' The three quantity columns follow the batch column in the fixed order main, alt,
                ' sub. Each one takes a slot only when its own flag is "Y". The loop advances its
                ' index the same way, so a hidden column never leaves a gap.
                If ReportFilters(9) = "Y" Then
                    .Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(10) = "Y" Then
                    .Columns.Add("Alt. Qty", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(11) = "Y" Then
                    .Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then
                    ' The MRP column needs both the flag and MaintainMRP, and the loop reads the
                    ' mrp alias under the same pair. The query fetches mrp whenever the flag alone
                    ' is set, so with the setting off the value is fetched but not shown.
                    If InventorySettings.udtInvBatchDet.MaintainMRP = True Then
                        .Columns.Add("MRP", 100, HorizontalAlignment.Right)
                    End If
                End If
                If ReportFilters(13) = "Y" Then
                    ' PriceFld 1 gives one sale-price column and 2 gives two. Any other value, 0
                    ' included, gives all three. The captions come from the batch settings, and
                    ' the loop reads SalePrice1 to SalePrice3 using this same mapping.
                    If InventorySettings.udtInvBatchDet.PriceFld = 1 Then
                        .Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 100, HorizontalAlignment.Right)
                    Else
                        If InventorySettings.udtInvBatchDet.PriceFld = 2 Then
                            .Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 100, HorizontalAlignment.Right)
                            .Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName2, 100, HorizontalAlignment.Right)
                        Else
                            .Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName1, 100, HorizontalAlignment.Right)
                            .Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName2, 100, HorizontalAlignment.Right)
                            .Columns.Add(InventorySettings.udtInvBatchDet.BatchSalePriceName3, 100, HorizontalAlignment.Right)
                        End If
                    End If
                End If
                ' Narration needs both the flag and MaintainNarration. It sits after the prices
                ' and before Amount, which is the order the loop writes them in.
                If ReportFilters(15) = "Y" And InventorySettings.udtInvBatchDet.MaintainNarration = True Then
                    .Columns.Add("Narration", 100, HorizontalAlignment.Left)
                End If
                ' Amount depends on the main-quantity flag as well as its own, because the amt
                ' subquery is only added to the SQL under that same pair. Showing the column under
                ' flag 14 alone would have the loop read an alias the query never produced.
                If ReportFilters(9) = "Y" And ReportFilters(14) = "Y" Then
                    .Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                ' The manufacturer column is the last one. Its header width of 150 matches the
                ' supplier column rather than the 100 used by the other optional columns.
                If ReportFilters(16) = "Y" And InventorySettings.udtInvBatchDet.MaintainManufactureName = True Then
                    .Columns.Add("Manufacture Name", 150, HorizontalAlignment.Left)
                End If
                .View = View.Details
                .GridLines = True
                .FullRowSelect = True
            End With

            Call ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters(4) selects the item scope. The ONE and CATEGORY captions both read the
            ' name from position 6, the same value the item filter further down looks up with
            ' different master types. A value matching none of these leaves the label as cleared.
            If ReportFilters(4) = "ALL" Then
                Lbl_Header4.Text = "All Items "
            ElseIf ReportFilters(4) = "GROUP" Then
                Lbl_Header4.Text = "Items Group : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(6)
            ElseIf ReportFilters(4) = "SELECTED" Then
                Lbl_Header4.Text = "Selected Item"
            ElseIf ReportFilters(4) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(6)
            End If

            ' The account caption uses position 2 for a group name and position 3 for both a
            ' single account and a category, mirroring which positions the supplier filter in the
            ' SQL reads.
            If ReportFilters(1) = "ALL" Then
                Lbl_Header2.Text = "All Accounts "
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header2.Text = "Accounts Group : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Accounts"
            ElseIf ReportFilters(1) = "CATEGORY" Then
                Lbl_Header2.Text = "Accounts Category : " & ReportFilters(3)
            End If

            ' With the main-company flag set, the same label is overwritten, so the account-scope
            ' caption written just above is replaced by the company name rather than shown next to
            ' it.
            If ReportFilters(7) = "Y" Then
                Lbl_Header2.Text = "MC Name : " & ReportFilters(8)
            End If

            ' CDate parses the filter text using the current culture, and the result is shown as
            ' day-month-year whatever format the text arrived in. The same parsed date bounds
            ' every dated condition in the SQL.
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy")

            ' ReDim with 36 gives slots 0 to 36. The widest layout uses 15 columns: supplier,
            ' item, location, bin, batch, three quantities, MRP, three prices, narration, amount
            ' and manufacturer. The per-row reset of slots 0 to 14 therefore covers every slot a
            ' row can fill.
            ReDim RepCol(36)

            Call InitArray("SupplierBatchNoStk", MastList)

            ' isnull maps a missing supplier to -1 so the loop can compare the field as a number.
            ' A -1 routes the row to the "Undefined Supplier" output and also becomes the
            ' previous-supplier key for the next row.
            SQLQuery = "Select BatchNo,MasterCode1,ManufactureName,isnull(SupplierName,-1) as SupplierName,BinCode,"


            ' MCName is the master name of MasterCode1, and the loop writes it into the slot under
            ' the Location header. n1 takes one narration, using TOP 1 with no ORDER BY, from
            ' entries with the same item, main company and batch whose mainprice is positive.
            ' Supplier and bin are not matched.
            SQLQuery += " (select name from master1 where code=b2.MasterCode1) as MCName, MasterCode2,(select top 1 narration  from batchdetails where mastercode2=b2.MasterCode2 and mastercode1 = b2.MasterCode1 and batchno =b2.batchno  and mainprice>0) as n1,  "
            SQLQuery += " (select name from master1 where code=b2.MasterCode2) as Iname,    "

            SQLQuery += "(select name from master1 where code=b2.ManufactureName) as MName,"



            ' SName and BinName are looked up per grouped row from master1 by code. A code with no
            ' master1 row gives NULL for the name, while SupplierName itself was already mapped to
            ' -1 above.
            SQLQuery += "(select name from master1 where code=b2.SupplierName) as SName,"
            SQLQuery += "(select name from master1 as m2 where m2.code=b2.BinCode) as BinName"

            ' Four shapes of the total subqueries follow, chosen by the main-company flag (7) and
            ' the bin flag (17). Every shape matches item, batch and supplier. They differ in
            ' whether MasterCode1 is pinned to the chosen company, taken from the row, or left
            ' out, and in whether BinCode must match.
            If ReportFilters(7) = "Y" And ReportFilters(17) = "Y" Then
                If ReportFilters(9) = "Y" Then
                    ' The company code is resolved from its name with MasterName2Code and pasted
                    ' in as a literal. The supplier test reads as equal-or-both-null because SQL
                    ' gives AND priority over OR. The bare vchcode binds to s4, the innermost
                    ' table that has the column.
                    SQLQuery += ",(select sum(mainqty) from BatchDetails as s4 where s4." & pEntryNatureFilter & " and s4.mastercode2=b2.mastercode2 and (s4.SupplierName=b2.SupplierName or s4.SupplierName is null and b2.SupplierName is null) and s4.mastercode1=" & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0) & " and s4.BinCode=b2.BinCode and s4.batchno=b2.batchno " & _
                                "and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    ' "<=" keeps entries dated on the report day itself, so the sums are the
                    ' balances at the close of that day.
                    SQLQuery += " and s4.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as m1"
                End If
                ' amt sums v1 under exactly the same keys as the main quantity. The loop reads it
                ' only under flags 9 and 14, the same condition that adds the Amount column.
                If ReportFilters(9) = "Y" And ReportFilters(14) = "Y" Then
                    SQLQuery += ",(select sum(v1) from BatchDetails as s7 where s7." & pEntryNatureFilter & " and s7.mastercode2=b2.mastercode2  and (s7.SupplierName=b2.SupplierName or s7.SupplierName is null and b2.SupplierName is null) and s7.mastercode1=" & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0) & " and s7.BinCode=b2.BinCode and s7.batchno=b2.batchno " & _
                                "and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    SQLQuery += " and s7.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as amt"
                End If
                If ReportFilters(10) = "Y" Then
                    SQLQuery += ",(select sum(altqty) from BatchDetails as s5 where s5." & pEntryNatureFilter & " and s5.mastercode2=b2.mastercode2 and (s5.SupplierName=b2.SupplierName or s5.SupplierName is null and b2.SupplierName is null)  and s5.mastercode1=" & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0) & " and s5.BinCode=b2.BinCode and s5.batchno=b2.batchno " & _
                                "and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s5.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as a1"
                End If
                If ReportFilters(11) = "Y" Then
                    SQLQuery += ",(select sum(subqty) from BatchDetails as s6 where s6." & pEntryNatureFilter & " and s6.mastercode2=b2.mastercode2 and (s6.SupplierName=b2.SupplierName or s6.SupplierName is null and b2.SupplierName is null)  and s6.mastercode1=" & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0) & " and s6.BinCode=b2.BinCode and s6.batchno=b2.batchno " & _
                                "and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s6.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as sq1"
                End If
            ElseIf ReportFilters(7) = "N" And ReportFilters(17) = "Y" Then
                If ReportFilters(9) = "Y" Then
                    SQLQuery += ",(select sum(mainqty) from BatchDetails as s4 where s4." & pEntryNatureFilter & " and s4.mastercode2=b2.mastercode2 and (s4.SupplierName=b2.SupplierName or s4.SupplierName is null and b2.SupplierName is null) and s4.BinCode=b2.BinCode and s4.batchno=b2.batchno " & _
                     " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s4.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += " ) as m1"
                End If
                If ReportFilters(9) = "Y" And ReportFilters(14) = "Y" Then
                    SQLQuery += ",(select sum(v1) from BatchDetails as s7 where s7." & pEntryNatureFilter & " and s7.mastercode2=b2.mastercode2  and (s7.SupplierName=b2.SupplierName or s7.SupplierName is null and b2.SupplierName is null) and s7.BinCode=b2.BinCode and s7.batchno=b2.batchno " & _
                                    " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s7.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += " ) as amt"
                End If
                If ReportFilters(10) = "Y" Then
                    SQLQuery += ",(select sum(altqty) from BatchDetails as s5 where s5." & pEntryNatureFilter & " and s5.mastercode2=b2.mastercode2 and (s5.SupplierName=b2.SupplierName or s5.SupplierName is null and b2.SupplierName is null) and s5.BinCode=b2.BinCode and s5.batchno=b2.batchno " & _
                          " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s5.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as a1"
                End If
                If ReportFilters(11) = "Y" Then
                    SQLQuery += ",(select sum(subqty) from BatchDetails as s6 where s6." & pEntryNatureFilter & " and s6.mastercode2=b2.mastercode2 and (s6.SupplierName=b2.SupplierName or s6.SupplierName is null and b2.SupplierName is null) and s6.BinCode=b2.BinCode and s6.batchno=b2.batchno " & _
                                " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s6.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as sq1"
                End If
            ElseIf ReportFilters(7) = "Y" And ReportFilters(17) = "N" Then
                If ReportFilters(9) = "Y" Then
                    SQLQuery += ",(select sum(mainqty) from BatchDetails as s4 where s4." & pEntryNatureFilter & " and s4.mastercode2=b2.mastercode2 and (s4.SupplierName=b2.SupplierName or s4.SupplierName is null and b2.SupplierName is null) and s4.mastercode1=" & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0) & " and s4.batchno=b2.batchno " & _
            " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s4.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as m1"
                End If
                If ReportFilters(9) = "Y" And ReportFilters(14) = "Y" Then
                    SQLQuery += ",(select sum(v1) from BatchDetails as s7 where s7." & pEntryNatureFilter & " and s7.mastercode2=b2.mastercode2  and (s7.SupplierName=b2.SupplierName or s7.SupplierName is null and b2.SupplierName is null) and s7.mastercode1=" & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0) & " and s7.batchno=b2.batchno " & _
                          " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s7.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as amt"
                End If
                If ReportFilters(10) = "Y" Then
                    SQLQuery += ",(select sum(altqty) from BatchDetails as s5 where s5." & pEntryNatureFilter & " and s5.mastercode2=b2.mastercode2 and (s5.SupplierName=b2.SupplierName or s5.SupplierName is null and b2.SupplierName is null)  and s5.mastercode1=" & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0) & " and s5.batchno=b2.batchno " & _
                                " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s5.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += " ) as a1"
                End If
                If ReportFilters(11) = "Y" Then
                    SQLQuery += ",(select sum(subqty) from BatchDetails as s6 where s6." & pEntryNatureFilter & " and s6.mastercode2=b2.mastercode2 and (s6.SupplierName=b2.SupplierName or s6.SupplierName is null and b2.SupplierName is null)  and s6.mastercode1=" & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0) & " and s6.batchno=b2.batchno " & _
                        " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s6.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as sq1"
                End If
            Else
                If ReportFilters(9) = "Y" Then
                    SQLQuery += ",(select sum(mainqty) from BatchDetails as s4 where s4." & pEntryNatureFilter & " and s4.mastercode2=b2.mastercode2 and s4.mastercode1=b2.mastercode1 and (s4.SupplierName=b2.SupplierName or s4.SupplierName is null and b2.SupplierName is null) and s4.batchno=b2.batchno " & _
                    " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += "and s4.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as m1"
                End If
                If ReportFilters(9) = "Y" And ReportFilters(14) = "Y" Then
                    SQLQuery += ",(select sum(v1) from BatchDetails as s7 where s7." & pEntryNatureFilter & " and s7.mastercode2=b2.mastercode2 and s7.mastercode1=b2.mastercode1 and (s7.SupplierName=b2.SupplierName or s7.SupplierName is null and b2.SupplierName is null) and s7.batchno=b2.batchno " & _
                                " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s7.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += " ) as amt"
                End If
                If ReportFilters(10) = "Y" Then
                    SQLQuery += ",(select sum(altqty) from BatchDetails as s5 where s5." & pEntryNatureFilter & " and s5.mastercode2=b2.mastercode2 and s5.mastercode1=b2.mastercode1 and (s5.SupplierName=b2.SupplierName or s5.SupplierName is null and b2.SupplierName is null) and s5.batchno=b2.batchno " & _
                      " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s5.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as a1"
                End If
                If ReportFilters(11) = "Y" Then
                    SQLQuery += ",(select sum(subqty) from BatchDetails as s6 where s6." & pEntryNatureFilter & " and s6.mastercode2=b2.mastercode2 and s6.mastercode1=b2.mastercode1 and (s6.SupplierName=b2.SupplierName or s6.SupplierName is null and b2.SupplierName is null) and s6.batchno=b2.batchno " & _
                            " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    SQLQuery += " and s6.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                    SQLQuery += ") as sq1"
                End If
            End If

            If ReportFilters(12) = "Y" Then
                ' The MRP is a single value picked with TOP 1 and no ORDER BY from entries
                ' matching item, main company and batch. Supplier and bin are not part of the
                ' match, so rows differing only in supplier or bin read from the same set of
                ' entries.
                SQLQuery += ",(select top 1 mrp from BatchDetails as s6 where s6." & pEntryNatureFilter & " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno " & _
                          " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                SQLQuery += " and s6.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                SQLQuery += ") as mrp"
            End If

            If ReportFilters(13) = "Y" Then
                ' All three sale prices are fetched whenever flag 13 is set, whatever PriceFld
                ' says. The loop then reads only the first one, the first two, or all three,
                ' according to PriceFld.
                SQLQuery += ",(select top 1 SalePrice1 from BatchDetails as s6 where s6." & pEntryNatureFilter & " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno " & _
                          " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                SQLQuery += " and s6.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                SQLQuery += ") as SalePrice1"
                SQLQuery += ",(select top 1 SalePrice2 from BatchDetails as s6 where s6." & pEntryNatureFilter & " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno " & _
                          " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                SQLQuery += " and s6.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                SQLQuery += ") as SalePrice2"
                SQLQuery += ",(select top 1 SalePrice3 from BatchDetails as s6 where s6." & pEntryNatureFilter & " and s6.mastercode2=b2.mastercode2  and s6.mastercode1=b2.mastercode1 and s6.batchno=b2.batchno " & _
                        " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                SQLQuery += " and s6.dated <=" & ConvDateForSql(CDate(ReportFilters(0)), 0, False)
                SQLQuery += ") as SalePrice3 "
            End If

            ' b2 is the alias that every correlated subquery above refers back to. Renaming it
            ' means changing every b2 reference in those strings too.
            SQLQuery += " from BatchDetails  as b2 "

            ' The outer WHERE applies the same voucher-type list and voucher exclusion as the
            ' subqueries. A batch whose only entries are excluded therefore gives no row at all,
            ' rather than a row with zero totals.
            SQLQuery += " where " & pEntryNatureFilter & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "

            ' The outer rows are limited to entries dated on or before the report date. A batch
            ' first booked after that date does not appear.
            SQLQuery += " and dated <= " & ConvDateForSql(CDate(ReportFilters(0)), 0, False) & " "


            ''''''''''For Main Company Filter''''''''''''
            If ReportFilters(7) = "Y" Then
                ' This restricts the grouped rows themselves to the chosen company. In the
                ' filtered shapes, the subqueries pin the same company code independently.
                SQLQuery += " and MasterCode1= " & AppGlobals.MasterName2Code(ReportFilters(8), 11, 0)
            End If

            ''''''''''''For Items Filtering '''''''''''
            If ReportFilters(4) = "ALL" Then
                ' ALL adds nothing, so every item passing the date and voucher conditions is kept.
                SQLQuery += ""
            ElseIf ReportFilters(4) = "GROUP" Then
                ' The "-1" is written right after the text returned by ADOGetGroupList and closes
                ' the IN list. The list is never empty, even when that text is.
                SQLQuery += " and  mastercode2 in (select code from master1 where parentgrp in (" & ADOGetGroupList(ReportFilters(5)) & "-1))"
            ElseIf ReportFilters(4) = "ONE" Then
                ' ONE resolves the item name to its code with MasterName2Code and compares
                ' directly, so an unknown name filters on whatever code that call returns.
                SQLQuery += " and mastercode2 = " & AppGlobals.MasterName2Code(ReportFilters(6), 6, 0) & " "
            ElseIf ReportFilters(4) = "SELECTED" Then
                ' TempSelectedItem is pasted into the IN list as given, so it must already be
                ' comma-separated codes. Every non-empty value of it adds a condition here.
                SQLQuery += " and mastercode2 in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(4) = "CATEGORY" Then
                ' CATEGORY keeps items listed in mastercategory under the category code looked up
                ' from the name at position 6.
                SQLQuery += " and mastercode2 in (select mastercode from mastercategory where  catecode = " & AppGlobals.MasterName2Code(ReportFilters(6), 121, 0) & ")"
            End If

            '''''''''''''''''For Accounts Filtering ''''''''''''''''
            If ReportFilters(1) = "ONE" Then
                ' Doubling single quotes lets a name containing an apostrophe match as a literal.
                ' Both the name and the alias columns are tried, and only masters with mastertype
                ' 2 are eligible.
                SQLQuery += " and  suppliername in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "')) "
            ElseIf ReportFilters(1) = "GROUP" Then
                ' As with the item groups, the trailing "-1" completes the IN list after the codes
                ' returned by AccountsGroupListByQuery.
                SQLQuery += " and  suppliername in (select code from master1 where mastertype=2 and parentgrp in (" & AccountsGroupListByQuery(ReportFilters(2), False) & " -1 )) "
            ElseIf ReportFilters(1) = "SELECTED" Then
                ' TempSelectedAccount is inserted as raw text inside the IN list and must hold
                ' codes separated by commas.
                SQLQuery += " and  suppliername in (" & AppGlobals.TempSelectedAccount & ") "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                ' An account mode of ALL, or any value not handled here, adds no supplier
                ' condition. Supplier-less rows are only kept in that case, because "in" never
                ' matches a NULL SupplierName.
                SQLQuery += " and  suppliername in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterName2Code(ReportFilters(3), 101, 0) & ")"
            End If


            ' vchcode and vchtype are not in the GROUP BY, so a batch that appears in three
            ' vouchers gives one row carrying the batch balance as of the report date. There is no
            ' ORDER BY, and the blanking of repeated names in the loop compares each row only with
            ' the one before it.
            SQLQuery += " group by Mastercode2,batchno,MasterCode1,BinCode,ManufactureName,SupplierName,BinCode"
            AccMastrec = New Recordset
            ' The Recordset created just before is replaced by the one RunSqlQueryReturn returns.
            ' That returned one is read and closed below.
            AccMastrec = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)
            ' MasterNo counts rows from 1, so the progress reaches 100 on the last row. With 4
            ' rows the bar shows 25, 50, 75 and 100.
            MasterNo = 1
            i = 1
            ' Previous-row keys are seeded so the first row always counts as a change. Supplier 0
            ' differs from any real code and from the -1 of a missing supplier, so the first row
            ' prints its supplier or "Undefined Supplier", its item and its company name.
            pmastercodeold = 0
            paccountcode = 0
            pmaincode = -1
            pbincodeold = -1
            ' An empty result starts at EOF, so the loop body, and the division by RecordCount
            ' inside it, never runs. The list then keeps only its headers.
            While AccMastrec.EOF = False
                PrgressBar.Value = MasterNo / AccMastrec.RecordCount * 100 : MasterNo = MasterNo + 1
                ' Only slots 0 to 14 are reset, which is the widest row. Any slot the branches
                ' below skip is left blank rather than carrying over text from the previous row.
                RepCol(0) = ""
                RepCol(1) = ""
                RepCol(2) = ""
                RepCol(3) = ""
                RepCol(4) = ""
                RepCol(5) = ""
                RepCol(6) = ""
                RepCol(7) = ""
                RepCol(8) = ""
                RepCol(9) = ""
                RepCol(10) = ""
                RepCol(11) = ""
                RepCol(12) = ""
                RepCol(13) = ""
                RepCol(14) = ""
                ' The index starts at 1 because slot 0, the supplier, is always written directly
                ' by index. Every later column is written at i and then i is advanced.
                i = 1

                ' A NULL supplier, read as -1, is routed to the "Undefined Supplier" branch.
                If AccMastrec!SupplierName.Value <> -1 Then
                    ' This branch handles rows with a real supplier. The comparison with the
                    ' previous row's supplier decides whether the supplier and item names are
                    ' printed or left blank.
                    If (paccountcode <> AccMastrec!SupplierName.Value) Then
                        ' Both halves of the Or share the supplier test and differ only in
                        ' comparing the item with the previous item, so the whole condition
                        ' reduces to "the supplier differs from the previous row's". The same
                        ' reduction holds for the company tests below.
                        If (paccountcode <> AccMastrec!SupplierName.Value And pmastercodeold = AccMastrec!Mastercode2.Value) Or _
                        (paccountcode <> AccMastrec!SupplierName.Value And pmastercodeold <> AccMastrec!Mastercode2.Value) Then
                            ' On a supplier change the row carries the supplier name in slot 0 and
                            ' the item name in slot 1, starting a visible group for that supplier.
                            RepCol(0) = AccMastrec!Sname.Value

                            RepCol(i) = AccMastrec!Iname.Value ' -----------Item Name
                            i = i + 1
                            ' With company and bin both on, pmaincode is reset to -1 before the
                            ' test, so the test reduces to the supplier change already known here.
                            ' The company name goes to slot 2. Resetting pbincodeold to -1 makes
                            ' the bin name show unless the bin code is itself -1.
                            If ReportFilters(7) = "Y" And ReportFilters(17) = "Y" Then
                                pmaincode = -1
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                    pbincodeold = -1

                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                End If
                            ElseIf ReportFilters(7) = "N" And ReportFilters(17) = "Y" Then
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                    (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                End If
                            ElseIf ReportFilters(7) = "Y" And ReportFilters(17) = "N" Then
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                          (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If


                            Else
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                           (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1

                                End If

                            End If


                        Else
                            If paccountcode <> AccMastrec!SupplierName.Value Then
                                RepCol(0) = AccMastrec!Sname.Value
                            Else
                                RepCol(0) = ""
                            End If

                            RepCol(i) = ""
                            i = i + 1
                            If ReportFilters(7) = "Y" And ReportFilters(17) = "Y" Then
                                pmaincode = -1
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                    pbincodeold = -1

                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                End If
                            ElseIf ReportFilters(7) = "N" And ReportFilters(17) = "Y" Then
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                    (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                End If
                            ElseIf ReportFilters(7) = "Y" And ReportFilters(17) = "N" Then
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                          (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If


                            Else
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                           (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1

                                End If

                            End If


                        End If
                    Else
                        If (paccountcode <> AccMastrec!SupplierName.Value And pmastercodeold = AccMastrec!Mastercode2.Value) Or _
                   (paccountcode <> AccMastrec!SupplierName.Value And pmastercodeold <> AccMastrec!Mastercode2.Value) Then
                            RepCol(0) = AccMastrec!Sname.Value
                            RepCol(i) = AccMastrec!Iname.Value ' -----------Item Name
                            i = i + 1
                            If ReportFilters(7) = "Y" And ReportFilters(17) = "Y" Then
                                pmaincode = -1
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                    pbincodeold = -1

                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                End If
                            ElseIf ReportFilters(7) = "N" And ReportFilters(17) = "Y" Then
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                    (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                End If
                            ElseIf ReportFilters(7) = "Y" And ReportFilters(17) = "N" Then
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                          (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If


                            Else
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                           (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1

                                End If

                            End If

                        Else
                            ' This is the path for a row whose supplier equals the previous row's.
                            ' Slot 0 ends up blank, and the item cell is written blank even when
                            ' the item itself differs from the previous row's.
                            If paccountcode <> AccMastrec!SupplierName.Value Then
                                RepCol(0) = AccMastrec!Sname.Value
                            Else
                                RepCol(0) = ""
                            End If

                            RepCol(i) = ""
                            i = i + 1
                            ' With the supplier unchanged, the company test is false, so the
                            ' Location cell is blank. The bin name appears only when the bin
                            ' differs from the previous row's. For bins 5, 5, 7 after a first row
                            ' at bin 5, the cells read blank, blank, then the name of bin 7.
                            If ReportFilters(7) = "Y" And ReportFilters(17) = "Y" Then
                                pmaincode = -1
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                    pbincodeold = -1

                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                End If
                            ElseIf ReportFilters(7) = "N" And ReportFilters(17) = "Y" Then
                                ' Without the company filter the outcome is the same for a
                                ' continuing supplier: the company cell is blank, and the bin name
                                ' is printed only when the bin code changes from one row to the
                                ' next.
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                    (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                    If (pbincodeold <> AccMastrec!bincode.Value) Then
                                        RepCol(i) = AccMastrec!BinName.Value
                                        i = i + 1
                                    Else
                                        RepCol(i) = ""
                                        i = i + 1
                                    End If
                                End If
                            ElseIf ReportFilters(7) = "Y" And ReportFilters(17) = "N" Then
                                ' With bins off, a continuing-supplier row fills only the blank
                                ' company slot before the batch number.
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                          (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If


                            Else
                                If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                           (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                    RepCol(i) = AccMastrec!MCName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1

                                End If

                            End If
                        End If
                    End If
                Else

                    ' Rows with no supplier arrive with -1. The test reduces to the previous
                    ' supplier not being -1, so only the first of a run of supplier-less rows
                    ' prints the label, item and company.
                    If (paccountcode <> AccMastrec!SupplierName.Value And pmastercodeold = AccMastrec!Mastercode2.Value) Or _
                                     (paccountcode <> AccMastrec!SupplierName.Value And pmastercodeold <> AccMastrec!Mastercode2.Value) Then
                        RepCol(0) = "Undefined Supplier"
                        RepCol(i) = AccMastrec!Iname.Value ' -----------Item Name
                        i = i + 1
                        If ReportFilters(7) = "Y" And ReportFilters(17) = "Y" Then
                            pmaincode = -1
                            If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                            (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                RepCol(i) = AccMastrec!MCName.Value
                                i = i + 1
                                pbincodeold = -1

                                If (pbincodeold <> AccMastrec!bincode.Value) Then
                                    RepCol(i) = AccMastrec!BinName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If
                            Else
                                RepCol(i) = ""
                                i = i + 1
                                If (pbincodeold <> AccMastrec!bincode.Value) Then
                                    RepCol(i) = AccMastrec!BinName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If
                            End If
                        ElseIf ReportFilters(7) = "N" And ReportFilters(17) = "Y" Then
                            If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                RepCol(i) = AccMastrec!MCName.Value
                                i = i + 1
                                If (pbincodeold <> AccMastrec!bincode.Value) Then
                                    RepCol(i) = AccMastrec!BinName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If
                            Else
                                RepCol(i) = ""
                                i = i + 1
                                If (pbincodeold <> AccMastrec!bincode.Value) Then
                                    RepCol(i) = AccMastrec!BinName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If
                            End If
                        ElseIf ReportFilters(7) = "Y" And ReportFilters(17) = "N" Then
                            If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                      (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                RepCol(i) = AccMastrec!MCName.Value
                                i = i + 1
                            Else
                                RepCol(i) = ""
                                i = i + 1
                            End If


                        Else
                            If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                       (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                RepCol(i) = AccMastrec!MCName.Value
                                i = i + 1
                            Else
                                RepCol(i) = ""
                                i = i + 1

                            End If

                        End If
                    Else
                        ' Later rows in a run of supplier-less rows leave the supplier and item
                        ' blank. The company and bin cells follow the same change rules as for a
                        ' continuing real supplier.
                        RepCol(0) = ""
                        RepCol(i) = "" ' -----------Item Name
                        i = i + 1
                        ' pmaincode is reset to -1 here, as in the other company-and-bin branches.
                        ' Because the previous supplier is also -1, the company test is false and
                        ' the company cell stays blank.
                        If ReportFilters(7) = "Y" And ReportFilters(17) = "Y" Then
                            pmaincode = -1
                            If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                            (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                RepCol(i) = AccMastrec!MCName.Value
                                i = i + 1
                                pbincodeold = -1

                                If (pbincodeold <> AccMastrec!bincode.Value) Then
                                    RepCol(i) = AccMastrec!BinName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If
                            Else
                                RepCol(i) = ""
                                i = i + 1
                                If (pbincodeold <> AccMastrec!bincode.Value) Then
                                    RepCol(i) = AccMastrec!BinName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If
                            End If
                        ElseIf ReportFilters(7) = "N" And ReportFilters(17) = "Y" Then
                            If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                RepCol(i) = AccMastrec!MCName.Value
                                i = i + 1
                                If (pbincodeold <> AccMastrec!bincode.Value) Then
                                    RepCol(i) = AccMastrec!BinName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If
                            Else
                                RepCol(i) = ""
                                i = i + 1
                                If (pbincodeold <> AccMastrec!bincode.Value) Then
                                    RepCol(i) = AccMastrec!BinName.Value
                                    i = i + 1
                                Else
                                    RepCol(i) = ""
                                    i = i + 1
                                End If
                            End If
                        ElseIf ReportFilters(7) = "Y" And ReportFilters(17) = "N" Then
                            If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                      (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                RepCol(i) = AccMastrec!MCName.Value
                                i = i + 1
                            Else
                                RepCol(i) = ""
                                i = i + 1
                            End If


                        Else
                            If (paccountcode <> AccMastrec!SupplierName.Value And pmaincode = AccMastrec!Mastercode1.Value) Or _
                                       (paccountcode <> AccMastrec!SupplierName.Value And pmaincode <> AccMastrec!Mastercode1.Value) Then
                                RepCol(i) = AccMastrec!MCName.Value
                                i = i + 1
                            Else
                                RepCol(i) = ""
                                i = i + 1

                            End If
                        End If

                    End If


                End If

                ' The keys are saved only after every comparison for this row is done. Saving them
                ' earlier would make each row compare against itself and blank all its names.
                paccountcode = AccMastrec!SupplierName.Value
                pmastercodeold = AccMastrec!Mastercode2.Value
                pmaincode = AccMastrec!Mastercode1.Value
                pbincodeold = AccMastrec!bincode.Value
                ' The batch number is written on every row, whatever was blanked before it. It is
                ' the one name column that always identifies the row.
                RepCol(i) = AccMastrec!BatchNo.Value '------ Item BatchNo
                i = i + 1

                ' A positive total is shown and summed as it is. Zero, negative or other
                ' non-positive values go through the Else, which flips the sign, so a balance of
                ' -3.5 displays and adds 3.5, the same as +3.5.
                If ReportFilters(9) = "Y" Then 'Mainqty
                    If AccMastrec!m1.Value > 0 Then
                        RepCol(i) = Val2Str(AccMastrec!m1.Value, 2)
                        ' The footer entry shares the column index i, so it totals exactly the
                        ' column being filled. A blank entry is seeded with 0 so that CDbl can
                        ' parse it on the first addition.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        ' The running total is kept as text. It is parsed with CDbl, added to, and
                        ' turned back into text through Val2Str with 2 on every row.
                        Throw_Total_Footer(i) = Val2Str(CDbl(Throw_Total_Footer(i)) + CDbl(AccMastrec!m1.Value), 2)
                        i = i + 1

                    Else
                        ' For a zero total the flip gives 0. The footer addition below still runs,
                        ' so the index stays aligned with the column even when nothing changes.
                        RepCol(i) = Val2Str(AccMastrec!m1.Value * (-1), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = Val2Str(CDbl(Throw_Total_Footer(i)) + CDbl(AccMastrec!m1.Value * (-1)), 2)
                        i = i + 1
                    End If
                End If

                ' Alt quantity follows the same sign-flip and footer rule as the main quantity, in
                ' the next slot.
                If ReportFilters(10) = "Y" Then 'altqty
                    If AccMastrec!a1.Value > 0 Then
                        RepCol(i) = Val2Str(AccMastrec!a1.Value, 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = Val2Str(CDbl(Throw_Total_Footer(i)) + CDbl(AccMastrec!a1.Value), 2)
                        i = i + 1
                    Else
                        RepCol(i) = Val2Str(AccMastrec!a1.Value * (-1), 2)


                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = Val2Str(CDbl(Throw_Total_Footer(i)) + CDbl(AccMastrec!a1.Value * (-1)), 2)
                        i = i + 1
                    End If
                End If

                ' Sub quantity uses the same rule, and its footer sits at whichever index the
                ' sub-quantity column occupies for the current flag set.
                If ReportFilters(11) = "Y" Then 'subqty
                    If AccMastrec!sq1.Value > 0 Then
                        RepCol(i) = Val2Str(AccMastrec!sq1.Value, 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = Val2Str(CDbl(Throw_Total_Footer(i)) + CDbl(AccMastrec!sq1.Value), 2)
                        i = i + 1
                    Else
                        RepCol(i) = Val2Str(AccMastrec!sq1.Value * (-1), 2)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = Val2Str(CDbl(Throw_Total_Footer(i)) + CDbl(AccMastrec!sq1.Value * (-1)), 2)
                        i = i + 1
                    End If
                End If

                ' MRP is shown but not added to any footer, so the footer entry for this column is
                ' never filled by this loop.
                If ReportFilters(12) = "Y" And InventorySettings.udtInvBatchDet.MaintainMRP = True Then
                    RepCol(i) = Val2Str(AccMastrec!MRP.Value, 2)

                    i = i + 1
                End If


                If ReportFilters(13) = "Y" Then
                    ' This uses the same PriceFld mapping as the headers. A value of 1 reads one
                    ' price, 2 reads two, and anything else reads all three, so the slots stay
                    ' under their captions.
                    If InventorySettings.udtInvBatchDet.PriceFld = 1 Then
                        RepCol(i) = Val2Str(AccMastrec!SalePrice1.Value, 2)

                        i = i + 1
                    Else
                        If InventorySettings.udtInvBatchDet.PriceFld = 2 Then
                            RepCol(i) = Val2Str(AccMastrec!SalePrice1.Value, 2)

                            i = i + 1
                            RepCol(i) = Val2Str(AccMastrec!SalePrice2.Value, 2)

                            i = i + 1
                        Else
                            RepCol(i) = Val2Str(AccMastrec!SalePrice1.Value, 2)

                            i = i + 1
                            RepCol(i) = Val2Str(AccMastrec!SalePrice2.Value, 2)

                            i = i + 1
                            RepCol(i) = Val2Str(AccMastrec!SalePrice3.Value, 2)

                            i = i + 1
                        End If
                    End If
                End If

                If ReportFilters(15) = "Y" And InventorySettings.udtInvBatchDet.MaintainNarration = True Then
                    ' A NULL narration, as when no matching entry has a positive mainprice, is
                    ' shown as blank. The slot is still used so the columns that follow do not
                    ' shift.
                    If Not IsDBNull(AccMastrec!n1.Value) Then
                        RepCol(i) = AccMastrec!n1.Value '-------narration
                        i = i + 1
                    Else
                        RepCol(i) = ""
                        i = i + 1
                    End If

                End If


                If ReportFilters(9) = "Y" And ReportFilters(14) = "Y" Then
                    ' The cell is formatted with the currency decimal places from the settings,
                    ' while the footer entry for this column is accumulated through Val2Str with
                    ' 2. The amount follows the same sign flip as the quantities.
                    If AccMastrec!amt.Value > 0 Then
                        RepCol(i) = Val2Str(AccMastrec!amt.Value, DefaultInfoSettings.CurrencyDecimalPlace)


                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If

                        Throw_Total_Footer(i) = Val2Str(CDbl(Throw_Total_Footer(i)) + CDbl(AccMastrec!amt.Value), 2)
                        i = i + 1
                    Else
                        RepCol(i) = Val2Str(AccMastrec!amt.Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = Val2Str(CDbl(Throw_Total_Footer(i)) + CDbl(AccMastrec!amt.Value * (-1)), 2)
                        i = i + 1
                    End If
                End If


                If ReportFilters(16) = "Y" And InventorySettings.udtInvBatchDet.MaintainManufactureName = True Then
                    ' A missing manufacturer name is shown blank, and the index still advances so
                    ' the row width matches the headers.
                    If IsDBNull(AccMastrec!MName.Value) Then
                        RepCol(i) = ""
                        i = i + 1
                    Else
                        RepCol(i) = AccMastrec!MName.Value
                        i = i + 1
                    End If
                End If

                ' ListViewItem takes the first array element as the row text and the rest as
                ' subitems. The array is always 37 long, and the elements beyond the shown columns
                ' have no header to appear under.
                item = New ListViewItem(RepCol)
                ' The tag is a ";"-separated string: 0 the fixed "BatchRefDtl", 1 the books-from
                ' value, 2 the report date, 3 "Y", 4 the item name, 5 the company flag, 6 the
                ' batch number, then flags 9 to 15. The trailing ";" makes a split end with an
                ' empty element.
                item.Tag = "BatchRefDtl;" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(0) & ";" & "Y" & ";" & AccMastrec!IName.Value & ";" & ReportFilters(7) & ";" & AccMastrec!BatchNo.Value & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";"
                MastList.Items.Add(item)
                ' Without MoveNext the loop would keep re-reading the same row and never reach
                ' EOF.
                AccMastrec.MoveNext()
            End While
            ' The recordset is closed only after the last row is added. An error in the loop would
            ' leave it open.
            AccMastrec.Close()
        End If

        ' These closing steps run on both the rebuild path and the skipped-reload path. They set
        ' both AppGlobals flags, hide the progress bar and let pending UI messages run.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
