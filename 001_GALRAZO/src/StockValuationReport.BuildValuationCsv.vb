' Builds a single CSV line of twelve numbers for an item group: opening, purchase, sale and
' closing, each as quantity, rate and value. An outer query lists the group's items (mastertype 6,
' b18 = -1) with their opening stock. For each item, a second query returns one movement row per
' voucher from tran2, plus masterbundle rows unless reportArgs(8) is "N". Each voucher row updates
' the running totals, and a third query per row sums costing values over the matching locations to
' give the item's closing value. Rates are worked out only at the end, by dividing each value
' total by its quantity total.
Partial Module StockValuationReport

    ''' <summary>
    ''' The function has no As clause, so it returns Object. reportArgs is only read, with the same
    ''' layout CalculateStockSummary uses: (2) location filter, (3) location name, (4) date, (5) an
    ''' ItemName expression, (8) the bundle switch.
    ''' </summary>
    Public Function BuildValuationCsv(masterGroupCode As Double, itemCode As Integer, ByRef reportArgs As ArrayList)
        Dim CumulativeCost As Double
        Dim RowValues(ColumnCount - 1) As String
        Dim ClosingQtyFlag, ClosingQtyTotal, ClosingQtyTemp, ClosingValueFlag, ClosingValueTotal, ClosingValueTemp, ClosingValueSeed, ClosingQtySeed As Double
        Dim ClosingValueOut, ClosingRateOut, ClosingQtyOut, OpenValueOut, OpenRateOut, OpenQtyOut As Object
        Dim PurcAmtOut, PurcRateOut, PurcQtyOut, ResultLine, SaleCostOut, SaleRateOut, SaleQtyOut As Object
        Dim OpenQtyFlag, OpenQtyTotal, OpenQtyTemp, OpenValueFlag, OpenValueTotal, OpenValueTemp, OpenValueSeed, OpenQtySeed As Double
        Dim PurcQtyFlag, PurcQtyTotal, PurcQtyTemp, PurcAmtFlag, PurcAmtTotal, PurcAmtTemp, PurcAmtSeed, PurcQtySeed As Double
        Dim ClsRs1 As ADODB.Recordset
        Dim SaleQtyFlag, SaleQtyTotal, SaleQtyTemp, SaleCostFlag, SaleCostTotal, SaleCostTemp As Double
        Dim strsql As String
        Dim SaleCostSeed, SaleQtySeed As Double
        Dim ReportItemCode As Integer
        Dim TotwithOP, PerAmtQty, PerAmtStk, StockValue, OpeningQty, PurcAmt, CurrentStock As Object
        Dim AsOnDate As Date
        Dim TranTypeFilter, GroupCodes As String
        Dim ClsRs As ADODB.Recordset
        Dim StrSqlQuery, CodeFilterSql As String
        Dim LastItemCode As Long
        Dim ItemCost, RunningCost, TotalCost As Double
        Dim Clst As ADODB.Recordset
        Dim ClosingValue, MainOpening, RatePerQty, MainQty, TotalQty, OpeningValueAmt As Double
        Dim StockQty As Object
        Dim TranAmt As Double

        ' The filter text starts with the column name because it is later prefixed with "T1.",
        ' which turns it into "T1.vchtype not in(...)". With the setting on, vchtype 39 is not
        ' excluded.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            TranTypeFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            TranTypeFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        ' Each Flag/Total pair follows one pattern: the first row sets Total = Seed + value, and
        ' later rows add to Total. The Seed variables are never assigned, so they hold 0 and the
        ' first total is just the row value.
        OpenQtyTotal = 0
        OpenQtyFlag = 0
        OpenQtyTemp = 0
        OpenValueTotal = 0
        OpenValueFlag = 0
        OpenValueTemp = 0
        ClosingQtyTotal = 0
        ClosingQtyFlag = 0
        ClosingQtyTemp = 0
        ClosingValueTotal = 0
        ClosingValueFlag = 0
        ClosingValueTemp = 0
        PurcQtyTotal = 0
        PurcQtyFlag = 0
        PurcQtyTemp = 0
        PurcAmtTotal = 0
        PurcAmtFlag = 0
        PurcAmtTemp = 0
        SaleQtyTotal = 0
        SaleQtyFlag = 0
        SaleQtyTemp = 0
        SaleCostTotal = 0
        SaleCostFlag = 0
        SaleCostTemp = 0
        ReportItemCode = itemCode
        ' AsOnDate feeds the costing lookups. The SQL text formats the same date again from
        ' reportArgs(4).
        AsOnDate = CDate(reportArgs(4))
        ' reportArgs(5) is spliced in as an SQL expression, not as a quoted literal.
        strsql = "select " & reportArgs(5) & " as ItemName, code,"
        strsql += " v25 as MRP ,sum(O1.v1) as MainOpeningStock, sum(O1.v2) as AltOpeningStock, sum(O1.v3) as SubOpeningStock, sum(O1.v4) as OpeningValue, "
        strsql += " (select m.name from master1 as m where m.code= M1.parentgrp) as ParentGrp,"
        strsql += " (select m.name from master1 as m where m.code= M1.v1) as mainUnit, "
        strsql += "(select a.name from master1 as a where a.code= M1.v4) as altUnit, "
        strsql += "(select s.name from master1 as s where s.code= M1.v8) as subUnit "
        ' The location tests below are in WHERE and use O1 columns. Under ONE, GROUP and SELECTED,
        ' an item with no matching masteropnitem row is therefore left out. Under ALL it stays,
        ' with NULL opening sums.
        strsql += " from master1 as M1 LEFT JOIN masteropnitem as O1 On M1.code=O1.mastercode1"
        ' The list from Compress must end with a comma. The -1 closes it and keeps the IN clause
        ' valid when the list is empty.
        strsql += " where (M1.mastertype=6 and M1.b18=-1 and M1.parentgrp in (" & Compress(AppGlobals.MasterData.MasterCode2Name(masterGroupCode)) & "-1))"
        ' Any other value, such as "ALL", adds no location condition to the item query.
        If reportArgs(2) = "ONE" Then
            strsql += " and (O1.mastercode2=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & ")"
        ElseIf reportArgs(2) = "GROUP" Then
            GroupCodes = GroupCodeList(reportArgs(3))
            strsql += " and (O1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GroupCodes & "-1))) "
        ElseIf reportArgs(2) = "SELECTED" Then
            strsql += " and (O1.mastercode2 in (" & ReportOptions.TempSelectedMC & ")) "
        End If
        ' Grouping on the item's own columns gives one row per item, with its opening quantities
        ' and value summed over the matching locations.
        strsql += " group by  M1.Name,M1.code,M1.v25,M1.parentgrp,M1.v1,M1.v4,M1.v8,M1.alias,M1.printname"

        ClsRs1 = New ADODB.Recordset
        ClsRs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(strsql, 1)

        While Not ClsRs1.EOF

            ' "N" reads tran2 only. Otherwise a UNION ALL adds masterbundle rows. An item with no
            ' matching voucher gets no inner rows, so its opening stock and value are not added to
            ' any total.
            If reportArgs(8) = "N" Then
                StrSqlQuery = "select mainqty,altqty,subqty,tAmt,PurcStck,SaleStck,PurcAmt from ("
                ' Per voucher and item, SaleStck sums the negative v145 entries, so it is negative
                ' or NULL. PurcStck sums the positive ones, and PurcAmt sums v151 over those same
                ' positive entries.
                StrSqlQuery += " select sum(T1.v145) as mainqty, sum(T1.v146) as altqty, sum(T1.v147) as subqty, sum(T1.v151) as tAmt,(select sum(v145) from tran2 where v145<0 and trantype=1 and vchcode=T1.vchcode and mastercode1=T1.mastercode1) as SaleStck,(select sum(v145) from tran2 where v145>0 and trantype=1 and vchcode=T1.vchcode and mastercode1=T1.mastercode1) as PurcStck,(select sum(v151) from tran2 where v145>0 and trantype=1 and vchcode=T1.vchcode and mastercode1=T1.mastercode1) as PurcAmt"
                StrSqlQuery += " from tran2 as T1"
                StrSqlQuery += " where "
                ' AND binds tighter than OR. A voucher is excluded when it matches both the
                ' adjrectype and vchtype lists, or when its SeriesCode is in the list.
                StrSqlQuery += " T1." & TranTypeFilter & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and T1.trantype=1 and T1.mastercode1=" & ClsRs1.Fields("code").Value & " "
                ' The date test is inclusive, so movements dated on the report date count.
                StrSqlQuery += " and T1.dated <= " & SqlFormatter.FormatDateLiteral(CDate(reportArgs(4)), 0, False) & ""
                ' Only "ONE" restricts the movements by location. GROUP and SELECTED act only
                ' through the item query and the location list further down.
                If reportArgs(2) = "ONE" Then
                    StrSqlQuery += " and T1.mastercode2=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & ""
                End If
                StrSqlQuery += " group by mastercode1,vchcode ) as v"
            Else
                StrSqlQuery = "select mainqty,altqty,subqty,tAmt,PurcStck,SaleStck,PurcAmt from ("
                StrSqlQuery += " select sum(T1.v145) as mainqty, sum(T1.v146) as altqty, sum(T1.v147) as subqty, sum(T1.v151) as tAmt,(select sum(v145) from tran2 where v145<0 and trantype=1 and vchcode=T1.vchcode and mastercode1=T1.mastercode1) as SaleStck,(select sum(v145) from tran2 where v145>0 and trantype=1 and vchcode=T1.vchcode and mastercode1=T1.mastercode1) as PurcStck,(select sum(v151) from tran2 where v145>0 and trantype=1 and vchcode=T1.vchcode and mastercode1=T1.mastercode1) as PurcAmt"
                StrSqlQuery += " from tran2 as T1"
                StrSqlQuery += " where "
                StrSqlQuery += " T1." & TranTypeFilter & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ") or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and T1.trantype=1 and T1.mastercode1=" & ClsRs1.Fields("code").Value & " "
                StrSqlQuery += " and T1.dated <= " & SqlFormatter.FormatDateLiteral(CDate(reportArgs(4)), 0, False) & ""
                If reportArgs(2) = "ONE" Then
                    StrSqlQuery += " and T1.mastercode2=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & ""
                End If
                ' UNION ALL keeps both branches, so a voucher found in tran2 and in masterbundle
                ' gives two separate rows here.
                StrSqlQuery += "   group by T1.vchcode,T1.mastercode1"
                StrSqlQuery += " union all "
                StrSqlQuery += " select sum(T1.mainqty) as mainqty, sum(T1.altqty) as altqty, sum(T1.subqty) as subqty, sum(T1.GrdTag_GrdAmount) as tAmt,(select sum(mainqty) from masterbundle where mainqty<0 and vchcode=T1.vchcode and griditemcode=T1.griditemcode) as SaleStck,(select sum(mainqty) from masterbundle where mainqty>0 and vchcode=T1.vchcode and griditemcode=T1.griditemcode) as PurcStck,(select sum(GrdTag_GrdAmount) from masterbundle where mainqty>0 and vchcode=T1.vchcode and griditemcode=T1.griditemcode) as PurcAmt"
                StrSqlQuery += " from masterbundle as T1"
                StrSqlQuery += " where "
                ' The masterbundle branch applies the vchtype filter to its own column, but its
                ' voucher exclusion still looks the voucher up in tran2.
                StrSqlQuery += " T1." & TranTypeFilter & " and T1.griditemcode=" & ClsRs1.Fields("code").Value & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ") or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                StrSqlQuery += " and T1.dated <= " & SqlFormatter.FormatDateLiteral(CDate(reportArgs(4)), 0, False) & ""
                If reportArgs(2) = "ONE" Then
                    StrSqlQuery += " and T1.mccode=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & ""
                End If
                StrSqlQuery += " group by griditemcode,vchcode  ) as v"
            End If

            ClsRs = New ADODB.Recordset
            ClsRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSqlQuery, 1)
            ' OpeningAdded is reset for each item. It is False only on the item's first voucher
            ' row, so opening quantity and value enter the totals once per item.
            Dim OpeningAdded As Boolean = False

            While Not ClsRs.EOF
                RowValues(0) = ""
                RowValues(1) = ""
                RowValues(2) = ""
                RowValues(3) = ""
                RowValues(4) = ""

                If Not IsDBNull(ClsRs1.Fields("MainOpeningStock").Value) Then
                    OpeningQty = ClsRs1.Fields("MainOpeningStock").Value
                Else
                    OpeningQty = 0
                End If
                If Not IsDBNull(ClsRs.Fields("PurcStck").Value) Then
                    StockQty = ClsRs.Fields("PurcStck").Value
                Else
                    StockQty = 0
                End If
                If Not IsDBNull(ClsRs.Fields("SaleStck").Value) Then
                    ' CurrentStock holds the voucher's sale quantity, which is negative or 0.
                    CurrentStock = ClsRs.Fields("SaleStck").Value
                Else
                    CurrentStock = 0
                End If

                ' For example, item A has opening 10 and two voucher rows, and item B has opening
                ' 5. OpenQtyTotal goes 10, 10, 15.
                If OpenQtyFlag = 0 Then
                    OpenQtyTotal = OpenQtySeed + OpeningQty
                    OpenQtyFlag = 1
                Else
                    OpenQtyTemp = OpenQtyTotal + If(OpeningAdded, 0, OpeningQty)
                    OpenQtyTotal = OpenQtyTemp
                End If

                If PurcQtyFlag = 0 Then
                    PurcQtyTotal = PurcQtySeed + StockQty
                    PurcQtyFlag = 1
                Else
                    PurcQtyTemp = PurcQtyTotal + StockQty
                    PurcQtyTotal = PurcQtyTemp
                End If

                If SaleQtyFlag = 0 Then
                    SaleQtyTotal = SaleQtySeed + CurrentStock
                    SaleQtyFlag = 1
                Else
                    SaleQtyTemp = SaleQtyTotal + CurrentStock
                    SaleQtyTotal = SaleQtyTemp
                End If

                If Not IsDBNull(ClsRs.Fields("PurcAmt").Value) Then
                    PurcAmt = NumberToWords.FormatAmount(ClsRs.Fields("PurcAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    PurcAmt = 0
                End If
                If Not IsDBNull(ClsRs1.Fields("OpeningValue").Value) Then
                    StockValue = ClsRs1.Fields("OpeningValue").Value
                Else
                    StockValue = 0
                End If
                ' TotwithOP adds the full opening value on every row, not just the first. It
                ' prices this voucher's sales against opening plus this voucher's purchases.
                TotwithOP = StockValue + PurcAmt
                If OpenValueFlag = 0 Then
                    OpenValueTotal = OpenValueSeed + StockValue
                    OpenValueFlag = 1
                Else
                    OpenValueTemp = OpenValueTotal + If(OpeningAdded, 0, StockValue)
                    OpenValueTotal = NumberToWords.FormatAmount(OpenValueTemp, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If PurcAmtFlag = 0 Then
                    PurcAmtTotal = PurcAmtSeed + PurcAmt
                    PurcAmtFlag = 1
                Else
                    PurcAmtTemp = PurcAmtTotal + PurcAmt
                    PurcAmtTotal = NumberToWords.FormatAmount(PurcAmtTemp, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                ' For example, opening 10 units worth 100, and a voucher that buys 10 for 120 and
                ' sells 5. The rate is 220 / 20 = 11, and PerAmtStk is 11 * -5 = -55. A zero
                ' quantity gives a rate of 0.
                Dim OpeningDivided = OpeningQty + StockQty
                If OpeningDivided <> 0 Then
                    PerAmtQty = TotwithOP / OpeningDivided
                Else
                    PerAmtQty = 0
                End If
                PerAmtStk = PerAmtQty * CurrentStock
                If SaleCostFlag = 0 Then
                    SaleCostTotal = SaleCostSeed + PerAmtStk
                    SaleCostFlag = 1
                Else
                    SaleCostTemp = SaleCostTotal + PerAmtStk
                    SaleCostTotal = NumberToWords.FormatAmount(SaleCostTemp, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                RatePerQty = 0
                If Not IsDBNull(ClsRs.Fields("mainqty").Value) Then
                    ' ActualQty receives the configured quantity decimals together with the raw
                    ' movement quantity.
                    MainQty = ActualQty(ClsRs.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                Else
                    MainQty = 0
                End If
                If Not IsDBNull(ClsRs1.Fields("MainOpeningStock").Value) Then
                    MainOpening = ClsRs1.Fields("MainOpeningStock").Value
                Else
                    MainOpening = 0
                End If
                If Not IsDBNull(ClsRs1.Fields("OpeningValue").Value) Then
                    OpeningValueAmt = ClsRs1.Fields("OpeningValue").Value
                Else
                    OpeningValueAmt = 0
                End If
                If Not IsDBNull(ClsRs.Fields("tAmt").Value) Then
                    TranAmt = NumberToWords.FormatAmount(ClsRs.Fields("tAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    TranAmt = 0
                End If
                ' TotalQty is the voucher's net quantity, plus the opening quantity only on the
                ' item's first row.
                TotalQty = If(OpeningAdded, 0, MainOpening) + MainQty
                ' This movement-plus-opening value stays as the closing value only when the
                ' location query below returns no rows.
                ClosingValue = TranAmt + If(OpeningAdded, 0, OpeningValueAmt)
                RatePerQty = ClosingValue / TotalQty
                If RatePerQty < 0 Then
                    RatePerQty = NumberToWords.FormatAmount(RatePerQty * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If

                CodeFilterSql = ""

                ' Only locations with b1 = -1 are costed. The same location option narrows them,
                ' and "ALL" adds nothing.
                CodeFilterSql = "select code from master1 as m where m.mastertype=11 and m.b1=-1"

                If reportArgs(2) = "ONE" Then
                    CodeFilterSql += " and code=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & " "
                ElseIf reportArgs(2) = "ALL" Then
                    CodeFilterSql += " "
                ElseIf reportArgs(2) = "GROUP" Then
                    CodeFilterSql += " and parentgrp in (" & GroupCodeList(reportArgs(3)) & "- 1 ) "
                ElseIf reportArgs(2) = "SELECTED" Then
                    CodeFilterSql += " and code in (" & ReportOptions.TempSelectedMC & ") "
                End If

                Clst = New ADODB.Recordset
                Clst = AppGlobals.QueryExecutor.RunSqlQueryReturn(CodeFilterSql, 1)
                ' These values are reset for every voucher row. LastItemCode = -1 makes the first
                ' location start a new sum.
                ItemCost = 0
                RunningCost = 0
                TotalCost = 0
                LastItemCode = -1
                If Clst.RecordCount > 0 Then
                    While Not Clst.EOF
                        ' This is the item's costing value at one location as of AsOnDate. Inside
                        ' the loop the item code does not change, so later locations add to
                        ' CumulativeCost.
                        ItemCost = AppGlobals.MasterData.ItemCostingValue(ClsRs1.Fields("code").Value, Clst.Fields("code").Value, AsOnDate)
                        If LastItemCode <> ClsRs1.Fields("code").Value Then
                            CumulativeCost = ItemCost
                        Else
                            CumulativeCost += ItemCost
                        End If
                        ' The location sum counts only on the item's first row, and later rows
                        ' give 0. For example, locations costing 40 and 60 add 100 once, however
                        ' many voucher rows the item has.
                        ClosingValue = If(OpeningAdded, 0, CumulativeCost)
                        LastItemCode = ClsRs1.Fields("code").Value
                        Clst.MoveNext()
                    End While
                End If
                Clst.Close()
                ' Both operands are Double, so a TotalQty of 0 gives Infinity or NaN rather than
                ' an exception. A negative rate is made positive and rounded to the item price
                ' decimals.
                RatePerQty = ClosingValue / TotalQty
                If RatePerQty < 0 Then
                    RatePerQty = NumberToWords.FormatAmount(RatePerQty * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If

                ' Summed over an item's rows, TotalQty gives opening plus every voucher's net
                ' movement, so ClosingQtyTotal adds up stock as of the report date.
                If ClosingQtyFlag = 0 Then
                    ClosingQtyTotal = ClosingQtySeed + TotalQty
                    ClosingQtyFlag = 1
                Else
                    ClosingQtyTemp = ClosingQtyTotal + TotalQty
                    ClosingQtyTotal = ClosingQtyTemp
                End If
                If ClosingValueFlag = 0 Then
                    ' Value totals after the first row pass through FormatAmount with the currency
                    ' decimals. Quantity totals are kept unrounded.
                    ClosingValueTotal = ClosingValueSeed + ClosingValue
                    ClosingValueFlag = 1
                Else
                    ClosingValueTemp = ClosingValueTotal + ClosingValue
                    ClosingValueTotal = NumberToWords.FormatAmount(ClosingValueTemp, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                ' Later voucher rows of this item skip its opening quantity, opening value and
                ' costing sum.
                OpeningAdded = True
                ClsRs.MoveNext()
            End While
            ' Each item's voucher recordset is closed before the outer loop moves on to the next
            ' item.
            ClsRs.Close()
            ClsRs1.MoveNext()
        End While
        ClsRs1.Close()

        ' Each rate is its value total divided by its quantity total, or 0 when the quantity is 0.
        ' Sale cost and sale quantity both come from negative quantities, so the sale rate is
        ' positive: -55 / -5 = 11.
        OpenValueOut = OpenValueTotal
        OpenRateOut = If(OpenQtyTotal <> 0, OpenValueTotal / OpenQtyTotal, 0)
        OpenQtyOut = OpenQtyTotal
        PurcAmtOut = PurcAmtTotal
        PurcRateOut = If(PurcQtyTotal <> 0, PurcAmtTotal / PurcQtyTotal, 0)
        PurcQtyOut = PurcQtyTotal
        SaleCostOut = SaleCostTotal
        SaleRateOut = If(SaleQtyTotal <> 0, SaleCostTotal / SaleQtyTotal, 0)
        SaleQtyOut = SaleQtyTotal
        ClosingValueOut = ClosingValueTotal
        ClosingRateOut = If(ClosingQtyTotal <> 0, ClosingValueTotal / ClosingQtyTotal, 0)
        ClosingQtyOut = ClosingQtyTotal
        ' The order is quantity, rate, value for opening, purchase, sale and closing, and the line
        ' ends with a comma.
        ResultLine = OpenQtyOut & "," & OpenRateOut & "," & OpenValueOut & "," & PurcQtyOut & "," & PurcRateOut & "," & PurcAmtOut & "," & SaleQtyOut & "," & SaleRateOut & "," & SaleCostOut & "," & ClosingQtyOut & "," & ClosingRateOut & "," & ClosingValueOut & ","
        Return ResultLine
    End Function

End Module
