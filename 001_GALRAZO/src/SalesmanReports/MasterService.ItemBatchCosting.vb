' Computes a cost for a quantity of one item batch, using one of several costing methods picked by
' a numeric code, with all reads going through ADO recordsets on DatabaseHandles.Connection2. The
' code comes from Configuration2 and can be replaced per item from master1. A summed batchdetails
' quantity is read next, and then the matching branch queries batchdetails or master1 again.
' Methods 1, 2 and 5 return qty times a stored rate, while method 0 walks receipt rows in vchcode
' order and method 3 keeps a running quantity and value; both of those return a per-unit figure.
' Every path ends by passing the result through NumberToWords.FormatAmount with 2.
Imports GALRAZO
Imports ADODB
Partial Public Class MasterService

    ''' <summary>
    ''' A code that matches none of 0, 1, 2, 3 or 5 skips every branch and returns 0. qty is used by
    ''' methods 0, 1, 2 and 5. vchcode is read only by method 3, where 0 means no voucher limit.
    ''' </summary>
    Public Function ItemBatchCosting(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal BatchNo As String, Optional ByVal vchcode As Double = 0) As Double
        ' EOC is never assigned, so it keeps the Double default of 0 and is the fallback result of
        ' methods 1 and 2.
        Dim EOC As Double
        Dim EOCB As Double = 0
        Dim TableQTable As ADODB.Recordset, SQLQ As String
        ' Stays 0 when Configuration2 has no matching row, which selects the FIFO branch.
        Dim regvalque As Integer = 0
        SQLQ = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"

        TableQTable = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, and every later
        ' RecordCount > 0 test depends on that.
        TableQTable.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If TableQTable.State = 1 Then TableQTable.Close()
        TableQTable.Open(SQLQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If TableQTable.RecordCount > 0 Then
            ' Only the first returned row's v1 is used.
            regvalque = TableQTable.Fields("v1").Value
        End If

        SQLQ = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If TableQTable.State = 1 Then TableQTable.Close()
        TableQTable.Open(SQLQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If TableQTable.RecordCount > 0 Then
            ' When the item's b23 is -1, its own v56 replaces the configured method code.
            ' Otherwise the configured code stands.
            If TableQTable.Fields("b23").Value = -1 Then
                regvalque = TableQTable.Fields("v56").Value
            End If
        End If
        If TableQTable.State = 1 Then TableQTable.Close()

        Dim altqty As Double = 0
        Dim mainqty As Double = 0
        Dim subqty As Double = 0
        Dim Value As Double = 0
        Dim regvalqueSQLQ As String = ""
        Dim TableOldAvgCost As ADODB.Recordset
        Dim regvalqueaaf As Double
        Dim regvalqueaatotqty As Double
        Dim regvalqueaatot As Double
        Dim regvalqueac As Double
        Dim regvalqueaaprvqty As Double
        Dim regvalqueaaprv As Double
        Dim regvalqueaanewqty As Double
        Dim regvalqueaanew As Double
        Dim regvalqueacf As Double

        Dim regvalqueaaqty As Double
        Dim regvalqueaav As Double
        Dim regvalqueaaC As Double
        Dim regvalqueaax As Double
        Dim regvalqueaavp As Double
        Dim regvalqueaaAVGC As Double
        Dim regvalqueaaOpStock As Double
        Dim regvalqueaaOpValue As Double
        Dim regvalqueaalcsc As Double

        mainqty = 0
        altqty = 0
        subqty = 0
        Value = 0
        regvalqueaav = 0
        regvalqueaavp = 0
        regvalqueaaC = 0
        regvalqueSQLQ = ""

        ' Sums MainQty of vchtype 9 and 3 rows for this item, MCCode and batch up to Dated. Only
        ' the FIFO branch uses this total.
        regvalqueSQLQ = " select sum(MainQty) as mq from batchdetails where mastercode2=" & ItemCode & " and vchtype in (9,3) and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
        ' Single quotes in BatchNo are doubled so the value stays inside its SQL string literal.
        regvalqueSQLQ = regvalqueSQLQ & " and mastercode1=" & MCCode & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
        TableOldAvgCost = New ADODB.Recordset

        TableOldAvgCost.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If TableOldAvgCost.State = 1 Then TableOldAvgCost.Close()
        TableOldAvgCost.Open(regvalqueSQLQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        regvalqueaatotqty = 0
        If TableOldAvgCost.RecordCount > 0 Then
            ' SUM over no rows returns NULL, which is treated as a total of 0.
            If Not IsDBNull(TableOldAvgCost.Fields("mq").Value) Then
                regvalqueaatotqty = TableOldAvgCost.Fields("mq").Value
            End If
        End If


        If regvalque = 1 Then
            ' Method 1 takes the most recent vchtype 2 row on or before Dated.
            regvalqueSQLQ = " select top 1 MainQty,AltQty,SubQty,v3 from batchdetails where mastercode2=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            regvalqueSQLQ = regvalqueSQLQ & " and mastercode1=" & MCCode & " and batchno='" & Replace(BatchNo, "'", "''") & "'"
            regvalqueSQLQ = regvalqueSQLQ & " order by dated desc "
            If TableOldAvgCost.State = 1 Then TableOldAvgCost.Close()
            TableOldAvgCost.Open(regvalqueSQLQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If TableOldAvgCost.RecordCount > 0 Then
' Jumping to the EOF test first makes this a while loop. Because of top 1, it runs at most once.
GoTo 1001
1000:
                If Not IsDBNull(TableOldAvgCost.Fields("MainQty").Value) Then
                    ' The unit rate is value over quantity. For example, MainQty 10 with v3 250
                    ' gives 25, and qty 4 then returns 100.
                    mainqty = CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("MainQty").Value)
                End If
                If Not IsDBNull(TableOldAvgCost.Fields("AltQty").Value) Then
                    altqty = CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("AltQty").Value)
                End If
                If Not IsDBNull(TableOldAvgCost.Fields("SubQty").Value) Then
                    subqty = CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("SubQty").Value)
                End If

                TableOldAvgCost.MoveNext()
1001:
                If TableOldAvgCost.EOF = False Then GoTo 1000
            End If

            ' If no row was found, or its MainQty was NULL, the rate stays 0 and the result is
            ' EOC.
            If mainqty <> 0 Then
                ItemBatchCosting = qty * mainqty
            Else
                ItemBatchCosting = EOC
            End If

        ElseIf regvalque = 5 Then
            'Last Trans rate
            regvalqueSQLQ = "select v31 from master1 where code=" & ItemCode & " "
            ' Method 5 multiplies qty by master1.v31. If several rows matched, the last one read
            ' sets the result, and with no row the result stays 0.
            If TableOldAvgCost.State = 1 Then TableOldAvgCost.Close()
            TableOldAvgCost.Open(regvalqueSQLQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If TableOldAvgCost.RecordCount > 0 Then
GoTo 3001
3000:
                ItemBatchCosting = TableOldAvgCost.Fields("v31").Value * qty
                TableOldAvgCost.MoveNext()
3001:
                If TableOldAvgCost.EOF = False Then GoTo 3000
            End If

        ElseIf regvalque = 2 Then
            ' Method 2 reads the most recent vchtype 9 row instead.
            regvalqueSQLQ = " select top 1 MainQty,AltQty,SubQty,v3 from batchdetails where mastercode2=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            regvalqueSQLQ = regvalqueSQLQ & " and mastercode1=" & MCCode & " and batchno='" & Replace(BatchNo, "'", "''") & "'"
            regvalqueSQLQ = regvalqueSQLQ & " order by dated desc "
            If TableOldAvgCost.State = 1 Then TableOldAvgCost.Close()
            TableOldAvgCost.Open(regvalqueSQLQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If TableOldAvgCost.RecordCount > 0 Then
GoTo 2001
2000:
                If Not IsDBNull(TableOldAvgCost.Fields("MainQty").Value) Then
                    ' MainQty is negated before dividing, so a row stored with a negative quantity
                    ' gives a positive rate. For example, MainQty -4 with v3 100 gives 25.
                    mainqty = CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("MainQty").Value * -1)
                End If
                If Not IsDBNull(TableOldAvgCost.Fields("AltQty").Value) Then
                    altqty = CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("AltQty").Value * -1)
                End If
                If Not IsDBNull(TableOldAvgCost.Fields("SubQty").Value) Then
                    subqty = CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("SubQty").Value * -1)
                End If

                TableOldAvgCost.MoveNext()
