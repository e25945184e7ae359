' Works out a per-unit cost rate for an item under a given MCCode, and reads an item's tax
' category code, by querying the Configuration2, Master1, masteropnitem, tran2, tran1 and
' tb_stockledger tables over DatabaseHandles.Connection2 with ADO recordsets. ItemCosting_Sub
' first reads a global costing method and rounding digits, lets a flagged item replace the method
' with its own, then branches on that method to build the rate from master fields, opening stock,
' the latest voucher of one type, the stock ledger balance, or a running average replayed voucher
' by voucher up to Dated. Each function reuses a single recordset, closing it before every reopen
' and once more at the end. Both fall back to zero when nothing is found.
Partial Public Class NewMasterService

#Region "Function For Item Costing (Percentage)"
    ''' <summary>
    ''' Returns the rate after FormatAmount with IRD digits. For methods 1, 2 and 5, and for method
    ''' 3 when vchcode is nonzero, a nonzero qty simply returns the caller's Price. Only qty = 0
    ''' triggers the lookups. Method 0 ignores qty and Price. Method 3 with vchcode = 0 ignores qty.
    ''' A method value outside 0, 1, 2, 3 and 5 leaves DPR at 0, so the result is zero.
    ''' </summary>
    Public Function ItemCosting_Sub(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, Optional ByVal vchcode As Double = 0, Optional ByVal Price As Double = 0) As Double
        ' IRD keeps 2 digits unless the Configuration2 row supplies v8. DPR holds the rate chosen
        ' by whichever branch runs.
        Dim IRD As Integer = 2
        Dim DPR As Double = 0
        Dim MRS As ADODB.Recordset
        Dim SSS As String
        SSS = "Select v1,v8 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        Dim CostingMethod As Integer = 0
        MRS = New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount, which every RecordCount > 0 test below
        ' depends on.
        MRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If MRS.State = 1 Then MRS.Close()
        MRS.Open(SSS, DatabaseHandles.Connection2, 2, 3)
        If MRS.RecordCount > 0 Then
            CostingMethod = MRS.Fields("v1").Value
            IRD = MRS.Fields("v8").Value
        End If
        SSS = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If MRS.State = 1 Then MRS.Close()
        MRS.Open(SSS, DatabaseHandles.Connection2, 2, 3)
        If MRS.RecordCount > 0 Then
            ' An item whose b23 is -1 uses its own method from v56 instead of the configured one.
            If MRS.Fields("b23").Value = -1 Then
                CostingMethod = MRS.Fields("v56").Value
            End If
        End If
        Dim OpnvAmt As Double, WO_Opnval As Double, OpnVRate As Double, VchFilter As String
        Dim strSql As String
        OpnvAmt = 0 : DPR = 0 : OpnVRate = 0
        VchFilter = "and vchtype not in (12,13,26,27,30,31,32,39,9,2,0,36,42,43,44)" '---------This is condition apply on stock exclude from sale order,purchase order,Material Bill of processing

        Dim Rs2 As New ADODB.Recordset
        strSql = ""
        If CostingMethod = 1 Or CostingMethod = 5 Or CostingMethod = 2 Then
            strSql = "select sum(v3) as MainOpnStock,sum(v4) as MainOpnAmt from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " "
            If MRS.State = 1 Then MRS.Close()
            MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
            If MRS.RecordCount > 0 Then
                If Not IsDBNull(MRS.Fields("MainOpnStock").Value) Then OpnvAmt = MRS.Fields("MainOpnStock").Value
            End If
            strSql = ""
            strSql = strSql & "select sum(V147) as T_Main from ( "
            ' The first arm drops the voucher types listed in VchFilter and vouchers in the listed
            ' series. The second arm adds back types 9 and 2, which VchFilter excludes, unless
            ' their adjrectype is 25 or 8.
            strSql = strSql & "select V147 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & VchFilter & " and mastercode2=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            strSql = strSql & " union all "
            strSql = strSql & "select V147 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) "
            strSql = strSql & " ) as v "
            If MRS.State = 1 Then MRS.Close()
            MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
            If MRS.RecordCount > 0 Then
                If Not IsDBNull(MRS.Fields("T_Main").Value) Then
                    OpnvAmt = OpnvAmt + MRS.Fields("T_Main").Value
                End If
            End If
        Else
            OpnvAmt = 0
        End If
        strSql = ""
        ' Each later source overwrites the earlier one: V24 first, then the opening average, then
        ' the latest type 2 voucher on or before Dated. Only a nonzero final rate is used, so if
        ' all three give zero, DPR stays 0.
        If CostingMethod = 1 Then
            If qty = 0 Then
                strSql = "select V24 from Master1 where Code=" & ItemCode & ""
                If MRS.State = 1 Then MRS.Close()
                MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                If MRS.RecordCount > 0 Then
                    Do While MRS.EOF = False
                        If Not IsDBNull(MRS.Fields("V24").Value) Then
                            OpnVRate = MRS.Fields("V24").Value
                        End If
                        MRS.MoveNext()
                    Loop
                End If
                strSql = "select sum(v3) as MQty,Sum(v4) as MAmt from masteropnitem where mastercode1=" & ItemCode & "   and mastercode2=" & MCCode & " "
                If MRS.State = 1 Then MRS.Close()
                MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                If MRS.RecordCount > 0 Then
                    Do While MRS.EOF = False
                        ' A zero or null opening quantity keeps the V24 rate. For example, 8
                        ' opening units worth 400 give 50.
                        If Not IsDBNull(MRS.Fields("MQty").Value) AndAlso CDbl(MRS.Fields("MQty").Value) <> 0 Then
                            OpnVRate = CDbl(MRS.Fields("MAmt").Value) / CDbl(MRS.Fields("MQty").Value)
                        End If
                        MRS.MoveNext()
                    Loop
                End If
                strSql = "select top 1 v147 ,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
                strSql = strSql & " and mastercode2=" & MCCode & " "
                strSql = strSql & " order by dated desc "
                If MRS.State = 1 Then MRS.Close()
                MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                If MRS.RecordCount > 0 Then
                    Do While MRS.EOF = False
                        If Not IsDBNull(MRS.Fields("v147").Value) Then
                            ' The latest voucher's value divided by its quantity, so v151 600 over
                            ' v147 12 gives 50.
                            OpnVRate = CDbl(MRS.Fields("v151").Value) / CDbl(MRS.Fields("v147").Value)
                        End If
                        MRS.MoveNext()
                    Loop
                End If
                If OpnVRate <> 0 Then
                    DPR = OpnVRate
                End If
            Else
                DPR = Price
            End If
        ElseIf CostingMethod = 5 Then
            If qty = 0 Then
                strSql = "select v31 from master1 where code=" & ItemCode & " "
                If MRS.State = 1 Then MRS.Close()
                MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                If MRS.RecordCount > 0 Then
                    Do While MRS.EOF = False
                        ' Method 5 takes the item's v31 directly, with no further lookup.
                        DPR = MRS.Fields("v31").Value
                        MRS.MoveNext()
                    Loop
                End If
            Else
                DPR = Price
            End If
        ElseIf CostingMethod = 2 Then
            If qty = 0 Then
                strSql = "select v21 from Master1 where Code=" & ItemCode & ""
                If MRS.State = 1 Then MRS.Close()
                MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                If MRS.RecordCount > 0 Then
                    Do While MRS.EOF = False
                        If Not IsDBNull(MRS.Fields("v21").Value) Then
                            OpnVRate = MRS.Fields("v21").Value
                        End If
                        MRS.MoveNext()
                    Loop
                End If
                strSql = "select top 1 v145,v146,v147,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  "
                strSql = strSql & " and mastercode2=" & MCCode & " "
                strSql = strSql & " order by dated desc "
                If MRS.State = 1 Then MRS.Close()
                MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                If MRS.RecordCount > 0 Then
                    Do While MRS.EOF = False
                        If Not IsDBNull(MRS.Fields("v147").Value) Then
                            ' The quantity is negated before dividing, so v147 of -10 with v151 of
                            ' 500 gives a rate of 50.
                            OpnVRate = CDbl(MRS.Fields("v151").Value) / CDbl(MRS.Fields("v147").Value * -1)
                        End If
                        MRS.MoveNext()
                    Loop
                End If
                If OpnVRate <> 0 Then
                    DPR = OpnVRate
                End If
            Else
                DPR = Price
            End If
        ElseIf CostingMethod = 0 Then
            ' Opening rows are tagged vchcode 0 and sort ahead of voucher rows with higher
            ' vchcodes. Voucher rows are types 3, 2, 5, 8, 6 and 4 up to Dated. Vouchers whose
            ' tran1 row has adjrectype 25 or 8 with type 9 or 2 are left out.
            strSql = " select * from ( select v3,v4,0 as vchcode from masteropnitem where mastercode1=" & ItemCode & ""
            strSql = strSql & " and mastercode2=" & MCCode & " "
            strSql = strSql & "   union all"
            strSql = strSql & " select  v147,v151,vchcode from tran2 where mastercode1=" & ItemCode & " and vchtype in (" & 3 & "," & 2 & "," & 5 & " ," & 8 & "," & 6 & "," & 4 & ") and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            strSql = strSql & " and mastercode2=" & MCCode & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (" & 9 & "," & 2 & ")) "
            strSql = strSql & "   ) as v order by vchcode asc"
            If MRS.State = 1 Then MRS.Close()
            MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
            Dim WO_OpnQty As Double, OpnvQty As Double, WO_Qty As Double
            Dim ChkNeg_Bit As Double, ChkNeg_Val As Double
            ChkNeg_Bit = 0 : WO_OpnQty = 0 : ChkNeg_Val = 0
            OpnvQty = 0 : WO_Opnval = 0 : WO_Qty = 0 : WO_OpnQty = 0
            If MRS.RecordCount > 0 Then
                Do While MRS.EOF = False
                    ' WO_Qty is still 0 here, so the first row whose quantity is positive sets
                    ' the rate v4 / v3 and ends the loop. Example: an opening of 20 units worth
                    ' 900 gives 45. Despite its name, OpnvQty holds that rate.
                    If CDbl(MRS.Fields("v3").Value) - WO_Qty > 0 Then
                        OpnvQty = CDbl(MRS.Fields("v4").Value) / CDbl(MRS.Fields("v3").Value)
                        WO_Opnval = 0
                        Exit Do
                    ElseIf CDbl(MRS.Fields("v3").Value) - WO_OpnQty <= 0 And WO_OpnQty <> 0 Then
                        If WO_Opnval = 0 Then
                            WO_OpnQty = WO_Qty - CDbl(MRS.Fields("v3").Value)
                            WO_Qty = CDbl(MRS.Fields("v3").Value) - DPR
                            WO_Opnval = 1
                        Else
                            WO_OpnQty = WO_OpnQty - CDbl(MRS.Fields("v3").Value)
                            WO_Qty = MRS.Fields("v3").Value
                        End If
                        ChkNeg_Val = CDbl(MRS.Fields("v4").Value) / CDbl(MRS.Fields("v3").Value) * WO_Qty
                        OpnvQty = OpnvQty + ChkNeg_Val
                        OpnvAmt = OpnvAmt + MRS.Fields("v3").Value
                        WO_Opnval = 1
                    ElseIf CDbl(MRS.Fields("v3").Value) - WO_OpnQty >= 0 And WO_OpnQty <> 0 Then
                        OpnvAmt = OpnvAmt + MRS.Fields("v3").Value
                        WO_OpnQty = CDbl(MRS.Fields("v4").Value) / CDbl(MRS.Fields("v3").Value) * WO_OpnQty
                        OpnvQty = OpnvQty + WO_OpnQty
                        WO_OpnQty = 0
                        WO_Opnval = 1
                    End If
                    MRS.MoveNext()
                Loop
            End If
            ' With WO_Opnval at 0, the rate found by the loop is used. If no row had a positive
            ' quantity, OpnvQty is still 0 and so is the result.
            If WO_Opnval = 0 Then
                DPR = OpnvQty
            ElseIf WO_Opnval = 1 Then
                If OpnvAmt < 0 Then
                    DPR = OpnvQty
                Else
                    DPR = OpnvQty
                End If
            End If
        ElseIf CostingMethod = 3 Then
            ' A zero vchcode reads the stored ledger balance. Any other vchcode replays the
            ' vouchers, provided qty is 0.
            If vchcode = 0 Then
                ' Only the most recent ledger row dated on or before Dated is read.
                strSql = "select top 1 BalQty,BalQtyAlt,BalQtySub,BalAmt,Price from tb_stockledger where mastercode1 = " & ItemCode & " and mastercode2 = " & MCCode & " and date <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " order by date desc"
                If MRS.State = 1 Then MRS.Close()
                MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                Dim BalQty As Double = 0, BalAmt As Double = 0
                Do While MRS.EOF = False
                    ' The quantity comes from BalQtySub, not from the BalQty column.
                    If Not IsDBNull(MRS.Fields("BalQtySub").Value) Then BalQty = MRS.Fields("BalQtySub").Value
                    If Not IsDBNull(MRS.Fields("BalAmt").Value) Then BalAmt = MRS.Fields("BalAmt").Value
                    If BalQty <> 0 Then
                        ' For example, a BalAmt of 2500 over 50 units gives 50. A zero quantity
                        ' falls back to the row's Price, and no ledger row leaves DPR at 0.
                        DPR = FormatAmount(BalAmt / BalQty, IRD)
                    Else
                        If Not IsDBNull(MRS.Fields("Price").Value) Then DPR = MRS.Fields("Price").Value
                    End If
                    MRS.MoveNext()
                Loop
            Else
                If qty = 0 Then
                    strSql = ""
                    ' The opening quantity seeds both the running stock (OpnStock) and the stock
                    ' before each voucher (MainOpnStock), and the opening value seeds OpnValue.
                    strSql = strSql & "select sum(v3) as MainOpnStock,sum(v4) as OpnValue from masteropnitem where mastercode1=" & ItemCode & " and mastercode2=" & MCCode & " "
                    If MRS.State = 1 Then MRS.Close()
                    MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                    Dim MainOpnStock As Double = 0, T_Main As Double = 0, OpnStock As Double = 0, OpnValue As Double = 0, Last_Cost_Price As Double = 0
                    Dim Sale_Val As Double = 0
                    If MRS.RecordCount > 0 Then
                        If Not IsDBNull(MRS.Fields("MainOpnStock").Value) Then OpnStock = MRS.Fields("MainOpnStock").Value
                        If Not IsDBNull(MRS.Fields("MainOpnStock").Value) Then MainOpnStock = MRS.Fields("MainOpnStock").Value
                        If Not IsDBNull(MRS.Fields("OpnValue").Value) Then OpnValue = MRS.Fields("OpnValue").Value
                    End If

                    ' Rows are totalled per voucher using the same two-arm filter as above. They
                    ' are ordered by date, then vchtype, then vchno, so the replay runs in date
                    ' order.
                    strSql = "select dated,vchcode,vchno,vchtype"
                    strSql = strSql & ",sum(V147) as T_Main,sum(V151) as T_Total from ("
                    strSql = strSql & " select dated,vchcode,vchno,vchtype"
                    strSql = strSql & ",V147,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & VchFilter & " and mastercode2=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    strSql = strSql & " union all "
                    strSql = strSql & " select dated,vchcode,vchno,vchtype"
                    strSql = strSql & ",V147,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode2=" & MCCode & " and vchtype in (9,2) and adjrectype not in (25,8) "
                    strSql = strSql & " ) as v group by dated,vchcode,vchno,vchtype order by dated,vchtype,vchno"
                    If MRS.State = 1 Then MRS.Close()
                    MRS.Open(strSql, DatabaseHandles.Connection2, 2, 3)
                    Do While MRS.EOF = False


                        Sale_Val = 0
                        If Not IsDBNull(MRS.Fields("T_Main").Value) Then T_Main = MRS.Fields("T_Main").Value
                        If Not IsDBNull(MRS.Fields("T_Total").Value) Then Sale_Val = MRS.Fields("T_Total").Value
                        ' OpnStock becomes the stock after this voucher, while MainOpnStock still
                        ' holds the stock before it. Every branch below works from this pair.
                        OpnStock = OpnStock + T_Main
                        If T_Main > 0 Then
                            ' On an inward voucher while both stock and value are negative, the
                            ' value restarts from the voucher's own value (types 9 and 3 keep the
                            ' current value instead). It is then scaled per inward unit to the new
                            ' stock.
                            If MainOpnStock < 0 And OpnValue < 0 Then
                                If MRS.Fields("vchtype").Value = 9 Or MRS.Fields("vchtype").Value = 3 Then
                                    OpnValue = OpnValue
                                Else
                                    OpnValue = Sale_Val
                                End If
                                OpnValue = (OpnValue / T_Main) * OpnStock
                            Else
                                ' Types 9 and 3 keep the previous average cost and only rescale to
                                ' the new quantity. For example, 1000 for 10 units with 5 added
                                ' becomes 1500 for 15.
                                If MRS.Fields("vchtype").Value = 9 Or MRS.Fields("vchtype").Value = 3 Then
                                    OpnValue = OpnValue
                                    If MainOpnStock <> 0 Then OpnValue = (OpnValue / MainOpnStock) * OpnStock
                                ElseIf T_Main > OpnStock Then
                                    OpnValue = OpnValue + Sale_Val
                                    OpnValue = FormatAmount(OpnValue / T_Main, 2) * OpnStock
                                Else
                                    ' An ordinary inward adds the voucher value. For example, 10
                                    ' units worth 1000 plus 5 units worth 600 gives 15 units worth
                                    ' 1600.
                                    OpnValue = OpnValue + Sale_Val
                                End If
                            End If
                            MainOpnStock = OpnStock
                        Else
                            ' An outward or zero-quantity voucher normally revalues the remaining
                            ' stock at the last average cost. When both stock and value are
                            ' negative, value and MainOpnStock are left as they are.
                            If MainOpnStock < 0 And OpnValue < 0 Then
                                OpnValue = OpnValue
                            Else
                                If MainOpnStock <> 0 Then
                                    ' Last_Cost_Price carries over from earlier rows when the
                                    ' prior stock is zero. In the running example, 1600 / 15 gives
                                    ' 106.67, and 12 remaining units are then valued at 1280.
                                    Last_Cost_Price = OpnValue / MainOpnStock
                                End If
                                MainOpnStock = OpnStock
                                OpnValue = Last_Cost_Price * OpnStock
                            End If
                        End If
                        ' A positive value on negative stock is turned negative, so the final
                        ' division still yields a positive rate.
                        If OpnStock < 0 And OpnValue > 0 Then OpnValue = OpnValue * -1
                        MRS.MoveNext()
                    Loop
                    ' Continuing the example, 1280 / 12 gives 106.67 before formatting. At zero
                    ' stock the remaining value itself is returned.
                    If OpnStock <> 0 Then
                        DPR = OpnValue / OpnStock
                    Else
                        DPR = OpnValue
                    End If
                Else
                    DPR = Price
                End If
            End If
        End If
        If MRS.State = 1 Then MRS.Close()
        ' Both outcomes pass through FormatAmount with the configured IRD digits, so a zero rate
        ' is formatted the same way.
        If DPR <> 0 Then ItemCosting_Sub = FormatAmount(DPR, IRD) Else ItemCosting_Sub = FormatAmount(0, IRD)

    End Function
#End Region

    ''' <summary>
    ''' Returns the item's v40 from Master1 as its tax category code, or 0 when no Master1 row
    ''' matches ItemCode.
    ''' </summary>
    Public Function ItemTaxCate_CodeForModifyVch(ByVal ItemCode As Long) As Long
        Dim Tax_Categ_Cod As Long = 0
        Dim strSql As String = "Select v40 FROM Master1 where code = " & ItemCode & ""
        Dim Rs As ADODB.Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(strSql, DatabaseHandles.Connection2, 2, 3)
        If Rs.RecordCount > 0 Then
            Tax_Categ_Cod = Rs.Fields("v40").Value
        End If
        If Rs.State = 1 Then Rs.Close()
        Return Tax_Categ_Cod
    End Function

End Class
