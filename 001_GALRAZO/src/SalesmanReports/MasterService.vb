' Works out a per-unit cost rate for one item as of a given date. It reads opening stock from
' masteropnitem, item fields from Master1, and voucher rows from tran2 and tran1, all through
' DatabaseHandles.Connection2. StkValueMethod picks the path: methods 1 and 2 start from a stored
' Master1 rate and let later sources override it, method 5 copies a Master1 field, method 0 takes
' the rate of the first row with positive quantity, and method 3 replays transactions in date
' order to keep a running quantity and value. One recordset, rsChk, is reused for every query and
' closed before each reopen. Every path reaches the DecPla label, which closes the recordset and
' formats the rate to two decimals.
Imports GALRAZO
Imports VB = Microsoft.VisualBasic
Imports System.Management
Imports [VARIANT] = System.Object
Imports ADODB
Partial Public Class MasterService

    ''' <summary>
    ''' ItemCode is concatenated into each query as mastercode1 or Code, and Dated bounds every
    ''' tran2 read with dated &lt;= Dated. A StkValueMethod other than 0, 1, 2, 3 or 5 matches no
    ''' branch, so vAvgRate stays 0 and the function returns 0 formatted to two places.
    ''' </summary>
    Public Function CostSheetCostingWoMCWise(ByVal ItemCode As Long, ByVal Dated As Date, ByVal StkValueMethod As Integer) As Double
        Dim vAvgRate As Double = 0
        Dim DecPlace As Integer
        Dim SQuery As String
        Dim rsChk As New ADODB.Recordset
        ' A client-side cursor makes RecordCount reflect the fetched rows, and every RecordCount >
        ' 0 check below relies on that.
        rsChk.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        SQuery = "Select v1,v8 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If rsChk.State = 1 Then rsChk.Close()
        rsChk.Open(SQuery, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsChk.RecordCount > 0 Then
            ' v8 of this configuration row sets the decimal places used to round intermediate
            ' rates in method 3; with no row, DecPlace stays 0.
            DecPlace = rsChk.Fields("v8").Value
        End If


        Dim TransCriteria As String

        ' Voucher types 9 and 2 are excluded here but brought back by the second branch of each
        ' union that uses this filter, and only when adjrectype is not 25 or 8.
        TransCriteria = "and vchtype not in (12,13,26,27,30,31,32,39,9,2,0,36,42,43,44)"


        Dim rsFind As New ADODB.Recordset
        Dim Qry As String = ""


        Dim Qty As Double = 0

        ' Qty starts as the opening quantity plus the summed tran2 v145 up to Dated for methods 1,
        ' 5 and 2; for every other method it starts at 0.
        If StkValueMethod = 1 Or StkValueMethod = 5 Or StkValueMethod = 2 Then
            Qry = "select sum(v1) as MainOpnStock,sum(v4) as MainOpnAmt from masteropnitem where mastercode1=" & ItemCode & ""
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsChk.RecordCount > 0 Then
                If Not IsDBNull(rsChk.Fields("MainOpnStock").Value) Then
                    Qty = rsChk.Fields("MainOpnStock").Value
                End If
            End If


            Qry = ""
            ' The first branch of the union also drops vouchers whose tran1 seriescode is in the
            ' listed set, while the second branch applies no series filter.
            Qry = "select sum(V145) as T_Main from ( " & _
                  "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & TransCriteria & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & _
                  " union all " & _
                  "select v145 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and vchtype in (9,2) and adjrectype not in (25,8) " & _
                  " ) as v "
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsChk.RecordCount > 0 Then
                If Not IsDBNull(rsChk.Fields("T_Main").Value) Then
                    Qty = Qty + rsChk.Fields("T_Main").Value
                End If
            End If
        Else
            Qty = 0
        End If

        Dim LastRate As Double = 0

        Qry = ""
        ' LastRate is overwritten by each source in turn, so the last one that yields a value
        ' wins. With V22 = 12, an opening stock of 100 units worth 1100 gives 11, and a latest
        ' type 2 row of 5 units worth 60 then gives 12.
        If StkValueMethod = 1 Then
            Qry = "select V22 from Master1 where Code=" & ItemCode & ""
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsChk.RecordCount > 0 Then
                While rsChk.EOF = False
                    If Not IsDBNull(rsChk.Fields("V22").Value) Then
                        LastRate = rsChk.Fields("V22").Value
                    End If
                    rsChk.MoveNext()
                End While
            End If

            ''Purchase Rate
            Qry = "select sum(v1) as MQty,Sum(v4) as MAmt from masteropnitem where mastercode1=" & ItemCode & "  "
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsChk.RecordCount > 0 Then
                While rsChk.EOF = False
                    ' The opening rate replaces V22 only when the summed opening quantity is
                    ' present and non-zero.
                    If Not IsDBNull(rsChk.Fields("MQty").Value) AndAlso rsChk.Fields("MQty").Value <> 0 Then
                        LastRate = rsChk.Fields("MAmt").Value / rsChk.Fields("MQty").Value
                    End If
                    rsChk.MoveNext()
                End While
            End If

            ' TOP 1 with ORDER BY dated DESC picks the latest type 2 row on or before Dated; among
            ' rows with the same date, the query sets no further order.
            Qry = "select top 1 v145 ,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
            Qry = Qry & " order by dated desc "
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsChk.RecordCount > 0 Then
                While rsChk.EOF = False
                    If Not IsDBNull(rsChk.Fields("v145").Value) Then
                        LastRate = rsChk.Fields("v151").Value / rsChk.Fields("v145").Value
                    End If
                    rsChk.MoveNext()
                End While
            End If

            ' If every source left LastRate at 0, vAvgRate stays 0 and the result is 0.
            If LastRate <> 0 Then
                vAvgRate = LastRate
                GoTo DecPla
            End If
        ElseIf StkValueMethod = 5 Then
            Qry = "select v31 from master1 where code=" & ItemCode & " "
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsChk.RecordCount > 0 Then
                While rsChk.EOF = False
                    ' v31 is copied without a null check; if several rows came back, the last one
                    ' read would be kept.
                    vAvgRate = rsChk.Fields("v31").Value
                    rsChk.MoveNext()
                End While
                GoTo DecPla
            End If

        ElseIf StkValueMethod = 2 Then
            ' Method 2 mirrors method 1, but it starts from V19 and then uses the latest type 9
            ' row, with no opening-stock step in between.
            Qry = "select v19 from Master1 where Code=" & ItemCode & ""
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsChk.RecordCount > 0 Then
                While rsChk.EOF = False
                    If Not IsDBNull(rsChk.Fields("V19").Value) Then
                        LastRate = rsChk.Fields("V19").Value
                    End If
                    rsChk.MoveNext()
                End While
            End If

            Qry = "select top 1 v145,v146,v147,v151 from tran2 where mastercode1=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  "
            Qry = Qry & " order by dated desc "
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsChk.RecordCount > 0 Then
                While rsChk.EOF = False
                    If Not IsDBNull(rsChk.Fields("v145").Value) Then
                        ' v145 is negated before dividing, so a row with v145 of -4 and v151 of 48
                        ' gives a rate of 12.
                        LastRate = rsChk.Fields("v151").Value / (rsChk.Fields("v145").Value * -1)
                    End If
                    rsChk.MoveNext()
                End While
            End If

            If LastRate <> 0 Then
                vAvgRate = LastRate
                GoTo DecPla
            End If

        ElseIf StkValueMethod = 0 Then

            ' Opening rows carry vchcode 0, so ORDER BY vchcode places them ahead of any
            ' transaction with a higher vchcode. The opening rate is therefore tried before
            ' voucher rates.
            Qry = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & ItemCode & ""
            Qry = Qry & "   union all"
            Qry = Qry & " select  v145,v151,vchcode from tran2 where mastercode1=" & ItemCode & " and vchtype in (3,2,5 ,8,6,4) and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            ' Vouchers whose tran1 row has vchtype 9 or 2 together with adjrectype 25 or 8 are
            ' left out of the rate search.
            Qry = Qry & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)) "
            Qry = Qry & "   ) as v order by vchcode asc"
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            Dim vBasicItemAmt, vReduceItemAmt, ReduceQtyTmp, ReduceQty, vReduceValue, vSrno As Double
            vBasicItemAmt = 0 : vReduceItemAmt = 0 : ReduceQtyTmp = 0 : ReduceQty = 0 : vReduceValue = 0 : vSrno = 0
            ReduceQty = 0
            If rsChk.RecordCount > 0 Then
                While rsChk.EOF = False
                    ' vSrno starts at 0, so the first row with a positive quantity sets the
                    ' rate from its own value over quantity and leaves the loop. Opening stock of
                    ' 10 units worth 150 gives 15.
                    If rsChk.Fields("v1").Value - vSrno >= 0 AndAlso rsChk.Fields("v1").Value <> 0 Then
                        vBasicItemAmt = rsChk.Fields("v4").Value / rsChk.Fields("v1").Value
                        ReduceQtyTmp = 0
                        GoTo ExitPuAmt1
                    ElseIf rsChk.Fields("v1").Value - ReduceQty <= 0 And ReduceQty <> 0 Then
                        If ReduceQtyTmp = 0 Then
                            ReduceQty = vSrno - rsChk.Fields("v1").Value
                            vSrno = rsChk.Fields("v1").Value - vAvgRate
                            ReduceQtyTmp = 1
                        Else
                            ReduceQty = ReduceQty - rsChk.Fields("v1").Value
                            vSrno = rsChk.Fields("v1").Value
                        End If
                        vReduceValue = rsChk.Fields("v4").Value / rsChk.Fields("v1").Value * vSrno
                        vBasicItemAmt = vBasicItemAmt + vReduceValue
                        Qty = Qty + rsChk.Fields("v1").Value
                        ReduceQtyTmp = 1
                    ElseIf rsChk.Fields("v1").Value - ReduceQty >= 0 And ReduceQty <> 0 Then
                        Qty = Qty + rsChk.Fields("v1").Value
                        ReduceQty = rsChk.Fields("v4").Value / rsChk.Fields("v1").Value * ReduceQty
                        vBasicItemAmt = vBasicItemAmt + ReduceQty
                        ReduceQty = 0
                        ReduceQtyTmp = 1
                    End If
                    rsChk.MoveNext()
                End While
            End If
' Reached either by the jump or by finishing the loop. When no row had a positive quantity,
' vBasicItemAmt is still 0 and the rate returned is 0.
ExitPuAmt1:
            If ReduceQtyTmp = 0 Then
                vAvgRate = vBasicItemAmt
            ElseIf ReduceQtyTmp = 1 Then
                If Qty < 0 Then
                    vAvgRate = vBasicItemAmt
                Else
                    vAvgRate = vBasicItemAmt
                End If
            End If

        ElseIf StkValueMethod = 3 Then

            ' ItemOpnStockQty is the running quantity and ItemOpnStockValuet the running value.
            ' ItemOpnStockValue is loaded from MainOpnStock and later set from ItemOpnStockQty, so
            ' it holds the quantity as of the previous row.
            Dim ItemOpnStockQty, ItemOpnStockValue, ItemOpnStockValuet, vMainItemQty, vMainItemQtyValue, vValue As Double
            Qry = ""
            Qry = Qry & "select sum(v1) as MainOpnStock,sum(v4) as OpnValue from masteropnitem where mastercode1=" & ItemCode & "  "
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            vMainItemQty = 0 : vMainItemQtyValue = 0 : ItemOpnStockQty = 0 : ItemOpnStockValue = 0 : ItemOpnStockValuet = 0 : vValue = 0
            If rsChk.RecordCount > 0 Then
                If Not IsDBNull(rsChk.Fields("MainOpnStock").Value) Then
                    ItemOpnStockQty = rsChk.Fields("MainOpnStock").Value
                End If
                If Not IsDBNull(rsChk.Fields("MainOpnStock").Value) Then
                    ItemOpnStockValue = rsChk.Fields("MainOpnStock").Value
                End If
                If Not IsDBNull(rsChk.Fields("OpnValue").Value) Then
                    ItemOpnStockValuet = rsChk.Fields("OpnValue").Value
                End If
            End If

            ' Rows are summed per voucher line and ordered by date, then vchtype, then vchno, so
            ' the replay below processes stock movements in that order.
            Qry = "select dated,vchcode,vchno,vchtype,srno"
            Qry = Qry & ",sum(V145) as T_Main,sum(V151) as T_Total from ("
            Qry = Qry & " select dated,vchcode,vchno,vchtype,srno"
            Qry = Qry & ",v145,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & TransCriteria & "  and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  " & _
                       " union all "
            Qry = Qry & " select dated,vchcode,vchno,vchtype,srno"
            Qry = Qry & ",v145,v151 from tran2 where trantype=1 and mastercode1=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & "  and vchtype in (9,2) and adjrectype not in (25,8) " & _
                     " ) as v group by dated,vchcode,vchno,vchtype,srno order by dated,vchtype,vchno"
            If rsChk.State = 1 Then rsChk.Close()
            rsChk.Open(Qry, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            While rsChk.EOF = False



                vValue = 0
                If Not IsDBNull(rsChk.Fields("T_Main").Value) Then
                    vMainItemQty = rsChk.Fields("T_Main").Value
                End If

                If Not IsDBNull(rsChk.Fields("T_Total").Value) Then
                    vValue = rsChk.Fields("T_Total").Value
                End If

                ' The row's quantity is added first, so ItemOpnStockQty below is the quantity
                ' after this row, and ItemOpnStockValue is the quantity before it.
                ItemOpnStockQty = ItemOpnStockQty + vMainItemQty
                If vMainItemQty > 0 Then
                    ' When both the previous quantity and the value are negative, types 9 and 3
                    ' extend the current rate by the incoming quantity. With -10 units worth -100
                    ' and 4 coming in, the value becomes -100 / -10 * 4 - 100 = -60.
                    If ItemOpnStockValue < 0 And ItemOpnStockValuet < 0 Then
                        If rsChk.Fields("vchtype").Value = 9 Or rsChk.Fields("vchtype").Value = 3 Then
                            ItemOpnStockValuet = ItemOpnStockValuet
                            ItemOpnStockValuet = ItemOpnStockValuet / ItemOpnStockValue * vMainItemQty + ItemOpnStockValuet
                        Else
                            ' Other types restart the value at this row's rounded rate times the
                            ' new quantity. For example, 15 units worth 180 in, with 5 units now
                            ' held, gives 12 * 5 = 60.
                            ItemOpnStockValuet = vValue
                            ItemOpnStockValuet = CDbl(NumberToWords.FormatAmount(ItemOpnStockValuet / vMainItemQty, DecPlace)) * ItemOpnStockQty

                        End If
                    Else
                        If rsChk.Fields("vchtype").Value = 9 Or rsChk.Fields("vchtype").Value = 3 Then
                            ItemOpnStockValuet = ItemOpnStockValuet
                            ' Types 9 and 3 keep the previous rate, rounded to DecPlace, and apply
                            ' it to the new quantity.
                            ItemOpnStockValuet = CDbl(NumberToWords.FormatAmount(ItemOpnStockValuet / ItemOpnStockValue, DecPlace)) * ItemOpnStockQty
                        Else
                            ' Incoming quantity exceeds the new total only when the previous
                            ' quantity was below zero. Starting at -2 units worth 0, 6 units worth
                            ' 72 come in: the value is 72, the rate is 72 / 6 = 12, and 4 units
                            ' give 48.
                            If vMainItemQty > ItemOpnStockQty Then
                                ItemOpnStockValuet = ItemOpnStockValuet + vValue
                                ItemOpnStockValuet = CDbl(NumberToWords.FormatAmount(ItemOpnStockValuet / vMainItemQty, DecPlace)) * ItemOpnStockQty
                            Else
                                ' Otherwise the incoming value is simply added: 10 units worth 100
                                ' plus 5 units worth 60 gives 160 for 15 units.
                                ItemOpnStockValuet = ItemOpnStockValuet + vValue
                            End If
                        End If
                    End If
                    ItemOpnStockValue = ItemOpnStockQty

                ElseIf vMainItemQty = 0 Then
                    ' A row with no quantity adjusts only the value. Type 10 subtracts it and
                    ' every other type adds it.
                    If rsChk.Fields("vchtype").Value = 10 Then
                        ItemOpnStockValuet = ItemOpnStockValuet - vValue
                    Else
                        ItemOpnStockValuet = ItemOpnStockValuet + vValue
                    End If
                Else
                    ' For an outgoing row, the value is left untouched while both the previous
                    ' quantity and the value are negative.
                    If ItemOpnStockValue < 0 And ItemOpnStockValuet < 0 Then
                        ItemOpnStockValuet = ItemOpnStockValuet
                    Else
                        If Not ItemOpnStockValue = 0 Then
                            ' When the previous quantity is 0, vMainItemQtyValue keeps its last
                            ' rate, which starts at 0. Otherwise the issue is costed at the
                            ' previous rate: 15 units worth 160 with 5 going out leaves 10 *
                            ' 10.666... = 106.67.
                            vMainItemQtyValue = ItemOpnStockValuet / ItemOpnStockValue
                        End If
                        ItemOpnStockValue = ItemOpnStockQty
                        ItemOpnStockValuet = vMainItemQtyValue * ItemOpnStockQty

                    End If

                End If
                ' A negative quantity with a positive value has the value's sign flipped, so both
                ' carry the same sign into the next row.
                If ItemOpnStockQty < 0 And ItemOpnStockValuet > 0 Then
                    ItemOpnStockValuet = ItemOpnStockValuet * -1
                End If

                rsChk.MoveNext()
            End While
            ' The final rate is the running value over the running quantity, rounded to DecPlace.
            ' With zero quantity, the running value itself is returned as the rate.
            If Not ItemOpnStockQty = 0 Then
                vAvgRate = CDbl(NumberToWords.FormatAmount(ItemOpnStockValuet / ItemOpnStockQty, DecPlace))
            Else
                vAvgRate = ItemOpnStockValuet
            End If

        End If
' Shared exit for every method: it closes rsChk and returns the rate formatted to two decimal
' places.
DecPla:
        If rsChk.State = 1 Then rsChk.Close()
        If Not vAvgRate = 0 Then
            CostSheetCostingWoMCWise = NumberToWords.FormatAmount(vAvgRate, 2)
        Else
            CostSheetCostingWoMCWise = NumberToWords.FormatAmount(0, 2)
        End If
    End Function

End Class
