' Works out a cost figure for one item at one mastercode1 as of a date, reading stock movements
' from itemparameterdetails narrowed by up to twelve parameter values plus batch, BCN and lot. A
' valuation method picks one branch: it comes from the inventory settings unless the item's
' master1 row overrides it. Method 1 takes the latest type 2 rate times qty, method 2 the latest
' type 9 rate times qty, method 5 the master1 v31 figure, method 0 a first-in-first-out walk over
' ordered rows, and method 3 a running weighted average. Each branch leaves its figure in
' ToltalValue, which goes through NumberToWords.FormatAmount with two places at the end. Any other
' method value leaves ToltalValue at 0.
Imports ADODB
Partial Public Class MasterService
    ''' <summary>
    ''' Returns a unit rate for methods 0 and 3, qty times a rate for methods 1 and 2, and the
    ''' stored v31 for method 5; qty is read only by methods 0, 1 and 2. A blank Param, BatchNo, BCN
    ''' or LotNo adds no condition, so it widens the match rather than requiring an empty value.
    ''' </summary>
    Public Function ItemParamCosting(ByVal ItemCode As Long, ByVal MCCode As Long, ByVal Dated As Date, ByVal qty As Double, ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String, ByVal Param4 As String, ByVal Param5 As String, Optional ByVal vchcode As Double = 0, Optional ByVal BatchNo As String = "", Optional ByVal BCN As String = "", Optional ByVal LotNo As String = "", Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "", Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "", Optional ByVal Param10 As String = "", Optional ByVal Param11 As String = "", Optional ByVal Param12 As String = "") As Double
        Dim MulRate As Integer
        Dim RsParam As New Recordset
        Dim Query1 As String
        Dim RstCostPri As ADODB.Recordset
        Dim StkValueMethod As Integer = 0
        Dim Decpl1 As Integer
        MulRate = 2
        ' The global method is only the default; the master1 lookup below can replace it for this
        ' item.
        StkValueMethod = AppGlobals.InventorySettings.StkValueMethod
        Decpl1 = AppGlobals.InventorySettings.ItemPriceDecimal
        Query1 = "Select b23,v56 FROM master1 where code = " & ItemCode & ""
        RsParam = AppGlobals.QueryExecutor.RunSqlQueryReturn(Query1, 1)
        If RsParam.RecordCount > 0 Then
            ' Only b23 equal to -1 switches the item to its own method in v56. With no master1
            ' row, or any other b23, the global setting stands.
            If RsParam.Fields("b23").Value = -1 Then
                StkValueMethod = RsParam.Fields("v56").Value
            End If
        End If

        Dim ToltalValue As Double
        Dim MainRate As Double
        Dim AltRate As Double
        Dim SubRate As Double
        Dim MainRate1 As Double
        Dim AltRate1 As Double
        Dim SubRate1 As Double
        Dim MainRate2 As Double
        Dim AltRate2 As Double
        Dim SubRate2 As Double
        Dim TrOpnStock As Double
        Dim TrOpnValue As Double
        Dim PrevClosingStock As Double
        Dim Query As String
        Dim AvlQty As Double
        Dim AvgCost As Double
        Dim MainOpnStock As Double
        Dim ParamStk As Double
        Dim ParaRate As Double
        Dim LsParaItem As String
        Dim vchtypes As String
        Dim ConsumeValue As Double
        Dim FifoQty As Double
        Dim Totalopenstock As Double
        Dim Totalopenvalue As Double
        Dim Stock As Double
        Dim Totalstock As Double
        Dim Value1 As Double
        Dim ProductionValue As Double
        MainRate = 0
        AltRate = 0
        SubRate = 0
        AvlQty = 0
        AvgCost = 0
        ParamStk = 0
        ParaRate = 0
        MainRate1 = 0
        SubRate1 = 0
        AltRate1 = 0
        MainRate2 = 0
        AltRate2 = 0
        SubRate2 = 0
        ToltalValue = 0
        FifoQty = 0
        TrOpnStock = 0
        TrOpnValue = 0
        PrevClosingStock = 0
        Query = ""
        ' MainOpnStock sums MainQty of type 9 and 3 rows up to Dated under the same filters; only
        ' the method 0 branch reads it, as a count of layer units to skip.
        Query = " select sum(MainQty) as mq from itemparameterdetails where Itemcode=" & ItemCode & " and vchtype in (9,3) and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
        Query = Query & " and mastercode1=" & MCCode & " "
        ' A filter is added only when the trimmed value is non-empty, but the untrimmed value is
        ' what gets compared. Single quotes are doubled so the value stays inside its SQL literal.
        ' The same block recurs in every query below, so all figures cover the same set of rows.
        If Not Len(Trim(Param1)) = 0 Then
            Query = Query & " and para1='" & Replace(Param1, "'", "''") & "' "
        End If
        If Not Len(Trim(Param2)) = 0 Then
            Query = Query & " and Para2='" & Replace(Param2, "'", "''") & "' "
        End If
        If Not Len(Trim(Param3)) = 0 Then
            Query = Query & " and Para3='" & Replace(Param3, "'", "''") & "' "
        End If
        If Not Len(Trim(Param4)) = 0 Then
            Query = Query & " and Para4='" & Replace(Param4, "'", "''") & "' "
        End If
        If Not Len(Trim(Param5)) = 0 Then
            Query = Query & " and Para5='" & Replace(Param5, "'", "''") & "' "
        End If
        If Not Len(Trim(Param6)) = 0 Then
            Query = Query & " and Para6='" & Replace(Param6, "'", "''") & "' "
        End If
        If Not Len(Trim(Param7)) = 0 Then
            Query = Query & " and Para7='" & Replace(Param7, "'", "''") & "' "
        End If
        If Not Len(Trim(Param8)) = 0 Then
            Query = Query & " and Para8='" & Replace(Param8, "'", "''") & "' "
        End If
        If Not Len(Trim(Param9)) = 0 Then
            Query = Query & " and Para9='" & Replace(Param9, "'", "''") & "' "
        End If
        If Not Len(Trim(Param10)) = 0 Then
            Query = Query & " and Para10='" & Replace(Param10, "'", "''") & "' "
        End If
        If Not Len(Trim(Param11)) = 0 Then
            Query = Query & " and Para11='" & Replace(Param11, "'", "''") & "' "
        End If
        If Not Len(Trim(Param12)) = 0 Then
            Query = Query & " and Para12='" & Replace(Param12, "'", "''") & "' "
        End If

        ' BatchNo, BCN and LotNo narrow the rows the same way as the Param values.
        If Not Len(Trim(BatchNo)) = 0 Then
            Query = Query & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
        End If
        If Not Len(Trim(BCN)) = 0 Then
            Query = Query & " and bcn='" & Replace(BCN, "'", "''") & "'"
        End If
        If Not Len(Trim(LotNo)) = 0 Then
            Query = Query & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
        End If
        RstCostPri = New ADODB.Recordset
        RstCostPri = AppGlobals.QueryExecutor.RunSqlQueryReturn(Query, 1)
        MainOpnStock = 0
        ' With no row, or a NULL sum when nothing matched, MainOpnStock stays 0.
        If RstCostPri.RecordCount > 0 Then
            If Not IsDBNull(RstCostPri.Fields("mq").Value) Then
                MainOpnStock = RstCostPri.Fields("mq").Value
            End If
        End If
        '----------LAST PURCHASE RATE
        If StkValueMethod = 1 Then
            ' Top 1, together with the descending vchdate order added below, picks the latest type
            ' 2 row on or before Dated; rows sharing that date have no set order among them.
            Query = " select top 1 MainQty,AltQty,SubQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype=2 and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            Query = Query & " and mastercode1=" & MCCode & "  "
            If Not Len(Trim(Param1)) = 0 Then
                Query = Query & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Not Len(Trim(Param2)) = 0 Then
                Query = Query & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Not Len(Trim(Param3)) = 0 Then
                Query = Query & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Not Len(Trim(Param4)) = 0 Then
                Query = Query & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Not Len(Trim(Param5)) = 0 Then
                Query = Query & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If
            If Not Len(Trim(Param6)) = 0 Then
                Query = Query & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Not Len(Trim(Param7)) = 0 Then
                Query = Query & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Not Len(Trim(Param8)) = 0 Then
                Query = Query & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Not Len(Trim(Param9)) = 0 Then
                Query = Query & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Not Len(Trim(Param10)) = 0 Then
                Query = Query & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Not Len(Trim(Param11)) = 0 Then
                Query = Query & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Not Len(Trim(Param12)) = 0 Then
                Query = Query & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Not Len(Trim(BatchNo)) = 0 Then
                Query = Query & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Not Len(Trim(BCN)) = 0 Then
                Query = Query & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Not Len(Trim(LotNo)) = 0 Then
                Query = Query & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            End If
            Query = Query & " order by vchdate desc "
            RstCostPri = AppGlobals.QueryExecutor.RunSqlQueryReturn(Query, 1)

            If RstCostPri.RecordCount > 0 Then
                ' Because of top 1 the loop sees at most one row. Its rate is value per main unit:
                ' v5 100 over MainQty 4 gives MainRate 25. A NULL MainQty leaves MainRate at 0.
                Do While Not RstCostPri.EOF
                    '-----------MAIN
                    If Not IsDBNull(RstCostPri.Fields("MainQty").Value) Then
                        MainRate = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("MainQty").Value)
                    End If
                    If Not IsDBNull(RstCostPri.Fields("AltQty").Value) Then
                        AltRate = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("AltQty").Value)
                    End If
                    If Not IsDBNull(RstCostPri.Fields("SubQty").Value) Then
                        SubRate = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("SubQty").Value)
                    End If
                    RstCostPri.MoveNext()
                Loop
            End If
            ' This returns a total for qty, not a unit rate: qty 3 at MainRate 25 gives 75. When
            ' MainRate is 0 the result is SubRate1, which nothing in the function sets, so the
            ' figure is 0.
            If Not MainRate = 0 Then
                ToltalValue = qty * MainRate
            Else
                ToltalValue = SubRate1
            End If
        ElseIf StkValueMethod = 5 Then
            ''----------Standard COST
            Query = "select v31 from master1 where code=" & ItemCode & " "
            ' Standard cost: master1's v31 is returned as it stands, neither multiplied by qty nor
            ' divided.
            RstCostPri = AppGlobals.QueryExecutor.RunSqlQueryReturn(Query, 1)

            If RstCostPri.RecordCount > 0 Then
                Do While Not RstCostPri.EOF
                    ' If several rows shared the code, the last one read would decide the figure.
                    ToltalValue = RstCostPri.Fields("v31").Value
                    RstCostPri.MoveNext()
                Loop
            End If

            '-------END
        ElseIf StkValueMethod = 2 Then
            ' Same selection as method 1, but from the latest type 9 row.
            Query = " select top 1 MainQty,AltQty,SubQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype=9 and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            Query = Query & " and mastercode1=" & MCCode & " "
            If Not Len(Trim(Param1)) = 0 Then
                Query = Query & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Not Len(Trim(Param2)) = 0 Then
                Query = Query & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Not Len(Trim(Param3)) = 0 Then
                Query = Query & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Not Len(Trim(Param4)) = 0 Then
                Query = Query & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Not Len(Trim(Param5)) = 0 Then
                Query = Query & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If
            If Not Len(Trim(Param6)) = 0 Then
                Query = Query & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Not Len(Trim(Param7)) = 0 Then
                Query = Query & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Not Len(Trim(Param8)) = 0 Then
                Query = Query & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Not Len(Trim(Param9)) = 0 Then
                Query = Query & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Not Len(Trim(Param10)) = 0 Then
                Query = Query & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Not Len(Trim(Param11)) = 0 Then
                Query = Query & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Not Len(Trim(Param12)) = 0 Then
                Query = Query & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Not Len(Trim(BatchNo)) = 0 Then
                Query = Query & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Not Len(Trim(BCN)) = 0 Then
                Query = Query & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Not Len(Trim(LotNo)) = 0 Then
                Query = Query & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            End If
            Query = Query & " order by vchdate desc "
            RstCostPri = AppGlobals.QueryExecutor.RunSqlQueryReturn(Query, 1)

            If RstCostPri.RecordCount > 0 Then
                Do While Not RstCostPri.EOF
                    '-----------MAIN
                    If Not IsDBNull(RstCostPri.Fields("MainQty").Value) Then
                        ' MainQty is negated before dividing, so a type 9 row with MainQty -4 and
                        ' v5 100 gives MainRate 100 / 4 = 25; a row with a positive quantity would
                        ' give a negative rate.
                        MainRate = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("MainQty").Value * -1)
                    End If
                    If Not IsDBNull(RstCostPri.Fields("AltQty").Value) Then
                        AltRate = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("AltQty").Value * -1)
                    End If
                    If Not IsDBNull(RstCostPri.Fields("SubQty").Value) Then
                        SubRate = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("SubQty").Value * -1)
                    End If
                    RstCostPri.MoveNext()
                Loop
            End If
            ' As in method 1: qty times the rate, or 0 when no rate was found.
            If Not MainRate = 0 Then
                ToltalValue = qty * MainRate
            Else
                ToltalValue = SubRate1
            End If
        ElseIf StkValueMethod = 0 Then
            Dim FinalQty As Double
            Dim FifoBal As Double
            Dim Newbalqty As Double
            Dim NewFinalQty As Double
            Dim FifoValue As Double
            ' Candidate layers are rows of types 3, 2, 5, 8, 6, 4 and 0 up to Dated under the same
            ' filters.
            Query = " select ItemSrno,MainQty,AltQty,SubQty,v5,vchcode from itemparameterdetails where ItemCode=" & ItemCode & " and vchtype in (3,2,5 ,8,6,4,0) and v65=1 and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & ""
            Query = Query & " and mastercode1=" & MCCode & " "
            If Not Len(Trim(Param1)) = 0 Then
                Query = Query & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Not Len(Trim(Param2)) = 0 Then
                Query = Query & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Not Len(Trim(Param3)) = 0 Then
                Query = Query & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Not Len(Trim(Param4)) = 0 Then
                Query = Query & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Not Len(Trim(Param5)) = 0 Then
                Query = Query & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If

            If Not Len(Trim(Param6)) = 0 Then
                Query = Query & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Not Len(Trim(Param7)) = 0 Then
                Query = Query & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Not Len(Trim(Param8)) = 0 Then
                Query = Query & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Not Len(Trim(Param9)) = 0 Then
                Query = Query & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Not Len(Trim(Param10)) = 0 Then
                Query = Query & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Not Len(Trim(Param11)) = 0 Then
                Query = Query & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Not Len(Trim(Param12)) = 0 Then
                Query = Query & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Not Len(Trim(BatchNo)) = 0 Then
                Query = Query & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Not Len(Trim(BCN)) = 0 Then
                Query = Query & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Not Len(Trim(LotNo)) = 0 Then
                Query = Query & " and LotNo ='" & Replace(LotNo, "'", "''") & "'"
            End If
            ' Ascending vchcode fixes the order in which layers are used up, lowest voucher code
            ' first.
            Query = Query & " order by vchcode asc "
            RstCostPri = AppGlobals.QueryExecutor.RunSqlQueryReturn(Query, 1)
            ' ConsumeValue collects cost, FifoQty counts the whole MainQty of each row touched,
            ' and FifoBal 0 means no row has been consumed yet.
            NewFinalQty = 0
            Newbalqty = 0
            FifoValue = 0
            ConsumeValue = 0
            FifoBal = 0
            ' FinalQty and Newbalqty start at qty minus MainOpnStock. With MainOpnStock -5 and qty
            ' 10 both become 15: the walk treats the first 5 layer units as already taken and
            ' costs the next 10.
            FinalQty = qty + MainOpnStock * -1
            Newbalqty = qty + MainOpnStock * -1
            If RstCostPri.RecordCount > 0 Then
                Do While Not RstCostPri.EOF
                    ' Rows with ItemSrno 1000 or more are skipped and count toward nothing.
                    If RstCostPri.Fields("ItemSrno").Value < 1000 Then
                        ' If, before any row has been consumed, one row alone holds at least
                        ' FinalQty, that row's unit rate is the result. FifoBal stays 0 to mark
                        ' the result as a unit rate. With qty 0 nothing is added up: the row after
                        ' a used-up one gives its rate.
                        If (FifoBal = 0 Or qty = 0) And CDbl(RstCostPri.Fields("MainQty").Value) - FinalQty >= 0 Then
                            ConsumeValue = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("MainQty").Value)
                            FifoBal = 0
                            Exit Do
                        ElseIf CDbl(RstCostPri.Fields("MainQty").Value) - Newbalqty <= 0 And Newbalqty <> 0 Then
                            ' First layer: Newbalqty becomes what is still wanted after this row,
                            ' and FinalQty the part of this row left after the skipped units. With
                            ' MainOpnStock -5, qty 10 and a first row of 8 worth 80: Newbalqty =
                            ' 15 - 8 = 7, FinalQty = 8 - 5 = 3.
                            If FifoBal = 0 Then
                                Newbalqty = FinalQty - CDbl(RstCostPri.Fields("MainQty").Value)
                                FinalQty = CDbl(RstCostPri.Fields("MainQty").Value) - MainOpnStock * -1
                                FifoBal = 1
                            Else
                                ' A later layer is taken whole, so FinalQty is its full MainQty.
                                Newbalqty = Newbalqty - CDbl(RstCostPri.Fields("MainQty").Value)
                                FinalQty = RstCostPri.Fields("MainQty").Value
                            End If
                            ' The cost of the units taken from this row at the row's own rate: 3
                            ' units at 80 / 8 = 10 gives 30.
                            FifoValue = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("MainQty").Value) * FinalQty
                            ConsumeValue = ConsumeValue + FifoValue
                            FifoQty = FifoQty + RstCostPri.Fields("MainQty").Value
                            FifoBal = 1
                        ElseIf CDbl(RstCostPri.Fields("MainQty").Value) - Newbalqty >= 0 And Newbalqty <> 0 Then
                            FifoQty = FifoQty + RstCostPri.Fields("MainQty").Value
                            Newbalqty = CDbl(RstCostPri.Fields("v5").Value) / CDbl(RstCostPri.Fields("MainQty").Value) * Newbalqty
                            ConsumeValue = ConsumeValue + Newbalqty
                            Newbalqty = 0
                            FifoBal = 1
                        End If

                    End If
                    RstCostPri.MoveNext()
                Loop
            End If
            ' FifoBal 0 means ConsumeValue is already one row's unit rate, or 0 when no row
            ' qualified. FifoBal 1 means it is a cost total, turned into a rate here: 114 over qty
            ' 10 gives 11.4 in the example above.
            If FifoBal = 0 Then
                ToltalValue = ConsumeValue
            ElseIf FifoBal = 1 Then
                ' When the touched rows hold fewer units than qty, the total is spread over
                ' FifoQty instead: a single row of 4 worth 40 against qty 10 gives 40 / 4 = 10.
                If FifoQty < qty Then
                    ToltalValue = ConsumeValue / FifoQty
                Else
                    ToltalValue = ConsumeValue / qty
                End If
            End If
        ElseIf StkValueMethod = 3 Then
            ' Type 0 is not in this list; type 0 rows enter only through the opening query below,
            ' so they are not counted twice.
            vchtypes = " and vchtype in (2,10,9,3,5,8,6,11,4,40,41) and v65=1 "
            ' The opening totals come from type 0 rows with no date limit, so opening rows dated
            ' after Dated still count.
            LsParaItem = ""
            'FOR OPENING
            LsParaItem = LsParaItem & "select sum(MainQty) as MainOpnStock,sum(v5) as OpnValue from itemparameterdetails where ItemCode=" & ItemCode & " and mastercode1=" & MCCode & " and vchtype=0 and v65=1  "
            If Not Len(Trim(Param1)) = 0 Then
                LsParaItem = LsParaItem & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Not Len(Trim(Param2)) = 0 Then
                LsParaItem = LsParaItem & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Not Len(Trim(Param3)) = 0 Then
                LsParaItem = LsParaItem & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Not Len(Trim(Param4)) = 0 Then
                LsParaItem = LsParaItem & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Not Len(Trim(Param5)) = 0 Then
                LsParaItem = LsParaItem & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If

            If Not Len(Trim(Param6)) = 0 Then
                LsParaItem = LsParaItem & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Not Len(Trim(Param7)) = 0 Then
                LsParaItem = LsParaItem & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Not Len(Trim(Param8)) = 0 Then
                LsParaItem = LsParaItem & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Not Len(Trim(Param9)) = 0 Then
                LsParaItem = LsParaItem & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Not Len(Trim(Param10)) = 0 Then
                LsParaItem = LsParaItem & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Not Len(Trim(Param11)) = 0 Then
                LsParaItem = LsParaItem & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Not Len(Trim(Param12)) = 0 Then
                LsParaItem = LsParaItem & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Not Len(Trim(BatchNo)) = 0 Then
                LsParaItem = LsParaItem & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Not Len(Trim(BCN)) = 0 Then
                LsParaItem = LsParaItem & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Not Len(Trim(LotNo)) = 0 Then
                LsParaItem = LsParaItem & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            End If
            RstCostPri = AppGlobals.QueryExecutor.RunSqlQueryReturn(LsParaItem, 1)
            Stock = 0
            ProductionValue = 0
            Totalopenstock = 0
            Totalstock = 0
            Totalopenvalue = 0
            Value1 = 0
            ' The opening quantity seeds both Totalopenstock, the running quantity on hand, and
            ' Totalstock, the quantity the current value was last priced at. Totalopenvalue starts
            ' as the opening value. With no opening rows all three stay 0.
            If RstCostPri.RecordCount > 0 Then
                If Not IsDBNull(RstCostPri.Fields("MainOpnStock").Value) Then
                    Totalopenstock = RstCostPri.Fields("MainOpnStock").Value
                End If
                If Not IsDBNull(RstCostPri.Fields("MainOpnStock").Value) Then
                    Totalstock = RstCostPri.Fields("MainOpnStock").Value
                End If
                If Not IsDBNull(RstCostPri.Fields("OpnValue").Value) Then
                    Totalopenvalue = RstCostPri.Fields("OpnValue").Value
                End If
            End If
            'FOR STOCK ABOUT THE PARAMETER AND DATE WISE
            LsParaItem = "select vchdate,vchcode,vchno,vchtype,itemsrno"
            ' Rows are summed per voucher line (date, code, number, type, item serial), so several
            ' parameter rows on one line count as one movement.
            LsParaItem = LsParaItem & ",sum(MainQty) as T_Main,sum(v5) as T_Total from ("
            LsParaItem = LsParaItem & " select vchdate,vchcode,vchno,vchtype,itemsrno"
            LsParaItem = LsParaItem & ",MainQty,v5 from itemparameterdetails where ItemCode=" & ItemCode & " and mastercode1=" & MCCode & "  and vchdate <= " & SqlFormatter.FormatDateLiteral(Dated, 0, False) & " " & vchtypes & "  "
            If Not Len(Trim(Param1)) = 0 Then
                LsParaItem = LsParaItem & " and para1='" & Replace(Param1, "'", "''") & "' "
            End If
            If Not Len(Trim(Param2)) = 0 Then
                LsParaItem = LsParaItem & " and Para2='" & Replace(Param2, "'", "''") & "' "
            End If
            If Not Len(Trim(Param3)) = 0 Then
                LsParaItem = LsParaItem & " and Para3='" & Replace(Param3, "'", "''") & "' "
            End If
            If Not Len(Trim(Param4)) = 0 Then
                LsParaItem = LsParaItem & " and Para4='" & Replace(Param4, "'", "''") & "' "
            End If
            If Not Len(Trim(Param5)) = 0 Then
                LsParaItem = LsParaItem & " and Para5='" & Replace(Param5, "'", "''") & "' "
            End If

            If Not Len(Trim(Param6)) = 0 Then
                LsParaItem = LsParaItem & " and Para6='" & Replace(Param6, "'", "''") & "' "
            End If
            If Not Len(Trim(Param7)) = 0 Then
                LsParaItem = LsParaItem & " and Para7='" & Replace(Param7, "'", "''") & "' "
            End If
            If Not Len(Trim(Param8)) = 0 Then
                LsParaItem = LsParaItem & " and Para8='" & Replace(Param8, "'", "''") & "' "
            End If
            If Not Len(Trim(Param9)) = 0 Then
                LsParaItem = LsParaItem & " and Para9='" & Replace(Param9, "'", "''") & "' "
            End If
            If Not Len(Trim(Param10)) = 0 Then
                LsParaItem = LsParaItem & " and Para10='" & Replace(Param10, "'", "''") & "' "
            End If
            If Not Len(Trim(Param11)) = 0 Then
                LsParaItem = LsParaItem & " and Para11='" & Replace(Param11, "'", "''") & "' "
            End If
            If Not Len(Trim(Param12)) = 0 Then
                LsParaItem = LsParaItem & " and Para12='" & Replace(Param12, "'", "''") & "' "
            End If
            If Not Len(Trim(BatchNo)) = 0 Then
                LsParaItem = LsParaItem & " and batchno='" & Replace(BatchNo, "'", "''") & "' "
            End If
            If Not Len(Trim(BCN)) = 0 Then
                LsParaItem = LsParaItem & " and bcn='" & Replace(BCN, "'", "''") & "'"
            End If
            If Not Len(Trim(LotNo)) = 0 Then
                LsParaItem = LsParaItem & " and LotNo='" & Replace(LotNo, "'", "''") & "'"
            End If
            ' Movements are replayed by date, then type, then number; the running average depends
            ' on this order.
            LsParaItem = LsParaItem & " ) as v group by vchdate,vchcode,vchno,vchtype,itemsrno order by vchdate,vchtype,vchno"
            RstCostPri = AppGlobals.QueryExecutor.RunSqlQueryReturn(LsParaItem, 1)
            ' Worked example: opening 10 units worth 100. A type 2 line of +10 worth 140 makes 20
            ' units worth 240. An outward line of -5 is taken out at 240 / 20 = 12, leaving 15
            ' units worth 180, so the result is 180 / 15 = 12.
            Do While Not RstCostPri.EOF
                Value1 = 0
                If Not IsDBNull(RstCostPri.Fields("T_Main").Value) Then
                    Stock = RstCostPri.Fields("T_Main").Value
                End If
                If Not IsDBNull(RstCostPri.Fields("T_Total").Value) Then
                    Value1 = RstCostPri.Fields("T_Total").Value
                End If
                ' Totalopenstock becomes the quantity on hand after this line.
                Totalopenstock = Totalopenstock + Stock
                '------Purchase
                If Stock > 0 Then
                    ' When the quantity and value carried in are both negative, the old average is
                    ' not used; the value is rescaled by the new quantity over this line's
                    ' quantity.
                    If Totalstock < 0 And Totalopenvalue < 0 Then
                        If (RstCostPri.Fields("vchtype").Value = 9 Or RstCostPri.Fields("vchtype").Value = 3) Then
                            Totalopenvalue = Totalopenvalue
                        Else
                            ' For other types the line's value replaces the carried value, so
                            ' value / Stock is the line's own rate. For types 9 and 3 the negative
                            ' carried value is kept and divided by this line's quantity instead.
                            Totalopenvalue = Value1
                        End If
                        If Stock <> 0 Then
                            ' Example: carrying -2 units worth -20, a type 2 line of +5 worth 60
                            ' gives Totalopenstock 3 and value 60 / 5 * 3 = 36.
                            Totalopenvalue = Totalopenvalue / Stock * Totalopenstock
                        End If
                    Else

                        ' Type 9 and 3 inward lines add quantity at the carried average and ignore
                        ' their own value: 10 units worth 100, plus 5 units, becomes 100 / 10 * 15
                        ' = 150.
                        If (RstCostPri.Fields("vchtype").Value = 9 Or RstCostPri.Fields("vchtype").Value = 3) Then
                            Totalopenvalue = Totalopenvalue
                            If Totalstock <> 0 Then
                                Totalopenvalue = Totalopenvalue / Totalstock * Totalopenstock
                            End If
                        ElseIf Stock > Totalopenstock Then
                            ' A line quantity above the resulting quantity on hand means the
                            ' carried quantity was below zero. The value is added, and then the
                            ' rate value / Stock, passed through FormatAmount with two places,
                            ' prices the new quantity: -2 units worth 0 plus 5 worth 60 gives 12 *
                            ' 3 = 36.
                            Totalopenvalue = Totalopenvalue + Value1
                            If Stock <> 0 Then
                                Totalopenvalue = CDbl(NumberToWords.FormatAmount(Totalopenvalue / Stock, 2)) * Totalopenstock
                            End If
                        Else
                            ' Ordinary inward line onto stock at or above zero: quantity and value
                            ' simply add.
                            Totalopenvalue = Totalopenvalue + Value1
                        End If
                    End If
                    ' Totalstock moves up to the new quantity, so the next outward line divides by
                    ' it to get the average.
                    Totalstock = Totalopenstock
                Else
                    ' With quantity and value both negative, outward lines leave the value as it
                    ' is, and Totalstock is not moved.
                    If Totalstock < 0 And Totalopenvalue < 0 Then
                        Totalopenvalue = Totalopenvalue
                    Else
                        If Totalstock <> 0 Then
                            ' The average is value over Totalstock. If Totalstock is 0,
                            ' ProductionValue keeps the average from an earlier line, or 0 when
                            ' none was taken yet.
                            ProductionValue = Totalopenvalue / Totalstock
                        End If
                        Totalstock = Totalopenstock
                        ' The remaining quantity is repriced at that average, so value per unit
                        ' does not change on outward lines.
                        Totalopenvalue = ProductionValue * Totalopenstock
                    End If
                End If
                ' A positive value against a negative quantity is negated, so both carry the same
                ' sign into the next line.
                If Totalopenstock < 0 And Totalopenvalue > 0 Then
                    Totalopenvalue = Totalopenvalue * -1
                End If
                RstCostPri.MoveNext()
            Loop
            ' The result is the average value per unit on hand after the last line.
            If Totalopenstock <> 0 Then
                ToltalValue = Totalopenvalue / Totalopenstock
            End If
            ' With nothing on hand, the leftover value itself is returned, not a rate.
            If Totalopenstock = 0 Then
                ToltalValue = Totalopenvalue
            End If
            ' A negative figure is reported as 0.
            If ToltalValue < 0 Then
                ToltalValue = 0
            End If

        End If
        ' Both paths go through NumberToWords.FormatAmount with two places, and the value it
        ' returns is converted to Double for the return.
        If Not ToltalValue = 0 Then
            ItemParamCosting = NumberToWords.FormatAmount(ToltalValue, 2)
        Else
            ItemParamCosting = NumberToWords.FormatAmount(0, 2)
        End If
    End Function
End Class
