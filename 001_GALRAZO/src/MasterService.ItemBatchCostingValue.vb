' Computes a stock value for one item (mastercode2), one mastercode1 code and optionally one
' batch, as of the Dated date, by reading batchdetails, master1, tran1 and Configuration2 through
' DatabaseHandles.CacheConnection. A costing method number comes from configuration and may be
' replaced by an item-level setting. That number selects one branch: methods 1, 5 and 2 multiply a
' stock quantity by a single rate, method 3 replays vouchers as a running average, and method 0
' walks earlier rows against the requested qty. One Recordset is reused for most of the queries,
' one after another, and is closed before each reopen.
Imports ADODB

Partial Public Class MasterService


    ''' <summary>
    ''' Sums are computed by the database. qty is read only by costing method 0. A blank or
    ''' whitespace BatchNo drops the batch condition from most queries, so rows of every batch of
    ''' the item are counted.
    ''' </summary>
    Public Function ItemBatchCostingValue(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal BatchNo As String, Optional ByVal vchcode As Double = 0) As Double
        Dim tmpreturn As Double = 0.0#
        Dim rsFcl As Recordset
        Dim strStatement As String
        Dim rstStock As Recordset
        Dim strSql As String
        ' Llocms holds the costing method number. It stays 0, which selects branch 0, when neither
        ' the configuration row nor the item row supplies one.
        Dim Llocms As Integer = 0

        ' Doubles single quotes so the batch number can sit inside the quoted SQL literals below;
        ' for example, A'1 becomes A''1.
        BatchNo = Replace(BatchNo, "'", "''")
        strSql = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        rsFcl = New Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the RecordCount
        ' > 0 checks on rsFcl below rely on.
        rsFcl.CursorLocation = CursorLocationEnum.adUseClient
        If rsFcl.State = 1 Then rsFcl.Close()
        ' Reads the company-wide default method first, so the item-level check that follows can
        ' override it.
        rsFcl.Open(strSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsFcl.RecordCount > 0 Then
            Llocms = rsFcl("v1").Value
        End If
        strSql = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If rsFcl.State = 1 Then rsFcl.Close()
        rsFcl.Open(strSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsFcl.RecordCount > 0 Then
            ' A b23 of -1 switches to the item's own method in v56. Any other b23 value, or a
            ' missing item row, keeps the configuration value.
            If rsFcl("b23").Value = -1 Then
                Llocms = rsFcl("v56").Value
            End If
        End If
        Dim OpnStock As Double
        Dim OpnValue As Double
        Dim OpnRate As Double
        Dim Filt1 As String
        OpnStock = 0
        OpnValue = 0
        OpnRate = 0
        ' Type 0 is left out because opening rows are counted separately. Types 9 and 2 are left
        ' out here and added back by the second half of the union, which leaves out the same
        ' series.
        Filt1 = "and vchtype not in (12,13,26,27,30,31,32,39,9,2,0,36,42,43,44)"

        rstStock = New Recordset
        strStatement = ""
        ' Only these three methods use OpnStock. Methods 0 and 3 build their own running quantity,
        ' so OpnStock starts at zero for them.
        If Llocms = 1 Or Llocms = 5 Or Llocms = 2 Then

            ' The opening quantity is the sum of vchtype 0 rows, with no date limit. Unlike the
            ' later queries, this one always filters on batchno, so a blank BatchNo is compared
            ' literally.
            strStatement = "select sum(MainQty) as MainOpnStock,sum(v5) as MainOpnAmt from batchdetails where vchtype=0 and  mastercode2=" & ItemCode & " and mastercode1=" & MCCode & " and batchno='" & BatchNo & "' "
            ' ADO raises an error when Open is called on a Recordset that is already open, so each
            ' query closes the shared object first.
            If rsFcl.State = 1 Then rsFcl.Close()
            rsFcl.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            If rsFcl.RecordCount > 0 Then
                ' SUM over no matching rows yields NULL. The NULL check then leaves OpnStock at
                ' zero.
                If IsDBNull(rsFcl.Fields("MainOpnStock").Value) = False Then
                    OpnStock = rsFcl.Fields("MainOpnStock").Value
                End If
            End If

            strStatement = ""
            strStatement = strStatement & "select sum(MainQty) as T_Main from ( "
            ' Movement rows dated on or before Dated count here, except vouchers whose tran1 row
            ' belongs to one of the listed series.
            strStatement = strStatement & "select MainQty from batchdetails where   mastercode2=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & Filt1 & " and mastercode1=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            strStatement = strStatement & " union all "
            strStatement = strStatement & "select MainQty from batchdetails where   mastercode2=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode1=" & MCCode & " and vchtype in (9,2) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            strStatement = strStatement & " ) as v "
            If rsFcl.State = 1 Then rsFcl.Close()
            rsFcl.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsFcl.RecordCount > 0 Then

                If IsDBNull(rsFcl.Fields("T_Main").Value) = False Then
                    ' The stock is the opening quantity plus the net movements up to Dated. For
                    ' example, an opening of 10 and movement rows of 5 and -3 give 12.
                    OpnStock += rsFcl.Fields("T_Main").Value
                End If
            End If

        Else
            OpnStock = 0
        End If

        strStatement = ""

        ' Method 1 values the stock at the unit rate of the latest type 2 row. The average opening
        ' rate is the fallback when no such row exists.
        If Llocms = 1 Then
            strStatement = "select sum(MainQty) as MQty,Sum(v5) as MAmt from batchdetails where vchtype=0 and mastercode2=" & ItemCode & "   and mastercode1=" & MCCode & " "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            If rsFcl.State = 1 Then rsFcl.Close()
            rsFcl.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsFcl.RecordCount > 0 Then
                Do While Not rsFcl.EOF
                    If IsDBNull(rsFcl.Fields("MQty").Value) = False Then
                        ' The opening average is the total amount divided by the total quantity;
                        ' for example, 10 units totalling 250 give 25. The aggregate returns one
                        ' row, so the loop runs once.
                        OpnRate = CDbl(rsFcl.Fields("MAmt").Value) / CDbl(rsFcl.Fields("MQty").Value)
                    End If
                    rsFcl.MoveNext()
                Loop
            End If

            ' TOP 1 with ORDER BY dated DESC picks the latest row on or before Dated. Its rate
            ' replaces the opening average when it has a quantity.
            strStatement = "select top 1 MainQty ,V5 from batchdetails where mastercode2=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
            strStatement = strStatement & " and mastercode1=" & MCCode & " "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            strStatement = strStatement & " order by dated desc "
            If rsFcl.State = 1 Then rsFcl.Close()
            rsFcl.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsFcl.RecordCount > 0 Then
                Do While Not rsFcl.EOF
                    If IsDBNull(rsFcl.Fields("MainQty").Value) = False Then
                        OpnRate = CDbl(rsFcl.Fields("V5").Value) / CDbl(rsFcl.Fields("MainQty").Value)
                    End If
                    rsFcl.MoveNext()
                Loop
            End If
            ' A zero rate leaves OpnValue at zero.
            If OpnRate <> 0 Then
                OpnValue = OpnStock * OpnRate
            End If

        ElseIf Llocms = 5 Then

            ' Method 5 uses the item's fixed rate in master1.v31; for example, a stock of 12 at a
            ' v31 of 8 gives 96.
            strStatement = "select v31 from master1 where code=" & ItemCode & " "
            If rsFcl.State = 1 Then rsFcl.Close()
            rsFcl.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsFcl.RecordCount > 0 Then
                Do While Not rsFcl.EOF
                    OpnValue = OpnStock * CDbl(rsFcl.Fields("v31").Value)
                    rsFcl.MoveNext()
                Loop
            End If

        ElseIf Llocms = 2 Then

            ' Method 2 works like method 1 but takes the latest type 9 row, and it has no opening
            ' fallback.
            strStatement = "select top 1 MainQty ,V5 from batchdetails where mastercode2=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
            strStatement = strStatement & " and mastercode1=" & MCCode & " "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            strStatement = strStatement & " order by dated desc "
            If rsFcl.State = 1 Then rsFcl.Close()
            rsFcl.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsFcl.RecordCount > 0 Then
                Do While Not rsFcl.EOF
                    If IsDBNull(rsFcl.Fields("MainQty").Value) = False Then
                        ' The quantity is negated, so a row with MainQty -4 and V5 100 gives a
                        ' rate of 25.
                        OpnRate = CDbl(rsFcl.Fields("V5").Value) / CDbl(rsFcl.Fields("MainQty").Value * -1)
                    End If
                    rsFcl.MoveNext()
                Loop
            End If
            If OpnRate <> 0 Then
                OpnValue = OpnStock * OpnRate
            End If

        ElseIf Llocms = 0 Then
            ' Method 0 takes rows of types 2 and 0 up to Dated in ascending vchcode order. It
            ' leaves out vouchers whose tran1 row has adjrectype 25 or 8 with vchtype 9 or 2.
            strStatement = " select MainQty,AltQty,SubQty,v5,vchcode from batchdetails where mastercode2=" & ItemCode & " and vchtype in (2,0) and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            strStatement = strStatement & " and mastercode1=" & MCCode & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (" & 9 & "," & 2 & ")) "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            strStatement = strStatement & " order by vchcode asc "
            If rstStock.State = 1 Then rstStock.Close()
            rstStock.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            Dim OpnRate1 As Double
            Dim OpnValue1 As Double
            Dim OpnLastRate As Double
            Dim SOpnValue As Double
            Dim s3 As Double
            Dim s1 As Double
            OpnRate1 = 0
            OpnValue1 = 0
            s1 = 0
            OpnLastRate = 0
            SOpnValue = 0
            ' s3 starts as the requested qty and later holds the quantity of the last row taken
            ' whole. OpnValue1 starts as the quantity still to cover.
            s3 = qty
            OpnValue1 = qty
            If rstStock.RecordCount > 0 Then
                Do While Not rstStock.EOF
                    ' A row whose quantity is at least s3 ends the walk. It sets OpnLastRate to
                    ' that row's unit rate, replacing any amount accumulated so far.
                    If (CDbl(rstStock.Fields("MainQty").Value) - s3) >= 0 Then
                        OpnLastRate = CDbl(rstStock.Fields("v5").Value) / CDbl(rstStock.Fields("MainQty").Value)
                        SOpnValue = 0
                        Exit Do
                    ElseIf (CDbl(rstStock.Fields("MainQty").Value) - OpnValue1) <= 0 And OpnValue1 <> 0 Then
                        If SOpnValue = 0 Then
                            OpnValue1 = s3 - CDbl(rstStock.Fields("MainQty").Value)
                            s3 = rstStock.Fields("MainQty").Value
                            SOpnValue = 1
                        Else
                            OpnValue1 = OpnValue1 - CDbl(rstStock.Fields("MainQty").Value)
                            s3 = rstStock.Fields("MainQty").Value
                        End If
                        s1 = CDbl(rstStock.Fields("v5").Value) / CDbl(rstStock.Fields("MainQty").Value) * s3
                        OpnLastRate += s1
                        OpnStock += rstStock.Fields("MainQty").Value
                        SOpnValue = 1
                    ElseIf (CDbl(rstStock.Fields("MainQty").Value) - OpnValue1) >= 0 And OpnValue1 <> 0 Then
                        OpnStock += rstStock.Fields("MainQty").Value
                        OpnValue1 = CDbl(rstStock.Fields("v5").Value) / CDbl(rstStock.Fields("MainQty").Value) * OpnValue1
                        OpnLastRate += OpnValue1
                        OpnValue1 = 0
                        SOpnValue = 1
                    End If
                    rstStock.MoveNext()
                Loop
            End If


        ElseIf Llocms = 3 Then
            ' Method 3 replays vouchers as a running weighted average, starting from the opening
            ' totals with no date limit.
            strStatement = ""
            strStatement = strStatement & "select sum(MainQty) as MainOpnStock,sum(v5) as OpnValue from batchdetails where  mastercode2=" & ItemCode & " and mastercode1=" & MCCode & " and vchtype=0 "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            If rsFcl.State = 1 Then rsFcl.Close()
            rsFcl.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            Dim OStock As Double
            Dim ORate As Double
            Dim OpnStock1 As Double
            Dim OpnValue2 As Double
            Dim OpnLastRate1 As Double
            Dim OpnLastRate As Double
            OStock = 0
            OpnLastRate1 = 0
            OpnStock1 = 0
            OpnValue2 = 0
            OpnLastRate = 0
            ORate = 0
            If rsFcl.RecordCount > 0 Then
                ' OpnStock1 is the running quantity and OpnValue2 the quantity before the current
                ' voucher. OpnLastRate is, despite its name, the running value.
                If IsDBNull(rsFcl("MainOpnStock").Value) = False Then
                    OpnStock1 = rsFcl("MainOpnStock").Value
                End If
                If IsDBNull(rsFcl("MainOpnStock").Value) = False Then
                    OpnValue2 = rsFcl("MainOpnStock").Value
                End If
                If IsDBNull(rsFcl("OpnValue").Value) = False Then
                    OpnLastRate = rsFcl("OpnValue").Value
                End If
            End If
            ' Rows are grouped per voucher and ordered by date, then vchtype, then vchno, so
            ' vouchers of one day replay in a fixed order.
            strStatement = "select dated,vchcode,vchno,vchtype"
            strStatement = strStatement & ",sum(MainQty) as T_Main,sum(V5) as T_Total from ("
            strStatement = strStatement & " select dated,vchcode,vchno,vchtype"
            strStatement = strStatement & ",MainQty,V5 from batchdetails where   mastercode2=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & Filt1 & " and mastercode1=" & MCCode & " and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            strStatement = strStatement & " union all "
            strStatement = strStatement & " select dated,vchcode,vchno,vchtype"
            strStatement = strStatement & ",MainQty,V5 from batchdetails where   mastercode2=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode1=" & MCCode & " and vchtype in (9,2) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            If Len(Trim(BatchNo)) > 0 Then
                strStatement = strStatement & " and batchno='" & BatchNo & "' "
            End If
            strStatement = strStatement & " ) as v group by dated,vchcode,vchno,vchtype order by dated,vchtype,vchno"

            If rsFcl.State = 1 Then rsFcl.Close()
            rsFcl.Open(strStatement, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            While Not rsFcl.EOF
                ' ORate receives the voucher's total amount, not a unit rate. When T_Main is NULL,
                ' OStock keeps the previous voucher's quantity.
                ORate = 0
                If IsDBNull(rsFcl("T_Main").Value) = False Then
                    OStock = rsFcl("T_Main").Value
                End If
                If IsDBNull(rsFcl("T_Total").Value) = False Then
                    ORate = rsFcl("T_Total").Value
                End If
                OpnStock1 += OStock
                If OStock > 0 Then
                    ' When both the prior stock and the prior value are negative, the new stock is
                    ' revalued at the voucher's unit rate. Types 9 and 3 reuse the current value
                    ' instead of their own amount.
                    If OpnValue2 < 0 And OpnLastRate < 0 Then
                        If rsFcl.Fields("vchtype").Value = 9 Or rsFcl.Fields("vchtype").Value = 3 Then
                            OpnLastRate = OpnLastRate
                        Else
                            OpnLastRate = ORate
                        End If
                        OpnLastRate = OpnLastRate / OStock * OpnStock1
                    Else
                        ' Types 9 and 3 keep the current average rate and scale it to the new
                        ' stock; for example, 180 on 15 units plus 5 units gives 240 on 20.
                        If rsFcl.Fields("vchtype").Value = 9 Or rsFcl.Fields("vchtype").Value = 3 Then
                            OpnLastRate = OpnLastRate
                            If OpnValue2 <> 0 Then OpnLastRate = OpnLastRate / OpnValue2 * OpnStock1
                        Else
                            ' OStock exceeds OpnStock1 only when the stock before this voucher was
                            ' negative. In that case the combined value is spread using a rounded
                            ' unit rate.
                            If OStock > OpnStock1 Then
                                OpnLastRate = OpnLastRate + ORate
                                OpnLastRate = CDbl(NumberToWords.FormatAmount(OpnLastRate / OStock, 2)) * OpnStock1
                            Else
                                ' An ordinary inward voucher adds its amount; for example, an
                                ' opening of 10 units valued 100 plus 5 units for 80 gives 15
                                ' units valued 180.
                                OpnLastRate = OpnLastRate + ORate
                            End If
                        End If
                    End If
                    OpnValue2 = OpnStock1
                Else
                    ' Outward vouchers keep the average rate; for example, 180 on 15 units minus 3
                    ' units gives a rate of 12 and a value of 144. If the prior stock was zero,
                    ' OpnLastRate1 keeps its last rate, which starts at 0.
                    If OpnValue2 < 0 And OpnLastRate < 0 Then
                        OpnLastRate = OpnLastRate
                    Else
                        If OpnValue2 <> 0 Then
                            OpnLastRate1 = OpnLastRate / OpnValue2
                        End If
                        OpnValue2 = OpnStock1
                        OpnLastRate = OpnLastRate1 * OpnStock1
                    End If
                End If
                ' A negative stock always carries a negative value.
                If OpnStock1 < 0 And OpnLastRate > 0 Then
                    OpnLastRate = OpnLastRate * -1
                End If
                rsFcl.MoveNext()
            End While
            ' OpnValue takes the running value after the last voucher.
            OpnValue = OpnLastRate

        End If
        ' Any method number without a branch above leaves OpnValue at zero.
        If OpnValue <> 0 Then
            tmpreturn = CDbl(NumberToWords.FormatAmount(OpnValue, 2))
        Else
            tmpreturn = CDbl(NumberToWords.FormatAmount(0.0#, 2))
        End If
        ' rstStock is opened only by method 0, so the State checks keep Close from being called on
        ' a closed Recordset.
        If rsFcl.State = 1 Then rsFcl.Close()
        If rstStock.State = 1 Then rstStock.Close()
        Return tmpreturn
    End Function
End Class
