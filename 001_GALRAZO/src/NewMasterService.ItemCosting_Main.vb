' Works out a per-unit cost price for an item as of a date, reading the item master, opening-stock
' rows and earlier transaction rows from DatabaseHandles.Connection2 through one reused ADO
' recordset, and leaving out the voucher passed in vchcode. The valuation method comes from
' AppGlobals.InventorySettings unless the item's master row overrides it. Each method then takes
' its own branch. Methods 1, 2 and 5 use a stored or latest rate. Method 0 walks receipt layers in
' date order. Method 3 reads the stock ledger or replays a running balance. Every priced result is
' rounded by NumberToWords.FormatAmount to the configured item price decimals.
Partial Public Class NewMasterService

#Region "Item Costing Price"
    ''' <summary>
    ''' Returns the unit cost as a Double. For methods 1, 2 and 5, and for method 3 with a nonzero
    ''' vchcode, a nonzero qty makes the function return the caller's Price rounded, and qty 0 makes
    ''' it look a rate up. Method 0 instead treats a nonzero qty as the quantity to cost. Method 3
    ''' with vchcode 0 always reads the stock ledger, whatever qty is.
    ''' </summary>
    Function ItemCosting_Main(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, Optional ByVal vchcode As Double = 0, Optional ByVal Price As Double = 0, Optional ByVal vchtype As Long = 0, Optional ByVal Mode As String = "", Optional ByVal txtype2 As String = "") As Double
        ItemCosting_Main = 0
        ' Voucher types not listed here return Price unchanged and unformatted. Only the listed
        ' types and type 0 go on to a valuation; challans (11, 4) in their four challan modes keep
        ' Price too, as LoadItemInfo_Vch_ole prices them.
        If vchtype = 5 Or vchtype = 8 Or vchtype = 6 Or vchtype = 31 Or vchtype = 40 Then
        ElseIf vchtype = 11 Or vchtype = 4 Then
            If Mode = "Purchase Challan" Or Mode = "Sales Challan" Or Mode = "Purchase Return Challan" Or Mode = "Sales Return Challan" Then
                ItemCosting_Main = Price
                Exit Function
            End If
        ElseIf vchtype = 0 Then
        Else : ItemCosting_Main = Price : Exit Function
        End If

        Dim StkM As Integer
        Dim RS As ADODB.Recordset, SqlStr As String
        Dim SqlStr1 As String
        Dim ValuationMethod As Integer
        Dim Price4 As Double
        Dim LastPrice1stpurch As Double
        Dim T_Main As Double
        Dim PurMain As Double
        Dim PurTot As Double
        Dim NoofTrans As Integer
        Dim QtyArr() As Double
        Dim Rate_Main_Purch() As Double
        Dim Purch_value() As Double
        Dim QtyPartConsume As Double
        Dim RemRate As Double
        Dim NegQty As Double
        Dim OPQty As Double
        Dim OpRate As Double
        Dim OpAmt As Double
        Dim balamt As Double
        Dim balqty As Double
        Dim balamount, balqty2, prevprice1 As Double
        ' StkM starts at 2 decimals, and ValuationMethod starts at 0 (layered costing), until the
        ' settings are read below.
        ValuationMethod = 0 : StkM = 2 : T_Main = 0 : LastPrice1stpurch = 0 : Price4 = 0

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The global method is only a default; a flagged item master row replaces it a few lines
        ' below.
        ValuationMethod = AppGlobals.InventorySettings.StkValueMethod
        ' StkM is the decimal count handed to every FormatAmount call, so each intermediate and
        ' final rate is rounded to it.
        StkM = AppGlobals.InventorySettings.ItemPriceDecimal

        ' One master row supplies the method override flag and method (b23, v56) and the seed
        ' prices: V22 in general, V19 for method 2 and v31 for method 5.
        SqlStr1 = "Select b23,v56,V22,v31,v19" _
        & " FROM master1 where code = " & ItemCode & ""

        If RS.State = 1 Then RS.Close()
        Call RS.Open(SqlStr1, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no master row, the global method stays in force and Price4 stays 0.
        If RS.RecordCount > 0 Then
            ' A b23 value of -1, which is how VB stores True, switches the item to its own method
            ' in v56.
            If RS.Fields("b23").Value = -1 Then
                ValuationMethod = CInt(RS.Fields("v56").Value)
            End If
            If Not IsDBNull(RS.Fields("V22").Value) Then Price4 = CDbl(RS.Fields("V22").Value)

            'Price of Last purchased item is added on 28-Oct-2014
            If ValuationMethod = 5 Then LastPrice1stpurch = CDbl(RS.Fields("v31").Value)
            ' For method 2, V19 replaces the V22 seed when it is present; it remains the fallback
            ' if no latest row is found later.
            If ValuationMethod = 2 Then If Not IsDBNull(RS.Fields("V19").Value) Then Price4 = CDbl(RS.Fields("V19").Value)
        End If

        ' This exclusion list also removes types 9 and 2. That lets the queries below add those
        ' two types back in a separate union branch without any row being counted twice.
        Dim SqlStr2 As String = "and vchtype not in (12,13,26,27,28,29,30,31,32,33,34,39,9,2,0,36,42,43,44)"
        Dim RS2 As New ADODB.Recordset
        SqlStr = ""
        ' T_Main collects opening quantity plus transaction quantity, for these three methods
        ' only; the other methods leave it at 0.
        If ValuationMethod = 1 Or ValuationMethod = 5 Or ValuationMethod = 2 Then
            SqlStr = "select sum(v1) as MainOpnStock,sum(v4) as MainOpnAmt from masteropnitem" _
            & " where mastercode1=" & ItemCode & "" _
            & " and mastercode2=" & MCCode & " "

            If RS.State = 1 Then RS.Close()
            Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If RS.RecordCount > 0 Then
                If Not IsDBNull(RS.Fields("MainOpnStock").Value) Then T_Main = RS.Fields("MainOpnStock").Value
                'Add opening rate for avg
                If ValuationMethod = 1 Then
                    ' Method 1 seeds Price4 with the average opening rate, guarded against zero
                    ' stock. For example, opening 100 units worth 450 give 4.5.
                    If Not IsDBNull(RS.Fields("MainOpnStock").Value) AndAlso Not IsDBNull(RS.Fields("MainOpnAmt").Value) AndAlso CDbl(RS.Fields("MainOpnStock").Value) <> 0 Then Price4 = CDbl(RS.Fields("MainOpnAmt").Value) / CDbl(RS.Fields("MainOpnStock").Value)
                End If
            End If

            SqlStr = ""
            ' The first branch takes general transaction types, minus SqlStr2 and the listed
            ' series. The second adds types 9 and 2 with their adjrectype filter. Because the
            ' first branch excludes 9 and 2, union all sums each row once.
            SqlStr = SqlStr & "select sum(V145) as T_Main from ( "
            ' vchcode<> drops the voucher being costed, so re-opening a saved voucher does not
            ' count its own quantities.
            SqlStr = SqlStr & "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode _
                & "  and vchcode<>" & vchcode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & SqlStr2 _
                & " and mastercode2=" & MCCode _
                & " and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  "
            SqlStr = SqlStr & " union all "
            SqlStr = SqlStr & "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode _
                & "  and vchcode<>" & vchcode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) _
                & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) "
            SqlStr = SqlStr & " ) as v "

            If RS.State = 1 Then RS.Close()
            Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If RS.RecordCount > 0 Then
                If Not IsDBNull(RS.Fields("T_Main").Value) Then T_Main = T_Main + RS.Fields("T_Main").Value
            End If
        Else
            T_Main = 0
        End If

        SqlStr = ""
        ' Method 1 with qty 0 takes the rate of the latest type 2 row on or before the date,
        ' computed as v151 divided by v145.
        If ValuationMethod = 1 Then
            If qty = 0 Then
                SqlStr = "select top 1 v145 ,v151 from tran2 where mastercode1=" & ItemCode & "" _
                    & " and vchcode<>" & vchcode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
                SqlStr = SqlStr & " and mastercode2=" & MCCode & " "
                SqlStr = SqlStr & " order by dated desc "
                If RS.State = 1 Then RS.Close()
                Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RS.RecordCount > 0 Then
                    While Not RS.EOF
                        If Not IsDBNull(RS.Fields("v145").Value) AndAlso CDbl(RS.Fields("v145").Value * -1) Then
                            Price4 = CDbl(RS.Fields("v151").Value) / CDbl(RS.Fields("v145").Value)
                        End If
                        RS.MoveNext()
                    End While
                End If
                ' If no row gave a rate, Price4 still holds the opening average or the V22 seed.
                ' If that is also 0, the function returns a rounded zero.
                If Price4 <> 0 Then
                    LastPrice1stpurch = Price4
                End If
            Else
                LastPrice1stpurch = Price
            End If
        ElseIf ValuationMethod = 5 Then
            ' With qty 0, method 5 keeps the v31 price read from the item master.
            If qty = 0 Then
            Else
                LastPrice1stpurch = Price
            End If
        ElseIf ValuationMethod = 2 Then

            If qty = 0 Then
                ' Method 2 with qty 0 uses the latest type 9 row and negates v145 in the division.
                ' For example, v151 50 and v145 -10 give 50 / 10 = 5.
                SqlStr = "select top 1 v145,v146,v147,v151 from tran2 where mastercode1=" & ItemCode & "" _
                    & " and vchcode<>" & vchcode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  "
                SqlStr = SqlStr & " and mastercode2=" & MCCode & " "
                SqlStr = SqlStr & " order by dated desc "

                If RS.State = 1 Then RS.Close()
                Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                If RS.RecordCount > 0 Then
                    While Not RS.EOF
                        If Not IsDBNull(RS.Fields("v145").Value) Then Price4 = CDbl(RS.Fields("v151").Value) / CDbl(RS.Fields("v145").Value * -1)
                        RS.MoveNext()
                    End While
                End If
                ' A zero rate here leaves the V19 or V22 seed as the result.
                If Price4 <> 0 Then
                    LastPrice1stpurch = Price4
                End If
            Else
                LastPrice1stpurch = Price
            End If

        ElseIf ValuationMethod = 0 Then
            ' Method 0 builds cost layers from positive receipt rows in date order, lets earlier
            ' issues eat into the first layers, and then costs StkQty across what remains.
            Dim StkQty As Double
            StkQty = 0 : OPQty = 0 : OpAmt = 0 : OpRate = 0 : QtyPartConsume = 0 : NegQty = 0 : RemRate = 0
            ' Layers start at indices 0 to 1000, and the arrays grow when more are stored.
            ReDim QtyArr(1000)
            ReDim Rate_Main_Purch(1000)
            ReDim Purch_value(1000)
            ' With qty 0, StkQty is the item's stock balance: opening quantity plus both
            ' transaction branches. The branches split types 9 and 2 from the rest, so no row is
            ' summed twice.
            If qty = 0 Then
                SqlStr = " select sum(v1) as ItmStk from ( "
                SqlStr = SqlStr & " select v1 from masteropnitem where mastercode1=" & ItemCode _
                    & " and mastercode2=" & MCCode & "  "
                SqlStr = SqlStr & " union all"
                SqlStr = SqlStr & " select v145  from tran2 where trantype=1 and vchcode<>" & vchcode _
                    & " and mastercode1=" & ItemCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) _
                    & "   and mastercode2=" & MCCode _
                    & " and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlStr = SqlStr & " and vchtype in (9,2) and adjrectype not in (25,8)"
                SqlStr = SqlStr & " union all"
                SqlStr = SqlStr & " select v145  from tran2 where trantype=1 and vchcode<>" & vchcode _
                    & " and mastercode1=" & ItemCode & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) _
                    & "   and mastercode2=" & MCCode _
                    & " and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
                SqlStr = SqlStr & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36)"
                SqlStr = SqlStr & " ) as v    "
                If RS.State = 1 Then RS.Close()
                Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If RS.RecordCount > 0 Then
                    While Not RS.EOF
                        If Not IsDBNull(RS.Fields("ItmStk").Value) Then
                            StkQty = RS.Fields("ItmStk").Value
                        End If
                        RS.MoveNext()
                    End While
                End If
            Else
                ' A nonzero qty is costed as given instead of the stock balance.
                StkQty = qty
            End If

            'Negative Stk entry
            SqlStr = " select sum(v145) as negstk from (  "
            ' NegQty becomes the total of the negative quantities up to the date under the same
            ' filters, so it is zero or negative. The layer loop subtracts it from the earliest
            ' receipts.
            SqlStr = SqlStr & " select v145 from tran2 where trantype=1 and vchcode<>" & vchcode _
                & " and mastercode1=" & ItemCode & " and mastercode2=" & MCCode _
                & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) _
                & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            SqlStr = SqlStr & " and vchtype in (9,2) and adjrectype not in (25,8)  and v145<0"
            SqlStr = SqlStr & " union all"
            SqlStr = SqlStr & " select v145 from tran2 where trantype=1 and vchcode<>" & vchcode _
                & " and mastercode1=" & ItemCode & " and mastercode2=" & MCCode _
                & " and dated <=  " & SqlFormatter.FormatDateLiteral(Dated, 0, False) _
                & "  and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            SqlStr = SqlStr & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36)  and v145<0"
            SqlStr = SqlStr & " ) as v  "
            If RS.State = 1 Then RS.Close()
            Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            NegQty = 0
            If RS.RecordCount > 0 Then
                While Not RS.EOF
                    If Not IsDBNull(RS.Fields("negstk").Value) Then
                        NegQty = RS.Fields("negstk").Value
                    End If
                    RS.MoveNext()
                End While
            End If
            ' The opening rows and positive transaction rows together form the layers. Column
            ' names come from the first branch, so v1 and v4 also carry v145 and v151 for
            ' transaction rows.
            SqlStr = " select * from ( "
            SqlStr = SqlStr & " select v1,v4,0 as vchtype,'' as dated,0 as vchcode from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " and v1>0 "
            SqlStr = SqlStr & " union all"
            SqlStr = SqlStr & " select v145,v151,vchtype,dated,vchcode from tran2 where trantype=1 and mastercode1=" & ItemCode _
                & " and vchcode<>" & vchcode & " and mastercode2=" & MCCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) _
                & " and v145>0 and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            SqlStr = SqlStr & " and vchtype in (9,2) and adjrectype not in (25,8)"
            SqlStr = SqlStr & " union all"
            SqlStr = SqlStr & " select v145,v151,vchtype,dated,vchcode from tran2 where trantype=1 and mastercode1=" & ItemCode _
                & " and vchcode<>" & vchcode & " and mastercode2=" & MCCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) _
                & " and v145>0 and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
            SqlStr = SqlStr & " and vchtype not in (12,13,26,27,30,31,32,39,9,2,36)"
            SqlStr = SqlStr & " ) as v order by dated,vchcode,vchtype asc"

            If RS.State = 1 Then RS.Close()
            Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            NoofTrans = 0
            For NoofTrans = 0 To 999
                QtyArr(NoofTrans) = 0
                Rate_Main_Purch(NoofTrans) = 0
                Purch_value(NoofTrans) = 0
            Next
            NoofTrans = 0
            If RS.RecordCount > 0 Then
                While Not RS.EOF
                    'Calculate Avaliable Qty and Rate for this Vch
                    If StkQty >= 0 Then
                        OPQty = 0 : OpAmt = 0 : OpRate = 0
                        OPQty = CDbl(RS.Fields("v1").Value) + NegQty
                        OpAmt = RS.Fields("v4").Value
                        ' The rate uses the row's full quantity, so absorbing issues reduces the
                        ' layer's amount but never changes its rate. The query keeps only positive
                        ' quantities, so the division is safe.
                        OpRate = OpAmt / CDbl(RS.Fields("v1").Value)
                        OpAmt = OpRate * OPQty
                        ' If this layer did not cover the shortfall, NegQty keeps the remaining
                        ' negative for the next row.
                        If CDbl(RS.Fields("v1").Value) + NegQty > 0 Then
                            NegQty = NegQty
                        Else
                            NegQty = CDbl(RS.Fields("v1").Value) + NegQty
                        End If

                        If OPQty > 0 Then
                            NegQty = 0
                            ' When the write index reaches the upper bound, all three arrays grow
                            ' by another 1000 slots with their contents preserved.
                            If NoofTrans >= UBound(QtyArr) Then
                                ReDim Preserve QtyArr(UBound(QtyArr) + 1000)
                                ReDim Preserve Rate_Main_Purch(UBound(Rate_Main_Purch) + 1000)
                                ReDim Preserve Purch_value(UBound(Purch_value) + 1000)
                            End If
                            QtyArr(NoofTrans) = OPQty
                            Rate_Main_Purch(NoofTrans) = OpRate
                            Purch_value(NoofTrans) = OpAmt
                            NoofTrans = NoofTrans + 1
                        End If
                    Else
                        ' With a negative stock quantity no layers are stored. OpRate ends as the
                        ' rate of the last receipt row in sort order, and that becomes the result.
                        OpRate = 0
                        OpRate = CDbl(RS.Fields("v4").Value) / CDbl(RS.Fields("v1").Value)
                    End If
                    RS.MoveNext()
                End While
            End If
            'Calculate for stkl
            If StkQty > 0 Then
                ''many transaction fall in this case so use for
                OPQty = StkQty : OpAmt = 0 : OpRate = 0 : QtyPartConsume = 0 : RemRate = 0
                ' Costs StkQty from the layers. Layers are taken whole in order, and the remainder
                ' is priced at the next layer's rate. Example: layers 15 at 4 (60) and 20 at 5
                ' with StkQty 25 give 60 + 10 × 5 = 110, and 110 / 25 = 4.4.
                For NoofTrans = 0 To UBound(QtyArr)
                    ' A layer is taken whole only when it is smaller than the quantity still to
                    ' cost. A layer exactly equal to the remainder falls to the partial branch and
                    ' is priced in full there.
                    If QtyArr(NoofTrans) <> 0 AndAlso QtyArr(NoofTrans) - OPQty < 0 Then
                        OPQty = OPQty - QtyArr(NoofTrans)
                        OpAmt = OpAmt + Purch_value(NoofTrans)
                        RemRate = Rate_Main_Purch(NoofTrans)
                    Else
                        If QtyArr(NoofTrans) <> 0 Then
                            If OPQty < 0 Then
                                QtyPartConsume = OPQty * -1 * Rate_Main_Purch(NoofTrans)
                            Else
                                QtyPartConsume = OPQty * Rate_Main_Purch(NoofTrans)
                            End If

                            OpAmt = OpAmt + QtyPartConsume : Exit For
                        Else
                            ' The first empty slot means the layers ran out. The remainder is then
                            ' priced at the last whole layer's rate; for example, one layer of 15
                            ' at 4 with StkQty 25 gives 60 + 10 × 4 = 100, a rate of 4.
                            If OPQty < 0 Then
                                QtyPartConsume = (OPQty * -1) * RemRate
                            Else
                                QtyPartConsume = OPQty * RemRate
                            End If
                            OpAmt = OpAmt + QtyPartConsume : Exit For
                        End If
                    End If
                Next
                ' StkQty is positive here, so the average cannot divide by zero.
                OpRate = OpAmt / StkQty
            End If

            ' When StkQty is 0, the costing loop is skipped. OpRate then holds the last processed
            ' row's rate, or 0 if there were no rows.
            LastPrice1stpurch = OpRate

        ElseIf ValuationMethod = 3 Then

            ' Method 3 for a voucher with vchcode 0 reads the latest stock-ledger row on or before
            ' the date. It uses BalAmt / BalQty rounded, or the stored Price when the balance
            ' quantity is zero.
            If vchcode = 0 Then
                SqlStr = "select top 1 BalQty,BalQtyAlt,BalQtySub,BalAmt,Price from tb_stockledger where mastercode1 = " & ItemCode & " and mastercode2 = " & MCCode & " and date <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""

                SqlStr = SqlStr & " order by date desc"

                If RS.State = 1 Then RS.Close()
                Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                balamt = 0 : balqty = 0
                While Not RS.EOF
                    If Not IsDBNull(RS.Fields("BalQty").Value) Then balqty = RS.Fields("BalQty").Value
                    If Not IsDBNull(RS.Fields("BalAmt").Value) Then balamt = RS.Fields("BalAmt").Value

                    If balqty <> 0 Then
                        LastPrice1stpurch = CDbl(NumberToWords.FormatAmount(balamt / balqty, StkM))
                    Else
                        If Not IsDBNull(RS.Fields("Price").Value) Then LastPrice1stpurch = RS.Fields("Price").Value
                    End If
                    RS.MoveNext()
                End While

            Else
                ' For an existing voucher with qty 0, a running balance and value are replayed
                ' from opening stock through every earlier voucher. A nonzero qty returns Price
                ' instead.
                If qty = 0 Then
                    SqlStr = ""
                    SqlStr = SqlStr & "select sum(v1) as MainOpnStock,sum(v4) as OpnValue from masteropnitem" _
                        & " where mastercode1=" & ItemCode & "" _
                        & " and mastercode2=" & MCCode & " "

                    If RS.State = 1 Then RS.Close()
                    Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    ' balqty is the running quantity, balqty2 the quantity after the last receipt,
                    ' and prevprice1 the running stock value. All three start from the opening
                    ' totals.
                    PurMain = 0 : PurTot = 0 : balqty = 0 : balqty2 = 0 : prevprice1 = 0 : balamount = 0
                    If RS.RecordCount > 0 Then
                        If Not IsDBNull(RS.Fields("MainOpnStock").Value) Then balqty = RS.Fields("MainOpnStock").Value
                        If Not IsDBNull(RS.Fields("MainOpnStock").Value) Then balqty2 = RS.Fields("MainOpnStock").Value
                        If Not IsDBNull(RS.Fields("OpnValue").Value) Then prevprice1 = RS.Fields("OpnValue").Value
                    End If

                    ' Grouping by voucher gives one net quantity and amount per voucher. The
                    ' vouchers are replayed in date, type and number order.
                    SqlStr = "select dated,vchcode,vchno,vchtype"
                    SqlStr = SqlStr & ",sum(V145) as T_Main,sum(V151) as T_Total from ("
                    SqlStr = SqlStr & " select dated,vchcode,vchno,vchtype"
                    SqlStr = SqlStr & ",v145,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode _
                        & " and vchcode<>" & vchcode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & SqlStr2 _
                        & " and mastercode2=" & MCCode _
                        & " and seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)  "
                    SqlStr = SqlStr & " union all "
                    SqlStr = SqlStr & " select dated,vchcode,vchno,vchtype"
                    SqlStr = SqlStr & ",v145,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode _
                        & " and vchcode<>" & vchcode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) _
                        & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) "
                    SqlStr = SqlStr & " ) as v group by dated,vchcode,vchno,vchtype order by dated,vchtype,vchno"
                    If RS.State = 1 Then RS.Close()
                    Call RS.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    While Not RS.EOF
                        PurTot = 0
                        If Not IsDBNull(RS.Fields("T_Main").Value) Then PurMain = RS.Fields("T_Main").Value
                        If Not IsDBNull(RS.Fields("T_Total").Value) Then PurTot = RS.Fields("T_Total").Value
                        balqty = balqty + PurMain

                        ' A positive quantity is a receipt. For most types, its amount is added to
                        ' the running value. For types 9 and 3 the value is rescaled at the
                        ' previous average instead, so their own amount is ignored.
                        If PurMain > 0 Then
                            If balqty2 < 0 And prevprice1 < 0 Then
                                If RS.Fields("vchtype").Value = 9 Or RS.Fields("vchtype").Value = 3 Then
                                    prevprice1 = prevprice1
                                    prevprice1 = prevprice1 / balqty2 * PurMain + prevprice1
                                Else
                                    prevprice1 = PurTot
                                    prevprice1 = CDbl(NumberToWords.FormatAmount(prevprice1 / PurMain, StkM)) * balqty
                                End If
                            Else
                                If RS.Fields("vchtype").Value = 9 Or RS.Fields("vchtype").Value = 3 Then
                                    prevprice1 = prevprice1
                                    If balqty2 <> 0 Then prevprice1 = CDbl(NumberToWords.FormatAmount(prevprice1 / balqty2, StkM)) * balqty
                                Else
                                    ' A receipt larger than the new balance means the balance was
                                    ' negative before it. Value and receipt amount are then
                                    ' combined into a rate per received unit, which is applied to
                                    ' the new balance.
                                    If (PurMain > balqty) Then
                                        prevprice1 = prevprice1 + PurTot
                                        prevprice1 = CDbl(NumberToWords.FormatAmount(prevprice1 / PurMain, StkM)) * balqty
                                    Else
                                        prevprice1 = prevprice1 + PurTot
                                    End If
                                End If
                            End If
                            balqty2 = balqty
                        Else
                            ' A zero-quantity voucher changes only the value: type 10 subtracts
                            ' its amount, and other types add it.
                            If PurMain = 0 Then
                                If RS.Fields("vchtype").Value = 10 Then
                                    prevprice1 = prevprice1 - PurTot
                                Else
                                    prevprice1 = prevprice1 + PurTot
                                End If
                            Else
                                If balqty2 < 0 And prevprice1 < 0 Then
                                    prevprice1 = prevprice1
                                Else
                                    ' Issues keep the average and scale the value to the new
                                    ' balance. For example, opening 10 worth 50, then a receipt of
                                    ' 5 for 30, gives 15 worth 80. An issue of 3 then gives 12 ×
                                    ' 80/15 = 64, a final rate of 5.33 at two decimals.
                                    If balqty2 <> 0 Then balamount = prevprice1 / balqty2
                                    balqty2 = balqty
                                    prevprice1 = balamount * balqty
                                End If
                            End If
                        End If

                        ' A negative balance is given a negative value, so the final division
                        ' still yields a positive rate.
                        If balqty < 0 And prevprice1 > 0 Then
                            prevprice1 = prevprice1 * -1
                        End If
                        RS.MoveNext()
                    End While

                    ' With a zero closing balance, the raw running value is returned rather than
                    ' divided.
                    If balqty <> 0 Then
                        LastPrice1stpurch = CDbl(NumberToWords.FormatAmount(prevprice1 / balqty, StkM))
                    Else
                        LastPrice1stpurch = prevprice1
                    End If

                Else
                    LastPrice1stpurch = Price
                End If
            End If


        End If

        ' Every branch ends here. The shared recordset is closed, and the chosen rate is rounded
        ' to StkM decimals, with CDbl turning the FormatAmount result back into a Double.
        If RS.State = 1 Then RS.Close()
        If LastPrice1stpurch <> 0 Then
            ItemCosting_Main = CDbl(NumberToWords.FormatAmount(LastPrice1stpurch, StkM))
        Else
            ' A zero rate is passed through the same formatting, so callers get a zero rounded to
            ' the same decimals.
            ItemCosting_Main = CDbl(NumberToWords.FormatAmount(0, StkM))
        End If

    End Function

#End Region

End Class
