' Works out a stock value (quantity times cost) for one item as of a date by running queries on
' DatabaseHandles.CacheConnection. A global costing method code is read from Configuration2 and
' can be replaced per item from master1, and that code picks the valuation branch. Methods 1, 2
' and 5 multiply a closing quantity, built from opening stock plus dated tran2 movements, by a
' rate taken from the item master or the latest qualifying transaction. Method 0 builds inbound
' layers, uses up outflow from the oldest layer first and values the closing stock against what is
' left. Method 3 reads the last stock-ledger balance. One Recordset is reused for every query and
' is closed before each reopen, and the figure is passed through NumberToWords.FormatAmount with 2
' before it is returned.
Imports ADODB

Partial Public Class MasterService

    ''' <summary>
    ''' Dated is the inclusive cut-off for every dated query. ItemCode is a Long, so joining it into
    ''' the SQL text adds only digits.
    ''' </summary>
    Public Function ItemCostingValueWithoutMC(ByVal ItemCode As Long, ByVal Dated As Date) As Double
        Dim IP_ItemRate As Double = 0

        Dim CostConfigMainWithHisab As Integer
        Dim Sql As String
        Dim SqlMainOpn As String
        Dim T_Main As Double
        Dim CostTypeMain As Integer
        Dim SubSqlTran As String
        Dim CostTotal As Double
        Dim CostRate As Double

        CostConfigMainWithHisab = 2

        ' The global method comes from v1 of this configuration row. If no row matches,
        ' CostTypeMain keeps its Integer default of 0, which selects the layer branch below.
        Sql = "Select v1,v8 FROM Configuration2 where masterCode = 6" & _
        " and MasterType = 6"
        Dim rsConfig As New Recordset
        With rsConfig
            .CursorLocation = CursorLocationEnum.adUseClient
            If .State = ObjectStateEnum.adStateOpen Then .Close()
            .Open(Sql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                CostTypeMain = rsConfig.Fields("v1").Value
                CostConfigMainWithHisab = rsConfig.Fields("v8").Value
            End If

            ' The item row is opened on the same recordset, so from here rsConfig.Fields reads
            ' master1 columns, which is why v56 below is read through rsConfig.
            Sql = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
            If .State = ObjectStateEnum.adStateOpen Then .Close()
            .Open(Sql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                ' When the item's b23 flag is True, its own v56 code replaces the global method.
                ' Otherwise the configuration value stands.
                If .Fields("b23").Value = True Then
                    CostTypeMain = rsConfig.Fields("v56").Value
                End If
            End If
        End With

        T_Main = 0
        CostTotal = 0
        CostRate = 0
        ' Types 9 and 2 are left out here and added back by the second query, which also filters
        ' them on adjrectype.
        SubSqlTran = "and vchtype not in (12,13,26,27,30,31,32,39,9,2,0,36,42,43,44)"

        Dim rsmain As New Recordset
        SqlMainOpn = ""

        ' Only methods 1, 5 and 2 use the closing quantity T_Main. The other branches work out
        ' their own quantities or amounts.
        If CostTypeMain = 1 Or CostTypeMain = 5 Or CostTypeMain = 2 Then

            SqlMainOpn = "select sum(v1) as MainOpnStock,sum(v4) as MainOpnAmt from masteropnitem where mastercode1=" & ItemCode & " "
            With rsConfig
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    ' With no opening rows the SUM is NULL, and T_Main stays 0.
                    If IsDBNull(.Fields("MainOpnStock").Value) = False Then T_Main = .Fields("MainOpnStock").Value
                End If

                SqlMainOpn = ""
                ' UNION ALL keeps rows whose quantities are equal, which a plain UNION would merge
                ' before the sum. Example: opening 100 with movements +40 and -25 gives T_Main
                ' 115.
                SqlMainOpn = SqlMainOpn & "select sum(V145) as T_Main from ( "
                SqlMainOpn = SqlMainOpn & "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & SubSqlTran & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                SqlMainOpn = SqlMainOpn & " union all "
                SqlMainOpn = SqlMainOpn & "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and vchtype in (9,2) and adjrectype not in (25,8) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                SqlMainOpn = SqlMainOpn & " ) as v "
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    If IsDBNull(.Fields("T_Main").Value) = False Then
                        T_Main = T_Main + .Fields("T_Main").Value
                    End If
                End If
            End With
        Else
            T_Main = 0
        End If

        SqlMainOpn = ""

        With rsConfig
            ' Method 1 sets the rate by overwriting in turn: V22 first, then the opening average,
            ' then the latest vchtype 2 row. Each later source that yields a value replaces the
            ' earlier one.
            If CostTypeMain = 1 Then
                SqlMainOpn = "select V22 from Master1 where Code=" & ItemCode & ""
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While .EOF = False
                        If IsDBNull(.Fields("V22").Value) = False Then CostRate = .Fields("V22").Value
                        .MoveNext()
                    Loop
                End If
                SqlMainOpn = "select sum(v1) as MQty,Sum(v4) as MAmt from masteropnitem where mastercode1=" & ItemCode & "   "
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While .EOF = False
                        ' The average opening rate is skipped when the quantity is NULL or zero,
                        ' so no division by zero occurs. Example: 50 units worth 600 give a rate
                        ' of 12.
                        If IsDBNull(.Fields("MQty").Value) = False AndAlso CDbl(.Fields("MQty").Value) <> 0 Then
                            CostRate = CDbl(.Fields("MAmt").Value) / CDbl(.Fields("MQty").Value)
                        End If
                        .MoveNext()
                    Loop
                End If

                ' Takes the most recent vchtype 2 row on or before Dated. Its v151 divided by v145
                ' becomes the rate; for example 300 over 20 gives 15.
                SqlMainOpn = "select top 1 v145,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
                SqlMainOpn = SqlMainOpn & " order by dated desc "
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While .EOF = False
                        If IsDBNull(.Fields("v145").Value) = False Then CostRate = CDbl(.Fields("v151").Value) / CDbl(.Fields("v145").Value)
                        .MoveNext()
                    Loop
                End If

                ' A zero rate leaves CostTotal at 0, and the shared tail then returns the
                ' formatted 0.
                If CostRate <> 0 Then CostTotal = T_Main * CostRate

            ElseIf CostTypeMain = 5 Then
                ' Method 5 takes v31 from the item master as the rate and applies it straight to
                ' T_Main.
                SqlMainOpn = "select v31 from master1 where code=" & ItemCode & " "
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While .EOF = False
                        CostTotal = T_Main * CDbl(.Fields("v31").Value)
                        .MoveNext()
                    Loop
                End If


            ElseIf CostTypeMain = 2 Then
                ' Method 2 starts from V19, and the latest vchtype 9 row on or before Dated
                ' overrides it.
                SqlMainOpn = "select V19 from Master1 where Code=" & ItemCode & ""
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While .EOF = False
                        If IsDBNull(.Fields("V19").Value) = False Then CostRate = .Fields("V19").Value
                        .MoveNext()
                    Loop
                End If

                SqlMainOpn = "select top 1 v145,v146,v147,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  "
                SqlMainOpn = SqlMainOpn & " order by dated desc "
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While .EOF = False
                        ' v145 is negated, so a negative quantity gives a positive rate for a
                        ' positive v151. Example: v151 240 and v145 -12 give 20.
                        If IsDBNull(.Fields("v145").Value) = False Then CostRate = CDbl(.Fields("v151").Value) / CDbl(.Fields("v145").Value * -1)
                        .MoveNext()
                    Loop
                End If

                If CostRate <> 0 Then CostTotal = T_Main * CostRate

            ElseIf CostTypeMain = 0 Then

                ' Method 0 runs three queries: total stock, total outflow, then inbound layers in
                ' date order. It then consumes and values those layers.
                Dim ItemStock As Double = 0
                Dim Pur_Qty As Double = 0
                Dim Act_Qty As Double = 0
                Dim Pur_Rate As Double = 0
                Dim Pur_Amt As Double = 0
                Dim NegStk As Double = 0
                Dim Act_Rate As Double = 0

                ' The arrays grow when more layers are stored, and the scan below reads them all.
                Dim Qty(1000) As Double
                Dim Rate(1000) As Double
                Dim Amt(1000) As Double

                ' Unlike SubSqlTran, this exclusion list does not drop types 0, 42, 43 and 44. The
                ' series filter also reads seriescode on tran2 itself rather than through tran1.
                SqlMainOpn = " select sum(v1) as ItmStk from ( "
                SqlMainOpn = SqlMainOpn & " select v1 from masteropnitem where mastercode1=" & ItemCode & "   "
                SqlMainOpn = SqlMainOpn & " union all"
                SqlMainOpn = SqlMainOpn & " select v145  from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "    and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlMainOpn = SqlMainOpn & " and vchtype in (9,2) and adjrectype not in (25,8)"
                SqlMainOpn = SqlMainOpn & " union all"
                SqlMainOpn = SqlMainOpn & " select v145  from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "     and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlMainOpn = SqlMainOpn & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36)"
                SqlMainOpn = SqlMainOpn & " ) as v    "
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While .EOF = False
                        If IsDBNull(.Fields("ItmStk").Value) = False Then ItemStock = .Fields("ItmStk").Value
                        .MoveNext()
                    Loop
                End If

                ' NegStk adds up negative movements plus every vchtype 3 row of either sign.
                ' Positive vchtype 3 rows therefore shrink the outflow that is taken from the
                ' oldest layers.
                SqlMainOpn = " select sum(v145) as negstk from (  "
                SqlMainOpn = SqlMainOpn & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & "   and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlMainOpn = SqlMainOpn & " and vchtype in (9,2) and adjrectype not in (25,8)  and v145<0"
                SqlMainOpn = SqlMainOpn & " union all"
                SqlMainOpn = SqlMainOpn & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & "   and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlMainOpn = SqlMainOpn & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36,3)  and v145<0"
                SqlMainOpn = SqlMainOpn & " union all"
                SqlMainOpn = SqlMainOpn & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & "   and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlMainOpn = SqlMainOpn & " and vchtype in (3) "
                SqlMainOpn = SqlMainOpn & " ) as v  "
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                NegStk = 0
                If .RecordCount > 0 Then
                    Do While .EOF = False
                        If IsDBNull(.Fields("negstk").Value) = False Then NegStk = .Fields("negstk").Value
                        .MoveNext()
                    Loop
                End If

                ' Layers are the positive opening rows, tagged with vchtype 0, an empty date and
                ' vchcode 0, plus positive receipts. vchtype 3 is left out here because NegStk
                ' already counts it. The rows are ordered by dated, then vchcode, then vchtype,
                ' and layers are consumed in that order.
                SqlMainOpn = " select * from ( "
                SqlMainOpn = SqlMainOpn & " select v1,v4,0 as vchtype,'' as dated,0 as vchcode from masteropnitem where mastercode1=" & ItemCode & "   and v1>0 "
                SqlMainOpn = SqlMainOpn & " union all"
                SqlMainOpn = SqlMainOpn & " select v145,v151,vchtype,dated,vchcode from tran2 where trantype=1 and mastercode1=" & ItemCode & "    and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and v145>0 and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlMainOpn = SqlMainOpn & " and vchtype in (2) and adjrectype not in (25,8)"
                SqlMainOpn = SqlMainOpn & " union all"
                SqlMainOpn = SqlMainOpn & " select v145,v151,vchtype,dated,vchcode from tran2 where trantype=1 and mastercode1=" & ItemCode & "     and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and v145>0 and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlMainOpn = SqlMainOpn & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36,3)"
                SqlMainOpn = SqlMainOpn & " ) as v order by dated,vchcode,vchtype asc"
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                Dim i As Integer = 0

                ' Slots 0 to 999 are set to zero. Slot 1000 keeps the Double default of zero.
                For i = 0 To 999
                    Qty(i) = 0
                    Rate(i) = 0
                    Amt(i) = 0
                Next i

                i = 0

                If .RecordCount > 0 Then
                    Do While .EOF = False
                        ' Layers are built only when total stock is not negative. In the other
                        ' branch the rate is computed but never stored, so with negative stock no
                        ' layers exist and CostTotal ends at 0.
                        If ItemStock >= 0 Then
                            Pur_Qty = 0
                            Act_Qty = 0
                            Pur_Rate = 0
                            ' The outflow is taken from this layer. Its amount is recomputed as
                            ' the unit rate v4 divided by v1, times the quantity left. The query
                            ' keeps only positive quantities, so v1 is never zero here.
                            Pur_Qty = CDbl(.Fields("v1").Value) + NegStk
                            Act_Qty = .Fields("v4").Value
                            Pur_Rate = Act_Qty / CDbl(.Fields("v1").Value)
                            Act_Qty = Pur_Rate * Pur_Qty

                            ' When this layer cannot absorb all the outflow, the rest is carried
                            ' to the next layer. Example: NegStk -15 with layers 10@5 then 20@6.
                            ' The first layer leaves -5 and is not stored. The second leaves 15 at
                            ' rate 6, an amount of 90, and is stored.
                            If (CDbl(.Fields("v1").Value) + NegStk) > 0 Then
                                NegStk = NegStk
                            Else
                                NegStk = CDbl(.Fields("v1").Value) + NegStk
                            End If

                            ' Once a layer survives, the outflow is used up, so NegStk is reset
                            ' and every later layer is stored whole.
                            If Pur_Qty > 0 Then
                                NegStk = 0
                                ' All three arrays grow together by 1000 before the index reaches
                                ' the bound, so they stay parallel by index.
                                If i >= UBound(Qty) Then ReDim Preserve Qty(UBound(Qty) + 1000), Rate(UBound(Rate) + 1000), Amt(UBound(Amt) + 1000)
                                Qty(i) = Pur_Qty
                                Rate(i) = Pur_Rate
                                Amt(i) = Act_Qty
                                i = i + 1
                            End If
                        Else
                            Pur_Rate = 0
                            Pur_Rate = CDbl(.Fields("v4").Value) / CDbl(.Fields("v1").Value)
                        End If
                        .MoveNext()
                    Loop
                End If
                ' ItemStock is valued by walking the stored layers from index 0. Pur_Qty holds the
                ' quantity still to value.
                If ItemStock > 0 Then
                    Pur_Qty = ItemStock
                    Act_Qty = 0
                    Pur_Rate = 0
                    Pur_Amt = 0
                    Act_Rate = 0

                    For i = 0 To UBound(Qty)
                        ' A layer smaller than the remainder adds its whole amount and remembers
                        ' its rate. Because Qty(i) is below Pur_Qty, the sign flip leaves Pur_Qty
                        ' minus Qty(i).
                        If Qty(i) <> 0 AndAlso Qty(i) - Pur_Qty < 0 Then
                            Pur_Qty = Qty(i) - Pur_Qty
                            If Pur_Qty < 0 Then Pur_Qty = Pur_Qty * -1
                            Act_Qty = Act_Qty + Amt(i)
                            Act_Rate = Rate(i)
                        ElseIf Qty(i) <> 0 Then
                            If Pur_Qty < 0 Then
                                Pur_Amt = Pur_Qty * -1 * Rate(i)
                            Else
                                Pur_Amt = Pur_Qty * Rate(i)
                            End If
                            Act_Qty = Act_Qty + Pur_Amt
                            Exit For
                        Else
                            If Pur_Qty < 0 Then
                                Pur_Amt = Pur_Qty * -1 * Act_Rate
                            Else
                                Pur_Amt = Pur_Qty * Act_Rate
                            End If
                            Act_Qty = Act_Qty + Pur_Amt
                            Exit For
                        End If
                    Next
                End If
                ' Act_Qty holds an amount, not a quantity, at this point.
                CostTotal = Act_Qty

            ElseIf CostTypeMain = 3 Then

                ' Method 3 takes the latest BalAmt on or before Dated from the stock ledger,
                ' restricted to rows where MasterCode2 is 0. It returns early and skips the shared
                ' tail, so it closes the recordset itself.
                SqlMainOpn = "Select Top 1 BalAmt From   TB_StockLedger Where MasterCode1=" & ItemCode & _
                " and MasterCode2=0 and date<=" & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " Order By Date Desc"
                If .State = ObjectStateEnum.adStateOpen Then .Close()
                .Open(SqlMainOpn, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                CostTotal = 0
                If .RecordCount > 0 Then CostTotal = .Fields("BalAmt").Value
                .Close()
                IP_ItemRate = NumberToWords.FormatAmount(CostTotal, 2)
                Return IP_ItemRate

            End If
            ' Both branches pass through FormatAmount with 2. Method codes with no branch reach
            ' here with CostTotal still 0.
            If CostTotal <> 0 Then
                IP_ItemRate = NumberToWords.FormatAmount(CostTotal, 2)
            Else
                IP_ItemRate = NumberToWords.FormatAmount(0, 2)
            End If
        End With
        ' Closes the shared recordset if the last branch left it open.
        If rsConfig.State = ObjectStateEnum.adStateOpen Then rsConfig.Close()
        Return IP_ItemRate
    End Function

End Class