2001:
                If TableOldAvgCost.EOF = False Then GoTo 2000
            End If

            If mainqty <> 0 Then
                ItemBatchCosting = qty * mainqty
            Else
                ItemBatchCosting = EOC
            End If


            'FIFO Method (Value/qty based)
        ElseIf regvalque = 0 Then
            ' FIFO reads vchtype 2 and 0 rows, oldest vchcode first, so earlier receipts are
            ' costed first.
            regvalqueSQLQ = " select MainQty,AltQty,SubQty,v3,vchcode from batchdetails where mastercode2=" & ItemCode & " and vchtype in (2,0) and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            regvalqueSQLQ = regvalqueSQLQ & " and mastercode1=" & MCCode & " and batchno='" & Replace(BatchNo, "'", "''") & "'"
            regvalqueSQLQ = regvalqueSQLQ & " order by vchcode asc "

            If TableOldAvgCost.State = 1 Then TableOldAvgCost.Close()
            TableOldAvgCost.Open(regvalqueSQLQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            regvalqueaax = 0
            regvalqueaaprvqty = 0
            regvalqueaaprv = 0
            regvalqueaanewqty = 0
            regvalqueaanew = 0
            ' Both counters start at qty minus the vchtype 9/3 total. aaf then tracks the quantity
            ' still to be costed, and aaqty tracks the quantity to take from the current row. With
            ' qty 15 and a total of 0, both start at 15.
            regvalqueaaqty = qty + (regvalqueaatotqty * -1)
            regvalqueaaf = qty + (regvalqueaatotqty * -1)
            ' With no rows, acf stays 0 and the result is aanew, which is 0.
            If TableOldAvgCost.RecordCount > 0 Then
GoTo 10001
Start1:
                ' A row whose MainQty covers regvalqueaaqty sets the result to that row's unit
                ' rate and leaves the loop with acf at 0. This applies only before any value is collected.
                ' Example: qty 5, total 0, a first row of 10 at 200 returns 20.
                If regvalqueacf = 0 And (CDbl(TableOldAvgCost.Fields("MainQty").Value) - regvalqueaaqty) >= 0 Then
                    regvalqueaanew = CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("MainQty").Value)

                    regvalqueacf = 0
                    GoTo 10002

                ElseIf (CDbl(TableOldAvgCost.Fields("MainQty").Value) - regvalqueaaf) <= 0 And regvalqueaaf <> 0 Then
                    If regvalqueacf = 0 Then
                        ' On the first such row, aaf becomes what remains after this row, and
                        ' aaqty becomes the row's MainQty plus the vchtype 9/3 total.
                        regvalqueaaf = regvalqueaaqty - CDbl(TableOldAvgCost.Fields("MainQty").Value)
                        regvalqueaaqty = CDbl(TableOldAvgCost.Fields("MainQty").Value) - (regvalqueaatotqty * -1)
                        regvalqueacf = 1
                    Else
                        regvalqueaaf = regvalqueaaf - CDbl(TableOldAvgCost.Fields("MainQty").Value)
                        regvalqueaaqty = TableOldAvgCost.Fields("MainQty").Value
                    End If

                    ' The quantity taken from this row is priced at the row's own rate and added
                    ' to aanew. aax counts the row's full MainQty.
                    regvalqueaaprvqty = (CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("MainQty").Value)) * regvalqueaaqty
                    regvalqueaanew = regvalqueaanew + regvalqueaaprvqty
                    regvalqueaax = regvalqueaax + TableOldAvgCost.Fields("MainQty").Value
                    regvalqueacf = 1
                ElseIf (CDbl(TableOldAvgCost.Fields("MainQty").Value) - regvalqueaaf) >= 0 And regvalqueaaf <> 0 Then
                    regvalqueaax = regvalqueaax + TableOldAvgCost.Fields("MainQty").Value
                    regvalqueaaf = (CDbl(TableOldAvgCost.Fields("v3").Value) / CDbl(TableOldAvgCost.Fields("MainQty").Value)) * regvalqueaaf
                    regvalqueaanew = regvalqueaanew + regvalqueaaf
                    regvalqueaaf = 0
                    regvalqueacf = 1
                End If

                TableOldAvgCost.MoveNext()
