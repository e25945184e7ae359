' Loads the party price structure report into a details-mode ListView, from rows of the
' PartyPriceStracture table. Filter values in ReportFilters choose the columns, the header label
' texts and the WHERE clause of one SQL query. Each returned row is turned into one string array
' and added as a list item. The column-adding code and the row-filling code follow the same
' branches in the same order, so each value lands under its column. A shared
' AppGlobals.reportAbort flag lets the loop stop early, and every call ends by raising that flag
' and hiding the progress bar.
Imports ADODB
Imports System.Data.SQLite
Imports System.Windows.Forms

Partial Public Class MixReport


    ''' <summary>
    ''' Every argument is ByRef, so the labels, list, progress bar and ReportReload are changed in
    ''' place for the caller. ReportFilters is read by position: 0 to 2 are the account scope, the
    ''' account group name and the account or category name; 3 to 5 are the item scope, the item
    ''' group name and the item or category name; 6 and 7 are the from and to dates; 8 is Sale or
    ''' Purchase; 9 is the price structure type. Throw_Total_Footer is only passed on to
    ''' prn_HeadingFooting.
    ''' </summary>
    Sub loadPartyItemList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Its SrNo, read once per call, sets how many parameter columns (P1 to P5) appear and how
        ' many parameter fields are read from each row. Any value outside 1 to 5 adds none.
        Dim udtMasterConfig As ConfigurationInfo.udtInvParameterSetting
        ' These company switches decide the optional date, price, discount, markup and notional
        ' columns. The header code and the row code both read them, so the two always agree within
        ' one call.
        Dim udtCompanyConfig As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim MasterItemGrp As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim MasterPriceParameter As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        ' A 1-based count of rows read so far, used only for the progress bar.
        Dim tmpcounter As Long

        ' A call made while RefreshReport is checked and ReportReload is already True does not
        ' rebuild the list. It only raises AppGlobals.reportAbort and hides the progress bar. Any
        ' other call sets ReportReload so that the next such call takes this branch.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Sets the shared flags that mark the running report as stopped. Nothing is loaded on
            ' this path.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before anything else is built, so even a run that ends early counts as loaded
            ' for the next toggle check.
            ReportReload = True

            LableHading.Text = "List Of Price Structure"
            ' Columns are cleared along with the items because the column set depends on the
            ' filters and configuration of this call.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Called before the labels below are set, so the texts assigned in this method replace
            ' whatever prn_HeadingFooting put in Lbl_Header2 to Lbl_Header5.
            prn_HeadingFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim Records() As String
            Dim rs As Recordset
            Dim lvitem As ListViewItem
            ' -1 is the default parameter group code whenever the item filter does not name a
            ' single item or group.
            Dim ParameterCode As Long = -1
            Dim i As Integer
            Dim ref As String
            Dim udtItemGrpMstr As MasterConfig.udtMasterItemGrp

            ' The parameter group code comes from the item filter. For ONE it is taken from
            ' ReportFilters(5), looked up as master type 6 and mapped to its parameter group. For
            ' GROUP it is ReportFilters(4), looked up as master type 5. Any other scope keeps -1.
            If ReportFilters(3) = "ONE" Then
                ParameterCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(5), 6, 0))
            ElseIf ReportFilters(3) = "GROUP" Then
                ParameterCode = MasterData.MasterName2Code(ReportFilters(4), 5, 0)
            End If

            ' The group master is loaded for the derived code. Its ParameterConfigType then
            ' decides whether that code is kept.
            udtItemGrpMstr = MasterItemGrp.LoadItemGrpMaster(ParameterCode)

            ' A type of 0 means the group has no parameter setup of its own, so the general
            ' configuration for -1 is used instead.
            If udtItemGrpMstr.ParameterConfigType = 0 Then ParameterCode = -1

            ' Repeated for clarity: these scopes never set a code above, so they stay at -1 either
            ' way.
            If ReportFilters(3) = "ALL" Or ReportFilters(3) = "SELECTED" Or ReportFilters(3) = "CATEGORY" Then ParameterCode = -1
            ' For example, a single item whose group has a nonzero ParameterConfigType and SrNo 3
            ' adds the columns P1, P2 and P3. Each row then reads parameter1 to parameter3.
            udtMasterConfig = MasterPriceParameter.LoadConfigParameter(ParameterCode)


            ' When shown, the date column is always first, matching Records(0) in the row loop.
            If udtCompanyConfig.EnableDateWiseItemPricing = True Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            End If

            ' The "All" layout always has five fixed columns: Particulars, Party, Item, Party
            ' Group and Item Group. Rows of each type fill only the cells that apply to them and
            ' leave the rest blank.
            If ReportFilters(9) = "All" Then
                MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Party", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Item", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Group", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Group", 150, HorizontalAlignment.Left)

                ' SrNo n adds the columns P1 to Pn. The row loop reads the fields parameter1 to
                ' parameterN in the same order.
                If udtMasterConfig.SrNo = 1 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 2 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 3 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 4 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 5 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5", 100, HorizontalAlignment.Left)
                End If

            ElseIf ReportFilters(9) = "Party - Item Wise" Then
                ' The four two-column layouts show just the party side and the item side, with no
                ' parameter columns.
                MastList.Columns.Add("Party", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Item", 200, HorizontalAlignment.Left)
            ElseIf ReportFilters(9) = "Party - Item Group Wise" Then
                MastList.Columns.Add("Party", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Group", 200, HorizontalAlignment.Left)
            ElseIf ReportFilters(9) = "Party Group - Item Wise" Then
                MastList.Columns.Add("Party Group", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Item", 200, HorizontalAlignment.Left)
            ElseIf ReportFilters(9) = "Party Group - Item Group" Then
                MastList.Columns.Add("Party Group", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Group", 200, HorizontalAlignment.Left)
            ElseIf ReportFilters(9) = "Party - Item Parameter Wise" Then
                ' Same parameter column rule as the "All" layout, placed after Party and Item.
                MastList.Columns.Add("Party", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Item", 200, HorizontalAlignment.Left)

                If udtMasterConfig.SrNo = 1 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 2 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 3 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 4 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 5 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5", 100, HorizontalAlignment.Left)
                End If

            ElseIf ReportFilters(9) = "Party Group - Item Parameter Wise" Then

                ' The header reads Item, and the rows fill it from itemcode.
                MastList.Columns.Add("Party Group", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Item", 200, HorizontalAlignment.Left)

                If udtMasterConfig.SrNo = 1 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 2 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 3 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 4 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4", 100, HorizontalAlignment.Left)
                ElseIf udtMasterConfig.SrNo = 5 Then
                    MastList.Columns.Add("P1", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5", 100, HorizontalAlignment.Left)
                End If

            End If

            ' In party-item-wise sale price mode, MRP and Sale Price are always shown. Alt Price,
            ' Sub Price, Discount, Markup and Notional each depend on their own company switch.
            If udtCompanyConfig.udtInvPriceModeConfigDet.SalePriceMode_PartyItemWise Then
                MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Price", 100, HorizontalAlignment.Right)
                If udtCompanyConfig.AltUnit = True Then
                    MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
                End If
                If udtCompanyConfig.SubUnit = True Then
                    MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                End If
                If udtCompanyConfig.EnableItemWiseDiscount Then
                    MastList.Columns.Add("Discount", 120, HorizontalAlignment.Right)
                End If
                If udtCompanyConfig.EnableItemWiseMarkup Then
                    MastList.Columns.Add("Markup", 120, HorizontalAlignment.Right)
                End If
                If udtCompanyConfig.EnableNotional Then
                    MastList.Columns.Add("Notional", 120, HorizontalAlignment.Right)
                End If
            Else
                ' In other modes only Discount and Markup can appear, and each needs both its
                ' item-wise switch and its matching sale structure switch.
                If udtCompanyConfig.EnableItemWiseDiscount And udtCompanyConfig.EnableSaleDiscountStructure Then
                    MastList.Columns.Add("Discount", 120, HorizontalAlignment.Right)
                End If
                If udtCompanyConfig.EnableItemWiseMarkup And udtCompanyConfig.EnableSaleMarkupStructure Then
                    MastList.Columns.Add("Markup", 120, HorizontalAlignment.Right)
                End If
            End If


            ' The header texts echo the raw filter strings, such as the structure type, the
            ' account or group names, and the dates.
            Lbl_Header2.Text = "Price Structure Type : " & ReportFilters(9)

            ' There is no branch for SELECTED, so Lbl_Header3 keeps its earlier text in that case.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header3.Text = "All Accounts"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header3.Text = "Account Group Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header3.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header3.Text = "Category Name : " & ReportFilters(2)
            End If

            ' The date range header appears only when date-wise pricing is on, the same condition
            ' that adds the Date column and the date filter.
            If udtCompanyConfig.EnableDateWiseItemPricing = True Then
                If AppGlobals.Comp_CompanyDateType = CompanyDateTypeBS Then
                    Lbl_Header4.Text = "Date From : " & GetBSDate(ReportFilters(6)) & " To : " & GetBSDate(ReportFilters(7))
                Else
                    Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
                End If
            End If

            ' As with accounts, SELECTED has no branch here, and CATEGORY reuses ReportFilters(5)
            ' as the category name.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All Items"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "Item Group Name : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ONE" Then
                Lbl_Header5.Text = "Item Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "CATEGORY" Then
                Lbl_Header5.Text = "Category Name : " & ReportFilters(5)
            End If

            ' One fixed 31-slot buffer is reused for every row. The widest layout fills 18 slots:
            ' a date, 5 layout cells, 5 parameters and 7 price cells.
            ReDim Records(30)

            ' The query is built in this order: the voucher type, the structure type, the party
            ' filter, the item filter, the date range and then the ordering. Each step after the
            ' voucher type begins with "and".
            ref = " select * from PartyPriceStracture where "
            ' Sale maps to vchtype 9 and Purchase to vchtype 2.
            If ReportFilters(8) = "Sale" Then
                ref = ref & " vchtype=9 "
            ElseIf ReportFilters(8) = "Purchase" Then
                ref = ref & " vchtype=2 "
            End If

            ' The seven type strings map to type values 1 to 6, with no extra condition for All.
            ' These are the same numbers the All layout tests per row.
            If ReportFilters(9) = "All" Then
                ref = ref & " "
            ElseIf ReportFilters(9) = "Party - Item Wise" Then
                ref = ref & " and type=1 "
            ElseIf ReportFilters(9) = "Party - Item Group Wise" Then
                ref = ref & " and type=2 "
            ElseIf ReportFilters(9) = "Party Group - Item Wise" Then
                ref = ref & " and type=3 "
            ElseIf ReportFilters(9) = "Party Group - Item Group" Then
                ref = ref & " and type=4 "
            ElseIf ReportFilters(9) = "Party - Item Parameter Wise" Then
                ref = ref & " and type=5 "
            ElseIf ReportFilters(9) = "Party Group - Item Parameter Wise" Then
                ref = ref & " and type=6 "
            End If

            ' Names are turned into codes with master type 1 for an account group, 2 for an
            ' account and 101 for an account category. The category case matches parties through
            ' mastercategory.
            If ReportFilters(0) = "ALL" Then
                ref = ref & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The code returned by MasterName2Code is concatenated directly into the SQL text.
                ref = ref & " and partygrp = " & MasterData.MasterName2Code(ReportFilters(1), 1, 0) & "   "
            ElseIf ReportFilters(0) = "ONE" Then

                ref = ref & " and partycode = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "   "

            ElseIf ReportFilters(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedAccount is inserted into the IN list as it stands. It must
                ' already hold a comma-separated list of party codes.
                ref = ref & " and partycode in (" & AppGlobals.TempSelectedAccount & ")   "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ref = ref & " and partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))   "
            End If

            ' Item names are turned into codes with master type 5 for a group, 6 for an item and
            ' 121 for an item category. These mirror the party filter above.
            If ReportFilters(3) = "ALL" Then
                ref = ref & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ref = ref & " and itemgrp = " & MasterData.MasterName2Code(ReportFilters(4), 5, 0) & "   "
            ElseIf ReportFilters(3) = "ONE" Then
                ref = ref & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(5), 6, 0) & "   "
            ElseIf ReportFilters(3) = "SELECTED" Then
                ' AppGlobals.TempSelectedItem is inserted as it stands. It must be a
                ' comma-separated list of item codes.
                ref = ref & " and itemcode in ( " & AppGlobals.TempSelectedItem & ")    "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                ' The category filter uses a subquery on mastercategory, so any item linked to
                ' that category code passes.
                ref = ref & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & "))   "
            End If

            ' Both ends of the range are inclusive. The dates pass through ConvDateForDB so they
            ' match the storage format of the dated column.
            If udtCompanyConfig.EnableDateWiseItemPricing Then
                ref = ref & " and dated>=" & ConvDateForDB(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & ConvDateForDB(CDate(ReportFilters(7)), 0, False) & "   "
            End If
            ' Ordering by type groups rows of the same structure type together, which matters most
            ' in the All layout.
            ref = ref & " order by type "


            rs = New Recordset
            ' The recordset built on the line above is replaced by the one returned from
            ' RunSqlQueryReturn.
            rs = QueryExecutor.RunSqlQueryReturn(ref, 0)
            ' Starting at 1 makes the first row show a nonzero progress value.
            tmpcounter = 1
            Do While rs.EOF = False
                ' The loop stops at the first row it reaches once AppGlobals.reportAbort is True.
                ' Rows already added stay in the list. This method only ever sets the flag to
                ' True, so it must be False on entry for any row to load.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' The result is a percentage, rounded when stored in the Integer Value. For
                ' example, with 4 rows the bar shows 25, 50, 75 and 100; with 3 rows it shows 33,
                ' 67 and 100.
                PrgressBar.Value = tmpcounter / rs.RecordCount * 100
                tmpcounter = tmpcounter + 1

                ' Slots 0 through 10 are emptied before each row. Higher slots change only through
                ' the writes below.
                Records(0) = ""
                Records(1) = ""
                Records(2) = ""
                Records(3) = ""
                Records(4) = ""
                Records(5) = ""
                Records(6) = ""
                Records(7) = ""
                Records(8) = ""
                Records(9) = ""
                Records(10) = ""


                ' i is the next free slot. Each write below moves it on by one, so a cell's
                ' position equals its column index.
                i = 0

                ' The date cell comes first, as in the header: formatted as a BS date or as
                ' dd-MM-yyyy, according to the company date type.
                If udtCompanyConfig.EnableDateWiseItemPricing Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeBS Then
                        Records(i) = GetBSDate(rs.Fields("dated").Value)
                    Else
                        Records(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1
                End If

                ' In the All layout each row is labelled by its own type, and five cells are
                ' written in every case from 1 to 6. This keeps the parameter and price cells
                ' aligned across mixed types.
                If ReportFilters(9) = "All" Then

                    ' Cell order is Particulars, Party, Item, Party Group, Item Group. For
                    ' example, type 3 writes the label, blank, the item name, the party group name
                    ' and blank.
                    If rs.Fields("type").Value = 1 Then
                        Records(i) = "Party - Item Wise"
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("partycode").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("itemcode").Value)
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                    ElseIf rs.Fields("type").Value = 2 Then
                        Records(i) = "Party - Item Group Wise"
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("partycode").Value)
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("itemgrp").Value)
                        i = i + 1
                    ElseIf rs.Fields("type").Value = 3 Then
                        Records(i) = "Party Group - Item Wise"
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("itemcode").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("partygrp").Value)
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                    ElseIf rs.Fields("type").Value = 4 Then
                        Records(i) = "Party Group - Item Group"
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("partygrp").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("itemgrp").Value)
                        i = i + 1
                    ElseIf rs.Fields("type").Value = 5 Then
                        Records(i) = "Party - Item Parameter Wise"
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("partycode").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("itemcode").Value)
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                    ElseIf rs.Fields("type").Value = 6 Then
                        Records(i) = "Party Group - Item Parameter Wise"
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("itemcode").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterCode2Name(rs.Fields("partygrp").Value)
                        i = i + 1
                        Records(i) = ""
                        i = i + 1
                    End If

                    ' The parameter codes are shown as names through MasterParameterCode2Name,
                    ' with one cell per configured SrNo level.
                    If udtMasterConfig.SrNo = 1 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 2 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 3 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 4 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter4").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 5 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter4").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter5").Value)
                        i = i + 1
                    End If

                ElseIf ReportFilters(9) = "Party - Item Wise" Then
                    ' The two-column layouts write exactly two name cells, matching the two header
                    ' columns.
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("partycode").Value)
                    i = i + 1
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("itemcode").Value)
                    i = i + 1

                ElseIf ReportFilters(9) = "Party - Item Group Wise" Then
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("partycode").Value)
                    i = i + 1
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("itemgrp").Value)
                    i = i + 1

                ElseIf ReportFilters(9) = "Party Group - Item Wise" Then
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("partygrp").Value)
                    i = i + 1
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("itemcode").Value)
                    i = i + 1
                ElseIf ReportFilters(9) = "Party Group - Item Group" Then
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("partygrp").Value)
                    i = i + 1
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("itemgrp").Value)
                    i = i + 1
                ElseIf ReportFilters(9) = "Party - Item Parameter Wise" Then
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("partycode").Value)
                    i = i + 1
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("itemcode").Value)
                    i = i + 1
                    ' For example, with SrNo 2 and no date column, the cells are party, item,
                    ' parameter1 and parameter2 in slots 0 to 3, and the price cells start at slot
                    ' 4.
                    If udtMasterConfig.SrNo = 1 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 2 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 3 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 4 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter4").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 5 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter4").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter5").Value)
                        i = i + 1
                    End If

                ElseIf ReportFilters(9) = "Party Group - Item Parameter Wise" Then
                    ' The party group and item names are resolved from partygrp and itemcode.
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("partygrp").Value)
                    i = i + 1
                    Records(i) = MasterData.MasterCode2Name(rs.Fields("itemcode").Value)
                    i = i + 1
                    If udtMasterConfig.SrNo = 1 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 2 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 3 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 4 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter4").Value)
                        i = i + 1
                    ElseIf udtMasterConfig.SrNo = 5 Then
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter1").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter2").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter3").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter4").Value)
                        i = i + 1
                        Records(i) = MasterData.MasterParameterCode2Name(rs.Fields("parameter5").Value)
                        i = i + 1
                    End If
                End If

                ' These branches repeat the header's price column conditions exactly. Amounts go
                ' through FormatAmount to 2 places, while discount, markup and notional are stored
                ' as they come from the field.
                If udtCompanyConfig.udtInvPriceModeConfigDet.SalePriceMode_PartyItemWise Then
                    Records(i) = FormatAmount(rs.Fields("mrp").Value, 2)
                    i = i + 1
                    Records(i) = FormatAmount(rs.Fields("SalePrice").Value, 2)
                    i = i + 1
                    If udtCompanyConfig.AltUnit = True Then
                        Records(i) = FormatAmount(rs.Fields("altprice").Value, 2)
                        i = i + 1
                    End If
                    If udtCompanyConfig.SubUnit = True Then
                        Records(i) = FormatAmount(rs.Fields("subprice").Value, 2)
                        i = i + 1
                    End If
                    If udtCompanyConfig.EnableItemWiseDiscount Then
                        ' This value is not passed through FormatAmount, so it shows as the
                        ' field's own string form.
                        Records(i) = rs.Fields("CompDiscount").Value
                        i = i + 1
                    End If
                    If udtCompanyConfig.EnableItemWiseMarkup Then
                        Records(i) = rs.Fields("CompMarkup").Value
                        i = i + 1
                    End If
                    If udtCompanyConfig.EnableNotional Then
                        Records(i) = rs.Fields("Notional").Value
                        i = i + 1
                    End If
                Else
                    ' Both switches must be on, the same pairing the header uses, or the cells
                    ' would move out of line with their columns.
                    If udtCompanyConfig.EnableItemWiseDiscount And udtCompanyConfig.EnableSaleDiscountStructure Then
                        Records(i) = rs.Fields("CompDiscount").Value
                        i = i + 1
                    End If
                    If udtCompanyConfig.EnableItemWiseMarkup And udtCompanyConfig.EnableSaleMarkupStructure Then
                        Records(i) = rs.Fields("CompMarkup").Value
                        i = i + 1
                    End If
                End If


                ' The whole 31-slot array is passed, but only the cells that have a matching
                ' column are visible. Trace: date on, All, SrNo 2, party-item mode with only
                ' AltUnit gives 11 columns, with i ending at 11.
                lvitem = New ListViewItem(Records)
                MastList.Items.Add(lvitem)

                ' Advancing the cursor comes last so that every field read above refers to the
                ' current row.
                rs.MoveNext()


            Loop
            ' The recordset is closed only on the normal path. Exiting the loop through the abort
            ' check still reaches this line.
            rs.Close()
        End If

        ' These display settings run after both branches, so the list is in details view even on
        ' the abort path.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Applied after the columns exist, under the key "PartyItemList".
        ApplySetting("PartyItemList", MastList)

        ' This runs on every exit, so once a load finishes, the flag already reads as aborted for
        ' any later check.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
