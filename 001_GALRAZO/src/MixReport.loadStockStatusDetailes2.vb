' Fills a ListView with a detailed stock status report, adding a row for each item that has
' opening stock or movement in the period, with opening, in, out and closing quantities and,
' optionally, prices and amounts. The figures are shown either in all three units side by side or
' in one chosen unit. Column headers are added first from the ReportFilters options. One query
' then lists the items with their opening stock for the chosen material centres, and for each item
' a second aggregate query sums period purchases, sales and their returns from tran2 and, if
' asked, masterbundle. Each item's figures go into the value array through a running column cursor
' in the same order the headers were added, and every totalled column is also added into the
' caller's Throw_Total_Footer at the same index, while AppGlobals.reportAbort can end the item
' loop early.
Imports ADODB
Partial Public Class MixReport
    ''' <summary>
    ''' Every argument is ByRef, so the caller's ReportReload and Throw_Total_Footer are changed in
    ''' place. ReportFilters must hold at least seventeen entries, since indexes up to 16 are read:
    ''' besides the ones listed below, 12 adds a parent group column, 13 and 14 add a filter on v40,
    ''' 15 adds masterbundle rows and 16 picks "All", "Main", "Alternate" or "Sub". Entries 6 and 7
    ''' must convert with CDate. Throw_Total_Footer must reach the widest column index used, which
    ''' is 38 in the three-unit layout with prices and the parent group column.
    ''' </summary>
    Sub loadStockStatusDetailes2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                        ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                        ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                        ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Inventory settings are read once. The job-work flag decides which vchtype codes qstring
        ' excludes, and SeparateStkValuationMethodForItems decides whether the closing value is
        ' recomputed from amounts instead of taken from the costing lookup.
        Dim udtCompInf As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim Counter As Long
        Dim value() As String
        Dim LvLst As ListViewItem
        Dim TempQryStr As String = ""
        ' Set to the report's to-date further down, and used as the date at which
        ' MasterData.ItemCostingValue values each item at each material centre.
        Dim EntryDate As Date
        Dim SelectedItem As String = " "
        '*******************************************************************
        'ReportFilters(0) = "ONE" Or "ALL" Or "GROUP" Or "SELECTED"
        'ReportFilters(1) = Item Group
        'ReportFilters(2) = Item Name
        'ReportFilters(3) = "ONE" Or "ALL" Or "GROUP" Or "SELECTED"
        'ReportFilters(4) = MC Group
        'ReportFilters(5) = Material Center Name
        'ReportFilters(6) = From Date
        'ReportFilters(7) = To Date
        'ReportFilters(8) = Qty Option
        'ReportFilters(9) = Move Summary Items
        'ReportFilters(10) = Purchase sale chk
        'ReportFilters(11) = price Qty Options
        Dim ourQryStr As String
        ' Holds the item list with its opening stock columns and drives the outer loop, with at
        ' most one report row per record.
        Dim AllItmRS As ADODB.Recordset

        ' Per-item accumulators, set back to zero at the top of every loop pass so that one item's
        ' figures never carry into the next. Names starting with M, A and S hold the figures that
        ' feed the (Main), (Alt) and (Sub) columns.
        Dim MPQty, MSQty, APQty, ASQty, SPQty, SSQty, opMStk, opMAmt, TransPStk, TransSStk, TransMSStk, TransASStk, TransSSStk, opMWSTAmt, opMCstAmt, _
        SAmt, PAmt, opAStk, opSStk, TransSAmt, TransPAmt, Amount, Price, opStk1, _
        PrvCLStk1, PrvCLStk, PrvCLStk2, PrvCLAmt2, ItmCostValue, ItmCostTotVal As Double
        ' Return totals read from the same aggregate query. The PR names come from the vchtype 10
        ' branch and the SR names from the vchtype 3 branch, each with three quantities and an
        ' amount.
        Dim MPRQty, APRQty, SPRQty, PRAmt, MSRQty, ASRQty, SSRQty, SRAmt As Double
        ' Column cursor into both value and Throw_Total_Footer. It restarts at 1 for every item
        ' because index 0 holds the item name.
        Dim sno As Object
        ' Holds the per-item aggregate result and is replaced for every item.
        Dim ToPurcRec As ADODB.Recordset

        Dim RepText As String

        Dim tmpMC As String = ""

        ' This branch needs the refresh box ticked and an earlier build to have set ReportReload.
        ' It only raises the two global flags, hides the progress bar and pumps pending window
        ' messages, so the rows already shown stay untouched.
        If RefreshReport.Checked And ReportReload = True Then  'If Reloads Now
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Setting the caller's flag here means the next call made with the refresh box ticked
            ' takes the short branch above instead of rebuilding.
            ReportReload = True

            LableHading.Text = "Detailed"
            ' Both rows and columns are removed because the column set built below depends on the
            ' current filters and can differ in count from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Reportheading receives every header and footer label plus the footer total array
            ' before any row is written. It is called again after the item query, and the header
            ' texts set after that second call are the ones that remain.
            Call Reportheading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' From here on, column order is a contract with the row-filling code further down.
            ' Each Columns.Add has a matching value(sno) write in the same sequence, so adding,
            ' removing or moving a column here needs the same change there.
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            ' "Y" inserts the parent group column right after the item column, which is why the
            ' row code writes parentgrp at sno 1 and every later column moves along by one.
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)
            End If
            ' Three-unit layout: every quantity, price and amount block gets a Main, Alt and Sub
            ' column. With prices and the parent group both on, this gives 39 columns, indexed 0
            ' to 38.
            If ReportFilters(16) = "All" Then
                MastList.Columns.Add("Unit(Main)", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Op. Qty(Main)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op. Qty(Alt)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op. Qty(Sub)", 100, HorizontalAlignment.Right)
                ' Price and amount columns are added only when ReportFilters(11) is "Y". The same
                ' test guards the matching value writes, which keeps headers and cells aligned.
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Price(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Price(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Price(Sub)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op. Amt.(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op. Amt.(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op. Amt.(Sub)", 100, HorizontalAlignment.Right)
                End If
                ' ReportFilters(10) only switches the header wording between Purc./Sale and Qty.
                ' In/Qty. Out. The figures beneath are the same purchase and sale totals either
                ' way.
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Purc.(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Purc.(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Purc.(Sub)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(10) = "N" Then
                    MastList.Columns.Add("Qty. In(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Qty. In(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Qty. In(Sub)", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Price(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Price(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Price(Sub)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In(Sub)", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Sale(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sale(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sale(Sub)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(10) = "N" Then
                    MastList.Columns.Add("Qty. Out(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Qty. Out(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Qty. Out(Sub)", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Price(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Price(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Price(Sub)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out(Sub)", 100, HorizontalAlignment.Right)
                End If
                ' Closing quantity columns are always present, whatever the price and wording
                ' options.
                MastList.Columns.Add("Cl. Qty(Main)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cl. Qty(Alt)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cl. Qty(Sub)", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Price(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Price(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Price(Sub)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cl. Amt.(Main)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cl. Amt.(Alt)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cl. Amt.(Sub)", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Single-unit layout for "Main", "Alternate" and "Sub", with one column per
                ' figure. The cells are filled from opStk1, TransPStk and TransSStk, which are
                ' chosen per unit further down.
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Op. Qty", 100, HorizontalAlignment.Right)
                ' Here each price is followed by a single amount column, so the block is two
                ' columns wide instead of six.
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op. Amt.", 100, HorizontalAlignment.Right)
                End If

                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Purc.", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(10) = "N" Then
                    MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Sale", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(10) = "N" Then
                    MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Cl. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cl. Amt.", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Details view with grid lines and full-row selection is needed for the columns above
            ' to be shown as a table.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call ItemListFontSettings("ClosingStockAlphabeticalDetailed", MastList)
            ' value gets 41 slots (0 to 40), which covers the widest layout's index 38.
            ' ListViewItem builds its subitems from this whole array, so the array length also
            ' sets how many subitems each row carries.
            ReDim value(40)


            ' qstring is a vchtype exclusion appended to every transaction branch. With the
            ' job-work transfer option off, vchtype 39 is excluded as well as the other codes.
            Dim qstring = ""
            If udtCompInf.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                qstring = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                qstring = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' The costing lookup values stock at the to-date, ReportFilters(7).
            EntryDate = CDate(ReportFilters(7))
            SelectedItem = " "
            TempQryStr = ""
            ' ReportFilters(8) is spliced in as a column expression. It becomes the ItemName shown
            ' in column 0 and, at the end, the sort key, so it must name something master1 can
            ' select.
            TempQryStr = "select " & ReportFilters(8) & " as ItemName,code"
            ' Parent group and unit names come from correlated subqueries on master1, matched on
            ' parentgrp and v1. A missing match gives NULL in that column.
            TempQryStr = TempQryStr & ",(select name from master1 as m where mastertype=5 and code =master1.parentgrp) as parentgrp"
            TempQryStr = TempQryStr & ",(select name from master1 as m where mastertype=8 and  code =master1.v1) as Unit  "
            ' The four opening figures, three quantities and an amount, come from masteropnitem v1
            ' to v4. With ReportFilters(3) = "ALL" they are not limited by material centre.
            If ReportFilters(3) = "ALL" Then
                TempQryStr = TempQryStr & " ,(select v1 from masteropnitem where mastercode1=master1.code) as mopeningStock"
                TempQryStr = TempQryStr & " ,(select v2 from masteropnitem where mastercode1=master1.code) as aopeningStock"
                TempQryStr = TempQryStr & " ,(select v3 from masteropnitem where mastercode1=master1.code) as sopeningStock"
                TempQryStr = TempQryStr & " ,(select v4 from masteropnitem where mastercode1=master1.code) as openingAmt"

            ElseIf ReportFilters(3) = "GROUP" Then
                ' The GetMCGroupCodes result is followed directly by -1 inside the IN list, so it
                ' must end with a comma for the list to read as codes followed by -1. tmpMC is
                ' reused in the same pattern by every later GROUP filter.
                tmpMC = GetMCGroupCodes(ReportFilters(4))
                TempQryStr = TempQryStr & " ,(select v1 from masteropnitem where mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1))) as mopeningStock"
                TempQryStr = TempQryStr & " ,(select v2 from masteropnitem where mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1))) as aopeningStock"
                TempQryStr = TempQryStr & " ,(select v3 from masteropnitem where mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1))) as sopeningStock"
                TempQryStr = TempQryStr & " ,(select v4 from masteropnitem where mastercode1=master1.code and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1))) as openingAmt"

            ElseIf ReportFilters(3) = "ONE" Then
                ' For one material centre, tmpMC holds the single code from MasterName2Code. It is
                ' reused below by the transaction and costing filters.
                tmpMC = MasterData.MasterName2Code(ReportFilters(5), 11, 0)
                TempQryStr = TempQryStr & " ,(select v1 from masteropnitem where mastercode1=master1.code and mastercode2 in (" & tmpMC & ")) as mopeningStock"
                TempQryStr = TempQryStr & " ,(select v2 from masteropnitem where mastercode1=master1.code and mastercode2 in (" & tmpMC & ")) as aopeningStock"
                TempQryStr = TempQryStr & " ,(select v3 from masteropnitem where mastercode1=master1.code and mastercode2 in (" & tmpMC & ")) as sopeningStock"
                TempQryStr = TempQryStr & " ,(select v4 from masteropnitem where mastercode1=master1.code and mastercode2 in (" & tmpMC & ")) as openingAmt"

            ElseIf ReportFilters(3) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC must already hold a comma-separated code list when
                ' this runs. It is read again for every item in the movement and costing queries.
                TempQryStr = TempQryStr & " ,(select v1 from masteropnitem where mastercode1=master1.code and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as mopeningStock"
                TempQryStr = TempQryStr & " ,(select v2 from masteropnitem where mastercode1=master1.code and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as aopeningStock"
                TempQryStr = TempQryStr & " ,(select v3 from masteropnitem where mastercode1=master1.code and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sopeningStock"
                TempQryStr = TempQryStr & " ,(select v4 from masteropnitem where mastercode1=master1.code and mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as openingAmt"
            End If
            ' The opening subqueries above are correlated on master1.code, so each item row
            ' carries only its own opening figures.
            TempQryStr = TempQryStr & " from master1  "
            ' Only master1 rows with mastertype 6 and b18 = -1 are listed as items.
            TempQryStr = TempQryStr & " where mastertype=6 and b18=-1 "

            ' ReportFilters(0) narrows the item list. "ALL" matches none of these tests, so no
            ' item filter is added.
            If ReportFilters(0) = "ONE" Then
                TempQryStr = TempQryStr & " and code in (" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
            ElseIf ReportFilters(0) = "GROUP" Then
                ' Same comma-then -1 pattern as the material centre group list. GetItemGroupCodes
                ' must return a comma-terminated list.
                TempQryStr = TempQryStr & " and parentgrp in (" & GetItemGroupCodes(ReportFilters(1)) & "-1)"
            ElseIf ReportFilters(0) = "SELECTED" Then
                TempQryStr = TempQryStr & " and code in (" & AppGlobals.TempSelectedItem & ")"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' For "CATEGORY", the name in ReportFilters(2) is looked up as type 121, and items
                ' are taken from mastercategory rows with that catecode.
                TempQryStr = TempQryStr & " and code in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            End If
            ' The optional filter keeps items whose v40 points at a mastertype 25 record with v2
            ' equal to ReportFilters(14). That value is placed into the SQL text unquoted.
            If ReportFilters(13) = "Y" Then
                TempQryStr = TempQryStr & " and v40 in ( select code from master1 where mastertype=25 and v2= " & ReportFilters(14) & ")"
            End If
            TempQryStr = TempQryStr & " order by " & ReportFilters(8) & " "
            AllItmRS = New ADODB.Recordset
            ' The New Recordset on the line above is replaced at once by the recordset the query
            ' helper returns.
            AllItmRS = QueryExecutor.RunSqlQueryReturn(TempQryStr, 1)
            ' Counter starts at 1, so the progress bar shows the share including the item being
            ' processed. With 4 items it reads 25, 50, 75 and 100.
            Counter = 1
            RepText = ""
            ' Header labels 2, 4 and 5 are written after this second call, so they show the date
            ' range, the item selection and the material centre selection.
            Call Reportheading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Dates use the company's own format when its date type equals DefCompDatesymbol, and
            ' a fixed day-month-year pattern otherwise.
            If AppGlobals.Comp_CompanyDateType = DefCompDatesymbol Then
                Lbl_Header2.Text = "Date From : " & DefaultDateFormat(CDate(ReportFilters(6))) & " To : " & DefaultDateFormat(CDate(ReportFilters(7)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If
            ' At most one of these tests matches ReportFilters(0). A value outside the five listed
            ' leaves Lbl_Header4 unchanged here.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            End If
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "Item Name   :  All Items"
            End If
            If ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Item Group Name  : " & ReportFilters(1)
            End If
            If ReportFilters(0) = "SELECTED" Then
                Lbl_Header4.Text = "Item Name   :  Selected Items"
            End If
            If ReportFilters(0) = "CATEGORY" Then 'Category
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If

            ' Same pattern for the material centre choice in ReportFilters(3), which sets
            ' Lbl_Header5.
            If ReportFilters(3) = "ONE" Then
                Lbl_Header5.Text = "Material Center : " & ReportFilters(5)
            End If
            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "Material Center : All MC"
            End If
            If ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "Material Center Group : " & ReportFilters(4)
            End If
            If ReportFilters(3) = "SELECTED" Then
                Lbl_Header5.Text = "Material Center : Selected MC"
            End If

            ' An empty result skips the loop. ADO reports -1 when a cursor cannot count its
            ' records, and that also skips it, so the progress division below never divides by
            ' zero.
            If AllItmRS.RecordCount > 0 Then
                Do While AllItmRS.EOF = False
                    ' The abort flag is checked before each item, so rows already added stay in
                    ' the list when the loop stops.
                    If AppGlobals.reportAbort Then
                        Exit Do
                    End If
                    ' The double result is converted to the bar's integer Value. The last item
                    ' gives exactly 100.
                    PrgressBar.Value = Counter / AllItmRS.RecordCount * 100
                    Counter = Counter + 1
                    ' Slots 0 to 29 are blanked before each item. Within one run every added row
                    ' writes all of its used slots again, so no figure from an earlier item
                    ' reaches a shown column.
                    value(0) = ""
                    value(1) = ""
                    value(2) = ""
                    value(3) = ""
                    value(4) = ""
                    value(5) = ""
                    value(6) = ""
                    value(7) = ""
                    value(8) = ""
                    value(9) = ""
                    value(10) = ""
                    value(11) = ""
                    value(12) = ""
                    value(13) = ""
                    value(14) = ""
                    value(15) = ""
                    value(16) = ""
                    value(17) = ""
                    value(18) = ""
                    value(19) = ""
                    value(20) = ""
                    value(21) = ""
                    value(22) = ""
                    value(23) = ""
                    value(24) = ""
                    value(25) = ""
                    value(26) = ""
                    value(27) = ""
                    value(28) = ""
                    value(29) = ""

                    'Column No
                    sno = 1
                    ' All totals go back to zero so that an item with no movement rows, or with
                    ' NULL sums, reports zeros instead of the previous item's figures.
                    opStk1 = 0
                    opMStk = 0
                    MPQty = 0
                    MSQty = 0
                    opMAmt = 0
                    opAStk = 0
                    APQty = 0
                    ASQty = 0
                    opSStk = 0
                    SPQty = 0
                    SSQty = 0
                    PrvCLStk = 0
                    PrvCLStk1 = 0
                    PrvCLStk2 = 0
                    ItmCostTotVal = 0
                    ItmCostValue = 0
                    PrvCLAmt2 = 0
                    TransPStk = 0
                    TransSStk = 0
                    TransMSStk = 0
                    TransASStk = 0
                    TransSSStk = 0
                    opMWSTAmt = 0
                    opMCstAmt = 0
                    SAmt = 0
                    PAmt = 0
                    TransSAmt = 0
                    TransPAmt = 0
                    Amount = 0
                    Price = 0

                    MPRQty = 0
                    APRQty = 0
                    SPRQty = 0
                    PRAmt = 0
                    MSRQty = 0
                    ASRQty = 0
                    SSRQty = 0
                    SRAmt = 0


                    ' One aggregate over a derived table built from UNION ALL branches. Each
                    ' branch yields the same 17 columns in the same order, with its own figures in
                    ' its block and zeros elsewhere, so the outer sums keep purchases, sales,
                    ' sales returns and purchase returns apart. UNION ALL keeps identical rows, so
                    ' each matching transaction row is counted.
                    ourQryStr = "select mastercode1,sum(mPurcQty) as MPQty,sum(aPurcQty) as APQty,sum(sPurcQty) as SPQty,sum(PurcAmt) as PAmt"
                    ourQryStr = ourQryStr & ",sum(mSaleQty) as MSQty,sum(aSaleQty) as ASQty,sum(sSaleQty) as SSQty,sum(SaleAmt) as SAmt"
                    ourQryStr = ourQryStr & ",sum(mSaleRtQty) as MSRQty,sum(aSaleRtQty) as ASRQty,sum(sSaleRtQty) as SSRQty,sum(SaleRtAmt) as SRAmt " _
                    & ",sum(mPurcRtQty) as MPRQty,sum(aPurcRtQty) as APRQty,sum(sPurcRtQty) as SPRQty " _
                    & ",sum(PurcRtAmt) as PRAmt from ("
                    ' Purchase branch: tran2 rows with vchtype 2, trantype 1 and a positive v145.
                    ' Here v145, v146 and v147 give the three unit quantities and v151 the amount.
                    ourQryStr = ourQryStr & " select mastercode1,v145 as mPurcQty,v146 as aPurcQty,v147 as sPurcQty,v151 as PurcAmt" _
                    & " , 0 as mSaleQty,0 as aSaleQty,0 as sSaleQty,0 as SaleAmt" _
                    & " ,0 as mSaleRtQty,0 as aSaleRtQty,0 as sSaleRtQty,0 as SaleRtAmt" _
                    & ",0 as mPurcRtQty,0 as aPurcRtQty,0 as sPurcRtQty,0 as PurcRtAmt" _
                    & " from tran2 where  "

                    ' Both ends of the date range are inclusive. Dates go through CDateToStr
                    ' before being placed in the SQL text, and the same range is repeated in every
                    ' branch.
                    ourQryStr = ourQryStr & "  dated >= " & CDateToStr(CDate(ReportFilters(6)), 0, False) & " and dated <= " & CDateToStr(CDate(ReportFilters(7)), 0, False) & " "
                    ' Rows with [type] 4, or with adjrectype 25 or 8, are left out of this branch
                    ' and every other tran2 branch.
                    ourQryStr = ourQryStr & "  and trantype=1 and v145>0  and (vchtype in (2) and " & qstring & " )  and [type]<>4 and adjrectype not in (" & 25 & "," & 8 & ")"
                    ' Every branch is pinned to the current item's code, so the grouped result has
                    ' at most one row. The material centre clause mirrors the opening stock
                    ' filter, so opening and movement cover the same centres.
                    If ReportFilters(3) = "ALL" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & " "
                    End If
                    If ReportFilters(3) = "GROUP" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1)) "
                    End If
                    If ReportFilters(3) = "ONE" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & "  and mastercode2 in (" & tmpMC & ") "
                    End If
                    If ReportFilters(3) = "SELECTED" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    End If

                    ourQryStr = ourQryStr & " union all "

                    ' Sales branch: vchtype 9 rows with a negative v145. The summed sale
                    ' quantities therefore come back as zero or negative and are made positive
                    ' further down.
                    ourQryStr = ourQryStr & "select mastercode1,0 as mPurcQty,0 as aPurcQty,0 as sPurcQty, 0 as PurcAmt" _
                    & " , v145  as mSaleQty,v146  as aSaleQty,v147  as sSaleQty,v151 as SaleAmt " _
                    & ",0 as mSaleRtQty,0 as aSaleRtQty,0 as sSaleRtQty,0 as SaleRtAmt,0 as mPurcRtQty,0 as aPurcRtQty,0 as sPurcRtQty,0 as PurcRtAmt" _
                    & " from tran2  where"
                    ourQryStr = ourQryStr & "  dated >= " & CDateToStr(CDate(ReportFilters(6)), 0, False) & " and dated <= " & CDateToStr(CDate(ReportFilters(7)), 0, False) & " "
                    ' Same trantype, [type] and adjrectype exclusions as the purchase branch, so
                    ' sales and purchases are filtered alike apart from vchtype and sign.
                    ourQryStr = ourQryStr & " and trantype=1 and v145<0  and (vchtype in (9) and " & qstring & ") and [type]<>4 and adjrectype not in (" & 25 & "," & 8 & ")"
                    If ReportFilters(3) = "ALL" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & " "
                    End If
                    If ReportFilters(3) = "GROUP" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1)) "
                    End If
                    If ReportFilters(3) = "ONE" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & "  and mastercode2 in (" & tmpMC & ") "
                    End If
                    If ReportFilters(3) = "SELECTED" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    End If

                    ourQryStr = ourQryStr & " union all "
                    ' Rows with vchtype 3 fill the sales-return columns. Unlike the two branches
                    ' above there is no sign test on v145, so their sum keeps whatever sign is
                    ' stored.
                    ourQryStr = ourQryStr & "select mastercode1,0 as mPurcQty,0 as aPurcQty,0 as sPurcQty" _
                                            & ",0 as PurcAmt , 0 as mSaleQty,0 as aSaleQty,0 as sSaleQty" _
                                            & ",0 as SaleAmt ,v145  as mSaleRtQty,v146 as aSaleRtQty" _
                                            & ",v147 as sSaleRtQty,v151 as SaleRtAmt,0 as mPurcRtQty,0 as aPurcRtQty,0 as sPurcRtQty,0 as PurcRtAmt  from tran2 where"
                    ourQryStr = ourQryStr & "  dated >= " & CDateToStr(CDate(ReportFilters(6)), 0, False) & " and dated <= " & CDateToStr(CDate(ReportFilters(7)), 0, False) & " "
                    ourQryStr = ourQryStr & "  and trantype=1  and (vchtype in (3) and " & qstring & " ) " _
                    & " and [type]<>4  and adjrectype not in (" & 25 & "," & 8 & ")"
                    If ReportFilters(3) = "ALL" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & " "
                    End If
                    If ReportFilters(3) = "GROUP" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1)) "
                    End If
                    If ReportFilters(3) = "ONE" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & "  and mastercode2 in (" & tmpMC & ") "
                    End If
                    If ReportFilters(3) = "SELECTED" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    End If

                    ourQryStr = ourQryStr & " union all "
                    ' Rows with vchtype 10 fill the purchase-return columns, also with no sign
                    ' test.
                    ourQryStr = ourQryStr & "select mastercode1,0 as mPurcQty,0 as aPurcQty,0 as sPurcQty,0 as PurcAmt" _
                                            & " , 0 as mSaleQty,0 as aSaleQty,0 as sSaleQty" _
                                            & ",0 as SaleAmt ,0 as mSaleRtQty,0 as aSaleRtQty" _
                                            & ",0 as sSaleRtQty,0 as SaleRtAmt,v145  as mPurcRtQty,v146 as aPurcRtQty,v147 as sPurcRtQty,v151 as PurcRtAmt from tran2 where"
                    ourQryStr = ourQryStr & "  dated >= " & CDateToStr(CDate(ReportFilters(6)), 0, False) & " and dated <= " & CDateToStr(CDate(ReportFilters(7)), 0, False) & " "
                    ourQryStr = ourQryStr & " and trantype=1  and (vchtype in (10) and " & qstring & " )" _
                    & " and [type]<>4 and adjrectype not in (" & 25 & "," & 8 & ")"
                    If ReportFilters(3) = "ALL" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & " "
                    End If
                    If ReportFilters(3) = "GROUP" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1)) "
                    End If
                    If ReportFilters(3) = "ONE" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & "  and mastercode2 in (" & tmpMC & ") "
                    End If
                    If ReportFilters(3) = "SELECTED" Then
                        ourQryStr = ourQryStr & " and mastercode1=" & AllItmRS.Fields("Code").Value & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    End If


                    ' With ReportFilters(15) = "Y", four more branches read masterbundle with the
                    ' same vchtypes and sign tests. They map mainqty, altqty, subqty and
                    ' GrdTag_GrdAmount into the same blocks.
                    If ReportFilters(15) = "Y" Then
                        'purchases, sales and returns from bundle master
                        ourQryStr = ourQryStr & " union all "

                        ' The first column is griditemcode here, but UNION ALL takes its column
                        ' names from the first branch. These rows are therefore summed under
                        ' mastercode1 together with the tran2 rows.
                        ourQryStr = ourQryStr & "select griditemcode,mainqty as mPurcQty,altqty as aPurcQty,subqty as sPurcQty,GrdTag_GrdAmount as PurcAmt," _
                        & " 0 as mSaleQty,0 as aSaleQty,0 as sSaleQty,0 as SaleAmt " _
                        & ",0 as mSaleRtQty,0 as aSaleRtQty,0 as sSaleRtQty,0 as SaleRtAmt,0  as mPurcRtQty,0 as aPurcRtQty,0 as sPurcRtQty,0 as PurcRtAmt from masterbundle where"
                        ourQryStr = ourQryStr & "  dated >= " & CDateToStr(CDate(ReportFilters(6)), 0, False) & " and dated <= " & CDateToStr(CDate(ReportFilters(7)), 0, False) & " "
                        ' masterbundle has no adjrectype test of its own. Instead, vouchers whose
                        ' tran1 header has adjrectype 25 or 8 for the same vchtype are excluded by
                        ' vchcode.
                        ourQryStr = ourQryStr & " and v145>0 and (vchtype in (2) and " & qstring & " ) and vchcode not in (select vchcode from tran1 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype=2)"
                        If ReportFilters(3) = "ALL" Then
                            ' The item is matched on ItemCode, while griditemcode is the value
                            ' selected and grouped. The material centre is matched on mccode
                            ' instead of mastercode2.
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & " "
                        End If
                        If ReportFilters(3) = "GROUP" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1)) "
                        End If
                        If ReportFilters(3) = "ONE" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & "  and mccode in (" & tmpMC & ") "
                        End If
                        If ReportFilters(3) = "SELECTED" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & "  and mccode in (" & AppGlobals.TempSelectedMC & ") "
                        End If

                        ourQryStr = ourQryStr & " union all "
                        ourQryStr = ourQryStr & "select griditemcode,0 as mPurcQty,0 as aPurcQty,0 as sPurcQty,0 as PurcAmt, " _
                        & " mainqty as mSaleQty,altqty as aSaleQty,subqty as sSaleQty,GrdTag_GrdAmount as SaleAmt " _
                        & ",0 as mSaleRtQty,0 as aSaleRtQty,0 as sSaleRtQty,0 as SaleRtAmt,0  as mPurcRtQty,0 as aPurcRtQty,0 as sPurcRtQty,0 as PurcRtAmt from masterbundle where"
                        ourQryStr = ourQryStr & "  dated >= " & CDateToStr(CDate(ReportFilters(6)), 0, False) & " and dated <= " & CDateToStr(CDate(ReportFilters(7)), 0, False) & " "
                        ' Sales from bundles keep the same negative-v145 test as the tran2 sales
                        ' branch, so their quantities also come back negative.
                        ourQryStr = ourQryStr & " and v145<0 and (vchtype in (9) and " & qstring & " ) and vchcode not in (select vchcode from tran1 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype=9)"
                        If ReportFilters(3) = "ALL" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & " "
                        End If
                        If ReportFilters(3) = "GROUP" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1)) "
                        End If
                        If ReportFilters(3) = "ONE" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & "  and mccode in (" & tmpMC & ") "
                        End If
                        If ReportFilters(3) = "SELECTED" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & "  and mccode in (" & AppGlobals.TempSelectedMC & ") "
                        End If

                        ourQryStr = ourQryStr & " union all "
                        ourQryStr = ourQryStr & "select griditemcode,0 as mPurcQty,0 as aPurcQty,0 as sPurcQty" _
                                               & ",0 as PurcAmt,  0 as mSaleQty,0 as aSaleQty,0 as sSaleQty" _
                                               & ",0 as SaleAmt ,mainqty as mSaleRtQty,altqty as aSaleRtQty" _
                                               & ",subqty as sSaleRtQty,GrdTag_GrdAmount as SaleRtAmt,0  as mPurcRtQty,0 as aPurcRtQty,0 as sPurcRtQty,0 as PurcRtAmt from masterbundle where"
                        ourQryStr = ourQryStr & "  dated >= " & CDateToStr(CDate(ReportFilters(6)), 0, False) & " and dated <= " & CDateToStr(CDate(ReportFilters(7)), 0, False) & " "
                        ' Bundle sales returns, vchtype 3, have no sign test, as in the tran2
                        ' branch.
                        ourQryStr = ourQryStr & " and (vchtype in (3) and " & qstring & " ) and vchcode not in (select vchcode from tran1 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype=3)"
                        If ReportFilters(3) = "ALL" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & " "
                        End If
                        If ReportFilters(3) = "GROUP" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1)) "
                        End If
                        If ReportFilters(3) = "ONE" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & "  and mccode in (" & tmpMC & ") "
                        End If
                        If ReportFilters(3) = "SELECTED" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & "  and mccode in (" & AppGlobals.TempSelectedMC & ") "
                        End If

                        ourQryStr = ourQryStr & " union all "
                        ourQryStr = ourQryStr & "select griditemcode,0 as mPurcQty,0 as aPurcQty,0 as sPurcQty" _
                                                & ",0 as PurcAmt,  0 as mSaleQty,0 as aSaleQty,0 as sSaleQty" _
                                                & ",0 as SaleAmt ,0 as mSaleRtQty,0 as aSaleRtQty" _
                                                & ",0 as sSaleRtQty,0 as SaleRtAmt,mainqty  as mPurcRtQty,altqty as aPurcRtQty" _
                                                & ",subqty as sPurcRtQty,GrdTag_GrdAmount as PurcRtAmt from masterbundle where"
                        ourQryStr = ourQryStr & "  dated >= " & CDateToStr(CDate(ReportFilters(6)), 0, False) & " and dated <= " & CDateToStr(CDate(ReportFilters(7)), 0, False) & " "
                        ' Bundle purchase returns, vchtype 10, complete the eighth branch.
                        ourQryStr = ourQryStr & " and (vchtype in (10) and " & qstring & " ) and vchcode not in (select vchcode from tran1 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype=10)"
                        If ReportFilters(3) = "ALL" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & " "
                        End If
                        If ReportFilters(3) = "GROUP" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & tmpMC & "-1)) "
                        End If
                        If ReportFilters(3) = "ONE" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & "  and mccode in (" & tmpMC & ") "
                        End If
                        If ReportFilters(3) = "SELECTED" Then
                            ourQryStr = ourQryStr & " and ItemCode=" & AllItmRS.Fields("Code").Value & "  and mccode in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                    End If
                    ' This parenthesis closes the derived table opened in the first select.
                    ' Grouping by mastercode1 collapses all branches into a single row for the
                    ' item.
                    ourQryStr = ourQryStr & ") as v  group by mastercode1  order by mastercode1"
                    ToPurcRec = New ADODB.Recordset
                    ToPurcRec = QueryExecutor.RunSqlQueryReturn(ourQryStr, 1)
                    ' An item with no movement gives an empty recordset, and every total keeps the
                    ' zero set at the top of the loop. A NULL sum also leaves its zero in place.
                    Do While ToPurcRec.EOF = False
                        If Not IsDBNull(ToPurcRec.Fields("MPRQty").Value) Then
                            MPRQty = ToPurcRec.Fields("MPRQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("APRQty").Value) Then
                            APRQty = ToPurcRec.Fields("APRQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("SPRQty").Value) Then
                            SPRQty = ToPurcRec.Fields("SPRQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("PRAmt").Value) Then
                            PRAmt = ToPurcRec.Fields("PRAmt").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("MSRQty").Value) Then
                            MSRQty = ToPurcRec.Fields("MSRQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("ASRQty").Value) Then
                            ASRQty = ToPurcRec.Fields("ASRQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("SSRQty").Value) Then
                            SSRQty = ToPurcRec.Fields("SSRQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("SRAmt").Value) Then
                            SRAmt = ToPurcRec.Fields("SRAmt").Value
                        End If

                        ' The purchase and sale totals are read the same way, with NULL leaving
                        ' zero.
                        If Not IsDBNull(ToPurcRec.Fields("MPQty").Value) Then
                            MPQty = ToPurcRec.Fields("MPQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("APQty").Value) Then
                            APQty = ToPurcRec.Fields("APQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("SPQty").Value) Then
                            SPQty = ToPurcRec.Fields("SPQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("PAmt").Value) Then
                            PAmt = ToPurcRec.Fields("PAmt").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("MSQty").Value) Then
                            MSQty = ToPurcRec.Fields("MSQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("ASQty").Value) Then
                            ASQty = ToPurcRec.Fields("ASQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("SSQty").Value) Then
                            SSQty = ToPurcRec.Fields("SSQty").Value
                        End If
                        If Not IsDBNull(ToPurcRec.Fields("SAmt").Value) Then
                            SAmt = ToPurcRec.Fields("SAmt").Value
                        End If
                        ToPurcRec.MoveNext()
                    Loop
                    ' Opening figures come from the item record. NULL, meaning no masteropnitem
                    ' row for the chosen centres, keeps zero.
                    If Not IsDBNull(AllItmRS.Fields("mopeningStock").Value) Then
                        opMStk = ValOrZero(AllItmRS.Fields("mopeningStock").Value)
                    End If
                    If Not IsDBNull(AllItmRS.Fields("aopeningStock").Value) Then
                        opAStk = ValOrZero(AllItmRS.Fields("aopeningStock").Value)
                    End If
                    If Not IsDBNull(AllItmRS.Fields("sopeningStock").Value) Then
                        opSStk = ValOrZero(AllItmRS.Fields("sopeningStock").Value)
                    End If
                    If Not IsDBNull(AllItmRS.Fields("openingAmt").Value) Then
                        opMAmt = ValOrZero(AllItmRS.Fields("openingAmt").Value)
                    End If

                    ' PrvCLStk, PrvCLStk1, PrvCLStk2 and PrvCLAmt2 end up holding purchases plus
                    ' purchase returns, and the TransMSStk to TransSAmt set holds sales plus sales
                    ' returns. For example, MSQty -8 with MSRQty 2 gives TransMSStk -6, which the
                    ' lines below turn into 6.
                    PrvCLStk = (MPQty + MPRQty)
                    PrvCLStk1 = (APQty + APRQty)
                    PrvCLStk2 = (SPQty + SPRQty)
                    PrvCLAmt2 = (PAmt + PRAmt)
                    TransMSStk = (MSQty + MSRQty)
                    TransASStk = (ASQty + ASRQty)
                    TransSSStk = (SSQty + SSRQty)
                    TransSAmt = (SRAmt + SAmt)

                    ' Each total is made non-negative. The sale figures, summed from negative v145
                    ' rows, therefore show as positive and are subtracted when the closing
                    ' quantity is worked out.
                    If PrvCLStk < 0 Then PrvCLStk = PrvCLStk * -1
                    If PrvCLStk1 < 0 Then PrvCLStk1 = PrvCLStk1 * -1
                    If PrvCLStk2 < 0 Then PrvCLStk2 = PrvCLStk2 * -1
                    If PrvCLAmt2 < 0 Then PrvCLAmt2 = PrvCLAmt2 * -1
                    If TransMSStk < 0 Then TransMSStk = TransMSStk * -1
                    If TransASStk < 0 Then TransASStk = TransASStk * -1
                    If TransSSStk < 0 Then TransSSStk = TransSSStk * -1
                    If TransSAmt < 0 Then TransSAmt = TransSAmt * -1

                    ' "All" needs no mapping because the three-unit branch uses the per-unit
                    ' variables directly. The other choices copy one unit's opening, sales and
                    ' purchases into opStk1, TransSStk and TransPStk. Any other value leaves those
                    ' three at zero, so no row passes the single-unit test.
                    If (ReportFilters(16)) = "All" Then

                    ElseIf ReportFilters(16) = "Main" Then
                        opStk1 = opMStk
                        TransSStk = TransMSStk
                        TransPStk = PrvCLStk
                    ElseIf ReportFilters(16) = "Alternate" Then
                        opStk1 = opAStk
                        TransSStk = TransASStk
                        TransPStk = PrvCLStk1
                    ElseIf ReportFilters(16) = "Sub" Then
                        opStk1 = opSStk
                        TransSStk = TransSSStk
                        TransPStk = PrvCLStk2
                    End If

                    ' Clearing the opening figures after the unit mapping means only purchase and
                    ' sale activity can make an item appear. Opening values also drop out of the
                    ' closing quantity and of the recomputed closing value.
                    If ReportFilters(9) = "MOVED ONLY" Then
                        ' only Moved Items
                        opMStk = 0 : opAStk = 0 : opSStk = 0 : opMAmt = 0 : opStk1 = 0
                    End If
                    ' The costing value is looked up only when prices are shown, since it feeds
                    ' only the closing price and amount columns.
                    If ReportFilters(11) = "Y" Then
                        'Closing Stock Costing Value
                        Dim sMC As String = ""
                        ' Material centres come from master1 rows with mastertype 11 and b1 = -1,
                        ' narrowed by the same ReportFilters(3) choice as the movement queries.
                        ' This query runs once for every item.
                        sMC = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                        If ReportFilters(3) = "ONE" Then
                            sMC = sMC & " and code=" & tmpMC & " "
                        ElseIf ReportFilters(3) = "ALL" Then
                            sMC = sMC & " "
                        ElseIf ReportFilters(3) = "GROUP" Then
                            sMC = sMC & " and parentgrp in (" & tmpMC & "-1) "
                        ElseIf ReportFilters(3) = "SELECTED" Then
                            sMC = sMC & " and code in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        Dim rsMC As ADODB.Recordset
                        rsMC = New ADODB.Recordset
                        ' The New Recordset on the line above is replaced by the helper's result,
                        ' as with the other queries.
                        rsMC = QueryExecutor.RunSqlQueryReturn(sMC, 1)
                        Dim ICV As Double = 0
                        Dim TOPS As Double = 0
                        Dim Temp_ItmCostTotVal As Double = 0
                        ' prvItm starts at -1, so the first centre sets TOPS to its value and each
                        ' later centre adds to it, since the item code does not change inside this
                        ' loop. ItmCostTotVal ends as the sum over all centres: values 300, 200
                        ' and 0 give 500. With no centres it stays at zero.
                        Dim prvItm As Long = -1
                        If rsMC.RecordCount > 0 Then
                            Do While rsMC.EOF = False
                                ICV = MasterData.ItemCostingValue(AllItmRS.Fields("code").Value, rsMC.Fields("code").Value, EntryDate)
                                If prvItm <> AllItmRS.Fields("code").Value Then
                                    TOPS = ICV
                                Else
                                    TOPS = TOPS + ICV
                                End If
                                ItmCostTotVal = TOPS
                                prvItm = AllItmRS.Fields("code").Value
                                rsMC.MoveNext()
                            Loop
                        End If
                    Else
                        ItmCostTotVal = 0
                    End If
                    ' A row is added only when the main-unit opening, sales or purchases are
                    ' non-zero. An item that moves only in its alternate or sub units is left out.
                    If ReportFilters(16) = "All" Then
                        If opMStk <> 0 Or TransMSStk <> 0 Or PrvCLStk <> 0 Then
                            'heading resset
                            value(0) = AllItmRS.Fields("ItemName").Value
                            ' Writing the parent group at sno 1 is what shifts every later cell by
                            ' one, matching the optional header column.
                            If ReportFilters(12) = "Y" Then
                                value(sno) = AllItmRS.Fields("parentgrp").Value
                                sno = sno + 1
                            End If
                            'unit
                            value(sno) = AllItmRS.Fields("Unit").Value
                            sno = sno + 1
                            'op qty
                            value(sno) = FormatNo(opMStk, 2)
                            ' Footer totals are kept as formatted strings. An empty or blank slot
                            ' starts at 0 (Trim treats Nothing as empty), then the string is read
                            ' back with CDbl, the item's figure is added and the sum is formatted
                            ' again. A slot holding 12.50 plus an opening of 3 becomes 15.50.
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + opMStk, 2)
                            sno = sno + 1

                            value(sno) = FormatNo(opAStk, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + opAStk, 2)
                            sno = sno + 1

                            value(sno) = FormatNo(opSStk, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + opSStk, 2)
                            sno = sno + 1

                            'op price
                            Dim OpMPrice, OpAPrice, OpSPrice As Object
                            OpMPrice = 0
                            OpAPrice = 0
                            OpSPrice = 0
                            ' Opening prices divide the single opening amount by each unit's
                            ' quantity, so the three prices differ by the unit ratios. An amount
                            ' of 1200 with 12 main and 24 alternate units gives 100 and 50. A zero
                            ' quantity gives a price of zero instead of a division error.
                            If opMStk <> 0 Then
                                OpMPrice = ((opMAmt / opMStk))
                            ElseIf opMStk = 0 Then
                                OpMPrice = 0
                            End If

                            If opAStk <> 0 Then
                                OpAPrice = ((opMAmt / opAStk))
                            ElseIf opAStk = 0 Then
                                OpAPrice = 0
                            End If

                            If opSStk <> 0 Then
                                OpSPrice = ((opMAmt / opSStk))
                            ElseIf opSStk = 0 Then
                                OpSPrice = 0
                            End If
                            ' Price cells are not added to Throw_Total_Footer, so price columns
                            ' carry no total.
                            If ReportFilters(11) = "Y" Then
                                value(sno) = FormatNo(OpMPrice, 2)
                                sno = sno + 1
                                value(sno) = FormatNo(OpAPrice, 2)
                                sno = sno + 1
                                value(sno) = FormatNo(OpSPrice, 2)
                                sno = sno + 1

                                value(sno) = FormatNo(opMAmt, 2)
                                sno = sno + 1
                                ' The same amount stands under the alternate and sub unit headings.
                                value(sno) = value(sno - 1) : Throw_Total_Footer(sno) = Throw_Total_Footer(sno - 1)
                                sno = sno + 1
                                value(sno) = value(sno - 2) : Throw_Total_Footer(sno) = Throw_Total_Footer(sno - 2)
                                sno = sno + 1
                            End If
                            ' Purchase prices are the purchase amount over each unit's purchase
                            ' quantity, and sale prices the sale amount over each unit's sale
                            ' quantity. Both are zero when the quantity is zero. An amount of 1500
                            ' over 15 main units gives 100.
                            Dim AMPRatio, AMPRatio1, AMPRatio2, SMSRatio, SMSRatio1, SMSRatio2 As Double
                            If PrvCLStk <> 0 Then
                                AMPRatio = PrvCLAmt2 / PrvCLStk
                            Else
                                AMPRatio = 0
                            End If
                            If TransMSStk <> 0 Then
                                SMSRatio = TransSAmt / TransMSStk
                            Else
                                SMSRatio = 0
                            End If
                            ' Sale ratios are forced non-negative, so a price shows without a sign
                            ' even if the amount and quantity signs differ.
                            If SMSRatio > 0 Then
                                SMSRatio = SMSRatio
                            Else
                                SMSRatio = SMSRatio * -1
                            End If

                            If PrvCLStk1 <> 0 Then
                                AMPRatio1 = PrvCLAmt2 / PrvCLStk1
                            Else
                                AMPRatio1 = 0
                            End If
                            If TransASStk <> 0 Then
                                SMSRatio1 = TransSAmt / TransASStk
                            Else
                                SMSRatio1 = 0
                            End If
                            If SMSRatio1 > 0 Then
                                SMSRatio1 = SMSRatio1
                            Else
                                SMSRatio1 = SMSRatio1 * -1
                            End If

                            If PrvCLStk2 <> 0 Then
                                AMPRatio2 = PrvCLAmt2 / PrvCLStk2
                            Else
                                AMPRatio2 = 0
                            End If
                            If TransSSStk <> 0 Then
                                SMSRatio2 = TransSAmt / TransSSStk
                            Else
                                SMSRatio2 = 0
                            End If
                            If SMSRatio2 > 0 Then
                                SMSRatio2 = SMSRatio2
                            Else
                                SMSRatio2 = SMSRatio2 * -1
                            End If

                            'purc qty
                            value(sno) = FormatNo(PrvCLStk, 2)
                            ' Purchase quantity totals accumulate per unit at the current column,
                            ' like the opening quantities.
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + PrvCLStk, 2)
                            sno = sno + 1

                            value(sno) = FormatNo(PrvCLStk1, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + PrvCLStk1, 2)
                            sno = sno + 1

                            value(sno) = FormatNo(PrvCLStk2, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + PrvCLStk2, 2)
                            sno = sno + 1

                            'purc price and amt
                            If ReportFilters(11) = "Y" Then
                                value(sno) = FormatNo(AMPRatio, 2)
                                sno = sno + 1
                                value(sno) = FormatNo(AMPRatio1, 2)
                                sno = sno + 1
                                value(sno) = FormatNo(AMPRatio2, 2)
                                sno = sno + 1
                                ' The purchase amount is totalled once. The two cells after it
                                ' copy the same figure and the same running total.
                                value(sno) = FormatNo(PrvCLAmt2, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + PrvCLAmt2, 2)
                                sno = sno + 1
                                ' The same amount stands under the alternate and sub unit headings.
                                value(sno) = value(sno - 1) : Throw_Total_Footer(sno) = Throw_Total_Footer(sno - 1)
                                sno = sno + 1
                                value(sno) = value(sno - 2) : Throw_Total_Footer(sno) = Throw_Total_Footer(sno - 2)
                                sno = sno + 1
                            End If

                            'sales qty
                            value(sno) = FormatNo(TransMSStk, 2)
                            ' Sale quantities are written after the purchase block, matching the
                            ' header order of In before Out.
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransMSStk, 2)
                            sno = sno + 1

                            value(sno) = FormatNo(TransASStk, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransASStk, 2)
                            sno = sno + 1

                            value(sno) = FormatNo(TransSSStk, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransSSStk, 2)
                            sno = sno + 1

                            'sales price and amt
                            If ReportFilters(11) = "Y" Then
                                value(sno) = FormatNo(SMSRatio, 2)
                                sno = sno + 1
                                value(sno) = FormatNo(SMSRatio1, 2)
                                sno = sno + 1
                                value(sno) = FormatNo(SMSRatio2, 2)
                                sno = sno + 1
                                value(sno) = FormatNo(TransSAmt, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransSAmt, 2)
                                sno = sno + 1
                                ' The same amount stands under the alternate and sub unit headings.
                                value(sno) = value(sno - 1) : Throw_Total_Footer(sno) = Throw_Total_Footer(sno - 1)
                                sno = sno + 1
                                value(sno) = value(sno - 2) : Throw_Total_Footer(sno) = Throw_Total_Footer(sno - 2)
                                sno = sno + 1
                            End If

                            'cl qty
                            Dim ClStockQty1, clStockQty2, clStockQty3 As Double
                            ClStockQty1 = 0
                            clStockQty2 = 0
                            clStockQty3 = 0

                            ' Closing quantity per unit is opening plus purchases minus sales: 10
                            ' opening, 15 bought and 6 sold gives 19.
                            ClStockQty1 = opMStk + PrvCLStk - TransMSStk
                            clStockQty2 = opAStk + PrvCLStk1 - TransASStk
                            clStockQty3 = opSStk + PrvCLStk2 - TransSSStk
                            value(sno) = FormatNo(ClStockQty1, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + ClStockQty1, 2)
                            sno = sno + 1

                            value(sno) = FormatNo(clStockQty2, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + clStockQty2, 2)
                            sno = sno + 1

                            value(sno) = FormatNo(clStockQty3, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + clStockQty3, 2)
                            sno = sno + 1

                            ' With the separate valuation option, the closing value is opening
                            ' amount plus purchase amount minus sale amount, replacing the costing
                            ' lookup: 1200 + 1500 - 900 gives 1800.
                            If udtCompInf.SeparateStkValuationMethodForItems Then
                                ItmCostTotVal = opMAmt + PrvCLAmt2 - TransSAmt
                            End If
                            If ReportFilters(11) = "Y" Then
                                If ClStockQty1 <> 0 Then
                                    ' The closing price divides that single value by each unit's
                                    ' closing quantity and is zero when the quantity is zero. A
                                    ' value of 1800 over 18 main units shows 100.
                                    value(sno) = FormatNo(ItmCostTotVal / ClStockQty1, 2)
                                Else
                                    value(sno) = FormatNo(0, 2)
                                End If
                                sno = sno + 1
                                If clStockQty2 <> 0 Then
                                    value(sno) = FormatNo(ItmCostTotVal / clStockQty2, 2)
                                Else
                                    value(sno) = FormatNo(0, 2)
                                End If
                                sno = sno + 1
                                If clStockQty3 <> 0 Then
                                    value(sno) = FormatNo(ItmCostTotVal / clStockQty3, 2)
                                Else
                                    value(sno) = FormatNo(0, 2)
                                End If
                                sno = sno + 1
                                value(sno) = FormatNo(ItmCostTotVal, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + ItmCostTotVal, 2)
                                sno = sno + 1
                                ' The same amount stands under the alternate and sub unit headings.
                                value(sno) = value(sno - 1) : Throw_Total_Footer(sno) = Throw_Total_Footer(sno - 1)
                                sno = sno + 1
                                value(sno) = value(sno - 2) : Throw_Total_Footer(sno) = Throw_Total_Footer(sno - 2)
                                sno = sno + 1
                            End If


                            ' ListViewItem takes value(0) as its text and the remaining slots as
                            ' subitems.
                            LvLst = New ListViewItem(value)
                            ' The Tag packs a semicolon-separated descriptor: the literals
                            ' ClosingStockMCWise and ONE, an empty field, and the item name looked
                            ' up from its code. Filters 3, 4, 5, 7 and 8 follow.
                            LvLst.Tag = "ClosingStockMCWise;" & "ONE" & ";" & ";" & MasterData.MasterCode2Name(AllItmRS.Fields("code").Value) & ";"
                            LvLst.Tag = LvLst.Tag & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
                            ' In the three-unit layout the four flag fields are all Y. The
                            ' single-unit rows below write Y, Y, N, N, and both are followed by
                            ' the price and bundle filters.
                            LvLst.Tag = LvLst.Tag & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(11) & ";" & ReportFilters(15) & ";"
                            MastList.Items.Add(LvLst)
                        End If

                    Else

                        ' The single-unit row appears when the chosen unit's opening, sales or
                        ' purchases are non-zero.
                        If opStk1 <> 0 Or TransSStk <> 0 Or TransPStk <> 0 Then
                            'heading reset
                            value(0) = AllItmRS.Fields("ItemName").Value
                            If ReportFilters(12) = "Y" Then
                                value(sno) = AllItmRS.Fields("parentgrp").Value
                                sno = sno + 1
                            End If
                            'unit
                            value(sno) = AllItmRS.Fields("Unit").Value
                            sno = sno + 1
                            'op qty
                            value(sno) = FormatNo(opStk1, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + opStk1, 2)
                            sno = sno + 1

                            'op price
                            Dim OpMPrice As Object
                            OpMPrice = 0
                            ' The opening price is the single opening amount over the chosen
                            ' unit's quantity. A zero quantity gives zero.
                            If opStk1 <> 0 Then
                                OpMPrice = ((opMAmt / opStk1))
                            ElseIf opStk1 = 0 Then
                                OpMPrice = 0
                            End If
                            If ReportFilters(11) = "Y" Then
                                value(sno) = FormatNo(OpMPrice, 2)
                                sno = sno + 1

                                'op amt
                                value(sno) = FormatNo(opMAmt, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + opMAmt, 2)
                                sno = sno + 1
                            End If

                            'purc price
                            If TransPStk <> 0 Then
                                ' Purchase price is the purchase amount over the chosen unit's
                                ' purchase quantity, or zero if that quantity is zero.
                                Amount = PrvCLAmt2 / TransPStk
                            Else
                                Amount = 0
                            End If
                            'sales price
                            If TransSStk <> 0 Then
                                ' Sale price is the sale amount over the chosen unit's sale
                                ' quantity. The lines below make it non-negative.
                                Price = TransSAmt / TransSStk
                            Else
                                Price = 0
                            End If
                            If Price > 0 Then
                                Price = Price
                            Else
                                Price = Price * -1
                            End If

                            'purc qty
                            If ReportFilters(10) = "Y" Then
                                ' Both ReportFilters(10) cases write the same figure, matching the
                                ' header wording chosen earlier. Any other value writes no
                                ' purchase cell, just as no header was added.
                                value(sno) = FormatNo(TransPStk, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransPStk, 2)
                                sno = sno + 1
                            ElseIf ReportFilters(10) = "N" Then
                                value(sno) = FormatNo(TransPStk, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransPStk, 2)
                                sno = sno + 1
                            End If
                            ' With prices on, a price cell precedes the totalled amount, keeping
                            ' the two-column block of the single-unit header.
                            If ReportFilters(11) = "Y" Then
                                value(sno) = FormatNo(Amount, 2)
                                sno = sno + 1
                                'purc Amt
                                value(sno) = FormatNo(PrvCLAmt2, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + PrvCLAmt2, 2)
                                sno = sno + 1
                            End If
                            'sales qty
                            If ReportFilters(10) = "Y" Then
                                ' The sale cell follows the same Y/N rule as the purchase cell
                                ' above.
                                value(sno) = FormatNo(TransSStk, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransSStk, 2)
                                sno = sno + 1
                            ElseIf ReportFilters(10) = "N" Then
                                value(sno) = FormatNo(TransSStk, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransSStk, 2)
                                sno = sno + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                value(sno) = FormatNo(Price, 2)
                                sno = sno + 1

                                value(sno) = FormatNo(TransSAmt, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + TransSAmt, 2)
                                sno = sno + 1
                            End If

                            'cl qty
                            Dim ClStockQty1 As Double
                            ClStockQty1 = 0

                            ' Closing quantity for the chosen unit is opening plus purchases minus
                            ' sales. After a "MOVED ONLY" reset it is purchases minus sales alone.
                            ClStockQty1 = opStk1 + TransPStk - TransSStk

                            value(sno) = FormatNo(ClStockQty1, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                Throw_Total_Footer(sno) = 0
                            End If
                            Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + ClStockQty1, 2)
                            sno = sno + 1

                            ' Same amount-based override as in the three-unit branch. In this
                            ' layout one price and one amount follow.
                            If udtCompInf.SeparateStkValuationMethodForItems Then
                                ItmCostTotVal = opMAmt + PrvCLAmt2 - TransSAmt
                            End If
                            If ReportFilters(11) = "Y" Then
                                If ClStockQty1 <> 0 Then
                                    value(sno) = FormatNo(ItmCostTotVal / ClStockQty1, 2)
                                Else
                                    value(sno) = FormatNo(0, 2)
                                End If
                                sno = sno + 1
                                ' The closing value is added to the footer total at its own column
                                ' index.
                                value(sno) = FormatNo(ItmCostTotVal, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then
                                    Throw_Total_Footer(sno) = 0
                                End If
                                Throw_Total_Footer(sno) = FormatNo(CDbl(Throw_Total_Footer(sno)) + ItmCostTotVal, 2)
                                sno = sno + 1
                            End If
                            LvLst = New ListViewItem(value)
                            LvLst.Tag = "ClosingStockMCWise;" & "ONE" & ";" & ";" & MasterData.MasterCode2Name(AllItmRS.Fields("code").Value) & ";"
                            LvLst.Tag = LvLst.Tag & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
                            ' The flag fields here are Y, Y, N, N, which separates single-unit
                            ' rows from three-unit rows in the Tag.
                            LvLst.Tag = LvLst.Tag & "Y" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(11) & ";" & ReportFilters(15) & ";"
                            MastList.Items.Add(LvLst)
                        End If
                    End If
                    ' MoveNext runs for every item, including items that get no row, so the loop
                    ' always advances toward EOF.
                    AllItmRS.MoveNext()
                Loop
            End If
        End If
        ' Both branches finish here. The flags are raised, the progress bar is hidden, and
        ' DoEvents lets the form process pending messages so the finished list is painted.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
