' Works out the cost of a quantity of one serial-numbered item for one MCCode up to a date. It
' picks the costing method code from a company-wide Configuration2 setting, which the item's
' master1 row can override. It then reads itemserialnumer rows through one reused ADODB recordset
' on DatabaseHandles.Connection2, building each query by string concatenation with
' SqlFormatter.FormatDateLiteral for the date. Methods 1, 2 and 5 return qty times a single rate.
' Methods 0 and 3 return a per-unit rate, from a layer-by-layer walk or a running weighted
' average. Any other code leaves the result at 0.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.ControlChars
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Public Class MasterService

    ''' <summary>
    ''' Returns the result of NumberToWords.FormatAmount with 2 decimals, converted to Double by the
    ''' return type. vchcode is read only by method 3, where its default of 0 lets every 9, 10 or 11
    ''' type row count.
    ''' </summary>
    Function ItemSerialNoCosting(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal serialNo As String, Optional ByVal vchcode As Double = 0) As Double
        Dim RtnVal As Double, Amount As Double = 0
        Dim rsTmp3 As ADODB.Recordset, bOk As Boolean
        Dim sSQL As String, IsFifo As Integer = 0
        Dim m As Double, mr As Double, vr As Double, mSum As Double
        Dim sMQ As String, ms As Double, mq As Double, mv As Double, Cq As Double, Cv1 As Double, S As Double, V1 As Double
        Dim sql As String, rs As ADODB.Recordset
        ' If this Configuration2 row is missing, IsFifo stays 0 and the layer walk is used.
        sSQL = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rs.State = 1 Then rs.Close()
        rs.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            IsFifo = rs.Fields("v1").Value
        End If
        sSQL = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If rs.State = 1 Then rs.Close()
        rs.Open(sSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' Only when b23 is -1 does the item's own v56 replace the company-wide code; the item
            ' row is read whatever the code is.
            If rs.Fields("b23").Value = -1 Then IsFifo = rs.Fields("v56").Value
        End If
        If rs.State = 1 Then rs.Close()
        S = 0 : Cq = 0 : mv = 0 : Cv1 = 0 : m = 0 : ms = 0 : mq = 0

        ' Doubling single quotes lets the serial number sit inside the quoted literals of every
        ' query below.
        serialNo = Replace(serialNo, "'", "''")
        sMQ = ""
        ' mSum is the total MainQty of 9 and 3 type rows for this item, MCCode and serial up to
        ' Dated. Only method 0 reads it, as the negated quantity already taken out.
        sMQ = " select sum(MainQty) as mq from itemserialnumer where itemcode=" & ItemCode & " and vchtype in (9,3) and dated <= " + SqlFormatter.FormatDateLiteral(Dated, 0, False)
        sMQ = sMQ & " and mccode=" & MCCode & " and serialNo='" & serialNo & "' "
        rsTmp3 = New ADODB.Recordset
        rsTmp3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsTmp3.State = 1 Then rsTmp3.Close()
        rsTmp3.Open(sMQ, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        mSum = 0
        If rsTmp3.RecordCount > 0 Then
            ' SUM gives NULL when no rows match, so mSum then stays 0.
            If Not IsDBNull(rsTmp3.Fields("mq").Value) Then mSum = rsTmp3.Fields("mq").Value
        End If


        If IsFifo = 1 Then
            ' Method 1 takes the rate of the most recent vchtype 2 row: v1 divided by MainQty, so
            ' v1 40 over MainQty 4 gives 10.
            sql = " select top 1 MainQty,AltQty,SubQty,v1 from itemserialnumer where itemcode=" & ItemCode & " and vchtype=2 and dated <= " + SqlFormatter.FormatDateLiteral(Dated, 0, False)
            sql = sql & " and mccode=" & MCCode & " and serialNo='" & serialNo & "'"

            sql += " order by dated desc "

            If rsTmp3.State = 1 Then rsTmp3.Close()
            rsTmp3.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rsTmp3.RecordCount > 0 Then
                Do While Not rsTmp3.EOF
                    If Not IsDBNull(rsTmp3.Fields("MainQty").Value) Then
                        S = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("MainQty").Value)
                    End If
                    If Not IsDBNull(rsTmp3.Fields("AltQty").Value) Then
                        Cq = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("AltQty").Value)
                    End If
                    If Not IsDBNull(rsTmp3.Fields("SubQty").Value) Then
                        V1 = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("SubQty").Value)
                    End If
                    rsTmp3.MoveNext()
                Loop
            End If
            ' With no matching row, S stays 0 and the result is Amount, which is 0.
            If S <> 0 Then
                RtnVal = qty * S
            Else
                RtnVal = Amount
            End If
        ElseIf IsFifo = 5 Then
            ' Method 5 uses master1.v31 as a fixed unit rate; if several rows came back, the last
            ' one would win.
            sql = "select v31 from master1 where code=" & ItemCode & " "

            If rsTmp3.State = 1 Then rsTmp3.Close()
            rsTmp3.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rsTmp3.RecordCount > 0 Then
                Do While Not rsTmp3.EOF
                    RtnVal = rsTmp3.Fields("v31").Value * qty
                    rsTmp3.MoveNext()
                Loop
            End If
        ElseIf IsFifo = 2 Then
            ' Method 2 uses the most recent vchtype 9 row with MainQty negated, so v1 50 over
            ' MainQty -5 gives a rate of 10.
            sql = " select top 1 MainQty,AltQty,SubQty,v1 from itemserialnumer where itemcode=" & ItemCode & " and vchtype=9 and dated <= " + SqlFormatter.FormatDateLiteral(Dated, 0, False)
            sql = sql & " and mccode=" & MCCode & " and serialNo='" & serialNo & "'"

            sql += " order by dated desc "

            If rsTmp3.State = 1 Then rsTmp3.Close()
            rsTmp3.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            If rsTmp3.RecordCount > 0 Then
                Do While Not rsTmp3.EOF
                    If Not IsDBNull(rsTmp3.Fields("MainQty").Value) Then
                        S = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("MainQty").Value * -1)
                    End If
                    If Not IsDBNull(rsTmp3.Fields("AltQty").Value) Then
                        Cq = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("AltQty").Value * -1)
                    End If
                    If Not IsDBNull(rsTmp3.Fields("SubQty").Value) Then
                        V1 = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("SubQty").Value * -1)
                    End If
                    rsTmp3.MoveNext()
                Loop
            End If
            If S <> 0 Then
                RtnVal = qty * S
            Else
                RtnVal = Amount
            End If
        ElseIf IsFifo = 0 Then
            ' Method 0 walks vchtype 2 and 0 rows in vchcode order, skipping the quantity already
            ' taken out and pricing the next qty units at each layer's own rate.
            sql = " select MainQty,AltQty,SubQty,v1,vchcode from itemserialnumer where itemcode=" & ItemCode & " and vchtype in (2,0) and dated <= " + SqlFormatter.FormatDateLiteral(Dated, 0, False)
            sql = sql & " and mccode=" & MCCode & " and serialNo='" & serialNo & "'"

            sql += " order by vchcode asc "

            If rsTmp3.State = 1 Then rsTmp3.Close()
            rsTmp3.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Cq = 0
            Cv1 = 0
            V1 = 0
            mq = 0
            S = 0
            ' m and Cq start at qty plus the quantity already taken out: qty 5 with mSum -3 gives
            ' 8.
            m = qty + (mSum * -1)
            Cq = qty + (mSum * -1)
            If rsTmp3.RecordCount > 0 Then
                Do While Not rsTmp3.EOF
                    ' The order of these tests matters. Until a layer has been partly consumed, a
                    ' row whose quantity covers m ends the walk at once with its own rate. With qty
                    ' 0 nothing is added up: the row after a used-up one gives its rate.
                    If (V1 = 0 Or qty = 0) And CDbl(rsTmp3.Fields("MainQty").Value) - m >= 0 Then
                        mq = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("MainQty").Value)
                        V1 = 0
                        Exit Do
                    ElseIf CDbl(rsTmp3.Fields("MainQty").Value) - Cq <= 0 And Cq <> 0 Then
                        If V1 = 0 Then
                            Cq = m - CDbl(rsTmp3.Fields("MainQty").Value)
                            m = CDbl(rsTmp3.Fields("MainQty").Value) - (mSum * -1)
                            V1 = 1
                        Else
                            Cq -= CDbl(rsTmp3.Fields("MainQty").Value)
                            m = rsTmp3.Fields("MainQty").Value
                        End If
                        mv = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("MainQty").Value) * m
                        mq += mv
                        ms += rsTmp3.Fields("MainQty").Value
                        V1 = 1
                    ElseIf CDbl(rsTmp3.Fields("MainQty").Value) - Cq >= 0 And Cq <> 0 Then
                        ms += rsTmp3.Fields("MainQty").Value
                        Cq = CDbl(rsTmp3.Fields("v1").Value) / CDbl(rsTmp3.Fields("MainQty").Value) * Cq
                        mq += Cq
                        Cq = 0
                        V1 = 1
                    End If
                    rsTmp3.MoveNext()
                Loop
            End If
            ' V1 0 means the walk stopped at once, so mq already holds a rate; no rows also gives
            ' 0. Otherwise mq is a total value: in the example, ms 10 is not below qty 5, so 58 /
            ' 5 = 11.6. When the layers hold less than qty, ms divides instead.
            If V1 = 0 Then
                RtnVal = mq
            ElseIf V1 = 1 Then
                If ms < qty Then
                    RtnVal = mq / ms
                Else
                    RtnVal = mq / qty
                End If
            End If
        ElseIf IsFifo = 3 Then
            ' Method 3 keeps a running weighted average: mqcq1 is the value and mqcq2 the
            ' quantity. It reads the listed voucher types in date, type and vchcode order, leaving
            ' out vouchers from the listed series codes.
            sql = " select MainQty,AltQty,SubQty,v1,vchcode,vchtype,dated from itemserialnumer where itemcode=" & ItemCode & " and vchtype in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & " , " & 5 & " ," & 8 & " ," & 6 & " ," & 11 & "  ," & 4 & ",0   ) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated <= " + SqlFormatter.FormatDateLiteral(Dated, 0, False)
            sql = sql & " and mccode=" & MCCode & " and serialNo='" & serialNo & "'"
            sql += " order by dated,vchtype,vchcode "

            If rsTmp3.State = 1 Then rsTmp3.Close()
            rsTmp3.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Dim mqcq1, mqcq2, mMQ As Double
            mqcq1 = 0 : mqcq2 = 0 : mMQ = 0
            If rsTmp3.RecordCount > 0 Then
                Do While Not rsTmp3.EOF
                    ' Negative 9, 10, 11 and 5 type rows, and positive 9, 10 and 11 type rows,
                    ' change the quantity at the current average cost. Every other row adds its
                    ' own quantity and its own v1 value.
                    If rsTmp3.Fields("MainQty").Value < 0 Then
                        If rsTmp3.Fields("vchtype").Value = 9 Or rsTmp3.Fields("vchtype").Value = 10 Or rsTmp3.Fields("vchtype").Value = 11 Or rsTmp3.Fields("vchtype").Value = 5 Then
                            ' With a nonzero vchcode, only rows whose vchcode is not above it are
                            ' applied and later ones are skipped. A vchcode of 0 applies every
                            ' such row.
                            If (vchcode >= rsTmp3.Fields("vchcode").Value) And (vchcode <> 0) Then
                                mMQ = mqcq2 + rsTmp3.Fields("MainQty").Value
                                ' The value is rescaled to the new quantity at the current
                                ' average: value 100 over 10 units, less 4, gives 100 / 10 × 6 =
                                ' 60. While the quantity is 0 the value is multiplied directly
                                ' instead.
                                If mqcq2 = 0 Then
                                    mqcq1 = mqcq1 * mMQ
                                Else
                                    mqcq1 = mqcq1 / mqcq2 * mMQ
                                End If
                                mqcq2 = mqcq2 + rsTmp3.Fields("MainQty").Value
                            Else
                                If vchcode = 0 Then
                                    mMQ = mqcq2 + rsTmp3.Fields("MainQty").Value
                                    If mqcq2 = 0 Then
                                        mqcq1 = mqcq1 * mMQ
                                    Else
                                        mqcq1 = mqcq1 / mqcq2 * mMQ
                                    End If
                                    mqcq2 = mqcq2 + rsTmp3.Fields("MainQty").Value
                                End If
                            End If
                        Else
                            ' A row of another type adds its own quantity and value. For instance,
                            ' 4 units worth 60 on top of 6 units worth 60 give an average of 120 /
                            ' 10 = 12.
                            mqcq2 = mqcq2 + rsTmp3.Fields("MainQty").Value
                            mqcq1 = mqcq1 + rsTmp3.Fields("v1").Value
                        End If
                    Else
                        If rsTmp3.Fields("vchtype").Value = 9 Or rsTmp3.Fields("vchtype").Value = 10 Or rsTmp3.Fields("vchtype").Value = 11 Then
                            If (vchcode >= rsTmp3.Fields("vchcode").Value) And (vchcode <> 0) Then
                                mMQ = mqcq2 + rsTmp3.Fields("MainQty").Value
                                If mqcq2 = 0 Then
                                    mqcq1 = mqcq1 * mMQ
                                Else
                                    mqcq1 = mqcq1 / mqcq2 * mMQ
                                End If
                                mqcq2 = mqcq2 + rsTmp3.Fields("MainQty").Value
                            Else
                                If vchcode = 0 Then
                                    mMQ = mqcq2 + rsTmp3.Fields("MainQty").Value
                                    If mqcq2 = 0 Then
                                        mqcq1 = mqcq1 * mMQ
                                    Else
                                        mqcq1 = mqcq1 / mqcq2 * mMQ
                                    End If
                                    mqcq2 = mqcq2 + rsTmp3.Fields("MainQty").Value
                                End If
                            End If
                        Else
                            mqcq2 = mqcq2 + rsTmp3.Fields("MainQty").Value
                            mqcq1 = mqcq1 + rsTmp3.Fields("v1").Value
                        End If
                    End If
                    rsTmp3.MoveNext()
                Loop
                ' When the running quantity ends at 0 no division is made and the result stays 0.
                If mqcq2 <> 0 Then
                    RtnVal = mqcq1 / mqcq2
                End If
                ' The sign is dropped so that a negative running total still gives a positive
                ' rate.
                If RtnVal < 0 Then RtnVal = RtnVal * -1
            End If
        End If
        ' Every branch reuses rsTmp3, so one close here is enough; rs was already closed before
        ' the branches.
        If rsTmp3.State = 1 Then rsTmp3.Close()
        ' Both paths format to 2 decimals; the 0 path formats a literal 0 rather than RtnVal.
        If RtnVal <> 0 Then
            ItemSerialNoCosting = NumberToWords.FormatAmount(RtnVal, 2)
        Else
            ItemSerialNoCosting = NumberToWords.FormatAmount(0, 2)
        End If
    End Function
End Class
