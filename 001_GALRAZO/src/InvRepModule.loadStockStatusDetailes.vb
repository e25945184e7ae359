' Builds an inventory stock-status report, either item-wise detailed or consolidated, into a
' ListView, with per-item opening, inward, outward and closing figures. The filter list decides
' which columns exist, then drives one large SQL statement over the item masters, the stock ledger
' and tran2 that returns one aggregated row per item. The row loop writes cells in the same order
' the columns were added and keeps running footer totals per column index. It shares state with
' the rest of the module through ReportVars (abort and re-entry flags, selected item and centre
' lists) and reads settings from AppGlobals. Steps run in a fixed order: re-entry guard, headings,
' column layout, query build, row fill, footer subtotal and cleanup.
Partial Public Class InvRepModule

    ''' <summary>
    ''' Every argument is ByRef, so the caller sees changes to the labels, the list, ReportReload
    ''' and the footer array. ReportFilters is read by position: 0 to 5 hold the item and
    ''' material-centre scope and names, 6 and 7 the period start and end, 9 the movement filter, 10
    ''' to 14 column and tax options, 16 the unit mode, 17 the zero-balance option and 18 the
    ''' tax-rate column. Throw_Total_Footer holds one running total per column index.
    ''' </summary>
    Public Sub loadStockStatusDetailes(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, ByRef NewMasterType As String)
        Dim ReportProgressCount As Long
        Dim Op_Bal_Qty As Double
        Dim Op_Bal_Qty_Alt As Double
        Dim Op_Bal_Qty_Sub As Double
        Dim Op_Bal_Amt As Double
        Dim DumyUnit As String
        Dim MatCentCode As String
        Dim MatCentKey As String
        Dim MatCentBrand As String
        Dim GrpCaption(), GrpTotalCaption() As String
        Dim ListItm As ListViewItem
        Dim d, t1, t2, Mcsel, Altsel, Subsel, rateSel As Boolean
        If RefreshReport.Checked And ReportReload = True Then
            ReportVars.tmpentercnt = True
            ReportVars.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        If NewMasterType = "ConsolidatedSummaryItemWise" Then
            LableHading.Text = "Consolidated Summary Item Wise"
        Else
            LableHading.Text = "Stock Status (Detailed)"
        End If
        ' The list is emptied of both items and columns because every later column is appended.
        ' Without Columns.Clear, a second run would add a second full set of headers after the
        ' first.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ModuleWiseHeaderFooterLoad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Op_Bal_Qty = 0
        Op_Bal_Qty_Alt = 0
        Op_Bal_Qty_Sub = 0
        Op_Bal_Amt = 0
        ' These three flags default to "N" and are switched to "Y" by the unit mode below. They
        ' are not used for layout or SQL. They only travel into each row's Tag string.
        MatCentCode = "N"
        MatCentKey = "N"
        MatCentBrand = "N"
        ' Each option is true only when its filter entry is exactly "Y". d adds the Parent Group
        ' column, t1 adds the purchase and sale column groups and their SQL subqueries, and t2
        ' adds every Price and amount column and the amount sums.
        If ReportFilters(12) = "Y" Then d = True Else d = False
        If ReportFilters(10) = "Y" Then t1 = True Else t1 = False
        If ReportFilters(11) = "Y" Then t2 = True Else t2 = False
        ' Unit mode. "All" selects all three units. "Main", "Alternate" and "Sub" select one.
        ' "Both" selects the main unit plus the alternate or the sub unit, depending on which
        ' inventory setting is on. If AltUnit and SubUnit are both on or both off, "Both" selects
        ' nothing, because Boolean locals start False. Any other value also selects nothing.
        If ReportFilters(16) = "All" Then
            Mcsel = True
            Altsel = True
            Subsel = True
            MatCentCode = "Y"
            MatCentKey = "Y"
            MatCentBrand = "Y"
        ElseIf ReportFilters(16) = "Both" Then
            If AppGlobals.InventorySettings.AltUnit = True And AppGlobals.InventorySettings.SubUnit = False Then
                Mcsel = True
                Altsel = True
                MatCentCode = "Y"
                MatCentKey = "Y"
            ElseIf AppGlobals.InventorySettings.AltUnit = False And AppGlobals.InventorySettings.SubUnit = True Then
                Mcsel = True
                Subsel = True
                MatCentCode = "Y"
                MatCentBrand = "Y"
            End If
        ElseIf ReportFilters(16) = "Main" Then
            Mcsel = True
            MatCentCode = "Y"
        ElseIf ReportFilters(16) = "Alternate" Then
            Altsel = True
            MatCentKey = "Y"
        ElseIf ReportFilters(16) = "Sub" Then
            Subsel = True
            MatCentBrand = "Y"
        End If
        ' Column order here must match the order in which the row loop fills GrpCaption, because
        ' cells are written by position. Example: "Main", d on, t1 off, t2 on, no tax column gives
        ' 15 columns: Item Details, Parent Group, Unit, then Qty, Price and Amt for each of the
        ' Op, In, Out and Cl sections. The loop writes indices 0 to 14 in that same order.
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)            '' 0
        If d = True Then MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)
        If ReportFilters(18) = "Y" Then MastList.Columns.Add("Tax Rate", 150, HorizontalAlignment.Right)
        ' Multi-unit layout. Each section (opening, purchase if t1, inward, sale if t1, outward,
        ' closing) lists a quantity column and an optional Price for each selected unit, then one
        ' amount column. Example: "Both" with only AltUnit on, t1 and t2 on, no parent or tax
        ' column gives 1 + 2 unit columns + 6 sections × 5 = 33 columns.
        If ReportFilters(16) = "All" Or ReportFilters(16) = "Both" Then
            If Mcsel = True Then MastList.Columns.Add("Unit(Main)", 70, HorizontalAlignment.Left)
            If Altsel = True Then MastList.Columns.Add("Unit(Alt)", 70, HorizontalAlignment.Left)
            If Subsel = True Then MastList.Columns.Add("Unit(Sub)", 70, HorizontalAlignment.Left)
            If Mcsel = True Then MastList.Columns.Add("Op. Qty(Main)", 100, HorizontalAlignment.Right)
            If t2 = True And Mcsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If Altsel = True Then MastList.Columns.Add("Op. Qty(Alt)", 100, HorizontalAlignment.Right)
            If t2 = True And Altsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If Subsel = True Then MastList.Columns.Add("Op. Qty(Sub)", 100, HorizontalAlignment.Right)
            If t2 = True And Subsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Op. Amt.", 100, HorizontalAlignment.Right)

            If t1 = True Then
                If Mcsel = True Then MastList.Columns.Add("Qty. Purc(Main)", 100, HorizontalAlignment.Right)
                If t2 = True And Mcsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If Altsel = True Then MastList.Columns.Add("Qty. Purc(Alt)", 100, HorizontalAlignment.Right)
                If t2 = True And Altsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If Subsel = True Then MastList.Columns.Add("Qty. Purc(Sub)", 100, HorizontalAlignment.Right)
                If t2 = True And Subsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If t2 = True Then MastList.Columns.Add("Qty. Purc Amt.", 100, HorizontalAlignment.Right)
            End If
            If Mcsel = True Then MastList.Columns.Add("Qty. In(Main)", 100, HorizontalAlignment.Right)
            If t2 = True And Mcsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If Altsel = True Then MastList.Columns.Add("Qty. In(Alt)", 100, HorizontalAlignment.Right)
            If t2 = True And Altsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If Subsel = True Then MastList.Columns.Add("Qty. In(Sub)", 100, HorizontalAlignment.Right)
            If t2 = True And Subsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Qty. In Amt.", 100, HorizontalAlignment.Right)

            If t1 = True Then
                If Mcsel = True Then MastList.Columns.Add("Qty. Sale(Main)", 100, HorizontalAlignment.Right)
                If t2 = True And Mcsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If Altsel = True Then MastList.Columns.Add("Qty. Sale(Alt)", 100, HorizontalAlignment.Right)
                If t2 = True And Altsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If Subsel = True Then MastList.Columns.Add("Qty. Sale(Sub)", 100, HorizontalAlignment.Right)
                If t2 = True And Subsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If t2 = True Then MastList.Columns.Add("Qty. Sale Amt.", 100, HorizontalAlignment.Right)
            End If
            If Mcsel = True Then MastList.Columns.Add("Qty. Out(Main)", 100, HorizontalAlignment.Right)
            If t2 = True And Mcsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If Altsel = True Then MastList.Columns.Add("Qty. Out(Alt)", 100, HorizontalAlignment.Right)
            If t2 = True And Altsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If Subsel = True Then MastList.Columns.Add("Qty. Out(Sub)", 100, HorizontalAlignment.Right)
            If t2 = True And Subsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Qty. Out Amt.", 100, HorizontalAlignment.Right)

            If Mcsel = True Then MastList.Columns.Add("Cl. Qty(Main)", 100, HorizontalAlignment.Right)
            If t2 = True And Mcsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If Altsel = True Then MastList.Columns.Add("Cl. Qty(Alt)", 100, HorizontalAlignment.Right)
            If t2 = True And Altsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If Subsel = True Then MastList.Columns.Add("Cl. Qty(Sub)", 100, HorizontalAlignment.Right)
            If t2 = True And Subsel = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Cl. Amt.", 100, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Op. Qty", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Op. Amt.", 100, HorizontalAlignment.Right)

            If t1 = True Then
                MastList.Columns.Add("Qty. Purc", 100, HorizontalAlignment.Right)
                If t2 = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If t2 = True Then MastList.Columns.Add("Purc. Amt.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Qty. In Amt.", 100, HorizontalAlignment.Right)

            If t1 = True Then
                MastList.Columns.Add("Qty. Sale", 100, HorizontalAlignment.Right)
                If t2 = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If t2 = True Then MastList.Columns.Add("Sale. Amt.", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Qty. Out Amt.", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Cl. Qty", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If t2 = True Then MastList.Columns.Add("Cl. Amt.", 100, HorizontalAlignment.Right)
        End If
        formReset(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call AddHeadingTotalColumns(NewMasterType, MastList)
        'load master in list
        ReDim GrpCaption(50)     '' Values To Insert In SubList (Array)
        Dim CurMaster As String '' Current Master 
        Dim fd As Date
        Dim td As Date
        Dim MastSubQuery As String
        Dim ItemSubQuery As String
        Dim CondenseGroup As String
        Dim ReadQuery As String
        td = ReportFilters(7)
        fd = ReportFilters(6)
        td = fd.AddDays(-1)
        ' Indices 6 and 7 are the period start and end throughout the method: this heading, every
        ' SQL date range and the row Tag. The heading uses FormatAltDate when the company date
        ' type equals AltDateTypeName, and the dd-MM-yyyy pattern otherwise.
        If ReportVars.Comp_CompanyDateType = AltDateTypeName Then Lbl_Header2.Text = "From : " & FormatAltDate(CDate(ReportFilters(6))) & " To : " & FormatAltDate(CDate(ReportFilters(7))) Else Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        ' The item-scope heading depends on ReportFilters(0). ONE and CATEGORY show the name at
        ' index 2, and GROUP shows the group at index 1. Any value outside these five leaves
        ' Lbl_Header4 as it was.
        If ReportFilters(0) = "ONE" Then Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        If ReportFilters(0) = "ALL" Then Lbl_Header4.Text = "Item Name   :  All Items"
        If ReportFilters(0) = "GROUP" Then Lbl_Header4.Text = "Item Group Name  : " & ReportFilters(1)
        If ReportFilters(0) = "SELECTED" Then Lbl_Header4.Text = "Item Name   :  Selected Items"
        If ReportFilters(0) = "CATEGORY" Then Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        ' The material-centre heading follows ReportFilters(3) in the same way, using the name at
        ' index 5 or the group at index 4.
        If ReportFilters(3) = "ONE" Then Lbl_Header5.Text = "Material Center : " & ReportFilters(5)
        If ReportFilters(3) = "ALL" Then Lbl_Header5.Text = "Material Center : All MC"
        If ReportFilters(3) = "GROUP" Then Lbl_Header5.Text = "Material Center Group : " & ReportFilters(4)
        If ReportFilters(3) = "SELECTED" Then Lbl_Header5.Text = "Material Center : Selected MC"
        Dim MainMC As Boolean
        Dim AltMC As Boolean
        Dim SubMC As Boolean
        Dim StkValuMethod As Integer
        Dim opSign As String

        Dim TotOpening As Double = 0
        Dim TotItemRunCost As Double

        Dim brand As Boolean

        ' MastSubQuery is a comparison fragment that is appended directly after a mastercode2
        ' column in the SQL, either " = code" or " in (...)". It starts as "= 0", so any scope
        ' value outside the four listed still yields a valid comparison.
        MastSubQuery = "= 0"
        If ReportFilters(3) = "ALL" Then
            MastSubQuery = " = 0"
        ElseIf ReportFilters(3) = "ONE" Then
            MastSubQuery = " = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(5)), 11, 0)
        ElseIf ReportFilters(3) = "GROUP" Then
            MastSubQuery = " in (  " & MCGroupCodeList(CStr(ReportFilters(4))) & " )"
        ElseIf ReportFilters(3) = "SELECTED" Then
            MastSubQuery = " in (" & ReportVars.TempSelectedMC & ")"
        End If
        Dim MCTB1 As String = ""
        Dim MCTB25 As String = ""
        Dim RemoveBalZero As String = " and  BalQty <> 0"
        ' Any valuation method other than 3 switches opening and closing amounts from the ledger
        ' balance sums to per-centre ItemCostingValue calls in the row loop.
        StkValuMethod = 3
        StkValuMethod = AppGlobals.InventorySettings.StkValueMethod
        ' The centre-scope fragments are computed here again together with two more. MCTB25
        ' filters the type-11 masters queried in the costing loop by code or parentgrp. MCTB1
        ' filters tran2 by mastercode2 in the sale and purchase subqueries. For ALL, the ledger
        ' branches keep only rows whose mastercode2 is 0, while MCTB1 and MCTB25 stay empty, so
        ' tran2 sums and costing cover every centre.
        If ReportFilters(3) = "ALL" Then
            MastSubQuery = " = 0"
        ElseIf ReportFilters(3) = "ONE" Then
            MastSubQuery = " = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(5)), 11, 0)
            MCTB25 = " and code = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(5)), 11, 0)
            MCTB1 = " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(5)), 11, 0)
        ElseIf ReportFilters(3) = "GROUP" Then
            ' The group code list is followed by " -1" inside the parentheses. The IN list is well
            ' formed only when the returned text is empty or ends in a comma. With an empty list
            ' the IN holds just -1.
            MastSubQuery = " in (   select code from master1 where parentgrp in (" & MCGroupCodeList(CStr(ReportFilters(4))) & " -1)) "
            MCTB25 = " and  Parentgrp in (" & MCGroupCodeList(CStr(ReportFilters(4))) & " -1) "
            MCTB1 = " and mastercode2 in ( select code from master1 where parentgrp in (" & MCGroupCodeList(CStr(ReportFilters(4))) & " -1)) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            MastSubQuery = " in (" & ReportVars.TempSelectedMC & ") "
            MCTB25 = " and  code in (" & ReportVars.TempSelectedMC & " ) "
            MCTB1 = " and  mastercode2 in (" & ReportVars.TempSelectedMC & " ) "
        End If
        ' Item filters use the m1 alias of the item master inside each union branch. ONE converts
        ' the name with master type 6, matching m1.MasterType = 6 in the query. Centre names use
        ' 11, matching mastertype = 11 in the costing query. ALL and CATEGORY leave the fragment
        ' blank, so CATEGORY changes only the heading here.
        ItemSubQuery = " "
        If ReportFilters(0) = "ONE" Then
            ItemSubQuery = " and m1.code = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 6, 0)
        ElseIf ReportFilters(0) = "GROUP" Then
            ItemSubQuery = "  and m1.parentgrp in (  " & ItemGroupCodeList(CStr(ReportFilters(1))) & " -1 ) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ItemSubQuery = "  and m1.code in (" & ReportVars.TempSelectedItem & ")"
        End If

        ' The statement nests three levels. vvk2 is the outer wrapper that allows the tax-rate
        ' filter and the name ordering. vvk groups a three-branch UNION ALL (closing balances,
        ' in-period movement, opening balances) down to one row per item. Tax_rate is v3 + v4 of
        ' the master named by the item's v40.
        ReadQuery = " select * from ( select Top 99999999 code,iname,parentgrp,v25,(select (v3 + v4) from master1 where code = vvk.v40 ) as Tax_rate,(select name from master1 where code = vvk.parentgrp ) as parentname"

        ' With t1, correlated tran2 subqueries add per-item sale (vchtype 9) and purchase (vchtype
        ' 2) totals for the whole period, inclusive of both ends and limited by MCTB1. iif turns a
        ' NULL sum, meaning no matching rows, into 0. Sale quantities are multiplied by -1 while
        ' purchase quantities and both amounts are not.
        If t1 = True Then
            If t2 = True Then
                ReadQuery = ReadQuery & ",(Select iif(sum(v151) is not null,sum(v151),0)  from tran2 where trantype = 1 and v65 <> 0 and vchtype = 9 and mastercode1 = vvk.code and dated Between " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and      " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & MCTB1 & " )  as saleAmt"
                ReadQuery = ReadQuery & ",(Select iif(sum(v151) is not null,sum(v151),0)  from tran2 where trantype = 1 and v65 <> 0 and vchtype = 2 and mastercode1 = vvk.code and dated Between " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and  " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & MCTB1 & ") as PurcAmt"
            End If
            If Mcsel = True Then
                ReadQuery = ReadQuery & ",(Select iif(sum(v145) is not null,sum(v145) * -1,0) from tran2 where trantype = 1 and v65 <> 0 and vchtype = 9 and mastercode1 = vvk.code and dated Between " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and  " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & MCTB1 & ")  as Msaleqty"
                ReadQuery = ReadQuery & ",(Select iif(sum(v145) is not null,sum(v145) ,0) from tran2 where trantype = 1 and v65 <> 0 and vchtype = 2 and mastercode1 = vvk.code and dated Between " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and  " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & MCTB1 & ")  as MPurcqty"
            End If
            If Altsel = True Then
                ReadQuery = ReadQuery & ",(Select iif(sum(v146) is not null,sum(v146) * -1,0) from tran2 where trantype = 1 and v65 <> 0 and vchtype = 9 and mastercode1 = vvk.code and dated Between " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and   " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & MCTB1 & ") as Asaleqty"
                ReadQuery = ReadQuery & ",(Select iif(sum(v146) is not null,sum(v146) ,0)  from tran2 where trantype = 1 and v65 <> 0 and vchtype = 2 and mastercode1 = vvk.code and dated Between " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and   " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & MCTB1 & ") as APurcqty"
            End If
            If Subsel = True Then
                ReadQuery = ReadQuery & ",(Select iif(sum(v147) is not null,sum(v147) * -1,0) from tran2 where trantype = 1 and v65 <> 0 and vchtype = 9 and mastercode1 = vvk.code and dated Between " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and  " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & MCTB1 & ") as Ssaleqty"
                ReadQuery = ReadQuery & ",(Select iif(sum(v147) is not null,sum(v147) ,0) from tran2 where trantype = 1 and v65 <> 0 and vchtype = 2 and mastercode1 = vvk.code and dated Between " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and        " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & MCTB1 & ") as SPurcqty"
            End If
        End If
        ' The outer sums add the three branches together. Each branch puts its own figure in one
        ' column and 0 in the others, so for example opqty comes only from the opening branch and
        ' BalQty_2 only from the closing branch. The aliases here are the field names the row loop
        ' reads.
        If t2 = True Then
            ReadQuery = ReadQuery & " ,sum(Balamt_1 )  as    Balamt_2,sum(OpAmt) as OpeningAmt,sum(InAmt1) as inamt_1,sum(OutAmt1) as Outamt_1 "
        End If
        If Mcsel = True Then
            ReadQuery = ReadQuery & " ,sum(BalQty_1) as BalQty_2,sum(op) as opqty,sum(MinQty) as inqty_1,sum(MoutQty) as Outqty_1,unit "
        End If
        If Altsel = True Then
            ReadQuery = ReadQuery & " ,sum(BalQtyAlt_1) as BalQtyAlt_2,sum(opAlt) as  opqtyalt, sum(AinQty) as inqtyAlt_1, sum(AoutQty) as Outqtyalt_1 ,unitalt"
        End If
        If Subsel = True Then
            ReadQuery = ReadQuery & " ,sum(BalQtySub_1) as BalQtySub_2,sum(opSub) as  opqtysub, sum(SinQty) as inqtySub_1, sum(SoutQty) as OutqtySub_1 ,unitsub"
        End If

        ' First branch: closing balance. For each item and centre, RPT finds the latest ledger
        ' date on or before the period end. It then joins back to the ledger rows of that date and
        ' sums their BalQty and Balamt. Every ledger row on that last date is included in the sum.
        ReadQuery = ReadQuery & " from  (select RPT.code,RPT.iname,RPT.parentgrp,rpt.v25,rpt.v40"
        If t2 = True Then
            ReadQuery = ReadQuery & " ,0 as opAmt,sum(tb2.Balamt) as Balamt_1 ,0 as InAmt1,0 as OutAmt1"
        End If
        If Mcsel = True Then
            ReadQuery = ReadQuery & " ,0 as  op,sum(tb2.BalQty) as BalQty_1, 0 as MinQty,0 as MoutQty ,(select name from master1 where code = rpt.v1) as unit"
        End If
        If Altsel = True Then
            ReadQuery = ReadQuery & " ,0 as  opAlt,sum(tb2.BalQtyAlt)  as BalQtyAlt_1,0  as AinQty,0  as AoutQty,(select name from master1 where code = rpt.v4) as unitalt"
        End If
        If Subsel = True Then
            ReadQuery = ReadQuery & " ,0 as opSub,sum(tb2.BalQtySub)  as BalQtySub_1 ,0 as SinQty,0 as SoutQty,(select name from master1 where code = rpt.v8) as unitsub"
        End If
        ReadQuery = ReadQuery & " ,(select name from master1 where code = rpt.parentgrp) as parentname"
        ReadQuery = ReadQuery & " from (( select m1.code,m1.name as iname,tb1.mastercode2,m1.parentgrp,max(tb1.date) as lastdate,m1.v1,m1.v4,m1.v8,m1.v25 ,m1.v40 from (Master1 as m1 left"
        ' Because the WHERE clause tests tb1 columns, the left join keeps only items that have at
        ' least one ledger row on or before the end date in the chosen centres. Items with no such
        ' row produce no row from this branch.
        ReadQuery = ReadQuery & " join TB_StockLedger as tb1 on tb1.MasterCode1 = m1.Code) where m1.b18 = -1 and m1.MasterType = 6 and tb1.Date   <=  " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & "  and tb1.mastercode2  " & MastSubQuery & ItemSubQuery
        ReadQuery = ReadQuery & " group by Code,Name,ParentGrp,m1.v1,m1.v4,m1.v8,m1.v25,m1.v40,tb1.mastercode2) as  RPT left join TB_StockLedger as tb2 on tb2.MasterCode1 = RPT.Code and tb2.Date = RPT.lastdate and tb2.mastercode2 = rpt.mastercode2) "
        ReadQuery = ReadQuery & "  where  tb2.mastercode2  " & MastSubQuery & " "
        ReadQuery = ReadQuery & " group by  RPT.Code,RPT.iname,RPT.ParentGrp,rpt.v1,rpt.v4,rpt.v8,rpt.v25,rpt.v40  "
        ' Second branch: movement. It sums the in and out quantities and amounts of every ledger
        ' row dated within the period, using the same item and centre filters. It puts zeros in
        ' the balance columns.
        ReadQuery = ReadQuery & " union all"
        ReadQuery = ReadQuery & " select m1.code,m1.name  as iname,m1.parentgrp,m1.v25 ,m1.v40"
        If t2 = True Then
            ReadQuery = ReadQuery & ",0 as opAmt ,0  as Balamt_1,sum(InAmt) as InAmt1,sum(OutAmt) as OutAmt1"
        End If
        If Mcsel = True Then
            ReadQuery = ReadQuery & ",0 as op,0 as BalQty_1 ,sum(InQty) as MinQty,sum(outQty) as MoutQty ,(select name from master1 where code = m1.v1) as unit"
        End If
        If Altsel = True Then
            ReadQuery = ReadQuery & ",0 as opAlt,0 as BalQtyAlt_1,sum(InQtyalt)  as AinQty,sum(outQtyalt)  as AoutQty,(select name from master1 where code = m1.v4) as unitalt"
        End If
        If Subsel = True Then
            ReadQuery = ReadQuery & ",0 as opSub,0 as BalQtySub_1, sum(InQtySub)  as SinQty,sum(outQtySub) as SoutQty ,(select name from master1 where code = m1.v8) as unitsub"
        End If
        ReadQuery = ReadQuery & " ,(select name from master1 where code = m1.parentgrp) as parentname"
        ReadQuery = ReadQuery & " from  master1 as m1 left join tb_Stockledger as stk on m1.code = stk.mastercode1 "
        ReadQuery = ReadQuery & " where m1.b18 = -1 and m1.mastertype = 6  and stk.date between  " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & " and " & SqlFormatter.ToSqlDate(CDate(ReportFilters(7)), 0, False) & " and stk.mastercode2  " & MastSubQuery & ItemSubQuery
        ReadQuery = ReadQuery & "  group by  m1.Code,m1.name,m1.ParentGrp,m1.v1,m1.v4,m1.v8,m1.v25,m1.v40"
        ' Third branch: opening balance. It uses the same last-date technique as the first branch
        ' but requires a date strictly before the period start. Example: ledger balances of 10 on
        ' day 1 and 14 on day 8, with a period of day 5 to day 10, give opqty 10 from this branch
        ' and BalQty_2 14 from the first.
        ReadQuery = ReadQuery & " union all"
        ReadQuery = ReadQuery & "  select RPT.code,RPT.iname,RPT.parentgrp,rpt.v25,rpt.v40"
        If t2 = True Then
            ReadQuery = ReadQuery & " ,sum(tb2.Balamt) as opAmt,0 as Balamt_1 ,0 as InAmt1,0 as OutAmt1"
        End If
        If Mcsel = True Then
            ReadQuery = ReadQuery & " ,sum(tb2.BalQty) as  op,0 as BalQty_1, 0 as MinQty,0 as MoutQty ,(select name from master1 where code = rpt.v1) as unit"
        End If
        If Altsel = True Then
            ReadQuery = ReadQuery & " ,sum(tb2.BalQtyAlt) as  opAlt,0  as BalQtyAlt_1,0  as AinQty,0  as AoutQty,(select name from master1 where code = rpt.v4) as unitalt"
        End If
        If Subsel = True Then
            ReadQuery = ReadQuery & " ,sum(tb2.BalQtySub) as opSub,0  as BalQtySub_1 ,0 as SinQty,0 as SoutQty,(select name from master1 where code = rpt.v8) as unitsub"
        End If
        ReadQuery = ReadQuery & " ,(select name from master1 where code = rpt.parentgrp) as parentname"
        ReadQuery = ReadQuery & " from (( select m1.code,m1.name as iname,tb1.mastercode2,m1.parentgrp,max(tb1.date) as lastdate,m1.v1,m1.v4,m1.v8,m1.v25 ,m1.v40 from (Master1 as m1 left"
        ReadQuery = ReadQuery & " join TB_StockLedger as tb1 on tb1.MasterCode1 = m1.Code) where m1.b18 = -1 and m1.MasterType = 6 and tb1.Date   <  " & SqlFormatter.ToSqlDate(CDate(ReportFilters(6)), 0, False) & "  and tb1.mastercode2  " & MastSubQuery & ItemSubQuery
        ReadQuery = ReadQuery & " group by Code,Name,ParentGrp,m1.v1,m1.v4,m1.v8,m1.v25,m1.v40,tb1.mastercode2) as  RPT left join TB_StockLedger as tb2 on tb2.MasterCode1 = RPT.Code and tb2.Date = RPT.lastdate and tb2.mastercode2 = rpt.mastercode2) "
        ReadQuery = ReadQuery & " where  tb2.mastercode2  " & MastSubQuery & " "
        ReadQuery = ReadQuery & " group by RPT.lastdate,RPT.Code,RPT.iname,RPT.ParentGrp,rpt.v1,rpt.v4,rpt.v8,rpt.v25,rpt.v40  "

        ' The unit-name columns are grouped too because they sit in the select list, and the
        ' group-by clause must follow the same unit flags as the select lists above.
        ReadQuery = ReadQuery & " ) as vvk  group by   Code, iname, ParentGrp,v25,v40  "
        If Mcsel = True Then
            ReadQuery = ReadQuery & ", unit"
        End If
        If Altsel = True Then
            ReadQuery = ReadQuery & ",unitalt"
        End If
        If Subsel = True Then
            ReadQuery = ReadQuery & ",unitsub"
        End If
        ReadQuery = ReadQuery & " Having  code is not null"
        ' When the main unit is shown and ReportFilters(17) is "N", items whose summed closing
        ' main quantity is exactly 0 are dropped. Alternate-only and sub-only layouts skip this
        ' filter.
        If Mcsel = True And ReportFilters(17) = "N" Then
            ReadQuery = ReadQuery & " and sum(BalQty_1) <> 0"
        End If
        ' "MOVED ONLY" keeps items with a nonzero in or out sum in at least one selected unit. The
        ' leading "code is null" term gives each unit's condition an OR to attach to.
        If ReportFilters(9) = "MOVED ONLY" Then
            ReadQuery = ReadQuery & " and ( code is null "
            If Mcsel = True Then
                ReadQuery = ReadQuery & " or sum(MinQty) <> 0 or sum(MOutQty) <> 0"
            End If
            If Altsel = True Then
                ReadQuery = ReadQuery & "  or sum(AinQty) <> 0 or sum(AOutQty) <> 0 "
            End If
            If Subsel = True Then
                ReadQuery = ReadQuery & "  or sum(SinQty) <> 0 or sum(SOutQty) <> 0"
            End If
            ReadQuery = ReadQuery & "   )"
        End If


        ReadQuery = ReadQuery & " "
        ReadQuery = ReadQuery & " ) as vvk2 "

        ' Val reads the leading number of the text and gives 0 for text that does not start with
        ' one. Str then renders it with a leading space for non-negative values, so "12.5" becomes
        ' " 12.5" and "abc" becomes " 0".
        If ReportFilters(13) = "Y" Then
            ReadQuery = ReadQuery & "  where tax_rate = " & Str(Val(ReportFilters(14)))
        End If

        ReadQuery = ReadQuery & " order by Iname"
        Dim RsCompany As ADODB.Recordset
        Dim RsCompany2 As ADODB.Recordset
        RsCompany = New ADODB.Recordset
        RsCompany2 = New ADODB.Recordset
        ' An empty result skips the loop but still runs the footer subtotal and the cleanup below.
        RsCompany = AppGlobals.QueryExecutor.RunSqlQueryReturn(ReadQuery, 1)
        Dim Colindex As Integer = 0
        Dim Mcavg As Double = -99999
        ReportProgressCount = 1
        Dim OpeningItemWise As Double = 0
        Dim OpeningItemWiseCost As Double = 0

        ' BeginUpdate suspends repainting while rows are added. It is paired with the EndUpdate
        ' after lastpoint, which both the normal path and the abort jump reach.
        MastList.BeginUpdate()
        If RsCompany.RecordCount > 0 Then
            Do While Not RsCompany.EOF

                ' An abort jumps past the footer subtotal straight to cleanup and leaves the rows
                ' already added in place.
                If ReportVars.reportAbort = True Then GoTo lastpoint
                ' The counter starts at 1 and is raised after use, so row k of n sets k / n × 100.
                ' The result is assigned to the Integer Value property, which rounds it: with 3
                ' rows the bar shows 33, 67 and 100.
                PrgressBar.Value = (ReportProgressCount / RsCompany.RecordCount) * 100
                ReportProgressCount = ReportProgressCount + 1
                OpeningItemWise = 0
                OpeningItemWiseCost = 0
                ' Only indices 0 to 20 are blanked. Higher indices are still rewritten on every
                ' row because the column set, and so the number of cells written, is fixed for the
                ' whole run.
                GrpCaption(0) = ""
                GrpCaption(1) = ""
                GrpCaption(2) = ""
                GrpCaption(3) = ""
                GrpCaption(4) = ""
                GrpCaption(5) = ""
                GrpCaption(6) = ""
                GrpCaption(7) = ""
                GrpCaption(8) = ""
                GrpCaption(9) = ""
                GrpCaption(10) = ""
                GrpCaption(11) = ""
                GrpCaption(12) = ""
                GrpCaption(13) = ""
                GrpCaption(14) = ""
                GrpCaption(15) = ""
                GrpCaption(16) = ""
                GrpCaption(17) = ""
                GrpCaption(18) = ""
                GrpCaption(19) = ""
                GrpCaption(20) = ""
                Colindex = 0
                Dim MSaleQty As Double = 0
                Dim MPurcQty As Double = 0
                Dim ASaleQty As Double = 0
                Dim APurcQty As Double = 0
                Dim SSaleQty As Double = 0
                Dim SPurcQty As Double = 0

                Dim AmountSalJ As Double = 0
                Dim AmountPurcJ As Double = 0

                ' Sale and purchase totals are read only when their columns were added to the
                ' query. Otherwise they stay 0, and subtracting them later from the in and out
                ' figures changes nothing. ADO field lookup ignores case, so "MSaleqty" finds the
                ' alias "Msaleqty".
                If t1 = True Then

                    If Mcsel = True Then
                        MSaleQty = RsCompany.Fields("MSaleqty").Value
                        MPurcQty = RsCompany.Fields("MPurcqty").Value
                    End If
                    If Altsel = True Then
                        ASaleQty = RsCompany.Fields("ASaleqty").Value
                        APurcQty = RsCompany.Fields("APurcqty").Value
                    End If
                    If Subsel = True Then
                        SSaleQty = RsCompany.Fields("SSaleqty").Value
                        SPurcQty = RsCompany.Fields("SPurcqty").Value
                    End If
                    If t2 = True Then
                        AmountSalJ = RsCompany.Fields("SaleAmt").Value
                        AmountPurcJ = RsCompany.Fields("PurcAmt").Value
                    End If
                End If

                ' Opening and closing values. With method 3 they come straight from the ledger
                ' balance sums. Otherwise a centre query runs once per item row, and
                ' ItemCostingValue is added for each centre, valued on the day before the period
                ' start for opening and on the period end for closing. Example: centres costing
                ' 100 and 40 give an opening amount of 140.
                If t2 = True Then
                    If StkValuMethod = 3 Then
                        If t2 = True Then
                            OpeningItemWise = RsCompany.Fields("OpeningAmt").Value
                            OpeningItemWiseCost = RsCompany.Fields("Balamt_2").Value
                        End If
                    Else


                        RsCompany2 = AppGlobals.QueryExecutor.RunSqlQueryReturn("Select code from master1 where mastertype = 11 " & MCTB25, 1)
                        If RsCompany2.RecordCount > 0 Then
                            Do While Not RsCompany2.EOF

                                OpeningItemWise = OpeningItemWise + AppGlobals.MasterData.ItemCostingValue(CLng(RsCompany.Fields("code").Value), CLng(RsCompany2.Fields("code").Value), DateAdd(DateInterval.Day, -1, CDate(ReportFilters(6))))
                                OpeningItemWiseCost = OpeningItemWiseCost + AppGlobals.MasterData.ItemCostingValue(CLng(RsCompany.Fields("code").Value), CLng(RsCompany2.Fields("code").Value), CDate(ReportFilters(7)))

                                RsCompany2.MoveNext()
                            Loop
                        End If
                    End If
                End If

                ' Colindex moves forward by one for each cell written. Every flag check below must
                ' mirror both the column layout and the query builder. Reading a field such as
                ' "unit" when its flag is off would fail, because the query never produced it.
                GrpCaption(Colindex) = RsCompany.Fields("iname").Value
                Colindex = Colindex + 1
                If d = True Then
                    GrpCaption(Colindex) = RsCompany.Fields("parentname").Value
                    Colindex = Colindex + 1
                End If
                If ReportFilters(18) = "Y" Then
                    ' The tax rate is shown with the currency decimal places and adds nothing to
                    ' the footer totals.
                    GrpCaption(Colindex) = NumberToWords.RoundToString(RsCompany.Fields("tax_rate").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Colindex = Colindex + 1
                End If
                If Mcsel = True Then
                    GrpCaption(Colindex) = RsCompany.Fields("unit").Value
                    Colindex = Colindex + 1
                End If
                If Altsel = True Then
                    GrpCaption(Colindex) = RsCompany.Fields("unitalt").Value
                    Colindex = Colindex + 1
                End If
                If Subsel = True Then
                    GrpCaption(Colindex) = RsCompany.Fields("unitsub").Value
                    Colindex = Colindex + 1
                End If
                ' Throw_Total_Footer is indexed by the same column index. A blank entry is seeded
                ' with 0 before CDbl, and after each add the total is stored back as rounded text.
                ' Example with 2 decimals: blank plus 10.5 gives "10.50", then plus 4.25 gives
                ' "14.75". Price cells never add to the footer, so only quantity and amount
                ' columns get totals.
                If Mcsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("opqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("opqty").Value), AppGlobals.InventorySettings.QtyDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        ' The opening price is the opening amount divided by the opening quantity:
                        ' 140 / 10 shows "14.00" with 2 currency decimals. In the multi-unit
                        ' layout, the alternate and sub prices divide the same amount by their own
                        ' unit's quantity.
                        GrpCaption(Colindex) = NumberToWords.RoundToString((OpeningItemWise / RsCompany.Fields("opqty").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If Altsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("opqtyalt").Value, AppGlobals.InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("opqtyalt").Value), AppGlobals.InventorySettings.AltQtyDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString((OpeningItemWise / RsCompany.Fields("opqtyalt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If Subsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("opqtysub").Value, AppGlobals.InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("opqtysub").Value), AppGlobals.InventorySettings.SubUnitDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = FormatDecimal((OpeningItemWise / RsCompany.Fields("opqtysub").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If t2 = True Then
                    GrpCaption(Colindex) = NumberToWords.RoundToString(OpeningItemWise, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = NumberToWords.RoundToString(CDbl(Throw_Total_Footer(Colindex)) + OpeningItemWise, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Colindex = Colindex + 1
                End If


                ' The purchase section shows the tran2 purchase totals. Its price is the purchase
                ' amount divided by each unit's purchase quantity, and one shared amount column
                ' follows.
                If t1 = True Then
                    If Mcsel = True Then
                        GrpCaption(Colindex) = FormatDecimal(MPurcQty, AppGlobals.InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                        Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + MPurcQty, AppGlobals.InventorySettings.QtyDecimal)
                        Colindex = Colindex + 1
                        If t2 = True Then
                            GrpCaption(Colindex) = NumberToWords.RoundToString(AmountPurcJ / MPurcQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Colindex = Colindex + 1
                        End If
                    End If

                    If Altsel = True Then
                        GrpCaption(Colindex) = FormatDecimal(APurcQty, AppGlobals.InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                        Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + APurcQty, AppGlobals.InventorySettings.AltQtyDecimal)
                        Colindex = Colindex + 1
                        If t2 = True Then
                            GrpCaption(Colindex) = NumberToWords.RoundToString(AmountPurcJ / APurcQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Colindex = Colindex + 1
                        End If
                    End If
                    If Subsel = True Then
                        GrpCaption(Colindex) = FormatDecimal(SPurcQty, AppGlobals.InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                        Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + SPurcQty, AppGlobals.InventorySettings.SubUnitDecimal)
                        Colindex = Colindex + 1
                        If t2 = True Then
                            GrpCaption(Colindex) = NumberToWords.RoundToString(AmountPurcJ / SPurcQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Colindex = Colindex + 1
                        End If
                    End If
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString(AmountPurcJ, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                        Throw_Total_Footer(Colindex) = NumberToWords.RoundToString(CDbl(Throw_Total_Footer(Colindex)) + AmountPurcJ, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If

                ' The inward figures exclude purchases. Example: ledger inflow 50 with purchases
                ' 30 shows Qty. In 20. An inflow amount of 900 less purchases of 600 shows 300,
                ' and the price shows 300 / 20 = 15. When t1 is off, the purchase terms are 0 and
                ' the full ledger inflow is shown.
                If Mcsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("inqty_1").Value - MPurcQty, AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("inqty_1").Value - MPurcQty), AppGlobals.InventorySettings.QtyDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString((RsCompany.Fields("inamt_1").Value - AmountPurcJ) / (RsCompany.Fields("inqty_1").Value - MPurcQty), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If Altsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("inqtyalt_1").Value - APurcQty, AppGlobals.InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("inqtyalt_1").Value - APurcQty), AppGlobals.InventorySettings.AltQtyDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString((RsCompany.Fields("inamt_1").Value - AmountPurcJ) / (RsCompany.Fields("inqtyalt_1").Value - APurcQty), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If Subsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("inqtysub_1").Value - SPurcQty, AppGlobals.InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("inqtysub_1").Value - SPurcQty), AppGlobals.InventorySettings.SubUnitDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString((RsCompany.Fields("inamt_1").Value - AmountPurcJ) / (RsCompany.Fields("inqtysub_1").Value - SPurcQty), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If t2 = True Then
                    GrpCaption(Colindex) = NumberToWords.RoundToString(RsCompany.Fields("inamt_1").Value - AmountPurcJ, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = NumberToWords.RoundToString(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("inamt_1").Value - AmountPurcJ), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Colindex = Colindex + 1
                End If
                ' The sale section mirrors the purchase section, using the tran2 sale totals read
                ' at the start of the row.
                If t1 = True Then
                    If Mcsel = True Then
                        GrpCaption(Colindex) = FormatDecimal(MSaleQty, AppGlobals.InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                        Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + MSaleQty, AppGlobals.InventorySettings.QtyDecimal)
                        Colindex = Colindex + 1
                        If t2 = True Then
                            GrpCaption(Colindex) = NumberToWords.RoundToString(AmountSalJ / MSaleQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Colindex = Colindex + 1
                        End If
                    End If
                    If Altsel = True Then
                        GrpCaption(Colindex) = FormatDecimal(ASaleQty, AppGlobals.InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                        Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + ASaleQty, AppGlobals.InventorySettings.AltQtyDecimal)
                        Colindex = Colindex + 1
                        If t2 = True Then
                            GrpCaption(Colindex) = NumberToWords.RoundToString(AmountSalJ / ASaleQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Colindex = Colindex + 1
                        End If
                    End If
                    If Subsel = True Then
                        GrpCaption(Colindex) = FormatDecimal(SSaleQty, AppGlobals.InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                        Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + SSaleQty, AppGlobals.InventorySettings.SubUnitDecimal)
                        Colindex = Colindex + 1
                        If t2 = True Then
                            GrpCaption(Colindex) = NumberToWords.RoundToString(AmountSalJ / SSaleQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Colindex = Colindex + 1
                        End If
                    End If
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString(AmountSalJ, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                        Throw_Total_Footer(Colindex) = NumberToWords.RoundToString(CDbl(Throw_Total_Footer(Colindex)) + AmountSalJ, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                ' The outward figures exclude sales, in the same way the inward ones exclude
                ' purchases. The footer add for the amount converts outamt_1 and then subtracts
                ' the sale amount, which gives the same total as subtracting first.
                If Mcsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("outqty_1").Value - MSaleQty, AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("outqty_1").Value - MSaleQty), AppGlobals.InventorySettings.QtyDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString((RsCompany.Fields("outamt_1").Value - AmountSalJ) / (RsCompany.Fields("outqty_1").Value - MSaleQty), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If Altsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("outqtyalt_1").Value - ASaleQty, AppGlobals.InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("outqtyalt_1").Value - ASaleQty), AppGlobals.InventorySettings.AltQtyDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString((RsCompany.Fields("outamt_1").Value - AmountSalJ) / (RsCompany.Fields("outqtyalt_1").Value - ASaleQty), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If Subsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("outqtysub_1").Value - SSaleQty, AppGlobals.InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("outqtysub_1").Value - SSaleQty), AppGlobals.InventorySettings.SubUnitDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString((RsCompany.Fields("outamt_1").Value - AmountSalJ) / (RsCompany.Fields("outqtysub_1").Value - SSaleQty), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If t2 = True Then
                    GrpCaption(Colindex) = NumberToWords.RoundToString(RsCompany.Fields("outamt_1").Value - AmountSalJ, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = NumberToWords.RoundToString(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("outamt_1").Value) - AmountSalJ, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Colindex = Colindex + 1
                End If
                ' The closing quantity comes from the closing-balance branch. Its price divides
                ' the closing value (ledger balance amount, or the costing sum at the period end)
                ' by each unit's closing quantity.
                If Mcsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("BalQty_2").Value, AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("BalQty_2").Value), AppGlobals.InventorySettings.QtyDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString(OpeningItemWiseCost / RsCompany.Fields("BalQty_2").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If Altsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("BalQtyAlt_2").Value, AppGlobals.InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("BalQtyAlt_2").Value), AppGlobals.InventorySettings.AltQtyDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString(OpeningItemWiseCost / RsCompany.Fields("BalQtyAlt_2").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If Subsel = True Then
                    GrpCaption(Colindex) = FormatDecimal(RsCompany.Fields("BalQtySub_2").Value, AppGlobals.InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = FormatDecimal(CDbl(Throw_Total_Footer(Colindex)) + CDbl(RsCompany.Fields("BalQtySub_2").Value), AppGlobals.InventorySettings.SubUnitDecimal)
                    Colindex = Colindex + 1
                    If t2 = True Then
                        GrpCaption(Colindex) = NumberToWords.RoundToString(OpeningItemWiseCost / RsCompany.Fields("BalQtySub_2").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Colindex = Colindex + 1
                    End If
                End If
                If t2 = True Then
                    GrpCaption(Colindex) = NumberToWords.RoundToString(OpeningItemWiseCost, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Colindex))) = 0 Then Throw_Total_Footer(Colindex) = 0
                    Throw_Total_Footer(Colindex) = NumberToWords.RoundToString(CDbl(Throw_Total_Footer(Colindex)) + OpeningItemWiseCost, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Colindex = Colindex + 1
                End If

                AddToList(MastList, GrpCaption, 0, 1, 1, 1, CLng(RsCompany.Fields("code").Value))
                ' The ListViewItem receives one subitem per array element, all 51, but only as
                ' many as there are columns are shown. Later reuse of GrpCaption for the next row
                ' does not change this item.
                ListItm = New ListViewItem(GrpCaption)
                ' A negative closing balance in any selected unit turns the row red. The three
                ' checks only ever set red and never reset it, so their order does not matter.
                If Subsel = True Then If RsCompany.Fields("BalQtysub_2").Value < 0 Then ListItm.ForeColor = Color.Red
                If Altsel = True Then If RsCompany.Fields("BalQtyAlt_2").Value < 0 Then ListItm.ForeColor = Color.Red
                If Mcsel = True Then If RsCompany.Fields("BalQty_2").Value < 0 Then ListItm.ForeColor = Color.Red

                ' The Tag is a semicolon-separated descriptor: "StockLedgerItemWise", item name,
                ' centre filters 3 to 5, the period, filter 8, the three unit flags, filter 11,
                ' fixed "N" entries, filter 15 and filter 9. It ends with ";", so splitting gives
                ' 21 pieces with an empty last one. An item name containing ";" shifts every later
                ' field.
                ListItm.Tag = "StockLedgerItemWise;" & RsCompany.Fields("iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";"
                ListItm.Tag = ListItm.Tag & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & MatCentCode & ";" & MatCentKey & ";"

                ListItm.Tag = ListItm.Tag & MatCentBrand & ";" & ReportFilters(11) & ";" & "N" & ";" & ReportFilters(15) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";" & "N" & ";"

                MastList.Items.Add(ListItm)
                RsCompany.MoveNext()
            Loop
        End If
        ' The footer array is replaced by what ModuleWiseSubTotal returns. Because the parameter
        ' is ByRef, the caller receives that array. An aborted run skips this step.
        Throw_Total_Footer = ModuleWiseSubTotal(MastList, Throw_Total_Footer)

lastpoint:
        ' EndUpdate must run once for the BeginUpdate above. Without it the list would stay frozen
        ' and show none of the added rows.
        MastList.EndUpdate()

        ' Both paths end with the two ReportVars flags set True and the progress bar hidden.
        ' DoEvents lets the form repaint before control returns to the caller.
        ReportVars.tmpentercnt = True
        ReportVars.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
