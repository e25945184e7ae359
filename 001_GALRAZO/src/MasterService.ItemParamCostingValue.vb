' Values an item's stock quantity for one mastercode1, optionally narrowed to parameter, batch,
' BCN and lot values, and returns a Double. It reads a costing-method code from Configuration2,
' which the item's master1 row can override. For methods 1, 5 and 2 it builds the quantity held up
' to the given date from itemparameterdetails and multiplies it by a rate that depends on the
' method. Method 0 walks vchtype 2 and 0 rows in vchcode order against the requested qty, and
' method 3 keeps a running average value across grouped movements. Every query runs on one shared
' reusable recordset, except the method 0 walk, which uses its own, and every query carries the
' same optional equality filters.
Partial Public Class MasterService
    ''' <summary>
    ''' The result is built in ReturnValue by whichever method branch runs and is formatted once at
    ''' the end. qty is read only by the method 0 branch, and vchcode is never read. Every optional
    ''' filter left blank leaves its column unfiltered.
    ''' </summary>
    Function ItemParamCostingValue(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String, ByVal Param4 As String, ByVal Param5 As String, Optional ByVal vchcode As Double = 0, Optional ByVal BatchNo As String = "", Optional ByVal BCN As String = "", Optional ByVal LotNo As String = "", Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "", Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "", Optional ByVal Param10 As String = "", Optional ByVal Param11 As String = "", Optional ByVal Param12 As String = "") As Double
        ' Stays 0 unless a branch assigns it, and the 0 value then goes through the zero path at
        ' the end.
        Dim ReturnValue As Double = 0
        Dim rs As New ADODB.Recordset, SQLQuery As String, cond As String, Labqty As Double, LabRate As Double, OverHeadQty As Double, AvgCost As Double, LabChangedTillNow As Boolean
        Dim Cond1 As String, rsApp As New ADODB.Recordset, APP As Integer = 0, Opnqty As Double, OpnValue As Double, IinQty As Double, IinValue As Double, MaxV1 As String, UpdateV1 As String
        Dim ISSAMT As Double, RTNAMT As Double, lastRate As Double, JBQty As Double, JBRate As Double, IssQty As Double, RtnQty As Double, OpnRate As Double
        cond = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' A client-side cursor makes RecordCount reliable, and every "RecordCount > 0" guard below
        ' depends on that. The setting stays in place when rs is closed and reopened for the later
        ' queries.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' rs is reused for every query, so it is closed when open (State 1) before each Open, as
        ' Open fails on an open recordset.
        If rs.State = 1 Then rs.Close()
        rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' The global method code comes from the Configuration2 row with masterCode 6 and
        ' MasterType 6. With no such row APP stays 0, which selects the vchtype 2/0 walk.
        If rs.RecordCount > 0 Then APP = rs.Fields("v1").Value
        cond = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If rs.State = 1 Then rs.Close()
        rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' When the item's b23 flag equals -1, its own v56 replaces the global code, so the
            ' method can differ per item.
            If rs.Fields("b23").Value = -1 Then APP = rs.Fields("v56").Value
        End If
        Opnqty = 0 : IinQty = 0 : IinValue = 0
        ' Shared filter for movement rows: only the listed vchtype values with v65=1. The
        ' opening-quantity query for methods 1, 5 and 2 appends it, and so does the method 3
        ' movement query.
        Cond1 = " and vchtype in (2,10,9,3,5,8,6,11,4,40,41) and v65=1 "

        ' Opening quantity is built only for these three methods. It is the sum of vchtype 0 rows
        ' with no date limit, plus the sum of all Cond1 rows dated on or before Dated. Example:
        ' opening rows total 100 and later movements +50 and −30 give Opnqty = 120.
        If APP = 1 Or APP = 5 Or APP = 2 Then
            cond = "select sum(MainQty) as MainOpnStock,sum(v5) as MainOpnAmt from itemparameterdetails where vchtype=0 and v65=1 and  Itemcode=" & ItemCode & " and mastercode1=" & MCCode & "  "
            ' Each filter argument adds an equality only when it has non-blank content after Trim,
            ' so a whitespace-only value counts as absent. Single quotes are doubled so the value
            ' stays inside its SQL string literal. The same rule repeats in every query below.
            If Len(Trim(Param1)) > 0 Then cond = cond & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then cond = cond & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then cond = cond & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then cond = cond & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then cond = cond & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then cond = cond & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then cond = cond & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then cond = cond & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then cond = cond & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then cond = cond & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then cond = cond & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then cond = cond & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then cond = cond & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then cond = cond & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then cond = cond & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            If rs.State = 1 Then rs.Close()
            rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                ' SUM over no matching rows returns NULL. The IsDBNull check then leaves Opnqty at
                ' 0 instead of failing on the assignment.
                If IsDBNull(rs.Fields("MainOpnStock").Value) = False Then Opnqty = rs.Fields("MainOpnStock").Value
            End If
            cond = ""
            ' The filtered rows are selected in an inner query aliased v and summed outside it.
            ' The result is one row whose T_Main is NULL when nothing matched.
            cond = cond & "select sum(MainQty) as T_Main from ( "
            cond = cond & "select MainQty from itemparameterdetails where Itemcode=" & ItemCode & "  and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & Cond1 & " and mastercode1=" & MCCode & " "
            If Len(Trim(Param1)) > 0 Then cond = cond & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then cond = cond & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then cond = cond & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then cond = cond & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then cond = cond & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then cond = cond & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then cond = cond & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then cond = cond & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then cond = cond & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then cond = cond & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then cond = cond & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then cond = cond & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then cond = cond & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then cond = cond & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then cond = cond & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            cond = cond & " ) as v "
            If rs.State = 1 Then rs.Close()
            rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                ' Added to the opening figure, not assigned, so Opnqty holds opening plus
                ' movements up to Dated.
                If IsDBNull(rs.Fields("T_Main").Value) = False Then Opnqty = Opnqty + rs.Fields("T_Main").Value
            End If


        Else
            ' Methods 0 and 3, and any other code, start from zero. Only the method 0 walk adds to
            ' Opnqty afterwards.
            Opnqty = 0
        End If

        cond = ""
        ' Method 1 first takes a rate from the opening rows as total v5 over total MainQty. The
        ' latest vchtype 2 row on or before Dated then replaces that rate when it exists.
        If APP = 1 Then
            cond = "select sum(MainQty) as MQty,Sum(v5) as MAmt from itemparameterdetails where  vchtype=0 and v65=1 and Itemcode=" & ItemCode & "   and mastercode1=" & MCCode & " "
            If Len(Trim(Param1)) > 0 Then cond = cond & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then cond = cond & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then cond = cond & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then cond = cond & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then cond = cond & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then cond = cond & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then cond = cond & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then cond = cond & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then cond = cond & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then cond = cond & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then cond = cond & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then cond = cond & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then cond = cond & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then cond = cond & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then cond = cond & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            If rs.State = 1 Then rs.Close()
            rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                While rs.EOF = False
                    ' Rate = MAmt / MQty. Example: opening rows worth 500 for 50 units give
                    ' AvgCost = 10. Only a NULL quantity is skipped.
                    If IsDBNull(rs.Fields("MQty").Value) = False Then AvgCost = CDbl(rs.Fields("MAmt").Value) / CDbl(rs.Fields("MQty").Value)
                    rs.MoveNext()
                End While
            End If

            ' TOP 1 with "order by dated desc" picks the most recent vchtype 2 row up to Dated.
            ' Example: MainQty 20 and V5 240 give a rate of 12, which replaces the opening rate.
            cond = "select top 1 MainQty ,V5 from itemparameterdetails where  vchtype=2 and v65=1 and Itemcode=" & ItemCode & " and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
            cond = cond & " and mastercode1=" & MCCode & " "
            If Len(Trim(Param1)) > 0 Then cond = cond & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then cond = cond & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then cond = cond & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then cond = cond & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then cond = cond & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then cond = cond & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then cond = cond & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then cond = cond & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then cond = cond & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then cond = cond & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then cond = cond & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then cond = cond & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then cond = cond & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then cond = cond & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then cond = cond & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            cond = cond & " order by dated desc "
            If rs.State = 1 Then rs.Close()
            rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                While rs.EOF = False
                    If IsDBNull(rs.Fields("MainQty").Value) = False Then AvgCost = CDbl(rs.Fields("V5").Value) / CDbl(rs.Fields("MainQty").Value)
                    rs.MoveNext()
                End While
            End If
            ' With no rate from either query, AvgCost stays 0 and so does the result. Otherwise,
            ' with Opnqty 120 and rate 12, ReturnValue = 1440.
            If AvgCost <> 0 Then ReturnValue = Opnqty * AvgCost

        ElseIf APP = 5 Then
            ' Method 5 takes v31 from the item's master1 row as a fixed rate. Example: Opnqty 120
            ' and v31 = 8 give 960. No item row means no change, so the result stays 0.
            cond = "select v31 from master1 where code=" & ItemCode & " "
            If rs.State = 1 Then rs.Close()
            rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                While rs.EOF = False
                    ReturnValue = Opnqty * CDbl(rs.Fields("v31").Value)
                    rs.MoveNext()
                End While
            End If

        ElseIf APP = 2 Then '' Last Purchase Rate

            ' Takes the most recent vchtype 9 row dated on or before Dated, using the same TOP 1
            ' and descending-date ordering as method 1.
            cond = "select top 1 MainQty ,V5 from itemparameterdetails where Itemcode=" & ItemCode & " and vchtype=9 and v65=1 and dated <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " "
            cond = cond & " and mastercode1=" & MCCode & " "
            If Len(Trim(Param1)) > 0 Then cond = cond & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then cond = cond & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then cond = cond & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then cond = cond & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then cond = cond & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then cond = cond & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then cond = cond & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then cond = cond & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then cond = cond & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then cond = cond & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then cond = cond & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then cond = cond & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then cond = cond & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then cond = cond & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then cond = cond & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            cond = cond & " order by dated desc "
            If rs.State = 1 Then rs.Close()
            rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                While rs.EOF = False
                    ' MainQty is multiplied by −1 before dividing. Example: MainQty −10 and V5 150
                    ' give AvgCost = 150 / 10 = 15, then Opnqty 120 × 15 = 1800.
                    If IsDBNull(rs.Fields("MainQty").Value) = False Then AvgCost = CDbl(rs.Fields("V5").Value) / CDbl(rs.Fields("MainQty").Value * -1)
                    rs.MoveNext()
                End While
            End If
            If AvgCost <> 0 Then ReturnValue = Opnqty * AvgCost


        ElseIf APP = 0 Then
            ' Method 0 reads vchtype 2 and 0 rows limited by vchdate (the other branches use
            ' dated). They come back oldest vchcode first, so earlier rows are consumed before
            ' later ones.
            cond = " select MainQty,AltQty,SubQty,v5,vchcode from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype in (2,0) and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            cond = cond & " and mastercode1=" & MCCode & " "
            If Len(Trim(Param1)) > 0 Then cond = cond & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then cond = cond & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then cond = cond & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then cond = cond & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then cond = cond & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then cond = cond & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then cond = cond & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then cond = cond & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then cond = cond & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then cond = cond & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then cond = cond & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then cond = cond & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then cond = cond & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then cond = cond & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then cond = cond & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            cond = cond & " order by vchcode asc "
            ' This walk uses the separate rsApp recordset rather than the shared rs.
            If RsApp.State = 1 Then RsApp.Close()
            RsApp.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Dim Totalvalue As Double = 0 : Dim BalancecQty As Double = 0, TotalValueTill As Double = 0, Bvalue As Double = 0, ToBeIssuedQty As Double = 0, CheckReturn As Double = 0

            ' Both counters start at the requested qty. ToBeIssuedQty is the amount the current
            ' row must cover, and BalancecQty is what is still unvalued.
            ToBeIssuedQty = qty : BalancecQty = qty

            If RsApp.RecordCount > 0 Then
                While RsApp.EOF = False
                    ' When a row alone covers ToBeIssuedQty, Totalvalue is set to that row's unit
                    ' rate and the walk stops. Example: qty 5 and a row of MainQty 8, v5 80 give
                    ' Totalvalue = 10.
                    If CDbl(RsApp.Fields("MainQty").Value) - (ToBeIssuedQty) >= 0 Then
                        Totalvalue = CDbl(RsApp.Fields("v5").Value) / CDbl(RsApp.Fields("MainQty").Value) : CheckReturn = 0
                        Exit While
                    ElseIf CDbl(RsApp.Fields("MainQty").Value) - (BalancecQty) <= 0 And Not BalancecQty = 0 Then
                        If CheckReturn = 0 Then
                            ' On the first partial row the balance becomes qty minus the row.
                            ' Example: qty 30 and a row of 10 leave BalancecQty = 20, and
                            ' ToBeIssuedQty becomes 10.
                            BalancecQty = ToBeIssuedQty - CDbl(RsApp.Fields("MainQty").Value)
                            ToBeIssuedQty = RsApp.Fields("MainQty").Value
                            CheckReturn = 1
                        Else
                            ' On later partial rows the row quantity comes off the running balance
                            ' instead of off the original qty.
                            BalancecQty = BalancecQty - CDbl(RsApp.Fields("MainQty").Value)
                            ToBeIssuedQty = RsApp.Fields("MainQty").Value
                        End If
                        ' ToBeIssuedQty equals the row's MainQty here, so Bvalue is the row's
                        ' whole v5. Example: 100 / 10 × 10 = 100.
                        Bvalue = (CDbl(RsApp.Fields("v5").Value) / CDbl(RsApp.Fields("MainQty").Value)) * ToBeIssuedQty
                        Totalvalue = Totalvalue + Bvalue
                        ' Opnqty collects the full quantities of the rows consumed so far.
                        Opnqty = Opnqty + RsApp.Fields("MainQty").Value
                        CheckReturn = 1
                    ElseIf CDbl(RsApp.Fields("MainQty").Value) - (BalancecQty) >= 0 And Not BalancecQty = 0 Then
                        Opnqty = Opnqty + RsApp.Fields("MainQty").Value
                        ' BalancecQty briefly holds a value, not a quantity, before it is added
                        ' and zeroed. The zero then disables both partial branches for the rows
                        ' that follow.
                        BalancecQty = (CDbl(RsApp.Fields("v5").Value) / CDbl(RsApp.Fields("MainQty").Value)) * (BalancecQty)
                        Totalvalue = Totalvalue + BalancecQty
                        BalancecQty = 0
                        CheckReturn = 1
                    End If
                    RsApp.MoveNext()
                End While
            End If
        ElseIf APP = 3 Then '' Simple Average
            cond = ""
            ' Method 3 starts its running balance from the opening rows: vchtype 0 quantity and
            ' value, with no date limit.
            cond = cond & "select sum(MainQty) as MainOpnStock,sum(v5) as OpnValue from itemparameterdetails where  ItemCode=" & ItemCode & " and mastercode1=" & MCCode & " and vchtype=0 and v65=1 "
            If Len(Trim(Param1)) > 0 Then cond = cond & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then cond = cond & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then cond = cond & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then cond = cond & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then cond = cond & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then cond = cond & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then cond = cond & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then cond = cond & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then cond = cond & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then cond = cond & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then cond = cond & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then cond = cond & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then cond = cond & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then cond = cond & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then cond = cond & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            If rs.State = 1 Then rs.Close()
            rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Dim lastBalanceQty As Double = 0, SelectedQty As Double = 0, lastBalanceValue As Double = 0, AfterAvgRate As Double = 0, TotalQty As Double = 0, TotalValue As Double = 0, LastRateSel As Double = 0, SelectedRateValue As Double = 0
            If rs.RecordCount > 0 Then
                ' SelectedQty is the running quantity after each movement. lastBalanceQty and
                ' lastBalanceValue hold the quantity and value before it, and all three start at
                ' the opening figures.
                If IsDBNull(rs.Fields("MainOpnStock").Value) = False Then SelectedQty = rs.Fields("MainOpnStock").Value
                If IsDBNull(rs.Fields("MainOpnStock").Value) = False Then lastBalanceQty = rs.Fields("MainOpnStock").Value
                If IsDBNull(rs.Fields("OpnValue").Value) = False Then lastBalanceValue = rs.Fields("OpnValue").Value
            End If
            ' Movements up to Dated are grouped per vchdate, vchcode, vchno, vchtype and itemsrno,
            ' so each group gives one net quantity and value. Ordering by date, then vchtype, then
            ' vchno fixes the sequence the average is rolled in.
            cond = "select vchdate,vchcode,vchno,vchtype,itemsrno"
            cond = cond & ",sum(MainQty) as T_Main,sum(V5) as T_Total from ("
            cond = cond & " select vchdate,vchcode,vchno,vchtype,itemsrno"
            cond = cond & ",MainQty,V5 from itemparameterdetails where ItemCode=" & ItemCode & "  and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " and mastercode1=" & MCCode & " " & Cond1 & " "
            If Len(Trim(Param1)) > 0 Then cond = cond & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then cond = cond & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then cond = cond & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then cond = cond & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then cond = cond & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then cond = cond & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then cond = cond & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then cond = cond & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then cond = cond & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then cond = cond & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then cond = cond & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then cond = cond & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then cond = cond & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then cond = cond & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then cond = cond & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            cond = cond & " ) as v group by vchdate,vchcode,vchno,vchtype,itemsrno order by vchdate,vchtype,vchno"
            If rs.State = 1 Then rs.Close()
            rs.Open(cond, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            Dim I As Integer = 0, OutVal As Double = 0
            While rs.EOF = False
                ' OpnRate is reset for each group, so a NULL T_Total counts as zero value.
                OutVal = 0 : I = I + 1 : OpnRate = 0
                If IsDBNull(rs.Fields("T_Main").Value) = False Then TotalQty = rs.Fields("T_Main").Value '' InQty
                If IsDBNull(rs.Fields("T_Total").Value) = False Then OpnRate = rs.Fields("T_Total").Value  ''InValue
                SelectedQty = (SelectedQty + TotalQty) ''OPNQTY+INQTY
                ' A positive group quantity is treated as an inward movement, and zero or negative
                ' as an outward one.
                If TotalQty > 0 Then
                    ' When both the prior quantity and value are negative, vchtype 9 and 3 keep
                    ' the old value and other vchtypes take the group's value. That value is then
                    ' scaled from the group's quantity to the new balance. Example: inward 10
                    ' worth 100 after a balance of −4 gives 100 / 10 × 6 = 60.
                    If lastBalanceQty < 0 And lastBalanceValue < 0 Then
                        If rs.Fields("vchtype").Value = 9 Or rs.Fields("vchtype").Value = 3 Then
                            lastBalanceValue = lastBalanceValue
                        Else
                            lastBalanceValue = OpnRate  ''InValue
                        End If
                        If TotalQty <> 0 Then lastBalanceValue = (lastBalanceValue / (TotalQty)) * SelectedQty
                    Else
                        If rs.Fields("vchtype").Value = 9 Or rs.Fields("vchtype").Value = 3 Then
                            lastBalanceValue = lastBalanceValue
                            ' vchtype 9 and 3 inward rows add quantity but no value, spreading the
                            ' old rate over the new quantity. Example: 10 units worth 100 plus 5
                            ' gives 100 / 10 × 15 = 150.
                            If lastBalanceQty <> 0 Then lastBalanceValue = (lastBalanceValue / (lastBalanceQty)) * SelectedQty
                        Else
                            ' TotalQty exceeds SelectedQty only when the prior balance was
                            ' negative. The combined value is then turned into a per-unit rate
                            ' over the group's quantity, formatted to 2 places, and applied to the
                            ' new balance.
                            If TotalQty > SelectedQty Then
                                lastBalanceValue = lastBalanceValue + OpnRate  ''invalue
                                If TotalQty <> 0 Then lastBalanceValue = CDbl(NumberToWords.FormatAmount(lastBalanceValue / (TotalQty), 2)) * SelectedQty
                            Else
                                ' Normal inward case: values simply add. Example: 10 worth 100
                                ' plus 5 worth 60 gives 15 worth 160.
                                lastBalanceValue = lastBalanceValue + OpnRate  ''invalue
                            End If
                        End If
                    End If
                    lastBalanceQty = SelectedQty ''OPQTY+INQTY
                Else
                    ' An outward movement while both quantity and value are negative leaves the
                    ' value as it is.
                    If lastBalanceQty < 0 And lastBalanceValue < 0 Then
                        lastBalanceValue = lastBalanceValue
                    Else
                        ' The rate is taken from the balance before the issue and applied to the
                        ' quantity after it. Example: 15 worth 160 less 6 gives a rate of 10.666…,
                        ' 9 units and a value of 96. With a zero prior quantity, the rate from the
                        ' previous outward group is reused.
                        If Not lastBalanceQty = 0 Then SelectedRateValue = lastBalanceValue / lastBalanceQty
                        lastBalanceQty = SelectedQty ''OPQTY+INQTY
                        lastBalanceValue = SelectedRateValue * SelectedQty
                    End If
                End If
                ' A negative quantity always carries a negative value after each group. A positive
                ' value is flipped when the quantity has gone below zero.
                If SelectedQty < 0 And lastBalanceValue > 0 Then
                    lastBalanceValue = lastBalanceValue * -1
                End If
                rs.MoveNext()
            End While
            ' The value after the last group is the result. With no movement rows, it stays the
            ' opening value.
            ReturnValue = lastBalanceValue
        End If


        ' Any non-zero result goes through NumberToWords.FormatAmount with 2 and is converted back
        ' to Double. Zero, and any method code not handled above, takes the same call on 0.
        If ReturnValue <> 0 Then
            ItemParamCostingValue = CDbl(NumberToWords.FormatAmount(ReturnValue, 2))
        Else
            ItemParamCostingValue = CDbl(NumberToWords.FormatAmount(0, 2))
        End If
        ' Both recordsets are closed after the return value is set, since either may still be open
        ' depending on the branch that ran.
        If rs.State = 1 Then rs.Close()
        If rsApp.State = 1 Then rsApp.Close()
    End Function
End Class
