' Computes a cost for a quantity of an item held under a given MCCode and bin as of a date,
' reading the cache connection through ADO recordsets. A type number is read first from
' Configuration2 and may be replaced per item from master1. That number selects one branch: the
' rate of the latest vchtype 2 or vchtype 9 row in MasterbinItem, a fixed master1 rate, a
' consumption of rows in vchcode order, or a running average over dated movements. Whatever the
' branches leave in the return value is passed through NumberToWords.FormatAmount at the end. The
' return value is 0 when no branch matches or no rows are found.
Partial Public Class MasterService

    ''' <summary>
    ''' The vchcode argument is read only by the istyp = 3 branch. Branches 1, 2 and 5 return qty
    ''' times a rate, while branches 0 and 3 return a value divided down to one unit.
    ''' </summary>
    Public Function ItemBinCosting(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal Bin As Long, Optional ByVal vchcode As Double = 0) As Double
        ItemBinCosting = 0
        Dim da4 As Double = 0, da3 As Double = 0, da5 As Double = 0, rs1 As ADODB.Recordset, sqlstr3 As String
        Dim istyp As Integer = 0
        ' The v1 of this configuration row is the default type number; with no row it stays 0.
        sqlstr3 = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        rs1 = New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, which every
        ' RecordCount > 0 check in this function depends on.
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rs1.State = ConnectionState.Open Then rs1.Close()
        rs1.Open(sqlstr3, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            istyp = CInt(rs1.Fields("v1").Value)
        End If

        'calculation Bincosting
        sqlstr3 = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        ' The same recordset object is reused, so it must be closed before it is opened on the
        ' next query.
        If rs1.State = ConnectionState.Open Then rs1.Close()
        rs1.Open(sqlstr3, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            ' Only items whose b23 is -1 override the configured type with their own v56.
            If rs1.Fields("b23").Value = -1 Then
                istyp = CInt(rs1.Fields("v56").Value)
            End If
        End If
        If rs1.State = ConnectionState.Open Then rs1.Close()
        rs1 = Nothing
        da5 = 0
        Dim q1 As Double = 0
        Dim dasel As String = ""
        Dim rs2 As ADODB.Recordset
        Dim da6 As Double = 0
        Dim da7 As Double = 0
        Dim da8 As Double = 0
        Dim da9 As Double = 0
        Dim da10 As Double = 0
        Dim da11 As Double = 0
        Dim da12 As Double = 0
        dasel = ""

        ' da4 sums v1 over vchtype 9 and 3 rows up to and including Dated for this item, MCCode
        ' and bin. A NULL sum stays 0. Only the istyp = 0 branch reads it.
        dasel = " select sum(v1) as mq from MasterbinItem where mastercode=" & ItemCode & " and vchtype in (9,3) and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
        dasel += " and mastercode1=" & MCCode & " and mastercode2=" & Bin & " "
        rs2 = New ADODB.Recordset
        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rs2.State = ConnectionState.Open Then rs2.Close()
        rs2.Open(dasel, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        da4 = 0
        If rs2.RecordCount > 0 Then
            If Not IsDBNull(rs2.Fields("mq").Value) Then
                da4 = CDbl(rs2.Fields("mq").Value)
            End If
        End If

        ' Uses the newest vchtype 2 row: rate = v6 / v1. For example, v1 = 5, v6 = 60 and qty = 3
        ' give 12 * 3 = 36. With no row, or a zero rate, the result stays 0.
        If istyp = 1 Then

            dasel = " select top 1 v1,v2,v3,v6 from MasterbinItem where mastercode=" & ItemCode & " and vchtype=2 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            dasel += " and mastercode1=" & MCCode & " and mastercode2=" & Bin & ""
            dasel += " order by dated desc "
            If rs2.State = ConnectionState.Open Then rs2.Close()
            rs2.Open(dasel, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs2.RecordCount > 0 Then
                Do Until rs2.EOF
                    If Not IsDBNull(rs2.Fields("v1").Value) Then
                        da3 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v1").Value)
                    End If
                    If Not IsDBNull(rs2.Fields("v2").Value) Then
                        da5 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v2").Value)
                    End If
                    If Not IsDBNull(rs2.Fields("v3").Value) Then
                        q1 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v3").Value)
                    End If
                    rs2.MoveNext()
                Loop
            End If
            If da3 <> 0 Then
                ItemBinCosting = qty * da3
            End If

        ElseIf istyp = 5 Then
            ' Uses the item's v31 from master1 as a fixed unit rate; if several rows came back,
            ' the last one read wins.
            dasel = "select v31 from master1 where code=" & ItemCode & " "
            If rs2.State = ConnectionState.Open Then rs2.Close()
            rs2.Open(dasel, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs2.RecordCount > 0 Then
                Do Until rs2.EOF
                    ItemBinCosting = rs2.Fields("v31").Value * qty
                    rs2.MoveNext()
                Loop
            End If
        ElseIf istyp = 2 Then
            ' As in the istyp = 1 branch, but it takes the newest vchtype 9 row and negates v1 and
            ' the other divisors. For example, v1 = -4 and v6 = 100 give a rate of 25.
            dasel = " select top 1 v1,v2,v3,v6 from MasterbinItem where mastercode=" & ItemCode & " and vchtype=9 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            dasel += " and mastercode1=" & MCCode & " and mastercode2=" & Bin & ""
            dasel += " order by dated desc "
            If rs2.State = ConnectionState.Open Then rs2.Close()
            rs2.Open(dasel, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs2.RecordCount > 0 Then
                Do Until rs2.EOF
                    If Not IsDBNull(rs2.Fields("v1").Value) Then
                        da3 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v1").Value * (-1))
                    End If
                    If Not IsDBNull(rs2.Fields("v2").Value) Then
                        da5 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v2").Value * (-1))
                    End If
                    If Not IsDBNull(rs2.Fields("v3").Value) Then
                        q1 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v3").Value * (-1))
                    End If
                    rs2.MoveNext()
                Loop
            End If
            If da3 <> 0 Then
                ItemBinCosting = qty * da3
            End If

        ElseIf istyp = 0 Then

            dasel = " select v1,v2,v3,v6,vchcode from MasterbinItem where mastercode=" & ItemCode & " and vchtype in (2,0) and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            dasel += " and mastercode1=" & MCCode & " and mastercode2=" & Bin & ""
            dasel += " order by vchcode asc "
            If rs2.State = ConnectionState.Open Then rs2.Close()
            rs2.Open(dasel, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            da8 = 0
            da11 = 0
            da10 = 0
            da6 = 0
            da9 = 0
            ' da7 and da11 both start at qty minus da4. For example, qty = 15 with da4 = -5 gives
            ' 20.
            da7 = qty + da4 * (-1)
            da11 = qty + da4 * (-1)
            If rs2.RecordCount > 0 Then
                Do Until rs2.EOF
                    ' Until a row has been taken in part, any row whose v1 covers da7 replaces da6
                    ' with that row's unit rate, resets da9 to 0 and stops the loop. For example,
                    ' v1 = 10 and v6 = 120 with da7 = 8 give 12. With qty 0 nothing is added up:
                    ' the row after a used-up one gives its rate.
                    If (da9 = 0 Or qty = 0) And CDbl(rs2.Fields("v1").Value) - da7 >= 0 Then
                        da6 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v1").Value)
                        da9 = 0
                        Exit Do
                    ElseIf CDbl(rs2.Fields("v1").Value) - da11 <= 0 And da11 <> 0 Then
                        If da9 = 0 Then
                            da11 = da7 - CDbl(rs2.Fields("v1").Value)
                            da7 = CDbl(rs2.Fields("v1").Value) - da4 * (-1)
                            da9 = 1
                        Else
                            da11 = da11 - CDbl(rs2.Fields("v1").Value)
                            da7 = CDbl(rs2.Fields("v1").Value)
                        End If
                        da10 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v1").Value) * da7
                        da6 = da6 + da10
                        da5 = da5 + rs2.Fields("v1").Value
                        da9 = 1
                    ElseIf CDbl(rs2.Fields("v1").Value) - da11 >= 0 And da11 <> 0 Then
                        da5 = da5 + rs2.Fields("v1").Value
                        da11 = CDbl(rs2.Fields("v6").Value) / CDbl(rs2.Fields("v1").Value) * da11
                        da6 = da6 + da11
                        da11 = 0
                        da9 = 1
                    End If
                    rs2.MoveNext()
                Loop
            End If
            ' da9 = 0 means a single row's rate was taken, or 0 if nothing matched. Otherwise da6
            ' is divided by the smaller of da5 and qty. For example, qty 15 with rows (10, 100)
            ' and (10, 150) gives 100 + 75 = 175, da5 = 20, and 175 / 15.
            If da9 = 0 Then
                ItemBinCosting = da6
            ElseIf da9 = 1 Then
                If da5 < qty Then
                    ItemBinCosting = da6 / da5
                Else
                    ItemBinCosting = da6 / qty
                End If
            End If
        ElseIf istyp = 3 Then
            ' Keeps a running quantity (da14) and value (da13) over the listed vchtypes. It leaves
            ' out vouchers that tran1 places in the listed seriescodes and processes rows by date,
            ' then vchtype, then vchcode.
            dasel = " select v1,v2,v3,v6,vchcode,vchtype,dated from MasterbinItem where mastercode=" & ItemCode & " and vchtype in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & " , " & 5 & " ," & 8 & " ," & 6 & " ," & 11 & "  ," & 4 & ",0" & "   ) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            dasel += " and mastercode1=" & MCCode & " and mastercode2=" & Bin & ""
            dasel += " order by dated,vchtype,vchcode "
            If rs2.State = ConnectionState.Open Then rs2.Close()
            rs2.Open(dasel, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Dim da13 As Double = 0, da14 As Double = 0, da15 As Double = 0
            If rs2.RecordCount > 0 Then
                Do Until rs2.EOF
                    ' Negative v1 rows of vchtype 9, 10, 11 or 5, and non-negative rows of vchtype
                    ' 9, 10 or 11, are scaled at the current average. All other rows add both
                    ' their quantity and their value.
                    If rs2.Fields("v1").Value < 0 Then
                        If rs2.Fields("vchtype").Value = 9 Or rs2.Fields("vchtype").Value = 10 Or rs2.Fields("vchtype").Value = 11 Or rs2.Fields("vchtype").Value = 5 Then
                            ' With a nonzero vchcode, scaled-type rows after that voucher are
                            ' skipped entirely; with vchcode 0, every row counts.
                            If vchcode >= rs2.Fields("vchcode").Value And vchcode <> 0 Then
                                ' Scaling keeps the average rate unchanged. For example, da13 =
                                ' 100 and da14 = 10 with v1 = -4 give da13 = 60 and da14 = 6,
                                ' still 10 a unit.
                                da15 = da14 + rs2.Fields("v1").Value
                                If da14 = 0 Then
                                    da13 = da13 * da15
                                Else
                                    da13 = da13 / da14 * da15
                                End If
                                da14 = da14 + rs2.Fields("v1").Value
                            ElseIf vchcode = 0 Then
                                da15 = da14 + rs2.Fields("v1").Value
                                If da14 = 0 Then
                                    da13 = da13 * da15
                                Else
                                    da13 = da13 / da14 * da15
                                End If
                                da14 = da14 + rs2.Fields("v1").Value
                            End If
                        Else
                            da14 = da14 + rs2.Fields("v1").Value
                            da13 = da13 + rs2.Fields("v6").Value
                        End If
                    Else
                        If rs2.Fields("vchtype").Value = 9 Or rs2.Fields("vchtype").Value = 10 Or rs2.Fields("vchtype").Value = 11 Then
                            If vchcode >= rs2.Fields("vchcode").Value And vchcode <> 0 Then
                                da15 = da14 + rs2.Fields("v1").Value
                                If da14 = 0 Then
                                    da13 = da13 * da15
                                Else
                                    da13 = da13 / da14 * da15
                                End If
                                da14 = da14 + rs2.Fields("v1").Value
                            ElseIf vchcode = 0 Then
                                da15 = da14 + rs2.Fields("v1").Value
                                If da14 = 0 Then
                                    da13 = da13 * da15
                                Else
                                    da13 = da13 / da14 * da15
                                End If
                                da14 = da14 + rs2.Fields("v1").Value
                            End If
                        Else
                            da14 = da14 + rs2.Fields("v1").Value
                            da13 = da13 + rs2.Fields("v6").Value
                        End If
                    End If
                    rs2.MoveNext()
                Loop
                ' With a running quantity of 0 the result stays 0. The sign is then flipped, so
                ' this branch never returns a negative value.
                If da14 <> 0 Then
                    ItemBinCosting = da13 / da14
                End If
                If ItemBinCosting < 0 Then
                    ItemBinCosting = ItemBinCosting * (-1)
                End If
            End If
        End If

        If rs2.State = ConnectionState.Open Then rs2.Close()
        rs2 = Nothing

        ' Any nonzero result is formatted with 2 through NumberToWords.FormatAmount and converted
        ' back with CDbl. A zero result gets the formatted 0 instead.
        If ItemBinCosting <> 0 Then
            ItemBinCosting = CDbl(NumberToWords.FormatAmount(ItemBinCosting, 2))
        Else
            ItemBinCosting = CDbl(NumberToWords.FormatAmount(0, 2))
        End If

    End Function
End Class
