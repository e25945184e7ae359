' Recomputes the stored cost (V151) of each TranType 1 line of one voucher in tran2, and spreads
' that cost over the line's parameter, batch, serial-number and MRP detail rows (column v5). The
' main method first checks which detail tables have rows for the voucher. It then totals the
' TranType 2 rows whose master has the voucher-type flag set, and can add the voucher's extra
' expenses from Tran1. One SELECT returns a rounded itemCosting per line, chosen by whether any
' line has a nonzero v11, by STypes.TaxType and by VchType; the loop then adjusts this value for
' discount and markup steps and for the notional amount. Under Acc_Model every write runs at once,
' while under SQL_Model the V151 values and most MRP multipliers are gathered into two statements
' sent after the loop. RecordsetHasField tells the loop whether the chosen query returned the
' discount and markup columns.
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class InventryVchRegenrate
    ''' <summary>
    ''' Works out costs for the voucher Vchcode and writes them back. tmpCostingBinNetDisValue is
    ''' ByRef and comes back holding the negated TranType 2 cost total, or the negated value passed
    ''' in when no such total exists. VchType picks the master flag column and the query variant.
    ''' STypes.TaxType = 2 switches to the AmtBeforeTax-based formula, and VchSer supplies the item
    ''' discount, item markup and notional-cost switches. myProgress, when given, receives 85 at the
    ''' start and 90 only if an exception is caught.
    ''' </summary>
    Public Sub CalculateItemCosting_Tran2(ByRef Vchcode As Long, ByRef STypes As MasterConfig.udtMasterSalePurchaseType, ByRef VchSer As ConfigurationInfo.udtVoucherSeriesConfig, Optional ByVal FormID As String = "", Optional ByRef tmpCostingBinNetDisValue As Double = 0, Optional ByRef VchType As Long = 0, Optional ByVal myProgress As System.IProgress(Of Integer) = Nothing)
        Dim NetAmountCol As Double
        Dim rsCostNetAmt As Recordset, rsItmDisMark As Recordset, rsDisMark As Recordset
        Dim rstmpParaDetaills As Recordset, rsChkDetails As Recordset
        Dim bl_IsParameterDetails As Boolean, bl_IsBatchDetails As Boolean, bl_IsSerialNoWiseDetails As Boolean, BL_Ismrpwisedetails As Boolean
        Dim StrCommonUPDT As String
        Dim ItmSrCostingDisType As Boolean, ItmSrCostingMarkType As Boolean, ItemSrCosting As Boolean, FeildUpdtDonneBool As Boolean
        Dim tmpCostingBinAddedTaxOnNetAmt As Double, tmpCostingQtyValue As Double
        Dim ItemStartCosting As Double, ItemstartCostingvalDiff As Double
        Dim OtherAdditionalExp As Double, IsTaxApplOnAddExp As Boolean
        Dim ISVchCalcCosting As Boolean
        Dim tmpUpdateAccCostFld As String
        Dim BaseCurrencyAddedTaxOnNetAmt As Double
        Dim ItemBatchstartCosting As Double, ItemBatchstartCostingvalDiff As Double, ItmBatchSrCosting As Boolean
        Dim ItemParameterstartCosting As Double, ItemParameterstartCostDiff As Double, ItemParameterSrCosting As Boolean
        Dim rstSql As Recordset
        Dim ItemSerialNoSrCosting As Boolean, ItemSerialNostartCosting As Double, ItemSerialNostartCostingvalDiff As Double
        Dim ItemMRPstartCosting As Double, ItemMRPstartCostingvalDiff As Double, ItemMRPSrCosting As Boolean
        Dim NetAmntCostMRP As Double, TotalNetAmtMRP As Double, StrMRPupdtsql As String
        Dim NetAmntCostParam As Double, TotalNetAmtParam As Double
        Dim BaseCurrencyAmt As String
        Dim TotItemsParam As Double, TotBaseCurrencyAmtParam As Double
        Dim TotItemsBatcahes As Double, TotBaseCurrencyAmtBatchces As Double
        Dim TotItemsSerial As Double, TotBaseCurrencyAmtSerial As Double
        Try
            ' Progress is reported before any query runs, so a caller sees 85 even if the first
            ' query fails.
            If Not myProgress Is Nothing Then myProgress.Report(85)
            LogStep("CIC 1 completed")
            ' Under SQL_Model, one "WHEN SrNo = n THEN cost" clause per line is appended to this
            ' CASE, and the statement runs once after the loop. The check before it runs compares
            ' against this exact starting text, so the two must change together.
            StrCommonUPDT = "UPDATE tran2 SET V151 = CASE "
            ' Batched MRP update for SQL_Model. Each "(SrNo, multiplier)" tuple added in the loop
            ' joins on ItemSrno, and the statement sets v5 = multiplier * MainQty * v4 for every
            ' tuple. Lines whose v3 total is zero are updated directly by MainQty, as Acc_Model does.
            StrMRPupdtsql = "UPDATE D SET D.v5 = M.Multiplier * (D.MainQty * D.v4) FROM ItemMRPWiseDetails D" & _
                                    " JOIN ( VALUES "
            rsCostNetAmt = New ADODB.Recordset

            ItmSrCostingDisType = False

            ItmBatchSrCosting = False
            ItemSerialNoSrCosting = False
            ItemSrCosting = False
            ItemParameterSrCosting = False
            BL_Ismrpwisedetails = False
            ' A ...SrCosting flag set to True makes the loop skip that detail table for every
            ' line: either the feature is off in InventorySettings or the table has no rows for
            ' this voucher. For example, with batches enabled but no BatchDetails rows,
            ' ItmBatchSrCosting becomes True and no batch v5 update is issued.
            If AppGlobals.InventorySettings.ParameterDetails = True Then
                rstmpParaDetaills = AppGlobals.QueryExecutor.RunSqlQueryReturn("select * from ItemParameterDetails where  vchcode = " & Vchcode & " ", 1)
                If rstmpParaDetaills.RecordCount = 0 Then
                    ItemParameterSrCosting = True
                End If
            Else
                ItemParameterSrCosting = True
            End If
            LogStep("CIC 2 completed")
            If AppGlobals.InventorySettings.EnableBatch = True Then
                rstmpParaDetaills = AppGlobals.QueryExecutor.RunSqlQueryReturn("select * from BatchDetails where  vchcode = " & Vchcode & " ", 1)
                If rstmpParaDetaills.RecordCount = 0 Then
                    ItmBatchSrCosting = True
                End If
            Else
                ItmBatchSrCosting = True
            End If
            LogStep("CIC 3 completed")
            If AppGlobals.InventorySettings.SerialNoWiseDetails = True Then
                ' Serial-number rows are kept in ItemSerialNumer, the same table the loop later
                ' sums and updates through VchItemSN.
                rstmpParaDetaills = AppGlobals.QueryExecutor.RunSqlQueryReturn("select * from ItemSerialNumer where  vchcode = " & Vchcode & " ", 1)
                If rstmpParaDetaills.RecordCount = 0 Then
                    ItemSerialNoSrCosting = True
                End If
            Else
                ItemSerialNoSrCosting = True
            End If
            LogStep("CIC 4 completed")

            If AppGlobals.InventorySettings.MRPWiseDetails = True Then
                rstmpParaDetaills = AppGlobals.QueryExecutor.RunSqlQueryReturn("select * from ItemMRPWiseDetails where  vchcode = " & Vchcode & " ", 1)
                If rstmpParaDetaills.RecordCount = 0 Then
                    BL_Ismrpwisedetails = True
                End If
            Else
                BL_Ismrpwisedetails = True
            End If

            LogStep("CIC 5 completed")
            ' The cost and quantity sums cover only this voucher's TranType 2 rows whose master1
            ' record has the flag column chosen by VchType set to -1. Type 5 uses b5, 9 uses b1, 4
            ' uses b4, 11 uses b3, 8 uses b39, 6 uses b40, 40 and 41 share b41, 2 needs both b2
            ' and b15, and any other type uses b2 alone. Apart from that flag condition the
            ' queries are the same.
            If VchType = 5 Then
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue,sum(v7) as tmpCostQtyValue  ," & _
                                                    "(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b5  = -1)", 1)
            ElseIf VchType = 9 Then
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue,sum(v7) as tmpCostQtyValue  ," & _
                                                       "(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b1  = -1)", 1)
            ElseIf VchType = 4 Then
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue,sum(v7) as tmpCostQtyValue  ," & _
                "(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b4  = -1)", 1)
            ElseIf VchType = 11 Then
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue,sum(v7) as tmpCostQtyValue  ," & _
            "(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b3  = -1)", 1)
            ElseIf VchType = 8 Then
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue ,sum(v7) as tmpCostQtyValue ," & _
"(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b39  = -1)", 1)
            ElseIf VchType = 6 Then
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue ,sum(v7) as tmpCostQtyValue ," & _
"(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b40  = -1)", 1)
            ElseIf VchType = 41 Or VchType = 40 Then
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue ,sum(v7) as tmpCostQtyValue ," & _
"(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b41  = -1)", 1)
            ElseIf VchType = 2 Then
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue,sum(v7) as tmpCostQtyValue  ," & _
                    "(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b2  = -1 and b15 = -1)", 1)
            Else
                rsChkDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn("select sum(v3) as tmpCostValue,sum(v7) as tmpCostQtyValue  ," & _
                    "(select sum(v45) from tran2 as t2 where t2.trantype = 1 and vchcode = " & Vchcode & " ) as tmpNetAmt from tran2 where vchcode = " & Vchcode & " and trantype = 2 and mastercode1 in (select code from master1 where code in (SELECT  mastercode1  from tran2 where vchcode = " & Vchcode & " and trantype = 2) and b2  = -1)", 1)
            End If

            LogStep("CIC 6 completed")

            tmpCostingQtyValue = 0
            ' SUM over no matching rows still returns one row, holding NULLs. In that case
            ' tmpCostingQtyValue stays 0 and tmpCostingBinNetDisValue keeps whatever the caller
            ' passed in (0 by default).
            If rsChkDetails.RecordCount > 0 Then
                If IsDBNull(rsChkDetails.Fields("tmpCostQtyValue").Value) = False Then
                    tmpCostingQtyValue = rsChkDetails.Fields("tmpCostQtyValue").Value
                End If
                OtherAdditionalExp = 0
                If IsDBNull(rsChkDetails.Fields("tmpCostValue").Value) = False Then
                    tmpCostingBinNetDisValue = rsChkDetails.Fields("tmpCostValue").Value
                End If

            End If

            LogStep("CIC 7 completed")

            If VchType = 9 Or VchType = 10 Or VchType = 12 Or VchType = 26 Or VchType = 2 Then
                tmpCostingBinNetDisValue = tmpCostingBinNetDisValue * -1
            Else
                tmpCostingBinNetDisValue = tmpCostingBinNetDisValue * -1
            End If

            ' Creating rstSql here gives the per-line code an object whose State it can test and
            ' close before each query replaces it. rsItmDisMark below does the same job for the
            ' discount and markup loops and for the close after the loop.
            rstSql = New ADODB.Recordset

            rsCostNetAmt = New ADODB.Recordset
            rsCostNetAmt.CursorLocation = CursorLocationEnum.adUseClient

            rsDisMark = New ADODB.Recordset
            rsDisMark.CursorLocation = CursorLocationEnum.adUseClient

            rsItmDisMark = New ADODB.Recordset
            rsItmDisMark.CursorLocation = CursorLocationEnum.adUseClient

            ' These are reset before the expense lookup, so when AllocateCostFactors is off every
            ' formula below uses OtherAdditionalExp = 0.
            OtherAdditionalExp = 0
            ItemStartCosting = 0
            IsTaxApplOnAddExp = False
            LogStep("CIC 8 completed")
            ' When cost factors are allocated, the five expense columns v26 to v30 of each Tran1
            ' row of the voucher are added into OtherAdditionalExp, which every cost formula below
            ' subtracts from its voucher-level total. A NULL in any of the five makes addExp NULL;
            ' CDbl then raises, and the method ends in the Catch block.
            If AppGlobals.InventorySettings.AllocateCostFactors = True Then
                rsDisMark = AppGlobals.QueryExecutor.RunSqlQueryExecute("select (v26+v27+v28+v29+v30) as addExp from Tran1 where   vchcode = " & Vchcode & " ", 1, 0, "", False, False)
                Do While Not rsDisMark.EOF
                    OtherAdditionalExp = OtherAdditionalExp + CDbl(rsDisMark.Fields("addExp").Value)
                    rsDisMark.MoveNext()
                Loop
            End If
            LogStep("CIC 9 completed")
            ' Only lines with srno below 1000 are checked. If any of them has a nonzero v11, the
            ' v11-based proportional formulas are used; otherwise the v1-based product formulas
            ' further down are used.
            rsDisMark = AppGlobals.QueryExecutor.RunSqlQueryReturn("select top 1 v11 from Tran2 where v11 <> 0 and  srno < 1000 and  TranType = 1 and vchcode = " & Vchcode & " ", 1)
            If rsDisMark.RecordCount > 0 Then
                IsTaxApplOnAddExp = True
            End If
            LogStep("CIC 10 completed")
            ' In this family each line's itemCosting is its base amount minus its share of X =
            ' tmpCostingBinNetDisValue - OtherAdditionalExp. The share is NetAmt (v11) divided by
            ' n2, the v11 total. Example: a TranType 2 cost of 100 becomes -100 after negation,
            ' and expenses of 20 give X = -120. A line with v11 = 300 out of n2 = 1000 then gets
            ' 300 - 300 * -120 / 1000 = 336.
            If IsTaxApplOnAddExp = True Then
                If STypes.TaxType = 2 Then
                    ' Acc_Model gets iif and the other model a CASE expression for the same rule:
                    ' n2 falls back to 1 when the v11 total is zero, which keeps the division
                    ' defined.
                    If DatabaseHandles.ActiveModel = "Acc_Model" Then
                        ' With TaxType 2 the base is AmtBeforeTax (v45) rather than v11, and the
                        ' result is rounded to 3 places instead of 2; the share is still weighted
                        ' by v11. Example: v45 = 280, v11 = 300, n2 = 1000 and X = -120 give 280 +
                        ' 36 = 316.
                        rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(AmtBeforeTax -  ( " & (tmpCostingBinNetDisValue - OtherAdditionalExp) & " * netamt )/n2,3) as itemCosting,* from (select v11 as NetAmt,v43 as NetPriceAllUnit,SrNo,v45 as AmtBeforeTax,v82 as ItemDisStrature,v83 as ItemMarkStrature  , v144 as NotionalAmt, (SELECT iif(sum(v11)<>0,sum(v11),1)  from  tran2 as t2  where  TranType = 1 and vchcode = " & Vchcode & ") as n2  FROM  tran2 where  TranType = 1 and vchcode = " & Vchcode & "    ) as v", 1, 0, "", False, False)
                    Else
                        rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(AmtBeforeTax -  ( " & (tmpCostingBinNetDisValue - OtherAdditionalExp) & " * netamt )/n2,3) as itemCosting,* from (select v11 as NetAmt,v43 as NetPriceAllUnit,SrNo,v45 as AmtBeforeTax,v82 as ItemDisStrature,v83 as ItemMarkStrature  , v144 as NotionalAmt, (SELECT case when sum(v11) <> 0 then sum(v11) else 1 end from  tran2 as t2  where  TranType = 1 and vchcode = " & Vchcode & ") as n2  FROM  tran2 where  TranType = 1 and vchcode = " & Vchcode & "    ) as v", 1, 0, "", False, False)
                    End If
                ElseIf VchType = 5 Then
                    ' For VchType 5, n2 totals only lines with srno below 1000, yet every TranType
                    ' 1 line of the voucher is costed. So lines numbered above 1000 receive a
                    ' share of X without adding to n2.
                    If DatabaseHandles.ActiveModel = "Acc_Model" Then
                        rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(netamt - (netamt * " & (tmpCostingBinNetDisValue - OtherAdditionalExp) & ")/n2,2) as itemCosting,* from ( SELECT v11 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT iif(sum(v11)<>0,sum(v11),1)  from tran2 as t2  where srno < 1000 and TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where   TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                    Else
                        rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(netamt - (netamt * " & (tmpCostingBinNetDisValue - OtherAdditionalExp) & ")/n2,2) as itemCosting,* from ( SELECT v11 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT case when sum(v11) <> 0 then sum(v11) else 1 end from tran2 as t2  where srno < 1000 and TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where   TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                    End If
                ElseIf VchType = 8 Or VchType = 6 Then
                    ' For types 8 and 6, both n2 and the set of costed lines are limited to srno
                    ' below 1000.
                    If DatabaseHandles.ActiveModel = "Acc_Model" Then
                        rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(netamt - (netamt * " & (tmpCostingBinNetDisValue - OtherAdditionalExp) & ")/n2,2) as itemCosting,* from ( SELECT v11 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT iif(sum(v11)<>0,sum(v11),1)  from tran2 as t2  where srno < 1000 and TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where  srno < 1000 and TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                    Else
                        rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(netamt - (netamt * " & (tmpCostingBinNetDisValue - OtherAdditionalExp) & ")/n2,2) as itemCosting,* from ( SELECT v11 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT case when sum(v11) <> 0 then sum(v11) else 1 end from tran2 as t2  where srno < 1000 and TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where srno < 1000 and  TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                    End If
                    ' Lines numbered above 1000 with a nonzero mastercode2 are not in the costed
                    ' recordset, so they get V151 = v11 here; the filter also requires their own
                    ' vchtype column to be 8. Under SQL_Model the final CASE update leaves them
                    ' unchanged through its ELSE, because no WHEN names them.
                    AppGlobals.QueryExecutor.RunSqlQueryExecute("update tran2 set v151 = v11 where vchtype = 8 and mastercode2 > 0 and srno > 1000 and vchcode = " & Vchcode & "", 1, 0, "", False, False)
                Else
                    ' The remaining types also fetch DisAmt1-10 and Markamt1-10 from
                    ' DiscountMarkup for each line, matched by ItemSrno = srno within the voucher.
                    ' Each subquery yields NULL when the line has no DiscountMarkup row. Only this
                    ' branch returns those columns, and the RecordsetHasField checks after the
                    ' queries detect exactly that.
                    If DatabaseHandles.ActiveModel = "Acc_Model" Then
                        rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(netamt - (netamt * " & (tmpCostingBinNetDisValue - OtherAdditionalExp) & ")/n2,2) as itemCosting,* from ( SELECT v11 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit,(select DiscountAmount1 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt1" & _
                        ",(select DiscountAmount2 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt2 ,(select DiscountAmount3 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt3 " & _
                        ",(select DiscountAmount4 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt4,(select DiscountAmount5 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt5" & _
                        ",(select DiscountAmount6 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt6,(select DiscountAmount7 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt7" & _
                        ",(select DiscountAmount8 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt8,(select DiscountAmount9 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt9" & _
                        ",(select DiscountAmount10 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt10" & _
                        " ,(select MarkupAmount1 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt1" & _
                        ",(select MarkupAmount2 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt2,(select MarkupAmount3 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt3" & _
                        ",(select MarkupAmount4 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt4,(select MarkupAmount5 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt5" & _
                        ",(select MarkupAmount6 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt6,(select MarkupAmount7 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt7" & _
                        ",(select MarkupAmount8 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt8,(select MarkupAmount9 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt9" & _
                        ",(select MarkupAmount10 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt10  , v144 as NotionalAmt  ,(SELECT iif(sum(v11)<>0,sum(v11),1)  from tran2 as t2  where  TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                    Else
                        rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(netamt - (netamt * " & (tmpCostingBinNetDisValue - OtherAdditionalExp) & ")/n2,2) as itemCosting,* from ( SELECT v11 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit,(select DiscountAmount1 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt1" & _
                      ",(select DiscountAmount2 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt2 ,(select DiscountAmount3 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt3 " & _
                      ",(select DiscountAmount4 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt4,(select DiscountAmount5 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt5" & _
                      ",(select DiscountAmount6 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt6,(select DiscountAmount7 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt7" & _
                      ",(select DiscountAmount8 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt8,(select DiscountAmount9 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt9" & _
                      ",(select DiscountAmount10 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as DisAmt10" & _
                      " ,(select MarkupAmount1 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt1" & _
                      ",(select MarkupAmount2 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt2,(select MarkupAmount3 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt3" & _
                      ",(select MarkupAmount4 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt4,(select MarkupAmount5 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt5" & _
                      ",(select MarkupAmount6 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt6,(select MarkupAmount7 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt7" & _
                      ",(select MarkupAmount8 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt8,(select MarkupAmount9 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt9" & _
                      ",(select MarkupAmount10 from DiscountMarkup where ItemSrno = tran2.srno and vchcode = " & Vchcode & "  ) as Markamt10  , v144 as NotionalAmt  ,(SELECT case when sum(v11) <> 0 then sum(v11) else 1 end from tran2 as t2  where  TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                    End If
                End If
            Else
                ' When no low-numbered line has a nonzero v11, NetAmt is taken from v1 and
                ' itemCosting is just (tmpCostingQtyValue - OtherAdditionalExp) * v1, with no
                ' proportional share. Example: a quantity total of 2, no expenses and v1 = 50 give
                ' 100. When no TranType 2 row matched and there are no expenses, every line starts
                ' at 0 before the adjustments below.
                If IsTaxApplOnAddExp = False Then
                    If STypes.TaxType = 2 Then
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            ' Within this family, TaxType 2 differs only in rounding to 3 places.
                            rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(  ( " & (tmpCostingQtyValue - OtherAdditionalExp) & " * netamt ),3) as itemCosting,* from (select v1 as NetAmt,v43 as NetPriceAllUnit,SrNo,v45 as AmtBeforeTax,v82 as ItemDisStrature,v83 as ItemMarkStrature  , v144 as NotionalAmt, (SELECT iif(sum(v11)<>0,sum(v11),1)  from  tran2 as t2  where  TranType = 1 and vchcode = " & Vchcode & ") as n2  FROM  tran2 where  TranType = 1 and vchcode = " & Vchcode & "    ) as v", 1, 0, "", False, False)
                        Else
                            rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round(  ( " & (tmpCostingQtyValue - OtherAdditionalExp) & " * netamt ),3) as itemCosting,* from (select v1 as NetAmt,v43 as NetPriceAllUnit,SrNo,v45 as AmtBeforeTax,v82 as ItemDisStrature,v83 as ItemMarkStrature  , v144 as NotionalAmt, (SELECT case when sum(v11) <> 0 then sum(v11) else 1 end from  tran2 as t2  where  TranType = 1 and vchcode = " & Vchcode & ") as n2  FROM  tran2 where  TranType = 1 and vchcode = " & Vchcode & "    ) as v", 1, 0, "", False, False)
                        End If
                    ElseIf VchType = 5 Then
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round( (netamt * " & (tmpCostingQtyValue - OtherAdditionalExp) & "),2) as itemCosting,* from ( SELECT v1 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT iif(sum(v11)<>0,sum(v11),1)  from tran2 as t2  where srno < 1000 and TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where   TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                        Else
                            rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round( (netamt * " & (tmpCostingQtyValue - OtherAdditionalExp) & "),2) as itemCosting,* from ( SELECT v1 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT case when sum(v11) <> 0 then sum(v11) else 1 end from tran2 as t2  where srno < 1000 and TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where   TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                        End If
                    ElseIf VchType = 8 Or VchType = 6 Then
                        ' As in the first family, type 5 costs every TranType 1 line, while types
                        ' 8 and 6 cost only lines with srno below 1000.
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round( (netamt * " & (tmpCostingQtyValue - OtherAdditionalExp) & "),2) as itemCosting,* from ( SELECT v1 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT iif(sum(v11)<>0,sum(v11),1)  from tran2 as t2  where srno < 1000 and TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where  srno < 1000 and TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                        Else
                            rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round( (netamt * " & (tmpCostingQtyValue - OtherAdditionalExp) & "),2) as itemCosting,* from ( SELECT v1 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT case when sum(v11) <> 0 then sum(v11) else 1 end from tran2 as t2  where srno < 1000 and TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where srno < 1000 and  TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                        End If
                        ' This is the same v11 copy for high-numbered lines that the first family
                        ' performs.
                        AppGlobals.QueryExecutor.RunSqlQueryExecute("update tran2 set v151 = v11 where vchtype = 8 and mastercode2 > 0 and srno > 1000 and vchcode = " & Vchcode & "", 1, 0, "", False, False)
                    Else
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round( (netamt * " & (tmpCostingQtyValue - OtherAdditionalExp) & "),2) as itemCosting,* from ( SELECT v1 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT iif(sum(v11)<>0,sum(v11),1)  from tran2 as t2  where  TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                        Else
                            rsCostNetAmt = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Round( (netamt * " & (tmpCostingQtyValue - OtherAdditionalExp) & "),2) as itemCosting,* from ( SELECT v1 as NetAmt,v82 as ItemDisStrature,v83 as ItemMarkStrature ,v43 as NetPriceAllUnit  , v144 as NotionalAmt  ,(SELECT case when sum(v11) <> 0 then sum(v11) else 1 end from tran2 as t2  where  TranType = 1 and vchcode = " & Vchcode & ") as n2,SrNo from tran2 where TranType = 1 and vchcode = " & Vchcode & " ) as v", 1, 0, "", False, False)
                        End If
                    End If
                End If
            End If
            LogStep("CIC 11 completed")
            ' The discount and markup passes run only when the voucher series enables them and the
            ' chosen query returned the columns. That happens only in the last branch of the
            ' nonzero-v11 family; with any other query, Fields("DisAmt1") would not exist on the
            ' recordset.
            ItmSrCostingDisType = VchSer.ItmDiscount AndAlso RecordsetHasField(rsCostNetAmt, "DisAmt1")
            ItmSrCostingMarkType = VchSer.ItmMarkup AndAlso RecordsetHasField(rsCostNetAmt, "Markamt1")

            ' Each line's cost is built in a fixed order: the query's itemCosting, plus qualifying
            ' discounts, minus qualifying markups, plus the notional amount. The result is written
            ' to V151 and then spread over the line's detail rows, so every detail update uses the
            ' fully adjusted cost.
            Do While Not rsCostNetAmt.EOF
                ' A NULL itemCosting leaves ItemStartCosting at the previous line's final value,
                ' or 0 for the first line.
                If IsDBNull(rsCostNetAmt.Fields("itemCosting").Value) = False Then
                    ItemStartCosting = rsCostNetAmt.Fields("itemCosting").Value
                End If

                If IsDBNull(rsCostNetAmt.Fields("itemCosting").Value) = False Then
                    ItemStartCosting = rsCostNetAmt.Fields("itemCosting").Value
                End If

                ' DisStructure rows for the line's discount structure with AffectCostGoods = 0
                ' name which of the ten discount steps are added back. Example: if steps 1 and 3
                ' are returned, with DisAmt1 = 5 and DisAmt3 = 2, the cost rises by 7. A step
                ' number outside 1 to 10 adds nothing.
                If ItmSrCostingDisType = True Then
                    ' The recordset is closed before reuse because the same variable serves the
                    ' discount and markup queries for every line.
                    If rsItmDisMark.State = 1 Then rsItmDisMark.Close()
                    rsItmDisMark = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Srno  FROM  DisStructure where  MasterCode = " & rsCostNetAmt.Fields("ItemDisStrature").Value & " and AffectCostGoods = 0  order by SrNo", 1, 0, "", False, False)
                    Do While Not rsItmDisMark.EOF
                        ' CDbl raises on a NULL DisAmt column, such as for a line with no
                        ' DiscountMarkup row, and the method then ends in the Catch block.
                        If rsItmDisMark.Fields("Srno").Value = 1 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt1").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 2 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt2").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 3 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt3").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 4 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt4").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 5 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt5").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 6 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt6").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 7 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt7").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 8 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt8").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 9 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt9").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 10 Then
                            ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("DisAmt10").Value)
                        End If

                        rsItmDisMark.MoveNext()
                    Loop
                End If
                LogStep("CIC 12 completed")
                ' Markup steps are found the same way through the line's markup structure, but
                ' their amounts are subtracted. Example: a cost of 343 with a qualifying Markamt2
                ' of 10 becomes 333.
                If ItmSrCostingMarkType = True Then
                    If rsItmDisMark.State = 1 Then rsItmDisMark.Close()
                    rsItmDisMark = AppGlobals.QueryExecutor.RunSqlQueryExecute("select  Srno  FROM  DisStructure where  MasterCode = " & rsCostNetAmt.Fields("ItemMarkStrature").Value & "  and AffectCostGoods = 0 order by SrNo", 1, 0, "", False, False)
                    Do While Not rsItmDisMark.EOF
                        If rsItmDisMark.Fields("Srno").Value = 1 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt1").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 2 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt2").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 3 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt3").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 4 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt4").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 5 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt5").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 6 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt6").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 7 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt7").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 8 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt8").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 9 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt9").Value)
                        End If

                        If rsItmDisMark.Fields("Srno").Value = 10 Then
                            ItemStartCosting = ItemStartCosting - CDbl(rsCostNetAmt.Fields("Markamt10").Value)
                        End If

                        rsItmDisMark.MoveNext()
                    Loop
                End If
                LogStep("CIC 13 completed")
                ' When the series says notional cost affects the voucher, v144 is added; a NULL
                ' v144 adds nothing.
                If VchSer.udtConfigNotationalDetails.EffectOfCostInVch = True Then
                    If IsDBNull(rsCostNetAmt.Fields("NotionalAmt").Value) = False Then
                        ItemStartCosting = ItemStartCosting + CDbl(rsCostNetAmt.Fields("NotionalAmt").Value)
                    End If
                End If
                LogStep("CIC 14 completed")
                ' tmpUpdateAccCostFld is a scratch buffer reused for every statement in the loop;
                ' this per-line V151 update is run only under Acc_Model.
                tmpUpdateAccCostFld = "update tran2 set V151  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting), 0) & "   where SrNo = " & rsCostNetAmt.Fields("SrNo").Value & " and  TranType = 1 and vchcode = " & Vchcode & " "
                ' Under any model name other than these two, V151 is not written at all.
                If DatabaseHandles.ActiveModel = "Acc_Model" Then
                    AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)
                ElseIf DatabaseHandles.ActiveModel = "SQL_Model" Then
                    ' A TranType 1 row of this voucher that gets no WHEN here keeps its V151
                    ' through the ELSE of the final update.
                    StrCommonUPDT = StrCommonUPDT & _
                                        "WHEN SrNo = " & rsCostNetAmt.Fields("SrNo").Value & " THEN " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting), 0) & " "
                End If
                LogStep("CIC 15 completed")
                ' Per-line totals are reset before each detail table. The MainQty divisors start
                ' at 1, so a NULL MainQty sum leaves a divisor of 1 rather than 0.
                TotItemsParam = 0
                TotItemsParam = 0
                ItemstartCostingvalDiff = 1
                TotBaseCurrencyAmtParam = 1

                LogStep("CIC 16 completed")
                ' This line's parameter rows, matched by ItemSrno, are summed: v3 into
                ' TotItemsParam and MainQty into TotBaseCurrencyAmtParam. These totals choose and
                ' scale the split below.
                If ItemParameterSrCosting = False Then
                    tmpUpdateAccCostFld = "select sum(v3), sum(MainQty) from ItemParameterDetails where  vchcode = " & Vchcode & _
                        "  and ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value
                    If rstSql.State = 1 Then rstSql.Close()
                    rstSql = AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)

                    If IsDBNull(rstSql.Fields(0).Value) = False Then
                        TotItemsParam = rstSql.Fields(0).Value
                    End If
                    If IsDBNull(rstSql.Fields(1).Value) = False Then
                        TotBaseCurrencyAmtParam = rstSql.Fields(1).Value
                    End If

                    ' The v1 total here covers the whole voucher, not just this line. It only
                    ' decides whether the update runs, since a voucher with no parameter rows
                    ' gives NULL.
                    tmpUpdateAccCostFld = "select sum(v1) from ItemParameterDetails where  vchcode = " & Vchcode & " "
                    If rstSql.State = 1 Then rstSql.Close()
                    rstSql = AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)

                    If IsDBNull(rstSql.Fields(0).Value) = False Then
                        TotalNetAmtParam = rstSql.Fields(0).Value
                        ' Lines whose NetAmt is zero are skipped, and their parameter v5 values
                        ' stay as they were. NetAmt is v11 or v1, depending on which query family
                        ' was used.
                        If rsCostNetAmt.Fields("NetAmt").Value <> 0 Then
                            If TotItemsParam > 0 Then
                                ' With a positive v3 total the cost is split in proportion to v3.
                                ' Example: a cost of 336 over rows with v3 = 1 and 2 gives 112 per
                                ' unit, so v5 becomes 112 and 224.
                                tmpUpdateAccCostFld = "update ItemParameterDetails set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotItemsParam), 0) & " * (v3)  where ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                            Else
                                ' With a zero or negative v3 total the split follows MainQty
                                ' instead. Example: a cost of 336 over a MainQty total of 4 gives
                                ' a row with MainQty 1 a v5 of 84.
                                tmpUpdateAccCostFld = "update ItemParameterDetails set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotBaseCurrencyAmtParam), 0) & " * (MainQty )  where ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                            End If
                            AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)
                        End If
                    End If
                    ' Application.DoEvents lets the window process pending messages between the
                    ' detail updates of each line.
                    Application.DoEvents()
                End If

                LogStep("CIC 17 completed")

                TotItemsBatcahes = 0
                TotBaseCurrencyAmtBatchces = 1
                LogStep("CIC 18 completed")
                ItemBatchstartCostingvalDiff = 1

                ' Batch rows use the same totals and checks as parameter rows, but a positive v3
                ' total scales each row by MainQty * v4 instead of v3. Example: a cost of 336, a
                ' v3 total of 12 and a row with MainQty 2 and v4 3 give v5 = 28 * 6 = 168.
                If ItmBatchSrCosting = False Then
                    tmpUpdateAccCostFld = "select sum(v3), sum(MainQty) from BatchDetails where   vchcode = " & Vchcode & _
                        "  and ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value
                    If rstSql.State = 1 Then rstSql.Close()
                    rstSql = AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)

                    If IsDBNull(rstSql.Fields(0).Value) = False Then
                        TotItemsBatcahes = rstSql.Fields(0).Value
                    End If
                    If IsDBNull(rstSql.Fields(1).Value) = False Then
                        TotBaseCurrencyAmtBatchces = rstSql.Fields(1).Value
                    End If

                    tmpUpdateAccCostFld = "select sum(v1) from BatchDetails where  vchcode = " & Vchcode & ""
                    If rstSql.State = 1 Then rstSql.Close()
                    rstSql = AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)

                    If IsDBNull(rstSql.Fields(0).Value) = False Then
                        TotalNetAmtParam = rstSql.Fields(0).Value
                        If rsCostNetAmt.Fields("NetAmt").Value <> 0 Then
                            If TotItemsBatcahes > 0 Then
                                tmpUpdateAccCostFld = "update BatchDetails set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotItemsBatcahes), 0) & " * (MainQty * v4)  where ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                            Else
                                tmpUpdateAccCostFld = "update BatchDetails set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotBaseCurrencyAmtBatchces), 0) & " * (MainQty )  where ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                            End If
                            AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)
                        End If
                    End If
                    Application.DoEvents()
                End If


                LogStep("CIC 19 completed")

                LogStep("CIC 20 completed")
                TotItemsSerial = 0
                TotBaseCurrencyAmtSerial = 1

                ' Serial-number rows repeat the batch logic, but they are matched to the line
                ' through VchItemSN rather than ItemSrno, both in the sums and in the update.
                If ItemSerialNoSrCosting = False Then
                    tmpUpdateAccCostFld = "select sum(v3), sum(MainQty) from ItemSerialNumer where  vchcode = " & Vchcode & _
                        "  and VchItemSN = " & rsCostNetAmt.Fields("SrNo").Value
                    If rstSql.State = 1 Then rstSql.Close()
                    rstSql = AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)

                    If IsDBNull(rstSql.Fields(0).Value) = False Then
                        TotItemsSerial = rstSql.Fields(0).Value
                    End If
                    If IsDBNull(rstSql.Fields(1).Value) = False Then
                        TotBaseCurrencyAmtSerial = rstSql.Fields(1).Value
                    End If

                    tmpUpdateAccCostFld = "select sum(v1) from ItemSerialNumer where  vchcode = " & Vchcode & ""
                    If rstSql.State = 1 Then rstSql.Close()
                    rstSql = AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)

                    If IsDBNull(rstSql.Fields(0).Value) = False Then
                        TotalNetAmtParam = rstSql.Fields(0).Value
                        If rsCostNetAmt.Fields("NetAmt").Value <> 0 Then
                            If TotItemsSerial > 0 Then
                                tmpUpdateAccCostFld = "update ItemSerialNumer set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotItemsSerial), 0) & " * (MainQty * v4)  where VchItemSN = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                            Else
                                tmpUpdateAccCostFld = "update ItemSerialNumer set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotBaseCurrencyAmtSerial), 0) & " * (MainQty )  where VchItemSN = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                            End If
                            AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)
                        End If
                    End If
                    Application.DoEvents()
                End If

                LogStep("CIC 21 completed")

                ' The MRP totals restart for each line, so no line inherits the previous line's
                ' sums.
                NetAmntCostMRP = 0
                TotalNetAmtMRP = 0
                ItemMRPstartCostingvalDiff = 1
                LogStep("CIC 22 completed")
                ItemMRPstartCosting = 1


                ' This section depends only on the MRPWiseDetails setting. For a line with no MRP
                ' rows the v1 sum is NULL, and nothing is written.
                If AppGlobals.InventorySettings.MRPWiseDetails = True Then
                    tmpUpdateAccCostFld = "select sum(v1),sum(MainQty) as sMainQty , sum(v3) from ItemMRPWiseDetails where  vchcode = " & Vchcode & _
                        "    and ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value
                    If rstSql.State = 1 Then rstSql.Close()
                    rstSql = AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)

                    ' Field 2 is the v3 total that picks the form of the split, field 1 the
                    ' MainQty total, and field 0 the v1 total whose presence gates the writes.
                    If IsDBNull(rstSql.Fields(2).Value) = False Then
                        TotalNetAmtMRP = rstSql.Fields(2).Value
                    End If
                    If IsDBNull(rstSql.Fields(1).Value) = False Then
                        ItemMRPstartCosting = rstSql.Fields(1).Value
                    End If
                    If IsDBNull(rstSql.Fields(0).Value) = False Then
                        NetAmntCostMRP = rstSql.Fields(0).Value
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            If rsCostNetAmt.Fields("NetAmt").Value <> 0 Then
                                ' The sign of the v3 total selects the form. For a negative total
                                ' the ratio is flipped, so the multiplier keeps the sign of the
                                ' cost. Example: a cost of 336 and a v3 total of -12 give 336 /
                                ' -12 = -28, times -1 = 28, then times MainQty * v4.
                                If TotalNetAmtMRP > 0 Then
                                    tmpUpdateAccCostFld = "update ItemMRPWiseDetails set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotalNetAmtMRP), 0) & " * (MainQty * v4)  where ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                                ElseIf TotalNetAmtMRP < 0 Then
                                    tmpUpdateAccCostFld = "update ItemMRPWiseDetails set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotalNetAmtMRP), 0) & " * (MainQty * v4) *-1  where ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                                Else
                                    ' A zero v3 total divides by this line's MRP MainQty sum,
                                    ' which is 1 when no sum is found.
                                    tmpUpdateAccCostFld = "update ItemMRPWiseDetails set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / ItemMRPstartCosting), 0) & " * (MainQty )  where ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                                End If
                                AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)
                            End If
                        ElseIf DatabaseHandles.ActiveModel = "SQL_Model" Then
                            If rsCostNetAmt.Fields("NetAmt").Value <> 0 Then
                                If TotalNetAmtMRP > 0 Then
                                    ' A separator is added only after the first tuple. This
                                    ' literal must match the initial StrMRPupdtsql text exactly,
                                    ' or a comma would come before the first tuple.
                                    If StrMRPupdtsql <> "UPDATE D SET D.v5 = M.Multiplier * (D.MainQty * D.v4) FROM ItemMRPWiseDetails D JOIN ( VALUES " Then
                                        StrMRPupdtsql = StrMRPupdtsql & " , "
                                    End If
                                    ' Each tuple pairs the line's SrNo with cost divided by the v3
                                    ' total. Example: SrNo 5, a cost of 336 and a v3 total of 12
                                    ' add a tuple for SrNo 5 with multiplier 28.
                                    StrMRPupdtsql = StrMRPupdtsql & "(" & rsCostNetAmt.Fields("SrNo").Value & " , " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotalNetAmtMRP), 0) & " ) "

                                ElseIf TotalNetAmtMRP < 0 Then
                                    If StrMRPupdtsql <> "UPDATE D SET D.v5 = M.Multiplier * (D.MainQty * D.v4) FROM ItemMRPWiseDetails D JOIN ( VALUES " Then
                                        StrMRPupdtsql = StrMRPupdtsql & " , "
                                    End If
                                    ' The negative case stores the negated ratio, matching the *-1
                                    ' that Acc_Model applies inside its SQL.
                                    StrMRPupdtsql = StrMRPupdtsql & "(" & rsCostNetAmt.Fields("SrNo").Value & " , " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / TotalNetAmtMRP), 0) * -1 & " ) "
                                Else
                                    tmpUpdateAccCostFld = "update ItemMRPWiseDetails set v5  = " & AppGlobals.ParseDoubleSafe(CStr(ItemStartCosting / ItemMRPstartCosting), 0) & " * (MainQty )  where ItemSrno = " & rsCostNetAmt.Fields("SrNo").Value & " and  vchcode = " & Vchcode & ""
                                    AppGlobals.QueryExecutor.RunSqlQueryExecute(tmpUpdateAccCostFld, 1, 0, "", False, False)
                                End If

                            End If
                        End If
                    End If
                End If
                rsCostNetAmt.MoveNext()
            Loop
            ' Both helper recordsets are closed once, after the last line has been processed.
            If rsItmDisMark.State = 1 Then rsItmDisMark.Close()
            If rstSql.State = 1 Then rstSql.Close()

            ' Under Acc_Model every write has already run inside the loop, so nothing remains to
            ' send.
            If DatabaseHandles.ActiveModel = "Acc_Model" Then

            ElseIf DatabaseHandles.ActiveModel = "SQL_Model" Then
                ' The CASE update runs only if at least one WHEN was added. Its ELSE V151 keeps
                ' the stored cost of every other TranType 1 row of the voucher. It is sent through
                ' RunSqlQueryExecute_ole, unlike the statements run in the loop.
                If StrCommonUPDT <> "UPDATE tran2 SET V151 = CASE " Then
                    StrCommonUPDT = StrCommonUPDT & "ELSE V151 END WHERE TranType = 1 AND vchcode =  " & Vchcode & " "
                    AppGlobals.QueryExecutor.RunSqlQueryExecute_ole(StrCommonUPDT, 1, 0, "", False, False)
                End If
                ' The tuple list is closed and named M(ItemSrno, Multiplier), so every MRP row of
                ' the voucher whose ItemSrno has a tuple is updated in a single statement. Rows of
                ' zero-v3 lines were already updated in the loop; they have no tuple and are not
                ' touched here.
                If StrMRPupdtsql <> "UPDATE D SET D.v5 = M.Multiplier * (D.MainQty * D.v4) FROM ItemMRPWiseDetails D JOIN ( VALUES " Then
                    StrMRPupdtsql = StrMRPupdtsql & " ) AS M(ItemSrno, Multiplier) ON D.ItemSrno = M.ItemSrno WHERE D.vchcode = " & Vchcode & " "
                    AppGlobals.QueryExecutor.RunSqlQueryExecute_ole(StrMRPupdtsql, 1, 0, "", False, False)
                End If

            End If
            LogStep("CIC 23 completed")
        Catch ex As Exception
            ' The exception is not rethrown, and the method returns normally. 90 is reported to
            ' myProgress only on this path, and the log entry is written only when Err.Number is
            ' positive. If the failure happened before the end of the loop, the gathered SQL_Model
            ' statements are never sent.
            If Err.Number > 0 Then
                LogStep("CIC 25 completed")
            End If
            If Not myProgress Is Nothing Then myProgress.Report(90)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether rs has a field with the given name, comparing names without regard to case.
    ''' The costing loop uses it to find out which query variant produced rsCostNetAmt before
    ''' reading the discount or markup columns.
    ''' </summary>
    Private Function RecordsetHasField(ByVal rs As Recordset, ByVal fieldName As String) As Boolean
        Dim fld As ADODB.Field
        For Each fld In rs.Fields
            If String.Compare(fld.Name, fieldName, True) = 0 Then Return True
        Next
        Return False
    End Function
End Class
