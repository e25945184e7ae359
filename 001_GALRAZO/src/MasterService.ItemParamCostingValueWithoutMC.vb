' Computes a closing stock value for one item as of a date, counting only itemparameterdetails
' rows that match whichever parameter, batch, BCN and lot filters are non-blank, and returns it
' through FormatAmount. It first reads a costing method code from Configuration2, and the item's
' own master1 row replaces it when b23 is -1. The function then branches on that code. Codes 1, 2
' and 5 multiply the quantity held on the date by a single rate: the opening average or the latest
' type-2 row, the latest type-9 row, or the item's v31. Code 3 replays vouchers in date order to
' carry a running average, and code 0 walks type 0 and 2 rows in vchcode order against the
' requested qty. TRs is closed and reopened for each query except code 0's, which reads through
' its own Rs5, so each read must finish before the next Open.
Imports System.Data.SqlClient
Partial Public Class MasterService

    ''' <summary>
    ''' Returns a formatted 0 when no branch sets a non-zero closing value, as with an unlisted
    ''' method code or an item with no matching rows. A ParamN, BatchNo, BCN or LotNo value that
    ''' trims to empty adds no condition. Any other value is matched exactly as given, untrimmed,
    ''' with its single quotes doubled. qty affects only the code-0 branch.
    ''' </summary>
    Function ItemParamCostingValueWithoutMC(ByVal ItemCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String, ByVal Param4 As String, ByVal Param5 As String, Optional ByVal vchcode As Double = 0, Optional ByVal BatchNo As String = "", Optional ByVal BCN As String = "", Optional ByVal LotNo As String = "", Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "", Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "", Optional ByVal Param10 As String = "", Optional ByVal Param11 As String = "", Optional ByVal Param12 As String = "") As Double
        ItemParamCostingValueWithoutMC = 0
        Dim TRs As New ADODB.Recordset
        Dim qry$
        Dim CostingMethod As Integer = 0
        ' This is the company-wide costing method. CostingMethod stays 0 when no configuration row
        ' exists, which selects the code-0 branch below.
        qry = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' A client-side cursor makes RecordCount reliable for the RecordCount > 0 checks. The
        ' setting stays on TRs across all its reopens, but Rs5 keeps its default.
        TRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If TRs.State = 1 Then TRs.Close()
        ' The 1 and 3 arguments are adOpenKeyset and adLockOptimistic, and the same pair is used
        ' for every Open in this function.
        TRs.Open(qry, CacheConnection, 1, 3)
        If TRs.RecordCount > 0 Then
            CostingMethod = CInt(TRs.Fields("v1").Value)
        End If
        ' This is the per-item override: when b23 is -1, the item's v56 replaces the configured
        ' method, and any other b23 value keeps the company setting.
        qry = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If TRs.State = 1 Then TRs.Close()
        TRs.Open(qry, CacheConnection, 1, 3)
        If TRs.RecordCount > 0 Then
            If TRs.Fields("b23").Value = -1 Then
                CostingMethod = CInt(TRs.Fields("v56").Value)
            End If
        End If
        ' These are the voucher types counted as stock movements up to the date. Type 0 is left
        ' out because opening rows are summed separately, so opening stock is not counted twice.
        ' Every itemparameterdetails query here also requires v65=1.
        Dim vchtypes As String = " and vchtype in (2,10,9,3,5,8,6,11,4,40,41) and v65=1 "
        Dim Transaction As String = ""
        Dim TotalOpening As Double = 0
        Dim Rs5 As New ADODB.Recordset
        Dim UpdatedRate As Double = 0, ClosingValue As Double = 0
        ' Codes 1, 5 and 2 value the quantity on hand, so that quantity is gathered first. It is
        ' the opening rows (vchtype 0, with no date limit) plus the listed movements dated on or
        ' before Dated. Example: opening 10 with movements of +6 and -4 before the date gives
        ' TotalOpening 12.
        If CostingMethod = 1 Or CostingMethod = 5 Or CostingMethod = 2 Then
            Transaction$ = "select sum(MainQty) as MainOpnStock,sum(v5) as MainOpnAmt from " & _
                   "itemparameterdetails where vchtype=0 and v65=1 and " & _
                    " Itemcode=" & ItemCode & "   "
            ' Each itemparameterdetails query below repeats this filter block. A change to one
            ' filter must be made in every copy, or the opening, movement and rate queries will
            ' select different rows.
            If Len(Trim(Param1)) > 0 Then Transaction$ = Transaction$ & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then Transaction$ = Transaction$ & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then Transaction$ = Transaction$ & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then Transaction$ = Transaction$ & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then Transaction$ = Transaction$ & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then Transaction$ = Transaction$ & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then Transaction$ = Transaction$ & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then Transaction$ = Transaction$ & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then Transaction$ = Transaction$ & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then Transaction$ = Transaction$ & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then Transaction$ = Transaction$ & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then Transaction$ = Transaction$ & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then Transaction$ = Transaction$ & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then Transaction$ = Transaction$ & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then Transaction$ = Transaction$ & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            If TRs.State = 1 Then TRs.Close()
            TRs.Open(Transaction, CacheConnection, 1, 3)
            If TRs.RecordCount > 0 Then
                ' SUM over no rows yields NULL, so the DBNull check leaves TotalOpening at 0 for
                ' an item with no opening rows.
                If Not IsDBNull(TRs.Fields("MainOpnStock").Value) Then TotalOpening = CDbl(TRs.Fields("MainOpnStock").Value)
            End If
            Transaction$ = ""
            ' The aggregate over the derived table returns one row whose T_Main is NULL when
            ' nothing matches, and the NULL check then adds nothing.
            Transaction$ = Transaction$ & "select sum(MainQty) as T_Main from ( "
            Transaction$ = Transaction$ & "select MainQty from itemparameterdetails where " & _
                    "  Itemcode=" & ItemCode & "  and dated <= " & FormatDateLiteral(Dated, 0, False) & " " & vchtypes & "  "
            If Len(Trim(Param1)) > 0 Then Transaction$ = Transaction$ & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then Transaction$ = Transaction$ & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then Transaction$ = Transaction$ & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then Transaction$ = Transaction$ & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then Transaction$ = Transaction$ & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then Transaction$ = Transaction$ & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then Transaction$ = Transaction$ & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then Transaction$ = Transaction$ & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then Transaction$ = Transaction$ & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then Transaction$ = Transaction$ & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then Transaction$ = Transaction$ & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then Transaction$ = Transaction$ & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then Transaction$ = Transaction$ & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then Transaction$ = Transaction$ & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then Transaction$ = Transaction$ & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            Transaction$ = Transaction$ & " ) as v "
            If TRs.State = 1 Then TRs.Close()
            TRs.Open(Transaction, CacheConnection, 1, 3)
            If TRs.RecordCount > 0 Then
                If Not IsDBNull(TRs.Fields("T_Main").Value) Then TotalOpening = TotalOpening + TRs.Fields("T_Main").Value
            End If
        Else
            ' Codes 0 and 3 start from zero here. Code 3 builds its own opening below, and code 0
            ' adds row quantities onto this 0.
            TotalOpening = 0
        End If
        Transaction$ = ""
        ' Code 1 first takes the opening rows' total value over their total quantity as the rate.
        ' The rate of the latest vchtype 2 row on or before Dated then replaces it, if such a row
        ' exists. Example: opening 10 units worth 100 gives 10, and a type-2 row of 5 units worth
        ' 60 gives 12, so TotalOpening 12 is valued at 144.
        If CostingMethod = 1 Then
            Transaction$ = "select sum(MainQty) as MQty,Sum(v5) as MAmt from itemparameterdetails where vchtype=0 and v65=1 and Itemcode=" & ItemCode & " "
            If Len(Trim(Param1)) > 0 Then Transaction$ = Transaction$ & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then Transaction$ = Transaction$ & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then Transaction$ = Transaction$ & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then Transaction$ = Transaction$ & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then Transaction$ = Transaction$ & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then Transaction$ = Transaction$ & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then Transaction$ = Transaction$ & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then Transaction$ = Transaction$ & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then Transaction$ = Transaction$ & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then Transaction$ = Transaction$ & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then Transaction$ = Transaction$ & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then Transaction$ = Transaction$ & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then Transaction$ = Transaction$ & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then Transaction$ = Transaction$ & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then Transaction$ = Transaction$ & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            If TRs.State = 1 Then TRs.Close()
            TRs.Open(Transaction, CacheConnection, 1, 3)
            If TRs.RecordCount > 0 Then
                Do While Not TRs.EOF
                    ' The aggregate returns a single row, so this loop runs once and sets the
                    ' opening-average rate.
                    If Not IsDBNull(TRs.Fields("MQty").Value) Then UpdatedRate = CDbl(TRs.Fields("MAmt").Value) / CDbl(TRs.Fields("MQty").Value)
                    TRs.MoveNext()
                Loop
            End If
            ' Top 1 with order by dated desc picks the most recent type-2 row. When several rows
            ' share that date, the database decides which one is returned.
            Transaction = "select top 1 MainQty ,V5 from itemparameterdetails where Itemcode=" & ItemCode & " and vchtype=2 and v65=1 and dated <= " & FormatDateLiteral(Dated, 0, False) & " "
            If Len(Trim(Param1)) > 0 Then Transaction$ = Transaction$ & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then Transaction$ = Transaction$ & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then Transaction$ = Transaction$ & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then Transaction$ = Transaction$ & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then Transaction$ = Transaction$ & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then Transaction$ = Transaction$ & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then Transaction$ = Transaction$ & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then Transaction$ = Transaction$ & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then Transaction$ = Transaction$ & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then Transaction$ = Transaction$ & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then Transaction$ = Transaction$ & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then Transaction$ = Transaction$ & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then Transaction$ = Transaction$ & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then Transaction$ = Transaction$ & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then Transaction$ = Transaction$ & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            Transaction = Transaction & " order by dated desc "
            If TRs.State = 1 Then TRs.Close()
            TRs.Open(Transaction, CacheConnection, 1, 3)
            If TRs.RecordCount > 0 Then
                Do While Not TRs.EOF
                    ' This overwrites the opening-average rate, so the opening rate survives only
                    ' when no type-2 row is found.
                    If Not IsDBNull(TRs.Fields("MainQty").Value) Then UpdatedRate = CDbl(TRs.Fields("V5").Value) / CDbl(TRs.Fields("MainQty").Value)
                    TRs.MoveNext()
                Loop
            End If
            ' A zero rate leaves ClosingValue at 0, which the end of the function returns as a
            ' formatted 0.
            If UpdatedRate <> 0 Then
                ClosingValue = TotalOpening * UpdatedRate
            End If
        ElseIf CostingMethod = 5 Then
            ' Code 5 uses the item's v31 from master1 directly as the rate, without parameter
            ' filters, so every parameter combination of the item shares it.
            Transaction = "select v31 from master1 where code=" & ItemCode & " "
            If TRs.State = 1 Then TRs.Close()
            TRs.Open(Transaction, CacheConnection, 1, 3)
            If TRs.RecordCount > 0 Then
                Do While Not TRs.EOF
                    ClosingValue = TotalOpening * CDbl(TRs.Fields("v31").Value)
                    TRs.MoveNext()
                Loop
            End If
        ElseIf CostingMethod = 2 Then
            ' Code 2 works like code 1, but its rate comes from the latest vchtype 9 row, and it
            ' has no opening-average fallback. With no such row, UpdatedRate stays 0 and so does
            ' the value.
            Transaction = "select top 1 MainQty ,V5 from itemparameterdetails where Itemcode=" & ItemCode & " and vchtype=9 and v65=1 and dated <= " & FormatDateLiteral(Dated, 0, False) & " "
            If Len(Trim(Param1)) > 0 Then Transaction$ = Transaction$ & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then Transaction$ = Transaction$ & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then Transaction$ = Transaction$ & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then Transaction$ = Transaction$ & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then Transaction$ = Transaction$ & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then Transaction$ = Transaction$ & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then Transaction$ = Transaction$ & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then Transaction$ = Transaction$ & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then Transaction$ = Transaction$ & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then Transaction$ = Transaction$ & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then Transaction$ = Transaction$ & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then Transaction$ = Transaction$ & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then Transaction$ = Transaction$ & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then Transaction$ = Transaction$ & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then Transaction$ = Transaction$ & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            Transaction = Transaction & " order by dated desc "
            If TRs.State = 1 Then TRs.Close()
            TRs.Open(Transaction, CacheConnection, 1, 3)
            If TRs.RecordCount > 0 Then
                Do While Not TRs.EOF
                    ' MainQty is negated before dividing, so a row with a negative quantity and a
                    ' positive V5 yields a positive rate. Example: -5 units with V5 60 gives 12.
                    If Not IsDBNull(TRs.Fields("MainQty").Value) Then UpdatedRate = CDbl(TRs.Fields("V5").Value) / CDbl(TRs.Fields("MainQty").Value * -1)
                    TRs.MoveNext()
                Loop
            End If
            If UpdatedRate <> 0 Then
                ClosingValue = TotalOpening * UpdatedRate
            End If
        ElseIf CostingMethod = 0 Then
            ' Code 0 takes type 0 and 2 rows up to the date, ordered by vchcode, and consumes them
            ' against qty. This query filters on vchdate, whereas the other date-limited queries
            ' use dated.
            Transaction = " select MainQty,AltQty,SubQty,v5,vchcode from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype in (2,0) and v65=1 and vchdate <= " & FormatDateLiteral(Dated, 0, False) & ""
            If Len(Trim(Param1)) > 0 Then Transaction$ = Transaction$ & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then Transaction$ = Transaction$ & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then Transaction$ = Transaction$ & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then Transaction$ = Transaction$ & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then Transaction$ = Transaction$ & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then Transaction$ = Transaction$ & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then Transaction$ = Transaction$ & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then Transaction$ = Transaction$ & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then Transaction$ = Transaction$ & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then Transaction$ = Transaction$ & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then Transaction$ = Transaction$ & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then Transaction$ = Transaction$ & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then Transaction$ = Transaction$ & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then Transaction$ = Transaction$ & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then Transaction$ = Transaction$ & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            Transaction = Transaction & " order by vchcode asc "
            If Rs5.State = 1 Then Rs5.Close()
            Rs5.Open(Transaction, CacheConnection, 1, 3)
            Dim NewQty As Double, MainT As Double, NewQty1 As Double, UpdatedRate1 As Double
            Dim OpenFirst As Double, FinalQty As Double
            ' NewQty1 holds the quantity still to be covered, and FinalQty is what the first test
            ' compares against. UpdatedRate1 gathers value, and OpenFirst marks that a row has
            ' already been consumed. TotalOpening enters this loop at 0.
            NewQty = 0 : NewQty1 = 0 : MainT = 0 : UpdatedRate1 = 0 : OpenFirst = 0
            FinalQty = qty : NewQty1 = qty
            If Rs5.RecordCount > 0 Then
                Do While Not Rs5.EOF
                    ' A row whose MainQty covers FinalQty sets UpdatedRate1 to that row's unit
                    ' rate, replacing anything accumulated, and leaves the loop. Example: qty 10
                    ' with a first row of 12 units worth 120 gives 10. After a row has been
                    ' consumed, FinalQty holds that row's MainQty rather than NewQty1, so later
                    ' rows are compared with the previous row's quantity.
                    If CDbl(Rs5.Fields("MainQty").Value) - FinalQty >= 0 Then
                        UpdatedRate1 = CDbl(Rs5.Fields("v5").Value) / CDbl(Rs5.Fields("MainQty").Value)
                        OpenFirst = 0
                        ' GoTo jumps to the skip label just past the loop, which ends the code-0
                        ' branch. Rs5 stays open until the end of the function.
                        GoTo skip
                    ElseIf CDbl(Rs5.Fields("MainQty").Value) - NewQty1 <= 0 And NewQty1 <> 0 Then
                        If OpenFirst = 0 Then
                            ' OpenFirst is 0 only on the first consumption, when FinalQty still
                            ' equals qty and NewQty1, so both paths compute the same NewQty1 at
                            ' that point.
                            NewQty1 = FinalQty - CDbl(Rs5.Fields("MainQty").Value)
                            FinalQty = Rs5.Fields("MainQty").Value
                            OpenFirst = 1
                        Else
                            NewQty1 = NewQty1 - CDbl(Rs5.Fields("MainQty").Value)
                            FinalQty = Rs5.Fields("MainQty").Value
                        End If
                        MainT = CDbl(Rs5.Fields("v5").Value) / CDbl(Rs5.Fields("MainQty").Value) * FinalQty
                        UpdatedRate1 = UpdatedRate1 + MainT
                        TotalOpening = TotalOpening + Rs5.Fields("MainQty").Value
                        OpenFirst = 1
                    ElseIf CDbl(Rs5.Fields("MainQty").Value) - NewQty1 >= 0 And NewQty1 <> 0 Then
                        TotalOpening = TotalOpening + Rs5.Fields("MainQty").Value
                        NewQty1 = CDbl(Rs5.Fields("v5").Value) / CDbl(Rs5.Fields("MainQty").Value) * NewQty1
                        UpdatedRate1 = UpdatedRate1 + NewQty1
                        NewQty1 = 0
                        OpenFirst = 1
                    End If
                    Rs5.MoveNext()
                Loop
            End If
