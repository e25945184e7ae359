' Works out a cost figure for an item as of a date, narrowed to one combination of parameters,
' batch, BCN and lot, using itemparameterdetails and master1 rows read through
' DatabaseHandles.Connection2. It first picks a costing mode from the Configuration2 value v1,
' which an item can override with its own master1.v56 when its b23 flag is -1. It then runs the
' branch for that mode. Mode 1 uses the latest vchtype 2 row, mode 2 the latest vchtype 9 row,
' mode 5 a fixed master1.v31, mode 0 a walk through rows in vchcode order that uses up qty, and
' mode 3 a running weighted average. Any other mode leaves the result at 0. The figure is passed
' through NumberToWords.FormatAmount with 2 and converted back with CDbl before the recordsets are
' closed.
Partial Public Class MasterService
    ''' <summary>
    ''' ItemCode and MCCode match the ItemCode and mastercode1 columns, and Dated caps vchdate in
    ''' every query except the mode 3 opening query. Each of Param1 to Param12, BatchNo, BCN and
    ''' LotNo adds an equality filter only when it is non-blank after trimming, so a blank argument
    ''' matches any value.
    ''' </summary>
    Public Function ItemParamCosting_Alt(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String, ByVal Param4 As String, ByVal Param5 As String, Optional ByVal vchcode As Double = 0, Optional ByVal BatchNo As String = "", Optional ByVal BCN As String = "", Optional ByVal LotNo As String = "", Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "", Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "", Optional ByVal Param10 As String = "", Optional ByVal Param11 As String = "", Optional ByVal Param12 As String = "") As Double
        ' Result starts at 0, so a mode with no branch below returns 0.
        Dim Result As Double = 0
        Dim RsTemp As ADODB.Recordset, strSQL As String, RsVal As ADODB.Recordset, sq As String, OprType As Integer = 0
        Dim OpnQty As Double = 0, OpnRate As Double = 0, OpnValue As Double = 0, PurQty As Double = 0, PurValue As Double = 0, SalesQty As Double = 0, SalesValue As Double = 0, ProdQty As Double = 0, ProdValue As Double = 0, RetInQty As Double = 0, RetInValue As Double = 0, RetOutQty As Double = 0, RetOutValue As Double = 0, CNQty As Double = 0, CNValue As Double = 0, DNQty As Double = 0, DNValue As Double = 0, CSQty As Double = 0, CSValue As Double = 0, OpnClsStk As Double = 0, OpnClsVal As Double = 0, CM1_Rate As Double = 0
        Dim CM2_Rate As Double = 0, CM2_OpnQty As Double = 0, CM2_OpnRate As Double = 0, CM2_OpnVal As Double = 0
        Dim CM4_Rate As Double = 0, CM4_OpnQty As Double = 0, CM4_OpnRate As Double = 0, CM4_OpnVal As Double = 0
        Dim CM5_Rate As Double = 0, CM5_OpnQty As Double = 0, CM5_OpnRate As Double = 0, CM5_OpnVal As Double = 0
        Dim sql As String = ""

        ' When Configuration2 has no matching row, OprType keeps its initial 0, which makes mode 0
        ' the default.
        strSQL = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        RsVal = New ADODB.Recordset
        RsVal.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RsVal.State = 1 Then RsVal.Close()
        ' A client-side cursor is used so that RecordCount is populated and the RecordCount > 0
        ' checks below are meaningful.
        RsVal.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsVal.RecordCount > 0 Then OprType = RsVal.Fields("v1").Value

        ' The item's own mode replaces the global one only when b23 is exactly -1. Any other b23
        ' value, or an item code with no row, keeps the mode read from Configuration2.
        strSQL = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        If RsVal.State = 1 Then RsVal.Close()
        RsVal.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If RsVal.RecordCount > 0 Then
            If RsVal.Fields("b23").Value = -1 Then OprType = RsVal.Fields("v56").Value
        End If

        ' CM5_OpnRate is never assigned after this, so the fallback branches of modes 1 and 2
        ' always return 0.
        CM5_Rate = 0 : CM2_Rate = 0 : CM2_OpnQty = 0 : CM2_OpnRate = 0 : CM2_OpnVal = 0
        CM4_Rate = 0 : CM4_OpnQty = 0 : CM4_OpnRate = 0 : CM4_OpnVal = 0
        CM5_OpnQty = 0 : CM5_OpnRate = 0 : CM5_OpnVal = 0

        ' ItemAlterStk is the total AltQty of vchtype 9 and 3 rows up to Dated under the same
        ' filters. Only the mode 0 walk reads it.
        sql = " select sum(AltQty) as mq from itemparameterdetails where Itemcode=" & ItemCode & " and vchtype in (9,3) and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
        sql = sql & " and mastercode1=" & MCCode & "  "
        ' Single quotes are doubled before embedding, so a value such as 2'6 becomes para1='2''6'.
        ' The same block of filters is repeated in every query below, so a new filter column has
        ' to be added to each copy.
        If Len(Trim(Param1)) > 0 Then sql = sql & " and para1='" & Replace(Param1, "'", "''") & "' "
        If Len(Trim(Param2)) > 0 Then sql = sql & " and Para2='" & Replace(Param2, "'", "''") & "' "
        If Len(Trim(Param3)) > 0 Then sql = sql & " and Para3='" & Replace(Param3, "'", "''") & "' "
        If Len(Trim(Param4)) > 0 Then sql = sql & " and Para4='" & Replace(Param4, "'", "''") & "' "
        If Len(Trim(Param5)) > 0 Then sql = sql & " and Para5='" & Replace(Param5, "'", "''") & "' "
        If Len(Trim(Param6)) > 0 Then sql = sql & " and Para6='" & Replace(Param6, "'", "''") & "' "
        If Len(Trim(Param7)) > 0 Then sql = sql & " and Para7='" & Replace(Param7, "'", "''") & "' "
        If Len(Trim(Param8)) > 0 Then sql = sql & " and Para8='" & Replace(Param8, "'", "''") & "' "
        If Len(Trim(Param9)) > 0 Then sql = sql & " and Para9='" & Replace(Param9, "'", "''") & "' "
        If Len(Trim(Param10)) > 0 Then sql = sql & " and Para10='" & Replace(Param10, "'", "''") & "' "
        If Len(Trim(Param11)) > 0 Then sql = sql & " and Para11='" & Replace(Param11, "'", "''") & "' "
        If Len(Trim(Param12)) > 0 Then sql = sql & " and Para12='" & Replace(Param12, "'", "''") & "' "
        If Len(Trim(BatchNo)) > 0 Then sql = sql & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
        If Len(Trim(BCN)) > 0 Then sql = sql & " and bcn='" & Replace(BCN, "'", "''") & "'"
        If Len(Trim(LotNo)) > 0 Then sql = sql & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
        RsTemp = New ADODB.Recordset
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RsTemp.State = 1 Then RsTemp.Close()
        RsTemp.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)


        Dim ItemAlterStk As Double = 0
        ItemAlterStk = 0
        ' A SUM over no matching rows still returns one row holding NULL, so the IsDBNull check is
        ' what keeps ItemAlterStk at 0 in that case.
        If RsTemp.RecordCount > 0 Then
            If Not IsDBNull(RsTemp.Fields("mq").Value) Then
                ItemAlterStk = RsTemp.Fields("mq").Value
            End If
        End If


        ' Mode 1 takes its figures from the latest purchase-type (vchtype 2) row on or before
        ' Dated.
        If OprType = 1 Then

            ' Because of top 1 and ordering by vchdate descending, at most one row comes back, so
            ' the loop below runs no more than once.
            sql = " select top 1 MainQty,AltQty,SubQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype=2 and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            sql = sql & " and mastercode1=" & MCCode & " "

            If Len(Trim(Param1)) > 0 Then sql = sql & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then sql = sql & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then sql = sql & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then sql = sql & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then sql = sql & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then sql = sql & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then sql = sql & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then sql = sql & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then sql = sql & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then sql = sql & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then sql = sql & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then sql = sql & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then sql = sql & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then sql = sql & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then sql = sql & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            sql = sql & " order by vchdate desc "

            If RsTemp.State = 1 Then RsTemp.Close()
            RsTemp.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If RsTemp.RecordCount > 0 Then

                While Not RsTemp.EOF
                    ' Each rate is the row's value v5 divided by one of its three quantity
                    ' columns. For example, v5 500, MainQty 10 and AltQty 20 give CM5_Rate 50 and
                    ' CM4_Rate 25.
                    If Not IsDBNull(RsTemp.Fields("MainQty").Value) Then CM5_Rate = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("MainQty").Value)
                    If Not IsDBNull(RsTemp.Fields("AltQty").Value) Then CM4_Rate = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("AltQty").Value)
                    If Not IsDBNull(RsTemp.Fields("SubQty").Value) Then CM2_Rate = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("SubQty").Value)
                    RsTemp.MoveNext()
                End While
            End If
            ' CM5_Rate only decides the branch, and the value returned uses the AltQty-based rate.
            ' With qty 4 and CM4_Rate 25, Result is 100. With no row, or with a NULL MainQty,
            ' Result is 0.
            If CM5_Rate <> 0 Then
                Result = qty * CM4_Rate
            Else
                Result = CM5_OpnRate
            End If


        ElseIf OprType = 5 Then
            ' Mode 5 ignores the dates and parameters and returns the item's stored v31. If
            ' several rows came back, the loop would keep the last one.
            sql = "select v31 from master1 where code=" & ItemCode & " "
            If RsTemp.State = 1 Then RsTemp.Close()
            RsTemp.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If RsTemp.RecordCount > 0 Then
                While Not RsTemp.EOF
                    Result = RsTemp.Fields("v31").Value
                    RsTemp.MoveNext()
                End While
            End If

        ElseIf OprType = 2 Then

            ' Mode 2 mirrors mode 1 but reads the latest vchtype 9 row, which is one of the same
            ' types summed into ItemAlterStk.
            sql = " select top 1 MainQty,AltQty,SubQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype=9 and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            sql = sql & " and mastercode1=" & MCCode & "   "

            If Len(Trim(Param1)) > 0 Then sql = sql & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then sql = sql & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then sql = sql & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then sql = sql & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then sql = sql & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then sql = sql & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then sql = sql & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then sql = sql & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then sql = sql & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then sql = sql & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then sql = sql & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then sql = sql & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then sql = sql & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then sql = sql & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then sql = sql & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            sql = sql & " order by vchdate desc "

            If RsTemp.State = 1 Then RsTemp.Close()
            RsTemp.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If RsTemp.RecordCount > 0 Then

                While Not RsTemp.EOF
                    ' The quantities are negated before dividing. A row with AltQty -20 and v5 500
                    ' gives CM4_Rate 500 / 20 = 25, so rows stored with negative quantities still
                    ' produce a positive rate.
                    If Not IsDBNull(RsTemp.Fields("MainQty").Value) Then CM5_Rate = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("MainQty").Value * -1)
                    If Not IsDBNull(RsTemp.Fields("AltQty").Value) Then CM4_Rate = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("AltQty").Value * -1)
                    If Not IsDBNull(RsTemp.Fields("SubQty").Value) Then CM2_Rate = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("SubQty").Value * -1)
                    RsTemp.MoveNext()
                End While
            End If
            ' The selection is the same as in mode 1: the branch is chosen by CM5_Rate, while qty
            ' × CM4_Rate is the figure returned.
            If CM5_Rate <> 0 Then
                Result = qty * CM4_Rate
            Else
                Result = CM5_OpnRate
            End If

        ElseIf OprType = 0 Then

            ' Mode 0 walks the stock rows of vchtypes 3, 2, 5, 8, 6, 4 and 0 from the lowest
            ' vchcode upward, using up the requested qty as it goes.
            sql = " select ItemSrno,MainQty,AltQty,SubQty,v5,vchcode from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype in (3,2,5 ,8,6,4,0) and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            sql = sql & " and mastercode1=" & MCCode & "  "
            If Len(Trim(Param1)) > 0 Then sql = sql & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then sql = sql & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then sql = sql & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then sql = sql & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then sql = sql & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then sql = sql & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then sql = sql & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then sql = sql & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then sql = sql & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then sql = sql & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then sql = sql & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then sql = sql & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then sql = sql & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then sql = sql & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then sql = sql & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            sql = sql & " order by vchcode asc "

            If RsTemp.State = 1 Then RsTemp.Close()
            RsTemp.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            ' CM2_Rem is the amount a row must cover to end the walk, and CM2_ActRem is the
            ' quantity still uncovered. CM2_IssRate holds either a single per-unit rate or an
            ' accumulated value, and CM2_Rtf = 1 marks that value has been accumulated.
            Dim CM2_IssRate As Double = 0
            Dim CM2_Rem As Double = 0, CM2_ActRem As Double = 0, CM2_Rtf As Double = 0
            Dim ItemMainQty As Double = 0
            ItemMainQty = 0
            CM2_Rtf = 0 : CM2_ActRem = 0 : CM2_Rem = 0 : CM2_IssRate = 0
            ' CM4_Rate is still 0 in this branch, so both counters start equal to qty.
            CM2_Rem = qty + CM4_Rate * -1
            CM2_ActRem = qty + CM4_Rate * -1
            If RsTemp.RecordCount > 0 Then
                While Not RsTemp.EOF
                    ' Rows with ItemSrno of 1000 or more are skipped entirely.
                    If RsTemp.Fields("ItemSrno").Value < 1000 Then
                        ' When a row's AltQty covers CM2_Rem, its own per-unit rate becomes the
                        ' result and the walk stops. Setting CM2_Rtf back to 0 drops any value
                        ' gathered earlier. For example, qty 5 and a first row with AltQty 8 and
                        ' v5 400 give 50.
                        If CDbl(RsTemp.Fields("AltQty").Value) - CM2_Rem >= 0 Then
                            CM2_IssRate = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("AltQty").Value)
                            CM2_Rtf = 0
                            Exit While
                        ElseIf CDbl(RsTemp.Fields("AltQty").Value) - CM2_ActRem <= 0 And CM2_ActRem <> 0 Then
                            If CM2_Rtf = 0 Then
                                CM2_ActRem = CM2_Rem - CDbl(RsTemp.Fields("AltQty").Value)
                                CM2_Rem = CDbl(RsTemp.Fields("AltQty").Value) - ItemAlterStk * -1
                                CM2_Rtf = 1
                            Else
                                CM2_ActRem = CM2_ActRem - CDbl(RsTemp.Fields("AltQty").Value)
                                CM2_Rem = CDbl(RsTemp.Fields("AltQty").Value)
                            End If
                            ' The consumed part is valued at the row's own rate. For example, with
                            ' qty 10, ItemAlterStk 0 and a row with AltQty 4 and v5 200,
                            ' CM2_ActRem becomes 6, CM2_Rem becomes 4, and 200 is added.
                            CM2_OpnVal = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("AltQty").Value) * CM2_Rem
                            CM2_IssRate = CM2_IssRate + CM2_OpnVal
                            CM4_OpnQty = CM4_OpnQty + RsTemp.Fields("AltQty").Value
                            CM2_Rtf = 1
                        ElseIf CDbl(RsTemp.Fields("AltQty").Value) - CM2_ActRem >= 0 And CM2_ActRem <> 0 Then
                            CM4_OpnQty = CM4_OpnQty + RsTemp.Fields("AltQty").Value
                            CM2_ActRem = CDbl(RsTemp.Fields("v5").Value) / CDbl(RsTemp.Fields("AltQty").Value) * CM2_ActRem
                            CM2_IssRate = CM2_IssRate + CM2_ActRem
                            CM2_ActRem = 0
                            CM2_Rtf = 1
                        End If
                    End If
                    RsTemp.MoveNext()
                End While
            End If

            ' If nothing was accumulated, the result is the single rate from the first test, or 0
            ' when no row matched. Otherwise the accumulated value is divided by the smaller of
            ' the consumed AltQty and qty. For example, 350 over 7 consumed with qty 10 gives 50.
            If CM2_Rtf = 0 Then
                Result = CM2_IssRate
            ElseIf CM2_Rtf = 1 Then
                If CM4_OpnQty < qty Then
                    Result = CM2_IssRate / CM4_OpnQty
                Else
                    Result = CM2_IssRate / qty
                End If
            End If


        ElseIf OprType = 3 Then
            ' Mode 3 keeps a running quantity and value across the stock rows and returns value
            ' divided by quantity. strOpn1 leaves out vchtype 0, so opening rows are counted only
            ' once, through the separate opening query.
            Dim strOpn1 As String = "", strOpn2 As String = ""
            strOpn1 = " and vchtype in (2,10,9,3,5,8,6,11,4,40,41) and v65=1 "
            strOpn2 = ""
            ' The opening query has no vchdate limit, so every opening row for the item and
            ' filters is included, whatever Dated is.
            strOpn2 = strOpn2 & "select sum(AltQty) as MainOpnStock,sum(v5) as OpnValue from itemparameterdetails where ItemCode=" & ItemCode & " and mastercode1=" & MCCode & " and vchtype=0 and v65=1  "
            If Len(Trim(Param1)) > 0 Then strOpn2 = strOpn2 & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then strOpn2 = strOpn2 & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then strOpn2 = strOpn2 & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then strOpn2 = strOpn2 & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then strOpn2 = strOpn2 & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then strOpn2 = strOpn2 & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then strOpn2 = strOpn2 & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then strOpn2 = strOpn2 & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then strOpn2 = strOpn2 & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then strOpn2 = strOpn2 & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then strOpn2 = strOpn2 & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then strOpn2 = strOpn2 & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then strOpn2 = strOpn2 & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then strOpn2 = strOpn2 & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then strOpn2 = strOpn2 & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            If RsTemp.State = 1 Then RsTemp.Close()
            RsTemp.Open(strOpn2, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

            Dim T_Main As Double
            Dim CM2_IssRate As Double

            ' After the opening query, CM2_OpnQty and CM2_OpnRate both hold the opening quantity
            ' and CM4_OpnRate holds the opening value. From then on CM2_OpnRate keeps the quantity
            ' from before the current row, and CM4_OpnRate keeps the running value.
            T_Main = 0 : CM2_Rate = 0 : CM2_OpnQty = 0 : CM2_OpnRate = 0 : CM4_OpnRate = 0 : CM2_IssRate = 0
            If RsTemp.RecordCount > 0 Then
                If Not IsDBNull(RsTemp.Fields("MainOpnStock").Value) Then CM2_OpnQty = RsTemp.Fields("MainOpnStock").Value
                If Not IsDBNull(RsTemp.Fields("MainOpnStock").Value) Then CM2_OpnRate = RsTemp.Fields("MainOpnStock").Value
                If Not IsDBNull(RsTemp.Fields("OpnValue").Value) Then CM4_OpnRate = RsTemp.Fields("OpnValue").Value
            End If

            ' Rows are summed per voucher line and ordered by date, type and number, so the
            ' running balance is built in date order.
            sql = "select vchdate,vchcode,vchno,vchtype,itemsrno"
            sql = sql & ",sum(AltQty) as T_Main,sum(v5) as T_Total from ("
            sql = sql & " select vchdate,vchcode,vchno,vchtype,itemsrno"
            sql = sql & ",AltQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and mastercode1=" & MCCode & "  and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & strOpn1 & "  "
            If Len(Trim(Param1)) > 0 Then sql = sql & " and para1='" & Replace(Param1, "'", "''") & "' "
            If Len(Trim(Param2)) > 0 Then sql = sql & " and Para2='" & Replace(Param2, "'", "''") & "' "
            If Len(Trim(Param3)) > 0 Then sql = sql & " and Para3='" & Replace(Param3, "'", "''") & "' "
            If Len(Trim(Param4)) > 0 Then sql = sql & " and Para4='" & Replace(Param4, "'", "''") & "' "
            If Len(Trim(Param5)) > 0 Then sql = sql & " and Para5='" & Replace(Param5, "'", "''") & "' "
            If Len(Trim(Param6)) > 0 Then sql = sql & " and Para6='" & Replace(Param6, "'", "''") & "' "
            If Len(Trim(Param7)) > 0 Then sql = sql & " and Para7='" & Replace(Param7, "'", "''") & "' "
            If Len(Trim(Param8)) > 0 Then sql = sql & " and Para8='" & Replace(Param8, "'", "''") & "' "
            If Len(Trim(Param9)) > 0 Then sql = sql & " and Para9='" & Replace(Param9, "'", "''") & "' "
            If Len(Trim(Param10)) > 0 Then sql = sql & " and Para10='" & Replace(Param10, "'", "''") & "' "
            If Len(Trim(Param11)) > 0 Then sql = sql & " and Para11='" & Replace(Param11, "'", "''") & "' "
            If Len(Trim(Param12)) > 0 Then sql = sql & " and Para12='" & Replace(Param12, "'", "''") & "' "
            If Len(Trim(BatchNo)) > 0 Then sql = sql & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            If Len(Trim(BCN)) > 0 Then sql = sql & " and bcn='" & Replace(BCN, "'", "''") & "'"
            If Len(Trim(LotNo)) > 0 Then sql = sql & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            sql = sql & " ) as v group by vchdate,vchcode,vchno,vchtype,itemsrno order by vchdate,vchtype,vchno"


            If RsTemp.State = 1 Then RsTemp.Close()
            RsTemp.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            While Not RsTemp.EOF

                CM2_IssRate = 0
                If Not IsDBNull(RsTemp.Fields("T_Main").Value) Then T_Main = RsTemp.Fields("T_Main").Value
                If Not IsDBNull(RsTemp.Fields("T_Total").Value) Then CM2_IssRate = RsTemp.Fields("T_Total").Value

                ' The running quantity takes in this row before any rate decision is made.
                CM2_OpnQty = CM2_OpnQty + T_Main
                If T_Main > 0 Then
                    ' If the balance before this row had both a negative quantity and a negative
                    ' value, a non-9/3 row's own value replaces the running value. That value is
                    ' then scaled by the running quantity over T_Main.
                    If CM2_OpnRate < 0 And CM4_OpnRate < 0 Then
                        If RsTemp.Fields("vchtype").Value = 9 Or RsTemp.Fields("vchtype").Value = 3 Then
                            CM4_OpnRate = CM4_OpnRate
                        Else
                            CM4_OpnRate = CM2_IssRate
                        End If
                        If T_Main <> 0 Then CM4_OpnRate = CM4_OpnRate / T_Main * CM2_OpnQty
                    Else
                        ' Rows of vchtype 9 or 3 keep the current average rate. For example, a
                        ' prior balance of 10 worth 500 plus 5 on such a row gives 500 / 10 × 15 =
                        ' 750.
                        If RsTemp.Fields("vchtype").Value = 9 Or RsTemp.Fields("vchtype").Value = 3 Then
                            CM4_OpnRate = CM4_OpnRate
                            If CM2_OpnRate <> 0 Then CM4_OpnRate = CM4_OpnRate / CM2_OpnRate * CM2_OpnQty
                        Else
                            ' T_Main can exceed the new running quantity only when the balance
                            ' before this row was negative. In that case the combined value is
                            ' reduced to a per-unit rate over T_Main and applied to the running
                            ' quantity.
                            If T_Main > CM2_OpnQty Then
                                CM4_OpnRate = CM4_OpnRate + CM2_IssRate
                                If T_Main <> 0 Then CM4_OpnRate = CDbl(NumberToWords.FormatAmount(CM4_OpnRate / T_Main, 2)) * CM2_OpnQty
                            Else
                                ' An ordinary receipt adds its value. For example, 10 worth 500
                                ' plus 5 worth 300 gives 15 worth 800, which averages 53.33.
                                CM4_OpnRate = CM4_OpnRate + CM2_IssRate
                            End If
                        End If
                    End If
                    CM2_OpnRate = CM2_OpnQty
                Else
                    ' Outgoing rows keep the average rate. For example, 15 worth 800 less 5 gives
                    ' rate 53.33… and a value of 533.33 for 10. When the prior quantity is 0, the
                    ' CM2_Rate from an earlier row, or 0, is used.
                    If CM2_OpnRate < 0 And CM4_OpnRate < 0 Then
                        CM4_OpnRate = CM4_OpnRate
                    Else
                        If CM2_OpnRate <> 0 Then CM2_Rate = CM4_OpnRate / CM2_OpnRate
                        CM2_OpnRate = CM2_OpnQty
                        CM4_OpnRate = CM2_Rate * CM2_OpnQty
                    End If
                End If
                ' A negative running quantity is given a negative value, so that the final
                ' division returns a positive rate.
                If CM2_OpnQty < 0 And CM4_OpnRate > 0 Then
                    CM4_OpnRate = CM4_OpnRate * -1
                End If
                RsTemp.MoveNext()
            End While
            ' With a zero closing quantity, the running value itself is returned. A negative
            ' result is clamped to 0.
            If CM2_OpnQty <> 0 Then Result = CM4_OpnRate / CM2_OpnQty
            If CM2_OpnQty = 0 Then Result = CM4_OpnRate
            If Result < 0 Then Result = 0

        End If

        ' Both branches produce a Double from the same FormatAmount call with 2, so a 0 result is
        ' formatted the same way as any other.
        If Result <> 0 Then
            ItemParamCosting_Alt = CDbl(NumberToWords.FormatAmount(Result, 2))
        Else
            ItemParamCosting_Alt = CDbl(NumberToWords.FormatAmount(0, 2))
        End If
        ' Only the two recordsets are closed. Connection2 is left open for other callers.
        If RsTemp.State = 1 Then RsTemp.Close()
        If RsVal.State = 1 Then RsVal.Close()

    End Function
End Class
