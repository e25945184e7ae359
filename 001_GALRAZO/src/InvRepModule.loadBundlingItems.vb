' Builds a "Bundling of Items" inventory report in a ListView. Each row pairs a bundle item at a
' location (MC) and bin with one component item. The row shows the bundle's closing quantities,
' the component's bundled quantities and, when requested, prices, amounts and lot figures. The
' flags taken from ReportFilters decide four things at once: the column layout, the SQL select
' list, the group-by list and the order in which each row's cells are filled, so all four must
' stay in step. One SQL statement over masterbundle, with correlated subqueries into master1,
' tran2, MasterOpnItem and BundleUID, is run and walked once; repeated bundle and location cells
' are blanked for consecutive rows of the same item and MC. Numeric cells are added into
' Throw_Total_Footer at the index of their column, and the shared flags tmpentercnt and
' reportAbort, the progress bar and ReportReload coordinate with the calling form.
Imports System.Data.SqlClient
Imports System.IO.File
Imports System.Math
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO

Partial Public Class InvRepModule

    ''' <summary>
    ''' All controls and the footer array are passed ByRef and changed in place. ReportFilters is
    ''' read by position: 0 to 2 are the item filter, 3 to 5 the MC filter, 6 to 8 the bin filter, 9
    ''' and 10 the from and to dates, 12 the unit family, and 13 and 14 the Y/N switches for amounts
    ''' and lots. ReportReload records that a load has already happened.
    ''' </summary>
    Public Sub loadBundlingItems(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Service and settings objects come from AppGlobals; Common_Procedures supplies the
        ' decimal places and the EnableBin and ParameterDetails switches used throughout.
        Dim ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim Common_Procedures As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Compared with Comp_CompanyDateType to choose how the period dates are printed in the
        ' header.
        Const englishDate As String = CompanyDateTypeAD
        Dim ChildId As Long
        Dim QryString As String
        Dim VchFilterQuery As String
        Dim MainQty As Double
        Dim AltQty As Double
        Dim SubQty As Double
        Dim MainUnit As String
        Dim AltUnit As String
        Dim SubUnit As String
        Dim MasterInsert() As String
        Dim LvItems As ListViewItem
        Dim MasterName As String
        Dim SubAndMasterName As String
        Dim MCName As String
        Dim BinName As String
        Dim SubItemName As String
        Dim SubMUnit As String
        Dim SubAUnit As String
        Dim SubSUnit As String
        Dim Mrs As ADODB.Recordset
        Dim Subamount As Double
        Dim Submqty As Double
        Dim Subaqty As Double
        Dim Subsqty As Double
        Dim mccode As Long
        Dim bincode As Long
        Dim AvgMPrice As Double
        Dim TAvgMPrice As Double
        Dim AvgAPrice As Double
        Dim TAvgAprice As Double
        Dim AvgSPrice As Double
        Dim TAvgSPrice As Double
        Dim ItemCost As Double
        Dim ExtraFilterOnQueryString As String
        Dim OpnQuery As String
        Dim IList As Integer
        Dim PrevCap As String
        Dim MainItemCode As Long
        Dim TmpItemCode As Long
        Dim LotUID As String

        ' Column-family flags derived from ReportFilters(12), (13) and (14); they drive the column
        ' list, the select list, the group-by list and the cell-filling order, which must all
        ' agree.
        Dim IsMain As Boolean = False
        Dim IsAlt As Boolean = False
        Dim IsSub As Boolean = False
        Dim IsAmount As Boolean = False
        Dim IsLotUID As Boolean = False

        ' Per-lot quantities, read from the lotmain, lotAlt and lotSub columns only in lot mode.
        Dim TopnMainQty As Double
        Dim TopnAltQty As Double
        Dim TopnSubQty As Double

        ' When RefreshReport is ticked and a load has already happened, nothing is queried: the
        ' method only raises the stop flags and hides the progress bar, leaving the existing rows
        ' in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with RefreshReport ticked takes the
            ' branch above.
            ReportReload = True
            LableHading.Text = "Bundling of Items"


            ' Rows and columns are rebuilt from scratch because the column set depends on the
            ' current flags.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Any value other than All, Main, Alternate or Sub leaves all three unit flags False;
            ' then no component quantity can be non-zero and no rows are added.
            If ReportFilters(12) = "All" Then
                IsMain = True
                IsAlt = True
                IsSub = True
            Else
                If ReportFilters(12) = "Main" Then IsMain = True
                If ReportFilters(12) = "Alternate" Then IsAlt = True
                If ReportFilters(12) = "Sub" Then IsSub = True
            End If

            If ReportFilters(13) = "Y" Then IsAmount = True
            If ReportFilters(14) = "Y" Then IsLotUID = True

            ' Column order here must match the order in which each row fills MasterInsert: bundle
            ' name and location, bundle qty/unit/optional price per family and bundle amount, then
            ' lot columns, then component name and the same family blocks. The widest layout (all
            ' families, amounts and lots) is 27 columns.
            MastList.Columns.Add("Bundle Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Location", 200, HorizontalAlignment.Left)

            ' In each family block the price column exists only when amounts are on, and the
            ' row-filling code skips that slot under the same condition.
            If IsMain = True Then MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
            If IsMain = True Then MastList.Columns.Add("Main Units", 100, HorizontalAlignment.Left)
            If IsAmount = True And IsMain = True Then MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)

            If IsAlt = True Then MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
            If IsAlt = True Then MastList.Columns.Add("Alt. Units", 100, HorizontalAlignment.Left)
            If IsAmount = True And IsAlt = True Then MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)

            If IsSub = True Then MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            If IsSub = True Then MastList.Columns.Add("Sub Units", 100, HorizontalAlignment.Left)
            If IsAmount = True And IsSub = True Then MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
            If IsAmount = True Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            ' Lot columns sit between the bundle block and the component block, one quantity
            ' column per enabled family.
            If IsLotUID = True Then MastList.Columns.Add("Lot Id", 100, HorizontalAlignment.Left)
            If IsMain = True And IsLotUID = True Then MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
            If IsAlt = True And IsLotUID = True Then MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
            If IsSub = True And IsLotUID = True Then MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)

            ' The component block below repeats the bundle block's layout, with its own Amount
            ' column.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

            If IsMain = True Then MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
            If IsMain = True Then MastList.Columns.Add("Main Units", 100, HorizontalAlignment.Left)
            If IsAmount = True And IsMain = True Then MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)

            If IsAlt = True Then MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
            If IsAlt = True Then MastList.Columns.Add("Alt. Units", 100, HorizontalAlignment.Left)
            If IsAmount = True And IsAlt = True Then MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)

            If IsSub = True Then MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            If IsSub = True Then MastList.Columns.Add("Sub Units", 100, HorizontalAlignment.Left)
            If IsAmount = True And IsSub = True Then MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
            If IsAmount = True Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            ' Details view is what makes these columns visible at all.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called only after every column exists, under the report key BundlingItems.
            SetListViewColumnOrderArray("BundlingItems", MastList)

            ' Gives 31 slots (0 to 30), enough for the 27-column widest layout.
            ReDim MasterInsert(30)

            ' Report dates come from ReportFilters(9) and (10); the non-AD branch prints them as
            ' dd-MM-yyyy.
            If Comp_CompanyDateType = englishDate Then
                Lbl_Header2.Text = "From : " & EnglishDateText(CDate(ReportFilters(9))) & " To : " & EnglishDateText(CDate(ReportFilters(10)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
            End If

            ' The default caption remains when ReportFilters(0) is SELECTED or any value not
            ' tested below.
            Lbl_Header4.Text = "Selected Items"
            If ReportFilters(0) = "ALL" Then Lbl_Header4.Text = "All Items"
            If ReportFilters(0) = "GROUP" Then Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            If ReportFilters(0) = "ONE" Then Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            If ReportFilters(0) = "CATEGORY" Then Lbl_Header4.Text = "Category Name : " & ReportFilters(2)

            If ReportFilters(3) = "ALL" Then Lbl_Header5.Text = "All MCs"
            If ReportFilters(3) = "GROUP" Then Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
            If ReportFilters(3) = "ONE" Then Lbl_Header5.Text = "MC Name : " & ReportFilters(5)


            ' The single-bin caption is set first and then overwritten for the ALL and Under MC
            ' modes; it is set even when EnableBin is off, though the bin filter itself applies
            ' only when bins are enabled.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(8)
            If ReportFilters(6) = "ALL" Then Lbl_Header3.Text = "All Bin"
            If ReportFilters(6) = "Under MC" Then Lbl_Header3.Text = "Under MC Name : " & ReportFilters(7)

            ' This voucher exclusion is appended both to the tran2 subqueries and to the outer
            ' masterbundle filter. Because AND binds tighter than OR, the inner select returns
            ' vouchers that match both the adjrectype and vchtype lists, or that belong to one of
            ' the listed series, and all of those are left out.
            VchFilterQuery = " and vchtype not in (12,13,26,27,28,29,30,31,32,39,36) "
            VchFilterQuery = VchFilterQuery & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2) "
            VchFilterQuery = VchFilterQuery & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"

            ' The period filter runs from the from date to the to date inclusive; OpnQuery covers
            ' every date before the from date.
            ExtraFilterOnQueryString = " dated>=" & SqlDateText(CDate(ReportFilters(9)), 0, False) & " and dated<=" & SqlDateText(CDate(ReportFilters(10)), 0, False) & " "

            OpnQuery = " dated<" & SqlDateText(CDate(ReportFilters(9)), 0, False) & "  "

            ' The select is wrapped as derived table v so that the final ORDER BY can use the name
            ' aliases computed inside.
            QryString = " select * from ( "

            ' Names of the bundle item, MC, bin and component (GridItemCode) come from correlated
            ' lookups into master1.
            QryString = QryString & " select itemcode,(select name from master1 where code=masterbundle.itemcode) as IName"
            QryString = QryString & ",mccode,(select name from master1 where code=masterbundle.mccode) as MCName"
            QryString = QryString & ",bincode,(select name from master1 where code=masterbundle.bincode) as BinName"
            QryString = QryString & ",GridItemCode,(select name from master1 where code=masterbundle.GridItemCode) as SubIname"
            ' Each family adds its columns only when selected, so its fields exist in the
            ' recordset only then; the loop reads them under the same flags.
            If IsMain = True Then
                ' The bundle's main quantity is assembled in the loop from three parts: tran2 v145
                ' movement inside the period, tran2 movement before it, and the opening figure v1
                ' in MasterOpnItem. These match only item and MC, not bin, so every bin row of the
                ' same item and MC gets the same bundle quantity.
                QryString = QryString & ",(select name from master1 where code=(select m1.v1 from master1 as m1 where m1.code=masterbundle.itemcode)) as MUnit"
                QryString = QryString & ",(select sum(v145) from tran2 where " & ExtraFilterOnQueryString & " and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode " & VchFilterQuery & " ) as Mqty "
                QryString = QryString & ",(select sum(v145) from tran2 where " & OpnQuery & " and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode " & VchFilterQuery & " ) as TOpnMqty "
                QryString = QryString & ",(select sum(v1) from MasterOpnItem where mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode) as OpnMqty"
                ' MainUnit and sum(MainQty) come from masterbundle itself and give the component's
                ' unit and bundled quantity for the group.
                QryString = QryString & ",MainUnit,(select name from master1 where code=masterbundle.MainUnit) as SubMUnit"
                QryString = QryString & ",sum(MainQty) as Submqty"
            End If
            If IsAlt = True Then
                ' The alternate family mirrors the main one, using tran2 v146, opening v2 and the
                ' unit code in the item's v4.
                QryString = QryString & ",(select name from master1 where code=(select m1.v4 from master1 as m1 where m1.code=masterbundle.itemcode)) as AUnit"
                QryString = QryString & ",(select sum(v146) from tran2 where " & ExtraFilterOnQueryString & " and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode " & VchFilterQuery & " ) as Aqty "
                QryString = QryString & ",(select sum(v146) from tran2 where " & OpnQuery & " and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode " & VchFilterQuery & " ) as TOpnAqty "
                QryString = QryString & ",(select sum(v2) from MasterOpnItem where mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode) as OpnAqty"
                QryString = QryString & ",AltUnit,(select name from master1 where code=masterbundle.AltUnit) as SubAUnit"
                QryString = QryString & ",sum(AltQty) as Subaqty"
            End If
            If IsSub = True Then
                ' The sub family mirrors it, using tran2 v147, opening v3 and the unit code in the
                ' item's v8.
                QryString = QryString & ",(select name from master1 where code=(select m1.v8 from master1 as m1 where m1.code=masterbundle.itemcode)) as SUnit"
                QryString = QryString & ",(select sum(v147) from tran2 where " & ExtraFilterOnQueryString & " and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode " & VchFilterQuery & " ) as Sqty "
                QryString = QryString & ",(select sum(v147) from tran2 where " & OpnQuery & " and mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode " & VchFilterQuery & " ) as TOpnSqty "
                QryString = QryString & ",(select sum(v3) from MasterOpnItem where mastercode1=masterbundle.itemcode and mastercode2=masterbundle.mccode) as OpnSqty"
                QryString = QryString & ",SubUnit,(select name from master1 where code=masterbundle.SubUnit) as SubSUnit"
                QryString = QryString & ",sum(SubQty) as Subsqty "
            End If
            ' Subamt is the component's summed grid amount; dividing it by the component
            ' quantities gives the component prices.
            If IsAmount = True Then QryString = QryString & ",sum(GrdTag_GrdAmount) as Subamt"
            ' LotUID becomes a grouping key, and each lot's quantities are read from BundleUID for
            ' the same item, MC, bin and lot within the period.
            If IsLotUID = True Then
                QryString = QryString & ",LotUID"
                If IsMain = True Then
                    QryString = QryString & ",(select sum(MainQty) from BundleUID where " & ExtraFilterOnQueryString & " and MasterCode1=masterbundle.itemcode and MasterCode2=masterbundle.mccode and BinCode=masterbundle.bincode and LotUID=masterbundle.LotUID) as lotmain"
                End If
                If IsAlt = True Then
                    QryString = QryString & ",(select sum(AltQty)  from BundleUID where " & ExtraFilterOnQueryString & " and MasterCode1=masterbundle.itemcode and MasterCode2=masterbundle.mccode and BinCode=masterbundle.bincode and LotUID=masterbundle.LotUID) as lotAlt"
                End If

                If IsSub = True Then
                    QryString = QryString & ",(select sum(SubQty)  from BundleUID where " & ExtraFilterOnQueryString & " and MasterCode1=masterbundle.itemcode and MasterCode2=masterbundle.mccode and BinCode=masterbundle.bincode and LotUID=masterbundle.LotUID) as lotSub"
                End If
            End If
            ' The outer filter applies the same period and voucher exclusion to the masterbundle
            ' rows.
            QryString = QryString & " from masterbundle where " & ExtraFilterOnQueryString & " " & VchFilterQuery & " "

            If ReportFilters(0) = "GROUP" Then
                ' The ItemGroupCodeList text is placed directly before -1 inside IN (...), so the
                ' SQL stays valid only if that text is empty or ends in a comma; an empty list
                ' gives IN (-1).
                QryString = QryString & " and  itemcode in (select code from master1 where parentgrp in (" & ItemGroupCodeList(ReportFilters(1)) & "-1))"
            End If
            If ReportFilters(0) = "ONE" Then
                QryString = QryString & " and itemcode = " & MasterService.MasterName2Code(ReportFilters(2), 6) & ""
            End If
            If ReportFilters(0) = "SELECTED" Then
                ' TempSelectedItem is inserted as it stands and must already be a comma-separated
                ' list of codes; TempSelectedMC below follows the same rule.
                QryString = QryString & " and itemcode in ( " & TempSelectedItem & ") "
            End If
            If ReportFilters(0) = "CATEGORY" Then
                QryString = QryString & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterService.MasterName2Code(ReportFilters(2), 121) & "))"
            End If
            If ReportFilters(3) = "GROUP" Then
                ' The McGroupCodeList text follows the same rule as the item group list: it is
                ' placed directly before -1.
                QryString = QryString & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & McGroupCodeList(ReportFilters(4)) & "-1))"
            End If

            If ReportFilters(3) = "SELECTED" Then
                QryString = QryString & " and mccode in (" & TempSelectedMC & ")"
            End If
            If ReportFilters(3) = "ONE" Then
                QryString = QryString & " and mccode = " & MasterService.MasterName2Code(ReportFilters(5), 11) & ""
            End If

            ' Bin filters apply only when bins are enabled; Under MC narrows mccode again, using
            ' the name in ReportFilters(7).
            If Common_Procedures.EnableBin = True Then
                If ReportFilters(6) = "Under MC" Then
                    QryString = QryString & " and mccode = " & MasterService.MasterName2Code(ReportFilters(7), 11) & " "
                End If
                If ReportFilters(6) = "ONE" Then
                    QryString = QryString & " and Bincode = " & MasterService.MasterName2Code(ReportFilters(8), 130) & " "
                End If
            End If

            ' Gives one result row per bundle item, MC, bin and component, plus the unit codes and
            ' lot when they are enabled; every non-aggregated column added to the select list must
            ' also appear here.
            QryString = QryString & " group by itemcode,mccode,bincode,GridItemCode"
            If IsMain = True Then QryString = QryString & ",MainUnit"
            If IsAlt = True Then QryString = QryString & ",AltUnit"
            If IsSub = True Then QryString = QryString & ",SubUnit"
            If IsLotUID = True Then QryString = QryString & ",LotUID"

            ' Rows are sorted by names, so the blanking of repeated cells below follows item name,
            ' then MC name, then bin name.
            QryString = QryString & " ) as v order by IName,MCName,BinName"
            If IsLotUID = True Then QryString = QryString & ",LotUID"

            Mrs = New ADODB.Recordset
            ' RecordCount of this recordset drives the progress bar below.
            Mrs = ExecuteQuery.RunSqlQueryReturn(QryString, 1)
            ChildId = 1

            ' These sentinel keys can never match a real row, so the first added row always prints
            ' its bundle name, location, quantities and lot cells.
            PrevCap = "-999999999999"
            SubAndMasterName = "-999999999999"
            TmpItemCode = -9999999

            ' The loop stops as soon as reportAbort is True, so it must be False on entry for any
            ' rows to load; this method sets it True at its end.
            While Mrs.EOF = False
                If reportAbort = True Then Exit While
                ' The value is ChildId/RecordCount*100, taken before ChildId advances; with 3 rows
                ' it shows 33, 67 and 100 once rounded into the integer property.
                PrgressBar.Value = (ChildId / Mrs.RecordCount) * 100
                ChildId += 1

                ' Every slot and every per-row local is reset because the locals are reused across
                ' iterations; fields of disabled families must read as zero or empty.
                For INLOOP As Integer = 0 To 29
                    MasterInsert(INLOOP) = ""
                Next

                LotUID = ""

                MasterName = ""
                MCName = ""
                BinName = ""
                SubItemName = ""
                MainUnit = ""
                AltUnit = ""
                SubUnit = ""
                SubMUnit = ""
                SubAUnit = ""
                SubSUnit = ""
                MainItemCode = 0
                mccode = 0
                bincode = 0

                MainQty = 0
                AltQty = 0
                SubQty = 0

                Submqty = 0
                Subaqty = 0
                Subsqty = 0

                AvgMPrice = 0
                AvgAPrice = 0
                AvgSPrice = 0

                TAvgMPrice = 0
                TAvgAprice = 0
                TAvgSPrice = 0

                ItemCost = 0
                Subamount = 0

                TopnMainQty = 0
                TopnAltQty = 0
                TopnSubQty = 0

                ' Lot fields exist only in lot mode, and each lot quantity only for an enabled
                ' family, so each read is guarded by the flags that built the query.
                If IsLotUID = True Then
                    If IsDBNull(Mrs.Fields("LotUID").Value) = False Then LotUID = Mrs.Fields("LotUID").Value
                    If IsMain = True Then If IsDBNull(Mrs.Fields("lotmain").Value) = False Then TopnMainQty = Mrs.Fields("lotmain").Value
                    If IsAlt = True Then If IsDBNull(Mrs.Fields("lotAlt").Value) = False Then TopnAltQty = Mrs.Fields("lotAlt").Value
                    If IsSub = True Then If IsDBNull(Mrs.Fields("lotSub").Value) = False Then TopnSubQty = Mrs.Fields("lotSub").Value
                End If

                ' Null names and codes become empty text or zero instead of failing the
                ' conversion.
                If IsDBNull(Mrs.Fields("IName").Value) = False Then MasterName = Mrs.Fields("IName").Value
                If IsDBNull(Mrs.Fields("MCName").Value) = False Then MCName = Mrs.Fields("MCName").Value
                If IsDBNull(Mrs.Fields("BinName").Value) = False Then BinName = Mrs.Fields("BinName").Value
                If IsDBNull(Mrs.Fields("SubIname").Value) = False Then SubItemName = Mrs.Fields("SubIname").Value


                If IsDBNull(Mrs.Fields("itemcode").Value) = False Then MainItemCode = Mrs.Fields("itemcode").Value
                If IsDBNull(Mrs.Fields("mccode").Value) = False Then mccode = Mrs.Fields("mccode").Value
                If IsDBNull(Mrs.Fields("bincode").Value) = False Then bincode = Mrs.Fields("bincode").Value



                ' ItemCost is the bundle's costing value for its item and MC as of the to date; it
                ' is fetched again on every row, even when consecutive rows share the item and MC.
                If IsAmount = True Then
                    ItemCost = MasterService.ItemCostingValue(MainItemCode, mccode, CDate(ReportFilters(10)))
                    If IsDBNull(Mrs.Fields("Subamt").Value) = False Then Subamount = Mrs.Fields("Subamt").Value
                End If

                If IsMain = True Then
                    If IsDBNull(Mrs.Fields("MUnit").Value) = False Then MainUnit = Mrs.Fields("MUnit").Value
                    If IsDBNull(Mrs.Fields("SubMUnit").Value) = False Then SubMUnit = Mrs.Fields("SubMUnit").Value

                    ' The closing quantity is period movement plus earlier movement plus opening.
                    ' For example, 10 + 30 + 10 = 50, and an ItemCost of 500 then gives a bundle
                    ' main price of 10.
                    If IsDBNull(Mrs.Fields("Mqty").Value) = False Then MainQty = MainQty + Mrs.Fields("Mqty").Value
                    If IsDBNull(Mrs.Fields("TOpnMqty").Value) = False Then MainQty = MainQty + Mrs.Fields("TOpnMqty").Value
                    If IsDBNull(Mrs.Fields("OpnMqty").Value) = False Then MainQty = MainQty + Mrs.Fields("OpnMqty").Value
                    If IsDBNull(Mrs.Fields("Submqty").Value) = False Then Submqty = Mrs.Fields("Submqty").Value



                    ' A zero quantity leaves the price at 0 instead of dividing by zero; every
                    ' price below follows the same rule.
                    If MainQty <> 0 Then
                        AvgMPrice = ItemCost / MainQty
                    End If

                    ' The component price is the component amount over its own quantity; for
                    ' example, a Subamt of 120 over a Submqty of 4 gives 30.
                    If Submqty <> 0 Then
                        TAvgMPrice = Subamount / Submqty
                    End If
                End If

                ' The alternate block repeats the main logic with the A columns, and the sub block
                ' below uses the S columns.
                If IsAlt = True Then
                    If IsDBNull(Mrs.Fields("AUnit").Value) = False Then AltUnit = Mrs.Fields("AUnit").Value
                    If IsDBNull(Mrs.Fields("SubAUnit").Value) = False Then SubAUnit = Mrs.Fields("SubAUnit").Value

                    If IsDBNull(Mrs.Fields("Aqty").Value) = False Then AltQty = AltQty + Mrs.Fields("Aqty").Value
                    If IsDBNull(Mrs.Fields("TOpnAqty").Value) = False Then AltQty = AltQty + Mrs.Fields("TOpnAqty").Value
                    If IsDBNull(Mrs.Fields("OpnAqty").Value) = False Then AltQty = AltQty + Mrs.Fields("OpnAqty").Value

                    If IsDBNull(Mrs.Fields("Subaqty").Value) = False Then Subaqty = Mrs.Fields("Subaqty").Value


                    If AltQty <> 0 Then
                        AvgAPrice = ItemCost / AltQty
                    End If

                    If Subaqty <> 0 Then
                        TAvgAprice = Subamount / Subaqty
                    End If
                End If

                If IsSub = True Then
                    If IsDBNull(Mrs.Fields("SUnit").Value) = False Then SubUnit = Mrs.Fields("SUnit").Value
                    If IsDBNull(Mrs.Fields("SubSUnit").Value) = False Then SubSUnit = Mrs.Fields("SubSUnit").Value
                    If IsDBNull(Mrs.Fields("Sqty").Value) = False Then SubQty = SubQty + Mrs.Fields("Sqty").Value
                    If IsDBNull(Mrs.Fields("TOpnSqty").Value) = False Then SubQty = SubQty + Mrs.Fields("TOpnSqty").Value
                    If IsDBNull(Mrs.Fields("OpnSqty").Value) = False Then SubQty = SubQty + Mrs.Fields("OpnSqty").Value

                    If IsDBNull(Mrs.Fields("Subsqty").Value) = False Then Subsqty = Mrs.Fields("Subsqty").Value


                    If SubQty <> 0 Then
                        AvgSPrice = ItemCost / SubQty
                    End If

                    If Subsqty <> 0 Then
                        TAvgSPrice = Subamount / Subsqty
                    End If
                End If

                ' IList is both the write position in MasterInsert and the footer index, so each
                ' value lands in the column and total slot with the same number.
                IList = 0


                ' A row is added only if an enabled family has a non-zero component quantity;
                ' disabled families stay 0 and so never keep a row.
                If Subsqty <> 0 Or Subaqty <> 0 Or Submqty <> 0 Then


                    ' The bundle name is printed only when the item code differs from that of the
                    ' previous added row; TmpItemCode is updated right after this check.
                    If TmpItemCode <> MainItemCode Then
                        MasterInsert(IList) = MasterName
                        IList = IList + 1
                    Else
                        MasterInsert(IList) = ""
                        IList = IList + 1
                    End If

                    TmpItemCode = MainItemCode

                    ' SubAndMasterName joins the item and MC codes with Æ as a separator. When the
                    ' previous added row had the same pair, the location and all bundle cells are
                    ' blanked. For example, rows (item 5, MC 2, part A), (5, 2, B) and (5, 3, A)
                    ' give full bundle cells, then all blanks, then a blank name but MC 3's
                    ' location and quantities.
                    If SubAndMasterName <> CStr(MainItemCode) & "Æ" & CStr(mccode) & "Æ" Then
                        MasterInsert(IList) = MCName
                        IList = IList + 1
                    Else
                        MasterInsert(IList) = ""
                        IList = IList + 1
                    End If

                    If SubAndMasterName <> CStr(MainItemCode) & "Æ" & CStr(mccode) & "Æ" Then
                        If IsMain = True Then
                            MasterInsert(IList) = FormatQuantity(CStr(MainQty), Common_Procedures.QtyDecimal)

                            ' Footer slots may hold empty text, so they are set to 0 first; the
                            ' slot is then added numerically and rounded to 2 places, whatever the
                            ' display decimals. Because bundle cells are written once per item and
                            ' MC pair, each bundle quantity is counted once, not once per
                            ' component.
                            If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                            Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(MainQty), 2)
                            IList = IList + 1

                            MasterInsert(IList) = MainUnit
                            IList = IList + 1

                            If IsAmount = True Then
                                MasterInsert(IList) = FormatRound(AvgMPrice, Common_Procedures.ItemPriceDecimal)
                                IList = IList + 1
                            End If
                        End If

                        If IsAlt = True Then
                            MasterInsert(IList) = FormatQuantity(CStr(AltQty), Common_Procedures.AltQtyDecimal)

                            If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                            Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(AltQty), 2)
                            IList = IList + 1

                            MasterInsert(IList) = AltUnit
                            IList = IList + 1

                            If IsAmount = True Then
                                MasterInsert(IList) = FormatRound(AvgAPrice, Common_Procedures.ItemPriceDecimal)
                                IList = IList + 1
                            End If
                        End If

                        If IsSub = True Then
                            MasterInsert(IList) = FormatQuantity(CStr(SubQty), Common_Procedures.SubUnitDecimal)

                            If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                            Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(SubQty), 2)
                            IList = IList + 1

                            MasterInsert(IList) = SubUnit
                            IList = IList + 1

                            If IsAmount = True Then
                                MasterInsert(IList) = FormatRound(AvgSPrice, Common_Procedures.ItemPriceDecimal)
                                IList = IList + 1
                            End If

                        End If

                        ' The bundle amount is the costing value itself, shown with the currency
                        ' decimals.
                        If IsAmount = True Then
                            MasterInsert(IList) = FormatRound(ItemCost, CurrencyDecimalPlace)

                            If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                            Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(ItemCost), 2)
                            IList = IList + 1

                        End If
                    Else

                        ' The blank cells must match the filled branch in count and order so that
                        ' the later columns keep their positions.
                        If IsMain = True Then
                            MasterInsert(IList) = ""
                            IList = IList + 1

                            MasterInsert(IList) = ""
                            IList = IList + 1

                            If IsAmount = True Then
                                MasterInsert(IList) = ""
                                IList = IList + 1
                            End If
                        End If

                        If IsAlt = True Then
                            MasterInsert(IList) = ""
                            IList = IList + 1

                            MasterInsert(IList) = ""
                            IList = IList + 1

                            If IsAmount = True Then
                                MasterInsert(IList) = ""
                                IList = IList + 1
                            End If
                        End If

                        If IsSub = True Then
                            MasterInsert(IList) = ""
                            IList = IList + 1

                            MasterInsert(IList) = ""
                            IList = IList + 1

                            If IsAmount = True Then
                                MasterInsert(IList) = ""
                                IList = IList + 1
                            End If

                        End If

                        If IsAmount = True Then
                            MasterInsert(IList) = ""
                            IList = IList + 1
                        End If

                    End If

                    ' Both keys are stored only after they are compared, so each comparison is
                    ' against the previous added row.
                    SubAndMasterName = CStr(MainItemCode) & "Æ" & CStr(mccode) & "Æ"

                    ' PrevCap adds the lot id to the item and MC key, so lot cells print once per
                    ' lot within an item and MC; without lot mode LotUID stays empty, and the key
                    ' changes only with item or MC.
                    If PrevCap <> LotUID & "Æ" & CStr(MainItemCode) & "Æ" & CStr(mccode) & "Æ" Then

                        If IsLotUID = True Then
                            MasterInsert(IList) = LotUID
                            IList = IList + 1

                            If IsMain = True Then
                                ' Lot quantities are added to the footer only on the row where
                                ' they are printed, so each lot is counted once.
                                MasterInsert(IList) = FormatQuantity(CStr(TopnMainQty), Common_Procedures.QtyDecimal)

                                If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                                Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(TopnMainQty), 2)
                                IList = IList + 1

                            End If

                            If IsAlt = True Then
                                MasterInsert(IList) = FormatQuantity(CStr(TopnAltQty), Common_Procedures.AltQtyDecimal)

                                If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                                Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(TopnAltQty), 2)
                                IList = IList + 1
                            End If

                            If IsSub = True Then
                                MasterInsert(IList) = FormatQuantity(CStr(TopnSubQty), Common_Procedures.SubUnitDecimal)

                                If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                                Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(TopnSubQty), 2)
                                IList = IList + 1
                            End If
                        End If

                    Else

                        ' Blank lot cells keep the component columns in their positions.
                        If IsLotUID = True Then
                            MasterInsert(IList) = ""
                            IList = IList + 1

                            If IsMain = True Then
                                MasterInsert(IList) = ""
                                IList = IList + 1
                            End If

                            If IsAlt = True Then
                                MasterInsert(IList) = ""
                                IList = IList + 1
                            End If

                            If IsSub = True Then
                                MasterInsert(IList) = ""
                                IList = IList + 1
                            End If

                        End If

                    End If

                    PrevCap = LotUID & "Æ" & CStr(MainItemCode) & "Æ" & CStr(mccode) & "Æ"

                    ' Component cells are filled on every added row, so their footer totals
                    ' include every component row.
                    MasterInsert(IList) = SubItemName
                    IList = IList + 1

                    If IsMain = True Then
                        MasterInsert(IList) = FormatQuantity(CStr(Submqty), Common_Procedures.QtyDecimal)

                        If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                        Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(Submqty), 2)

                        IList = IList + 1

                        MasterInsert(IList) = SubMUnit
                        IList = IList + 1

                        If IsAmount = True Then
                            ' The component price uses the component's own amount and quantity,
                            ' not the bundle's costing value.
                            MasterInsert(IList) = FormatRound(TAvgMPrice, Common_Procedures.ItemPriceDecimal)
                            IList = IList + 1
                        End If
                    End If

                    If IsAlt = True Then
                        MasterInsert(IList) = FormatQuantity(CStr(Subaqty), Common_Procedures.AltQtyDecimal)

                        If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                        Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(Subaqty), 2)

                        IList = IList + 1

                        MasterInsert(IList) = SubAUnit
                        IList = IList + 1

                        If IsAmount = True Then
                            MasterInsert(IList) = FormatRound(TAvgAprice, Common_Procedures.ItemPriceDecimal)
                            IList = IList + 1
                        End If
                    End If

                    If IsSub = True Then
                        MasterInsert(IList) = FormatQuantity(CStr(Subsqty), Common_Procedures.SubUnitDecimal)

                        If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                        Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(Subsqty), 2)

                        IList = IList + 1

                        MasterInsert(IList) = SubSUnit
                        IList = IList + 1

                        If IsAmount = True Then
                            MasterInsert(IList) = FormatRound(TAvgSPrice, Common_Procedures.ItemPriceDecimal)
                            IList = IList + 1
                        End If

                    End If

                    If IsAmount = True Then
                        ' The component amount is the summed grid amount for the group, and it is
                        ' added into the last footer slot.
                        MasterInsert(IList) = FormatRound(Subamount, CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(IList))) = 0 Then Throw_Total_Footer(IList) = 0
                        Throw_Total_Footer(IList) = FormatRound(Throw_Total_Footer(IList) + CDbl(Subamount), 2)

                        IList = IList + 1
                    End If

                    ' One ListViewItem is made per added row; slots after the last filled column
                    ' stay blank.
                    LvItems = New ListViewItem(MasterInsert)

                    ' The Tag holds a semicolon-separated drill-down record: the kind (lotwise or
                    ' bundling), bundle name, component name, ReportFilters(3) to (13), the lot id
                    ' in lot mode, then Y or N from ParameterDetails. The fields are positional,
                    ' and the four variants differ only in prefix, lot id and flag.
                    If IsLotUID = True Then
                        If Common_Procedures.ParameterDetails = True Then

                            LvItems.Tag = "lotwise;" & MasterName & ";" & SubItemName & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & LotUID & ";" & "Y" & ";"

                        Else
                            LvItems.Tag = "lotwise;" & MasterName & ";" & SubItemName & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & LotUID & ";" & "N" & ";"
                        End If
                    Else
                        If Common_Procedures.ParameterDetails = True Then
                            LvItems.Tag = "bundling;" & MasterName & ";" & SubItemName & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "Y" & ";"

                        Else
                            LvItems.Tag = "bundling;" & MasterName & ";" & SubItemName & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "N" & ";"

                        End If
                    End If

                    MastList.Items.Add(LvItems)
                End If
                ' MoveNext also runs for skipped rows, so every recordset row is visited unless
                ' the loop is aborted.
                Mrs.MoveNext()
            End While
        End If
        ' Both branches end here: the flags are raised, the progress bar is hidden and pending UI
        ' messages are processed.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
