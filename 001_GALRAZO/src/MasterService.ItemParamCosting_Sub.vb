' Works out a cost figure for one item and one mastercode1 value as of a date, narrowed by
' whichever of the twelve parameter arguments and the BatchNo, BCN and LotNo arguments are
' non-blank. A costing method number is settled first, from a Configuration2 row or, when the
' item's master1 row flags it, from the item itself. One branch per method then reads
' itemparameterdetails or master1: the latest vchtype 2 rate, the latest vchtype 9 rate, a fixed
' master1 value, a layered scan of rows in vchcode order, or a running weighted average. Every
' query goes through DatabaseHandles.CacheConnection, and the same optional filter clauses are
' appended in the same order each time. The figure goes through NumberToWords.FormatAmount and
' CDbl before it is returned, and it is 0 when no branch sets a value.
Partial Public Class MasterService

    ''' <summary>
    ''' Any CostingMethod other than 0, 1, 2, 3 or 5 skips every branch, so Value stays 0 and the
    ''' function returns the formatted 0. ItemCode and MCCode are concatenated into the SQL as
    ''' numbers. Text filters have their single quotes doubled before they are concatenated.
    ''' </summary>
    Public Function ItemParamCosting_Sub(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String, ByVal Param4 As String, ByVal Param5 As String, Optional ByVal vchcode As Double = 0, Optional ByVal BatchNo As String = "", Optional ByVal BCN As String = "", Optional ByVal LotNo As String = "", Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "", Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "", Optional ByVal Param10 As String = "", Optional ByVal Param11 As String = "", Optional ByVal Param12 As String = "") As Double
        ItemParamCosting_Sub = 0
        Dim RsPR As ADODB.Recordset
        Dim MasterNo As String
        Dim CostingMethod As Integer = 0
        ' The configured default method comes from Configuration2 v1. If no row matches,
        ' CostingMethod keeps 0, which selects the layered scan below.
        MasterNo = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        RsPR = New ADODB.Recordset
        With RsPR
            ' A client-side cursor makes RecordCount report the real row count, and both RsPR
            ' opens rely on RecordCount > 0 before reading fields.
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            If .State = 1 Then .Close()
            .Open(MasterNo, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                CostingMethod = .Fields("v1").Value
            End If
        End With

        ' The item's own v56 replaces the configured method only when its b23 flag is -1. Any
        ' other b23 value, or a missing master1 row, keeps the configured method.
        MasterNo = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        With RsPR
            If .State = 1 Then .Close()
            .Open(MasterNo, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If .RecordCount > 0 Then
                If (.Fields("b23").Value = -1) Then
                    CostingMethod = .Fields("v56").Value
                End If
            End If
        End With
        ' RsPR is not used after this point. Every later query reuses Rst instead.
        If RsPR.State = 1 Then RsPR.Close()


        Dim Total As Double = 0
        Dim Value As Double = 0
        Dim Rate As Double = 0
        Dim Avg As Double = 0
        Dim PerCostingValue As Double = 0
        Dim ProdMainQty As Double = 0
        Dim ProdAltQty As Double = 0
        Dim ProdSubQty As Double = 0
        Dim PerCostingQty As Double = 0
        Dim ProdTotalQty As Double = 0
        Dim qty1 As Double = 0
        Dim qty2 As Double = 0
        Dim qty3 As Double = 0
        Dim OpnQty As Double = 0
        Dim OpnValue As Double = 0
        Dim Rst As ADODB.Recordset
        ' IsOpn is a 0/1 state flag for the method 0 scan. It stays 0 until some row has added
        ' value into Total, and the final division depends on it.
        Dim IsOpn As Double = 0
        Dim Tqty As Double = 0
        Dim Tvalue As Double = 0


        ' Tqty sums subQty over vchtype 9 and 3 rows up to Dated under the same filters. Only the
        ' method 0 scan reads it, and a NULL sum (no matching rows) leaves it at 0.
        Dim MasterNo2 As String = " select sum(subQty) as mq from itemparameterdetails where Itemcode=" & ItemCode & " and vchtype in (9,3) and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
        MasterNo2 = MasterNo2 & " and mastercode1=" & MCCode & "  "

        ' Trim is used only to decide whether a filter applies. The value itself is matched
        ' untrimmed, and a blank or whitespace-only argument adds no clause at all.
        If Len(Trim(Param1)) > 0 Then
            MasterNo2 = MasterNo2 & " and para1='" & Replace(Param1, "'", "''") & "' "
        End If
        If Len(Trim(Param2)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para2='" & Replace(Param2, "'", "''") & "' "
        End If
        If Len(Trim(Param3)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para3='" & Replace(Param3, "'", "''") & "' "
        End If
        If Len(Trim(Param4)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para4='" & Replace(Param4, "'", "''") & "' "
        End If
        If Len(Trim(Param5)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para5='" & Replace(Param5, "'", "''") & "' "
        End If

        If Len(Trim(Param6)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para6='" & Replace(Param6, "'", "''") & "' "
        End If
        If Len(Trim(Param7)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para7='" & Replace(Param7, "'", "''") & "' "
        End If
        If Len(Trim(Param8)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para8='" & Replace(Param8, "'", "''") & "' "
        End If
        If Len(Trim(Param9)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para9='" & Replace(Param9, "'", "''") & "' "
        End If
        If Len(Trim(Param10)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para10='" & Replace(Param10, "'", "''") & "' "
        End If
        If Len(Trim(Param11)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para11='" & Replace(Param11, "'", "''") & "' "
        End If
        If Len(Trim(Param12)) > 0 Then
            MasterNo2 = MasterNo2 & " and Para12='" & Replace(Param12, "'", "''") & "' "
        End If
        If Len(Trim(BatchNo)) > 0 Then
            MasterNo2 = MasterNo2 & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
        End If
        If Len(Trim(BCN)) > 0 Then
            MasterNo2 = MasterNo2 & " and bcn='" & Replace(BCN, "'", "''") & "'"
        End If
        If Len(Trim(LotNo)) > 0 Then
            MasterNo2 = MasterNo2 & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
        End If

        ' This single recordset is reopened for every later query. It is closed once at the end of
        ' the function.
        Rst = New ADODB.Recordset
        With Rst
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
            If .State = 1 Then .Close()
            .Open(MasterNo2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Tqty = 0
            If .RecordCount > 0 Then
                If Not IsDBNull(.Fields("mq").Value) Then
                    Tqty = .Fields("mq").Value
                End If
            End If
        End With

        ' Method 1 prices from the most recent vchtype 2 row on or before Dated.
        If CostingMethod = 1 Then

            ' Trying to get costinf from goods recipt
            MasterNo2 = " select top 1 MainQty,AltQty,SubQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype=2 and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            MasterNo2 = MasterNo2 & " and mastercode1=" & MCCode & "  "

            If Len(Trim(Param1)) > 0 Then
                MasterNo2 = MasterNo2 & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Len(Trim(Param2)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Len(Trim(Param3)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Len(Trim(Param4)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Len(Trim(Param5)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If

            If Len(Trim(Param6)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Len(Trim(Param7)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Len(Trim(Param8)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Len(Trim(Param9)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Len(Trim(Param10)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Len(Trim(Param11)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Len(Trim(Param12)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Len(Trim(BatchNo)) > 0 Then
                MasterNo2 = MasterNo2 & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Len(Trim(BCN)) > 0 Then
                MasterNo2 = MasterNo2 & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Len(Trim(LotNo)) > 0 Then
                MasterNo2 = MasterNo2 & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            End If
            ' TOP 1 with a descending date sort keeps only the latest row. Rows that share that
            ' date come back in whatever order the database picks.
            MasterNo2 = MasterNo2 & " order by vchdate desc "
            With Rst
                If .State = 1 Then .Close()
                .Open(MasterNo2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    ' This loop runs at most once. Each Prod* variable is v5 divided by the
                    ' matching quantity column. ProdMainQty only serves as a presence test below,
                    ' and ProdSubQty is the per-unit rate actually used.
                    Do While Not .EOF
                        If Not IsDBNull(.Fields("MainQty").Value) Then
                            ProdMainQty = CDbl(.Fields("v5").Value) / CDbl(.Fields("MainQty").Value)
                        End If
                        If Not IsDBNull(.Fields("AltQty").Value) Then
                            ProdAltQty = CDbl(.Fields("v5").Value) / CDbl(.Fields("AltQty").Value)
                        End If

                        If Not IsDBNull(.Fields("SubQty").Value) Then
                            ProdSubQty = CDbl(.Fields("v5").Value) / CDbl(.Fields("SubQty").Value)
                        End If
                        .MoveNext()
                    Loop
                End If
            End With
            ' Example: a row with v5 500, MainQty 50 and SubQty 50 gives ProdSubQty 10, so qty 3
            ' gives Value 30. A NULL SubQty leaves ProdSubQty at 0, so Value is 0 even when
            ' MainQty is present.
            If ProdMainQty <> 0 Then
                Value = qty * ProdSubQty
            Else
                ' Avg is still 0 at this point, so the result is 0 when no row was found or its
                ' MainQty was NULL.
                Value = Avg
            End If


        ElseIf CostingMethod = 5 Then

            ' Method 5 takes master1 v31 as the value directly, and qty plays no part. If several
            ' rows matched, the last one read would win.
            MasterNo2 = "select v31 from master1 where code=" & ItemCode & " "
            With Rst
                If .State = 1 Then .Close()
                .Open(MasterNo2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While Not .EOF
                        Value = CDbl(.Fields("v31").Value)
                        .MoveNext()
                    Loop
                End If
            End With

        ElseIf CostingMethod = 2 Then

            ' Method 2 mirrors method 1 but reads the latest vchtype 9 row on or before Dated.
            MasterNo2 = " select top 1 MainQty,AltQty,SubQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype=9 and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            MasterNo2 = MasterNo2 & " and mastercode1=" & MCCode & " "

            If Len(Trim(Param1)) > 0 Then
                MasterNo2 = MasterNo2 & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Len(Trim(Param2)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Len(Trim(Param3)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Len(Trim(Param4)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Len(Trim(Param5)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If

            If Len(Trim(Param6)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Len(Trim(Param7)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Len(Trim(Param8)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Len(Trim(Param9)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Len(Trim(Param10)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Len(Trim(Param11)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Len(Trim(Param12)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Len(Trim(BatchNo)) > 0 Then
                MasterNo2 = MasterNo2 & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Len(Trim(BCN)) > 0 Then
                MasterNo2 = MasterNo2 & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Len(Trim(LotNo)) > 0 Then
                MasterNo2 = MasterNo2 & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            End If
            MasterNo2 = MasterNo2 & " order by vchdate desc "
            With Rst
                If .State = 1 Then .Close()
                .Open(MasterNo2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If .RecordCount > 0 Then
                    Do While Not .EOF
                        If Not IsDBNull(.Fields("MainQty").Value) Then
                            ' Each quantity is negated before dividing, so a row with v5 300 and
                            ' SubQty -20 gives a rate of 15.
                            ProdMainQty = CDbl(.Fields("v5").Value) / CDbl(.Fields("MainQty").Value * -1)
                        End If
                        If Not IsDBNull(.Fields("AltQty").Value) Then
                            ProdAltQty = CDbl(.Fields("v5").Value) / CDbl(.Fields("AltQty").Value * -1)
                        End If

                        If Not IsDBNull(.Fields("SubQty").Value) Then
                            ProdSubQty = CDbl(.Fields("v5").Value) / CDbl(.Fields("SubQty").Value * -1)
                        End If
                        .MoveNext()
                    Loop
                End If
            End With
            ' The same presence test and fallback as method 1 apply here: Value is qty times the
            ' per-unit SubQty rate, otherwise 0.
            If ProdMainQty <> 0 Then
                Value = qty * ProdSubQty
            Else
                Value = Avg
            End If

        ElseIf CostingMethod = 0 Then

            ' Method 0 walks rows of the listed vchtypes up to Dated in ascending vchcode order.
            ' Each row covers part of qty at its own rate v5/SubQty.
            MasterNo2 = " select ItemSrno,MainQty,AltQty,SubQty,v5,vchcode from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype in (3,2,5 ,8,6,4,0) and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            MasterNo2 = MasterNo2 & " and mastercode1=" & MCCode & "  "

            If Len(Trim(Param1)) > 0 Then
                MasterNo2 = MasterNo2 & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Len(Trim(Param2)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Len(Trim(Param3)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Len(Trim(Param4)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Len(Trim(Param5)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If

            If Len(Trim(Param6)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Len(Trim(Param7)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Len(Trim(Param8)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Len(Trim(Param9)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Len(Trim(Param10)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Len(Trim(Param11)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Len(Trim(Param12)) > 0 Then
                MasterNo2 = MasterNo2 & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Len(Trim(BatchNo)) > 0 Then
                MasterNo2 = MasterNo2 & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Len(Trim(BCN)) > 0 Then
                MasterNo2 = MasterNo2 & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Len(Trim(LotNo)) > 0 Then
                MasterNo2 = MasterNo2 & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            End If
            MasterNo2 = MasterNo2 & " order by vchcode asc "
            With Rst
                If .State = 1 Then .Close()
                .Open(MasterNo2, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                PerCostingValue = 0
                Total = 0
                IsOpn = 0
                ' ProdSubQty is still 0 on this branch, so qty1 and qty2 both start equal to qty.
                ' qty1 is the quantity charged on the current row, and qty2 is the quantity still
                ' uncovered.
                qty1 = qty + ProdSubQty * -1
                qty2 = qty + ProdSubQty * -1
                If .RecordCount > 0 Then
                    Do While Not .EOF
                        ' Rows with ItemSrno of 1000 or more are passed over, but the cursor still
                        ' advances past them.
                        If .Fields("ItemSrno").Value < 1000 Then
                            ' A row that covers qty1 on its own, before anything has been added
                            ' up, ends the scan with that row's unit rate as Total.
                            If IsOpn = 0 And CDbl(.Fields("SubQty").Value) - qty1 >= 0 Then
                                Total = CDbl(.Fields("v5").Value) / CDbl(.Fields("SubQty").Value)
                                IsOpn = 0
                                Exit Do
                            ElseIf CDbl(.Fields("SubQty").Value) - qty2 <= 0 And qty2 <> 0 Then
                                If IsOpn = 0 Then
                                    qty2 = qty1 - CDbl(.Fields("SubQty").Value)
                                    qty1 = CDbl(.Fields("SubQty").Value) - Tqty * -1
                                    IsOpn = 1
                                Else
                                    qty2 = qty2 - CDbl(.Fields("SubQty").Value)
                                    qty1 = CDbl(.Fields("SubQty").Value)
                                End If
                                ' The value charged is the row's unit rate times qty1, and the
                                ' row's full SubQty is added to ProdTotalQty, the divisor used
                                ' below.
                                PerCostingValue = CDbl(.Fields("v5").Value) / CDbl(.Fields("SubQty").Value) * qty1
                                Total = Total + PerCostingValue
                                ProdTotalQty = ProdTotalQty + .Fields("SubQty").Value
                                IsOpn = 1
                            ElseIf CDbl(.Fields("SubQty").Value) - qty2 >= 0 And qty2 <> 0 Then
                                ProdTotalQty = ProdTotalQty + .Fields("SubQty").Value
                                qty2 = CDbl(.Fields("v5").Value) / CDbl(.Fields("SubQty").Value) * qty2
                                Total = Total + qty2
                                qty2 = 0
                                IsOpn = 1
                            End If
                        End If
                        .MoveNext()
                    Loop
                End If
            End With
            ' Example: qty 10, Tqty 0, rows (SubQty 4, v5 40) then (SubQty 8, v5 96). Row one adds
            ' 40 and leaves 6 uncovered, and row two adds 12 * 6 = 72. That gives Total 112 and
            ' ProdTotalQty 12, so Value is 112 / 10 = 11.2. With IsOpn 0, Total is either a single
            ' row's unit rate or 0 when nothing matched.
            If IsOpn = 0 Then
                Value = Total
            ElseIf IsOpn = 1 Then
                ' The divisor is ProdTotalQty only when fewer units were found than requested,
                ' otherwise qty. ProdTotalQty counts the last row's full SubQty, not just the part
                ' charged.
                If ProdTotalQty < qty Then
                    Value = Total / ProdTotalQty
                Else
                    Value = Total / qty
                End If
            End If

        ElseIf CostingMethod = 3 Then

            ' Method 3 keeps a running weighted average. VchFilter leaves out vchtype 0, so
            ' opening rows are counted only once, in the first query.
            Dim VchFilter As String = " and vchtype in (2,10,9,3,5,8,6,11,4,40,41) and v65=1 "
            Dim StrSql As String = ""
            ' The opening quantity and value sum every vchtype 0 row with no date limit, so
            ' opening stock counts whatever Dated is.
            StrSql = StrSql & "select sum(SubQty) as MainOpnStock,sum(v5) as OpnValue from itemparameterdetails where ItemCode=" & ItemCode & " and mastercode1=" & MCCode & " and vchtype=0 and v65=1  "

            If Len(Trim(Param1)) > 0 Then
                StrSql = StrSql & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Len(Trim(Param2)) > 0 Then
                StrSql = StrSql & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Len(Trim(Param3)) > 0 Then
                StrSql = StrSql & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Len(Trim(Param4)) > 0 Then
                StrSql = StrSql & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Len(Trim(Param5)) > 0 Then
                StrSql = StrSql & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If

            If Len(Trim(Param6)) > 0 Then
                StrSql = StrSql & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Len(Trim(Param7)) > 0 Then
                StrSql = StrSql & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Len(Trim(Param8)) > 0 Then
                StrSql = StrSql & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Len(Trim(Param9)) > 0 Then
                StrSql = StrSql & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Len(Trim(Param10)) > 0 Then
                StrSql = StrSql & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Len(Trim(Param11)) > 0 Then
                StrSql = StrSql & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Len(Trim(Param12)) > 0 Then
                StrSql = StrSql & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Len(Trim(BatchNo)) > 0 Then
                StrSql = StrSql & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Len(Trim(BCN)) > 0 Then
                StrSql = StrSql & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Len(Trim(LotNo)) > 0 Then
                StrSql = StrSql & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            End If
            With Rst
                If .State = 1 Then .Close()
                .Open(StrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                PerCostingQty = 0
                Rate = 0
                OpnQty = 0
                ' OpnQty is the running quantity, OpnValue the running value, and qty3 the
                ' quantity as of the last point where the average was set. OpnQty and qty3 both
                ' start at the opening quantity.
                qty3 = 0
                OpnValue = 0
                Tvalue = 0
                If .RecordCount > 0 Then
                    If Not IsDBNull(.Fields("MainOpnStock").Value) Then
                        OpnQty = CDbl(.Fields("MainOpnStock").Value)
                    End If
                    If Not IsDBNull(.Fields("MainOpnStock").Value) Then
                        qty3 = CDbl(.Fields("MainOpnStock").Value)
                    End If
                    If Not IsDBNull(.Fields("OpnValue").Value) Then
                        OpnValue = CDbl(.Fields("OpnValue").Value)
                    End If
                End If
            End With

            ' Movements are summed per voucher line and processed by date, then vchtype, then
            ' vchno. Same-day rows are therefore applied in numeric vchtype order.
            StrSql = "select vchdate,vchcode,vchno,vchtype,itemsrno"
            StrSql = StrSql & ",sum(SubQty) as T_Main,sum(v5) as T_Total from ("
            StrSql = StrSql & " select vchdate,vchcode,vchno,vchtype,itemsrno"
            StrSql = StrSql & ",SubQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and mastercode1=" & MCCode & "  and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & VchFilter & "  "

            If Len(Trim(Param1)) > 0 Then
                StrSql = StrSql & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Len(Trim(Param2)) > 0 Then
                StrSql = StrSql & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Len(Trim(Param3)) > 0 Then
                StrSql = StrSql & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Len(Trim(Param4)) > 0 Then
                StrSql = StrSql & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Len(Trim(Param5)) > 0 Then
                StrSql = StrSql & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If

            If Len(Trim(Param6)) > 0 Then
                StrSql = StrSql & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Len(Trim(Param7)) > 0 Then
                StrSql = StrSql & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Len(Trim(Param8)) > 0 Then
                StrSql = StrSql & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Len(Trim(Param9)) > 0 Then
                StrSql = StrSql & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Len(Trim(Param10)) > 0 Then
                StrSql = StrSql & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Len(Trim(Param11)) > 0 Then
                StrSql = StrSql & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Len(Trim(Param12)) > 0 Then
                StrSql = StrSql & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Len(Trim(BatchNo)) > 0 Then
                StrSql = StrSql & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Len(Trim(BCN)) > 0 Then
                StrSql = StrSql & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Len(Trim(LotNo)) > 0 Then
                StrSql = StrSql & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            End If
            StrSql = StrSql & " ) as v group by vchdate,vchcode,vchno,vchtype,itemsrno order by vchdate,vchtype,vchno"
            With Rst
                If .State = 1 Then .Close()
                .Open(StrSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                Do While Not .EOF
                    ' Tvalue is cleared for each group, but PerCostingQty is not, so a NULL T_Main
                    ' reuses the previous group's quantity.
                    Tvalue = 0
                    If Not IsDBNull(.Fields("T_Main").Value) Then
                        PerCostingQty = CDbl(.Fields("T_Main").Value)
                    End If
                    If Not IsDBNull(.Fields("T_Total").Value) Then
                        Tvalue = CDbl(.Fields("T_Total").Value)
                    End If
                    OpnQty = OpnQty + PerCostingQty
                    ' A positive group quantity adds stock. Zero or negative quantities are valued
                    ' at the current average in the Else part below.
                    If PerCostingQty > 0 Then
                        ' When both the quantity at the last rate and the running value are
                        ' negative, the value is rebuilt. Vchtypes 9 and 3 keep the current value,
                        ' and other types take this group's T_Total. Either way the result is
                        ' scaled to the new running quantity.
                        If qty3 < 0 And OpnValue < 0 Then
                            If .Fields("vchtype").Value = 9 Or .Fields("vchtype").Value = 3 Then
                                OpnValue = OpnValue
                            Else
                                OpnValue = Tvalue
                            End If
                            If PerCostingQty <> 0 Then
                                OpnValue = OpnValue / PerCostingQty * OpnQty
                            End If
                        Else
                            ' For vchtypes 9 and 3, T_Total is not added. The running value is
                            ' rescaled at the existing average: 10 units worth 100 plus 2 units
                            ' gives 100 / 10 * 12 = 120.
                            If .Fields("vchtype").Value = 9 Or .Fields("vchtype").Value = 3 Then
                                OpnValue = OpnValue
                                If qty3 <> 0 Then
                                    OpnValue = OpnValue / qty3 * OpnQty
                                End If
                            Else
                                ' PerCostingQty can exceed the new OpnQty only if the balance
                                ' before this row was negative. The combined value is then spread
                                ' over the incoming quantity, passed through FormatAmount with 2,
                                ' and multiplied by the new balance.
                                If PerCostingQty > OpnQty Then
                                    OpnValue = OpnValue + Tvalue
                                    If PerCostingQty <> 0 Then
                                        OpnValue = CDbl(NumberToWords.FormatAmount(OpnValue / PerCostingQty, 2)) * OpnQty
                                    End If
                                Else
                                    ' An ordinary receipt onto a non-negative balance simply adds
                                    ' its value.
                                    OpnValue = OpnValue + Tvalue
                                End If
                            End If
                        End If
                        ' qty3 catches up with the running quantity after every positive group, so
                        ' the next average uses the current balance.
                        qty3 = OpnQty
                    Else
                        If qty3 < 0 And OpnValue < 0 Then
                            OpnValue = OpnValue
                        Else
                            ' An outgoing group is valued at the current average OpnValue/qty3,
                            ' and the running value is reset to that rate times the new balance.
                            ' When qty3 is 0, Rate keeps its previous value, which starts at 0.
                            If qty3 <> 0 Then
                                Rate = OpnValue / qty3
                            End If
                            qty3 = OpnQty
                            OpnValue = Rate * OpnQty
                        End If
                    End If
                    ' A negative balance is never allowed to carry a positive value, so the
                    ' value's sign is flipped to match the quantity.
                    If OpnQty < 0 And OpnValue > 0 Then
                        OpnValue = OpnValue * -1
                    End If
                    .MoveNext()
                Loop
            End With
            ' Example: opening 10 units worth 100. A vchtype 2 group of +5 worth 60 brings the
            ' value to 160 and qty3 to 15. An issue of -6 then sets Rate to 160 / 15 and OpnValue
            ' to 10.667 * 9 = 96, so Value is 96 / 9 = 10.67 after formatting.
            If OpnQty <> 0 Then
                Value = OpnValue / OpnQty
            End If
            If OpnQty = 0 Then
                Value = OpnValue
            End If
            ' A negative average is reported as 0.
            If Value < 0 Then
                Value = 0
            End If

        End If
        ' Both paths pass through FormatAmount with 2 decimals and back through CDbl, so even a
        ' zero result takes the same conversion.
        If Value <> 0 Then
            ItemParamCosting_Sub = CDbl(NumberToWords.FormatAmount(Value, 2))
        Else
            ItemParamCosting_Sub = CDbl(NumberToWords.FormatAmount(0, 2))
        End If
        ' Rst was opened in every path, so it is closed here before the return.
        If Rst.State = 1 Then Rst.Close()

        Return ItemParamCosting_Sub
    End Function

End Class
