' Fills a ListView with a supplier-wise closing stock report. For each stock item it adds a row
' with the item's balance and value as of the report date, then red rows that trace that balance
' to its newest vouchers and finally to opening stock, each with its age in days. One query yields
' each item's balance, summed over the latest stock-ledger entry at each selected material center,
' plus its opening figures; a second query per item lists its vouchers newest first. ReportFilters
' flags pick the columns, every row is filled through one running index in column order, and item
' rows add into Throw_Total_Footer.
Imports ADODB
Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 item scope (ONE, ALL, SELECTED, GROUP, CATEGORY), 1
    ''' item group, 2 item or category name, 3 material center scope (ONE, ALL, GROUP, SELECTED), 4
    ''' center group, 5 center name, 6 report date, 7 list-everything flag, 8 parent group column, 9
    ''' column holding the displayed item name, 10/11/12 main, alt and sub quantity columns, 13
    ''' price and amount columns. For index 7, any value other than "N" takes the list-everything
    ''' branch of the row loop, but only "Y" adds unposted items to the query.
    ''' </summary>
    Sub loadClosingStockSupplierwise _
  (ByRef LableHading As Label, _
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
        ' Only decides whether the inner select of the main query gets a TOP clause; see toplimit.
        Dim AcConfigMode As String = DatabaseHandles.ActiveModel
        ' Counts the records read so far, starting at 1, to drive the progress bar percentage.
        Dim TempStateBkProgress As Long


        ' Once a load has set ReportReload True, a later call with RefreshReport checked does not
        ' rebuild the list. It only runs the same shutdown steps as the end of a load: both flags
        ' set True, progress bar hidden, pending messages pumped. With the box unchecked, every
        ' call rebuilds.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else

            ' Marks that a load has happened, so the next call with RefreshReport checked takes
            ' the branch above instead; the caller sees the change through ByRef.
            ReportReload = True
            LableHading.Text = "Stock Status (Supplier Wise)"
            ' Items and columns are both cleared because the column set built below depends on the
            ' current filters and can differ from the previous report's.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before any item row adds into Throw_Total_Footer below, and receives the header
            ' and footer labels that this method fills afterwards.
            pClearHeaderFooterRowOnReportload(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim RcGetReportdata As New Recordset
            Dim SqlStr1, SqlStr2 As String
            Dim Report As String()
            Dim Itm As ListViewItem
            Dim MainQty, AltQty, SubQty As Double
            Dim udtstockbal1 As MasterService.udtStkBalance
            Dim total As Double
            Dim StkValueMethod As Integer
            Dim Itmtotalqty, Itmtotalaltqty, Itmtotalsubqty As Double
            Dim Itmtotalamount As Double
            Dim multiunit As Integer
            Dim curmainqty, curaltqty, cursubqty As Double

            Dim rate1, rate2, rate3, rate4 As Double
            If (AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty) Then
                SqlStr1 = "vchtype not in(12,13,26,27,28,29,30,31,32,36)"
            Else
                SqlStr1 = "vchtype not in(12,13,26,27,28,29,30,31,32,39,36)"
            End If
            ' Column order here is the contract for every row: Date, Vch. No., name, optional
            ' Parent Group, then for main, alt and sub each a quantity, a unit and (with flag 13)
            ' a price, then optional Amount and always Days. Each Report array below is filled in
            ' exactly this order, so adding or moving a column means changing every row builder
            ' and the footer indices with it.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details/Supplier Name", 330, HorizontalAlignment.Left)

            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)
            End If

            ' A Price column appears only when amounts are also on (flag 13), since each price is
            ' computed from a value. For example, flags 10 = Y and 13 = N give just Qty and Unit
            ' for the main unit.
            If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            End If

            If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Price", 80, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
            End If

            If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Price", 80, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Days is the only column with no flag, so it is always the last cell; item header
            ' rows leave it blank.
            MastList.Columns.Add("Days", 100, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            pAddListHeaderImage("ClosingStockSupplierwise", MastList)

            ' Gives 26 slots, indices 0 to 25. The widest layout is 3 fixed cells, 1 parent group,
            ' 3 times 3 unit cells, 1 amount and 1 days, that is 15 cells, so the array always
            ' fits and blanking slots 0 to 20 covers every used cell. The whole array is passed to
            ' ListViewItem, so trailing empty slots become empty subitems past the last column.
            ReDim Report(25)

            MainQty = 0 : AltQty = 0 : SubQty = 0 : total = 0
            Itmtotalqty = 0 : Itmtotalaltqty = 0 : Itmtotalsubqty = 0 : Itmtotalamount = 0

            ' For NEPALI_DATE companies the stored report date is shown through AD_date; otherwise
            ' it is parsed with CDate and shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = NEPALI_DATE Then
                Lbl_Header3.Text = "Report Date As On : " & AD_date(ReportFilters.Item(6))
            Else
                Lbl_Header3.Text = "Report Date As On : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If

            ' Header text only. CATEGORY shows the name from index 2 but adds no item condition to
            ' the query, because Itemtyps is filled only for ONE, GROUP and SELECTED.
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header4.Text = "Item Name   :  All Items"
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header4.Text = "Item Name   :  Selected Items"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = "Item Group Name  : " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters.Item(2)
            End If

            ' Header text for the material-center scope; a value outside the four listed leaves
            ' this label untouched by this method.
            If ReportFilters.Item(3) = "ONE" Then
                Lbl_Header5.Text = "Material Center : " & ReportFilters.Item(5)
            ElseIf ReportFilters.Item(3) = "ALL" Then
                Lbl_Header5.Text = "Material Center : All MC"
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                Lbl_Header5.Text = "Material Center Group : " & ReportFilters.Item(4)
            ElseIf ReportFilters.Item(3) = "SELECTED" Then
                Lbl_Header5.Text = "Material Center : Selected MC"
            End If


            Dim typcalc As String
            Dim typs As String
            Dim Itemtyps As String
            Dim toplimit As String

            SqlStr2 = ""
            typcalc = ""
            Itemtyps = ""
            ' This 3 is replaced a few lines down by the configured valuation method. The method
            ' decides later whether an item's value comes from the ledger amount (3) or from the
            ' costing routines.
            StkValueMethod = 3
            ' Used only when ActiveModel is "Acc_Model"; for any other model the inner select is
            ' built without TOP.
            toplimit = "top 999999999 "
            If AcConfigMode <> "Acc_Model" Then toplimit = ""
            Dim Rs1 As ADODB.Recordset
            ' CInt requires the configured setting to be numeric.
            StkValueMethod = CInt(AppGlobals.InventorySettings.StkValueMethod)

            Dim tempsql, tempsql1 As String
            ' Index 9 names a Master1 column that supplies the displayed name (iname2), which also
            ' sorts the report. It is bracket-quoted before being pasted into both select lists
            ' and the GROUP BY.
            Dim iname2Column As String = QuoteSupplierwiseColumnName(CStr(ReportFilters.Item(9)))
            typs = "  <= "
            ' Yields the condition "<= date" with the report date rendered by pGetDate, so ledger
            ' rows dated on the report date itself count toward the balance.
            tempsql = typs & pGetDate(CDate(ReportFilters.Item(6)), 0, False) & " "

            ' Item condition appended to the queries; it stays empty for ALL and CATEGORY. For
            ' GROUP a literal -1 follows the list from pFindGroups inside the IN parentheses.
            ' SELECTED pastes AppGlobals.TempSelectedItem in as is, so that global must already
            ' hold a comma-separated code list.
            If ReportFilters.Item(0) = "ONE" Then
                Itemtyps = " and m1.code = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0)
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Itemtyps = "  and m1.Parentgrp in ( " & pFindGroups(ReportFilters.Item(1)) & "-1 )"
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Itemtyps = "  and m1.code in (" & AppGlobals.TempSelectedItem & ")"
            End If

            ' Condition on the ledger's material-center column (mastercode2), reused for both
            ' ledger aliases and for the unposted-items check. ALL matches only rows whose
            ' mastercode2 is 0. ONE matches the master-type-11 code found for the name at index 5,
            ' GROUP matches centers under the groups from pFindGroupsmc, and SELECTED pastes
            ' AppGlobals.TempSelectedMC.
            If ReportFilters.Item(3) = "ALL" Then
                typcalc = " = 0"
            ElseIf ReportFilters.Item(3) = "ONE" Then
                typcalc = " = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0)
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                typcalc = " in ( select code from master1 where parentgrp in (  " & pFindGroupsmc(ReportFilters.Item(4)) & " ))"
            ElseIf ReportFilters.Item(3) = "SELECTED" Then
                typcalc = " in (" & AppGlobals.TempSelectedMC & ")"
            End If

            ' Outer select over the derived table ott. The balance columns come from the ledger
            ' part, and four correlated subqueries sum MasterOpnItem columns v1 to v4 for the
            ' item. These give opening main, alt and sub quantity and opening amount (mqty, aqty,
            ' sqty, openamt), which feed the Opening row later.
            SqlStr2 = " select   code , iname , iname2, parentgrp , v25, BalQty1 ,BalQtyAlt1,BalQtySub1,Balamt1 ,mainunit ,altunit,subunit,parentgrp1"
            SqlStr2 = SqlStr2 & "   ,  (select sum(v1) from MasterOpnItem where mastercode1=ott.code  ) as mqty"
            SqlStr2 = SqlStr2 & ", (select sum(v2) from MasterOpnItem where mastercode1=ott.code  ) as aqty"
            SqlStr2 = SqlStr2 & ", (select sum(v3) from MasterOpnItem where mastercode1=ott.code  ) as sqty"
            SqlStr2 = SqlStr2 & ", (select sum(v4) from MasterOpnItem where mastercode1=ott.code  ) as openamt"
            ' toplimit sits right after select in the grouping query; when it is empty the
            ' statement is otherwise identical.
            SqlStr2 = SqlStr2 & " from (select " & toplimit & "  RPT.code,RPT.iname,RPT.iname2,RPT.parentgrp,rpt.v25,sum(tb2.BalQty) as BalQty1,sum(tb2.BalQtyAlt)  as BalQtyAlt1,sum(tb2.BalQtySub)  as BalQtySub1,sum(tb2.Balamt) as Balamt1"
            SqlStr2 = SqlStr2 & " ,(select name from master1 where code = rpt.v1) as mainunit,(select name from master1 where code = rpt.v4) as altunit,(select name from master1 where code = rpt.v8) as subunit,(select name from master1 where code = rpt.parentgrp) as parentgrp1"
            ' RPT holds one row per item and material center, with the latest ledger date on or
            ' before the report date (max of tb1.date). Only Master1 rows with MasterType 6 and
            ' b18 = -1 are taken, filtered by the center condition and by Itemtyps.
            SqlStr2 = SqlStr2 & " from ((select m1.code,m1.name as iname,m1." & iname2Column & " as iname2,m1.parentgrp,tb1.mastercode2,max(tb1.date) as lastdate,m1.v1,m1.v4,m1.v8,m1.v25 from (Master1 as m1 left join TB_StockLedger as tb1 on tb1.MasterCode1 = m1.Code)"
            SqlStr2 = SqlStr2 & " where  m1.b18 = -1 and m1.MasterType = 6 and tb1.Date " & tempsql & " and tb1.mastercode2 " & typcalc & Itemtyps & " group by Code,Name," & iname2Column & ",ParentGrp,m1.v1,m1.v4,m1.v8,m1.v25,tb1.mastercode2) as  RPT"
            ' Joins back to the ledger rows on that latest date at the same center and sums their
            ' balance columns per item. An item stocked in two centers therefore gets the sum of
            ' the two closing balances, and every ledger row on that date at that center enters
            ' the sum.
            SqlStr2 = SqlStr2 & " left join TB_StockLedger as tb2 on tb2.MasterCode1 = RPT.Code and tb2.Date = RPT.lastdate and tb2.mastercode2 = rpt.mastercode2) where  tb2.mastercode2 " & typcalc & " group by  RPT.Code,RPT.iname,RPT.iname2,RPT.ParentGrp,rpt.v1,rpt.v4,rpt.v8,rpt.v25  "
            ' With flag 7 = Y, items that have no ledger row at the selected centers are appended
            ' with zero balances and amounts, so they still get an item row. Itemtyps limits them
            ' the same way as the ledger part.
            If ReportFilters.Item(7) = "Y" Then
                SqlStr2 = SqlStr2 & "  union all"
                SqlStr2 = SqlStr2 & " select m1.code,m1.name as iname,m1." & iname2Column & " as iname2,m1.parentgrp,m1.v25,0 as BalQty1,0  as BalQtyAlt1,0  as BalQtySub1,0 as Balamt1"
                SqlStr2 = SqlStr2 & " ,(select name from master1 where code =  m1.v1) as mainunit,(select name from master1 where code =  m1.v4) as altunit "
                SqlStr2 = SqlStr2 & " ,(select name from master1 where code =  m1.v8) as subunit,(select name from master1 where code = m1.parentgrp) as parentgrp1"
                SqlStr2 = SqlStr2 & " from master1 as m1 where mastertype = 6 and b18 = -1 and code not in (select mastercode1 from TB_StockLedger where MasterCode2  " & typcalc & " group by MasterCode1) " & Itemtyps & ""
            End If
            ' Rows are sorted by the displayed name, which is the order in which items appear in
            ' the list.
            SqlStr2 = SqlStr2 & " ) as ott order by iname2"
            RcGetReportdata = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr2, 1)
            ' Reused for each item's voucher query inside the loop.
            Dim billvaluess As Recordset
            billvaluess = New Recordset

            TempStateBkProgress = 1
            ' With no rows, nothing is added and the footer is not recomputed; control falls
            ' through to the shutdown steps.
            If RcGetReportdata.RecordCount > 0 Then
                Do Until RcGetReportdata.EOF
                    ' Checked once per item and never inside the voucher loops, so a stop request
                    ' takes effect between items. The flag must be False when loading starts: the
                    ' shutdown steps leave it True, and a True value here ends the load before the
                    ' first row.
                    If AppGlobals.reportAbort = True Then GoTo ReportAbortJump
                    ' TempStateBkProgress is 1 for the first record and is raised only after the
                    ' value is set. With 4 records the bar therefore reads 25, 50, 75 and 100.
                    PrgressBar.Value = (TempStateBkProgress / RcGetReportdata.RecordCount) * 100

                    TempStateBkProgress = TempStateBkProgress + 1
                    ' Per-item figures are reset so that one item's balance or running totals
                    ' never leak into the next item.
                    Itmtotalamount = 0 : MainQty = 0 : AltQty = 0 : SubQty = 0 : total = 0
                    Itmtotalqty = 0 : Itmtotalaltqty = 0 : Itmtotalsubqty = 0
                    curmainqty = 0 : curaltqty = 0 : cursubqty = 0
                    ' Blanks slots 0 to 20 so the item row starts empty; cells no branch writes,
                    ' such as Date, Vch. No. and Days, stay blank.
                    For s As Integer = 0 To 20
                        Report(s) = ""
                    Next s
                    ' A null balance sum is read as 0.
                    If Not IsDBNull(RcGetReportdata.Fields("BalQty1").Value) Then
                        MainQty = RcGetReportdata.Fields("BalQty1").Value
                    End If
                    If Not IsDBNull(RcGetReportdata.Fields("BalQtyAlt1").Value) Then
                        AltQty = RcGetReportdata.Fields("BalQtyAlt1").Value
                    End If
                    If Not IsDBNull(RcGetReportdata.Fields("BalQtySub1").Value) Then
                        SubQty = RcGetReportdata.Fields("BalQtySub1").Value
                    End If

                    ' Valuation method 3 takes the amount straight from the summed ledger balance
                    ' amount. Any other method asks the costing routines: one call when the center
                    ' scope is ALL, otherwise one call per matching material center added into
                    ' total, which starts each item at 0.
                    If StkValueMethod = 3 Then '' no cost
                        total = RcGetReportdata.Fields("Balamt1").Value
                    Else
                        If ReportFilters.Item(3) = "ALL" Then
                            total = AppGlobals.MasterData.ItemCostingValueWithoutMC(RcGetReportdata.Fields("code").Value, ReportFilters.Item(6))
                        Else
                            ' Lists material-center codes (master type 11) matching the center
                            ' scope. The GROUP case here uses pFindGroups with a trailing -1, as
                            ' the voucher query does.
                            tempsql1 = "Select Code from master1 where mastertype=11 "
                            If ReportFilters.Item(3) = "ONE" Then tempsql1 = tempsql1 & " and code = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " "
                            If ReportFilters.Item(3) = "GROUP" Then tempsql1 = tempsql1 & " and parentgrp in (" & pFindGroups(ReportFilters.Item(4)) & "-1) "
                            If ReportFilters.Item(3) = "SELECTED" Then tempsql1 = tempsql1 & " and code in ( " & AppGlobals.TempSelectedMC & ") "
                            Rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(tempsql1, 1)
                            If Rs1.RecordCount > 0 Then
                                Do While Not Rs1.EOF

                                    total = total + AppGlobals.MasterData.ItemCostingValue(RcGetReportdata.Fields("code").Value, Rs1.Fields("code").Value, ReportFilters.Item(6))
                                    Rs1.MoveNext()
                                Loop
                            End If

                        End If

                    End If

                    ' Itmtotalqty, Itmtotalaltqty and Itmtotalsubqty start as the closing balances
                    ' rounded to the configured decimals. They then hold the quantity still to be
                    ' assigned while walking this item's vouchers and its opening stock.
                    multiunit = 0
                    Itmtotalqty = CDbl(pSetDecimal(CStr(MainQty), AppGlobals.InventorySettings.QtyDecimal))
                    Itmtotalaltqty = CDbl(pSetDecimal(CStr(AltQty), AppGlobals.InventorySettings.AltQtyDecimal))
                    Itmtotalsubqty = CDbl(pSetDecimal(CStr(SubQty), AppGlobals.InventorySettings.SubUnitDecimal))
                    ' Item value in 2-decimal form; the cells and footer below use total itself.
                    Itmtotalamount = CDbl(f8(total, 2))


                    ' With flag 7 = N, an item row is added only if at least one of the main, alt
                    ' or sub balances is non-zero. An item with 0, 0, 0 gets neither an item row
                    ' nor any voucher rows.
                    If ReportFilters.Item(7) = "N" Then
                        If Not MainQty = 0 Or Not AltQty = 0 Or Not SubQty = 0 Then
                            ' Date and Vch. No. stay blank on the item row; the displayed name
                            ' goes in the third cell.
                            Report(multiunit) = ""
                            multiunit = multiunit + 1
                            Report(multiunit) = ""
                            multiunit = multiunit + 1
                            Report(multiunit) = RcGetReportdata.Fields("iname2").Value
                            multiunit = multiunit + 1
                            If ReportFilters.Item(8) = "Y" Then
                                Report(multiunit) = RcGetReportdata.Fields("parentgrp1").Value
                                multiunit = multiunit + 1
                            End If
                            ' Price is the item's value divided by its balance in that unit. For
                            ' example, a total of 1500 for 60 main units shows 25 through f8 with
                            ' 2 as its decimals argument.
                            If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                                Report(multiunit) = pSetDecimal(CStr(MainQty), AppGlobals.InventorySettings.QtyDecimal)
                                ' Footer totals are kept per column index in Throw_Total_Footer: a
                                ' blank slot is first set to "0", then this item's quantity is
                                ' added. For example, "120" plus 30.5 gives 150.5 passed through
                                ' f8 with 2 decimals. The index is the same multiunit used for the
                                ' cell, so each total lines up with its column; only item rows add
                                ' to these totals.
                                If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                                Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + MainQty, 2)
                                multiunit = multiunit + 1
                                ' Unit names come from the mainunit, altunit and subunit
                                ' subqueries, which look up the Master1 names for the item's v1,
                                ' v4 and v8 codes.
                                Report(multiunit) = RcGetReportdata.Fields("mainunit").Value
                                multiunit = multiunit + 1
                                Report(multiunit) = f8(total / MainQty, 2)
                                multiunit = multiunit + 1
                            ElseIf ReportFilters.Item(10) = "Y" Then
                                Report(multiunit) = pSetDecimal(CStr(MainQty), AppGlobals.InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                                Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + MainQty, 2)
                                multiunit = multiunit + 1
                                Report(multiunit) = RcGetReportdata.Fields("mainunit").Value
                                multiunit = multiunit + 1
                            End If

                            If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                                Report(multiunit) = pSetDecimal(CStr(AltQty), AppGlobals.InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                                Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + AltQty, 2)
                                multiunit = multiunit + 1
                                Report(multiunit) = RcGetReportdata.Fields("altunit").Value
                                multiunit = multiunit + 1
                                Report(multiunit) = f8(total / AltQty, 2)
                                multiunit = multiunit + 1
                            ElseIf ReportFilters.Item(11) = "Y" Then
                                Report(multiunit) = pSetDecimal(CStr(AltQty), AppGlobals.InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                                Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + AltQty, 2)
                                multiunit = multiunit + 1
                                Report(multiunit) = RcGetReportdata.Fields("altunit").Value
                                multiunit = multiunit + 1
                            End If
                            If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then
                                Report(multiunit) = pSetDecimal(CStr(SubQty), AppGlobals.InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                                Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + SubQty, 2)
                                multiunit = multiunit + 1
                                Report(multiunit) = RcGetReportdata.Fields("subunit").Value
                                multiunit = multiunit + 1
                                Report(multiunit) = f8(total / SubQty, 2)
                                multiunit = multiunit + 1
                            ElseIf ReportFilters.Item(12) = "Y" Then
                                Report(multiunit) = pSetDecimal(CStr(SubQty), AppGlobals.InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                                Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + SubQty, 2)
                                multiunit = multiunit + 1
                                Report(multiunit) = RcGetReportdata.Fields("subunit").Value
                                multiunit = multiunit + 1
                            End If
                            If ReportFilters.Item(13) = "Y" Then
                                ' The Amount cell and its footer total both use total, the item's
                                ' value from the ledger or the costing routines.
                                Report(multiunit) = f8(total, 2)
                                If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                                Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + total, 2)
                                multiunit = multiunit + 1

                            End If

                            Itm = New ListViewItem(Report)
                            ' Semicolon-separated tag: StockLedgerItemWise, the item's Master1
                            ' name (not iname2), ALL, two empty fields, the books-from date, the
                            ' report date, Name, then fixed Y/N flags. On this path the twelfth
                            ' field repeats flag 13.
                            Itm.Tag = "StockLedgerItemWise;" & RcGetReportdata.Fields.Item("iname").Value & ";" & "ALL" & ";;;" & AppGlobals.Comp_BooksFrom_Roman.Date & ";" & ReportFilters.Item(6) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N"
                            MastList.Items.Add(Itm)
                        End If
                    Else


                        ' Any flag 7 value other than N: the item row is added even for zero
                        ' balances, built in the same order as above.
                        Report(multiunit) = ""
                        multiunit = multiunit + 1
                        Report(multiunit) = ""
                        multiunit = multiunit + 1
                        ' On this path the name and parent group cells are written from the record
                        ' even when all balances are zero.
                        Report(multiunit) = RcGetReportdata.Fields("iname2").Value
                        multiunit = multiunit + 1
                        If ReportFilters.Item(8) = "Y" Then
                            Report(multiunit) = RcGetReportdata.Fields("parentgrp1").Value
                            multiunit = multiunit + 1
                        End If
                        If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                            Report(multiunit) = pSetDecimal(CStr(MainQty), AppGlobals.InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                            Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + MainQty, 2)
                            multiunit = multiunit + 1
                            Report(multiunit) = RcGetReportdata.Fields("mainunit").Value
                            multiunit = multiunit + 1
                            Report(multiunit) = f8(total / MainQty, 2)
                            multiunit = multiunit + 1
                        ElseIf ReportFilters.Item(10) = "Y" Then
                            Report(multiunit) = pSetDecimal(CStr(MainQty), AppGlobals.InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                            Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + MainQty, 2)
                            multiunit = multiunit + 1
                            Report(multiunit) = RcGetReportdata.Fields("mainunit").Value
                            multiunit = multiunit + 1
                        End If

                        If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                            Report(multiunit) = pSetDecimal(CStr(AltQty), AppGlobals.InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                            Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + AltQty, 2)
                            multiunit = multiunit + 1
                            Report(multiunit) = RcGetReportdata.Fields("altunit").Value
                            multiunit = multiunit + 1
                            Report(multiunit) = f8(total / AltQty, 2)
                            multiunit = multiunit + 1
                        ElseIf ReportFilters.Item(11) = "Y" Then
                            Report(multiunit) = pSetDecimal(CStr(AltQty), AppGlobals.InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                            Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + AltQty, 2)
                            multiunit = multiunit + 1
                            Report(multiunit) = RcGetReportdata.Fields("altunit").Value
                            multiunit = multiunit + 1
                        End If
                        If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then
                            Report(multiunit) = pSetDecimal(CStr(SubQty), AppGlobals.InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                            Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + SubQty, 2)
                            multiunit = multiunit + 1
                            Report(multiunit) = RcGetReportdata.Fields("subunit").Value
                            multiunit = multiunit + 1
                            Report(multiunit) = f8(total / SubQty, 2)
                            multiunit = multiunit + 1
                        ElseIf ReportFilters.Item(12) = "Y" Then
                            Report(multiunit) = pSetDecimal(CStr(SubQty), AppGlobals.InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                            Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + SubQty, 2)
                            multiunit = multiunit + 1
                            Report(multiunit) = RcGetReportdata.Fields("subunit").Value
                            multiunit = multiunit + 1
                        End If
                        If ReportFilters.Item(13) = "Y" Then
                            Report(multiunit) = f8(total, 2)
                            If Len(Trim(Throw_Total_Footer(multiunit))) = 0 Then Throw_Total_Footer(multiunit) = CStr(0)
                            Throw_Total_Footer(multiunit) = f8(CDbl(Throw_Total_Footer(multiunit)) + total, 2)
                            multiunit = multiunit + 1

                        End If

                        Itm = New ListViewItem(Report)
                        ' Same layout as the tag above, except that the twelfth field is always N
                        ' here rather than echoing flag 13.
                        Itm.Tag = "StockLedgerItemWise;" & RcGetReportdata.Fields.Item("iname").Value & ";" & "ALL" & ";;;" & AppGlobals.Comp_BooksFrom_Roman.Date & ";" & ReportFilters.Item(6) & ";" & "Name" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N"
                        MastList.Items.Add(Itm)
                    End If


                    ' Fetches this item's vouchers from tran2 (trantype 1, positive v145, voucher
                    ' types in the listed set), one row per voucher. Each row carries v145, v146
                    ' and v147 summed as main, alt and sub quantity and v151 as the amount. It
                    ' also carries the party name and its parent group's name looked up from v150,
                    ' plus the voucher code, series and type for the tag.
                    tempsql1 = "  select dated,vchcode,vchno,sum(v145) as mq,sum(v146) as aq,sum(v147) as sq,vchtype,mastercode1,seriescode,"
                    tempsql1 = tempsql1 & "   (select name from master1 where code in(select parentgrp from master1 as m where m.code=tran2.v150)) as parentgrp,"
                    tempsql1 = tempsql1 & "  v151 as amt,v150, v21 ,(select name from master1 as m where m.code=tran2.v150) as partyname "
                    tempsql1 = tempsql1 & " from tran2 where trantype=1 and v145>0   and VchType in (2,3,4,5,6,7,8,9,10,11,40,41) and mastercode1=" & RcGetReportdata.Fields("code").Value & " and mastercode1 in (select code from master1  where mastertype = 6 and b18 = -1)"
                    ' Same cutoff as the balance: only vouchers dated on or before the report
                    ' date.
                    tempsql1 = tempsql1 & " and dated <=   " & pGetDate(CDate(ReportFilters.Item(6)), 0, False) & " "
                    ' Center filter on tran2.Mastercode2. Unlike the balance query, ALL adds no
                    ' condition here, so vouchers from every center are considered.
                    If ReportFilters.Item(3) = "ONE" Then tempsql1 = tempsql1 & " and Mastercode2 = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 11, 0) & " "
                    If ReportFilters.Item(3) = "ALL" Then tempsql1 = tempsql1 & " "
                    If ReportFilters.Item(3) = "GROUP" Then tempsql1 = tempsql1 & " and Mastercode2 in (select code from master1 where parentgrp in (" & pFindGroups(ReportFilters.Item(4)) & "-1) )"
                    If ReportFilters.Item(3) = "SELECTED" Then tempsql1 = tempsql1 & " and Mastercode2 in ( " & AppGlobals.TempSelectedMC & ") "
                    ' Newest first, by date and then voucher code, both descending, so the closing
                    ' balance is assigned to the most recent vouchers before older ones.
                    tempsql1 = tempsql1 & "  group by dated,vchcode,vchno,vchtype,mastercode1,v150,v151,seriescode , v21 order by  dated desc ,vchcode desc "

                    billvaluess = AppGlobals.QueryExecutor.RunSqlQueryReturn(tempsql1, 1)


                    Dim grmamtqty As Double
                    Dim qtyalt, qtysub, qtymain As Double
                    ' Same gate as the item row: with flag 7 = N, vouchers and opening stock are
                    ' traced only for items with a non-zero balance.
                    If ReportFilters.Item(7) = "N" Then
                        If Not (MainQty = 0) Or Not (AltQty = 0) Or Not (SubQty = 0) Then
                            If billvaluess.RecordCount > 0 Then
                                Do Until billvaluess.EOF
                                    ' Per-voucher values start at 0. curmainqty is not reset here
                                    ' and keeps the main quantity assigned so far for this item,
                                    ' while curaltqty and cursubqty restart for each voucher.
                                    qtymain = 0 : qtyalt = 0 : qtysub = 0 : grmamtqty = 0 : curaltqty = 0 : cursubqty = 0

                                    ' Assigns the remaining balance to this voucher. If more
                                    ' remains than the voucher holds, the voucher's full quantity
                                    ' is taken and the remainder shrinks; otherwise the whole
                                    ' remainder goes to it and the remainder stays as it was.
                                    ' Example: balance 30 with vouchers of 20, 15 and 8. The first
                                    ' takes 20 (10 left, cumulative 20), the second takes 10
                                    ' (cumulative 30), and the third takes 8 because 10 > 8
                                    ' (cumulative 38).
                                    If Itmtotalqty > billvaluess.Fields("mq").Value Then
                                        Itmtotalqty = Itmtotalqty - CDbl(billvaluess.Fields("mq").Value)
                                        qtymain = pSetDecimal(CStr(billvaluess.Fields("mq").Value), AppGlobals.InventorySettings.QtyDecimal)
                                        curmainqty = curmainqty + qtymain
                                    Else
                                        qtymain = pSetDecimal(CStr(Itmtotalqty), AppGlobals.InventorySettings.QtyDecimal)
                                        curmainqty = curmainqty + qtymain
                                    End If
                                    If Itmtotalaltqty > billvaluess.Fields("aq").Value Then
                                        Itmtotalaltqty = Itmtotalaltqty - CDbl(billvaluess.Fields("aq").Value)
                                        qtyalt = pSetDecimal(CStr(billvaluess.Fields("aq").Value), AppGlobals.InventorySettings.AltQtyDecimal)
                                        curaltqty = curaltqty + qtyalt
                                    Else
                                        ' Alt and sub remainders are handed out by the same rule
                                        ' but never decide whether the row is shown; only the main
                                        ' cumulative quantity does.
                                        qtyalt = pSetDecimal(CStr(Itmtotalaltqty), AppGlobals.InventorySettings.AltQtyDecimal)
                                        curaltqty = curaltqty + qtyalt
                                    End If
                                    If Itmtotalsubqty > billvaluess.Fields("sq").Value Then
                                        Itmtotalsubqty = Itmtotalsubqty - CDbl(billvaluess.Fields("sq").Value)
                                        qtysub = pSetDecimal(CStr(billvaluess.Fields("sq").Value), AppGlobals.InventorySettings.SubUnitDecimal)
                                        cursubqty = cursubqty + qtysub
                                    Else
                                        qtysub = pSetDecimal(CStr(Itmtotalsubqty), AppGlobals.InventorySettings.SubUnitDecimal)
                                        cursubqty = cursubqty + qtysub
                                    End If

                                    ' With amounts on, the voucher's unit price is its amount over
                                    ' its main quantity, and the assigned portion is valued at
                                    ' that price. For example, a voucher of 15 units for 300 gives
                                    ' 20 per unit, so 10 assigned units are worth 200.
                                    If ReportFilters.Item(13) = "Y" Then
                                        Dim mainq, mainamt As Double
                                        mainq = 0 : mainamt = 0
                                        If Not IsDBNull(billvaluess.Fields("mq").Value) Then
                                            mainq = billvaluess.Fields("mq").Value
                                        End If
                                        If Not IsDBNull(billvaluess.Fields("amt").Value) Then
                                            mainamt = billvaluess.Fields("amt").Value
                                        End If
                                        rate4 = mainamt / mainq
                                        grmamtqty = qtymain * rate4
                                    End If
                                    rate1 = 0 : rate2 = 0 : rate3 = 0
                                    ' Displayed prices are the assigned value over the assigned
                                    ' quantity in each unit, so for the main unit this gives back
                                    ' the voucher's own rate, 20 in the example above. With flag
                                    ' 13 off, grmamtqty stays 0 and no price cell is written.
                                    rate1 = grmamtqty / qtymain
                                    rate2 = grmamtqty / qtyalt
                                    rate3 = grmamtqty / qtysub
                                    multiunit = 0
                                    ' A voucher row is shown only while the cumulative main
                                    ' quantity stays within the closing balance. In the earlier
                                    ' example the first two vouchers (cumulative 20 and 30) are
                                    ' shown and the third (38) is not. For a positive balance the
                                    ' cumulative figure only grows, so no later voucher is shown
                                    ' either.
                                    If curmainqty <= MainQty Then
                                        If AppGlobals.Comp_CompanyDateType = NEPALI_DATE Then
                                            Report(multiunit) = AD_date(billvaluess.Fields("dated").Value)
                                        Else
                                            Report(multiunit) = Format(billvaluess.Fields("dated").Value, "dd-MM-yyyy")
                                        End If
                                        multiunit = multiunit + 1
                                        ' Cells 0 to 2 hold the voucher date, the trimmed voucher
                                        ' number and the party name; later cells follow the column
                                        ' order, with every unit cell left blank.
                                        Report(multiunit) = Trim(billvaluess.Fields("vchno").Value)
                                        multiunit = multiunit + 1
                                        If Not IsDBNull(billvaluess.Fields("partyname").Value) Then
                                            Report(multiunit) = billvaluess.Fields("partyname").Value
                                        End If
                                        multiunit = multiunit + 1

                                        If ReportFilters.Item(8) = "Y" Then
                                            If Not IsDBNull(billvaluess.Fields("parentgrp").Value) Then
                                                Report(multiunit) = billvaluess.Fields("parentgrp").Value
                                            End If
                                            multiunit = multiunit + 1
                                        End If
                                        If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                                            Report(multiunit) = pSetDecimal(CStr(qtymain), AppGlobals.InventorySettings.QtyDecimal)
                                            multiunit = multiunit + 1
                                            Report(multiunit) = ""
                                            multiunit = multiunit + 1
                                            Report(multiunit) = f8(rate1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            multiunit = multiunit + 1
                                        ElseIf ReportFilters.Item(10) = "Y" Then
                                            ' Without amounts there is no price cell, so the blank
                                            ' unit cell follows the quantity directly.
                                            Report(multiunit) = pSetDecimal(CStr(qtymain), AppGlobals.InventorySettings.QtyDecimal)
                                            multiunit = multiunit + 1
                                            Report(multiunit) = ""
                                            multiunit = multiunit + 1

                                        End If
                                        If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                                            Report(multiunit) = pSetDecimal(CStr(qtyalt), AppGlobals.InventorySettings.AltQtyDecimal)
                                            multiunit = multiunit + 1
                                            Report(multiunit) = ""
                                            multiunit = multiunit + 1
                                            Report(multiunit) = f8(rate2, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            multiunit = multiunit + 1
                                        ElseIf ReportFilters.Item(11) = "Y" Then
                                            Report(multiunit) = pSetDecimal(CStr(qtyalt), AppGlobals.InventorySettings.AltQtyDecimal)
                                            multiunit = multiunit + 1
                                            Report(multiunit) = ""
                                            multiunit = multiunit + 1
                                        End If
                                        If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then
                                            Report(multiunit) = pSetDecimal(CStr(qtysub), AppGlobals.InventorySettings.SubUnitDecimal)
                                            multiunit = multiunit + 1
                                            Report(multiunit) = ""
                                            multiunit = multiunit + 1
                                            Report(multiunit) = f8(rate3, AppGlobals.InventorySettings.ItemPriceDecimal)
                                            multiunit = multiunit + 1
                                        ElseIf ReportFilters.Item(12) = "Y" Then
                                            Report(multiunit) = pSetDecimal(CStr(qtysub), AppGlobals.InventorySettings.SubUnitDecimal)
                                            multiunit = multiunit + 1
                                            Report(multiunit) = ""
                                            multiunit = multiunit + 1
                                        End If

                                        If ReportFilters.Item(13) = "Y" Then
                                            ' Voucher amounts use the currency decimal setting and
                                            ' prices use ItemPriceDecimal, whereas the item row
                                            ' uses 2 for both.
                                            Report(multiunit) = f8(grmamtqty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            multiunit = multiunit + 1


                                        End If

                                        ' Days counts from the voucher date to the report date, so
                                        ' a voucher dated 10 days before the report date shows 10.
                                        ' Both date types compute it the same way.
                                        If AppGlobals.Comp_CompanyDateType = NEPALI_DATE Then
                                            Report(multiunit) = DateDiff("D", billvaluess.Fields("dated").Value, ReportFilters.Item(6))
                                        Else
                                            Report(multiunit) = DateDiff("D", billvaluess.Fields("dated").Value, ReportFilters.Item(6))
                                        End If

                                        multiunit = multiunit + 1



                                        Itm = New ListViewItem(Report)
                                        ' Voucher rows are tagged vchcode;seriescode;vchtype and
                                        ' drawn in red, unlike item rows, which carry the longer
                                        ' StockLedgerItemWise tag.
                                        Itm.Tag = billvaluess.Fields("Vchcode").Value & ";" & billvaluess.Fields("seriescode").Value & ";" & billvaluess.Fields("vchtype").Value
                                        Itm.ForeColor = Color.Red
                                        MastList.Items.Add(Itm)
                                    End If
                                    billvaluess.MoveNext()




                                Loop


                            End If
                            ' After the vouchers, any balance still unassigned goes to opening
                            ' stock (mqty, aqty, sqty from MasterOpnItem) by the same rule.
                            ' qtymain is zeroed first so that an item with no opening quantity
                            ' gets no Opening row.
                            qtymain = 0

                            If Not IsDBNull(RcGetReportdata.Fields("mqty").Value) Then
                                If Itmtotalqty > RcGetReportdata.Fields("mqty").Value Then
                                    Itmtotalqty = Itmtotalqty - CDbl(RcGetReportdata.Fields("mqty").Value)
                                    qtymain = pSetDecimal(CStr(RcGetReportdata.Fields("mqty").Value), AppGlobals.InventorySettings.QtyDecimal)
                                    curmainqty = curmainqty + qtymain
                                Else
                                    qtymain = pSetDecimal(CStr(Itmtotalqty), AppGlobals.InventorySettings.QtyDecimal)
                                    curmainqty = curmainqty + qtymain
                                End If
                            End If

                            If Not IsDBNull(RcGetReportdata.Fields("aqty").Value) Then
                                If Itmtotalaltqty > RcGetReportdata.Fields("aqty").Value Then
                                    Itmtotalaltqty = Itmtotalaltqty - CDbl(RcGetReportdata.Fields("aqty").Value)
                                    qtyalt = pSetDecimal(CStr(RcGetReportdata.Fields("aqty").Value), AppGlobals.InventorySettings.AltQtyDecimal)
                                    curaltqty = curaltqty + qtyalt
                                Else
                                    qtyalt = pSetDecimal(CStr(Itmtotalaltqty), AppGlobals.InventorySettings.AltQtyDecimal)
                                    curaltqty = curaltqty + qtyalt
                                End If
                            End If
                            If Not IsDBNull(RcGetReportdata.Fields("sqty").Value) Then
                                If Itmtotalsubqty > RcGetReportdata.Fields("sqty").Value Then
                                    Itmtotalsubqty = Itmtotalsubqty - CDbl(RcGetReportdata.Fields("sqty").Value)
                                    qtysub = pSetDecimal(CStr(RcGetReportdata.Fields("sqty").Value), AppGlobals.InventorySettings.SubUnitDecimal)
                                    cursubqty = cursubqty + qtysub
                                Else
                                    qtysub = pSetDecimal(CStr(Itmtotalsubqty), AppGlobals.InventorySettings.SubUnitDecimal)
                                    cursubqty = cursubqty + qtysub
                                End If
                            End If
                            ' The opening value uses openamt over mqty as its price. For example,
                            ' an opening of 40 units worth 800 gives 20, so 5 units still held
                            ' from opening are worth 100.
                            If ReportFilters.Item(13) = "Y" Then
                                Dim mainq, mainamt As Double
                                mainq = 0 : mainamt = 0
                                If Not IsDBNull(RcGetReportdata.Fields("openamt").Value) Then
                                    mainamt = RcGetReportdata.Fields("openamt").Value
                                End If

                                If Not IsDBNull(RcGetReportdata.Fields("mqty").Value) Then
                                    mainq = RcGetReportdata.Fields("mqty").Value
                                End If
                                ' mqty is read again rather than reusing qtymain, because qtymain
                                ' may be the capped remainder while the price needs the full
                                ' opening quantity.
                                rate4 = mainamt / mainq
                                grmamtqty = qtymain * rate4
                            End If

                            ' Blanks the voucher cells before the Opening row is built, since that
                            ' row leaves the parent group and unit cells empty.
                            For p As Integer = 0 To 20
                                Report(p) = ""
                            Next p
                            multiunit = 0
                            ' The Opening row is shown only when some main quantity went to
                            ' opening and the cumulative total still fits the closing balance, the
                            ' same test used for voucher rows. Example: balance 30, vouchers of 12
                            ' and 10, opening 50. That leaves 8 for opening with cumulative 30, so
                            ' the row shows 8.
                            If Not qtymain = 0 Then
                                If curmainqty <= MainQty Then
                                    ' Opening rows put the report date, converted through AD_date,
                                    ' in the Date cell, with Opn and Opening in the number and
                                    ' name cells.
                                    Report(multiunit) = AD_date(ReportFilters.Item(6))
                                    multiunit = multiunit + 1
                                    Report(multiunit) = "Opn"
                                    multiunit = multiunit + 1
                                    Report(multiunit) = "Opening"
                                    multiunit = multiunit + 1
                                    If ReportFilters.Item(8) = "Y" Then

                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1

                                    End If
                                    If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtymain), AppGlobals.InventorySettings.QtyDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                        Report(multiunit) = f8(grmamtqty / qtymain, 2)
                                        multiunit = multiunit + 1
                                    ElseIf ReportFilters.Item(10) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtymain), AppGlobals.InventorySettings.QtyDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                    End If

                                    If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtyalt), AppGlobals.InventorySettings.AltQtyDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                        Report(multiunit) = f8(grmamtqty / qtyalt, 2)
                                        multiunit = multiunit + 1
                                    ElseIf ReportFilters.Item(11) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtyalt), AppGlobals.InventorySettings.AltQtyDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                    End If

                                    If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtysub), AppGlobals.InventorySettings.SubUnitDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                        Report(multiunit) = f8(grmamtqty / qtysub, 2)
                                        multiunit = multiunit + 1
                                    ElseIf ReportFilters.Item(12) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtysub), AppGlobals.InventorySettings.SubUnitDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                    End If
                                    If ReportFilters.Item(13) = "Y" Then
                                        Report(multiunit) = f8(grmamtqty, 2)
                                        multiunit = multiunit + 1


                                    End If
                                    ' Days for the opening row is DateDiff from the converted
                                    ' report date to the books-from date, negated, so a report 100
                                    ' days after the books start shows 100.
                                    Report(multiunit) = DateDiff("D", AD_date(ReportFilters.Item(6)), AppGlobals.Comp_BooksFrom_Roman.Date) * -1
                                    multiunit = multiunit + 1
                                    Itm = New ListViewItem(Report)
                                    ' Tagged with the item code followed by 0 and 0 in the
                                    ' positions that hold series and type in a voucher tag.
                                    Itm.Tag = RcGetReportdata.Fields("code").Value & ";" & "0" & ";" & "0" & ";"
                                    Itm.ForeColor = Color.Red
                                    MastList.Items.Add(Itm)
                                End If

                            End If

                        End If
                    Else
                        ' Same voucher walk as the gated path, but without the non-zero balance
                        ' gate. For an item with balance 0, the remainder is 0 and never exceeds a
                        ' voucher's quantity, so each voucher is assigned 0. The cumulative figure
                        ' then stays 0, and every voucher up to the report date is listed with
                        ' zero quantity.
                        If billvaluess.RecordCount > 0 Then
                            Do Until billvaluess.EOF

                                qtymain = 0 : qtyalt = 0 : qtysub = 0 : grmamtqty = 0 : curaltqty = 0 : cursubqty = 0
                                ' Same assignment rule as on the gated path; see the worked trace
                                ' there.
                                If Itmtotalqty > billvaluess.Fields("mq").Value Then
                                    Itmtotalqty = Itmtotalqty - CDbl(billvaluess.Fields("mq").Value)
                                    qtymain = pSetDecimal(CStr(billvaluess.Fields("mq").Value), AppGlobals.InventorySettings.QtyDecimal)
                                    curmainqty = curmainqty + qtymain
                                Else
                                    qtymain = pSetDecimal(CStr(Itmtotalqty), AppGlobals.InventorySettings.QtyDecimal)
                                    curmainqty = curmainqty + qtymain
                                End If
                                If Itmtotalaltqty > billvaluess.Fields("aq").Value Then
                                    Itmtotalaltqty = Itmtotalaltqty - CDbl(billvaluess.Fields("aq").Value)
                                    qtyalt = pSetDecimal(CStr(billvaluess.Fields("aq").Value), AppGlobals.InventorySettings.AltQtyDecimal)
                                    curaltqty = curaltqty + qtyalt
                                Else
                                    qtyalt = pSetDecimal(CStr(Itmtotalaltqty), AppGlobals.InventorySettings.AltQtyDecimal)
                                    curaltqty = curaltqty + qtyalt
                                End If
                                If Itmtotalsubqty > billvaluess.Fields("sq").Value Then
                                    Itmtotalsubqty = Itmtotalsubqty - CDbl(billvaluess.Fields("sq").Value)
                                    qtysub = pSetDecimal(CStr(billvaluess.Fields("sq").Value), AppGlobals.InventorySettings.SubUnitDecimal)
                                    cursubqty = cursubqty + qtysub
                                Else
                                    qtysub = pSetDecimal(CStr(Itmtotalsubqty), AppGlobals.InventorySettings.SubUnitDecimal)
                                    cursubqty = cursubqty + qtysub
                                End If

                                If ReportFilters.Item(13) = "Y" Then
                                    Dim mainq, mainamt As Double
                                    mainq = 0 : mainamt = 0
                                    If Not IsDBNull(billvaluess.Fields("mq").Value) Then
                                        mainq = billvaluess.Fields("mq").Value
                                    End If
                                    If Not IsDBNull(billvaluess.Fields("amt").Value) Then
                                        mainamt = billvaluess.Fields("amt").Value
                                    End If
                                    rate4 = mainamt / mainq
                                    grmamtqty = qtymain * rate4
                                End If
                                rate1 = 0 : rate2 = 0 : rate3 = 0
                                rate1 = grmamtqty / qtymain
                                rate2 = grmamtqty / qtyalt
                                rate3 = grmamtqty / qtysub
                                multiunit = 0
                                If curmainqty <= MainQty Then
                                    If AppGlobals.Comp_CompanyDateType = NEPALI_DATE Then
                                        Report(multiunit) = AD_date(billvaluess.Fields("dated").Value)
                                    Else
                                        Report(multiunit) = Format(billvaluess.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    multiunit = multiunit + 1
                                    Report(multiunit) = Trim(billvaluess.Fields("vchno").Value)
                                    multiunit = multiunit + 1
                                    If Not IsDBNull(billvaluess.Fields("partyname").Value) Then
                                        Report(multiunit) = billvaluess.Fields("partyname").Value
                                    End If
                                    multiunit = multiunit + 1

                                    If ReportFilters.Item(8) = "Y" Then
                                        If Not IsDBNull(billvaluess.Fields("parentgrp").Value) Then
                                            Report(multiunit) = billvaluess.Fields("parentgrp").Value
                                        End If
                                        multiunit = multiunit + 1
                                    End If
                                    If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtymain), AppGlobals.InventorySettings.QtyDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                        Report(multiunit) = f8(rate1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        multiunit = multiunit + 1
                                    ElseIf ReportFilters.Item(10) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtymain), AppGlobals.InventorySettings.QtyDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1

                                    End If
                                    If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtyalt), AppGlobals.InventorySettings.AltQtyDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                        Report(multiunit) = f8(rate2, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        multiunit = multiunit + 1
                                    ElseIf ReportFilters.Item(11) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtyalt), AppGlobals.InventorySettings.AltQtyDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                    End If
                                    If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtysub), AppGlobals.InventorySettings.SubUnitDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                        Report(multiunit) = f8(rate3, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        multiunit = multiunit + 1
                                    ElseIf ReportFilters.Item(12) = "Y" Then
                                        Report(multiunit) = pSetDecimal(CStr(qtysub), AppGlobals.InventorySettings.SubUnitDecimal)
                                        multiunit = multiunit + 1
                                        Report(multiunit) = ""
                                        multiunit = multiunit + 1
                                    End If

                                    If ReportFilters.Item(13) = "Y" Then
                                        Report(multiunit) = f8(grmamtqty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        multiunit = multiunit + 1


                                    End If

                                    If AppGlobals.Comp_CompanyDateType = NEPALI_DATE Then
                                        Report(multiunit) = DateDiff("D", billvaluess.Fields("dated").Value, ReportFilters.Item(6))
                                    Else
                                        Report(multiunit) = DateDiff("D", billvaluess.Fields("dated").Value, ReportFilters.Item(6))
                                    End If

                                    multiunit = multiunit + 1



                                    Itm = New ListViewItem(Report)
                                    Itm.Tag = billvaluess.Fields("Vchcode").Value & ";" & billvaluess.Fields("seriescode").Value & ";" & billvaluess.Fields("vchtype").Value
                                    Itm.ForeColor = Color.Red
                                    MastList.Items.Add(Itm)
                                End If
                                billvaluess.MoveNext()

                            Loop
                        End If


                        ' Opening assignment repeated for the list-everything path, with the same
                        ' rule and the same Opening row layout.
                        qtymain = 0

                        If Not IsDBNull(RcGetReportdata.Fields("mqty").Value) Then
                            If Itmtotalqty > RcGetReportdata.Fields("mqty").Value Then
                                Itmtotalqty = Itmtotalqty - CDbl(RcGetReportdata.Fields("mqty").Value)
                                qtymain = pSetDecimal(CStr(RcGetReportdata.Fields("mqty").Value), AppGlobals.InventorySettings.QtyDecimal)
                                curmainqty = curmainqty + qtymain
                            Else
                                qtymain = pSetDecimal(CStr(Itmtotalqty), AppGlobals.InventorySettings.QtyDecimal)
                                curmainqty = curmainqty + qtymain
                            End If
                        End If

                        If Not IsDBNull(RcGetReportdata.Fields("aqty").Value) Then
                            If Itmtotalaltqty > RcGetReportdata.Fields("aqty").Value Then
                                Itmtotalaltqty = Itmtotalaltqty - CDbl(RcGetReportdata.Fields("aqty").Value)
                                qtyalt = pSetDecimal(CStr(RcGetReportdata.Fields("aqty").Value), AppGlobals.InventorySettings.AltQtyDecimal)
                                curaltqty = curaltqty + qtyalt
                            Else
                                qtyalt = pSetDecimal(CStr(Itmtotalaltqty), AppGlobals.InventorySettings.AltQtyDecimal)
                                curaltqty = curaltqty + qtyalt
                            End If
                        End If
                        If Not IsDBNull(RcGetReportdata.Fields("sqty").Value) Then
                            If Itmtotalsubqty > RcGetReportdata.Fields("sqty").Value Then
                                Itmtotalsubqty = Itmtotalsubqty - CDbl(RcGetReportdata.Fields("sqty").Value)
                                qtysub = pSetDecimal(CStr(RcGetReportdata.Fields("sqty").Value), AppGlobals.InventorySettings.SubUnitDecimal)
                                cursubqty = cursubqty + qtysub
                            Else
                                qtysub = pSetDecimal(CStr(Itmtotalsubqty), AppGlobals.InventorySettings.SubUnitDecimal)
                                cursubqty = cursubqty + qtysub
                            End If
                        End If
                        If ReportFilters.Item(13) = "Y" Then
                            Dim mainq, mainamt As Double
                            mainq = 0 : mainamt = 0
                            If Not IsDBNull(RcGetReportdata.Fields("openamt").Value) Then
                                mainamt = RcGetReportdata.Fields("openamt").Value
                            End If

                            If Not IsDBNull(RcGetReportdata.Fields("mqty").Value) Then
                                mainq = RcGetReportdata.Fields("mqty").Value
                            End If
                            rate4 = mainamt / mainq
                            grmamtqty = qtymain * rate4
                        End If
                        multiunit = 0
                        For p As Integer = 0 To 20
                            Report(p) = ""
                        Next p
                        If Not qtymain = 0 Then
                            If curmainqty <= MainQty Then
                                Report(multiunit) = AD_date(ReportFilters.Item(6))
                                multiunit = multiunit + 1
                                Report(multiunit) = "Opn"
                                multiunit = multiunit + 1
                                Report(multiunit) = "Opening"
                                multiunit = multiunit + 1
                                If ReportFilters.Item(8) = "Y" Then

                                    Report(multiunit) = ""
                                    multiunit = multiunit + 1

                                End If
                                If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                                    Report(multiunit) = pSetDecimal(CStr(qtymain), AppGlobals.InventorySettings.QtyDecimal)
                                    multiunit = multiunit + 1
                                    Report(multiunit) = ""
                                    multiunit = multiunit + 1
                                    Report(multiunit) = f8(grmamtqty / qtymain, 2)
                                    multiunit = multiunit + 1
                                ElseIf ReportFilters.Item(10) = "Y" Then
                                    Report(multiunit) = pSetDecimal(CStr(qtymain), AppGlobals.InventorySettings.QtyDecimal)
                                    multiunit = multiunit + 1
                                    Report(multiunit) = ""
                                    multiunit = multiunit + 1
                                End If

                                If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                                    Report(multiunit) = pSetDecimal(CStr(qtyalt), AppGlobals.InventorySettings.AltQtyDecimal)
                                    multiunit = multiunit + 1
                                    Report(multiunit) = ""
                                    multiunit = multiunit + 1
                                    Report(multiunit) = f8(grmamtqty / qtyalt, 2)
                                    multiunit = multiunit + 1
                                ElseIf ReportFilters.Item(11) = "Y" Then
                                    Report(multiunit) = pSetDecimal(CStr(qtyalt), AppGlobals.InventorySettings.AltQtyDecimal)
                                    multiunit = multiunit + 1
                                    Report(multiunit) = ""
                                    multiunit = multiunit + 1
                                End If

                                If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then
                                    Report(multiunit) = pSetDecimal(CStr(qtysub), AppGlobals.InventorySettings.SubUnitDecimal)
                                    multiunit = multiunit + 1
                                    Report(multiunit) = ""
                                    multiunit = multiunit + 1
                                    Report(multiunit) = f8(grmamtqty / qtysub, 2)
                                    multiunit = multiunit + 1
                                ElseIf ReportFilters.Item(12) = "Y" Then
                                    Report(multiunit) = pSetDecimal(CStr(qtysub), AppGlobals.InventorySettings.SubUnitDecimal)
                                    multiunit = multiunit + 1
                                    Report(multiunit) = ""
                                    multiunit = multiunit + 1
                                End If
                                If ReportFilters.Item(13) = "Y" Then
                                    Report(multiunit) = f8(grmamtqty, 2)
                                    multiunit = multiunit + 1


                                End If

                                ' Here the report date and Comp_BooksFrom_Roman are passed to
                                ' DateDiff as they are, without the AD_date conversion and .Date
                                ' used on the other path.
                                Report(multiunit) = DateDiff("D", ReportFilters.Item(6), AppGlobals.Comp_BooksFrom_Roman) * -1
                                multiunit = multiunit + 1
                                Itm = New ListViewItem(Report)
                                Itm.Tag = RcGetReportdata.Fields("code").Value & ";" & "0" & ";" & "0" & ";"
                                Itm.ForeColor = Color.Red
                                MastList.Items.Add(Itm)
                            End If

                        End If
                    End If

                    ' The loop moves to the next item only after this item's own row, voucher rows
                    ' and opening row are in the list, so each item's rows stay together.
                    RcGetReportdata.MoveNext()
                Loop

                ' Throw_Total_Footer is replaced by what pGetFootervalues returns for the filled
                ' list. This happens only when records came back and the loop ended without the
                ' abort jump.
                Throw_Total_Footer = pGetFootervalues(MastList, Throw_Total_Footer)
            End If
            ' Normal completion skips the abort label; both paths reach the same shutdown steps at
            ' Reportend.
            GoTo ReportendJump

' Reached from the abort check. Rows already added stay in the list and no footer values are
' computed.
ReportAbortJump:
            GoTo Reportend

ReportendJump:

Reportend:
            ' Shutdown shared by finishing and aborting. Both flags end True, so reportAbort must
            ' be cleared before the next load for the loop to run. The progress bar is then hidden
            ' and pending messages are pumped so the form repaints.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If


    End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets for the SQL text, trimming spaces at both ends and
    ''' doubling any closing bracket inside. For example, " Name]2 " becomes "[Name]]2]", and an
    ''' empty name becomes "[]".
    ''' </summary>
    Private Shared Function QuoteSupplierwiseColumnName(ByVal columnName As String) As String
        Return "[" & columnName.Trim().Replace("]", "]]") & "]"
    End Function
End Class