10001:
                If TableOldAvgCost.EOF = False Then GoTo Start1
            End If

10002:
            ' In a trace with qty 15 and rows 10 at 200 then 10 at 300, the first row adds 200 and
            ' the second adds 5 × 30 = 150. That gives aanew 350 and aax 20, and the result is 350
            ' / 15 ≈ 23.33.
            If regvalqueacf = 0 Then
                'FIFO Method when Single Purchase
                ItemBatchCosting = regvalqueaanew
            ElseIf regvalqueacf = 1 Then
                ' If the rows run out before qty is covered, the value is divided by the quantity
                ' actually found. For example, qty 30 against one row of 10 at 200 gives 200 / 10
                ' = 20.
                If regvalqueaax < qty Then
                    'FIFO Method when Multiple Purchase
                    ItemBatchCosting = regvalqueaanew / regvalqueaax
                Else
                    ItemBatchCosting = regvalqueaanew / qty
                End If
            End If
        ElseIf regvalque = 3 Then
            'Working is from Opening : 
            'Average Method (ValueBased)
            'Trans Type & Opening Change
            regvalqueSQLQ = " select MainQty,AltQty,SubQty,v3,vchcode,vchtype,dated from batchdetails where mastercode2=" & ItemCode & " and vchtype in (2 , 10 ,9 ,"
            regvalqueSQLQ = regvalqueSQLQ & "3 , 5 ,8 ,6 ,11  ,4 ,0  ) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            regvalqueSQLQ = regvalqueSQLQ & " and mastercode1=" & MCCode & " and batchno='" & Replace(BatchNo, "'", "''") & "'"
            regvalqueSQLQ = regvalqueSQLQ & " order by dated,vchtype,vchcode "

            If TableOldAvgCost.State = 1 Then TableOldAvgCost.Close()
            TableOldAvgCost.Open(regvalqueSQLQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            ' aaC is the running quantity and aav is the running value. aaOpStock holds the
            ' quantity after the current row.
            regvalqueaav = 0
            regvalqueaaC = 0
            regvalqueaaOpStock = 0

            If TableOldAvgCost.RecordCount > 0 Then
GoTo next1
start2:
                ' Negative rows of vchtype 9, 10, 11 or 5 keep the current average rate. All other
                ' negative rows add their own MainQty and v3.
                If TableOldAvgCost.Fields("MainQty").Value < 0 Then
                    If TableOldAvgCost.Fields("vchtype").Value = 9 Or TableOldAvgCost.Fields("vchtype").Value = 10 Or TableOldAvgCost.Fields("vchtype").Value = 11 Or TableOldAvgCost.Fields("vchtype").Value = 5 Then
                        ' When a vchcode is supplied, these rows apply only up to that vchcode,
                        ' and later ones are skipped. When vchcode is 0, every such row applies.
                        If vchcode >= TableOldAvgCost.Fields("vchcode").Value And vchcode <> 0 Then
                            regvalqueaaOpStock = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                            ' With no running quantity there is no average to divide by, so the
                            ' value is multiplied by the new quantity directly.
                            If regvalqueaaC = 0 Then
                                regvalqueaav = regvalqueaav * regvalqueaaOpStock
                            Else
                                ' Value is rescaled to the new quantity at the current average.
                                ' For example, 10 units worth 200 followed by a row of -4 leaves 6
                                ' units worth 200 / 10 × 6 = 120, so the average stays 20.
                                regvalqueaav = regvalqueaav / regvalqueaaC * regvalqueaaOpStock
                            End If
                            regvalqueaaC = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                        Else
                            If vchcode = 0 Then
                                regvalqueaaOpStock = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                                If regvalqueaaC = 0 Then
                                    regvalqueaav = regvalqueaav * regvalqueaaOpStock
                                Else
                                    regvalqueaav = regvalqueaav / regvalqueaaC * regvalqueaaOpStock
                                End If
                                regvalqueaaC = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                            End If
                        End If
                    Else
                        ' A negative row of another type changes both quantity and value by the
                        ' row's own figures.
                        regvalqueaaC = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                        regvalqueaav = regvalqueaav + TableOldAvgCost.Fields("v3").Value
                    End If
                Else
                    ' For positive rows, only vchtype 9, 10 and 11 use the average-rate rescaling,
                    ' and vchtype 5 does not. Any other positive row adds its own MainQty and v3.
                    If TableOldAvgCost.Fields("vchtype").Value = 9 Or TableOldAvgCost.Fields("vchtype").Value = 10 Or TableOldAvgCost.Fields("vchtype").Value = 11 Then
                        If vchcode >= TableOldAvgCost.Fields("vchcode").Value And vchcode <> 0 Then
                            regvalqueaaOpStock = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                            If regvalqueaaC = 0 Then
                                regvalqueaav = regvalqueaav * regvalqueaaOpStock
                            Else
                                regvalqueaav = regvalqueaav / regvalqueaaC * regvalqueaaOpStock
                            End If
                            regvalqueaaC = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                        Else
                            If vchcode = 0 Then
                                regvalqueaaOpStock = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                                If regvalqueaaC = 0 Then
                                    regvalqueaav = regvalqueaav * regvalqueaaOpStock
                                Else
                                    regvalqueaav = regvalqueaav / regvalqueaaC * regvalqueaaOpStock
                                End If
                                regvalqueaaC = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                            End If
                        End If
                    Else
                        regvalqueaaC = regvalqueaaC + TableOldAvgCost.Fields("MainQty").Value
                        regvalqueaav = regvalqueaav + TableOldAvgCost.Fields("v3").Value
                    End If
                End If


                TableOldAvgCost.MoveNext()
next1:
                If TableOldAvgCost.EOF = False Then GoTo start2

                ' If the running quantity ends at 0, or no rows were read, the result keeps its
                ' default of 0.
                If regvalqueaaC <> 0 Then
                    ItemBatchCosting = regvalqueaav / regvalqueaaC
                End If

                ' A negative average, which can arise when quantity and value run below zero, is
                ' returned as its positive magnitude.
                If ItemBatchCosting < 0 Then
                    ItemBatchCosting = ItemBatchCosting * -1
                End If
            End If

        End If
        ' The shared recordset is closed whichever branch ran.
        If TableOldAvgCost.State = 1 Then TableOldAvgCost.Close()
        If ItemBatchCosting <> 0 Then
            ' Every result passes through NumberToWords.FormatAmount with 2 and is converted back
            ' with CDbl. The caller therefore gets the numeric value of that formatted text, not
            ' the raw computed figure.
            EOCB = CDbl(NumberToWords.FormatAmount(ItemBatchCosting, 2))
        Else
            EOCB = CDbl(NumberToWords.FormatAmount(0, 2))
        End If
        ItemBatchCosting = EOCB

    End Function

End Class
