Imports ADODB

Partial Module StockValuationReport
    Public ReportOptions As GALRAZO.ReportUDT.udtReportUDT
    Public VoucherSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
    Public InvParameterSetting As GALRAZO.ConfigurationInfo.udtInvParameterSetting
    Public StockBalance As GALRAZO.MasterService.udtStkBalance
    Public ParameterStockBalance As GALRAZO.MasterService.udtParameterStkBalance
    Public DefaultText As String
    Public CachedObject1, CachedObject2, CachedObject3, CachedObject4, CachedObject5 As Object
    Public CachedAmount As Double
    Public Const Option1 As Integer = 1
    Public Const Option2 As Integer = 2
    Public Const Option3 As Integer = 3
    Public Const Option4 As Integer = 4
    Public Const Option5 As Integer = 5
    Public Const Option800 As Integer = 800
    Public Const Option801 As Integer = 801
    Public Const Option802 As Integer = 802
    Public Const Option803 As Integer = 803
    Public Const VoucherType1 As Integer = 1
    Public Const VoucherType2 As Integer = 2
    Public Const VoucherType3 As Integer = 3
    Public Const VoucherType4 As Integer = 4
    Public Const VoucherType5 As Integer = 5
    Public Const VoucherType6 As Integer = 6
    Public Const VoucherType7 As Integer = 7
    Public Const VoucherType8 As Integer = 8
    Public Const VoucherType9 As Integer = 9
    Public Const VoucherType10 As Integer = 10
    Public Const VoucherType11 As Integer = 11
    Public Const VoucherType12 As Integer = 12
    Public Const VoucherType14 As Integer = 14
    Public Const VoucherType15 As Integer = 15
    Public Const VoucherType16 As Integer = 16
    Public Const VoucherType17 As Integer = 17
    Public Const VoucherType18 As Integer = 18
    Public Const VoucherType20 As Integer = 20
    Public Const VoucherType21 As Integer = 21
    Public Const VoucherType23 As Integer = 23
    Public Const VoucherType24 As Integer = 24
    Public Const VoucherType25 As Integer = 25
    Public Const VoucherType26 As Integer = 26
    Public Const VoucherType27 As Integer = 27
    Public Const VoucherType28 As Integer = 28
    Public Const VoucherType29 As Integer = 29
    Public Const VoucherType32 As Integer = 32
    Public Const VoucherType33 As Integer = 33
    Public Const VoucherType34 As Integer = 34
    Public Const VoucherType35 As Integer = 35
    Public Const VoucherType36 As Integer = 36
    Public Const VoucherType37 As Integer = 37
    Public Const VoucherType38 As Integer = 38
    Public Const VoucherType39 As Integer = 39
    Public Const VoucherType40 As Integer = 40
    Public Const VoucherType41 As Integer = 41
    Public Const VoucherType42 As Integer = 42
    Public Const VoucherType43 As Integer = 43
    Public Const VoucherType44 As Integer = 44
    Public Const VoucherType45 As Integer = 45
    Public Const VoucherType46 As Integer = 46
    Public Const VoucherType47 As Integer = 47
    Public Const VoucherType48 As Integer = 48
    Public Const VoucherType49 As Integer = 49
    Public Const VoucherType50 As Integer = 50
    Public Const VoucherType51 As Integer = 51
    Public Const VoucherType52 As Integer = 52
    Public Const VoucherType53 As Integer = 53
    Public Const VoucherType54 As Integer = 54
    Public Const VoucherType55 As Integer = 55
    Public Const VoucherType56 As Integer = 56
    Public Const VoucherType57 As Integer = 57
    Public Const VoucherType58 As Integer = 58
    Public Const VoucherType59 As Integer = 59
    Public Const VoucherType60 As Integer = 60
    Public Const VoucherType61 As Integer = 61
    Public Const VoucherType62 As Integer = 62
    Public Const VoucherType63 As Integer = 63
    Public Const Slot0 As Integer = 0
    Public Const Slot1 As Integer = 1
    Public Const Slot3 As Integer = 3
    Public Const Slot4 As Integer = 4
    Public Const Slot5 As Integer = 5
    Public Const Slot6 As Integer = 6
    Public Const Slot7 As Integer = 7
    Public Const Slot10 As Integer = 10
    Public Const Slot15 As Integer = 15
    Public Const ColumnCount As Integer = 16
    Public Const Slot17 As Integer = 17
    Public Const Slot18 As Integer = 18
    Public Const Slot19 As Integer = 19
    Public Const SlotCount As Integer = 20
    Public Const Slot21 As Integer = 21
    Public Const Slot22 As Integer = 22
    Public OptionLabels() As String

    ''' <summary>
    ''' Totals every item (mastertype 6, b18 = -1) under the stock group named by AccountCode.
    ''' ArrayCription carries the options: (2) location mode ONE, GROUP, SELECTED or ALL, (3)
    ''' location name, (4) report date, (5) item-name SQL expression, (8) "N" to leave out bundles,
    ''' (9) "Closing Bal." for an inclusive date.
    ''' </summary>
    Public Function GetStockValuation(AccountCode As Double, ChkFrom As Integer, ByRef ArrayCription As ArrayList) As Object
        Dim Dtp As Date
        Dim GTotDebit As Double
        Dim GTotCredit As Double
        Dim BTotDebit As Double
        Dim BTotCredit As Double
        Dim PTotalDebit As Double
        Dim PTotalCredit As Double
        Dim PPTotalDebit As Double
        Dim PPTotalCredit As Double
        Dim TQty As Double
        Dim Tempcode As Object
        Dim TempMasterName As Object
        Dim TempGrpName As Object
        Dim TempPGrpName As Object

        Dim OPStrTillDate As String
        ' A closing balance includes vouchers dated on the report date. Any other balance stops
        ' the day before.
        If ArrayCription(9) = "Closing Bal." Then
            OPStrTillDate = " dated <= " & SqlFormatter.FormatDateLiteral(CDate(ArrayCription(4)), 0, False) & ""
        Else
            OPStrTillDate = " dated < " & SqlFormatter.FormatDateLiteral(CDate(ArrayCription(4)), 0, False) & ""
        End If
        ' Dtp is set only here. When ChkFrom is not 0 it keeps its default value and is not read.
        If ChkFrom = 0 Then
            Dtp = DateAdd(DateInterval.Day, -1, CDate(ArrayCription(4)))
        End If

        GTotDebit = 0.0
        GTotCredit = 0.0
        BTotDebit = 0.0
        BTotCredit = 0.0
        PTotalDebit = 0.0
        PTotalCredit = 0.0
        PPTotalDebit = 0.0
        PPTotalCredit = 0.0
        Dim TempAmount As Double
        Dim TempPG1 As Double

        Dim vstr As String
        ' With job-work-out transfer quantities enabled, vchtype 39 is not excluded, so its
        ' quantities enter the movement totals.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            vstr = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            vstr = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        'transfer item cost for jobworkin item transfer / jobworkout item transfer 
        Dim TNTillDate As Date
        TNTillDate = CDate(ArrayCription(4))

        Dim sqlstring As String = "select " & ArrayCription(5) & " as ItemName, code,mastertype,"
        sqlstring = sqlstring + " v25 as MRP ,sum(O1.v1) as MainOpeningStock, sum(O1.v2) as AltOpeningStock, sum(O1.v3) as SubOpeningStock, sum(O1.v4) as OpeningValue,"
        sqlstring = sqlstring + " (select m.name from master1 as m where m.code= M1.parentgrp) as ParentGrp,"
        sqlstring = sqlstring + " (select m.name from master1 as m where m.code= M1.v1) as mainUnit, "
        sqlstring = sqlstring + "(select a.name from master1 as a where a.code= M1.v4) as altUnit, "
        sqlstring = sqlstring + "(select s.name from master1 as s where s.code= M1.v8) as subUnit "
        sqlstring = sqlstring + " from master1 as M1 LEFT JOIN masteropnitem as O1 On M1.code=O1.mastercode1"
        ' The trailing -1 keeps the IN list from ending in a comma or being empty.
        ' GetItemGroupCodeList must therefore return codes each followed by a comma, or nothing.
        sqlstring = sqlstring + " where (M1.mastertype=6 and M1.b18=-1 and M1.parentgrp in (" & GetItemGroupCodeList(AppGlobals.MasterData.MasterCode2Name(CLng(AccountCode))) & "-1))"

        ' This filter sits in WHERE rather than in the join condition. Items with no opening row
        ' for the chosen locations therefore drop out of the list instead of showing zero opening
        ' stock. "ALL" adds no filter.
        If ArrayCription(2) = "ONE" Then
            sqlstring = sqlstring + " and (O1.mastercode2=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & ")"
        ElseIf ArrayCription(2) = "GROUP" Then
            Dim ss As String
            ss = GetGroupCodeList(ArrayCription(4))
            sqlstring = sqlstring + " and (O1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ss & "-1))) "
        ElseIf ArrayCription(2) = "SELECTED" Then
            ' TempSelectedMC is inserted as is, so it must be a non-empty comma-separated code
            ' list. An empty one yields "in ()" and the query fails.
            sqlstring = sqlstring + " and (O1.mastercode2 in (" & ReportOptions.TempSelectedMC & ")) "
        End If
        ' ArrayCription(5) is spliced into the select list, so it must be a column or an
        ' expression over the grouped columns, such as Name, alias or printname.
        sqlstring = sqlstring + " group by  M1.Name,M1.code,M1.v25,M1.parentgrp,M1.v1,M1.v4,M1.v8,M1.mastertype,M1.alias,M1.printname"

        Dim TempDataRecorditems1 As ADODB.Recordset
        TempDataRecorditems1 = New ADODB.Recordset
        TempDataRecorditems1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring, 1)

        Do While Not TempDataRecorditems1.EOF

            Dim TempDataRecorditems As ADODB.Recordset
            Dim sqlstring1 As String
            ' "N" sums tran2 movements only. Any other value adds the masterbundle quantities and
            ' amounts through the UNION ALL and sums both halves.
            If ArrayCription(8) = "N" Then
                sqlstring1 = "select mainqty,altqty,subqty,tAmt from ("
                sqlstring1 = sqlstring1 + " select sum(v145) as mainqty, sum(v146) as altqty, sum(v147) as subqty, sum(v151) as tAmt "
                sqlstring1 = sqlstring1 + " from tran2"
                sqlstring1 = sqlstring1 + " where "
                If TempDataRecorditems1("mastertype").Value = 5 Then
                    sqlstring1 = sqlstring1 & " mastercode1 in(select code from master1 as m where m.parentgrp=" & TempDataRecorditems1("code").Value & ")"
                Else
                    sqlstring1 = sqlstring1 & " mastercode1=" & TempDataRecorditems1("code").Value & ""
                End If
                ' AND binds tighter than OR here. A voucher is excluded if any of its rows has
                ' both a listed adjrectype and a listed vchtype, or if it belongs to one of the
                ' listed series. Only trantype 1 rows are summed.
                sqlstring1 = sqlstring1 & " and " & vstr & " and vchcode not in(select vchcode from tran2  where adjrectype in(25,8,10) and vchtype in(9,2,3,10)or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and " & OPStrTillDate & ""
                If ArrayCription(2) = "ONE" Then
                    sqlstring1 = sqlstring1 & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & ""
                ElseIf ArrayCription(2) = "GROUP" Then
                    Dim ss As String
                    ss = GetGroupCodeList(ArrayCription(4))
                    sqlstring1 = sqlstring1 + " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ss & "-1)) "
                ElseIf ArrayCription(2) = "SELECTED" Then
                    sqlstring1 = sqlstring1 + " and mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
                End If
                sqlstring1 = sqlstring1 & ") as v"
            Else
                sqlstring1 = "select sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1) as subqty,sum(tAmt1) as tAmt from ("
                sqlstring1 = sqlstring1 + " select sum(v145) as mainqty1, sum(v146) as altqty1, sum(v147) as subqty1, sum(v151) as tAmt1"
                sqlstring1 = sqlstring1 + " from tran2"
                sqlstring1 = sqlstring1 + " where "

                If TempDataRecorditems1("mastertype").Value = 5 Then
                    sqlstring1 = sqlstring1 & " mastercode1 in(select code from master1 as m where m.parentgrp=" & TempDataRecorditems1("code").Value & ")"
                Else
                    sqlstring1 = sqlstring1 & " mastercode1=" & TempDataRecorditems1("code").Value & ""
                End If
                sqlstring1 = sqlstring1 & " and " & vstr & " and vchcode not in(select vchcode from tran2  where adjrectype in(25,8,10) and vchtype in(9,2,3,10)or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and " & OPStrTillDate & ""
                If ArrayCription(2) = "ONE" Then
                    sqlstring1 = sqlstring1 & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & ""
                ElseIf ArrayCription(2) = "GROUP" Then
                    Dim ss As String
                    ss = GetGroupCodeList(ArrayCription(4))
                    sqlstring1 = sqlstring1 + " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ss & "-1)) "
                ElseIf ArrayCription(2) = "SELECTED" Then
                    sqlstring1 = sqlstring1 + " and mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
                End If
                sqlstring1 = sqlstring1 + " union all "
                sqlstring1 = sqlstring1 + " select sum(mainqty) as mainqty1, sum(altqty) as altqty1, sum(subqty) as subqty1, sum(GrdTag_GrdAmount) as tAmt1"
                sqlstring1 = sqlstring1 + " from masterbundle"
                sqlstring1 = sqlstring1 + " where "

                If TempDataRecorditems1("mastertype").Value = 5 Then
                    sqlstring1 = sqlstring1 & " griditemcode in(select code from master1 as m where m.parentgrp=" & TempDataRecorditems1("code").Value & ")"
                Else
                    sqlstring1 = sqlstring1 & " griditemcode=" & TempDataRecorditems1("code").Value & ""
                End If
                ' The bundle half applies the same voucher exclusions and date bound but no
                ' trantype filter. Here griditemcode and mccode take the place of mastercode1 and
                ' mastercode2.
                sqlstring1 = sqlstring1 & " and " & vstr & " and vchcode not in(select vchcode from tran2  where adjrectype in(25,8,10) and vchtype in(9,2,3,10)or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and " & OPStrTillDate & ""
                If ArrayCription(2) = "ONE" Then
                    sqlstring1 = sqlstring1 & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & ""
                ElseIf ArrayCription(2) = "GROUP" Then
                    Dim ss As String
                    ss = GetGroupCodeList(ArrayCription(4))
                    sqlstring1 = sqlstring1 + " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" + ss & "-1)) "
                ElseIf ArrayCription(2) = "SELECTED" Then
                    sqlstring1 = sqlstring1 + " and mccode in (" & ReportOptions.TempSelectedMC & ") "
                End If
                sqlstring1 = sqlstring1 + ") v "
            End If

            TempDataRecorditems = New ADODB.Recordset
            TempDataRecorditems = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring1, 1)
            ' Each query above aggregates without GROUP BY, so it returns exactly one row,
            ' possibly all nulls. The body therefore runs once per item.
            Do While Not TempDataRecorditems.EOF
                'stock no bundle
                TempPG1 = 0.0
                If Not IsDBNull(TempDataRecorditems.Fields("mainqty").Value) Then
                    TQty = FormatQuantity(TempDataRecorditems.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                Else
                    TQty = 0
                End If

                Dim D1, D2, TB As Double
                Dim CC As Double
                If Not IsDBNull(TempDataRecorditems1.Fields("MainOpeningStock").Value) Then
                    D1 = TempDataRecorditems1.Fields("MainOpeningStock").Value
                Else
                    D1 = 0
                End If

                If Not IsDBNull(TempDataRecorditems1.Fields("OpeningValue").Value) Then
                    D2 = TempDataRecorditems1.Fields("OpeningValue").Value
                Else
                    D2 = 0
                End If

                If Not IsDBNull(TempDataRecorditems.Fields("tAmt").Value) Then
                    TempAmount = NumberToWords.FormatAmount(TempDataRecorditems.Fields("tAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    TempAmount = 0
                End If

                ' Example: an opening of 10 units worth 500 plus movements of 5 units worth 300
                ' gives TB 15, CC 800 and a rate of 53.33. A TB of 0 yields Infinity or NaN, not
                ' an error.
                TB = D1 + TQty
                CC = TempAmount + D2
                TempPG1 = CC / TB
                ' Only a negative rate is made positive and rounded to ItemPriceDecimal. A
                ' positive rate stays unrounded.
                If TempPG1 < 0 Then
                    TempPG1 = NumberToWords.FormatAmount(TempPG1 * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If

                Dim SqlstrBundle As String
                SqlstrBundle = ""
                SqlstrBundle = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                If ArrayCription(2) = "ONE" Then
                    SqlstrBundle = SqlstrBundle & " and code=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & " "
                ElseIf ArrayCription(2) = "ALL" Then
                    SqlstrBundle = SqlstrBundle & " "
                ElseIf ArrayCription(2) = "GROUP" Then
                    SqlstrBundle = SqlstrBundle & " and code in (" & GetGroupCodeList(ArrayCription(4)) & "- 1 ) "
                ElseIf ArrayCription(2) = "SELECTED" Then
                    SqlstrBundle = SqlstrBundle & " and code in (" & ReportOptions.TempSelectedMC & ") "
                End If
                Dim TempBdlName2 As ADODB.Recordset
                TempBdlName2 = New ADODB.Recordset
                TempBdlName2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlstrBundle, 1)
                Dim amtB1 As Double
                Dim ItmB1 As Double
                Dim prvCode As Long
                prvCode = -1
                ' ADO reports RecordCount as -1 when the cursor cannot count rows. In that case
                ' this block is skipped and CC keeps the opening-plus-movement value.
                If TempBdlName2.RecordCount > 0 Then

                    Do While Not TempBdlName2.EOF
                        ' ChkFrom 0 costs bundles as of the day before the report date. Any other
                        ' value costs them as of the date itself.
                        If ChkFrom = 0 Then
                            amtB1 = AppGlobals.MasterData.ItemCostingValue(TempDataRecorditems1("code").Value, TempBdlName2("code").Value, Dtp)
                        Else
                            amtB1 = AppGlobals.MasterData.ItemCostingValue(TempDataRecorditems1("code").Value, TempBdlName2("code").Value, TNTillDate)
                        End If

                        ' prvCode is reset to -1 for every movement row, so the first bundle
                        ' location starts a fresh sum and each later one adds to it. With
                        ' locations costing 120 and 80, the item's value becomes 200.
                        If prvCode <> TempDataRecorditems1("code").Value Then
                            ItmB1 = amtB1
                        Else
                            ItmB1 = ItmB1 + amtB1
                        End If
                        ' Whenever at least one bundle location exists, this replaces the
                        ' opening-plus-movement value with the summed costing value. The quantity
                        ' TB is kept.
                        CC = ItmB1
                        prvCode = TempDataRecorditems1("code").Value
                        TempBdlName2.MoveNext()
                    Loop
                End If
                TempPG1 = CC / TB
                If TempPG1 < 0 Then
                    TempPG1 = NumberToWords.FormatAmount(TempPG1 * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If
                ' BTotCredit only flags the first item. Since GTotDebit stays 0, BTotDebit ends as
                ' the sum of TB over all items.
                If BTotCredit = 0 Then
                    BTotDebit = GTotDebit + TB
                    BTotCredit = 1
                Else
                    PTotalDebit = BTotDebit + TB
                    BTotDebit = PTotalDebit
                End If
                ' PPTotalDebit flags the first item in the same way. From the second item on, each
                ' partial total is rounded to CurrencyDecimalPlace before the next value is added.
                If PPTotalDebit = 0 Then
                    PTotalCredit = GTotCredit + CC
                    PPTotalDebit = 1
                Else
                    PPTotalCredit = PTotalCredit + CC
                    PTotalCredit = NumberToWords.FormatAmount(PPTotalCredit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                TempDataRecorditems.MoveNext()
            Loop
            TempDataRecorditems1.MoveNext()
        Loop
        Tempcode = PTotalCredit '' STOCK IN VALUE
        ' With no items, both totals are 0 and the rate is 0/0, which gives NaN rather than an
        ' error.
        TempMasterName = PTotalCredit / BTotDebit '' RATE
        TempGrpName = BTotDebit '' STOCK IN Qty
        ' Returned as "quantity,rate,value". Each number is converted using the current culture,
        ' so a comma decimal separator adds extra commas to the text.
        TempPGrpName = TempGrpName & "," & TempMasterName & "," & Tempcode
        Return TempPGrpName
    End Function

End Module
