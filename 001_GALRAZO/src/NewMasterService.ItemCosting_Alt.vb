' Works out a per-unit cost for one item under one MCCode as of a date. It first picks a costing
' method from the Configuration2 row (v1), which master1's v56 replaces when that item's b23 holds
' -1, and then runs the matching branch against master1, masteropnitem, tran2, tran1 and
' tb_stockledger. One recordset, RsCo2, serves every query in turn: each step closes it if open
' and reopens it, so the queries run strictly in sequence and each one replaces the previous
' result set. In most branches a non-zero qty returns the caller's Price, while qty zero triggers
' the lookups. The final cost goes through FormatAmount2 with CoRate as its second argument.
Partial Public Class NewMasterService
    ''' <summary>
    ''' Any CostingMethod other than 0, 1, 2, 3 or 5 leaves ItemCost at 0, so the result is
    ''' FormatAmount2 of 0. ItemCode, MCCode and the formatted Dated are joined straight into the
    ''' SQL text of every query.
    ''' </summary>
    Function ItemCosting_Alt(ByVal ItemCode As Int64, ByVal MCCode As Int64, ByVal Dated As Date, ByVal qty As Double, Optional ByVal vchcode As Double = 0, Optional ByVal Price As Double = 0) As Double
        'qty param would be used for normal costing
        'vchcode param selects the stock ledger lookup when it is zero
        Dim Rs_Itm As ADODB.Recordset, RsCo2 As ADODB.Recordset
        ' These defaults stand when Configuration2 has no matching row: the method is then 0, the
        ' opening-row scan, and CoRate is 2.
        Dim SqlStr As String, CostingMethod As Integer = 0
        Dim ItemCostingRate As Double, CoRate As Integer = 2
        Dim BalQty As Double, ItemCost As Double, StrTypes As String

        SqlStr = "Select v1,v8 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        RsCo2 = New ADODB.Recordset
        RsCo2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RsCo2.State = 1 Then RsCo2.Close()
        ' A client-side cursor makes ADO report the real RecordCount, and every RecordCount > 0
        ' test below depends on that.
        RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsCo2.RecordCount > 0 Then
            CostingMethod = CInt(RsCo2.Fields("v1").Value)
            CoRate = CInt(RsCo2.Fields("v8").Value)
        End If

        ' This per-item lookup runs after the configuration read, so an item whose b23 is -1
        ' overrides the configured method with its own v56.
        SqlStr = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If RsCo2.State = 1 Then RsCo2.Close()
        RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsCo2.RecordCount > 0 Then
            If RsCo2.Fields("b23").Value = -1 Then
                CostingMethod = CInt(RsCo2.Fields("v56").Value)
            End If
        End If


        BalQty = 0
        ItemCost = 0
        ItemCostingRate = 0
        ' The first leg of the later unions excludes these vchtypes. The second leg adds back
        ' vchtypes 9 and 2, but only those whose adjrectype is not 25 or 8.
        StrTypes = "and vchtype not in (12,13,26,27,30,31,32,39,9,2,0,36,42,43,44)"
        Rs_Itm = New ADODB.Recordset
        SqlStr = ""

        If CostingMethod = 1 Or CostingMethod = 5 Or CostingMethod = 2 Then

            ' A SUM with no GROUP BY returns one row even when nothing matches, and its columns
            ' are then NULL; the IsDBNull check keeps BalQty at 0 in that case.
            SqlStr = "select sum(v2) as MainOpnStock,sum(v4) as MainOpnAmt from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " "
            If RsCo2.State = 1 Then RsCo2.Close()
            RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsCo2.RecordCount > 0 Then

                If Not IsDBNull(RsCo2.Fields("MainOpnStock").Value) Then
                    BalQty = RsCo2.Fields("MainOpnStock").Value
                End If

            End If
            SqlStr = ""
            ' UNION ALL keeps duplicate rows from the two legs, so equal V146 values both count
            ' toward T_Main, which is added to the opening quantity.
            SqlStr = SqlStr & "select sum(V146) as T_Main from ( "
            SqlStr = SqlStr & "select V146 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & StrTypes & " and mastercode2=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            SqlStr = SqlStr & " union all "
            SqlStr = SqlStr & "select V146 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) "
            SqlStr = SqlStr & " ) as v "

            If RsCo2.State = 1 Then RsCo2.Close()
            RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsCo2.RecordCount > 0 Then

                If Not IsDBNull(RsCo2.Fields("T_Main").Value) Then
                    BalQty = BalQty + RsCo2.Fields("T_Main").Value
                End If

            End If
        Else
            ' Methods 0 and 3 start BalQty at 0. Method 0 may add to it later, and method 3 keeps
            ' its own running totals.
            BalQty = 0
        End If
        SqlStr = ""

        ' With qty zero, each lookup overwrites ItemCostingRate, so a later non-null result wins.
        ' For example, V23 10, then an opening of 100 units worth 2500 gives 25, then a latest
        ' vchtype 2 row with v151 600 and v146 20 gives 30.
        If CostingMethod = 1 Then

            If qty = 0 Then
                SqlStr = "select V23 from Master1 where Code=" & ItemCode & ""
                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsCo2.RecordCount > 0 Then
                    Do While Not RsCo2.EOF
                        If Not IsDBNull(RsCo2.Fields("V23").Value) Then ItemCostingRate = RsCo2.Fields("V23").Value
                        RsCo2.MoveNext()
                    Loop
                End If

                'Find opening qty and value
                SqlStr = "select sum(v2) as MQty,Sum(v4) as MAmt from masteropnitem where mastercode1=" & ItemCode & "   and mastercode2=" & MCCode & " "

                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsCo2.RecordCount > 0 Then
                    Do While Not RsCo2.EOF
                        ' The non-zero test on MQty avoids dividing by zero and keeps the V23 rate
                        ' when there is no opening quantity.
                        If Not IsDBNull(RsCo2.Fields("MQty").Value) AndAlso CDbl(RsCo2.Fields("MQty").Value) <> 0 Then
                            ItemCostingRate = CDbl(RsCo2.Fields("MAmt").Value) / CDbl(RsCo2.Fields("MQty").Value)
                        End If

                        RsCo2.MoveNext()
                    Loop
                End If

                'Find last purchase rate
                SqlStr = "select top 1 v146 ,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "

                SqlStr = SqlStr & " and mastercode2=" & MCCode & " "
                SqlStr = SqlStr & " order by dated desc "
                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsCo2.RecordCount > 0 Then
                    Do While Not RsCo2.EOF
                        If Not IsDBNull(RsCo2.Fields("v146").Value) Then
                            ItemCostingRate = CDbl(RsCo2.Fields("v151").Value) / CDbl(RsCo2.Fields("v146").Value)
                        End If

                        RsCo2.MoveNext()
                    Loop
                End If
                ' A rate that is still 0 after all three lookups leaves ItemCost at 0.
                If ItemCostingRate <> 0 Then ItemCost = ItemCostingRate
            Else
                ' When the caller supplies a quantity, its Price is taken as the cost without any
                ' lookup.
                ItemCost = Price
            End If
        ElseIf CostingMethod = 5 Then

            If qty = 0 Then
                SqlStr = "select v31 from master1 where code=" & ItemCode & " "
                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsCo2.RecordCount > 0 Then
                    Do While Not RsCo2.EOF
                        ' Each row overwrites ItemCost, so the last v31 read is used. The value is
                        ' taken without a null check.
                        ItemCost = RsCo2.Fields("v31").Value
                        RsCo2.MoveNext()
                    Loop
                End If
            Else
                ItemCost = Price
            End If


        ElseIf CostingMethod = 2 Then

            If qty = 0 Then
                SqlStr = "select V20 from Master1 where Code=" & ItemCode & ""
                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsCo2.RecordCount > 0 Then
                    Do While Not RsCo2.EOF
                        If Not IsDBNull(RsCo2.Fields("V20").Value) Then ItemCostingRate = RsCo2.Fields("V20").Value
                        RsCo2.MoveNext()
                    Loop
                End If

                ' This mirrors method 1 with vchtype 9. The rate v151 / (v146 * -1) turns a
                ' negative v146 into a positive rate: for example, v151 400 and v146 -20 give 20.
                SqlStr = "select top 1 v145,v146,v147,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  "

                SqlStr = SqlStr & " and mastercode2=" & MCCode & " "
                SqlStr = SqlStr & " order by dated desc "
                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsCo2.RecordCount > 0 Then
                    Do While Not RsCo2.EOF
                        If Not IsDBNull(RsCo2.Fields("v146").Value) Then
                            ItemCostingRate = CDbl(RsCo2.Fields("v151").Value) / CDbl(RsCo2.Fields("v146").Value * -1)
                        End If

                        RsCo2.MoveNext()
                    Loop
                End If


                If ItemCostingRate <> 0 Then ItemCost = ItemCostingRate
            Else
                ItemCost = Price
            End If

        ElseIf CostingMethod = 0 Then
            'We will consider the opening balance as first entry.

            SqlStr = " select * from ( select v2,v4,0 as vchcode from masteropnitem where mastercode1=" & ItemCode & ""

            SqlStr = SqlStr & " and mastercode2=" & MCCode & " "

            SqlStr = SqlStr & "   union all"

            SqlStr = SqlStr & " select  v146,v151,vchcode from tran2 where mastercode1=" & ItemCode & " and vchtype in (3,2,5 ,8,6,4) and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            SqlStr = SqlStr & " and mastercode2=" & MCCode & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)) "
            SqlStr = SqlStr & "   ) as v order by vchcode asc" 'vchcode to make debit note entry always after purchase

            If RsCo2.State = 1 Then RsCo2.Close()
            RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            Dim RunningAmt As Double = 0, ThisAvgQty As Double = 0, ThisCost As Double = 0, AvgAmt As Double = 0, ThisAvgAmt As Double = 0, runningamt2 As Double = 0
            ThisAvgQty = 0

            If RsCo2.RecordCount > 0 Then
                Do While Not RsCo2.EOF
                    ' runningamt2 and ThisAvgQty both start at 0, so the first row with a
                    ' positive v2 sets the rate to v4 / v2 and the GoTo ends the scan. For
                    ' example, an opening row with v2 100 and v4 2500 gives 25. If no row
                    ' qualifies, the result is 0.
                    If CDbl(RsCo2.Fields("v2").Value) - runningamt2 > 0 Then
                        AvgAmt = CDbl(RsCo2.Fields("v4").Value) / CDbl(RsCo2.Fields("v2").Value)
                        ThisAvgAmt = 0
                        ' The jump leaves the scan at the first qualifying row with ThisAvgAmt 0.
                        ' RsCo2 is still open here and is closed after the method branches.
                        GoTo issuev1

                    End If

                    If CDbl(RsCo2.Fields("v2").Value) - ThisAvgQty <= 0 And ThisAvgQty <> 0 Then
                        If ThisAvgAmt = 0 Then
                            ThisAvgQty = runningamt2 - CDbl(RsCo2.Fields("v2").Value)
                            runningamt2 = CDbl(RsCo2.Fields("v2").Value) - ItemCost
                            ThisAvgAmt = 1
                        Else
                            ThisAvgQty = ThisAvgQty - CDbl(RsCo2.Fields("v2").Value)
                            runningamt2 = RsCo2.Fields("v2").Value
                        End If

                        ThisCost = CDbl(RsCo2.Fields("v4").Value) / CDbl(RsCo2.Fields("v2").Value) * runningamt2
                        AvgAmt = AvgAmt + ThisCost

                        BalQty = BalQty + RsCo2.Fields("v2").Value

                        ThisAvgAmt = 1
                    ElseIf CDbl(RsCo2.Fields("v2").Value) - ThisAvgQty >= 0 And ThisAvgQty <> 0 Then
                        BalQty = BalQty + RsCo2.Fields("v2").Value


                        ThisAvgQty = CDbl(RsCo2.Fields("v4").Value) / CDbl(RsCo2.Fields("v2").Value) * ThisAvgQty
                        AvgAmt = AvgAmt + ThisAvgQty
                        ThisAvgQty = 0
                        ThisAvgAmt = 1

                    End If

                    RsCo2.MoveNext()
                Loop
            End If
issuev1:
            ' Both the jump and a scan that finds no qualifying row arrive here. ItemCost then
            ' takes AvgAmt, which is 0 when no row had a positive v2.
            If ThisAvgAmt = 0 Then
                ItemCost = AvgAmt
            ElseIf ThisAvgAmt = 1 Then
                If BalQty < 0 Then
                    ItemCost = AvgAmt
                Else
                    ItemCost = AvgAmt
                End If
            End If

        ElseIf CostingMethod = 3 Then

            ' A non-zero vchcode skips this lookup and goes to the qty test below, so a non-zero
            ' vchcode together with a non-zero qty returns Price.
            If vchcode = 0 Then
                ' Only the latest ledger row on or before Dated is read. The rate is BalAmt /
                ' BalQtyAlt: for example, 1500 / 60 gives 25. When BalQtyAlt is 0, the row's Price
                ' column is used instead.
                SqlStr = "select top 1 BalQty,BalQtyAlt,BalQtySub,BalAmt,Price from tb_stockledger where mastercode1 = " & ItemCode & " and mastercode2 = " & MCCode & " and date <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " order by date desc"
                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                Dim LedgerQtyAlt As Double = 0, LedgerAmt As Double = 0
                Do While Not RsCo2.EOF
                    If Not IsDBNull(RsCo2.Fields("BalQtyAlt").Value) Then LedgerQtyAlt = RsCo2.Fields("BalQtyAlt").Value
                    If Not IsDBNull(RsCo2.Fields("BalAmt").Value) Then LedgerAmt = RsCo2.Fields("BalAmt").Value
                    If LedgerQtyAlt <> 0 Then
                        ItemCost = NumberToWords.FormatAmount2(LedgerAmt / LedgerQtyAlt, CoRate)
                    Else
                        If Not IsDBNull(RsCo2.Fields("Price").Value) Then ItemCost = RsCo2.Fields("Price").Value
                    End If
                    RsCo2.MoveNext()
                Loop
            ElseIf qty = 0 Then

                'Step1 Find opening stock and value from item opening.
                SqlStr = ""
                SqlStr = SqlStr & "select sum(v2) as MainOpnStock,sum(v4) as OpnValue from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " "
                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' BalStock and BalValue carry the running quantity and value. LastRate holds the
                ' balance quantity left by the previous row and serves as the divisor that
                ' recovers the current rate.
                Dim TtlSold As Double = 0, CostingRateCO As Double = 0, BalStock As Double = 0, LastRate As Double = 0, BalValue As Double = 0, ThisAmount As Double = 0
                If RsCo2.RecordCount > 0 Then
                    If Not IsDBNull(RsCo2.Fields("MainOpnStock").Value) Then BalStock = RsCo2.Fields("MainOpnStock").Value
                    ' LastRate starts at the opening quantity, in line with its later role as the
                    ' previous row's balance quantity.
                    If Not IsDBNull(RsCo2.Fields("MainOpnStock").Value) Then LastRate = RsCo2.Fields("MainOpnStock").Value
                    If Not IsDBNull(RsCo2.Fields("OpnValue").Value) Then BalValue = RsCo2.Fields("OpnValue").Value
                End If

                SqlStr = "select dated,vchcode,vchno,vchtype"
                SqlStr = SqlStr & ",sum(V146) as T_Main,sum(V151) as T_Total from ("

                SqlStr = SqlStr & " select dated,vchcode,vchno,vchtype"
                SqlStr = SqlStr & ",V146,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & StrTypes & " and mastercode2=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                SqlStr = SqlStr & " union all "
                SqlStr = SqlStr & " select dated,vchcode,vchno,vchtype"
                SqlStr = SqlStr & ",V146,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) "

                ' Grouping merges the lines of one voucher into a single row. Rows are then
                ' replayed by date, vchtype and vchno, so the running balance follows that order.
                SqlStr = SqlStr & " ) as v group by dated,vchcode,vchno,vchtype order by dated,vchtype,vchno"

                If RsCo2.State = 1 Then RsCo2.Close()
                RsCo2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                Do While Not RsCo2.EOF

                    ThisAmount = 0
                    If Not IsDBNull(RsCo2.Fields("T_Main").Value) Then
                        ' TtlSold is not reset for each row, so a NULL T_Main reuses the previous
                        ' row's quantity.
                        TtlSold = RsCo2.Fields("T_Main").Value
                    End If

                    If Not IsDBNull(RsCo2.Fields("T_Total").Value) Then
                        ThisAmount = RsCo2.Fields("T_Total").Value
                    End If

                    BalStock = BalStock + TtlSold

                    ' A positive quantity adds stock and may change the rate. A zero or negative
                    ' quantity keeps the rate and only rescales the value.
                    If TtlSold > 0 Then
                        If LastRate < 0 And BalValue < 0 Then
                            If RsCo2.Fields("vchtype").Value = 9 Or RsCo2.Fields("vchtype").Value = 3 Then
                                BalValue = BalValue
                            Else
                                BalValue = ThisAmount
                            End If

                            BalValue = BalValue / TtlSold * BalStock
                        Else
                            If RsCo2.Fields("vchtype").Value = 9 Or RsCo2.Fields("vchtype").Value = 3 Then
                                'no change in rate
                                BalValue = BalValue
                                ' For vchtypes 9 and 3, the value is rescaled at the previous
                                ' rate: BalValue 1000, LastRate 40 and BalStock 50 give 1250.
                                If LastRate <> 0 Then BalValue = BalValue / LastRate * BalStock
                            Else
                                ' TtlSold can exceed the new BalStock only when the stock before
                                ' this row was negative. The combined value is spread over the
                                ' incoming quantity and then applied to the new balance: for
                                ' example, BalValue -200, ThisAmount 800, TtlSold 30 and new
                                ' BalStock 20 give 600 / 30 × 20 = 400.
                                If TtlSold > BalStock Then
                                    BalValue = BalValue + ThisAmount
                                    BalValue = NumberToWords.FormatAmount2(BalValue / TtlSold, 2) * BalStock
                                Else
                                    ' When the stock was not negative, the amount is simply added,
                                    ' so the rate becomes a weighted average.
                                    BalValue = BalValue + ThisAmount
                                End If
                            End If
                        End If
                        ' The new balance is recorded so that the next row can work out the rate
                        ' as BalValue / LastRate.
                        LastRate = BalStock

                    Else
                        'no change in rate
                        If LastRate < 0 And BalValue < 0 Then
                            BalValue = BalValue
                        Else
                            ' When LastRate is 0, CostingRateCO keeps its previous value, which
                            ' starts at 0. For example, BalValue 1000 and LastRate 40 give a rate
                            ' of 25; a row of -10 then makes BalStock 30 and BalValue 750.
                            If LastRate <> 0 Then CostingRateCO = BalValue / LastRate
                            LastRate = BalStock
                            BalValue = CostingRateCO * BalStock
                        End If
                    End If

                    ' When stock goes negative, a positive value is negated so that BalValue /
                    ' BalStock stays positive.
                    If BalStock < 0 And BalValue > 0 Then BalValue = BalValue * -1

                    RsCo2.MoveNext()
                Loop

                ' The per-unit cost is the final value divided by the final stock. At zero stock,
                ' BalValue is returned as it stands, because there is no quantity to divide by.
                If BalStock <> 0 Then
                    ItemCost = BalValue / BalStock
                Else
                    ItemCost = BalValue
                End If
            Else
                ItemCost = Price
            End If

        End If
        'end of CostingTypes
        If RsCo2.State = 1 Then RsCo2.Close()

        ' Both paths return FormatAmount2 with CoRate: one with the computed cost, the other with
        ' 0.
        If ItemCost <> 0 Then
            ItemCosting_Alt = NumberToWords.FormatAmount2(ItemCost, CoRate)
        Else
            ItemCosting_Alt = NumberToWords.FormatAmount2(0, CoRate)
        End If

    End Function

End Class
