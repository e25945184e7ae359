' Builds a location-wise stock status report into a ListView, with columns for opening, purchase,
' in, sale, out and closing quantities and amounts for each item and material-centre pair. The
' filters come by position from ReportFilters: the unit mode, amount and sale/purchase flags
' decide both the column layout and which parts of one SQL string are built. That SQL unions three
' row sets (closing balance, period movement, opening balance) and aggregates them per item and
' location. The result is run through QueryExecutor, and each record fills a Tempstr row whose
' cell cursor must advance in exactly the order the columns were added. Per-column running totals
' build up in Throw_Total_Footer and go to ShowFooterTotal. AppGlobals.reportAbort and the ByRef
' ReportReload flag decide whether a call builds the report or only stops it.
Imports System.Data.SQLite
Imports ADODB

Partial Public Class InvRepModule

    ''' <summary>
    ''' All arguments are ByRef, so the caller sees ReportReload set to True, the footer totals
    ''' written into Throw_Total_Footer and the label texts set here. ReportFilters is read purely
    ''' by index as strings: 0-5 give the item and material-centre scope, 6 and 7 the start and end
    ''' dates, 9-18 the display and filter flags.
    ''' </summary>
    Public Sub loadStockStatusDetaileslocationwise(ByRef LableHading As Label,
                                            ByRef PrgressBar As ProgressBar,
                                            ByRef MastList As ListView,
                                            ByRef ReportFilters As ArrayList,
                                            ByRef Throw_Total_Footer() As String,
                                            ByRef Lbl_Header2 As Label,
                                            ByRef Lbl_Header3 As Label,
                                            ByRef Lbl_Header4 As Label,
                                            ByRef Lbl_Header5 As Label,
                                            ByRef Lbl_Footer1 As Label,
                                            ByRef Lbl_Footer2 As Label,
                                            ByRef Lbl_Footer3 As Label,
                                            ByRef Lbl_Footer4 As Label,
                                            ByRef SelectedMaster() As String,
                                            ByRef RefreshReport As CheckBox,
                                            ByRef ReportReload As Boolean,
                                            ByRef NewMasterType As String)
        ' One-based record counter used only for the progress bar, e.g. with 50 records the tenth
        ' record sets the bar to 10 / 50 * 100 = 20.
        Dim ReportRowCounter As Long


        ' These flags start False and are set True only by the filter checks below, so any filter
        ' value other than the expected one leaves the matching columns and query parts out.
        Dim ShowParentGrp As Boolean
        Dim ShowSaleQty As Boolean
        Dim ShowMainUnit As Boolean
        Dim ShowAltUnit As Boolean
        Dim ShowSubUnit As Boolean
        Dim ShowAmount As Boolean

        ' Second call while a report is loaded and the refresh box is checked: the report is not
        ' rebuilt; the abort flags are set, the progress bar is hidden and control jumps to the
        ' shared exit at ReportEnd.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint and handle pending input so the hidden progress bar
            ' and the abort flag take effect before returning.
            Application.DoEvents()
            GoTo ReportEnd
        End If

        ' Marks the report as loaded, so the next call with RefreshReport checked takes the early
        ' exit above instead of running the query again.
        ReportReload = True

        ' Only the heading text differs between the two report kinds; columns, query and rows are
        ' built the same way, and NewMasterType is passed on to colorarry.
        If NewMasterType = "ConsolidatedSummaryItemWise" Then
            LableHading.Text = "Consolidated Summary Item Wise"
        Else
            LableHading.Text = "Stock Status (Location wise Detailed)"
        End If

        ' Items and columns are both cleared because the column set depends on the current filters
        ' and may differ from the previous run.
        MastList.Items.Clear()


        MastList.Columns.Clear()
        MastList.Refresh()

        ' Throw_Total_Footer is handed over together with the labels; the total code below treats
        ' any blank slot in it as zero before adding.
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim TotalOP As Double
        Dim TotalCL As Double
        Dim TotalIn As Double
        Dim TotalOut As Double
        ' These "Y"/"N" strings mirror the unit flags and are written into each row's Tag for the
        ' drill-down.
        Dim ShowMain As String
        Dim ShowAlt As String
        Dim ShowSub As String

        TotalOP = 0
        TotalCL = 0
        TotalIn = 0
        TotalOut = 0
        ShowMain = "N"
        ShowAlt = "N"
        ShowSub = "N"

        ' Index 12 adds the Parent Group column, 10 adds the purchase and sale stages, 11 adds
        ' price and amount columns and the amount values.
        If ReportFilters(12) = "Y" Then ShowParentGrp = True
        If ReportFilters(10) = "Y" Then ShowSaleQty = True
        If ReportFilters(11) = "Y" Then ShowAmount = True

        ' Unit mode from index 16. "All" shows three units; "Both" shows main plus whichever of
        ' alternate or sub unit is enabled in InventorySettings, and sets no unit flag when both
        ' or neither are enabled; "Main", "Alternate" and "Sub" show one unit each.
        If ReportFilters(16) = "All" Then
            ShowMainUnit = True
            ShowAltUnit = True
            ShowSubUnit = True
            ShowMain = "Y"
            ShowAlt = "Y"
            ShowSub = "Y"
        ElseIf ReportFilters(16) = "Both" Then

            If InventorySettings.AltUnit = True And InventorySettings.SubUnit = False Then
                ShowMainUnit = True
                ShowAltUnit = True
                ShowMain = "Y"
                ShowAlt = "Y"
            ElseIf InventorySettings.AltUnit = False And InventorySettings.SubUnit = True Then
                ShowMainUnit = True
                ShowSubUnit = True
                ShowMain = "Y"
                ShowSub = "Y"
            End If

        ElseIf ReportFilters(16) = "Main" Then
            ShowMainUnit = True
            ShowMain = "Y"
        ElseIf ReportFilters(16) = "Alternate" Then
            ShowAltUnit = True
            ShowAlt = "Y"
        ElseIf ReportFilters(16) = "Sub" Then
            ShowSubUnit = True
            ShowSub = "Y"
        End If

        ' Column order fixed here must match the order in which the row loop fills Tempstr,
        ' because cell i of each row lands in column i.
        MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Location Name", 150, HorizontalAlignment.Left)

        If ShowParentGrp = True Then MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)

        ' Index 18 = "Y" adds the Tax Rate column; the row loop checks the same index before
        ' writing the rate, keeping the two in step.
        If ReportFilters(18) = "Y" Then MastList.Columns.Add("Tax Rate", 150, HorizontalAlignment.Right)

        ' Multi-unit layout: each stage adds, per shown unit, a quantity column followed by a
        ' Price column when amounts are on, then one amount column. With Main and Alt units and
        ' amounts, the opening stage gives Op. Qty(Main), Price, Op. Qty(Alt), Price, Op. Amt.,
        ' five columns.
        If ReportFilters(16) = "All" Or ReportFilters(16) = "Both" Then

            If ShowMainUnit = True Then MastList.Columns.Add("Unit(Main)", 70, HorizontalAlignment.Left)
            If ShowAltUnit = True Then MastList.Columns.Add("Unit(Alt)", 70, HorizontalAlignment.Left)
            If ShowSubUnit = True Then MastList.Columns.Add("Unit(Sub)", 70, HorizontalAlignment.Left)

            If ShowMainUnit = True Then MastList.Columns.Add("Op. Qty(Main)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowMainUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAltUnit = True Then MastList.Columns.Add("Op. Qty(Alt)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowAltUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowSubUnit = True Then MastList.Columns.Add("Op. Qty(Sub)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowSubUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Op. Amt.", 100, HorizontalAlignment.Right)

            ' Purchase and sale stages appear only with ShowSaleQty; in that case the In and Out
            ' stages show what is left after purchases and sales are taken out of the ledger
            ' movement.
            If ShowSaleQty = True Then
                If ShowMainUnit = True Then MastList.Columns.Add("Qty. Purc(Main)", 100, HorizontalAlignment.Right)
                If ShowAmount = True And ShowMainUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ShowAltUnit = True Then MastList.Columns.Add("Qty. Purc(Alt)", 100, HorizontalAlignment.Right)
                If ShowAmount = True And ShowAltUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ShowSubUnit = True Then MastList.Columns.Add("Qty. Purc(Sub)", 100, HorizontalAlignment.Right)
                If ShowAmount = True And ShowSubUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ShowAmount = True Then MastList.Columns.Add("Qty. Purc Amt.", 100, HorizontalAlignment.Right)
            End If

            If ShowMainUnit = True Then MastList.Columns.Add("Qty. In(Main)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowMainUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAltUnit = True Then MastList.Columns.Add("Qty. In(Alt)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowAltUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowSubUnit = True Then MastList.Columns.Add("Qty. In(Sub)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowSubUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Qty. In Amt.", 100, HorizontalAlignment.Right)

            If ShowSaleQty = True Then
                If ShowMainUnit = True Then MastList.Columns.Add("Qty. Sale(Main)", 100, HorizontalAlignment.Right)
                If ShowAmount = True And ShowMainUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ShowAltUnit = True Then MastList.Columns.Add("Qty. Sale(Alt)", 100, HorizontalAlignment.Right)
                If ShowAmount = True And ShowAltUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ShowSubUnit = True Then MastList.Columns.Add("Qty. Sale(Sub)", 100, HorizontalAlignment.Right)
                If ShowAmount = True And ShowSubUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ShowAmount = True Then MastList.Columns.Add("Qty. Sale Amt.", 100, HorizontalAlignment.Right)
            End If

            If ShowMainUnit = True Then MastList.Columns.Add("Qty. Out(Main)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowMainUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAltUnit = True Then MastList.Columns.Add("Qty. Out(Alt)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowAltUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowSubUnit = True Then MastList.Columns.Add("Qty. Out(Sub)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowSubUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Qty. Out Amt.", 100, HorizontalAlignment.Right)

            If ShowMainUnit = True Then MastList.Columns.Add("Cl. Qty(Main)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowMainUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAltUnit = True Then MastList.Columns.Add("Cl. Qty(Alt)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowAltUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowSubUnit = True Then MastList.Columns.Add("Cl. Qty(Sub)", 100, HorizontalAlignment.Right)
            If ShowAmount = True And ShowSubUnit = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Cl. Amt.", 100, HorizontalAlignment.Right)

        Else
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Op. Qty", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Op. Amt.", 100, HorizontalAlignment.Right)


            If ShowSaleQty = True Then
                MastList.Columns.Add("Qty. Purc", 100, HorizontalAlignment.Right)
                If ShowAmount = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ShowAmount = True Then MastList.Columns.Add("Purc. Amt.", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Qty. In Amt.", 100, HorizontalAlignment.Right)

            If ShowSaleQty = True Then
                MastList.Columns.Add("Qty. Sale", 100, HorizontalAlignment.Right)
                If ShowAmount = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                If ShowAmount = True Then MastList.Columns.Add("Sale. Amt.", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Qty. Out Amt.", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Cl. Qty", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ShowAmount = True Then MastList.Columns.Add("Cl. Amt.", 100, HorizontalAlignment.Right)

        End If

        DisableHeaderColumnClick(MastList)

        ' Details view is what makes the added columns, grid lines and full-row selection visible.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        Call colorarry(NewMasterType, MastList)

        ' 51 cells per row; the layout never changes between records, so every cell a row uses is
        ' written again for each record.
        Dim Tempstr(50) As String


        Dim dtDateTo As Date
        Dim EndDate As Date

        ' ReportFilters entries 6 and 7 hold the period start and end; the query and the costing
        ' calls below read them directly from ReportFilters.
        dtDateTo = ReportFilters(7)

        Dim Date1 As Date
        Date1 = ReportFilters(6)
        EndDate = Date1.AddDays(-1)


        ' The period header uses DateText for the till-date company setting and otherwise a
        ' day-month-year format with dashes.
        If AppGlobals.Comp_CompanyDateType = gcDateTypeTillDate Then
            Lbl_Header2.Text = "From : " + DateText(ReportFilters(6)) + " To : " + DateText(ReportFilters(7))
        Else
            Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(6)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If

        ' Item scope header from index 0: "ONE" and "CATEGORY" show the name at index 2, "GROUP"
        ' the group at index 1; any other value leaves Lbl_Header4 as ClearReportLabels left it.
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
        If ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If

        ' Material-centre scope header from index 3: "ONE" shows the name at index 5 and "GROUP"
        ' the group at index 4.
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

        Dim Secnd_Header5 As Double = 0

        ' SQL fragment appended right after "mastercode2 " in the query, so it must always form a
        ' complete comparison; the default "<> 0" applies when index 3 matches no case.
        Dim strMCCode As String = "<> 0"

        If ReportFilters(3) = "ALL" Then
            strMCCode = " <> 0"
        ElseIf ReportFilters(3) = "ONE" Then
            strMCCode = " = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0)
        ElseIf ReportFilters(3) = "GROUP" Then
            strMCCode = " in (  " + GetMCGroupCodes(ReportFilters(4)) + " )"
        ElseIf ReportFilters(3) = "SELECTED" Then
            strMCCode = " in (" & AppGlobals.TempSelectedMC & ")"
        End If

        ' strMCGroup narrows the sale and purchase sub-queries and strMaincode narrows the
        ' location list used for costing; both stay empty for "ALL", adding no condition.
        Dim strMCGroup As String = ""
        Dim strMaincode As String = ""
        Dim strBalQty As String = " and  BalQty <> 0"

        ' Method 3 takes amounts straight from the ledger balances in the query; any other value
        ' values stock through MasterData.ItemCostingValue for each record.
        Dim StockValuemethod As Integer = 3

        StockValuemethod = InventorySettings.StkValueMethod

        ' Sets all three location fragments for the chosen scope, and the strMCCode value set here
        ' is the one the query uses. In the group case " -1" closes each IN list, so the list has
        ' at least one entry even when the group returns no codes.
        If ReportFilters(3) = "ALL" Then
            strMCCode = " <> 0"
        ElseIf ReportFilters(3) = "ONE" Then
            strMCCode = " = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0)
            strMaincode = " and code = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0)
            strMCGroup = " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0)
        ElseIf ReportFilters(3) = "GROUP" Then
            strMCCode = " in (   select code from master1 where parentgrp in (" + GetMCGroupCodes(ReportFilters(4)) & " -1)) "
            strMaincode = " and  Parentgrp in (" + GetMCGroupCodes(ReportFilters(4)) & " -1) "
            strMCGroup = " and mastercode2 in ( select code from master1 where parentgrp in (" + GetMCGroupCodes(ReportFilters(4)) + " -1)) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            ' The selected case inserts AppGlobals.TempSelectedMC unchanged into the IN lists, so
            ' it must already be a comma-separated code list.
            strMCCode = " in (" & AppGlobals.TempSelectedMC & ") "
            strMaincode = " and  code in (" & AppGlobals.TempSelectedMC & " ) "
            strMCGroup = " and  mastercode2 in (" & AppGlobals.TempSelectedMC & " ) "
        End If

        ' Starts as a single space, so "ALL" and "CATEGORY" add no item condition; the other
        ' scopes append an "and m1..." condition to every branch that selects from master1.
        Dim strItemCode As String = " "

        If ReportFilters(0) = "ONE" Then
            strItemCode = " and m1.code = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0)
        ElseIf ReportFilters(0) = "GROUP" Then
            strItemCode = "  and m1.parentgrp in (  " & GetItemGroupCodes(ReportFilters(1)) & " -1 ) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            strItemCode = "  and m1.code in (" + AppGlobals.TempSelectedItem + ")"
        End If

        Dim Qrystr As String

        ' Outer query over vvk, the per-item, per-location aggregate; mcname, Tax_rate (v3 + v4 of
        ' the master named in v40) and parentname come from correlated look-ups on master1.
        Qrystr = " select * from ( select Top 99999999 code,iname,parentgrp,v25,mastercode2, (select name from master1 where code = vvk.mastercode2 ) as mcname ,(select (v3 + v4) from master1 where code = vvk.v40 ) as Tax_rate,(select name from master1 where code = vvk.parentgrp ) as parentname"

        ' The purchase and sale sub-queries are correlated on vvk.code and vvk.mastercode2 and
        ' cover the period from start to end date inclusive; iif turns a missing sum into 0, so
        ' the CDbl reads in the row loop always get a number.
        If ShowSaleQty = True Then

            If ShowAmount = True Then

                ' Sale amount: sum of v151 over vchtype = 9 rows, aliased saleAmt.
                Qrystr = Qrystr & ",(Select iif(sum(v151) is not null,sum(v151),0)  from tran2 " & _
                                  "where trantype = 1 and v65 <> 0 and vchtype = 9 and mastercode1 = vvk.code and mastercode2 = vvk.mastercode2 " & _
                                  "and dated Between " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & _
                                  "  and      " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & strMCGroup & " )" & _
                                  "  as saleAmt"

                ' Purchase amount: the same sum over vchtype = 2 rows, aliased PurcAmt.
                Qrystr = Qrystr & ",(Select iif(sum(v151) is not null,sum(v151),0)  from tran2 " & _
                                    "where trantype = 1 and v65 <> 0 and vchtype = 2 and mastercode1 = vvk.code and mastercode2 = vvk.mastercode2 " & _
                                   " and dated Between " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & _
                                   "  and  " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & ") as PurcAmt"

            End If

            If ShowMainUnit = True Then

                ' Sale quantities are multiplied by -1 while purchase quantities are not, so the
                ' two come out with opposite treatment of the stored sign of v145.
                Qrystr = Qrystr & ",(Select iif(sum(v145) is not null,sum(v145) * -1,0) from tran2 " & _
                                    "where trantype = 1 and v65 <> 0 and vchtype = 9 and mastercode1 = vvk.code and mastercode2 = vvk.mastercode2 " & _
                                    " and dated Between " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & _
                                    "  and  " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & strMCGroup & ")" & _
                                    "  as Msaleqty"

                Qrystr = Qrystr & ",(Select iif(sum(v145) is not null,sum(v145) ,0) from tran2 " & _
                                    "where trantype = 1 and v65 <> 0 and vchtype = 2 and mastercode1 = vvk.code and mastercode2 = vvk.mastercode2 " & _
                                   " and dated Between " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & _
                                   "  and  " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & strMCGroup & ")" & _
                                   "  as MPurcqty"

            End If

            If ShowAltUnit = True Then
                ' The alternate-unit pair repeats the main-unit pattern on v146, and the sub-unit
                ' pair below uses v147.
                Qrystr = Qrystr & ",(Select iif(sum(v146) is not null,sum(v146) * -1,0) from tran2 " & _
                                   "where trantype = 1 and v65 <> 0 and vchtype = 9 and mastercode1 = vvk.code and mastercode2 = vvk.mastercode2 " & _
                                   " and dated Between " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & _
                                   "  and   " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & strMCGroup & ") as Asaleqty" 'Alt Saleqty

                Qrystr = Qrystr & ",(Select iif(sum(v146) is not null,sum(v146) ,0)  from tran2 " & _
                                   "where trantype = 1 and v65 <> 0 and vchtype = 2 and mastercode1 = vvk.code and mastercode2 = vvk.mastercode2 " & _
                                   " and dated Between " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & _
                                   "  and   " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & strMCGroup & ") as APurcqty" 'Alt Purcqty

            End If

            If ShowSubUnit = True Then
                Qrystr = Qrystr & ",(Select iif(sum(v147) is not null,sum(v147) * -1,0) from tran2 " & _
                                   "where trantype = 1 and v65 <> 0 and vchtype = 9 and mastercode1 = vvk.code and mastercode2 = vvk.mastercode2 " & _
                                   " and dated Between " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & _
                                   "  and  " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & strMCGroup & ") as Ssaleqty" 'Sub SaleQty

                Qrystr = Qrystr & ",(Select iif(sum(v147) is not null,sum(v147) ,0) from tran2 " & _
                                   "where trantype = 1 and v65 <> 0 and vchtype = 2 and mastercode1 = vvk.code and mastercode2 = vvk.mastercode2 " & _
                                   " and dated Between " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & _
                                   "  and        " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & strMCGroup & ") as SPurcqty" 'Sub PurcQty
            End If

        End If

        ' Outer sums across the three union branches; each branch writes zeros in the columns it
        ' does not own. Example: closing branch BalQty_1 40, movement branch MinQty 30 and MoutQty
        ' 15, opening branch op 25 give opqty 25, inqty_1 30, Outqty_1 15, BalQty_2 40.
        If ShowAmount = True Then
            Qrystr = Qrystr & " ,sum(Balamt_1 )  as    Balamt_2,sum(OpAmt) as OpeningAmt,sum(InAmt1) as inamt_1,sum(OutAmt1) as Outamt_1 "
        End If

        If ShowMainUnit = True Then
            ' The unit name is selected without aggregation, which is why the unit name columns
            ' are added to the GROUP BY further down.
            Qrystr = Qrystr & " ,sum(BalQty_1) as BalQty_2,sum(op) as opqty,sum(MinQty) as inqty_1,sum(MoutQty) as Outqty_1,unit "
        End If

        If ShowAltUnit = True Then
            Qrystr = Qrystr & " ,sum(BalQtyAlt_1) as BalQtyAlt_2,sum(opAlt) as  opqtyalt, sum(AinQty) as inqtyAlt_1, sum(AoutQty) as Outqtyalt_1 ,unitalt"
        End If

        If ShowSubUnit = True Then
            Qrystr = Qrystr & " ,sum(BalQtySub_1) as BalQtySub_2,sum(opSub) as  opqtysub, sum(SinQty) as inqtySub_1, sum(SoutQty) as OutqtySub_1 ,unitsub"
        End If
        ' First branch, closing balance: RPT finds, per item and location, the latest ledger date
        ' on or before the end date, and tb2 is joined back on that date to read the balance
        ' columns.
        Qrystr = Qrystr & " from  (select RPT.code,RPT.iname,RPT.parentgrp,rpt.v25,rpt.v40,rpt.mastercode2"

        If ShowAmount = True Then

            ' Only the closing columns carry values in this branch; opening and movement columns
            ' are zero so the outer sums pick them up from the other branches.
            Qrystr = Qrystr & " ,0 as opAmt,sum(tb2.Balamt) as Balamt_1 ,0 as InAmt1,0 as OutAmt1"

        End If


        If ShowMainUnit = True Then
            ' The unit name is looked up from master1 through the item's v1; the alternate and sub
            ' branches use v4 and v8 in the same way.
            Qrystr = Qrystr & " ,0 as  op,sum(tb2.BalQty) as BalQty_1, 0 as MinQty,0 as MoutQty ,(select name from master1 where code = rpt.v1) as unit"
        End If

        If ShowAltUnit = True Then
            Qrystr = Qrystr & " ,0 as  opAlt,sum(tb2.BalQtyAlt)  as BalQtyAlt_1,0  as AinQty,0  as AoutQty,(select name from master1 where code = rpt.v4) as unitalt"
        End If

        If ShowSubUnit = True Then
            Qrystr = Qrystr & " ,0 as opSub,sum(tb2.BalQtySub)  as BalQtySub_1 ,0 as SinQty,0 as SoutQty,(select name from master1 where code = rpt.v8) as unitsub"
        End If


        Qrystr = Qrystr & " ,(select name from master1 where code = rpt.parentgrp) as parentname"

        Qrystr = Qrystr & " from (( select m1.code,m1.name as iname,tb1.mastercode2,m1.parentgrp,max(tb1.date) as lastdate,m1.v1,m1.v4,m1.v8,m1.v25 ,m1.v40 from (Master1 as m1 left"

        ' The WHERE tests tb1 columns, so an item without ledger rows up to the end date in the
        ' chosen locations yields no row in this branch despite the left join.
        Qrystr = Qrystr & " join TB_StockLedger as tb1 on tb1.MasterCode1 = m1.Code) where m1.b18 = -1 and m1.MasterType = 6 and tb1.Date   <=  " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & "  and tb1.mastercode2  " & strMCCode & strItemCode


        ' Joining tb2 on code, location and the latest date reads the running balance stored on
        ' that last ledger entry.
        Qrystr = Qrystr & " group by Code,Name,ParentGrp,m1.v1,m1.v4,m1.v8,m1.v25,m1.v40,tb1.mastercode2) as  RPT left join TB_StockLedger as tb2 on tb2.MasterCode1 = RPT.Code and tb2.Date = RPT.lastdate and tb2.mastercode2 = rpt.mastercode2) "

        Qrystr = Qrystr & "  where  tb2.mastercode2  " & strMCCode & " "

        Qrystr = Qrystr & " group by  RPT.Code,RPT.iname,RPT.ParentGrp,rpt.v1,rpt.v4,rpt.v8,rpt.v25,rpt.v40 ,rpt.mastercode2 "

        ' Second branch, movement: in and out quantities and amounts summed per item and location
        ' over ledger rows dated between start and end inclusive.
        Qrystr = Qrystr & " union all"

        Qrystr = Qrystr & " select m1.code,m1.name  as iname,m1.parentgrp,m1.v25 ,m1.v40,stk.mastercode2"

        If ShowAmount = True Then
            Qrystr = Qrystr & ",0 as opAmt ,0  as Balamt_1,sum(InAmt) as InAmt1,sum(OutAmt) as OutAmt1"
        End If

        If ShowMainUnit = True Then
            Qrystr = Qrystr & ",0 as op,0 as BalQty_1 ,sum(InQty) as MinQty,sum(outQty) as MoutQty ,(select name from master1 where code = m1.v1) as unit"
        End If

        If ShowAltUnit = True Then
            Qrystr = Qrystr & ",0 as opAlt,0 as BalQtyAlt_1,sum(InQtyalt)  as AinQty,sum(outQtyalt)  as AoutQty,(select name from master1 where code = m1.v4) as unitalt"
        End If

        If ShowSubUnit = True Then
            Qrystr = Qrystr & ",0 as opSub,0 as BalQtySub_1, sum(InQtySub)  as SinQty,sum(outQtySub) as SoutQty ,(select name from master1 where code = m1.v8) as unitsub"
        End If

        Qrystr = Qrystr & " ,(select name from master1 where code = m1.parentgrp) as parentname"


        Qrystr = Qrystr & " from  master1 as m1 left join tb_Stockledger as stk on m1.code = stk.mastercode1 "

        ' The same item and location conditions are applied here, so all three branches cover the
        ' same scope.
        Qrystr = Qrystr & " where m1.b18 = -1 and m1.mastertype = 6  and stk.date between  " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & " and " & [Date](ReportFilters(7), DatabaseHandles.DateFunction.DateVariable, False) & " and stk.mastercode2  " & strMCCode & strItemCode
        Qrystr = Qrystr & "  group by  m1.Code,m1.name,m1.ParentGrp,m1.v1,m1.v4,m1.v8,m1.v25,m1.v40,stk.mastercode2"

        ' Third branch, opening balance: same pattern as the closing branch but with ledger dates
        ' strictly before the start date, and the balances go into the op columns.
        Qrystr = Qrystr & " union all"

        Qrystr = Qrystr & "  select RPT.code,RPT.iname,RPT.parentgrp,rpt.v25,rpt.v40,rpt.mastercode2"

        If ShowAmount = True Then
            ' Opening amount and quantities come from the balance of the last entry before the
            ' period; the closing and movement columns are zeroed.
            Qrystr = Qrystr & " ,sum(tb2.Balamt) as opAmt,0 as Balamt_1 ,0 as InAmt1,0 as OutAmt1"
        End If

        If ShowMainUnit = True Then
            Qrystr = Qrystr & " ,sum(tb2.BalQty) as  op,0 as BalQty_1, 0 as MinQty,0 as MoutQty ,(select name from master1 where code = rpt.v1) as unit"
        End If

        If ShowAltUnit = True Then
            Qrystr = Qrystr & " ,sum(tb2.BalQtyAlt) as  opAlt,0  as BalQtyAlt_1,0  as AinQty,0  as AoutQty,(select name from master1 where code = rpt.v4) as unitalt"
        End If

        If ShowSubUnit = True Then
            Qrystr = Qrystr & " ,sum(tb2.BalQtySub) as opSub,0  as BalQtySub_1 ,0 as SinQty,0 as SoutQty,(select name from master1 where code = rpt.v8) as unitsub"
        End If

        Qrystr = Qrystr & " ,(select name from master1 where code = rpt.parentgrp) as parentname"

        Qrystr = Qrystr & " from (( select m1.code,m1.name as iname,tb1.mastercode2,m1.parentgrp,max(tb1.date) as lastdate,m1.v1,m1.v4,m1.v8,m1.v25 ,m1.v40 from (Master1 as m1 left"

        Qrystr = Qrystr & " join TB_StockLedger as tb1 on tb1.MasterCode1 = m1.Code) where m1.b18 = -1 and m1.MasterType = 6 and tb1.Date   <  " & [Date](ReportFilters(6), DatabaseHandles.DateFunction.DateVariable, False) & "  and tb1.mastercode2  " & strMCCode & strItemCode

        Qrystr = Qrystr & " group by Code,Name,ParentGrp,m1.v1,m1.v4,m1.v8,m1.v25,m1.v40,tb1.mastercode2) as  RPT left join TB_StockLedger as tb2 on tb2.MasterCode1 = RPT.Code and tb2.Date = RPT.lastdate and tb2.mastercode2 = rpt.mastercode2) "

        Qrystr = Qrystr & " where  tb2.mastercode2  " & strMCCode & " "


        Qrystr = Qrystr & " group by RPT.lastdate,RPT.Code,RPT.iname,RPT.ParentGrp,rpt.v1,rpt.v4,rpt.v8,rpt.v25,rpt.v40 ,rpt.mastercode2 "

        ' Outer grouping per item and location merges the three branch rows into one record.
        Qrystr = Qrystr & " ) as vvk " & _
                          " group by   Code, iname, ParentGrp,v25,v40 ,mastercode2 "

        If ShowMainUnit = True Then Qrystr = Qrystr & ", unit"

        If ShowAltUnit = True Then Qrystr = Qrystr & ",unitalt"

        If ShowSubUnit = True Then Qrystr = Qrystr & ",unitsub"

        ' Drops groups with a null code.
        Qrystr = Qrystr & " Having  code is not null"

        ' Index 17 = "N" hides rows whose closing main-unit quantity sums to zero; it has no
        ' effect when the main unit is not shown.
        If ShowMainUnit = True And ReportFilters(17) = "N" Then Qrystr = Qrystr & " and sum(BalQty_1) <> 0"

        ' "MOVED ONLY" keeps rows with any non-zero in or out quantity among the shown units. The
        ' "code is null" term gives the OR chain a start, so the SQL stays well formed; with no
        ' unit shown the chain holds only that term and, after the HAVING test above, keeps no
        ' row.
        If ReportFilters(9) = "MOVED ONLY" Then
            Qrystr = Qrystr & " and ( code is null "
            If ShowMainUnit = True Then
                Qrystr = Qrystr & " or sum(MinQty) <> 0 or sum(MOutQty) <> 0"
            End If
            If ShowAltUnit = True Then
                Qrystr = Qrystr & "  or sum(AinQty) <> 0 or sum(AOutQty) <> 0 "
            End If
            If ShowSubUnit = True Then
                Qrystr = Qrystr & "  or sum(SinQty) <> 0 or sum(SOutQty) <> 0"
            End If
            Qrystr = Qrystr & "   )"
        End If

        Qrystr = Qrystr & " "

        Qrystr = Qrystr & " ) as vvk2 "


        If ReportFilters(13) = "Y" Then
            ' Exact match on the computed tax rate; the invariant culture writes the number with a
            ' dot, e.g. 12.5 becomes "12.5" even where the local decimal separator is a comma.
            Qrystr = Qrystr & "  where tax_rate = " & CDbl(ReportFilters(14)).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If

        ' Sorting by item name then location keeps an item's locations next to each other, which
        ' the item-name blanking in the row loop depends on.
        Qrystr = Qrystr & " order by Iname,mcname"

        Dim DtSet As New ADODB.Recordset
        Dim DtSet2 As New ADODB.Recordset

        DtSet = QueryExecutor.RunSqlQueryReturn(Qrystr, 1)

        Dim i As Integer = 0

        ' Value the first record's code is compared against, so the first row shows its item name.
        Dim MainItemCode As Double = -99999
        Dim TotQty As Double
        Dim TotQtyalt As Double
        Dim TotQtysub As Double
        Dim TotAmt As Double
        Dim ClBalAmt As Double
        Dim ClBalAmtSub As Double
        Dim ClBalAmtAlt As Double
        Dim ClBalAmtMain As Double

        ' Per-record sale and purchase buffers, reset every record, so hidden units and a false
        ' ShowSaleQty subtract zero from the In and Out figures.
        Dim SaleQtyMain As Double
        Dim PurcQtyMain As Double
        Dim SaleQtyAlt As Double
        Dim PurcQtyAlt As Double
        Dim SaleQtySub As Double
        Dim PurcQtySub As Double
        Dim SaleAmt As Double
        Dim PurcAmt As Double
        Dim isamt As Double
        Dim ippamt As Double

        ReportRowCounter = 1
        ' Per-record opening and closing amounts, reset in the loop because the costing branch
        ' adds to them.
        Dim opAmt As Double = 0
        Dim TotalAmt_1 As Double = 0

        ' BeginUpdate suspends list repainting; both the normal end and the abort jump reach
        ' EndUpdate at ReportEnd.
        MastList.BeginUpdate()
        ' When RecordCount is zero or less the loop is skipped, and the footer totals are still
        ' passed to ShowFooterTotal.
        If DtSet.RecordCount > 0 Then
            Do While Not DtSet.EOF()

                ' Checked once per record, so an abort stops the fill between rows and skips the
                ' footer totals.
                If AppGlobals.reportAbort = True Then
                    GoTo ReportEnd
                End If

                PrgressBar.Value = ReportRowCounter / DtSet.RecordCount * 100
                ReportRowCounter += 1

                ' Reset for each record; the costing branch accumulates with additions and would
                ' otherwise carry the previous record's value.
                opAmt = 0
                TotalAmt_1 = 0

                ' Clearing cell 0 matters: when the item repeats it is not written, so the row
                ' shows a blank name instead of the previous one.
                Tempstr(0) = ""
                Tempstr(1) = ""
                Tempstr(2) = ""
                Tempstr(3) = ""
                Tempstr(4) = ""
                Tempstr(5) = ""
                Tempstr(6) = ""
                Tempstr(7) = ""
                Tempstr(8) = ""
                Tempstr(9) = ""
                Tempstr(10) = ""
                Tempstr(11) = ""
                Tempstr(12) = ""
                Tempstr(13) = ""
                Tempstr(14) = ""
                Tempstr(15) = ""
                Tempstr(16) = ""
                Tempstr(17) = ""
                Tempstr(18) = ""
                Tempstr(19) = ""
                Tempstr(20) = ""


                ' i is the cell cursor; each written cell advances it by one, in the same order
                ' the columns were added.
                i = 0

                SaleQtyMain = 0
                PurcQtyMain = 0
                SaleQtyAlt = 0
                PurcQtyAlt = 0
                SaleQtySub = 0
                PurcQtySub = 0
                SaleAmt = 0
                PurcAmt = 0

                ' The purchase and sale fields exist in the recordset only when their flags built
                ' them into the query, so each read sits under the same flags.
                If ShowSaleQty = True Then

                    If ShowMainUnit = True Then
                        SaleQtyMain = CDbl(DtSet.Fields("MSaleqty").Value)
                        PurcQtyMain = CDbl(DtSet.Fields("MPurcqty").Value)
                    End If
                    If ShowAltUnit = True Then
                        SaleQtyAlt = CDbl(DtSet.Fields("ASaleqty").Value)
                        PurcQtyAlt = CDbl(DtSet.Fields("APurcqty").Value)
                    End If

                    If ShowSubUnit = True Then
                        SaleQtySub = CDbl(DtSet.Fields("SSaleqty").Value)
                        PurcQtySub = CDbl(DtSet.Fields("SPurcqty").Value)
                    End If

                    If ShowAmount = True Then
                        SaleAmt = CDbl(DtSet.Fields("SaleAmt").Value)
                        PurcAmt = CDbl(DtSet.Fields("PurcAmt").Value)
                    End If

                End If

                If ShowAmount = True Then

                    ' Under method 3 the amounts come from the query sums OpeningAmt and Balamt_2.
                    If StockValuemethod = 3 Then

                        If ShowAmount = True Then
                            opAmt = CDbl(DtSet.Fields("OpeningAmt").Value)
                            TotalAmt_1 = CDbl(DtSet.Fields("Balamt_2").Value)
                        End If

                    Else

                        ' Other methods run a second query for each record, returning the location
                        ' codes narrowed by strMaincode, which is empty for "ALL".
                        DtSet2 = QueryExecutor.RunSqlQueryReturn("Select code from master1 where mastertype = 11 " & strMaincode, 1)

                        If DtSet2.RecordCount > 0 Then

                            Do While Not DtSet2.EOF

                                ' The opening value is the costing value on the day before the
                                ' start date and the closing value is the one on the end date,
                                ' each summed over every code the second query returns.
                                opAmt = opAmt + MasterData.ItemCostingValue(CLng(DtSet.Fields("code").Value), CLng(DtSet2.Fields("code").Value), DateAdd(DateInterval.Day, -1, CDate(ReportFilters(6))))

                                TotalAmt_1 = TotalAmt_1 + MasterData.ItemCostingValue(CLng(DtSet.Fields("code").Value), CLng(DtSet2.Fields("code").Value), CDate(ReportFilters(7)))

                                DtSet2.MoveNext()
                            Loop

                        End If

                    End If

                End If

                ' Shows the item name only when the code changes. Example: item A at two locations
                ' shows "A" on the first row and a blank on the second.
                If MainItemCode <> DtSet.Fields("code").Value Then
                    Tempstr(i) = DtSet.Fields("iname").Value
                End If

                MainItemCode = CDbl(DtSet.Fields("code").Value)
                i = i + 1
                ' Location name for the row, read from the outer look-up column mcname.
                Tempstr(i) = DtSet.Fields("mcname").Value

                i = i + 1
                If ShowParentGrp = True Then
                    Tempstr(i) = DtSet.Fields("parentname").Value
                    i = i + 1
                End If

                If ReportFilters(18) = "Y" Then
                    ' The tax rate is formatted with the currency decimal setting.
                    Tempstr(i) = FormatAmount(DtSet.Fields("tax_rate").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                End If

                If ShowMainUnit = True Then
                    Tempstr(i) = DtSet.Fields("unit").Value
                    i = i + 1
                End If

                If ShowAltUnit = True Then
                    Tempstr(i) = DtSet.Fields("unitalt").Value
                    i = i + 1
                End If

                If ShowSubUnit = True Then
                    Tempstr(i) = DtSet.Fields("unitsub").Value
                    i = i + 1
                End If

                'Op. Qty

                If ShowMainUnit = True Then

                    ' Throw_Total_Footer slot i is the running total for column i; a blank slot is
                    ' seeded with 0, then the row value is added and the result stored back
                    ' formatted by gNF, e.g. rows of 10 and 5.5 leave 15.5 in that slot.
                    Tempstr(i) = gNF(DtSet.Fields("opqty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("opqty").Value), InventorySettings.QtyDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        ' Price is the opening amount divided by the opening quantity, e.g. 500 /
                        ' 20 = 25. Price cells are not added to Throw_Total_Footer, so those
                        ' footer slots stay as they were.
                        Tempstr(i) = FormatAmount(opAmt / DtSet.Fields("opqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If

                If ShowAltUnit = True Then
                    Tempstr(i) = gNF(DtSet.Fields("opqtyalt").Value, InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("opqtyalt").Value), InventorySettings.AltQtyDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        ' The alternate and sub prices divide the same opAmt by their own
                        ' quantity; one amount serves every unit.
                        Tempstr(i) = FormatAmount(opAmt / DtSet.Fields("opqtyalt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If

                If ShowSubUnit = True Then
                    Tempstr(i) = gNF(DtSet.Fields("opqtysub").Value, InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("opqtysub").Value), InventorySettings.SubUnitDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        Tempstr(i) = gNF(opAmt / DtSet.Fields("opqtysub").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If

                If ShowAmount = True Then

                    'Op. Amount


                    Tempstr(i) = FormatAmount(opAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' Opening amount total for the footer, built the same way as the quantity
                    ' totals but formatted as an amount.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + opAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1

                End If

                ' Purchase stage; its price is PurcAmt over the purchase quantity of the same
                ' unit.
                If ShowSaleQty = True Then

                    'Purc Qty.


                    If ShowMainUnit = True Then
                        Tempstr(i) = gNF(PurcQtyMain, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + PurcQtyMain, InventorySettings.QtyDecimal)
                        i = i + 1
                        If ShowAmount = True Then
                            Tempstr(i) = FormatAmount(PurcAmt / PurcQtyMain, DefaultInfoSettings.CurrencyDecimalPlace)
                            i = i + 1
                        End If

                    End If

                    If ShowAltUnit = True Then

                        Tempstr(i) = gNF(PurcQtyAlt, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + PurcQtyAlt, InventorySettings.AltQtyDecimal)

                        i = i + 1
                        If ShowAmount = True Then
                            Tempstr(i) = FormatAmount(PurcAmt / PurcQtyAlt, DefaultInfoSettings.CurrencyDecimalPlace)
                            i = i + 1
                        End If

                    End If

                    If ShowSubUnit = True Then

                        Tempstr(i) = gNF(PurcQtySub, InventorySettings.SubUnitDecimal)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + PurcQtySub, InventorySettings.SubUnitDecimal)
                        i = i + 1
                        If ShowAmount = True Then
                            Tempstr(i) = FormatAmount(PurcAmt / PurcQtySub, DefaultInfoSettings.CurrencyDecimalPlace)
                            i = i + 1
                        End If
                    End If

                    If ShowAmount = True Then


                        Tempstr(i) = FormatAmount(PurcAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + PurcAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If

                End If

                ' In quantity is ledger inflow minus purchases. Example: inqty_1 30 and purchases
                ' 18 show 18 under Purc and 12 under In; without ShowSaleQty the purchase value is
                ' 0 and In shows 30.
                If ShowMainUnit = True Then

                    'In qty

                    Tempstr(i) = gNF(DtSet.Fields("inqty_1").Value - PurcQtyMain, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("inqty_1").Value - PurcQtyMain), InventorySettings.QtyDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        ' In price divides the remaining inflow amount by the remaining inflow
                        ' quantity, both after taking purchases out.
                        Tempstr(i) = FormatAmount((DtSet.Fields("inamt_1").Value - PurcAmt) / (DtSet.Fields("inqty_1").Value - PurcQtyMain), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If

                If ShowAltUnit = True Then

                    Tempstr(i) = gNF(DtSet.Fields("inqtyalt_1").Value - PurcQtyAlt, InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("inqtyalt_1").Value - PurcQtyAlt), InventorySettings.AltQtyDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        Tempstr(i) = FormatAmount((DtSet.Fields("inamt_1").Value - PurcAmt) / (DtSet.Fields("inqtyalt_1").Value - PurcQtyAlt), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If

                If ShowSubUnit = True Then

                    Tempstr(i) = gNF(DtSet.Fields("inqtysub_1").Value - PurcQtySub, InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("inqtysub_1").Value - PurcQtySub), InventorySettings.SubUnitDecimal)
                    i = i + 1

                    If ShowAmount = True Then

                        Tempstr(i) = FormatAmount((DtSet.Fields("inamt_1").Value - PurcAmt) / (DtSet.Fields("inqtysub_1").Value - PurcQtySub), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If


                ' In amount is the ledger inflow amount minus the purchase amount, totalled into
                ' its footer slot.
                If ShowAmount = True Then

                    'In Val

                    Tempstr(i) = FormatAmount((DtSet.Fields("inamt_1").Value - PurcAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + CDbl(DtSet.Fields("inamt_1").Value - PurcAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                End If
                ' Sale stage, built like the purchase stage from the sale sub-query values.
                If ShowSaleQty = True Then


                    If ShowMainUnit = True Then

                        Tempstr(i) = gNF(SaleQtyMain, InventorySettings.QtyDecimal)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + SaleQtyMain, InventorySettings.QtyDecimal)
                        i = i + 1
                        If ShowAmount = True Then
                            Tempstr(i) = FormatAmount(SaleAmt / SaleQtyMain, DefaultInfoSettings.CurrencyDecimalPlace)
                            i = i + 1
                        End If
                    End If

                    If ShowAltUnit = True Then


                        Tempstr(i) = gNF(SaleQtyAlt, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + SaleQtyAlt, InventorySettings.AltQtyDecimal)
                        i = i + 1
                        If ShowAmount = True Then
                            Tempstr(i) = FormatAmount(SaleAmt / SaleQtyAlt, DefaultInfoSettings.CurrencyDecimalPlace)
                            i = i + 1
                        End If
                    End If

                    If ShowSubUnit = True Then


                        Tempstr(i) = gNF(SaleQtySub, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + SaleQtySub, InventorySettings.SubUnitDecimal)
                        i = i + 1

                        If ShowAmount = True Then


                            Tempstr(i) = FormatAmount(SaleAmt / SaleQtySub, DefaultInfoSettings.CurrencyDecimalPlace)
                            i = i + 1
                        End If
                    End If

                    If ShowAmount = True Then

                        Tempstr(i) = FormatAmount(SaleAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + SaleAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If

                End If


                ' Out quantity is ledger outflow minus sales. Example: outqty_1 15 and sales 9
                ' show 9 under Sale and 6 under Out.
                If ShowMainUnit = True Then

                    'Out Qty.

                    Tempstr(i) = gNF(DtSet.Fields("outqty_1").Value - SaleQtyMain, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("outqty_1").Value - SaleQtyMain), InventorySettings.QtyDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        Tempstr(i) = FormatAmount((DtSet.Fields("outamt_1").Value - SaleAmt) / (DtSet.Fields("outqty_1").Value - SaleQtyMain), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If

                End If

                If ShowAltUnit = True Then

                    Tempstr(i) = gNF(DtSet.Fields("outqtyalt_1").Value - SaleQtyAlt, InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("outqtyalt_1").Value - SaleQtyAlt), InventorySettings.AltQtyDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        Tempstr(i) = FormatAmount((DtSet.Fields("outamt_1").Value - SaleAmt) / (DtSet.Fields("outqtyalt_1").Value - SaleQtyAlt), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If

                End If

                If ShowSubUnit = True Then

                    Tempstr(i) = gNF(DtSet.Fields("outqtysub_1").Value - SaleQtySub, InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("outqtysub_1").Value - SaleQtySub), InventorySettings.SubUnitDecimal)
                    i = i + 1

                    If ShowAmount = True Then
                        Tempstr(i) = FormatAmount((DtSet.Fields("outamt_1").Value - SaleAmt) / (DtSet.Fields("outqtysub_1").Value - SaleQtySub), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1

                    End If
                End If

                If ShowAmount = True Then


                    ' Out amount is the ledger outflow amount minus the sale amount.
                    Tempstr(i) = FormatAmount((DtSet.Fields("outamt_1").Value - SaleAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + CDbl(DtSet.Fields("outamt_1").Value) - SaleAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1
                End If


                ' Closing quantity comes from the closing branch balance; its price is the closing
                ' amount TotalAmt_1 divided by it.
                If ShowMainUnit = True Then

                    Tempstr(i) = gNF(DtSet.Fields("BalQty_2").Value, InventorySettings.QtyDecimal)

                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("BalQty_2").Value), InventorySettings.QtyDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        Tempstr(i) = FormatAmount(TotalAmt_1 / DtSet.Fields("BalQty_2").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If

                If ShowAltUnit = True Then

                    Tempstr(i) = gNF(DtSet.Fields("BalQtyalt_2").Value, InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("BalQtyalt_2").Value), InventorySettings.AltQtyDecimal)
                    i = i + 1
                    If ShowAmount = True Then
                        Tempstr(i) = FormatAmount(TotalAmt_1 / DtSet.Fields("BalQtyalt_2").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If

                If ShowSubUnit = True Then

                    Tempstr(i) = gNF(DtSet.Fields("BalQtysub_2").Value, InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = gNF(Throw_Total_Footer(i) + CDbl(DtSet.Fields("BalQtysub_2").Value), InventorySettings.SubUnitDecimal)
                    i = i + 1

                    If ShowAmount = True Then

                        Tempstr(i) = FormatAmount(TotalAmt_1 / DtSet.Fields("BalQtysub_2").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                End If

                ' Closing amount uses TotalAmt_1, which comes from the query or from costing
                ' depending on StockValuemethod.
                If ShowAmount = True Then

                    Tempstr(i) = FormatAmount(TotalAmt_1, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + TotalAmt_1, DefaultInfoSettings.CurrencyDecimalPlace)
                    i = i + 1

                End If


                AddItemToListView(MastList, Tempstr, 0, 1, 1, 1, DtSet.Fields("code").Value)


                Dim LstWork As ListViewItem
                ' The first string becomes the item text and the following strings become its
                ' sub-items, in column order.
                LstWork = New ListViewItem(Tempstr)

                ' AndAlso keeps BalQty_2 from being read when the main unit is hidden, since the
                ' query then has no such field; negative closing stock is shown in red.
                If ShowMainUnit = True AndAlso DtSet.Fields("BalQty_2").Value < 0 Then
                    LstWork.ForeColor = Color.Red
                End If

                ' The Tag is a semicolon-separated drill-down string in a fixed order: report
                ' name, item name, "ONE", a blank, location, start and end dates, filter 8, the
                ' three unit flags, the amount flag, then fixed "N" values with filters 15 and 9;
                ' a reader splitting on ";" depends on that order.
                LstWork.Tag = "StockLedgerItemWise;" & DtSet.Fields("iname").Value & ";" & "ONE" & ";" & "" & ";" & DtSet.Fields("mcname").Value & ";"
                LstWork.Tag = LstWork.Tag & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ShowMain & ";" & ShowAlt & ";"
                LstWork.Tag = LstWork.Tag & ShowSub & ";" & ReportFilters(11) & ";" & "N" & ";" & ReportFilters(15) & ";" & "N" & ";" & "N" &
                            ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";" & "N" & ";"

                MastList.Items.Add(LstWork)

                ' MoveNext must stay at the end of the loop body; without it EOF is never reached.
                DtSet.MoveNext()
            Loop
        End If

        ' Reached only when the loop runs to the end; the result of ShowFooterTotal replaces the
        ' ByRef totals array so the caller sees it.
        Throw_Total_Footer = ShowFooterTotal(MastList, Throw_Total_Footer)

' Shared exit for normal completion, the early stop and an abort: the list is redrawn, the abort
' flags are set and the progress bar is hidden.
ReportEnd:
        MastList.EndUpdate()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the hidden bar and the redrawn list show before control returns to the
        ' caller.
        Application.DoEvents()

    End Sub

End Class
