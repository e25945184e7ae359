' Computes a closing stock summary for the items under one item group up to the date in
' reportArgs(4), returned as the string "quantity,rate,value". The outer query lists the item
' masters with their opening quantity and value. For each item a second query sums transaction
' quantities and amounts from tran2, and from masterbundle when reportArgs(8) is not "N". A third
' query lists the scoped mastertype 11 codes, and ItemCostingValue is called once for each of
' them. The results feed two running totals, quantity and value, and the rate is derived from
' those totals at the end. reportArgs(2) picks the scope (ONE, GROUP, SELECTED) and reportArgs(3)
' names it, so every query is filtered the same way.
Partial Module StockValuationReport

    Public Function CalculateStockSummary(ByVal itemGroupCode As Double, ByVal monthBalQty As Integer, ByVal dateMode As Integer, ByRef reportArgs As ArrayList) As Object
        Dim dtPrevDay As Date
        Dim dblRateSum As Double

        Dim dt1 As ADODB.Recordset
        Dim Itm(15) As String
        Dim Li As Double
        Dim SS As Object
        Dim MRP As Object
        Dim MSTOCK As Object
        Dim Li2 As ListViewItem
        Dim LL As Double
        Dim nMonthBalQty As Integer
        Dim StrVouchAmount As String
        Dim strMonth1 As String
        Dim strMonth As String
        Dim str1 As String
        Dim str2 As String
        Dim lngItemCode As Long
        Dim avValue As Double
        Dim avRate_ As Double
        Dim rs2 As ADODB.Recordset
        Dim dt As Date
        Dim lngItemRate As Double
        Dim d5 As Double
        Dim d6 As Double
        Dim d7 As Double
        Dim d8 As Double
        Dim d10 As Double
        Dim d11 As Double

        Dim TotalOpeningStock As Double = 0
        Dim TotalOpeningValue As Double = 0
        Dim TotalItemPrice As Double = 0

        Dim Str As String
        Dim AVCODE1 As ADODB.Recordset

        Dim Vchtypekeyword As String

        ' The two voucher filters differ only in vchtype 39, which is excluded when the job-work
        ' transfer quantity setting is off. The same text is spliced into both the tran2 query and
        ' the masterbundle query.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            Vchtypekeyword = "vchtype not in(12,13,26,27,30,31,32,36) and vchcode not in(select vchcode from tran1 where adjrectype in(25,8) and vchtype in(9,2) or SeriesCode in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
        Else
            Vchtypekeyword = "vchtype not in(12,13,26,27,30,31,32,39,36) and vchcode not in(select vchcode from tran1 where adjrectype in(25,8) and vchtype in(9,2) or SeriesCode in(1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
        End If

        Dim dbl2 As Double = 0
        Dim t As Double = 0
        Dim dbl3 As Double = 0
        Dim dbl4 As Double = 0
        Dim t3 As Double = 0
        Dim dbl5 As Double = 0

        ' Both branches build the same cut-off, dated on or before reportArgs(4). Only dateMode 0
        ' sets dtPrevDay, which the costing calls below use in place of dt.
        If dateMode = 0 Then
            strMonth1 = " dated <= " & SqlFormatter.FormatDateLiteral(CDate(reportArgs(4)), 0, False) & ""
            dtPrevDay = DateAdd(DateInterval.Day, -1, CDate(reportArgs(4)))
        Else
            strMonth1 = " dated <= " & SqlFormatter.FormatDateLiteral(CDate(reportArgs(4)), 0, False) & ""
        End If

        dt = CDate(reportArgs(4))

        nMonthBalQty = monthBalQty

        ' reportArgs(5) is inserted as raw SQL as the ItemName column, so it must be a valid
        ' column expression.
        StrVouchAmount = " select " & reportArgs(5) & " as ItemName, code,mastertype, v25 as MRP ,"
        StrVouchAmount = StrVouchAmount & " sum(v1) as MainOpeningStock, sum(v2) as AltOpeningStock, sum(v3) as SubOpeningStock, "
        StrVouchAmount = StrVouchAmount & " sum(v4) as OpeningValue,"
        StrVouchAmount = StrVouchAmount & " (select name from master1 as m where m.code= master1.parentgrp) as ParentGrp, "
        StrVouchAmount = StrVouchAmount & " (select name from master1 as m where m.code= master1.v1) as mainUnit, "
        StrVouchAmount = StrVouchAmount & " (select name from master1 as a where a.code= master1.v4) as altUnit, "
        StrVouchAmount = StrVouchAmount & " (select name from master1 as s where s.code= master1.v8) as subUnit"
        ' The literal -1 is appended straight after the helper's text as the last IN element. The
        ' scope filter that follows narrows the items by mastercode2.
        StrVouchAmount = StrVouchAmount & " from master1 where mastertype=6 and b18=-1 and parentgrp in (" & BuildGroupCodeList(AppGlobals.MasterData.MasterCode2Name(CLng(itemGroupCode))) & "-1) "

        If reportArgs(2) = "ONE" Then
            StrVouchAmount = StrVouchAmount & " and (mastercode2=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & ")"
        ElseIf reportArgs(2) = "GROUP" Then
            strMonth = CreateGroupByList(reportArgs(3))
            StrVouchAmount = StrVouchAmount & " and (mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & strMonth & "-1))) "
        ElseIf reportArgs(2) = "SELECTED" Then
            StrVouchAmount = StrVouchAmount & " and (mastercode2 in (" & ReportOptions.TempSelectedMC & ")) "
        End If

        ' The grouping includes the unit and opening columns, so each item comes back as one row
        ' and the sums equal its own v1 to v4.
        StrVouchAmount = StrVouchAmount & " group by PrintName,code,mastertype, v25,v1,v2,v3,v4,v8,ParentGrp,name"

        dt1 = New ADODB.Recordset
        ' Each row of dt1 drives one full pass of the transaction, costing and totalling steps
        ' below.
        dt1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrVouchAmount, 1)

        While Not dt1.EOF

            ' With "N" only tran2 movements count. Any other value also adds masterbundle rows
            ' through a UNION ALL, and the outer select sums both parts.
            If reportArgs(8) = "N" Then
                str1 = "select  mainqty,altqty,subqty, tAmt from ("
                str1 = str1 & " select sum(v145) as mainqty, sum(v146) as altqty, sum(v147) as subqty, sum(v151) as tAmt "
                str1 = str1 & " from tran2 "
                str1 = str1 & " where "
                ' A mastertype 5 row takes the movements of all masters whose parentgrp is its
                ' code, not movements posted to the code itself.
                If dt1.Fields("mastertype").Value = 5 Then
                    str1 = str1 & " mastercode1 in(select code from master1 as m where m.parentgrp=" & dt1.Fields("code").Value & ")"
                Else
                    str1 = str1 & " mastercode1=" & dt1.Fields("code").Value & ""
                End If
                ' Only trantype 1 rows up to the cut-off date are summed. v145, v146, v147 and
                ' v151 give the quantities and the amount.
                str1 = str1 & " and " & Vchtypekeyword & "  and trantype=1 and " & strMonth1 & " "
                If reportArgs(2) = "ONE" Then
                    str1 = str1 & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & ""
                ElseIf reportArgs(2) = "GROUP" Then
                    strMonth = CreateGroupByList(reportArgs(3))
                    str1 = str1 & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & strMonth & "-1)) "
                ElseIf reportArgs(2) = "SELECTED" Then
                    str1 = str1 & " and mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
                End If
                str1 = str1 & ") as v"
            Else
                str1 = "select sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1) as subqty,sum(tAmt1) as tAmt from ("
                str1 = str1 & " select sum(v145) as mainqty1, sum(v146) as altqty1, sum(v147) as subqty1, sum(v151) as tAmt1"
                str1 = str1 & " from tran2"
                str1 = str1 & " where "
                If dt1.Fields("mastertype").Value = 5 Then
                    str1 = str1 & " mastercode1 in(select code from master1 as m where m.parentgrp=" & dt1.Fields("code").Value & ")"
                Else
                    str1 = str1 & " mastercode1=" & dt1.Fields("code").Value & ""
                End If
                ' The voucher exclusion is repeated here beside Vchtypekeyword. This repeats
                ' filtering the subquery already applies, so the rows returned stay the same.
                str1 = str1 & " and " & Vchtypekeyword & " and vchcode not in(select vchcode from tran1 where adjrectype in(" & 25 & "," & 8 & ") and vchtype in(" & 9 & "," & 2 & ")) and trantype=1 and " & strMonth1 & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                If reportArgs(2) = "ONE" Then
                    str1 = str1 & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & ""
                ElseIf reportArgs(2) = "GROUP" Then
                    strMonth = CreateGroupByList(reportArgs(3))
                    str1 = str1 & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & strMonth & "-1)) "
                ElseIf reportArgs(2) = "SELECTED" Then
                    str1 = str1 & " and mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
                End If

                ' UNION ALL keeps both parts even when they are equal, so the outer sums add tran2
                ' and masterbundle together.
                str1 = str1 & " union all "
                str1 = str1 & " select sum(mainqty) as mainqty1, sum(altqty) as altqty1, sum(subqty) as subqty1, sum(GrdTag_GrdAmount) as tAmt1"
                str1 = str1 & " from masterbundle"
                str1 = str1 & " where "
                If dt1.Fields("mastertype").Value = 5 Then
                    str1 = str1 & " griditemcode in(select code from master1 as m where m.parentgrp=" & dt1.Fields("code").Value & ")"
                Else
                    str1 = str1 & " griditemcode=" & dt1.Fields("code").Value & ""
                End If
                str1 = str1 & " and " & Vchtypekeyword & " and vchcode not in(select vchcode from tran1  where adjrectype in(" & 25 & "," & 8 & ") and vchtype in(" & 9 & "," & 2 & ")) and " & strMonth1 & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                ' masterbundle keeps the scope code in mccode and the item in griditemcode, so the
                ' same scope filter is rebuilt against those columns.
                If reportArgs(2) = "ONE" Then
                    str1 = str1 & " and mccode=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & ""
                ElseIf reportArgs(2) = "GROUP" Then
                    strMonth = CreateGroupByList(reportArgs(3))
                    str1 = str1 & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & strMonth & "-1)) "
                ElseIf reportArgs(2) = "SELECTED" Then
                    str1 = str1 & " and mccode in (" & ReportOptions.TempSelectedMC & ") "
                End If
                str1 = str1 & ") as v"
            End If


            rs2 = New ADODB.Recordset
            ' Aggregate queries without GROUP BY return exactly one row, so this inner loop runs
            ' once per item. Its sums are DBNull when nothing matched.
            rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(str1, 1)
            str2 = ""

            Dim dblAvgRate As Double

            While Not rs2.EOF

                ' Every per-item figure is reset to 0 so that a null field counts as 0 and nothing
                ' leaks over from the previous item.
                Dim dbl1 As Double = 0
                dblAvgRate = 0
                d5 = 0
                d6 = 0
                d8 = 0
                d10 = 0
                d7 = 0
                d11 = 0

                If Not IsDBNull(rs2.Fields("mainqty").Value) Then
                    dbl1 = CDbl(rs2.Fields("mainqty").Value)
                End If

                If Not IsDBNull(dt1.Fields("MainOpeningStock").Value) Then
                    d5 = CDbl(dt1.Fields("MainOpeningStock").Value)
                End If
                If Not IsDBNull(dt1.Fields("AltOpeningStock").Value) Then
                    d6 = CDbl(dt1.Fields("AltOpeningStock").Value)
                End If
                If Not IsDBNull(dt1.Fields("OpeningValue").Value) Then
                    d8 = CDbl(dt1.Fields("OpeningValue").Value)
                End If
                If Not IsDBNull(rs2.Fields("tAmt").Value) Then
                    d10 = CDbl(rs2.Fields("tAmt").Value)
                End If

                ' d7 was just reset, so it equals the summed main quantity. d11 starts as opening
                ' value plus transaction amount and is used as the item value when no scope code
                ' is found below.
                d7 = dbl1 + d7
                d11 = d10 + d8

                dblAvgRate = d11 / d7

                If dblAvgRate < 0 Then _
                    dblAvgRate = CDbl(NumberToWords.FormatAmount(dblAvgRate * -1, AppGlobals.InventorySettings.ItemPriceDecimal))


                Str = ""
                ' Lists the mastertype 11 codes with b1=-1 within the same scope. For ALL nothing
                ' is added, so every such code is costed.
                Str = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                If reportArgs(2) = "ONE" Then
                    Str = Str & " and code=" & AppGlobals.MasterData.MasterName2Code(reportArgs(3), 11, 0) & " "
                ElseIf reportArgs(2) = "ALL" Then
                    Str = Str & " "
                ElseIf reportArgs(2) = "GROUP" Then
                    Str = Str & " and parentgrp in (" & CreateGroupByList(reportArgs(3)) & "- 1 ) "
                ElseIf reportArgs(2) = "SELECTED" Then
                    Str = Str & " and code in (" & ReportOptions.TempSelectedMC & ") "
                End If

                AVCODE1 = New ADODB.Recordset
                AVCODE1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str, 1)

                lngItemRate = 0
                avValue = 0
                avRate_ = 0
                ' lngItemCode is reset to -1 for each item, so the first costing call always
                ' starts a new sum instead of adding to the previous item's.
                lngItemCode = -1

                While Not AVCODE1.EOF

                    ' dateMode 0 values the stock as of the day before reportArgs(4), while other
                    ' modes use that date itself.
                    If dateMode = 0 Then
                        lngItemRate = AppGlobals.MasterData.ItemCostingValue(dt1.Fields("code").Value, AVCODE1.Fields("code").Value, dtPrevDay)

                    Else
                        lngItemRate = AppGlobals.MasterData.ItemCostingValue(dt1.Fields("code").Value, AVCODE1.Fields("code").Value, dt)

                    End If

                    ' The costing values of all scope codes are added for one item. For example,
                    ' codes valued at 120.5 and 79.5 give 200, rounded to 2 decimals into d11,
                    ' which replaces the transaction-based value.
                    If lngItemCode <> dt1.Fields("code").Value Then
                        dblRateSum = lngItemRate
                    Else
                        dblRateSum = dblRateSum + lngItemRate
                    End If

                    d11 = CDbl(NumberToWords.FormatAmount(dblRateSum, 2))
                    lngItemCode = dt1.Fields("code").Value

                    AVCODE1.MoveNext()
                End While
                AVCODE1.Close()


                ' The first item copies its quantity into dbl2. Later items add to it and round
                ' the total to 2 decimals, so for example 12.345 plus 7.5 is stored as 19.85.
                If t = 0 Then
                    dbl2 = TotalOpeningStock + d7
                    t = 1
                Else
                    dbl3 = dbl2 + d7
                    dbl2 = CDbl(NumberToWords.FormatAmount(dbl3, 2))
                End If

                ' The value total dbl4 follows the same first-then-accumulate pattern as the
                ' quantity total, using each item's d11.
                If t3 = 0 Then
                    dbl4 = TotalOpeningValue + d11
                    t3 = 1
                Else
                    dbl5 = dbl4 + d11
                    dbl4 = CDbl(NumberToWords.FormatAmount(dbl5, 2))
                End If

                rs2.MoveNext()
            End While

            ' Each inner recordset is closed before the next item so that only one rs2 is open at
            ' a time.
            rs2.Close()
            dt1.MoveNext()
        End While
        dt1.Close()

        ' The rate is total value divided by total quantity, 0 with no quantity.
        SS = dbl4
        MRP = If(dbl2 <> 0, dbl4 / dbl2, 0)
        MSTOCK = dbl2
        ' The fields are joined in the order quantity, rate, value. Totals of 40 and 500 give
        ' "40,12.5,500", and an empty group gives "0,0,0".
        Return (MSTOCK & "," & MRP & "," & SS)

    End Function

End Module
