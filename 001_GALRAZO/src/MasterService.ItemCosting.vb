' Works out a unit cost for one item within the MCCode grouping as of a date, using the valuation
' method from inventory settings unless the item's own master1 row overrides it. A single
' client-side recordset is reopened for each query in turn: the item master row, opening totals
' from masteropnitem, movement sums from tran2 and, for method 3, the TB_StockLedger balance.
' Methods 1 and 2 take the rate of the latest matching voucher when qty is 0 and the caller's
' Price otherwise, and method 5 returns Price only when qty is nonzero. Method 0 builds
' earliest-first cost layers from inward rows after netting outflows. The result is rounded by
' NumberToWords.FormatAmount, to ItemPriceDecimal places except for method 3, which uses two.
Partial Public Class MasterService

    ''' <summary>
    ''' Every tran2 query leaves out rows whose vchcode equals the vchcode argument, so that voucher
    ''' never feeds the stock or rate. Price is returned, rounded, for methods 1, 2 and 5 when qty
    ''' is nonzero. A method value outside 0, 1, 2, 3 and 5 leaves the result at 0.
    ''' </summary>
    Public Function ItemCosting(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, Optional ByVal vchcode As Double = 0, Optional ByVal Price As Double = 0) As Double

        ' i holds the unrounded unit cost; when no branch sets it, 0 is formatted as the result.
        Dim i As Double = 0
        Dim rsTmp As New ADODB.Recordset
        Dim StrSql As String
        Dim Strn As String
        Dim StkValueMethod As Integer = 0
        Dim n As Integer = 2
        Dim OpnPrice As Double
        OpnPrice = 0.0
        ItemCosting = 0
        ' A client-side cursor makes RecordCount report the real row count, which every
        ' RecordCount > 0 check below relies on.
        rsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim OpnStk As Double
        OpnStk = 0
        ' These are the global method and price decimals; the method may be replaced per item just
        ' below.
        StkValueMethod = AppGlobals.InventorySettings.StkValueMethod
        n = AppGlobals.InventorySettings.ItemPriceDecimal
        ' In the item master row, b23 = -1 switches to the item's own method in v56, V22 gives the
        ' default rate, v31 gives opening stock for method 5 and V19 gives the rate for method 2.
        StrSql = "Select  b23,v56,V22,v31,v19 FROM master1 where code = " & ItemCode & ""
        With rsTmp
            If .State = 1 Then .Close()
            .Open(StrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        End With
        If rsTmp.RecordCount > 0 Then
            If rsTmp.Fields("b23").Value = -1 Then
                StkValueMethod = rsTmp.Fields("v56").Value
            End If
            If Not IsDBNull(rsTmp.Fields("V22").Value) Then
                OpnPrice = rsTmp.Fields("V22").Value
            End If

            ' This runs after the override, so the item's own method decides which column applies.
            If StkValueMethod = 5 Then
                OpnStk = rsTmp.Fields("v31").Value
            End If

            If StkValueMethod = 2 Then
                If Not IsDBNull(rsTmp.Fields("V19").Value) Then
                    OpnPrice = rsTmp.Fields("V19").Value
                End If
            End If
        End If

        Dim ExcludeVchType As String
        ' This is appended as a whole clause to the first tran2 branch only; it lists 9 and 2,
        ' which the second branch adds back under its own filter.
        ExcludeVchType = "and vchtype not in (12,13,26,27,30,31,32,39,9,2,0,36,42,43,44)"
        Dim rsTmp2 As New ADODB.Recordset

        Strn = ""
        ' Only methods 1, 2 and 5 gather opening stock; for every other method OpnStk is reset to
        ' 0.
        If StkValueMethod = 1 Or StkValueMethod = 5 Or StkValueMethod = 2 Then
            ' The sums cover all opening rows of the item in this MCCode; a null sum, as when
            ' there are no rows, leaves the master-row values in place.
            Strn = "select sum(v1) as MainOpnStock,sum(v4) as MainOpnAmt from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " "
            With rsTmp
                If .State = 1 Then .Close()
                .Open(Strn, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            End With
            If rsTmp.RecordCount > 0 Then
                If Not IsDBNull(rsTmp.Fields("MainOpnStock").Value) Then
                    OpnStk = rsTmp.Fields("MainOpnStock").Value
                End If
                If StkValueMethod = 1 Then
                    ' A null or zero quantity sum is skipped so the division cannot be by zero;
                    ' e.g. 10 units worth 250 give an opening rate of 25.
                    If Not IsDBNull(rsTmp.Fields("MainOpnStock").Value) AndAlso CDbl(rsTmp.Fields("MainOpnStock").Value) <> 0 Then
                        OpnPrice = CDbl(rsTmp.Fields("MainOpnAmt").Value) / CDbl(rsTmp.Fields("MainOpnStock").Value)
                    End If
                End If
            End If

            Strn = ""
            ' Adds trantype 1 quantities dated up to and including Dated to the opening stock, in
            ' two branches so that types 9 and 2 can be filtered on adjrectype.
            Strn = Strn & "select sum(V145) as T_Main from ( "
            Strn = Strn & "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & ExcludeVchType & " and mastercode2=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            Strn = Strn & " union all "
            ' Types 9 and 2 are excluded from the first branch and only come back here when
            ' adjrectype is not 25 or 8, leaving out the same series.
            Strn = Strn & "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            Strn = Strn & " ) as v "
            With rsTmp
                If .State = 1 Then .Close()
                .Open(Strn, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            End With
            If rsTmp.RecordCount > 0 Then
                If Not IsDBNull(rsTmp.Fields("T_Main").Value) Then
                    OpnStk = OpnStk + rsTmp.Fields("T_Main").Value
                End If
            End If
        Else
            OpnStk = 0
        End If

        'For Single Price
        Strn = ""
        If StkValueMethod = 1 Then

            ' A qty of 0 asks for the stored rate; any other qty returns the caller's Price,
            ' changed only by rounding.
            If qty = 0 Then
                ' This fetches the latest vchtype 2 row on or before Dated; rows tied on the same
                ' date come back in whatever order the server picks.
                Strn = "select top 1 v145 ,v151 from tran2 where mastercode1=" & ItemCode & "  and vchcode<>" & vchcode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
                Strn = Strn & " and mastercode2=" & MCCode & " "
                Strn = Strn & " order by dated desc "

                With rsTmp
                    If .State = 1 Then .Close()
                    .Open(Strn, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                End With
                If rsTmp.RecordCount > 0 Then
                    While Not rsTmp.EOF = True
                        If Not IsDBNull(rsTmp.Fields("v145").Value) Then
                            ' The rate is amount over quantity, e.g. v151 = 300 and v145 = 12 give
                            ' 25; with TOP 1 the loop runs at most once, and a null v145 keeps the
                            ' opening rate.
                            OpnPrice = CDbl(rsTmp.Fields("v151").Value) / CDbl(rsTmp.Fields("v145").Value)
                        End If
                        rsTmp.MoveNext()
                    End While
                End If

                ' If neither a voucher rate nor an opening rate was found, i stays 0.
                If OpnPrice <> 0 Then
                    i = OpnPrice
                End If
            Else
                i = Price
            End If

        ElseIf StkValueMethod = 5 Then

            ' Method 5 has no stored-rate lookup, so a qty of 0 returns 0.
            If qty = 0 Then
            Else
                i = Price
            End If

        ElseIf StkValueMethod = 2 Then

            If qty = 0 Then
                ' Same lookup as method 1, but on the latest vchtype 9 row.
                Strn = "select top 1 v145,v146,v147,v151 from tran2 where mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  "
                Strn = Strn & " and mastercode2=" & MCCode & " "
                Strn = Strn & " order by dated desc "

                With rsTmp
                    If .State = 1 Then .Close()
                    .Open(Strn, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                End With
                If rsTmp.RecordCount > 0 Then
                    While Not rsTmp.EOF = True
                        If Not IsDBNull(rsTmp.Fields("v145").Value) Then
                            ' Because v145 is negated, a row with v145 = -4 and v151 = 100 yields
                            ' 25 rather than -25.
                            OpnPrice = CDbl(rsTmp.Fields("v151").Value) / CDbl(rsTmp.Fields("v145").Value * -1)
                        End If
                        rsTmp.MoveNext()
                    End While
                End If

                If OpnPrice <> 0 Then
                    i = OpnPrice
                End If
            Else
                i = Price
            End If

        ElseIf StkValueMethod = 0 Then
            Dim ItmStk As Double
            Dim AdjItmQty As Double
            Dim CompQty As Double
            Dim CompRate As Double
            Dim remainingQty As Double
            Dim Negstk As Double
            Dim AdjQty1(1000) As Double
            Dim AdjRate1(1000) As Double
            Dim AdjAmt1(1000) As Double
            Dim remainQty As Double
            ItmStk = 0
            CompQty = 0
            CompRate = 0
            remainingQty = 0
            Negstk = 0
            remainQty = 0
            AdjItmQty = 0
            ' ItmStk is the net quantity on hand: opening quantity plus qualifying tran2 movements
            ' up to Dated. It uses the same two-branch split as above with a shorter exclusion
            ' list, and it filters series directly on tran2.
            Strn = " select sum(v1) as ItmStk from ( "
            Strn = Strn & " select v1 from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & "  "
            Strn = Strn & " union all"
            Strn = Strn & " select v145  from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "   and mastercode2=" & MCCode & " and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Strn = Strn & " and vchtype in (9,2) and adjrectype not in (25,8)"
            Strn = Strn & " union all"
            Strn = Strn & " select v145  from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "   and mastercode2=" & MCCode & " and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Strn = Strn & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36)"
            Strn = Strn & " ) as v    "
            With rsTmp
                If .State = 1 Then .Close()
                .Open(Strn, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            End With
            If rsTmp.RecordCount > 0 Then
                While Not rsTmp.EOF = True
                    If Not IsDBNull(rsTmp.Fields("ItmStk").Value) Then
                        ItmStk = rsTmp.Fields("ItmStk").Value
                    End If
                    rsTmp.MoveNext()
                End While
            End If

            ' Negstk totals the negative movements plus every vchtype 3 row whatever its sign; it
            ' is the quantity taken out of the inward layers below, earliest first.
            Strn = " select sum(v145) as negstk from (  "
            Strn = Strn & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and mastercode2=" & MCCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Strn = Strn & " and vchtype in (9,2) and adjrectype not in (25,8)  and v145<0"
            Strn = Strn & " union all"
            Strn = Strn & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and mastercode2=" & MCCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Strn = Strn & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36,3)  and v145<0"
            Strn = Strn & " union all"
            Strn = Strn & " select v145 from tran2 where trantype=1 and   mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and mastercode2=" & MCCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Strn = Strn & " and vchtype in (3) "
            Strn = Strn & " ) as v  "
            With rsTmp
                If .State = 1 Then .Close()
                .Open(Strn, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            End With
            Negstk = 0
            If rsTmp.RecordCount > 0 Then
                While Not rsTmp.EOF = True
                    If Not IsDBNull(rsTmp.Fields("negstk").Value) Then
                        Negstk = rsTmp.Fields("negstk").Value
                    End If
                    rsTmp.MoveNext()
                End While
            End If

            ' This selects inward rows only, as positive quantities, each with quantity v1 and
            ' amount v4. Opening rows carry vchtype 0 and vchcode 0, and all rows are sorted by
            ' date, voucher and type.
            Strn = " select * from ( "
            Strn = Strn & " select v1,v4,0 as vchtype,'' as dated,0 as vchcode from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " and v1>0 "
            Strn = Strn & " union all"
            Strn = Strn & " select v145,v151,vchtype,dated,vchcode from tran2 where trantype=1 and mastercode1=" & ItemCode & " and vchcode<>" & vchcode & " and mastercode2=" & MCCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and v145>0 and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Strn = Strn & " and vchtype in (2) and adjrectype not in (25,8)"
            Strn = Strn & " union all"
            Strn = Strn & " select v145,v151,vchtype,dated,vchcode from tran2 where trantype=1 and mastercode1=" & ItemCode & " and vchcode<>" & vchcode & "  and mastercode2=" & MCCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and v145>0 and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            Strn = Strn & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36,3)"
            Strn = Strn & " ) as v order by dated,vchcode,vchtype asc"
            With rsTmp
                If .State = 1 Then .Close()
                .Open(Strn, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            End With

            ' The layer arrays start at 1001 entries and grow when more layers are stored.
            Dim h As Integer
            h = 0
            For h = 0 To 999
                AdjQty1(h) = 0
                AdjRate1(h) = 0
                AdjAmt1(h) = 0
            Next
            h = 0
            If rsTmp.RecordCount > 0 Then
                While Not rsTmp.EOF = True
                    ' With a negative total stock no layers are stored, so the later walk is
                    ' skipped and the result is 0.
                    If ItmStk >= 0 Then
                        AdjItmQty = 0
                        CompQty = 0
                        CompRate = 0
                        ' Any outflow still owed is taken from this layer first. E.g. with layers
                        ' of 10 at 5 and 20 at 6 and Negstk -15, the first layer gives -5, is
                        ' dropped and carries -5 on; the second keeps 15 units at 6 for an amount
                        ' of 90.
                        AdjItmQty = CDbl(rsTmp.Fields("v1").Value) + Negstk
                        CompQty = rsTmp.Fields("v4").Value
                        ' This is the rate of the whole layer; the kept amount is that rate times
                        ' the quantity left.
                        CompRate = CompQty / CDbl(rsTmp.Fields("v1").Value)
                        CompQty = CompRate * AdjItmQty
                        If (CDbl(rsTmp.Fields("v1").Value) + Negstk) > 0 Then
                            Negstk = Negstk
                        Else
                            Negstk = CDbl(rsTmp.Fields("v1").Value) + Negstk
                        End If
                        ' A layer with quantity left fully absorbs the pending outflow, so Negstk
                        ' goes back to 0 before the layer is stored.
                        If AdjItmQty > 0 Then
                            Negstk = 0
                            If h >= UBound(AdjQty1) Then ReDim Preserve AdjQty1(UBound(AdjQty1) + 1000), AdjRate1(UBound(AdjRate1) + 1000), AdjAmt1(UBound(AdjAmt1) + 1000)
                            AdjQty1(h) = AdjItmQty
                            AdjRate1(h) = CompRate
                            AdjAmt1(h) = CompQty
                            h = h + 1
                        End If
                    Else
                        CompRate = 0
                        CompRate = CDbl(rsTmp.Fields("v4").Value) / CDbl(rsTmp.Fields("v1").Value)
                    End If
                    rsTmp.MoveNext()
                End While
            End If

            ' Walks the stored layers in order, taking whole layers until the remaining stock fits
            ' inside one, then prices that remainder at that layer's rate.
            If ItmStk > 0 Then
                AdjItmQty = ItmStk
                CompQty = 0
                CompRate = 0
                remainingQty = 0
                remainQty = 0
                For h = 0 To UBound(AdjQty1)
                    ' E.g. ItmStk 25 over layers of 10 at 5 and 20 at 6: the first layer is taken
                    ' whole (amount 50, 15 left) and the second prices 15 at 6 for 90, so CompQty
                    ' becomes 140.
                    If AdjQty1(h) <> 0 AndAlso (AdjQty1(h) - AdjItmQty) < 0 Then
                        AdjItmQty = AdjQty1(h) - AdjItmQty
                        If AdjItmQty < 0 Then
                            AdjItmQty = AdjItmQty * -1
                        End If
                        CompQty = CompQty + AdjAmt1(h)
                        remainQty = AdjRate1(h)
                    ElseIf AdjQty1(h) <> 0 Then
                        If AdjItmQty < 0 Then
                            remainingQty = AdjItmQty * -1 * AdjRate1(h)
                        Else
                            remainingQty = AdjItmQty * AdjRate1(h)
                        End If
                        CompQty = CompQty + remainingQty
                        Exit For
                    Else
                        ' A zero entry marks the end of the stored layers, so the remainder is
                        ' priced at the last layer's rate. E.g. ItmStk 12 over one layer of 10 at
                        ' 5 gives 50 + 2 × 5 = 60; with no layers stored, remainQty is 0 and
                        ' nothing is added.
                        If AdjItmQty < 0 Then
                            remainingQty = AdjItmQty * -1 * remainQty
                        Else
                            remainingQty = AdjItmQty * remainQty
                        End If
                        CompQty = CompQty + remainingQty
                        Exit For
                    End If
                Next
            End If
            If ItmStk <> 0 Then
                ' This gives the average cost of the stock on hand, e.g. 140 / 25 = 5.6; zero
                ' stock leaves i at 0.
                i = CompQty / ItmStk
            End If
        ElseIf StkValueMethod = 3 Then
            ' Method 3 takes the latest BalAmt for the item on or before Dated as the cost, with
            ' no qty or Price handling.
            Strn = "Select Top 1 BalAmt From   TB_StockLedger Where MasterCode1=" & ItemCode & " and MasterCode2=" & MCCode & " and date<=" & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " Order By Date Desc"
            With rsTmp
                If .State = 1 Then .Close()
                .Open(Strn, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            End With
            i = 0
            If rsTmp.RecordCount > 0 Then
                i = rsTmp.Fields("BalAmt").Value
            End If
            rsTmp.Close()
            ' Returns early, rounded to two decimals rather than ItemPriceDecimal.
            ItemCosting = NumberToWords.FormatAmount(i, 2)
            Exit Function
        End If
        ' The shared recordset is closed before formatting, because the last query of any branch
        ' can leave it open.
        If rsTmp.State = 1 Then rsTmp.Close()
        ' Both branches format to n decimals, so an i of 0 returns 0 formatted the same way.
        If i <> 0 Then
            ItemCosting = NumberToWords.FormatAmount(i, n)
        Else
            ItemCosting = NumberToWords.FormatAmount(0, n)
        End If

    End Function

End Class