skip:
        ElseIf CostingMethod = 3 Then
            ' Code 3 keeps a running weighted average. The opening quantity and value seed
            ' MainClosing, Opening and StockValue, and each voucher then adjusts them in date
            ' order.
            Transaction = ""
            Transaction = Transaction & "select sum(MainQty) as MainOpnStock,sum(v5) as OpnValue from itemparameterdetails where " & _
                        " ItemCode=" & ItemCode & "  and vchtype=0 and v65=1 "
            If Len(Trim(Param1)) > 0 Then Transaction$ = Transaction$ & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then Transaction$ = Transaction$ & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then Transaction$ = Transaction$ & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then Transaction$ = Transaction$ & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then Transaction$ = Transaction$ & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then Transaction$ = Transaction$ & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then Transaction$ = Transaction$ & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then Transaction$ = Transaction$ & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then Transaction$ = Transaction$ & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then Transaction$ = Transaction$ & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then Transaction$ = Transaction$ & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then Transaction$ = Transaction$ & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then Transaction$ = Transaction$ & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then Transaction$ = Transaction$ & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then Transaction$ = Transaction$ & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            If TRs.State = 1 Then TRs.Close()
            TRs.Open(Transaction, CacheConnection, 1, 3)
            ' MainClosing is the running quantity, and Opening is the quantity before the current
            ' voucher. StockValue is the running value, and TotalStockValue is the last average
            ' applied to an outward voucher.
            Dim T_Main As Double = 0, TotalStockValue As Double = 0, MainClosing As Double = 0, Opening As Double = 0, StockValue As Double = 0, MainStockValue As Double = 0
            If TRs.RecordCount > 0 Then
                If Not IsDBNull(TRs.Fields("MainOpnStock").Value) Then MainClosing = CDbl(TRs.Fields("MainOpnStock").Value)
                If Not IsDBNull(TRs.Fields("MainOpnStock").Value) Then Opening = CDbl(TRs.Fields("MainOpnStock").Value)
                If Not IsDBNull(TRs.Fields("OpnValue").Value) Then StockValue = CDbl(TRs.Fields("OpnValue").Value)
            End If
            ' Rows are grouped per voucher, so a voucher with several lines is applied as one net
            ' quantity and value. The order by dated, vchtype, vchno sets the replay order within
            ' a day.
            Transaction = "select dated,vchcode,vchno,vchtype"
            Transaction = Transaction & ",sum(MainQty) as T_Main,sum(V5) as T_Total from (" & _
                         " select dated,vchcode,vchno,vchtype"
            Transaction$ = Transaction$ & ",MainQty,V5 from itemparameterdetails where  " & _
                    " ItemCode=" & ItemCode & "  and dated <= " & FormatDateLiteral(Dated, 0, False) & " " & vchtypes & "  "

            If Len(Trim(Param1)) > 0 Then Transaction$ = Transaction$ & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then Transaction$ = Transaction$ & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then Transaction$ = Transaction$ & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then Transaction$ = Transaction$ & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then Transaction$ = Transaction$ & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then Transaction$ = Transaction$ & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then Transaction$ = Transaction$ & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then Transaction$ = Transaction$ & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then Transaction$ = Transaction$ & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then Transaction$ = Transaction$ & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then Transaction$ = Transaction$ & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then Transaction$ = Transaction$ & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then Transaction$ = Transaction$ & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then Transaction$ = Transaction$ & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then Transaction$ = Transaction$ & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            Transaction = Transaction & " ) as v group by dated,vchcode,vchno,vchtype order by dated,vchtype,vchno"
            If TRs.State = 1 Then TRs.Close()
            TRs.Open(Transaction, CacheConnection, 1, 3)
            Do While Not TRs.EOF
                MainStockValue = 0
                If Not IsDBNull(TRs.Fields("T_Main").Value) Then T_Main = CDbl(TRs.Fields("T_Main").Value)
                If Not IsDBNull(TRs.Fields("T_Total").Value) Then MainStockValue = CDbl(TRs.Fields("T_Total").Value)
                ' MainClosing becomes the quantity after this voucher, and the branches below
                ' derive StockValue from it.
                MainClosing = MainClosing + T_Main
                ' A positive net quantity is treated as inward. A zero or negative quantity falls
                ' to the outward branch, which rescales the value at the current average.
                If T_Main > 0 Then
                    ' When both quantity and value before the voucher are negative, a rate is
                    ' applied to the new closing quantity. That rate is the voucher's own value
                    ' over T_Main, except that types 9 and 3 divide the carried StockValue
                    ' instead.
                    If Opening < 0 And StockValue < 0 Then
                        If TRs.Fields("vchtype").Value = 9 Or TRs.Fields("vchtype").Value = 3 Then
                            StockValue = StockValue
                        Else
                            StockValue = MainStockValue
                        End If
                        If T_Main <> 0 Then
                            StockValue = StockValue / T_Main * MainClosing
                        End If
                    Else
                        ' Types 9 and 3 bring no value of their own. The current average,
                        ' StockValue/Opening, is applied to the new quantity, so they change value
                        ' only through quantity.
                        If TRs.Fields("vchtype").Value = 9 Or TRs.Fields("vchtype").Value = 3 Then
                            StockValue = StockValue
                            If Opening <> 0 Then
                                StockValue = StockValue / Opening * MainClosing
                            End If
                        ElseIf T_Main > MainClosing Then
                            StockValue = StockValue + MainStockValue
                            If T_Main <> 0 Then
                                StockValue = CDbl(FormatAmount(StockValue / T_Main, 2)) * MainClosing
                            End If
                        Else
                            ' An ordinary inward voucher adds its value at cost. Example: opening
                            ' 10 worth 100 plus 5 worth 60 gives 15 worth 160.
                            StockValue = StockValue + MainStockValue
                        End If
                    End If
                    ' Opening moves forward only after the branches above, because they need the
                    ' quantity from before the voucher.
                    Opening = MainClosing
                Else
                    ' When quantity and value are already negative, an outward voucher leaves
                    ' StockValue and Opening unchanged, while MainClosing still moves.
                    If Opening < 0 And StockValue < 0 Then
                        StockValue = StockValue
                    Else
                        ' An outward voucher is valued at the average from before it. Continuing
                        ' the example, -3 from 15 worth 160 gives an average of 160/15 ≈ 10.67 and
                        ' StockValue 128 for 12 units. With Opening 0, the previous
                        ' TotalStockValue is reused.
                        If Opening <> 0 Then TotalStockValue = StockValue / Opening
                        Opening = MainClosing
                        StockValue = TotalStockValue * MainClosing
                    End If
                End If
                ' This keeps the value's sign in line with negative stock: a positive value on a
                ' negative quantity is negated.
                If MainClosing < 0 And StockValue > 0 Then
                    StockValue = StockValue * -1
                End If
                TRs.MoveNext()
            Loop
            ' The result is the value after the last voucher on or before Dated. With no vouchers,
            ' it stays the opening value.
            ClosingValue = StockValue
        End If

        ' The result passes through FormatAmount with 2 on both paths, so callers receive its
        ' output even for zero.
        If ClosingValue <> 0 Then
            ItemParamCostingValueWithoutMC = FormatAmount(ClosingValue, 2)
        Else
            ItemParamCostingValueWithoutMC = FormatAmount(0, 2)
        End If
        ' Both recordsets are released here at the single exit, which the code-0 GoTo also
        ' reaches.
        If TRs.State = 1 Then TRs.Close()
        If Rs5.State = 1 Then Rs5.Close()
    End Function

End Class
