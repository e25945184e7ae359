' Computes the total closing stock value of a set of items over a date range and returns it as a
' formatted amount. One SQL query reads each item's opening quantity and value from masteropnitem
' and its net movement in the period from tran2, limited to the mastercode2 scope chosen in
' filters(3). A loop then values each item's closing quantity by the method in valuationMethod and
' adds it to a running total. With a non-zero itemCode only that item is read; otherwise
' filters(0) picks the items. AppGlobals supplies the decimal places, the selected-code lists, the
' query runner and an abort flag that only the single-item loop checks.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Module StockValuationReport
    ''' <summary>
    ''' filters is read by position: 0 is the item scope, 1 the group name for item GROUP, 2 the
    ''' name for item ONE or CATEGORY, 3 the mastercode2 scope, 4 the name given to GetParent_2 for
    ''' GROUP, and 5 the name for ONE. The result is whatever NumberToWords.FormatAmount returns for
    ''' the total. If the abort flag stops the single-item loop, the result is Nothing.
    ''' </summary>
    Function ComputeItemValuation(ByVal fromDate As String, ByVal toDate As String, ByVal valuationMethod As Integer, ByRef filters As System.Collections.ArrayList, Optional ByVal itemCode As Long = 0) As Object
        Dim stItem As String = ""
        stItem = getItems(fromDate, toDate)
        Dim stDated, stDated1 As String
        ' The period is half-open. A row dated on fromDate counts, but a row dated exactly on
        ' toDate does not. The text from FormatDateLiteral is pasted into every tran2 filter built
        ' below. The masteropnitem rows get no date filter at all.
        stDated = "dated >= " & SqlFormatter.FormatDateLiteral(fromDate, 0, False) & ""
        stDated1 = "dated < " & SqlFormatter.FormatDateLiteral(toDate, 0, False) & ""
        Dim arr(15) As String
        Dim qty, valueadded, amt, totalQty, totalAmt, row, value, amtvalue, avgrate As Double
        totalQty = 0
        qty = 0
        valueadded = 0
        row = 0
        value = 0
        totalAmt = 0
        amt = 0
        amtvalue = 0

        Dim selectedvalutype As Integer = valuationMethod

        Dim vchtypestring As String
        ' Both lists are used as a NOT IN filter on tran2.vchtype and differ only in 39. Rows with
        ' vchtype 39 count toward movement when the job-work transfer setting is on and are left
        ' out when it is off.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            vchtypestring = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            vchtypestring = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        Dim godownCond As String = ""
        ' godownCond holds an " in (...)" tail that is appended straight after "mastercode2" in
        ' the GROUP and SELECTED subqueries. For ALL and ONE it stays empty: ALL adds no
        ' mastercode2 test, and ONE compares mastercode2 with a single code instead.
        If filters(3) = "GROUP" Then
            ' "-1" is appended directly after the text GetParent_2 returns. The IN list therefore
            ' reads as a list of codes only when that text is empty or ends with a comma. An empty
            ' result leaves just "in (-1)".
            godownCond = " in (select code from master1 where mastertype=11 and parentgrp in (" & GetParent_2(filters(4)) & "-1)) "
        ElseIf filters(3) = "SELECTED" Then
            ' TempSelectedMC is inserted without change. It must already be a non-empty,
            ' comma-separated list of codes, or the IN clause will not parse.
            godownCond = " in (" & AppGlobals.TempSelectedMC & ") "
        End If

        Dim mainqty As Double
        Dim pint As Double
        Dim advtotal As Object

        ' Two near-identical paths follow. This one reads only the master1 row whose code equals
        ' itemCode and checks the abort flag on each row. The Else path reads the items chosen by
        ' filters(0) and has no abort check.
        If itemCode <> 0 Then
            Dim pstrQuery As String
            pstrQuery = "select   code,"
            ' The opening and movement columns read in the loop are built when filters(3) is
            ' ALL, ONE, GROUP or SELECTED.
            If filters(3) = "ALL" Then
                ' Each opening column is a correlated sum over the item's masteropnitem rows. When
                ' no row matches, the sum is NULL, and the loop turns that into 0.
                pstrQuery = pstrQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
            ElseIf filters(3) = "ONE" Then
                ' MasterName2Code is called again for each column with the same filters(5) name
                ' and type 11, so all four sums use one mastercode2 code.
                pstrQuery = pstrQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & ") as MainOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & ") as AltOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & ") as SubOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & ") as OpeningValue ,"
            ElseIf filters(3) = "GROUP" Or filters(3) = "SELECTED" Then
                pstrQuery = pstrQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2" & godownCond & ") as MainOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2" & godownCond & ") as AltOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2" & godownCond & ") as SubOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2" & godownCond & ") as OpeningValue ,"
            End If
            pstrQuery = pstrQuery & " v25 as MRP ,  "
            pstrQuery = pstrQuery & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
            If filters(3) = "ALL" Then
                ' Every movement column uses the same row filter. The vchtype must be outside
                ' vchtypestring, type must not be 4 and rectype must not be 16, and the date must
                ' fall inside the period. The row's voucher must also not be one that has any row
                ' with adjrectype 25 or 8 and vchtype 9 or 2. That last test drops every row of
                ' such a voucher, not only the matching row.
                pstrQuery = pstrQuery & "(select sum(main.v145) from tran2 as main where main." & vchtypestring & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and main.mastercode1=master1.code and main." & stDated & " and main." & stDated1 & " group by main.mastercode1)  as mainqty, "
                pstrQuery = pstrQuery & "(select sum(alt.v146) from tran2 as alt where alt." & vchtypestring & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.mastercode1=master1.code and alt." & stDated & " and alt." & stDated1 & " group by alt.mastercode1)  as altqty, "
                pstrQuery = pstrQuery & "(select sum(sub.v147) from tran2 as sub where sub." & vchtypestring & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.mastercode1=master1.code and sub." & stDated & " and sub." & stDated1 & " group by sub.mastercode1)  as subqty,"
                pstrQuery = pstrQuery & "(select sum(Amt.v151) from tran2 as Amt where Amt." & vchtypestring & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and Amt.mastercode1=master1.code and Amt." & stDated & " and Amt." & stDated1 & " group by Amt.mastercode1)  as tAmt,"
            ElseIf filters(3) = "ONE" Then
                ' This is the same movement filter as ALL, narrowed to one mastercode2 code. Each
                ' column's SQL is split over two concatenations, so its date test, group by and
                ' alias are added on the following line.
                pstrQuery = pstrQuery & " (select sum(main.v145) from tran2 as main where main." & vchtypestring & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  main.mastercode1=master1.code and main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                pstrQuery = pstrQuery & " and main." & stDated & " and main." & stDated1 & " group by main.mastercode1) as mainqty, "
                pstrQuery = pstrQuery & " (select sum(alt.v146) from tran2 as alt where alt." & vchtypestring & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.mastercode1=master1.code and alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                pstrQuery = pstrQuery & " and alt." & stDated & " and alt." & stDated1 & " group by alt.mastercode1) as altqty, "
                pstrQuery = pstrQuery & " (select sum(sub.v147) from tran2 as sub where sub." & vchtypestring & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.mastercode1=master1.code and sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                pstrQuery = pstrQuery & " and sub." & stDated & " and sub." & stDated1 & " group by sub.mastercode1) as subqty, "
                pstrQuery = pstrQuery & " (select sum(Amt.v151) from tran2 as Amt where Amt." & vchtypestring & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and Amt.mastercode1=master1.code and Amt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                pstrQuery = pstrQuery & " and Amt." & stDated & " and Amt." & stDated1 & " group by Amt.mastercode1) as tAmt, "
            ElseIf filters(3) = "GROUP" Or filters(3) = "SELECTED" Then
                ' godownCond was set for exactly GROUP and SELECTED above, so here mastercode2 is
                ' always followed by its IN list before the date test is added.
                pstrQuery = pstrQuery & " (select sum(main.v145) from tran2 as main where main." & vchtypestring & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  main.mastercode1=master1.code and main.mastercode2" & godownCond
                pstrQuery = pstrQuery & " and main." & stDated & " and main." & stDated1 & " group by main.mastercode1) as mainqty, "
                pstrQuery = pstrQuery & " (select sum(alt.v146) from tran2 as alt where alt." & vchtypestring & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.mastercode1=master1.code and alt.mastercode2" & godownCond
                pstrQuery = pstrQuery & " and alt." & stDated & " and alt." & stDated1 & " group by alt.mastercode1) as altqty, "
                pstrQuery = pstrQuery & " (select sum(sub.v147) from tran2 as sub where sub." & vchtypestring & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.mastercode1=master1.code and sub.mastercode2" & godownCond
                pstrQuery = pstrQuery & " and sub." & stDated & " and sub." & stDated1 & " group by sub.mastercode1) as subqty, "
                pstrQuery = pstrQuery & " (select sum(Amt.v151) from tran2 as Amt where Amt." & vchtypestring & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and Amt.mastercode1=master1.code and Amt.mastercode2" & godownCond
                pstrQuery = pstrQuery & " and Amt." & stDated & " and Amt." & stDated1 & " group by Amt.mastercode1) as tAmt, "
            End If
            pstrQuery = pstrQuery & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
            pstrQuery = pstrQuery & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
            pstrQuery = pstrQuery & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
            ' Only master1 is read at the top level. Every other figure is a correlated subquery
            ' on master1.code, so each returned row is one item.
            pstrQuery = pstrQuery & " from master1  "
            ' Both paths read only master1 rows with mastertype 6 and b18 equal to -1.
            pstrQuery = pstrQuery & " where mastertype=6 and b18=-1"
            ' itemCode is a Long, so it is concatenated as a plain number. The loop runs once for
            ' each row with that code. With no row, the total stays 0.
            pstrQuery = pstrQuery & " and code =" & itemCode & ""
            pstrQuery = pstrQuery & " order by name"
            Dim mRS As Recordset = New Recordset
            mRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(pstrQuery, 1)
            Dim strOldCategory As String
            strOldCategory = ""
            While Not mRS.EOF
                ' Exit Function runs before the function's result has been assigned, so the Object
                ' result is Nothing. Callers of this path must allow for Nothing as well as an
                ' amount.
                If AppGlobals.reportAbort = True Then Exit Function
                avgrate = 0

                If Not IsDBNull(mRS.Fields("mainqty").Value) Then
                    ' Only the main-unit movement, the v145 sum, feeds the closing quantity. It
                    ' passes through ConvDouble at QtyDecimal places. The alt and sub sums in the
                    ' row play no part in the value.
                    mainqty = CDbl(ConvDouble(mRS.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                Else
                    mainqty = 0
                End If

                Dim pint1 As Double
                If Not IsDBNull(mRS.Fields("MainOpeningStock").Value) Then
                    pint1 = CDbl(mRS.Fields("MainOpeningStock").Value)
                Else
                    pint1 = 0
                End If

                Dim pdblOPStockValue As Double
                If Not IsDBNull(mRS.Fields("OpeningValue").Value) Then
                    pdblOPStockValue = CDbl(mRS.Fields("OpeningValue").Value)
                Else
                    pdblOPStockValue = 0
                End If

                Dim tAmt As Double
                If Not IsDBNull(mRS.Fields("tAmt").Value) Then
                    ' The movement amount goes through FormatAmount at CurrencyDecimalPlace and
                    ' back through CDbl. The opening value is used exactly as stored.
                    tAmt = CDbl(NumberToWords.FormatAmount(CDbl(mRS.Fields("tAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                Else
                    tAmt = 0
                End If

                Dim cdblOPStock, cdblStockValue As Double
                ' The closing quantity is the opening main quantity plus the net period movement.
                ' For example, 10 opening units and movements summing to -4 give 6. The starting
                ' value, which valuation method 11 keeps, is the movement amount plus the opening
                ' value.
                cdblOPStock = pint1 + mainqty
                cdblStockValue = tAmt + pdblOPStockValue
                ' Average rate is closing value over closing quantity. Example: opening 10 qty
                ' worth 500 plus 5 qty worth 300 gives 800 / 15 = 53.33. A closing quantity of 0
                ' yields NaN or Infinity, not an exception.
                avgrate = cdblStockValue / cdblOPStock
                ' Only a negative rate is sign-flipped and passed through FormatAmount at
                ' ItemPriceDecimal. A positive rate, and a NaN or Infinity from a zero quantity,
                ' is left as computed.
                If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)

                ' Method 11 keeps the starting value computed above. Methods 1, 5, 2, 0 and 3 each
                ' replace it with their own computation. Any other method number matches no branch
                ' and also keeps the starting value.
                If selectedvalutype <> 11 Then
                    Dim tranStr As String = ""
                    If selectedvalutype = 1 Then
                        ' Method 1 takes its rate from one tran2 row with vchtype 2 in the period
                        ' and in the mastercode2 scope; unlike the main query, this filter has no
                        ' rectype test. "top 1" with "order by dated desc" picks the latest-dated
                        ' row, so the loop below runs at most once. When several rows share that
                        ' date, the database may return any of them.
                        tranStr = "select top 1 v145,v146,v147,v151 from tran2 where " & vchtypestring & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & mRS.Fields("code").Value & " and vchtype=2 and " & stDated & " and " & stDated1 & " "
                        If filters(3) = "ONE" Then
                            ' For ONE, this query matches mastercode2 against the name or the
                            ' alias in filters(5) rather than going through MasterName2Code.
                            ' Single quotes are doubled so the name stays inside the SQL string
                            ' literal.
                            tranStr = tranStr & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(filters(5)), "'", "''") & "' or alias='" & Replace(CStr(filters(5)), "'", "''") & "') ) "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetParent_2(filters(4)) & "-1)) "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & ""
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        ' The order by must come after all the where conditions, which is why it
                        ' is appended only once the scope test has been added.
                        tranStr = tranStr & " order by dated desc "
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                If IsDBNull(VRS.Fields("v145").Value) = False Then
                                    ' The rate is the row's amount divided by its quantity, so 600
                                    ' over 10 gives 60. A null v145 leaves the earlier rate in
                                    ' place. A null v151 with a non-null v145 makes CDbl throw. A
                                    ' v145 of 0 makes the rate Infinity or NaN, which is not 0 and
                                    ' so is multiplied into the value below.
                                    avgrate = CDbl(VRS.Fields("v151").Value) / CDbl(VRS.Fields("v145").Value)
                                End If
                                VRS.MoveNext()
                            End While
                        End If
                        ' If no row matched or v145 was null, avgrate still holds the average rate
                        ' computed earlier, made positive if it was negative. The value then
                        ' becomes quantity times that rate; a closing quantity of 0 is worth 0. Only a
                        ' zero rate falls back to the opening value alone.
                        If cdblOPStock = 0 Then
                            cdblStockValue = 0
                        ElseIf avgrate <> 0 Then
                            cdblStockValue = cdblOPStock * avgrate
                        Else
                            cdblStockValue = pdblOPStockValue
                        End If
                        ' The rate is recomputed from the final value. When the closing quantity
                        ' is 0, this is 0/0 and gives NaN, which the sign check below leaves
                        ' unchanged.
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                    ElseIf selectedvalutype = 5 Then
                        ' Method 5 values the closing quantity at the item's own v31 field, so 15
                        ' units with a v31 of 40 give 600. If the master1 row is not found, the
                        ' value stays at the movement amount plus the opening value.
                        tranStr = "select v31 from master1 where code=" & mRS.Fields("code").Value & " "
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                ' Option Strict Off lets the field's Object value be multiplied by
                                ' a Double through late binding. The loop runs once for each
                                ' master1 row with that code, and the last row wins.
                                cdblStockValue = VRS.Fields("v31").Value * cdblOPStock
                                VRS.MoveNext()
                            End While
                        End If
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                    ElseIf selectedvalutype = 2 Then
                        ' Method 2 mirrors method 1 but uses vchtype 9 instead of 2. The latest
                        ' such row in the period and scope supplies the rate. Then the same
                        ' zero-quantity and zero-rate fallback as method 1 applies.
                        tranStr = "select top 1 v145,v146,v147,v151 from tran2 where " & vchtypestring & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & mRS.Fields("code").Value & " and vchtype=9 and " & stDated & " and " & stDated1 & "  "
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(filters(5)), "'", "''") & "' or alias='" & Replace(CStr(filters(5)), "'", "''") & "') ) "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetParent_2(filters(4)) & "-1)) "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & ""
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        tranStr = tranStr & " order by dated desc "
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                If Not IsDBNull(VRS.Fields("v145").Value) Then

                                    ' The quantity's sign is flipped before the division, so a row
                                    ' with v145 of -10 and v151 of 600 gives a rate of 60. A
                                    ' positive v145 gives a negative rate, and therefore a
                                    ' negative stock value below. Only the recomputed rate is made
                                    ' positive afterwards; the value is not.
                                    avgrate = CDbl(VRS.Fields("v151").Value) / CDbl(VRS.Fields("v145").Value * -1)

                                End If
                                VRS.MoveNext()
                            End While
                        End If
                        ' A zero closing quantity is worth 0. A non-zero rate, including one left
                        ' over when no row matched, is multiplied by the closing quantity. A zero
                        ' rate falls back to the opening value alone.
                        If cdblOPStock = 0 Then
                            cdblStockValue = 0
                        ElseIf avgrate <> 0 Then
                            cdblStockValue = cdblOPStock * avgrate
                        Else
                            cdblStockValue = pdblOPStockValue
                        End If
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)

                    ElseIf selectedvalutype = 0 Then
                        ' Method 0 values the closing quantity from the highest vchcode downward.
                        ' Opening rows and vchtype 2 tran2 rows from the period are merged into
                        ' one list of quantity (v1) and amount (v4) pairs. Opening rows are given
                        ' vchcode 0, so they sort after every row with a positive vchcode.
                        tranStr = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & mRS.Fields("code").Value & ""
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(filters(5)), "'", "''") & "' or alias='" & Replace(CStr(filters(5)), "'", "''") & "') ) "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetParent_2(filters(4)) & "-1)) "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & ""
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        tranStr = tranStr & "   union all"
                        ' The tran2 half of this union tests only rectype not 16, vchtype 2, the
                        ' item and the period. It does not use vchtypestring, the type test or the
                        ' voucher exclusion that were used to compute the closing quantity.
                        tranStr = tranStr & " select  v145,v151,vchcode from tran2 where rectype<>16 and mastercode1=" & mRS.Fields("code").Value & " and vchtype=2 and " & stDated & " and " & stDated1 & ""
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(filters(5)), "'", "''") & "' or alias='" & Replace(CStr(filters(5)), "'", "''") & "') ) "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetParent_2(filters(4)) & "-1)) "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & ""
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        ' The union is wrapped as the derived table v so that one order by covers
                        ' both halves. Rows with equal vchcode come back in no fixed order.
                        tranStr = tranStr & "   ) as v order by vchcode desc"
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        Dim openingstock, newOP As Double
                        openingstock = 0
                        ' newOP is the closing quantity still left to value, and openingstock is
                        ' the value taken so far. If the closing quantity is 0 or less, the first
                        ' row goes straight to the pro-rata step, adds v4/v1 times that quantity
                        ' and sets newOP to 0.
                        newOP = cdblOPStock

                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                ' Whole rows are taken while some quantity still remains after
                                ' them. The row that uses up the rest is taken pro rata at its own
                                ' rate. For example, closing 15 over rows (10, 600), (8, 400) and
                                ' (5, 200) takes 600, then 400/8*5 = 250, then 200/5*0 = 0. That
                                ' gives 850, a rate of 56.67.
                                If newOP - CDbl(VRS.Fields("v1").Value) > 0 Then
                                    newOP = newOP - CDbl(VRS.Fields("v1").Value)
                                    openingstock = openingstock + CDbl(VRS.Fields("v4").Value)
                                Else
                                    ' Once newOP is 0, each later row with a non-zero v1 adds 0. A
                                    ' v1 of 0 reaching this step divides by zero, and the NaN or
                                    ' Infinity carries into the value. A null v1 or v4 makes CDbl
                                    ' throw.
                                    openingstock = openingstock + CDbl(VRS.Fields("v4").Value) / CDbl(VRS.Fields("v1").Value) * newOP
                                    newOP = 0
                                End If
                                VRS.MoveNext()
                            End While
                        End If
                        ' If the union returns no rows, the value is 0 rather than the starting
                        ' value.
                        cdblStockValue = openingstock
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                    ElseIf selectedvalutype = 3 Then
                        ' Method 3 keeps a running average. It lists master1 rows with mastertype
                        ' 11 and b1 equal to -1 in the filters(3) scope. For each one, it replays
                        ' that code's opening rows and period rows for the item in order. ALL adds
                        ' no condition, so every such row is used.
                        tranStr = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and code=" & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & " "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & " and parentgrp in (" & GetParent_2(filters(4)) & "- 1 ) "
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & " and code in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        Dim OpQty, StockValue, ActualOPStock As Double
                        Dim BatchopeningReturn As Long
                        ' OpQty and StockValue are reset for each item but not for each
                        ' mastercode2 code. The running quantity and value therefore carry from
                        ' one code's rows into the next code's.
                        StockValue = 0
                        OpQty = 0
                        ActualOPStock = 0
                        BatchopeningReturn = -1
                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                Dim TranStr1 As String
                                ' Opening rows get 0 for vchcode, vchtype, dated and SrNo so their
                                ' columns line up with the tran2 half of the union. They have no
                                ' date filter.
                                TranStr1 = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated,0 as SrNo from masteropnitem where mastercode2 = " & VRS.Fields("code").Value & " and mastercode1=" & mRS.Fields("code").Value & " "
                                TranStr1 = TranStr1 & " union all "
                                ' The tran2 half tests type not 4, vchtypestring, the item, the
                                ' code and the period. It does not use the rectype test or the
                                ' voucher exclusion.
                                TranStr1 = TranStr1 & "  select  v145,v151,vchcode,vchtype,dated,SrNo from tran2 where type<>4 and mastercode2 = " & VRS.Fields("code").Value & " and " & vchtypestring & " and mastercode1=" & mRS.Fields("code").Value & "  and " & stDated & " and " & stDated1 & " "
                                ' Rows are replayed by date, then vchtype, then vchcode. Opening
                                ' rows carry 0 in all three sort columns.
                                TranStr1 = TranStr1 & "  order by dated,vchtype,vchcode  "
                                Dim VRS1 As Recordset = New Recordset
                                VRS1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(TranStr1, 1)
                                While Not VRS1.EOF
                                    ' A negative quantity takes stock out at the running average,
                                    ' and the row's own amount is ignored. For example, 10 units
                                    ' worth 500 followed by -4 leave 6 units worth 500/10*6 = 300.
                                    If VRS1.Fields("v1").Value < 0 Then
                                        ActualOPStock = OpQty + VRS1.Fields("v1").Value
                                        ' If the outflow is larger than the stock on hand, the
                                        ' remainder is made positive. For example, 5 units worth
                                        ' 250 followed by -8 give 250/5*3 = 150, while OpQty
                                        ' becomes -3. An outflow while OpQty is 0 divides by zero
                                        ' and yields NaN or Infinity.
                                        If ActualOPStock < 0 Then ActualOPStock = ActualOPStock * -1
                                        StockValue = StockValue / OpQty * ActualOPStock
                                        OpQty = OpQty + VRS1.Fields("v1").Value
                                        cdblStockValue = StockValue
                                    Else
                                        ' A quantity of zero or more adds both its quantity and
                                        ' its amount to the running totals.
                                        OpQty = OpQty + VRS1.Fields("v1").Value
                                        StockValue = StockValue + VRS1.Fields("v4").Value
                                        cdblStockValue = StockValue
                                    End If
                                    VRS1.MoveNext()
                                End While
                                VRS.MoveNext()
                            End While
                        End If
                        ' If no code or row was found, cdblStockValue still holds the movement
                        ' amount plus the opening value from before the method branches. Otherwise
                        ' it holds the running value after the last row of the last code.
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)

                    End If
                End If
                ' valueadded sums the closing quantities of all items. qty keeps its initial 0
                ' throughout, so the first item adds just its closing quantity.
                If row = 0 Then
                    valueadded = qty + cdblOPStock
                    row = 1
                Else
                    value = valueadded + cdblOPStock
                    valueadded = value
                End If

                ' totalAmt sums the item values. The first item's value is stored as it is. Each
                ' later sum goes through FormatAmount at CurrencyDecimalPlace and is converted
                ' back to Double under Option Strict Off.
                If amt = 0 Then
                    totalAmt = qty + cdblStockValue
                    amt = 1
                Else
                    amtvalue = totalAmt + cdblStockValue
                    totalAmt = NumberToWords.FormatAmount(amtvalue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                mRS.MoveNext()
            End While
            ' If no item was read, totalAmt is still 0 and the result is FormatAmount of 0.
            advtotal = NumberToWords.FormatAmount(totalAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            ComputeItemValuation = advtotal
        Else

            ' From here the query is built exactly as in the single-item path, except that the
            ' final item condition comes from filters(0) instead of itemCode.
            Dim pstrQuery As String
            pstrQuery = "select   code,"
            ' The opening and movement columns read in the loop exist for filters(3) ALL, ONE,
            ' GROUP or SELECTED.
            If filters(3) = "ALL" Then
                pstrQuery = pstrQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
            ElseIf filters(3) = "ONE" Then
                pstrQuery = pstrQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & ") as MainOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & ") as AltOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & ") as SubOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & ") as OpeningValue ,"
            ElseIf filters(3) = "GROUP" Or filters(3) = "SELECTED" Then
                pstrQuery = pstrQuery & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2" & godownCond & ") as MainOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2" & godownCond & ") as AltOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2" & godownCond & ") as SubOpeningStock ,"
                pstrQuery = pstrQuery & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2" & godownCond & ") as OpeningValue ,"
            End If
            pstrQuery = pstrQuery & " v25 as MRP ,  "
            pstrQuery = pstrQuery & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
            If filters(3) = "ALL" Then
                pstrQuery = pstrQuery & "(select sum(main.v145) from tran2 as main where main." & vchtypestring & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and main.mastercode1=master1.code and main." & stDated & " and main." & stDated1 & " group by main.mastercode1)  as mainqty, "
                pstrQuery = pstrQuery & "(select sum(alt.v146) from tran2 as alt where alt." & vchtypestring & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.mastercode1=master1.code and alt." & stDated & " and alt." & stDated1 & " group by alt.mastercode1)  as altqty, "
                pstrQuery = pstrQuery & "(select sum(sub.v147) from tran2 as sub where sub." & vchtypestring & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.mastercode1=master1.code and sub." & stDated & " and sub." & stDated1 & " group by sub.mastercode1)  as subqty,"
                pstrQuery = pstrQuery & "(select sum(Amt.v151) from tran2 as Amt where Amt." & vchtypestring & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and Amt.mastercode1=master1.code and Amt." & stDated & " and Amt." & stDated1 & " group by Amt.mastercode1)  as tAmt,"
            ElseIf filters(3) = "ONE" Then
                pstrQuery = pstrQuery & " (select sum(main.v145) from tran2 as main where main." & vchtypestring & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  main.mastercode1=master1.code and main.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                pstrQuery = pstrQuery & " and main." & stDated & " and main." & stDated1 & " group by main.mastercode1) as mainqty, "
                pstrQuery = pstrQuery & " (select sum(alt.v146) from tran2 as alt where alt." & vchtypestring & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.mastercode1=master1.code and alt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                pstrQuery = pstrQuery & " and alt." & stDated & " and alt." & stDated1 & " group by alt.mastercode1) as altqty, "
                pstrQuery = pstrQuery & " (select sum(sub.v147) from tran2 as sub where sub." & vchtypestring & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.mastercode1=master1.code and sub.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                pstrQuery = pstrQuery & " and sub." & stDated & " and sub." & stDated1 & " group by sub.mastercode1) as subqty, "
                pstrQuery = pstrQuery & " (select sum(Amt.v151) from tran2 as Amt where Amt." & vchtypestring & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and Amt.mastercode1=master1.code and Amt.mastercode2 = " & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                pstrQuery = pstrQuery & " and Amt." & stDated & " and Amt." & stDated1 & " group by Amt.mastercode1) as tAmt, "
            ElseIf filters(3) = "GROUP" Or filters(3) = "SELECTED" Then
                pstrQuery = pstrQuery & " (select sum(main.v145) from tran2 as main where main." & vchtypestring & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  main.mastercode1=master1.code and main.mastercode2" & godownCond
                pstrQuery = pstrQuery & " and main." & stDated & " and main." & stDated1 & " group by main.mastercode1) as mainqty, "
                pstrQuery = pstrQuery & " (select sum(alt.v146) from tran2 as alt where alt." & vchtypestring & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.mastercode1=master1.code and alt.mastercode2" & godownCond
                pstrQuery = pstrQuery & " and alt." & stDated & " and alt." & stDated1 & " group by alt.mastercode1) as altqty, "
                pstrQuery = pstrQuery & " (select sum(sub.v147) from tran2 as sub where sub." & vchtypestring & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.mastercode1=master1.code and sub.mastercode2" & godownCond
                pstrQuery = pstrQuery & " and sub." & stDated & " and sub." & stDated1 & " group by sub.mastercode1) as subqty, "
                pstrQuery = pstrQuery & " (select sum(Amt.v151) from tran2 as Amt where Amt." & vchtypestring & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and Amt.mastercode1=master1.code and Amt.mastercode2" & godownCond
                pstrQuery = pstrQuery & " and Amt." & stDated & " and Amt." & stDated1 & " group by Amt.mastercode1) as tAmt, "
            End If
            pstrQuery = pstrQuery & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
            pstrQuery = pstrQuery & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
            pstrQuery = pstrQuery & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
            pstrQuery = pstrQuery & " from master1  "
            pstrQuery = pstrQuery & " where mastertype=6 and b18=-1"
            ' Item scope comes from filters(0). ONE and CATEGORY look up the code from the name in
            ' filters(2); GROUP uses filters(1); SELECTED uses AppGlobals.TempSelectedItem.
            If filters(0) = "ONE" Then
                pstrQuery = pstrQuery & " and code = " & AppGlobals.MasterData.MasterName2Code(filters(2), 6, 0) & " "
            ElseIf filters(0) = "GROUP" Then
                ' GetParent takes the item group name in filters(1). Its text gets "-1" appended,
                ' with the same comma rule as GetParent_2 above.
                pstrQuery = pstrQuery & " and code in (select code from master1 where mastertype=6 and parentgrp in (" & GetParent(filters(1)) & "-1)) "
            ElseIf filters(0) = "ALL" Then
                ' ALL only repeats the mastertype 6 test already in the where clause. A filters(0)
                ' value not listed here adds no condition, so every row passing mastertype 6 and
                ' b18 -1 is read.
                pstrQuery = pstrQuery & " and code in (select code from master1 where mastertype=6 ) "
            ElseIf filters(0) = "SELECTED" Then
                ' TempSelectedItem is inserted as an IN list without change, so it must already be
                ' a non-empty list of codes.
                pstrQuery = pstrQuery & " and code in (" & AppGlobals.TempSelectedItem & ") "
            ElseIf filters(0) = "CATEGORY" Then
                ' CATEGORY looks up the filters(2) name with master type 121 and keeps the items
                ' whose code is listed against it in mastercategory.
                pstrQuery = pstrQuery & " and code in (select mastercode from mastercategory where  catecode = " & AppGlobals.MasterData.MasterName2Code(filters(2), 121, 0) & ")"
            End If
            pstrQuery = pstrQuery & " order by name"
            Dim mRS As Recordset = New Recordset
            mRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(pstrQuery, 1)
            Dim strOldCategory As String
            strOldCategory = ""
            ' Unlike the single-item loop, this one never checks AppGlobals.reportAbort, so it
            ' always runs to the last item.
            While Not mRS.EOF

                avgrate = 0

                If Not IsDBNull(mRS.Fields("mainqty").Value) Then
                    mainqty = CDbl(ConvDouble(mRS.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                Else
                    mainqty = 0
                End If

                If Not IsDBNull(mRS.Fields("MainOpeningStock").Value) Then
                    ' pint is declared outside the loop but is reassigned on every row, so no
                    ' opening quantity leaks from one item to the next.
                    pint = CDbl(mRS.Fields("MainOpeningStock").Value)
                Else
                    pint = 0
                End If

                Dim pdblOPStockValue As Double
                If Not IsDBNull(mRS.Fields("OpeningValue").Value) Then
                    pdblOPStockValue = CDbl(mRS.Fields("OpeningValue").Value)
                Else
                    pdblOPStockValue = 0
                End If

                Dim tAmt As Double
                If Not IsDBNull(mRS.Fields("tAmt").Value) Then
                    tAmt = CDbl(NumberToWords.FormatAmount(CDbl(mRS.Fields("tAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace))
                Else
                    tAmt = 0
                End If

                Dim cdblOPStock, cdblStockValue As Double
                cdblOPStock = pint + mainqty
                cdblStockValue = tAmt + pdblOPStockValue
                ' The starting rate and value are worked out exactly as in the single-item loop,
                ' and method 11 keeps them.
                avgrate = cdblStockValue / cdblOPStock

                If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)

                ' The method branches below repeat the single-item ones. Only method 0 scopes its
                ' tran2 rows differently.
                If selectedvalutype <> 11 Then

                    Dim tranStr As String = ""
                    If selectedvalutype = 1 Then
                        ' Method 1 again takes the latest-dated vchtype 2 row in scope, with no
                        ' rectype test.
                        tranStr = "select top 1 v145,v146,v147,v151 from tran2 where " & vchtypestring & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & mRS.Fields("code").Value & " and vchtype=2 and " & stDated & " and " & stDated1 & " "
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(filters(5)), "'", "''") & "' or alias='" & Replace(CStr(filters(5)), "'", "''") & "') ) "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetParent_2(filters(4)) & "-1)) "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & ""
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        tranStr = tranStr & " order by dated desc "
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                If IsDBNull(VRS.Fields("v145").Value) = False Then
                                    avgrate = CDbl(VRS.Fields("v151").Value) / CDbl(VRS.Fields("v145").Value)
                                End If
                                VRS.MoveNext()
                            End While
                        End If
                        ' A non-zero rate is multiplied by the closing quantity. This includes the
                        ' leftover average rate when no row matched. A zero closing quantity is worth
                        ' 0; a zero rate falls back to the opening value.
                        If cdblOPStock = 0 Then
                            cdblStockValue = 0
                        ElseIf avgrate <> 0 Then
                            cdblStockValue = cdblOPStock * avgrate
                        Else
                            cdblStockValue = pdblOPStockValue
                        End If
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                    ElseIf selectedvalutype = 5 Then
                        tranStr = "select v31 from master1 where code=" & mRS.Fields("code").Value & " "
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                cdblStockValue = VRS.Fields("v31").Value * cdblOPStock
                                VRS.MoveNext()
                            End While
                        End If
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                    ElseIf selectedvalutype = 2 Then
                        ' Method 2 again takes the latest-dated vchtype 9 row in scope and flips
                        ' the quantity's sign before dividing.
                        tranStr = "select top 1 v145,v146,v147,v151 from tran2 where " & vchtypestring & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & mRS.Fields("code").Value & " and vchtype=9 and " & stDated & " and " & stDated1 & "  "
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(filters(5)), "'", "''") & "' or alias='" & Replace(CStr(filters(5)), "'", "''") & "') ) "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetParent_2(filters(4)) & "-1)) "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & ""
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        tranStr = tranStr & " order by dated desc "
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                If Not IsDBNull(VRS.Fields("v145").Value) Then
                                    avgrate = CDbl(VRS.Fields("v151").Value) / CDbl(VRS.Fields("v145").Value * -1)
                                End If
                                VRS.MoveNext()
                            End While
                        End If
                        If cdblOPStock = 0 Then
                            cdblStockValue = 0
                        ElseIf avgrate <> 0 Then
                            cdblStockValue = cdblOPStock * avgrate
                        Else
                            cdblStockValue = pdblOPStockValue
                        End If
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)

                    ElseIf selectedvalutype = 0 Then
                        ' Method 0's opening half is narrowed by filters(3) the same way as in the
                        ' single-item path.
                        tranStr = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & mRS.Fields("code").Value & ""
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(filters(5)), "'", "''") & "' or alias='" & Replace(CStr(filters(5)), "'", "''") & "') ) "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetParent_2(filters(4)) & "-1)) "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & ""
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                        End If
                        tranStr = tranStr & "   union all"
                        tranStr = tranStr & " select  v145,v151,vchcode from tran2 where rectype<>16 and mastercode1=" & mRS.Fields("code").Value & " and vchtype=2 and " & stDated & " and " & stDated1 & ""
                        ' Here the tran2 half is narrowed only for ONE, using the code from
                        ' MasterName2Code. For GROUP and SELECTED it takes rows from every
                        ' mastercode2, even though the opening half above is narrowed.
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & " "
                        End If
                        tranStr = tranStr & "   ) as v order by vchcode desc"
                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        Dim openingstock, newOP As Double
                        openingstock = 0
                        newOP = cdblOPStock

                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF
                                ' This is the same walk as in the single-item path: whole rows
                                ' first, then the row that uses up the remaining quantity, taken
                                ' pro rata.
                                If newOP - CDbl(VRS.Fields("v1").Value) > 0 Then
                                    newOP = newOP - CDbl(VRS.Fields("v1").Value)
                                    openingstock = openingstock + CDbl(VRS.Fields("v4").Value)
                                Else
                                    openingstock = openingstock + CDbl(VRS.Fields("v4").Value) / CDbl(VRS.Fields("v1").Value) * newOP
                                    newOP = 0
                                End If
                                VRS.MoveNext()
                            End While
                        End If
                        cdblStockValue = openingstock
                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                    ElseIf selectedvalutype = 3 Then
                        ' Method 3 builds the same list of mastercode2 codes as in the single-item
                        ' path.
                        tranStr = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                        If filters(3) = "ONE" Then
                            tranStr = tranStr & " and code=" & AppGlobals.MasterData.MasterName2Code(filters(5), 11, 0) & " "
                        ElseIf filters(3) = "ALL" Then
                            tranStr = tranStr & " "
                        ElseIf filters(3) = "GROUP" Then
                            tranStr = tranStr & " and parentgrp in (" & GetParent_2(filters(4)) & "- 1 ) "
                        ElseIf filters(3) = "SELECTED" Then
                            tranStr = tranStr & " and code in (" & AppGlobals.TempSelectedMC & ") "
                        End If

                        Dim VRS As Recordset = New Recordset
                        VRS = AppGlobals.QueryExecutor.RunSqlQueryReturn(tranStr, 1)
                        Dim OpQty, StockValue, ActualOPStock As Double
                        Dim BatchopeningReturn As Long
                        ' The running totals are reset once per item and carry across all of that
                        ' item's mastercode2 codes.
                        StockValue = 0
                        OpQty = 0
                        ActualOPStock = 0
                        BatchopeningReturn = -1

                        If VRS.RecordCount > 0 Then
                            While Not VRS.EOF

                                Dim TranStr1 As String
                                TranStr1 = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated,0 as SrNo from masteropnitem where mastercode2 = " & VRS.Fields("code").Value & " and mastercode1=" & mRS.Fields("code").Value & " "
                                TranStr1 = TranStr1 & " union all "
                                TranStr1 = TranStr1 & "  select  v145,v151,vchcode,vchtype,dated,SrNo from tran2 where type<>4 and mastercode2 = " & VRS.Fields("code").Value & " and " & vchtypestring & " and mastercode1=" & mRS.Fields("code").Value & "  and " & stDated & " and " & stDated1 & " "
                                TranStr1 = TranStr1 & "  order by dated,vchtype,vchcode  "

                                Dim VRS1 As Recordset = New Recordset
                                VRS1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(TranStr1, 1)

                                ' Negative quantities take stock out at the running average, and
                                ' other rows add their quantity and amount, as traced in the
                                ' single-item path.
                                While Not VRS1.EOF
                                    If VRS1.Fields("v1").Value < 0 Then
                                        ActualOPStock = OpQty + VRS1.Fields("v1").Value
                                        If ActualOPStock < 0 Then ActualOPStock = ActualOPStock * -1
                                        StockValue = StockValue / OpQty * ActualOPStock
                                        OpQty = OpQty + VRS1.Fields("v1").Value
                                        cdblStockValue = StockValue
                                    Else
                                        OpQty = OpQty + VRS1.Fields("v1").Value
                                        StockValue = StockValue + VRS1.Fields("v4").Value
                                        cdblStockValue = StockValue
                                    End If
                                    VRS1.MoveNext()
                                End While
                                VRS.MoveNext()
                            End While
                        End If

                        avgrate = cdblStockValue / cdblOPStock
                        If avgrate < 0 Then avgrate = NumberToWords.FormatAmount(avgrate * -1, AppGlobals.InventorySettings.ItemPriceDecimal)

                    End If

                End If

                ' This is the same closing-quantity accumulation as in the single-item path.
                If row = 0 Then
                    valueadded = qty + cdblOPStock
                    row = 1
                Else
                    value = valueadded + cdblOPStock
                    valueadded = value
                End If

                ' The item values are summed in the same way: the first one is stored as it is,
                ' and each later sum goes through FormatAmount.
                If amt = 0 Then
                    totalAmt = qty + cdblStockValue
                    amt = 1
                Else
                    amtvalue = totalAmt + cdblStockValue
                    totalAmt = NumberToWords.FormatAmount(amtvalue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                End If

                mRS.MoveNext()
            End While
            advtotal = NumberToWords.FormatAmount(totalAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            ' With no items read, the result here is also FormatAmount of 0. This path never
            ' returns Nothing.
            ComputeItemValuation = advtotal
        End If
    End Function
End Module
