' Builds a list-view report of each item's stock on the day before a chosen start date, one row
' per item. A first query sums each item's master opening quantities and values. A second query
' per item sums the dated movements before the start date, optionally joined with bundle rows. A
' third query lists the stores in scope, and their per-store costing replaces the stock value.
' Quantities in three units are totalled, a price is derived by dividing the value by each
' quantity, and cells are placed left to right by a running index that also addresses the caller's
' footer totals. ReportReload and ReportState's abort flag let a second call with RefreshReport
' checked stop a run in progress; the item loop checks the abort flag before each item.
Partial Public Class AccRepModule
    ''' <summary>
    ''' Fills MastList with each matching item's stock as at the day before the start date in
    ''' ReportFilters(0). This is the master opening quantity plus all qualifying movements dated
    ''' before that day, valued from per-store costing. ReportFilters is read by position: 0 start
    ''' date, 1 item scope (ONE, ALL, SELECTED, GROUP, CATEGORY), 2 item group name, 3 item or
    ''' category name, 4 store scope (ONE, ALL, GROUP, SELECTED), 5 store group name, 6 store name,
    ''' 7 "N" to drop zero-quantity rows, 8 parent group column,
    ''' 9 SQL expression for the item name, 10 to 12 main, alt and sub unit columns, 13 price and
    ''' amount columns, 14 MRP column, 15 anything but "N" to add bundle rows. Throw_Total_Footer
    ''' accumulates column totals by the same index as the row cells.
    ''' </summary>
    Public Sub loadOpeningStockAlphabeticalBalancesOnly(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, _
                                                ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                                               ByRef Throw_Total_Footer() As String, _
                                               ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                                               ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                                               ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                                               ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim sno As String, ColHead() As String, mlistitem As ListViewItem
        Dim rs As ADODB.Recordset, rs1 As ADODB.Recordset, procSqlStr1 As String
        Dim MainOP_Stock As Double, AltOp_Stock As Double, SubOP_Stock As Double, MainTotalQty As Double, AltTotalQty As Double
        Dim EndingDate As Date, MainTAmount As Double, SubTotalQty As Double
        Dim tAmount As Double, price As Double, altPrice As Double, subPrice As Double
        Dim rString15ms As String, MC As String
        Dim rs4 As ADODB.Recordset, subgrupsql As String, AccStockStr As String, McCostValue As Double, ProcStkValueMethod As Integer
        Dim opstk As Double, opstkAlt As Double, opstkSub As Double
        Dim SubGrp As String, TotvalueNew As Double, SubSqlStr1 As Double, SubSqlStr2 As Double
        Dim ItemGroupkey As Long, CurrentCurValue As Double, io As Integer
        ' A call made while RefreshReport is checked and ReportReload is already True does no
        ' reporting. It only raises the abort flags that the item loop below checks, hides the
        ' progress bar and pumps pending UI messages, so a run in progress stops at its next item.
        If RefreshReport.Checked And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks a run as started, so the next call with RefreshReport checked takes the stop
            ' path above instead of starting a second run.
            ReportReload = True
            LableHading.Text = "Opening Stock Alphabetical Balances Only"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            stockHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' EndingDate is the day before the start date; for example a start of 01-04 gives
            ' 31-03. It is the cut-off passed to the per-store costing below, while the movement
            ' queries use "dated < start date", which covers the same days.
            EndingDate = DateAdd(DateInterval.Day, -1, CDate(ReportFilters.Item(0)))

            Dim blackListUser As Long
            Dim strBlacklistUsers As String = "Select v10 from config where mastercode=1"
            Dim rsBlackListUser As New ADODB.Recordset
            rsBlackListUser = QueryExecutor.RunSqlQueryReturn(strBlacklistUsers, 1)
            If rsBlackListUser.RecordCount > 0 Then
                blackListUser = rsBlackListUser.Fields("v10").Value
            End If

            ProcStkValueMethod = 0
            ProcStkValueMethod = InventorySettings.StkValueMethod

            ' The job-work setting picks which voucher types count as stock movements. When it is
            ' on, type 39 is left out of the exclusion list and so is counted; when it is off, 39
            ' is excluded with the others. AccStockStr is spliced after "T1." into both the tran2
            ' and masterbundle conditions.
            Dim enableProcessingOnly As Boolean = False
            enableProcessingOnly = InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty
            If enableProcessingOnly = True Then
                AccStockStr = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                AccStockStr = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' Columns are added in the same left-to-right order in which the row loop fills
            ' ColHead. Any change to which flags add a column here must be mirrored in both
            ' row-building branches below, or cells land under the wrong headings.
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            If ReportFilters.Item(14) = "Y" Then
                MastList.Columns.Add("MRP", 80, HorizontalAlignment.Right)
            End If


            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)
            End If
            ' Each unit block adds a Qty and a Unit column, plus a Price column only when flag 13
            ' is also "Y". So with flags 10, 11 and 13 all "Y", the columns after the optional MRP
            ' and Parent Group are Main Qty, Main Unit, Price, Alt Qty, Alt Unit, Price, then
            ' Amount.
            If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            End If


            If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)

            ElseIf ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
            End If


            If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then

                MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)

            ElseIf ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)

            End If
            If ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called only after every column exists, with the report's own key, so it works on the
            ' final column set.
            LoadListviewHeadingPositions("OpeningStockAlphabeticalBalancesOnly", MastList)

            ' Fifteen slots, 0 to 14. At most thirteen are used: item name, MRP, parent group,
            ' three groups of qty, unit and price, and the amount.
            ReDim ColHead(14)
            stockHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Shows the start date either in the company's alternate calendar format or as
            ' dd-MM-yyyy. The store-scope captions below write to this same label.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "Report Date As On : " & GetEnglishDate(CDate(ReportFilters.Item(0)))
            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy")
            End If

            ' These captions only describe the item scope. The matching SQL filter is added to the
            ' main query further down.
            If ReportFilters.Item(1) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(3)
            ElseIf ReportFilters.Item(1) = "ALL" Then
                Lbl_Header4.Text = "Item Name   :  All Items"
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                Lbl_Header4.Text = "Item Name   :  Selected Items"
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                Lbl_Header4.Text = "Item Group Name  : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters.Item(3)
            End If


            If ReportFilters.Item(4) = "ONE" Then
                Lbl_Header5.Text = "Material Center : " & ReportFilters.Item(6)
            ElseIf ReportFilters.Item(4) = "ALL" Then
                Lbl_Header5.Text = "Material Center : All MC"
            ElseIf ReportFilters.Item(4) = "GROUP" Then
                Lbl_Header5.Text = "Material Center Group : " & ReportFilters.Item(5)
            ElseIf ReportFilters.Item(4) = "SELECTED" Then
                Lbl_Header5.Text = "Material Center : Selected MC"
            End If

            ' The item-name expression comes straight from filter 9, so it must be a valid SQL
            ' expression over M1. The sums collapse all of an item's masteropnitem rows, across
            ' stores, into one opening quantity per unit and one opening value.
            sno = "" : rString15ms = "select " & ReportFilters.Item(9) & " as ItemName, code,"
            rString15ms = rString15ms + " v25 as MRP ,sum(O1.v1) as MainOpeningStock, sum(O1.v2) as AltOpeningStock, sum(O1.v3) as SubOpeningStock, sum(O1.v4) as OpeningValue,  "
            rString15ms = rString15ms + " (select m.name from master1 as m where m.code= M1.parentgrp) as ParentGrp,"
            rString15ms = rString15ms + " (select m.name from master1 as m where m.code= M1.v1) as mainUnit, "
            rString15ms = rString15ms + "(select a.name from master1 as a where a.code= M1.v4) as altUnit, "
            rString15ms = rString15ms + "(select s.name from master1 as s where s.code= M1.v8) as subUnit "
            ' The LEFT JOIN keeps items that have no opening rows. For them the four sums come
            ' back as NULL, which the row loop turns into zero.
            rString15ms = rString15ms + " from master1 as M1 LEFT JOIN masteropnitem as O1 On M1.code=O1.mastercode1"
            ' Only master1 rows with mastertype 6 and b18 = -1 are reported. The parenthesis
            ' opened here is closed after the item-scope clause, so that clause stays grouped with
            ' these two conditions.
            rString15ms = rString15ms + " where (M1.mastertype=6 and M1.b18=-1"
            If ReportFilters.Item(1) = "ONE" Then
                ' A single item matches on either its name or its alias. Single quotes in the
                ' filter text are doubled so that the name stays inside the SQL string literal.
                rString15ms = rString15ms & " and (M1.name = '" & Replace(CStr(ReportFilters.Item(3)), "'", "''") & "' or  M1.alias = '" & Replace(CStr(ReportFilters.Item(3)), "'", "''") & "') "
            ElseIf ReportFilters.Item(1) = "ALL" Then
                rString15ms = rString15ms & " "
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                ' The group helper's text is placed before "-1" inside the IN list. If the helper
                ' returns nothing, the list reduces to (-1).
                rString15ms = rString15ms & " and (M1.parentgrp in (" & StockGroup(ReportFilters.Item(2)) & "-1)) "
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                rString15ms = rString15ms & " and M1.code in ( " & ReportState.TempSelectedItem & ") "
            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                rString15ms = rString15ms & " and M1.code in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters.Item(3), 121, 0) & ")"
            End If
            rString15ms = rString15ms + ")"

            ' This store filter sits in the WHERE clause on the LEFT JOINed table. For ONE, GROUP
            ' and SELECTED it therefore drops items that have no opening row in the chosen stores,
            ' because their O1.mastercode2 is NULL. Only ALL keeps such items.
            If ReportFilters.Item(4) = "ONE" Then
                rString15ms = rString15ms + " and (O1.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & ")"
            ElseIf ReportFilters.Item(4) = "GROUP" Then
                SubGrp = MaterialCenter(ReportFilters.Item(5))
                rString15ms = rString15ms + " and (O1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & SubGrp & "-1))) "
            ElseIf ReportFilters.Item(4) = "SELECTED" Then
                rString15ms = rString15ms + " and (O1.mastercode2 in (" & ReportState.TempSelectedMC & ")) "
            End If
            ' Grouping by every non-aggregated master column yields one result row per item.
            rString15ms = rString15ms + " group by  M1.Name,M1.code,M1.v25,M1.parentgrp,M1.v1,M1.v4,M1.v8"
            rs = New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(rString15ms, 1)
            ' The progress value is the share of items reached; for example item 3 of 12 sets 3 /
            ' 12 * 100 = 25.
            ProgressCounter = 1
            While Not rs.EOF
                ' Checked before each item, so a stop request from the refresh path above ends the
                ' report between items. It leaves the rows added so far in the list.
                If ReportState.reportAbort = True Then Exit Sub
                PrgressBar.Value = ProgressCounter / rs.RecordCount * 100
                ProgressCounter = ProgressCounter + 1
                ' Filter 15 equal to "N" sums only tran2 movements. Any other value also adds
                ' masterbundle movements through a UNION ALL. In both forms the outer query is an
                ' aggregate without GROUP BY, so it returns exactly one row per item, with NULL
                ' sums when nothing matches.
                If ReportFilters.Item(15) = "N" Then
                    procSqlStr1 = "select mainqty,altqty,subqty,tAmt from ("
                    procSqlStr1 = procSqlStr1 & " select sum(T1.v145) as mainqty, sum(T1.v146) as altqty, sum(T1.v147) as subqty, sum(T1.v151) as tAmt "
                    procSqlStr1 = procSqlStr1 & " from tran2 as T1"
                    procSqlStr1 = procSqlStr1 & " where "
                    ' Movements count only when their voucher type passes AccStockStr and trantype
                    ' is 1. A voucher is skipped entirely if any of its tran2 rows has adjrectype
                    ' 25 or 8 with vchtype 9 or 2.
                    procSqlStr1 = procSqlStr1 & " T1." & AccStockStr & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and T1.trantype=1 and T1.mastercode1=" & rs.Fields("code").Value & " "
                    ' The strict "<" leaves out movements dated on the start date itself, so the
                    ' result is stock at the close of the previous day.
                    procSqlStr1 = procSqlStr1 & " and T1.dated < " & FormatDate(CDate(ReportFilters.Item(0)), 0, False) & ""
                    ' The store filter repeats the main query's store scope on the movement rows,
                    ' so opening quantities and movements come from the same stores.
                    If ReportFilters.Item(4) = "ONE" Then
                        procSqlStr1 = procSqlStr1 & " and T1.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & ""
                    ElseIf ReportFilters.Item(4) = "GROUP" Then
                        MC = MaterialCenter(ReportFilters.Item(5))
                        procSqlStr1 = procSqlStr1 & " and T1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MC & "-1)) "
                    ElseIf ReportFilters.Item(4) = "SELECTED" Then
                        procSqlStr1 = procSqlStr1 & " and T1.mastercode2 in (" & ReportState.TempSelectedMC & ") "
                    End If
                    procSqlStr1 = procSqlStr1 & ") as v"
                Else
                    ' Each half of the union yields one summed row. The outer SUMs add the two
                    ' halves, ignore a half that is NULL, and give NULL only when both halves are
                    ' NULL.
                    procSqlStr1 = "select sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1) as subqty,sum(tAmt1) as tAmt from ("
                    procSqlStr1 = procSqlStr1 & " select sum(T1.v145) as mainqty1, sum(T1.v146) as altqty1, sum(T1.v147) as subqty1, sum(T1.v151) as tAmt1"
                    procSqlStr1 = procSqlStr1 & " from tran2 as T1"
                    procSqlStr1 = procSqlStr1 & " where "
                    procSqlStr1 = procSqlStr1 & " T1." & AccStockStr & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and T1.trantype=1 and T1.mastercode1=" & rs.Fields("code").Value & ""
                    procSqlStr1 = procSqlStr1 & " and T1.dated < " & FormatDate(CDate(ReportFilters.Item(0)), 0, False) & ""
                    If ReportFilters.Item(4) = "ONE" Then
                        procSqlStr1 = procSqlStr1 & " and T1.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & ""
                    ElseIf ReportFilters.Item(4) = "GROUP" Then
                        MC = MaterialCenter(ReportFilters.Item(5))
                        procSqlStr1 = procSqlStr1 & " and T1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MC & "-1)) "
                    ElseIf ReportFilters.Item(4) = "SELECTED" Then
                        procSqlStr1 = procSqlStr1 & " and T1.mastercode2 in (" & ReportState.TempSelectedMC & ") "
                    End If
                    'bundle
                    procSqlStr1 = procSqlStr1 & " union all "
                    ' Bundle rows carry their own quantity and amount columns and are matched by
                    ' griditemcode instead of mastercode1.
                    procSqlStr1 = procSqlStr1 & " select sum(T1.mainqty) as mainqty1, sum(T1.altqty) as altqty1, sum(T1.subqty) as subqty1, sum(T1.GrdTag_GrdAmount) as tAmt1"
                    procSqlStr1 = procSqlStr1 & " from masterbundle as T1"
                    procSqlStr1 = procSqlStr1 & " where "
                    ' The same voucher-type list and the same voucher exclusion are applied to
                    ' bundle rows, so both sources follow one rule.
                    procSqlStr1 = procSqlStr1 & " T1." & AccStockStr & " and T1.griditemcode=" & rs.Fields("code").Value & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "
                    procSqlStr1 = procSqlStr1 & " and T1.dated < " & FormatDate(CDate(ReportFilters.Item(0)), 0, False) & ""
                    ' Bundle rows name their store in mccode, so the store scope is matched
                    ' against that column here.
                    If ReportFilters.Item(4) = "ONE" Then
                        procSqlStr1 = procSqlStr1 & " and T1.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & ""
                    ElseIf ReportFilters.Item(4) = "GROUP" Then
                        MC = MaterialCenter(ReportFilters.Item(5))
                        procSqlStr1 = procSqlStr1 & " and T1.mccode in (select code from master1 where mastertype=11 and parentgrp in (" & MC & "-1)) "
                    ElseIf ReportFilters.Item(4) = "SELECTED" Then
                        procSqlStr1 = procSqlStr1 & " and T1.mccode in (" & ReportState.TempSelectedMC & ") "
                    End If
                    procSqlStr1 = procSqlStr1 & ") as v"
                End If

                rs1 = New ADODB.Recordset
                rs1 = QueryExecutor.RunSqlQueryReturn(procSqlStr1, 1)
                ' This loop runs once per item, because the movement query always returns a single
                ' row.
                While Not rs1.EOF
                    ' Prices are reset per item, so a quantity of zero leaves the price at 0
                    ' instead of carrying over the previous item's price.
                    price = 0 : altPrice = 0 : subPrice = 0
                    ' Each NULL sum becomes 0. Other values are rounded to the decimal places set
                    ' for that unit before they are added to the opening figures.
                    If Not IsDBNull(rs1.Fields("mainqty").Value) Then
                        MainTotalQty = CDbl(FormatValue(rs1.Fields("mainqty").Value, InventorySettings.QtyDecimal))
                    Else
                        MainTotalQty = 0
                    End If
                    If Not IsDBNull(rs1.Fields("altqty").Value) Then
                        AltTotalQty = CDbl(FormatValue(rs1.Fields("altqty").Value, InventorySettings.AltQtyDecimal))
                    Else
                        AltTotalQty = 0
                    End If
                    If Not IsDBNull(rs1.Fields("subqty").Value) Then
                        SubTotalQty = CDbl(FormatValue(rs1.Fields("subqty").Value, InventorySettings.SubUnitDecimal))
                    Else
                        SubTotalQty = 0
                    End If
                    If Not IsDBNull(rs.Fields("MainOpeningStock").Value) Then
                        MainOP_Stock = CDbl(FormatValue(rs.Fields("MainOpeningStock").Value, InventorySettings.QtyDecimal))
                    Else
                        MainOP_Stock = 0
                    End If
                    If Not IsDBNull(rs.Fields("AltOpeningStock").Value) Then
                        AltOp_Stock = CDbl(FormatValue(rs.Fields("AltOpeningStock").Value, InventorySettings.AltQtyDecimal))
                    Else
                        AltOp_Stock = 0
                    End If
                    If Not IsDBNull(rs.Fields("SubOpeningStock").Value) Then
                        SubOP_Stock = CDbl(FormatValue(rs.Fields("SubOpeningStock").Value, InventorySettings.SubUnitDecimal))
                    Else
                        SubOP_Stock = 0
                    End If
                    ' The master opening value is rounded to currency decimals. It is combined
                    ' with the movement amount below to give the fallback stock value.
                    If Not IsDBNull(rs.Fields("OpeningValue").Value) Then
                        tAmount = CDbl(FormatValue(rs.Fields("OpeningValue").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                    Else
                        tAmount = 0
                    End If
                    If Not IsDBNull(rs1.Fields("tAmt").Value) Then
                        MainTAmount = FormatAmount2(rs1.Fields("tAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        MainTAmount = 0
                    End If

                    ' The closing quantity per unit is the master opening plus the net movements;
                    ' for example an opening of 10 and movements of 15 give 25.
                    opstk = MainOP_Stock + MainTotalQty
                    opstkAlt = AltOp_Stock + AltTotalQty
                    opstkSub = SubOP_Stock + SubTotalQty
                    ' The stock value is the opening value plus the movement amount. It stays the
                    ' item's value only when the store query below returns no rows.
                    CurrentCurValue = MainTAmount + tAmount

                    ' The price per unit is the value divided by the quantity, guarded against
                    ' division by zero. A value of 500 over 20 units gives 25. A negative result,
                    ' such as -500 / 20, is turned positive and rounded to price decimals, so the
                    ' price always shows as positive; positive prices are rounded only when
                    ' displayed.
                    If opstk <> 0 Then
                        price = CurrentCurValue / opstk
                        If price < 0 Then
                            price = FormatAmount2((price * -1), InventorySettings.ItemPriceDecimal)
                        End If
                    End If
                    If opstkAlt <> 0 Then
                        altPrice = CurrentCurValue / opstkAlt
                        If altPrice < 0 Then
                            altPrice = FormatAmount2((altPrice * -1), InventorySettings.ItemPriceDecimal)
                        End If
                    End If

                    If opstkSub <> 0 Then
                        subPrice = CurrentCurValue / opstkSub
                        If subPrice < 0 Then
                            subPrice = FormatAmount2((subPrice * -1), InventorySettings.ItemPriceDecimal)
                        End If
                    End If
                    'item group grouping

                    subgrupsql = ""
                    ' Lists the stores of mastertype 11 with b1 = -1 that match the store scope.
                    ' Their costing values make up the item's stock value.
                    subgrupsql = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                    If ReportFilters.Item(4) = "ONE" Then
                        subgrupsql = subgrupsql & " and code=" & MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & " "
                    ElseIf ReportFilters.Item(4) = "ALL" Then
                        subgrupsql = subgrupsql & " "
                    ElseIf ReportFilters.Item(4) = "GROUP" Then
                        subgrupsql = subgrupsql & " and parentgrp in (" & MaterialCenter(ReportFilters.Item(5)) & "-1) "
                    ElseIf ReportFilters.Item(4) = "SELECTED" Then
                        subgrupsql = subgrupsql & " and code in (" & ReportState.TempSelectedMC & ") "
                    End If

                    rs4 = New ADODB.Recordset
                    rs4 = QueryExecutor.RunSqlQueryReturn(subgrupsql, 1)
                    ' ItemGroupkey starts at -1, so the first store's cost always starts a new
                    ' total for this item.
                    McCostValue = 0 : SubSqlStr1 = 0 : SubSqlStr2 = 0 : ItemGroupkey = -1
                    If rs4.RecordCount > 0 Then
                        While Not rs4.EOF
                            ' Costing is read per item and per store as at EndingDate.
                            McCostValue = MasterData.ItemCostingValue(rs.Fields("code").Value, rs4.Fields("code").Value, EndingDate)
                            ' The first store sets the total and each later store adds to it. For
                            ' example, costs of 100 and 50 in two stores give 150. CurrentCurValue
                            ' then takes the running total, so after the loop it holds the value
                            ' across all listed stores.
                            If ItemGroupkey <> rs.Fields("code").Value Then
                                TotvalueNew = McCostValue
                            Else
                                TotvalueNew = TotvalueNew + McCostValue
                            End If
                            CurrentCurValue = TotvalueNew
                            ItemGroupkey = rs.Fields("code").Value
                            rs4.MoveNext()
                        End While
                    End If
                    'item group grouping

                    If opstk <> 0 Then
                        price = CurrentCurValue / opstk
                        If price < 0 Then
                            price = FormatAmount2((price * -1), InventorySettings.ItemPriceDecimal)
                        End If
                    End If
                    If opstkAlt <> 0 Then
                        altPrice = CurrentCurValue / opstkAlt
                        If altPrice < 0 Then
                            altPrice = FormatAmount2((altPrice * -1), InventorySettings.ItemPriceDecimal)
                        End If
                    End If

                    If opstkSub <> 0 Then
                        subPrice = CurrentCurValue / opstkSub
                        If subPrice < 0 Then
                            subPrice = FormatAmount2((subPrice * -1), InventorySettings.ItemPriceDecimal)
                        End If
                    End If

                    ' Cells 0 to 13 are blanked for each item, so cells left unfilled on this row
                    ' cannot show the previous item's text.
                    ColHead(0) = ""
                    ColHead(1) = ""
                    ColHead(2) = ""
                    ColHead(3) = ""
                    ColHead(4) = ""
                    ColHead(5) = ""
                    ColHead(6) = ""
                    ColHead(7) = ""
                    ColHead(8) = ""
                    ColHead(9) = ""
                    ColHead(10) = ""
                    ColHead(11) = ""
                    ColHead(12) = ""
                    ColHead(13) = ""
                    ' io is the next cell index after the item name at 0. Each cell written moves
                    ' it on by one. It also picks the slot in Throw_Total_Footer, so every footer
                    ' total lines up with its column.
                    io = 1
                    ' With filter 7 equal to "N", items whose three closing quantities are all
                    ' zero get no row and add nothing to the footers. Any other value takes the
                    ' Else branch, which adds every item.
                    If ReportFilters.Item(7) = "N" Then
                        If opstk <> 0 Or opstkAlt <> 0 Or opstkSub <> 0 Then
                            ColHead(0) = rs.Fields("ItemName").Value
                            If ReportFilters.Item(14) = "Y" Then
                                ColHead(io) = FormatAmount2((rs.Fields("MRP").Value), 2)

                                ' A footer slot that is blank or only spaces is set to 0 first, so
                                ' CDbl can parse it. Footer totals are always rounded to two
                                ' decimals.
                                If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                    Throw_Total_Footer(io) = 0
                                End If
                                Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + CDbl(rs.Fields("MRP").Value), 2)
                                io = io + 1
                            End If
                            If ReportFilters.Item(8) = "Y" Then
                                ColHead(io) = rs.Fields("ParentGrp").Value
                                io = io + 1
                            End If
                            ' The main block writes quantity, unit and, when prices are shown,
                            ' price. It advances io by one for each cell, exactly matching the
                            ' headers added earlier. Only the quantity is added to the footer.
                            If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then

                                ColHead(io) = FormatAmount2(opstk, DefaultInfoSettings.CurrencyDecimalPlace)


                                If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                    Throw_Total_Footer(io) = 0
                                End If
                                Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstk), 2)
                                io = io + 1
                                ' A missing unit name still takes up a cell as an empty string, so
                                ' later cells keep their column positions.
                                If Not IsDBNull(rs.Fields("mainUnit").Value) Then
                                    ColHead(io) = rs.Fields("mainUnit").Value
                                    io = io + 1
                                Else
                                    ColHead(io) = ""
                                    io = io + 1
                                End If
                                ColHead(io) = FormatAmount2(price, InventorySettings.ItemPriceDecimal)
                                io = io + 1

                            ElseIf ReportFilters.Item(10) = "Y" Then

                                ColHead(io) = FormatAmount2(opstk, DefaultInfoSettings.CurrencyDecimalPlace)

                                If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                    Throw_Total_Footer(io) = 0
                                End If
                                Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstk), 2)
                                io = io + 1
                                If Not IsDBNull(rs.Fields("mainUnit").Value) Then
                                    ColHead(io) = rs.Fields("mainUnit").Value
                                    io = io + 1
                                Else
                                    ColHead(io) = ""
                                    io = io + 1
                                End If
                            End If

                            ' The alternate-unit block follows the same pattern, with the
                            ' alternate price derived from the same stock value.
                            If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                                ColHead(io) = FormatAmount2(opstkAlt, DefaultInfoSettings.CurrencyDecimalPlace)

                                If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                    Throw_Total_Footer(io) = 0
                                End If
                                Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstkAlt), 2)
                                io = io + 1
                                If Not IsDBNull(rs.Fields("altUnit").Value) Then
                                    ColHead(io) = rs.Fields("altUnit").Value
                                    io = io + 1
                                Else
                                    ColHead(io) = ""
                                    io = io + 1
                                End If
                                ColHead(io) = FormatAmount2(altPrice, InventorySettings.ItemPriceDecimal)
                                io = io + 1

                            ElseIf ReportFilters.Item(11) = "Y" Then
                                ColHead(io) = FormatAmount2(opstkAlt, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                    Throw_Total_Footer(io) = 0
                                End If
                                Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstkAlt), 2)
                                io = io + 1
                                If Not IsDBNull(rs.Fields("altUnit").Value) Then
                                    ColHead(io) = rs.Fields("altUnit").Value
                                    io = io + 1
                                Else
                                    ColHead(io) = ""
                                    io = io + 1
                                End If

                            End If

                            ' The sub-unit block follows the same pattern. It reads the unit name
                            ' as "SubUnit", which matches the query's subUnit alias.
                            If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then

                                ColHead(io) = FormatAmount2(opstkSub, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                    Throw_Total_Footer(io) = 0
                                End If
                                Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstkSub), 2)
                                io = io + 1
                                If Not IsDBNull(rs.Fields("SubUnit").Value) Then
                                    ColHead(io) = rs.Fields("SubUnit").Value
                                    io = io + 1
                                Else
                                    ColHead(io) = ""
                                    io = io + 1
                                End If
                                ColHead(io) = FormatAmount2(subPrice, InventorySettings.ItemPriceDecimal)
                                io = io + 1
                            ElseIf ReportFilters.Item(12) = "Y" Then
                                ColHead(io) = FormatAmount2(opstkSub, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                    Throw_Total_Footer(io) = 0
                                End If
                                Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstkSub), 2)
                                io = io + 1
                                If Not IsDBNull(rs.Fields("SubUnit").Value) Then
                                    ColHead(io) = rs.Fields("SubUnit").Value
                                    io = io + 1
                                Else
                                    ColHead(io) = ""
                                    io = io + 1
                                End If
                            End If
                            ' The value cell and its footer total are filled whether or not the
                            ' Amount column was added. The value is the costing total when stores
                            ' were found, and the opening-plus-movement value otherwise.
                            ColHead(io) = FormatAmount2(CurrentCurValue, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                Throw_Total_Footer(io) = 0
                            End If
                            Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (CurrentCurValue), 2)
                            io = io + 1
                            ' Items whose main-unit closing quantity is negative are drawn in red.
                            If opstk < 0 Then
                                mlistitem = New ListViewItem(ColHead)
                                mlistitem.ForeColor = Color.Red
                            Else
                                mlistitem = New ListViewItem(ColHead)
                            End If

                            ' The tag records how the row drills down.
                            If ReportFilters.Item(1) <> Format(ReportState.Comp_FYBegin, "dd-MM-yyyy") Then
                                ' The first form is a semicolon-separated descriptor: the literal
                                ' OpeningStockMCWise, the scope ONE, an empty field, the item
                                ' name, then the store scope, store group and store name, the
                                ' start date, the name expression, the zero-row flag, the three
                                ' unit flags, the price flag and the bundle flag.
                                mlistitem.Tag = ("OpeningStockMCWise" & ";" & "ONE" & ";" & ";") & rs.Fields("ItemName").Value & ";"
                                mlistitem.Tag = (mlistitem.Tag) & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(9) & ";"
                                mlistitem.Tag = (mlistitem.Tag) & ReportFilters.Item(7) & ";" & ReportFilters.Item(10) & ";" & ReportFilters.Item(11) & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(15) & ";"
                            Else
                                ' The second form holds only the item code followed by a
                                ' semicolon.
                                mlistitem.Tag = rs.Fields("code").Value & ";"
                                MastList.Items.Add(mlistitem)
                            End If
                            MastList.Items.Add(mlistitem)
                        End If
                    Else
                        ' This branch builds the same cells in the same order as the zero-filtered
                        ' branch above, with no zero-quantity check, so items with no stock are
                        ' listed too.
                        ColHead(0) = rs.Fields("ItemName").Value
                        If ReportFilters.Item(14) = "Y" Then
                            ColHead(io) = FormatAmount2((rs.Fields("MRP").Value), 2)
                            If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                Throw_Total_Footer(io) = 0
                            End If
                            Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + CDbl(rs.Fields("MRP").Value), 2)
                            io = io + 1
                        End If

                        If ReportFilters.Item(8) = "Y" Then
                            ColHead(io) = rs.Fields("ParentGrp").Value

                            io = io + 1
                        End If
                        If ReportFilters.Item(10) = "Y" And ReportFilters.Item(13) = "Y" Then
                            ColHead(io) = FormatAmount2(opstk, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                Throw_Total_Footer(io) = 0
                            End If
                            Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstk), 2)
                            io = io + 1
                            If Not IsDBNull(rs.Fields("mainUnit").Value) Then
                                ColHead(io) = rs.Fields("mainUnit").Value
                                io = io + 1
                            Else
                                ColHead(io) = ""
                                io = io + 1
                            End If
                            ColHead(io) = FormatAmount2(price, InventorySettings.ItemPriceDecimal)
                            io = io + 1
                        ElseIf ReportFilters.Item(10) = "Y" Then
                            ColHead(io) = FormatAmount2(opstk, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                Throw_Total_Footer(io) = 0
                            End If
                            Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstk), 2)
                            io = io + 1
                            If Not IsDBNull(rs.Fields("mainUnit").Value) Then
                                ColHead(io) = rs.Fields("mainUnit").Value
                                io = io + 1
                            Else
                                ColHead(io) = ""
                                io = io + 1
                            End If
                        End If
                        If ReportFilters.Item(11) = "Y" And ReportFilters.Item(13) = "Y" Then
                            ColHead(io) = FormatAmount2(opstkAlt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                Throw_Total_Footer(io) = 0
                            End If
                            Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstkAlt), 2)
                            io = io + 1
                            If Not IsDBNull(rs.Fields("altUnit").Value) Then
                                ColHead(io) = rs.Fields("altUnit").Value
                                io = io + 1
                            Else
                                ColHead(io) = ""
                                io = io + 1
                            End If
                            ColHead(io) = FormatAmount2(altPrice, InventorySettings.ItemPriceDecimal)
                            io = io + 1
                        ElseIf ReportFilters.Item(11) = "Y" Then
                            ColHead(io) = FormatAmount2(opstkAlt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                Throw_Total_Footer(io) = 0
                            End If
                            Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstkAlt), 2)
                            io = io + 1
                            If Not IsDBNull(rs.Fields("altUnit").Value) Then
                                ColHead(io) = rs.Fields("altUnit").Value
                                io = io + 1
                            Else
                                ColHead(io) = ""
                                io = io + 1
                            End If
                        End If

                        If ReportFilters.Item(12) = "Y" And ReportFilters.Item(13) = "Y" Then
                            ColHead(io) = FormatAmount2(opstkSub, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                Throw_Total_Footer(io) = 0
                            End If
                            Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstkSub), 2)
                            io = io + 1
                            If Not IsDBNull(rs.Fields("SubUnit").Value) Then
                                ColHead(io) = rs.Fields("SubUnit").Value
                                io = io + 1
                            Else
                                ColHead(io) = ""
                                io = io + 1
                            End If
                            ColHead(io) = FormatAmount2(subPrice, InventorySettings.ItemPriceDecimal)
                            io = io + 1
                        ElseIf ReportFilters.Item(12) = "Y" Then
                            ColHead(io) = FormatAmount2(opstkSub, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                                Throw_Total_Footer(io) = 0
                            End If
                            Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (opstkSub), 2)
                            io = io + 1
                            If Not IsDBNull(rs.Fields("SubUnit").Value) Then
                                ColHead(io) = rs.Fields("SubUnit").Value
                                io = io + 1
                            Else
                                ColHead(io) = ""
                                io = io + 1
                            End If
                        End If

                        ColHead(io) = FormatAmount2(CurrentCurValue, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(io))) = 0 Then
                            Throw_Total_Footer(io) = 0
                        End If
                        Throw_Total_Footer(io) = FormatAmount2(CDbl(Throw_Total_Footer(io)) + (CurrentCurValue), 2)
                        io = io + 1

                        If opstk < 0 Then
                            mlistitem = New ListViewItem(ColHead)
                            mlistitem.ForeColor = Color.Red
                        Else
                            mlistitem = New ListViewItem(ColHead)
                        End If

                        ' The tag follows the same two forms as in the zero-filtered branch.
                        If ReportFilters.Item(1) <> Format(ReportState.Comp_FYBegin, "dd-MM-yyyy") Then
                            mlistitem.Tag = ("OpeningStockMCWise" & ";" & "ONE" & ";" & ";") & rs.Fields("ItemName").Value & ";"
                            mlistitem.Tag = (mlistitem.Tag) & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(9) & ";"
                            mlistitem.Tag = (mlistitem.Tag) & ReportFilters.Item(7) & ";" & ReportFilters.Item(10) & ";" & ReportFilters.Item(11) & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(15) & ";"
                        Else
                            mlistitem.Tag = rs.Fields("code").Value & ";"
                            MastList.Items.Add(mlistitem)
                        End If
                        MastList.Items.Add(mlistitem)

                    End If
                    ' Moving past the single movement row ends the inner loop for this item.
                    rs1.MoveNext()
                End While
                rs.MoveNext()
            End While

            ' At a normal finish the same flags are raised and the progress bar is hidden, exactly
            ' as on the stop path at the top of the method.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
End Class
