' Builds a serial-number stock report in a list view, with one row per item, location and serial
' number (and bin and supplier when those are chosen) whose entries up to an as-on date pass the
' voucher-type, item and location filters. The caller passes the list, the header and footer
' labels, a positional filter list and an array of footer totals. The filter slots and inventory
' settings set one group of flags, and those flags decide the list columns, the SQL select list
' and the order in which row cells are filled, so the three stay aligned. A single SQL statement
' is built as text and run through QueryExecutor. Each record becomes a string array that is added
' to the footer totals and then to the list as a ListViewItem with a semicolon-joined tag.
' AppGlobals.reportAbort is polled to stop the row loop, and both ways of leaving the method set
' tmpentercnt and reportAbort to True.
Partial Public Class SerialNoRepModule


    ''' <summary>
    ''' ReportFilters is read by fixed index from 0 to 19, and its values are compared with literals
    ''' such as "Y", "N", "ALL" and "Opening Bal.". Throw_Total_Footer is indexed by list column
    ''' position, so it needs a slot for every column that can carry a total, up to index 36 when
    ''' every optional column is on. ReportReload works as a toggle shared with the caller, as
    ''' described at the first If.
    ''' </summary>
    Public Sub loadItemSerialNoStk(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RowCounter As Long
        Dim VchTypeFilter As String
        ' With RefreshReport ticked, a call made while ReportReload is already True does not
        ' rebuild anything. It only raises the abort flags and hides the progress bar, and
        ' DoEvents lets the UI repaint. Any row loop of this method that is still running sees
        ' reportAbort at the top of its next row and stops.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' The first call, or any call with RefreshReport unticked, marks the report as loaded
            ' and falls through to the full rebuild.
            ReportReload = True
        End If

        LableHading.Text = "Item Serial Number Stock"
        ' Both the rows and the columns are cleared because the set of columns changes from one
        ' run to the next, depending on the filter slots and settings read below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' When slot 17 is "Y", no real voucher type is filtered out, because only the placeholder
        ' -999 is excluded. Otherwise a fixed list of voucher types is left out of every quantity,
        ' and this text is spliced into both the outer WHERE and each quantity subquery.
        If ReportFilters.Item(17) = "Y" Then
            VchTypeFilter = "vchtype not in(-999)"
        Else
            ' The two lists differ only in code 39. That code stays in the report when the
            ' job-work transfer-quantity setting is on and is excluded when it is off.
            If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                VchTypeFilter = "vchtype not in(12,13,26,27,28,29,30,31,32,36)"
            Else
                VchTypeFilter = "vchtype not in(12,13,26,27,28,29,30,31,32,39,36)"
            End If


        End If
        Dim ShowWarrantyDate As Boolean = False

        Dim MaintainBinName As Boolean = False
        Dim MaintainMainItemQty As Boolean = False
        Dim MaintainAltItemQty As Boolean = False
        Dim MaintainSubItemQty As Boolean = False

        Dim MaintainSupplierName As Boolean = False
        Dim MaintainSupplierwise As Boolean = False
        Dim MaintainMRP As Boolean = False
        Dim MaintainSalePrice1 As Boolean = False
        Dim MaintainSalePrice2 As Boolean = False
        Dim MaintainSalePrice3 As Boolean = False
        ' Each optional column depends on a "Y" in a fixed slot. Bin uses slot 14, the main,
        ' alternate and sub quantities use 7, 8 and 9, and MRP uses 10. Supplier name (slot 15)
        ' and MRP also need the matching serial-number setting to be switched on.
        If ReportFilters.Item(14) = "Y" Then MaintainBinName = True
        If ReportFilters.Item(7) = "Y" Then MaintainMainItemQty = True
        If ReportFilters.Item(8) = "Y" Then MaintainAltItemQty = True
        If ReportFilters.Item(9) = "Y" Then MaintainSubItemQty = True
        If ReportFilters.Item(7) = "Y" Then MaintainMainItemQty = True
        If ReportFilters.Item(15) = "Y" And AppGlobals.InventorySettings.udtInvSerialNoDet.MaintainNameofSupplier Then MaintainSupplierName = True
        ' The value column needs slot 13 and at least one quantity flag. For example, slot 13 =
        ' "Y" with slots 7, 8 and 9 all "N" gives no value column and no call to the costing
        ' routine.
        If ReportFilters.Item(13) = "Y" And (MaintainMainItemQty Or MaintainAltItemQty Or MaintainSubItemQty) Then MaintainSupplierwise = True

        If ReportFilters.Item(10) = "Y" And AppGlobals.InventorySettings.udtInvSerialNoDet.MaintainMRP Then MaintainMRP = True
        ' NumberofPriceFld picks how many sale-price columns appear. A value of 1 gives one column
        ' and 2 gives two. Any other value, including 0 or 5, falls to the Else branch and gives
        ' all three.
        If ReportFilters.Item(11) = "Y" Then
            If AppGlobals.InventorySettings.udtInvSerialNoDet.NumberofPriceFld = 1 Then
                MaintainSalePrice1 = True
            ElseIf AppGlobals.InventorySettings.udtInvSerialNoDet.NumberofPriceFld = 2 Then
                MaintainSalePrice1 = True
                MaintainSalePrice2 = True
            Else
                MaintainSalePrice1 = True
                MaintainSalePrice2 = True
                MaintainSalePrice3 = True

            End If


        End If
        ' Slot 19 adds a warranty-date column. It has no settings condition.
        If ReportFilters.Item(19) = "Y" Then ShowWarrantyDate = True
        'Desc
        Dim MaintainDesc1 As Boolean = False
        Dim MaintainDesc2 As Boolean = False
        Dim MaintainDesc3 As Boolean = False
        Dim MaintainDesc4 As Boolean = False
        Dim MaintainDesc5 As Boolean = False
        Dim MaintainDesc6 As Boolean = False
        Dim MaintainDesc7 As Boolean = False
        Dim MaintainDesc8 As Boolean = False
        Dim MaintainDesc9 As Boolean = False
        Dim MaintainDesc10 As Boolean = False
        Dim MaintainDesc11 As Boolean = False
        Dim MaintainDesc12 As Boolean = False
        Dim MaintainDesc13 As Boolean = False
        Dim MaintainDesc14 As Boolean = False
        Dim MaintainDesc15 As Boolean = False
        Dim MaintainDesc16 As Boolean = False
        Dim MaintainDesc17 As Boolean = False
        Dim MaintainDesc18 As Boolean = False
        Dim MaintainDesc19 As Boolean = False
        Dim MaintainDesc20 As Boolean = False
        ' Description columns need both the setting and slot 12. DescriptionNumber switches on
        ' Desc1..DescN, so 3 turns on Desc1 to Desc3. A value of 0 or less leaves all twenty off,
        ' and values above 20 still stop at Desc20 because no flag matches i > 20.
        If AppGlobals.InventorySettings.udtInvSerialNoDet.MaintainDescription And ReportFilters.Item(12) = "Y" Then
            Dim DescCount As Integer = AppGlobals.InventorySettings.udtInvSerialNoDet.DescriptionNumber
            For i As Integer = 1 To DescCount
                If i = 1 Then
                    MaintainDesc1 = True
                End If
                If i = 2 Then
                    MaintainDesc2 = True
                End If
                If i = 3 Then
                    MaintainDesc3 = True
                End If
                If i = 4 Then
                    MaintainDesc4 = True
                End If
                If i = 5 Then
                    MaintainDesc5 = True
                End If
                If i = 6 Then
                    MaintainDesc6 = True
                End If
                If i = 7 Then
                    MaintainDesc7 = True
                End If
                If i = 8 Then
                    MaintainDesc8 = True
                End If
                If i = 9 Then
                    MaintainDesc9 = True
                End If
                If i = 10 Then
                    MaintainDesc10 = True
                End If
                If i = 11 Then
                    MaintainDesc11 = True
                End If
                If i = 12 Then
                    MaintainDesc12 = True
                End If
                If i = 13 Then
                    MaintainDesc13 = True
                End If
                If i = 14 Then
                    MaintainDesc14 = True
                End If
                If i = 15 Then
                    MaintainDesc15 = True
                End If
                If i = 16 Then
                    MaintainDesc16 = True
                End If
                If i = 17 Then
                    MaintainDesc17 = True
                End If
                If i = 18 Then
                    MaintainDesc18 = True
                End If
                If i = 19 Then
                    MaintainDesc19 = True
                End If
                If i = 20 Then
                    MaintainDesc20 = True
                End If
            Next
        End If

        ' The order of these Add calls must match the order in which cells are written into tmp in
        ' the row loop. For example, with bin off and only main quantity on, the columns are
        ' Item(0), Location(1), Main Qty(2), Serial No(3), Main Qty(4), and the row loop writes to
        ' exactly those indexes.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Location", 200, HorizontalAlignment.Left)
        If MaintainBinName Then MastList.Columns.Add("Bin Name", 200, HorizontalAlignment.Left)
        ' This first group of quantity columns holds totals per item and location (and bin). They
        ' are filled only on the first row of each such group.
        If MaintainMainItemQty Then MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
        If MaintainAltItemQty Then MastList.Columns.Add("Alt. Qty", 100, HorizontalAlignment.Right)
        If MaintainSubItemQty Then MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Serial No", 200, HorizontalAlignment.Left)
        If MaintainSupplierName Then MastList.Columns.Add("Supplier Name", 150, HorizontalAlignment.Left)
        ' This second group holds the quantity of the single serial number on the row. It has the
        ' same headers as the group before Serial No.
        If MaintainMainItemQty Then MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
        If MaintainAltItemQty Then MastList.Columns.Add("Alt. Qty", 100, HorizontalAlignment.Right)
        If MaintainSubItemQty Then MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
        If MaintainSupplierwise Then MastList.Columns.Add("Value", 100, HorizontalAlignment.Right)
        If MaintainMRP Then MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
        ' The captions of the sale-price columns come from the serial-number settings and not from
        ' fixed text.
        If MaintainSalePrice1 Then MastList.Columns.Add(AppGlobals.InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName1, 100, HorizontalAlignment.Right)
        If MaintainSalePrice2 Then MastList.Columns.Add(AppGlobals.InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName2, 100, HorizontalAlignment.Right)
        If MaintainSalePrice3 Then MastList.Columns.Add(AppGlobals.InventorySettings.udtInvSerialNoDet.SerialNoSalePriceName3, 100, HorizontalAlignment.Right)
        If ShowWarrantyDate = True Then MastList.Columns.Add("Warranty date", 200, HorizontalAlignment.Left)

        If MaintainDesc1 Then MastList.Columns.Add("Desc 1", 200, HorizontalAlignment.Left)
        If MaintainDesc2 Then MastList.Columns.Add("Desc 2", 200, HorizontalAlignment.Left)
        If MaintainDesc3 Then MastList.Columns.Add("Desc 3", 200, HorizontalAlignment.Left)
        If MaintainDesc4 Then MastList.Columns.Add("Desc 4", 200, HorizontalAlignment.Left)
        If MaintainDesc5 Then MastList.Columns.Add("Desc 5", 200, HorizontalAlignment.Left)
        If MaintainDesc6 Then MastList.Columns.Add("Desc 6", 200, HorizontalAlignment.Left)
        If MaintainDesc7 Then MastList.Columns.Add("Desc 7", 200, HorizontalAlignment.Left)
        If MaintainDesc8 Then MastList.Columns.Add("Desc 8", 200, HorizontalAlignment.Left)
        If MaintainDesc9 Then MastList.Columns.Add("Desc 9", 200, HorizontalAlignment.Left)
        If MaintainDesc10 Then MastList.Columns.Add("Desc 10", 200, HorizontalAlignment.Left)
        If MaintainDesc11 Then MastList.Columns.Add("Desc 11", 200, HorizontalAlignment.Left)
        If MaintainDesc12 Then MastList.Columns.Add("Desc 12", 200, HorizontalAlignment.Left)
        If MaintainDesc13 Then MastList.Columns.Add("Desc 13", 200, HorizontalAlignment.Left)
        If MaintainDesc14 Then MastList.Columns.Add("Desc 14", 200, HorizontalAlignment.Left)
        If MaintainDesc15 Then MastList.Columns.Add("Desc 15", 200, HorizontalAlignment.Left)
        If MaintainDesc16 Then MastList.Columns.Add("Desc 16", 200, HorizontalAlignment.Left)
        If MaintainDesc17 Then MastList.Columns.Add("Desc 17", 200, HorizontalAlignment.Left)
        If MaintainDesc18 Then MastList.Columns.Add("Desc 18", 200, HorizontalAlignment.Left)
        If MaintainDesc19 Then MastList.Columns.Add("Desc 19", 200, HorizontalAlignment.Left)
        If MaintainDesc20 Then MastList.Columns.Add("Desc 20", 200, HorizontalAlignment.Left)


        PrepareListView(MastList)

        ' Details view is needed so that the columns added above are shown. FullRowSelect lets a
        ' click on any cell select the whole row.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Slot 0 holds the item selection mode, and its text goes into header 4. Slot 1 is the
        ' group name, and slot 2 is the item or category name. An unknown mode leaves the label as
        ' cleared.
        If ReportFilters.Item(0) = "ALL" Then Lbl_Header4.Text = "All Items "
        If ReportFilters.Item(0) = "GROUP" Then Lbl_Header4.Text = "Item Group : " & ReportFilters.Item(1)
        If ReportFilters.Item(0) = "ONE" Then Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
        If ReportFilters.Item(0) = "SELECTED" Then Lbl_Header4.Text = "Selected Items"
        If ReportFilters.Item(0) = "CATEGORY" Then Lbl_Header4.Text = "Category Name : " & ReportFilters.Item(2)
        ' The as-on date in slot 3 is shown in the company's date style. Every other date style
        ' falls back to dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeEnglish Then
            Lbl_Header5.Text = "Report As On : " & FormatDateEnglish(CDate(ReportFilters.Item(3)))
        Else
            Lbl_Header5.Text = "Report As On : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
        End If

        ' tmp holds 40 cells. With every option on there are 37 columns (2 + 1 + 3 + 1 + 1 + 3 + 1
        ' + 1 + 3 + 1 + 20), so indexes 0 to 36 are used and the array never overflows.
        Dim tmp(39) As String
        writelog("ItemSerialNoStk", MastList)
        Dim OPMQ As Double = 0
        Dim OPMOV As Double = 0
        ' OpVchCode starts as -999 so that the "not in (...)" lists in the SQL still have one
        ' member when the lookup below returns no rows.
        Dim OpVchCode As String = "-999"
        Dim opvchCodeAdd As Integer = 1

        ' Slot 18 chooses the cut-off. "Opening Bal." uses a strict < so entries dated on the
        ' as-on day are left out. Any other text uses <=, which includes that day.
        Dim MathSymbol As String = " <= "
        If ReportFilters.Item(18) = "Opening Bal." Then
            MathSymbol = " < "
        End If
        ' The same slot 18 text is shown as header 3, so the label always names the mode that
        ' chose the operator.
        Lbl_Header3.Text = ReportFilters.Item(18)

        Dim SNIRS As New ADODB.Recordset
        ' This collects the vchcode of every tran1 row with the listed adjrectype and vchtype
        ' codes. Those vouchers are then excluded from every ItemSerialNumer sum and from the
        ' outer WHERE.
        SNIRS = QueryExecutor.RunSqlQueryReturn("select vchcode from tran1 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,3,10)", 1)
        If SNIRS.RecordCount > 0 Then
            Do While Not SNIRS.EOF
                ' The first code found replaces the -999 placeholder, and later codes are appended
                ' after a comma. For example, codes 15 and 22 give "15,22". With no rows, the
                ' string stays "-999".
                If opvchCodeAdd = 1 Then
                    OpVchCode = SNIRS.Fields("vchcode").Value
                Else
                    OpVchCode = OpVchCode & "," & SNIRS.Fields("vchcode").Value
                End If
                opvchCodeAdd += 1
                SNIRS.MoveNext()
            Loop
        End If
        SNIRS.Close()


        ' The outer query selects everything from the grouped derived table v. It also re-exposes
        ' IMQty1, IAQty1 and ISQty1 under the shorter names IMQty, IAQty and ISQty, which the row
        ' loop reads.
        Dim sq As String = " select *"

        If MaintainMainItemQty Then
            sq = sq & ",( IMQty1) as  IMQty"
        End If
        If MaintainAltItemQty Then
            sq = sq & ",( IAQty1) as  IAQty"
        End If
        If MaintainSubItemQty Then
            sq = sq & ",( ISQty1) as  ISQty"
        End If
        ' The inner query groups ItemSerialNumer rows by serial number, item and location. Bin and
        ' supplier are added to the grouping when their columns are on.
        sq = sq & "  from ( select SerialNo  "
        If ShowWarrantyDate = True Then
            ' The warranty date is the latest wardated among entries with MainQty > 0 for the same
            ' item and location. It is not limited to the row's serial number or to the as-on
            ' date.
            sq = sq & "  , (select max(wardated)   " & _
                        "from ItemSerialNumer as isn " & _
                        "where isn.ItemCode = ItemSerialNumer.itemcode and " & _
                        "isn.mccode=ItemSerialNumer.mccode and MainQty >0 )as warrantydate "
        End If

        ' Item and location names are looked up from master1 with the type codes 6 and 11. These
        ' are the same codes passed to MasterName2Code for the single-item and single-location
        ' filters.
        sq = sq & ",ItemCode,(select m1.name from master1 as m1 where m1.code=itemserialnumer.ItemCode and m1.mastertype=6) as iName"
        sq = sq & ",mccode,(select m1.name from master1 as m1 where m1.code=itemserialnumer.mccode and m1.mastertype=11) as MCName"
        ' Bin and supplier codes are added to the select list only together with their GROUP BY
        ' entries below, which keeps the grouped query valid.
        If MaintainBinName Then
            sq = sq & ",BinCode,(select name from master1 as m2 where m2.code=itemserialnumer.BinCode and m2.mastertype=130) as BinName  "
        End If
        If MaintainSupplierName Then
            sq = sq & ",Supplier,(select name from master1 as m2 where m2.code=itemserialnumer.Supplier and m2.mastertype=2) as SuppName  "
        End If
        ' MQ is the main quantity of the grouped serial row. IMQty1 sums main quantity over every
        ' serial number of the same item and location (and bin), using the same voucher, exclusion
        ' and date filters as the outer query. For example, serials S1=1, S2=1 and S3=-1 at one
        ' location give MQ values of 1, 1 and -1, and IMQty1 = 1 on every row.
        If MaintainMainItemQty Then
            sq = sq & ",sum(MainQty) as MQ "
            sq = sq & ",(select sum(mainqty) from itemserialnumer as s1 where s1." & VchTypeFilter & " "
            sq = sq & " and s1.vchcode not in(" & OpVchCode & ") "
            sq = sq & " and s1.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            sq = sq & " and s1.itemcode=itemserialnumer.itemcode and s1.mccode=itemserialnumer.mccode  "
            If MaintainBinName Then
                sq = sq & " and s1.BinCode=itemserialnumer.BinCode "
            End If
            sq = sq & " ) as IMQty1 "

            ' IMQty2 is taken from tran2 for the same item, location and optional bin. Its date
            ' test is always <=, whatever the opening-balance option says. The outer SELECT *
            ' returns it, but the row loop reads IMQty.
            sq = sq & " ,(select sum(v145) from tran2 where trantype = 1 and v65 <> 0 and dated <= " & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            sq = sq & " and mastercode1 = itemserialnumer.ItemCode and mastercode2 = itemserialnumer.mccode  "
            If MaintainBinName Then
                sq = sq & " and v28 = itemserialnumer.BinCode "
            End If
            sq = sq & "  ) as  IMQty2"

        End If
        ' The alternate quantity follows the main-quantity pattern. It uses AltQty for the serial
        ' and item totals, and v146 in tran2.
        If MaintainAltItemQty Then
            sq = sq & ",sum(AltQty) as AQ "
            sq = sq & ",(select sum(AltQty) from itemserialnumer as s1 where s1." & VchTypeFilter & " "
            sq = sq & " and s1.vchcode not in(" & OpVchCode & ") "
            sq = sq & " and s1.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            sq = sq & " and s1.itemcode=itemserialnumer.itemcode and s1.mccode=itemserialnumer.mccode  "
            If MaintainBinName Then
                sq = sq & " and s1.BinCode=itemserialnumer.BinCode "
            End If
            sq = sq & " ) as IAQty1 "

            sq = sq & " ,(select sum(v146) from tran2 where trantype = 1 and v65 <> 0 and dated <= " & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            sq = sq & " and mastercode1 = itemserialnumer.ItemCode and mastercode2 = itemserialnumer.mccode "
            If MaintainBinName Then
                sq = sq & " and v28 = itemserialnumer.BinCode "
            End If
            sq = sq & " ) as  IAQty2 "
        End If
        ' The sub quantity follows the same pattern. It uses SubQty for the serial and item
        ' totals, and v147 in tran2.
        If MaintainSubItemQty Then
            sq = sq & ",sum(SubQty) as SQ "
            sq = sq & ",(select sum(SubQty) from itemserialnumer as s1 where s1." & VchTypeFilter & " "
            sq = sq & " and s1.vchcode not in(" & OpVchCode & ") "
            sq = sq & " and s1.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            sq = sq & " and s1.itemcode=itemserialnumer.itemcode and s1.mccode=itemserialnumer.mccode  "
            If MaintainBinName Then
                sq = sq & " and s1.BinCode=itemserialnumer.BinCode "
            End If
            sq = sq & " ) as ISQty1 "

            sq = sq & " ,(select sum(v147) from tran2 where trantype = 1 and v65 <> 0 and dated <= " & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            sq = sq & " and mastercode1 = itemserialnumer.ItemCode and mastercode2 = itemserialnumer.mccode  "
            If MaintainBinName Then
                sq = sq & " and v28 = itemserialnumer.BinCode "
            End If
            sq = sq & " ) as  ISQty2"
        End If
        ' MRP comes from entries of the same serial, item and location whose voucher type is in
        ' (0,2,4,6,8) and whose date passes the cut-off. These entries are also matched on bin and
        ' supplier when those columns are grouped.
        If MaintainMRP Then
            sq = sq & ",(select top 1 mrp from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            ' Grouping by value and date, ordering by date ascending and then value descending,
            ' and taking TOP 1 picks the earliest date and, on that date, the highest value. For
            ' example, entries (day 1, 500), (day 1, 520) and (day 2, 480) give 520.
            sq = sq & " group by mrp,dated  order by dated,mrp desc ) as mrp1"
        End If

        ' The three sale prices use the same earliest-date, highest-value pick as MRP, each on its
        ' own column and with its own alias.
        If MaintainSalePrice1 Then
            sq = sq & ",(select top 1 saleprice1 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by saleprice1,dated  order by dated,saleprice1 desc ) as saleprice11"
        End If

        If MaintainSalePrice2 Then
            sq = sq & ",(select top 1 saleprice2 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by saleprice2,dated  order by dated,saleprice2 desc ) as saleprice21"
        End If

        If MaintainSalePrice3 Then
            sq = sq & ",(select top 1 saleprice3 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by saleprice3,dated  order by dated,saleprice3 desc ) as saleprice31"
        End If

        ' Each description column des1..des20 is picked with the same rule as MRP and is returned
        ' as desc1..desc20. Those are the names the row loop reads.
        If MaintainDesc1 Then
            sq = sq & ",(select top 1 des1 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des1,dated  order by dated,des1 desc ) as desc1"
        End If
        If MaintainDesc2 Then
            sq = sq & ",(select top 1 des2 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des2,dated  order by dated,des2 desc ) as desc2"
        End If
        If MaintainDesc3 Then
            sq = sq & ",(select top 1 des3 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des3,dated  order by dated,des3 desc ) as desc3"
        End If
        If MaintainDesc4 Then
            sq = sq & ",(select top 1 des4 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des4,dated  order by dated,des4 desc ) as desc4"
        End If
        If MaintainDesc5 Then
            sq = sq & ",(select top 1 des5 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des5,dated  order by dated,des5 desc ) as desc5"
        End If
        If MaintainDesc6 Then
            sq = sq & ",(select top 1 des6 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des6,dated  order by dated,des6 desc ) as desc6"
        End If
        If MaintainDesc7 Then
            sq = sq & ",(select top 1 des7 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des7,dated  order by dated,des7 desc ) as desc7"
        End If
        If MaintainDesc8 Then
            sq = sq & ",(select top 1 des8 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des8,dated  order by dated,des8 desc ) as desc8"
        End If
        If MaintainDesc9 Then
            sq = sq & ",(select top 1 des9 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des9,dated  order by dated,des9 desc ) as desc9"
        End If

        If MaintainDesc10 Then
            sq = sq & ",(select top 1 des10 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des10,dated  order by dated,des10 desc ) as desc10"
        End If
        If MaintainDesc11 Then
            sq = sq & ",(select top 1 des11 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des11,dated  order by dated,des11 desc ) as desc11"
        End If
        If MaintainDesc12 Then
            sq = sq & ",(select top 1 des12 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des12,dated  order by dated,des12 desc ) as desc12"
        End If
        If MaintainDesc13 Then
            sq = sq & ",(select top 1 des13 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des13,dated  order by dated,des13 desc ) as desc13"
        End If
        If MaintainDesc14 Then
            sq = sq & ",(select top 1 des14 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des14,dated  order by dated,des14 desc ) as desc14"
        End If
        If MaintainDesc15 Then
            sq = sq & ",(select top 1 des15 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des15,dated  order by dated,des15 desc ) as desc15"
        End If
        If MaintainDesc16 Then
            sq = sq & ",(select top 1 des16 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des16,dated  order by dated,des16 desc ) as desc16"
        End If
        If MaintainDesc17 Then
            sq = sq & ",(select top 1 des17 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des17,dated  order by dated,des17 desc ) as desc17"
        End If
        If MaintainDesc18 Then
            sq = sq & ",(select top 1 des18 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des18,dated  order by dated,des18 desc ) as desc18"
        End If
        If MaintainDesc19 Then
            sq = sq & ",(select top 1 des19 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des19,dated  order by dated,des19 desc ) as desc19"
        End If
        If MaintainDesc20 Then
            sq = sq & ",(select top 1 des20 from ItemSerialNumer as i where i.SerialNo=ItemSerialNumer.SerialNo  and i.itemcode=ItemSerialNumer.itemcode and i.mccode=ItemSerialNumer.mccode and i.vchtype in (0,2,4,6,8) "
            sq = sq & " and i.dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""
            If MaintainBinName Then
                sq = sq & " and i.BinCode=itemserialnumer.BinCode "
            End If
            If MaintainSupplierName Then
                sq = sq & " and i.Supplier=itemserialnumer.Supplier "
            End If
            sq = sq & " group by des20,dated  order by dated,des20 desc ) as desc20"
        End If


        ' The outer WHERE applies the voucher-type filter, the excluded voucher codes and the
        ' as-on cut-off to the rows that are grouped. This keeps MQ consistent with the IMQty1
        ' subquery.
        sq = sq & " from itemserialnumer  where " & VchTypeFilter & " and vchcode not in (" & OpVchCode & ")   "
        sq = sq & " and dated " & MathSymbol & trndate(CDate(ReportFilters.Item(3)), 0, False) & ""

        '*** ITEM
        If ReportFilters.Item(0) = "ALL" Then
            sq = sq & ""
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' For GROUP mode, the codes returned by GetItemGroupCodes are followed by -1 as the
            ' last member of the parentgrp list.
            sq = sq & " and  itemcode in (select code from master1 where parentgrp in (" & GetItemGroupCodes(ReportFilters.Item(1)) & "-1))"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            ' For ONE mode, the item name in slot 2 is turned into a code and compared directly in
            ' the WHERE clause.
            sq = sq & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' For SELECTED mode, the comma-separated code list is read from
            ' AppGlobals.TempSelectedItem, which must already be filled before this call.
            sq = sq & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            ' For CATEGORY mode, items are kept through their mastercategory link. The category
            ' name comes from slot 2, the same slot the single-item mode uses.
            sq = sq & " and itemcode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 121, 0) & ")"
        End If

        '*** MC
        If ReportFilters.Item(4) = "ALL" Then
            sq = sq & ""
        ElseIf ReportFilters.Item(4) = "GROUP" Then
            sq = sq & " and  MCCode in (select code from master1 where parentgrp in (" & GetMCGroupCodes(ReportFilters.Item(5)) & "-1))"
        ElseIf ReportFilters.Item(4) = "ONE" Then
            sq = sq & " and MCCode = " & MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & " "
        ElseIf ReportFilters.Item(4) = "SELECTED" Then
            sq = sq & " and MCCode in ( " & AppGlobals.TempSelectedMC & ") "
        End If
        ' The GROUP BY must contain every inner column that the correlated subqueries refer to.
        ' Bin and Supplier are added exactly when the bin and supplier conditions are written into
        ' those subqueries.
        sq = sq & " group by ItemCode,SerialNo,mccode"
        If MaintainBinName Then
            sq = sq & " ,BinCode "
        End If
        If MaintainSupplierName Then
            sq = sq & ",Supplier "
        End If
        ' Sorting by item name, then location, then bin, then serial keeps all rows of one item
        ' and location next to each other. The blanking and first-row-of-key logic in the loop
        ' depends on that order.
        sq = sq & " ) as v order by iName,MCName"
        If MaintainBinName Then
            sq = sq & ",BinName"
        End If
        sq = sq & " ,SerialNo "
        Dim RS As New ADODB.Recordset
        RS = QueryExecutor.RunSqlQueryReturn(sq, 1)

        RowCounter = 1
        Dim ColCount As Integer = 0
        ' These hold the codes of the last row that was shown. They start at -1 so that the first
        ' shown row always prints its item and location.
        Dim ParentItem As Long = -1
        Dim ParentMC As Long = -1
        Dim ParentBin As Long = -1
        Dim ParentCust As Long = -1


        ' tmpParentKey and ParentKey join item code, location code and optional bin code with "Æ".
        ' The long negative sentinel marks that no row has been shown yet.
        Dim tmpParentKey As String = "-9999999999999999999"


        Dim ParentKey As String = "-9999999999999999999"

        ' BeginUpdate stops the list from repainting on every added row. Each exit from the loop
        ' below must call EndUpdate to match it.
        MastList.BeginUpdate()
        Do While Not RS.EOF
            ' An abort raised from elsewhere, for example by a second call with RefreshReport
            ' ticked, is checked once per record. The loop leaves after ending the list update,
            ' hiding the bar and closing the recordset. No footer totals are computed on this
            ' path.
            If AppGlobals.reportAbort Then MastList.EndUpdate() : PrgressBar.Visible = False : RS.Close() : Exit Sub
            ' The progress value is the share of records reached. With 4 records it shows 25, 50,
            ' 75 and 100, and the Double result is rounded when it is assigned to the integer
            ' Value.
            PrgressBar.Value = (RowCounter / RS.RecordCount) * 100
            RowCounter = RowCounter + 1

            ' Every cell that can be used (0 to 37) is reset, so that columns left unset on this
            ' row do not show values from the previous row.
            tmp(0) = ""
            tmp(1) = ""
            tmp(2) = ""
            tmp(3) = ""
            tmp(4) = ""
            tmp(5) = ""
            tmp(6) = ""
            tmp(7) = ""
            tmp(8) = ""
            tmp(9) = ""
            tmp(10) = ""
            tmp(11) = ""
            tmp(12) = ""
            tmp(13) = ""
            tmp(14) = ""
            tmp(15) = ""
            tmp(16) = ""
            tmp(17) = ""
            tmp(18) = ""
            tmp(19) = ""
            tmp(20) = ""
            tmp(21) = ""
            tmp(22) = ""
            tmp(23) = ""
            tmp(24) = ""
            tmp(25) = ""
            tmp(26) = ""
            tmp(27) = ""
            tmp(28) = ""
            tmp(29) = ""
            tmp(30) = ""
            tmp(31) = ""
            tmp(32) = ""
            tmp(33) = ""
            tmp(34) = ""
            tmp(35) = ""
            tmp(36) = ""
            tmp(37) = ""
            Dim MQty As Double = 0
            Dim MAQty As Double = 0
            Dim MSQty As Double = 0
            Dim MQBalfc As Double = 0
            Dim MAQBalfc As Double = 0
            Dim MSQBalfc As Double = 0

            Dim BillWise As Double = 0
            ' A DBNull quantity leaves the value at 0. MQty is the total for the item and
            ' location, and MQBalfc is the quantity of the serial number on this row.
            If MaintainMainItemQty Then
                If Not IsDBNull(RS.Fields("IMQty").Value) Then
                    MQty = FormatAmt(RS.Fields("IMQty").Value, 2)
                End If
                If Not IsDBNull(RS.Fields("MQ").Value) Then
                    MQBalfc = FormatAmt(RS.Fields("MQ").Value, 2)
                End If
            End If
            'MAQty
            If MaintainAltItemQty Then
                If Not IsDBNull(RS.Fields("IAQty").Value) Then
                    MAQty = FormatAmt(RS.Fields("IAQty").Value, 2)
                End If
                If Not IsDBNull(RS.Fields("AQ").Value) Then
                    MAQBalfc = FormatAmt(RS.Fields("AQ").Value, 2)
                End If
            End If
            'MSQty
            If MaintainSubItemQty Then
                If Not IsDBNull(RS.Fields("ISQty").Value) Then
                    MSQty = FormatAmt(RS.Fields("ISQty").Value, 2)
                End If
                If Not IsDBNull(RS.Fields("SQ").Value) Then
                    MSQBalfc = FormatAmt(RS.Fields("SQ").Value, 2)
                End If
            End If


            ' The value column is filled from the costing routine for this item, location and
            ' serial at the as-on date.
            If MaintainSupplierwise Then
                BillWise = MasterData.ItemSerialNoCosting(RS.Fields("itemcode").Value, RS.Fields("mccode").Value, CDate(ReportFilters.Item(3)), 0, RS.Fields("serialno").Value, 0)
            End If

            ' When slot 16 is "N", a row is listed only if both the item-location main total and
            ' this serial's main quantity are non-zero. When main quantity is not selected, both
            ' stay 0, so no rows are listed in that case.
            Dim ShowData As Boolean = False
            If ReportFilters.Item(16) = "N" Then

                If MQty <> 0 And MQBalfc <> 0 Then ShowData = True

            Else
                ShowData = True
            End If


            ColCount = 0
            If ShowData Then
                ' Item and location names print only when the item code differs from the last
                ' shown row. Later rows of the same item get blank cells, including rows where
                ' only the location changes.
                If ParentItem <> RS.Fields("itemcode").Value Then
                    If Not IsDBNull(RS.Fields("iName").Value) Then
                        tmp(ColCount) = RS.Fields("iName").Value
                    End If
                    ColCount = ColCount + 1
                    If Not IsDBNull(RS.Fields("MCName").Value) Then
                        tmp(ColCount) = RS.Fields("MCName").Value
                    End If
                    ColCount = ColCount + 1
                Else
                    tmp(ColCount) = ""
                    ColCount = ColCount + 1
                    tmp(ColCount) = ""
                    ColCount = ColCount + 1
                End If

                ' The key for this row is built before ParentKey is overwritten, so that the
                ' comparison below can tell whether a new item, location and bin group starts
                ' here.
                tmpParentKey = RS.Fields("itemcode").Value & "Æ" & RS.Fields("mccode").Value
                If MaintainBinName Then
                    tmpParentKey = tmpParentKey & "Æ" & RS.Fields("BinCode").Value
                    If ParentItem <> RS.Fields("itemcode").Value And ParentMC <> RS.Fields("mccode").Value And ParentBin <> RS.Fields("BinCode").Value Then
                        If Not IsDBNull(RS.Fields("BinName").Value) Then
                            tmp(ColCount) = RS.Fields("BinName").Value
                        End If
                        ColCount = ColCount + 1
                    Else
                        If Not IsDBNull(RS.Fields("BinName").Value) Then
                            tmp(ColCount) = RS.Fields("BinName").Value
                        End If
                        ColCount = ColCount + 1
                    End If
                End If

                ' On the first row of each key, the totals for the item and location are written
                ' and added to the footer once. Later rows of the same key leave those cells
                ' blank. For example, three serials with IMQty 1 show 1, "", "" and add 1 to the
                ' footer, not 3.
                If ParentKey = "-9999999999999999999" Or ParentKey <> tmpParentKey Then

                    If MaintainMainItemQty Then
                        tmp(ColCount) = FormatAmt(MQty, 2)
                        ' A blank footer slot is seeded with 0 before CDbl, which would fail on an
                        ' empty string. The running total is kept as formatted text in the same
                        ' slot index as the column.
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatAmt(CDbl(Throw_Total_Footer(ColCount)) + MQty, 2)
                        ColCount = ColCount + 1
                    End If

                    If MaintainAltItemQty Then
                        tmp(ColCount) = FormatAmt(MAQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatAmt(CDbl(Throw_Total_Footer(ColCount)) + MAQty, 2)
                        ColCount = ColCount + 1
                    End If
                    If MaintainSubItemQty Then
                        tmp(ColCount) = FormatAmt(MSQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatAmt(CDbl(Throw_Total_Footer(ColCount)) + MSQty, 2)
                        ColCount = ColCount + 1
                    End If
                Else
                    ' Blank cells are still counted through ColCount, so the cells that follow
                    ' stay under the right headers.
                    If MaintainMainItemQty Then
                        tmp(ColCount) = ""
                        ColCount = ColCount + 1
                    End If
                    If MaintainAltItemQty Then
                        tmp(ColCount) = ""
                        ColCount = ColCount + 1
                    End If
                    If MaintainSubItemQty Then
                        tmp(ColCount) = ""
                        ColCount = ColCount + 1
                    End If
                End If
                ' The parent trackers are updated only for rows that are shown, so rows hidden by
                ' the slot 16 rule do not affect the blanking of the next shown row.
                ParentItem = RS.Fields("itemcode").Value
                ParentMC = RS.Fields("mccode").Value
                If MaintainBinName Then ParentBin = RS.Fields("BinCode").Value

                ParentKey = RS.Fields("itemcode").Value & "Æ" & RS.Fields("mccode").Value
                If MaintainBinName Then
                    ParentKey = ParentKey & "Æ" & RS.Fields("BinCode").Value
                End If

                ' The serial number is always written, and it is the first cell after the columns
                ' for the item, location and bin group.
                If Not IsDBNull(RS.Fields("SerialNo").Value) Then
                    tmp(ColCount) = RS.Fields("SerialNo").Value
                End If
                ColCount = ColCount + 1
                If MaintainSupplierName Then
                    If Not IsDBNull(RS.Fields("SuppName").Value) Then
                        tmp(ColCount) = RS.Fields("SuppName").Value
                    End If
                    ColCount = ColCount + 1
                End If
                ' Each serial's own quantities are written on every row and added to the footer
                ' totals. These are the columns that follow Serial No and Supplier.
                If MaintainMainItemQty Then
                    tmp(ColCount) = FormatAmt(MQBalfc, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatAmt(CDbl(Throw_Total_Footer(ColCount)) + MQBalfc, 2)
                    ColCount = ColCount + 1
                End If
                If MaintainAltItemQty Then
                    tmp(ColCount) = FormatAmt(MAQBalfc, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatAmt(CDbl(Throw_Total_Footer(ColCount)) + MAQBalfc, 2)
                    ColCount = ColCount + 1
                End If
                If MaintainSubItemQty Then
                    tmp(ColCount) = FormatAmt(MSQBalfc, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatAmt(CDbl(Throw_Total_Footer(ColCount)) + MSQBalfc, 2)
                    ColCount = ColCount + 1
                End If
                ' The value from the costing routine is shown and added to the footer total in the
                ' same way as the quantities.
                If MaintainSupplierwise Then
                    tmp(ColCount) = FormatAmt(BillWise, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatAmt(CDbl(Throw_Total_Footer(ColCount)) + BillWise, 2)
                    ColCount = ColCount + 1
                End If

                ' MRP, the sale prices and the descriptions are shown only and are not added to
                ' the footer totals. A DBNull value leaves the cell blank while the column index
                ' still moves on.
                If MaintainMRP Then
                    If Not IsDBNull(RS.Fields("mrp1").Value) Then
                        tmp(ColCount) = FormatAmt(RS.Fields("mrp1").Value, 2)
                    End If
                    ColCount = ColCount + 1
                End If

                If MaintainSalePrice1 Then
                    If Not IsDBNull(RS.Fields("saleprice11").Value) Then
                        tmp(ColCount) = FormatAmt(RS.Fields("saleprice11").Value, 2)
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainSalePrice2 Then
                    If Not IsDBNull(RS.Fields("saleprice21").Value) Then
                        tmp(ColCount) = FormatAmt(RS.Fields("saleprice21").Value, 2)
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainSalePrice3 Then
                    If Not IsDBNull(RS.Fields("saleprice31").Value) Then
                        tmp(ColCount) = FormatAmt(RS.Fields("saleprice31").Value, 2)
                    End If
                    ColCount = ColCount + 1
                End If
                ' The warranty date always uses dd-MM-yyyy, whatever company date type was used
                ' for the header.
                If ShowWarrantyDate = True Then
                    If Not IsDBNull(RS.Fields("Warrantydate").Value) Then
                        tmp(ColCount) = Format(RS.Fields("Warrantydate").Value, "dd-MM-yyyy")
                    End If
                    ColCount = ColCount + 1
                End If

                ' The description cells follow the column order desc1..desc20, and only the
                ' descriptions that were switched on take a cell.
                If MaintainDesc1 Then
                    If Not IsDBNull(RS.Fields("desc1").Value) Then
                        tmp(ColCount) = RS.Fields("desc1").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc2 Then
                    If Not IsDBNull(RS.Fields("desc2").Value) Then
                        tmp(ColCount) = RS.Fields("desc2").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc3 Then
                    If Not IsDBNull(RS.Fields("desc3").Value) Then
                        tmp(ColCount) = RS.Fields("desc3").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc4 Then
                    If Not IsDBNull(RS.Fields("desc4").Value) Then
                        tmp(ColCount) = RS.Fields("desc4").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc5 Then
                    If Not IsDBNull(RS.Fields("desc5").Value) Then
                        tmp(ColCount) = RS.Fields("desc5").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc6 Then
                    If Not IsDBNull(RS.Fields("desc6").Value) Then
                        tmp(ColCount) = RS.Fields("desc6").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc7 Then
                    If Not IsDBNull(RS.Fields("desc7").Value) Then
                        tmp(ColCount) = RS.Fields("desc7").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc8 Then
                    If Not IsDBNull(RS.Fields("desc8").Value) Then
                        tmp(ColCount) = RS.Fields("desc8").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc9 Then
                    If Not IsDBNull(RS.Fields("desc9").Value) Then
                        tmp(ColCount) = RS.Fields("desc9").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc10 Then
                    If Not IsDBNull(RS.Fields("desc10").Value) Then
                        tmp(ColCount) = RS.Fields("desc10").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc11 Then
                    If Not IsDBNull(RS.Fields("desc11").Value) Then
                        tmp(ColCount) = RS.Fields("desc11").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc12 Then
                    If Not IsDBNull(RS.Fields("desc12").Value) Then
                        tmp(ColCount) = RS.Fields("desc12").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc13 Then
                    If Not IsDBNull(RS.Fields("desc13").Value) Then
                        tmp(ColCount) = RS.Fields("desc13").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc14 Then
                    If Not IsDBNull(RS.Fields("desc14").Value) Then
                        tmp(ColCount) = RS.Fields("desc14").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc15 Then
                    If Not IsDBNull(RS.Fields("desc15").Value) Then
                        tmp(ColCount) = RS.Fields("desc15").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc16 Then
                    If Not IsDBNull(RS.Fields("desc16").Value) Then
                        tmp(ColCount) = RS.Fields("desc16").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc17 Then
                    If Not IsDBNull(RS.Fields("desc17").Value) Then
                        tmp(ColCount) = RS.Fields("desc17").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc18 Then
                    If Not IsDBNull(RS.Fields("desc18").Value) Then
                        tmp(ColCount) = RS.Fields("desc18").Value
                    End If
                    ColCount = ColCount + 1
                End If
                If MaintainDesc19 Then
                    If Not IsDBNull(RS.Fields("desc19").Value) Then
                        tmp(ColCount) = RS.Fields("desc19").Value
                    End If
                    ColCount = ColCount + 1
                End If

                If MaintainDesc20 Then
                    If Not IsDBNull(RS.Fields("desc20").Value) Then
                        tmp(ColCount) = RS.Fields("desc20").Value
                    End If
                    ColCount = ColCount + 1
                End If
                addrowinListviewNew(MastList, tmp, 0, 1, 1, 1, 0)
                ' The ListViewItem is created from the whole tmp array. Columns come first, and
                ' the remaining empty cells follow as extra subitems.
                Dim Mitem As New ListViewItem(tmp)
                ' A negative quantity for the serial itself (not the total for the item and
                ' location) colours the row red.
                If MQBalfc < 0 Then
                    Mitem.ForeColor = Color.Red
                End If
                ' The tag is a positional string split by ";". Index 0 is "ItemSerialNoHis", 2 is
                ' the as-on date, 4 is the item name, 5 to 7 are the location filter slots, 8 is
                ' the serial, 9 to 15 are filter slots 7 to 13, and 16 is "Y". A trailing ";"
                ' leaves an empty last field.
                Mitem.Tag = "ItemSerialNoHis" & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & _
                            ReportFilters.Item(3) & ";" & _
                            "Y" & ";" & _
                            RS.Fields("iName").Value & ";" & _
                            ReportFilters.Item(4) & ";" & _
                            ReportFilters.Item(5) & ";" & _
                            ReportFilters.Item(6) & ";" & _
                            RS.Fields("SerialNo").Value & ";" & _
                            ReportFilters.Item(7) & ";" & _
                            ReportFilters.Item(8) & ";" & _
                            ReportFilters.Item(9) & ";" & _
                            ReportFilters.Item(10) & ";" & _
                            ReportFilters.Item(11) & ";" & _
                            ReportFilters.Item(12) & ";" & _
                            ReportFilters.Item(13) & ";" & "Y;"

                MastList.Items.Add(Mitem)
            End If

            RS.MoveNext()



        Loop
        ' The recordset is closed and list painting is resumed before the footer totals are
        ' computed from the finished list.
        RS.Close()
        MastList.EndUpdate()


        ' The array returned by CalcTotalFooter replaces the caller's footer array through ByRef,
        ' so the caller sees this result and not the running totals built in the loop.
        Throw_Total_Footer = CalcTotalFooter(MastList, Throw_Total_Footer)
        ' The flags end in the same state as on the early-exit path. Because reportAbort is left
        ' True, the caller must reset it before the next load, or the next row loop stops on its
        ' first record.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub


End Class
