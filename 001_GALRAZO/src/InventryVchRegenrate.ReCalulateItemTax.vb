' Recomputes the tax columns of every item row (TranType 1) of one voucher in tran2. Each row's
' gross amount is split into a taxable part and tax, either as a single share in the IGST columns
' (Region 1) or as CGST and SGST shares (Region 0). The sale/purchase type read from the voucher's
' tran1 rows picks the branch, and each item's tax category, loaded for the row's date, supplies
' the rates. Each row is written back by up to three UPDATE statements in a fixed order: the
' amount and tax columns first, then the sign of v19 for sale-side voucher types, and last V3/v45,
' which SQL computes from the v15–v17 values the first statement has just stored.
Partial Public Class InventryVchRegenrate


    ''' <summary>
    ''' Vchcode picks the voucher; a SeriesCode above 0 narrows only the tran1 lookup, while the
    ''' tran2 item query filters by VchCode and TranType alone. Prices in v43 are treated as
    ''' tax-inclusive, so v1 × v43 is the gross and the tax is carved out of it. Nothing is
    ''' returned, and every result is written straight to tran2 row by row.
    ''' </summary>
    Public Sub ReCalulateItemTax(ByRef Vchcode As Long, Optional ByRef SeriesCode As Long = 0, Optional ByRef FromInventryVch_Form As Boolean = False, Optional ByRef lblRegen As Object = Nothing, Optional FormID As String = "", Optional CheckList_FromVch As Boolean = False)

        ' Holds the sale/purchase type master for the voucher; its Region and TaxType fields drive
        ' all of the branching below.
        Dim gateof As NewMasterService.udtMasterSalePurchaseType
        Dim CGSTper As Double, UTGSTPer As Double
        Dim rsTran1 As ADODB.Recordset
        Dim strSql As String
        Dim VchSeries As ConfigurationInfo.udtVoucherSeriesConfig
        Dim strTran2Update As String
        Dim nBasicNetItem As Double
        Dim ItemTax As Double

        ' Regentaxper and RegenUTGSTper are never assigned in this method, so they stay 0 and add
        ' nothing to the divisor in the Region 0 formulas.
        Dim Regentaxper As Double
        Dim RegenUTGSTper As Double
        Dim Qty As Double
        Dim ItemPrice As Double
        Dim MItem As NewMasterService.udtMasterItem
        Dim MTaxCat As MasterConfig.udtMasterTaxCategory
        Dim strItem As String
        Dim RegenItemTaxableAmount As Double
        Dim GstItemPrice As Double
        Dim Gstqty As Double
        Dim vRegenTaxper As Double
        Dim vRegenUTGSTper As Double
        Dim vReGenCGSTAmt As Double
        Dim vReGenUTGSTAmt As Double
        Dim vRegenIGSTAmt As Double
        Dim GstMItem As NewMasterService.udtMasterItem
        Dim vRegenItemTaxableAmount As Double
        Dim vRegenSGSTAmt As Double
        Dim GSTMTaxCat As MasterConfig.udtMasterTaxCategory

        rsTran1 = New ADODB.Recordset
        ' With a series code the lookup matches both VchCode and SeriesCode; otherwise any tran1
        ' row with the voucher code is used.
        If SeriesCode > 0 Then
            rsTran1 = QueryExecutor.RunSqlQueryReturn("select * from tran1 where  VchCode = " & Vchcode & " and SeriesCode  = " & SeriesCode, 1)
        Else
            rsTran1 = QueryExecutor.RunSqlQueryReturn("select * from tran1 where  VchCode = " & Vchcode & " ", 1)
        End If

        ' Every tran1 row reloads the master from its v3 value, so the last row read decides
        ' gateof; with no rows, gateof keeps its default value.
        While Not rsTran1.EOF
            gateof = LoadSaleTypeMaster(rsTran1.Fields("v3").Value, 0)
            rsTran1.MoveNext()
        End While

        ' Region 1 puts the whole tax into the IGST columns, Region 0 splits it into CGST and
        ' SGST; any other Region value leaves tran2 untouched.
        If gateof.Region = 1 Then
            strTran2Update = ""
            ' Rows are read in SrNo order and each one is updated by its own SrNo, so the order
            ' only fixes the sequence of UPDATEs.
            rsTran1 = QueryExecutor.RunSqlQueryReturn("select * from tran2 where  TranType = 1 and VchCode = " & Vchcode & " order by SrNo", 1)
            While Not rsTran1.EOF
                ' The item master is reloaded per row only to get its tax category code.
                MItem = NewMasterData.LoadItemInfo_Vch(rsTran1.Fields("Mastercode1").Value, "", True, 0, 9, Date.MinValue, 0, False, 0, False, False, 201, "", "", "", 1)

                ' The category is loaded for the row's own date, so rows of one voucher dated
                ' differently can get different rates.
                MTaxCat = MasterSettings.LoadTaxCategory(MItem.TaxCategory, rsTran1.Fields("Dated").Value)

                ' VB's And does not short-circuit, so CDbl of v43 (and later v56) is evaluated for
                ' every row even when TaxType is GST; a DBNull there makes CDbl raise an
                ' exception. Example with BasisAmt 1000 and EqualLess: a price of 1200 meets this
                ' branch and takes the Basis rates.
                If Not (gateof.TaxType = ECTaxType.GSTTax) And (MTaxCat.BasisAppOn = TaxAppOn.Basic Or MTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And MTaxCat.BasisCondition = ECTaxCondition.EqualLess And MTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v43").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST
                    CGSTper = MTaxCat.BasisCGST
                    vRegenUTGSTper = MTaxCat.BasisSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (MTaxCat.BasisAppOn = TaxAppOn.Basic Or MTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And MTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And MTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v43").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.TaxIGST
                    CGSTper = MTaxCat.TaxCGST
                    vRegenUTGSTper = MTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (MTaxCat.BasisAppOn = TaxAppOn.Basic Or MTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And MTaxCat.BasisCondition = ECTaxCondition.EqualLess And MTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v43").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.TaxIGST
                    CGSTper = MTaxCat.TaxCGST
                    vRegenUTGSTper = MTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (MTaxCat.BasisAppOn = TaxAppOn.Basic Or MTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And MTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And MTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v43").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST
                    CGSTper = MTaxCat.BasisCGST
                    vRegenUTGSTper = MTaxCat.BasisSGST

                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And MTaxCat.BasisCondition = ECTaxCondition.EqualLess And MTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v56").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST
                    CGSTper = MTaxCat.BasisCGST
                    vRegenUTGSTper = MTaxCat.BasisSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And MTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And MTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v56").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.TaxIGST
                    CGSTper = MTaxCat.TaxCGST
                    vRegenUTGSTper = MTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And MTaxCat.BasisCondition = ECTaxCondition.EqualLess And MTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v56").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.TaxIGST
                    CGSTper = MTaxCat.TaxCGST
                    vRegenUTGSTper = MTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And MTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And MTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v56").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST
                    CGSTper = MTaxCat.BasisCGST
                    vRegenUTGSTper = MTaxCat.BasisSGST

                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST_ForVch
                    CGSTper = MTaxCat.BasisCGST_ForVch
                    vRegenUTGSTper = MTaxCat.BasisSGST_ForVch
                Else
                    UTGSTPer = MTaxCat.BasisIGST_ForVch
                    CGSTper = MTaxCat.BasisCGST_ForVch
                    vRegenUTGSTper = MTaxCat.BasisSGST_ForVch

                End If

                ' This chain tests the same conditions as the one just above and assigns the same
                ' fields, so the rates it sets are the ones used below.
                If Not (gateof.TaxType = ECTaxType.GSTTax) And (MTaxCat.BasisAppOn = TaxAppOn.Basic Or MTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And MTaxCat.BasisCondition = ECTaxCondition.EqualLess And MTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v43").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST
                    CGSTper = MTaxCat.BasisCGST
                    vRegenUTGSTper = MTaxCat.BasisSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (MTaxCat.BasisAppOn = TaxAppOn.Basic Or MTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And MTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And MTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v43").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.TaxIGST
                    CGSTper = MTaxCat.TaxCGST
                    vRegenUTGSTper = MTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (MTaxCat.BasisAppOn = TaxAppOn.Basic Or MTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And MTaxCat.BasisCondition = ECTaxCondition.EqualLess And MTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v43").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.TaxIGST
                    CGSTper = MTaxCat.TaxCGST
                    vRegenUTGSTper = MTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (MTaxCat.BasisAppOn = TaxAppOn.Basic Or MTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And MTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And MTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v43").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST
                    CGSTper = MTaxCat.BasisCGST
                    vRegenUTGSTper = MTaxCat.BasisSGST

                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And MTaxCat.BasisCondition = ECTaxCondition.EqualLess And MTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v56").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST
                    CGSTper = MTaxCat.BasisCGST
                    vRegenUTGSTper = MTaxCat.BasisSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And MTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And MTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v56").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.TaxIGST
                    CGSTper = MTaxCat.TaxCGST
                    vRegenUTGSTper = MTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And MTaxCat.BasisCondition = ECTaxCondition.EqualLess And MTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v56").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.TaxIGST
                    CGSTper = MTaxCat.TaxCGST
                    vRegenUTGSTper = MTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And MTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And MTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v56").Value) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST
                    CGSTper = MTaxCat.BasisCGST
                    vRegenUTGSTper = MTaxCat.BasisSGST

                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And MTaxCat.TaxChange Then
                    UTGSTPer = MTaxCat.BasisIGST_ForVch
                    CGSTper = MTaxCat.BasisCGST_ForVch
                    vRegenUTGSTper = MTaxCat.BasisSGST_ForVch
                Else
                    UTGSTPer = MTaxCat.BasisIGST_ForVch
                    CGSTper = MTaxCat.BasisCGST_ForVch
                    vRegenUTGSTper = MTaxCat.BasisSGST_ForVch

                End If

                ' Quantity is made positive so that return or negative rows still give a positive
                ' gross; any sign is applied later through v19.
                Qty = rsTran1.Fields("v1").Value
                ItemPrice = rsTran1.Fields("v43").Value
                If Qty < 0 Then Qty = Qty * -1

                ' Tax carved out of an inclusive gross. Example: qty 1, price 118, rate 18 gives
                ' 118 − 118/118 × 100 = 18.00, rounded to 2 places.
                nBasicNetItem = FormatAmount(ItemPrice * Qty - (ItemPrice * Qty / (UTGSTPer + 100) * 100), 2)

                ' Despite its name, ItemTax holds the gross amount (price × quantity), not a tax.
                ItemTax = ItemPrice * Qty

                ' Writes the gross into v11, v19 and v106, the IGST rate into V129, V12 and V46
                ' with the other rate columns zeroed, and the carved-out tax into v15, v49, v61,
                ' v138 and v105, with v16, v17, v50, v51, v139 and v140 zeroed.
                strTran2Update = "UPDATE tran2 set v11 = " & ItemTax & " , v19 = " & ItemTax & ", v106 = " & ItemTax & " , V129 = " & UTGSTPer & ", V130 = 0, V131 = 0  , V12 = " & UTGSTPer & ", V13 = 0, V14 = 0, V46 = " & UTGSTPer & " , V47 = 0, V48 = 0 , v15 = " & nBasicNetItem & " , v16 = " & 0 & " , v17 = " & 0 & " , " &
                    "v49 = " & nBasicNetItem & " , v50 = " & 0 & " , v51 = " & 0 & " , v61 = " & nBasicNetItem & " , v138 = " & nBasicNetItem & " , v139 = " & 0 & " , v140 = " & 0 & " , v105 = " & nBasicNetItem & " where TranType = 1 and vchcode = " & Vchcode & " and SrNo = " & rsTran1.Fields("SrNo").Value
                ' This update must run before the V3/v45 update below, which reads v15 from the
                ' row as stored here.
                QueryExecutor.RunSqlQueryExecute(strTran2Update, 1, 0, "", False, False)

                ' For these sale-side voucher types v19 is stored negative; all other types keep
                ' the positive gross written above.
                If rsTran1.Fields("VchType").Value = ECVochTypes.Sales Or rsTran1.Fields("VchType").Value = ECVochTypes.DeliveryNote Or rsTran1.Fields("VchType").Value = ECVochTypes.ServiceSale Or rsTran1.Fields("VchType").Value = ECVochTypes.SalesChallan Or rsTran1.Fields("VchType").Value = ECVochTypes.ExciseSaleQty Or rsTran1.Fields("VchType").Value = ECVochTypes.SalesReturnService Or rsTran1.Fields("VchType").Value = ECVochTypes.JobWorkChallan Or rsTran1.Fields("VchType").Value = ECVochTypes.SalesReturn Then
                    strTran2Update = "UPDATE tran2 set  v19 = " & ItemTax * -1 & " where TranType = 1 and vchcode = " & Vchcode & " and SrNo = " & rsTran1.Fields("SrNo").Value
                    QueryExecutor.RunSqlQueryExecute(strTran2Update, 1, 0, "", False, False)
                End If

                ' The subtraction runs in SQL against the v15 just stored, so with the example
                ' above V3 and v45 become 118 − 18 = 100, the taxable value.
                strTran2Update = "UPDATE tran2 set V3 = " & ItemTax & " - (v15), v45 = " & ItemTax & " - (v15)  where  TranType = 1 and  vchcode = " & Vchcode & " and SrNo = " & rsTran1.Fields("SrNo").Value
                QueryExecutor.RunSqlQueryExecute(strTran2Update, 1, 0, "", False, False)
                ' Advancing here reuses rsTran1, whose tran1 contents were already consumed before
                ' the tran2 query replaced it.
                rsTran1.MoveNext()
            End While
        ElseIf gateof.Region = 0 Then
            strItem = ""
            ' Only item rows (TranType 1) are recalculated, in SrNo order.
            rsTran1 = QueryExecutor.RunSqlQueryReturn("select * from tran2 where  TranType = 1 and VchCode = " & Vchcode & " order by SrNo", 1)

            While Not rsTran1.EOF

                ' As in Region 1, the item master supplies only the tax category, which is loaded
                ' for the row's date.
                GstMItem = NewMasterData.LoadItemInfo_Vch(rsTran1.Fields("Mastercode1").Value, "", True, 0, 9, Date.MinValue, 0, False, 0, False, False, 201, "", "", "", 1)
                GSTMTaxCat = MasterSettings.LoadTaxCategory(GstMItem.TaxCategory, rsTran1.Fields("Dated").Value)

                ' Same rate selection as in Region 1, but into vRegenIGSTAmt, vReGenCGSTAmt and
                ' vReGenUTGSTAmt, which hold rates despite their names; the IGST rate is picked
                ' but not written below.
                If Not (gateof.TaxType = ECTaxType.GSTTax) And (GSTMTaxCat.BasisAppOn = TaxAppOn.Basic Or GSTMTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And GSTMTaxCat.BasisCondition = ECTaxCondition.EqualLess And GSTMTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v43").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (GSTMTaxCat.BasisAppOn = TaxAppOn.Basic Or GSTMTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And GSTMTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And GSTMTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v43").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.TaxIGST
                    vReGenCGSTAmt = GSTMTaxCat.TaxCGST
                    vReGenUTGSTAmt = GSTMTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (GSTMTaxCat.BasisAppOn = TaxAppOn.Basic Or GSTMTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And GSTMTaxCat.BasisCondition = ECTaxCondition.EqualLess And GSTMTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v43").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.TaxIGST
                    vReGenCGSTAmt = GSTMTaxCat.TaxCGST
                    vReGenUTGSTAmt = GSTMTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (GSTMTaxCat.BasisAppOn = TaxAppOn.Basic Or GSTMTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And GSTMTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And GSTMTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v43").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST

                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And GSTMTaxCat.BasisCondition = ECTaxCondition.EqualLess And GSTMTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v56").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And GSTMTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And GSTMTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v56").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.TaxIGST
                    vReGenCGSTAmt = GSTMTaxCat.TaxCGST
                    vReGenUTGSTAmt = GSTMTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And GSTMTaxCat.BasisCondition = ECTaxCondition.EqualLess And GSTMTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v56").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.TaxIGST
                    vReGenCGSTAmt = GSTMTaxCat.TaxCGST
                    vReGenUTGSTAmt = GSTMTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And GSTMTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And GSTMTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v56").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST

                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.TaxChange Then
                    ' The GST, TaxChange-off and unmatched cases all fall to the _ForVch rates,
                    ' whichever of these two branches is taken.
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST_ForVch
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST_ForVch
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST_ForVch
                Else
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST_ForVch
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST_ForVch
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST_ForVch

                End If

                ' Repeats the conditions of the chain above on the same inputs, so the values it
                ' assigns are the ones the formulas below use.
                If Not (gateof.TaxType = ECTaxType.GSTTax) And (GSTMTaxCat.BasisAppOn = TaxAppOn.Basic Or GSTMTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And GSTMTaxCat.BasisCondition = ECTaxCondition.EqualLess And GSTMTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v43").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (GSTMTaxCat.BasisAppOn = TaxAppOn.Basic Or GSTMTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And GSTMTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And GSTMTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v43").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.TaxIGST
                    vReGenCGSTAmt = GSTMTaxCat.TaxCGST
                    vReGenUTGSTAmt = GSTMTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (GSTMTaxCat.BasisAppOn = TaxAppOn.Basic Or GSTMTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And GSTMTaxCat.BasisCondition = ECTaxCondition.EqualLess And GSTMTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v43").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.TaxIGST
                    vReGenCGSTAmt = GSTMTaxCat.TaxCGST
                    vReGenUTGSTAmt = GSTMTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And (GSTMTaxCat.BasisAppOn = TaxAppOn.Basic Or GSTMTaxCat.BasisAppOn = TaxAppOn.BasicTDisc) And GSTMTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And GSTMTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v43").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST

                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And GSTMTaxCat.BasisCondition = ECTaxCondition.EqualLess And GSTMTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v56").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And GSTMTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And GSTMTaxCat.BasisAmt <= CDbl(rsTran1.Fields("v56").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.TaxIGST
                    vReGenCGSTAmt = GSTMTaxCat.TaxCGST
                    vReGenUTGSTAmt = GSTMTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And GSTMTaxCat.BasisCondition = ECTaxCondition.EqualLess And GSTMTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v56").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.TaxIGST
                    vReGenCGSTAmt = GSTMTaxCat.TaxCGST
                    vReGenUTGSTAmt = GSTMTaxCat.TaxSGST
                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.BasisAppOn = TaxAppOn.CalAbleamt And GSTMTaxCat.BasisCondition = ECTaxCondition.GreaterEqual And GSTMTaxCat.BasisAmt >= CDbl(rsTran1.Fields("v56").Value) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST

                ElseIf Not (gateof.TaxType = ECTaxType.GSTTax) And GSTMTaxCat.TaxChange Then
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST_ForVch
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST_ForVch
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST_ForVch
                Else
                    vRegenIGSTAmt = GSTMTaxCat.BasisIGST_ForVch
                    vReGenCGSTAmt = GSTMTaxCat.BasisCGST_ForVch
                    vReGenUTGSTAmt = GSTMTaxCat.BasisSGST_ForVch

                End If

                ' Quantity is forced positive here as well; the sign for sale-side types is
                ' applied only to v19 further down.
                Gstqty = rsTran1.Fields("v1").Value
                GstItemPrice = rsTran1.Fields("v43").Value
                If Gstqty < 0 Then Gstqty = Gstqty * -1

                ' Net value = gross × 100 / (100 + CGST + SGST), and the CGST share is that net ×
                ' CGST / 100. Example: qty 1, price 118, CGST 9, SGST 9 gives 118/118 × 100 = 100,
                ' then 100 × 9/100 = 9.00.
                RegenItemTaxableAmount = FormatAmount(Gstqty * GstItemPrice / (vReGenCGSTAmt + vReGenUTGSTAmt + RegenUTGSTper + Regentaxper + 100) * 100 * vReGenCGSTAmt / 100, 2)
                ' The same net value times the SGST rate; in the example it is also 9.00, so the
                ' two shares plus the net add back to 118.
                vRegenSGSTAmt = FormatAmount(Gstqty * GstItemPrice / (vReGenCGSTAmt + vReGenUTGSTAmt + RegenUTGSTper + Regentaxper + 100) * 100 * vReGenUTGSTAmt / 100, 2)

                ' Gross amount for the row, stored in v11, v19 and v106 and used as the base for
                ' V3/v45.
                vRegenItemTaxableAmount = GstItemPrice * Gstqty

                ' Zeroes the IGST rate and amount columns (V129, V12, V46, v15, v49, v138), writes
                ' the CGST/SGST rates into V130/V131, V13/V14 and V47/V48, and the two tax amounts
                ' into v16/v17, v50/v51 and v139/v140. v105 gets their sum, 18 in the example;
                ' unlike Region 1, v61 is not written.
                strItem = "UPDATE tran2 set v11 = " & vRegenItemTaxableAmount & " , v19 = " & vRegenItemTaxableAmount & ", v106 = " & vRegenItemTaxableAmount & " , V129 = " & 0 & ", V130 = " & vReGenCGSTAmt & ", V131 = " & vReGenUTGSTAmt & "  , V12 = " & 0 & ", V13 = " & vReGenCGSTAmt & ", V14 = " & vReGenUTGSTAmt & ", V46 = " & 0 & " , V47 = " & vReGenCGSTAmt & ", V48 = " & vReGenUTGSTAmt & " , v15 = 0 , " &
                    "v16 = " & RegenItemTaxableAmount & " , v17 = " & vRegenSGSTAmt & " , v49 = 0 , v50 = " & RegenItemTaxableAmount & " , v51 = " & vRegenSGSTAmt & " , v138 = " & 0 & ", v139 = " & RegenItemTaxableAmount & ", v140 = " & vRegenSGSTAmt & " , v105 = " & RegenItemTaxableAmount + vRegenSGSTAmt &
                    " where TranType = 1 and vchcode = " & Vchcode & " and SrNo = " & rsTran1.Fields("SrNo").Value
                QueryExecutor.RunSqlQueryExecute(strItem, 1, 0, "", False, False)

                ' Same sale-side voucher types as in Region 1; for them v19 is stored as the
                ' negated gross, −118 in the example.
                If rsTran1.Fields("VchType").Value = ECVochTypes.Sales Or rsTran1.Fields("VchType").Value = ECVochTypes.DeliveryNote Or rsTran1.Fields("VchType").Value = ECVochTypes.ServiceSale Or rsTran1.Fields("VchType").Value = ECVochTypes.SalesChallan Or rsTran1.Fields("VchType").Value = ECVochTypes.ExciseSaleQty Or rsTran1.Fields("VchType").Value = ECVochTypes.SalesReturnService Or rsTran1.Fields("VchType").Value = ECVochTypes.JobWorkChallan Or rsTran1.Fields("VchType").Value = ECVochTypes.SalesReturn Then
                    strItem = "UPDATE tran2 set  v19 = " & vRegenItemTaxableAmount * -1 & " where TranType = 1 and vchcode = " & Vchcode & " and SrNo = " & rsTran1.Fields("SrNo").Value
                    QueryExecutor.RunSqlQueryExecute(strItem, 1, 0, "", False, False)
                End If

                ' Computed in SQL from the freshly stored v15 + v16 + v17, so the earlier update
                ' must already have run: 118 − (0 + 9 + 9) = 100.
                strItem = "UPDATE tran2 set V3 = " & vRegenItemTaxableAmount & " - (v15 + v16 + v17), v45 = " & vRegenItemTaxableAmount & " - (v15 + v16 + v17)   where  TranType = 1 and  vchcode = " & Vchcode & " and SrNo = " & rsTran1.Fields("SrNo").Value
                QueryExecutor.RunSqlQueryExecute(strItem, 1, 0, "", False, False)
                ' Each row is fully updated before moving on, so a failure part-way leaves earlier
                ' rows already recalculated and later ones unchanged.
                rsTran1.MoveNext()
            End While

        End If
    End Sub

End Class
