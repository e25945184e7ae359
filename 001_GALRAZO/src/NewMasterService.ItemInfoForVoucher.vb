' Builds a udtMasterItem for one item on a voucher line: it reads the item's Master1 row, then
' replaces its price fields according to voucher type, date, party and mode. The Master1 read uses
' the generic ADO.NET connection (OleDb or SqlClient). The later price lookups share the ADODB
' CacheRecordset on the cache and backup connections, opening and closing it at each step. Prices
' are layered in a fixed order: master defaults, optional MRP substitution, multi-price list,
' party price structure, the LoadSale_Price, LoadPurchase_Price, LoadDLN_Price and LoadMRN_Price
' loaders, and finally item costing for stock-type vouchers. Each later step can override the
' earlier ones.
Imports System.Data.SqlClient
Partial Public Class NewMasterService
    ''' <summary>
    ''' Forwards every argument unchanged and in the same order to LoadItemInfo_Vch_ole and returns
    ''' its result, so both names behave the same for a caller.
    ''' </summary>
    Public Function LoadItemInfo_Vch(ByVal Master_Code As Long, Optional ByRef MultiAliasName As String = "", Optional ByRef GetPriceFromMultiAlias As Boolean = False, Optional ByRef LastParty As Long = 0, Optional ByRef VchTypeCode As Long = 9, Optional ByRef VchDated As Date = Nothing, Optional ByRef ItemMultiPriceGrdID As Integer = 0, Optional ByRef SalePriceMode_MultiPriceList As Boolean = False, Optional ByRef SalePurReturnVchcode As Long = 0, Optional ByRef SalePurRetPickLastPrice As Boolean = False, Optional ByRef ApplyStkValue As Boolean = False, Optional ByRef MCCode As Long = 201, Optional ByRef Mode As String = "", Optional ByRef txtype2 As String = "", Optional ByRef BCN As String = "", Optional ByRef TagBillRef As Integer = 1) As udtMasterItem
        Return LoadItemInfo_Vch_ole(Master_Code, MultiAliasName, GetPriceFromMultiAlias, LastParty, VchTypeCode, VchDated, ItemMultiPriceGrdID, SalePriceMode_MultiPriceList, SalePurReturnVchcode, SalePurRetPickLastPrice, ApplyStkValue, MCCode, Mode, txtype2, BCN, TagBillRef)
    End Function
    ''' <summary>
    ''' The Master1 read must come first, because later steps pass RetItem.UnderGrp and
    ''' RetItem.MasterCode taken from that row. A VchDated left at Nothing is Date.MinValue, and
    ''' every date-filtered lookup below compares against that value.
    ''' </summary>
    Public Function LoadItemInfo_Vch_ole(ByVal Master_Code As Long, Optional ByRef MultiAliasName As String = "", Optional ByRef GetPriceFromMultiAlias As Boolean = False, Optional ByRef LastParty As Long = 0, Optional ByRef VchTypeCode As Long = 9, Optional ByRef VchDated As Date = Nothing, Optional ByRef ItemMultiPriceGrdID As Integer = 0, Optional ByRef SalePriceMode_MultiPriceList As Boolean = False, Optional ByRef SalePurReturnVchcode As Long = 0, Optional ByRef SalePurRetPickLastPrice As Boolean = False, Optional ByRef ApplyStkValue As Boolean = False, Optional ByRef MCCode As Long = 201, Optional ByRef Mode As String = "", Optional ByRef txtype2 As String = "", Optional ByRef BCN As String = "", Optional ByRef TagBillRef As Integer = 1) As udtMasterItem
        ' RetItem starts with its type's defaults. If the Master1 read finds no row or fails part
        ' way, the price steps below start from those defaults.
        Dim RetItem As New udtMasterItem, SQL As String
        ' PriceFoundPur starts False and is set only inside the party price structure chain, where
        ' it stops the search at the first level that returns a row.
        Dim PriceFoundPur As Boolean
        Dim cmd As IDbCommand

        ' Both branches send the same SQL text; only the command class differs, so that it matches
        ' the runtime type of GenericConnection. Any other type, including Nothing, reaches the
        ' exception below.
        If TypeOf DatabaseHandles.GenericConnection Is OleDb.OleDbConnection Then
            ' Reads the Master1 row whose Code equals Master_Code, and uses correlated subqueries
            ' to turn stored codes into names. V35 and V34 become account names, V1, V4 and V8
            ' unit names, and v36 MatCentreName. ParentGrp becomes the group name, and the v5 of
            ' the row coded in v40 becomes taxtype. Master_Code is a Long concatenated as a
            ' numeric literal, so 1045 gives "where Code = 1045 ".
            cmd = New OleDb.OleDbCommand("SELECT (select Name from master1 where code=m1.V35) as " &
                                         "PurAccountName,(select Name from master1 where code=m1.V34) as " &
                                         "SalesAccountName,(select Name from master1 where code=m1.V1) as " &
                                         "MainUnitName,(select Name from master1 where code=m1.V4) as " &
                                         "AltUnitName,(select Name from master1 where code=m1.V8) as" &
                                         " SubUnitName,(select Name from master1 where code=m1.v36) as " &
                                         "MatCentreName,(select v5 from master1 where code=m1.v40) as taxtype," &
                                         "Code,Name,Alias,PrintName,ParentGrp,(select Name from master1 where code=m1.ParentGrp) as GrpName,V1," &
                                         "V4,V5,V6,V8,V9,V10,V16,V17 " &
                                         ",V18,V19,V20,V21 " &
                                         ",V22,V23,V24,V25 " &
                                         ",V26,V27,V34,V35,V36,V38,V39,V40,V41,V42,V43,V44,V45,V49,V50,V51,V52,V53,V54,V55,V56,V57,V58,V59,V60,V61,V62,V63,V64,V65,V66,V67,V68,V69,B1,B2,B3,B4,B5,B6,B7,B8,B9,B10,B11,B12,B13,B14,B15,B18,B19,B20,B21,B22,B23,B24,B25,B29,B30,B32,T1,T2,T3,T4,T5,T6,T7,T8,T9,t51,t52,t53,t71,t72,t73,t74,t75,t76,t82,t83 FROM " &
                                         "Master1 as m1 where Code = " & Master_Code & " ", DatabaseHandles.GenericConnection)
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            ' Same statement as the OleDb branch. A column change must be made in both strings, or
            ' one provider will lack a column and the matching reader lookup below will throw.
            cmd = New SqlCommand("SELECT (select Name from master1 where code=m1.V35) as " &
                                 "PurAccountName,(select Name from master1 where code=m1.V34) as " &
                                 "SalesAccountName,(select Name from master1 where code=m1.V1) as " &
                                 "MainUnitName,(select Name from master1 where code=m1.V4) as " &
                                 "AltUnitName,(select Name from master1 where code=m1.V8) as" &
                                 " SubUnitName,(select Name from master1 where code=m1.v36) as " &
                                 "MatCentreName,(select v5 from master1 where code=m1.v40) as taxtype," &
                                 "Code,Name,Alias,PrintName,ParentGrp,(select Name from master1 where code=m1.ParentGrp) as GrpName,V1," &
                                 "V4,V5,V6,V8,V9,V10,V16,V17 " &
                                 ",V18,V19,V20,V21 " &
                                 ",V22,V23,V24,V25 " &
                                 ",V26,V27,V34,V35,V36,V38,V39,V40,V41,V42,V43,V44,V45,V49,V50,V51,V52,V53,V54,V55,V56,V57,V58,V59,V60,V61,V62,V63,V64,V65,V66,V67,V68,V69,B1,B2,B3,B4,B5,B6,B7,B8,B9,B10,B11,B12,B13,B14,B15,B18,B19,B20,B21,B22,B23,B24,B25,B29,B30,B32,T1,T2,T3,T4,T5,T6,T7,T8,T9,t51,t52,t53,t71,t72,t73,t74,t75,t76,t82,t83 FROM " &
                                 "Master1 as m1 where Code = " & Master_Code & " ", DatabaseHandles.GenericConnection)
        Else
            ' Thrown before the Try block, so it reaches the caller instead of being written to
            ' the console like read errors.
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If

        ' Only the Master1 read is guarded. The ADODB lookups and the loader calls further down
        ' are outside this Try.
        Try
            Using reader As IDataReader = cmd.ExecuteReader() ' Use IDataReader for database-agnostic operations
                ' With no matching row nothing is assigned. If several rows matched, each later
                ' row would overwrite the fields set by the one before.
                While reader.Read()
                    ' Every column goes through ToString, so a DBNull column arrives as an empty
                    ' string rather than DBNull.
                    RetItem.MasterCode = reader("Code").ToString()
                    RetItem.MasterCode = reader("Code").ToString()
                    RetItem.Name = reader("Name").ToString()
                    RetItem.AliasName = reader("Alias").ToString()
                    RetItem.PrintName = reader("PrintName").ToString()
                    RetItem.UnderGrp = reader("ParentGrp").ToString()
                    ' UnderGrp keeps the raw ParentGrp code, which the price loaders below
                    ' receive; UnderGrpName holds the name from the subquery.
                    RetItem.UnderGrpName = reader("GrpName").ToString()

                    ' Boolean value
                    RetItem.SpcDefMC = reader("B3").ToString()

                    ' Maps the v5 of the row coded in V40 to a display name. NULL or 0 gives
                    ' Exempt, 1 Zero Rated, 2 Nil Rated, 3 Non GST and 4 Taxable. Any other number
                    ' matches no branch, and TaxTypeName keeps its default.
                    If IsDBNull(reader("taxtype")) Then
                        RetItem.TaxTypeName = "Exempt"
                    Else
                        ' Comparing the string with a number makes VB convert the string to a
                        ' number, so "4" and "4.0" both give Taxable. Text that cannot convert
                        ' throws, and the outer Catch then skips all remaining field reads.
                        If reader("taxtype").ToString = 0 Then
                            RetItem.TaxTypeName = "Exempt"
                        ElseIf reader("taxtype").ToString = 1 Then
                            RetItem.TaxTypeName = "Zero Rated"
                        ElseIf reader("taxtype").ToString = 2 Then
                            RetItem.TaxTypeName = "Nil Rated"
                        ElseIf reader("taxtype").ToString = 3 Then
                            RetItem.TaxTypeName = "Non GST"
                        ElseIf reader("taxtype").ToString = 4 Then
                            RetItem.TaxTypeName = "Taxable"
                        End If
                    End If

                    ' Additional fields
                    RetItem.MainUnit = reader("V1").ToString()
                    RetItem.AltUnit = reader("V4").ToString()
                    RetItem.AltConFact = reader("V5").ToString()
                    RetItem.AltConType = reader("V6").ToString()
                    RetItem.SubUnit = reader("V8").ToString()
                    RetItem.SubConFact = reader("V9").ToString()
                    RetItem.subConType = reader("V10").ToString()
                    ' SalePriceAppON and PurPriceAppON start from V16 and V17. The party price
                    ' structure step can replace PurPriceAppON, and the costing path near the end
                    ' sets both to 0.
                    RetItem.SalePriceAppON = reader("V16").ToString()
                    RetItem.PurPriceAppON = reader("V17").ToString()
                    RetItem.SubPriceAppON = reader("V18").ToString()
                    ' These master prices are only defaults. MRP substitution, the multi-price
                    ' list, the party price structure and the price loaders below can each replace
                    ' them, in that order.
                    RetItem.MainSalePrice = reader("V19").ToString()
                    RetItem.AltSalePrice = reader("V20").ToString()
                    RetItem.SubSalePrice = reader("V21").ToString()
                    RetItem.MainPurPrice = reader("V22").ToString()
                    RetItem.AltPurPrice = reader("V23").ToString()
                    RetItem.SubPurPrice = reader("V24").ToString()
                    RetItem.MainMRPPrice = reader("V25").ToString()
                    RetItem.AltMRPPrice = reader("V26").ToString()
                    RetItem.SubMRPPrice = reader("V27").ToString()
                    RetItem.DefUnitSale = reader("V38").ToString()
                    RetItem.DefUnitPur = reader("V39").ToString()
                    RetItem.TaxCategory = reader("V40").ToString()
                    RetItem.SaleDisount = reader("V41").ToString()
                    RetItem.PurDiscount = reader("V42").ToString()
                    RetItem.SaleMarkup = reader("V43").ToString()
                    RetItem.PurMarkup = reader("V44").ToString()
                    RetItem.TypeOfItem = reader("V45").ToString()
                    RetItem.SaleSpcDiscount = reader("V49").ToString()
                    RetItem.PurSpcDiscount = reader("V50").ToString()
                    RetItem.SaleSpcMarkup = reader("V51").ToString()
                    RetItem.PurSpcMarkup = reader("V52").ToString()
                    RetItem.PickItemInfo = reader("V53").ToString()
                    RetItem.SalemanMode = reader("V54").ToString()
                    RetItem.SalemanCommission = reader("V55").ToString()
                    RetItem.StkValuation = reader("V56").ToString()
                    RetItem.SaleNotionalValue = reader("V57").ToString()
                    RetItem.PurNotionalValue = reader("V58").ToString()
                    RetItem.AutoAliasSrNo = reader("V59").ToString()
                    RetItem.ExpiryDays = reader("V60").ToString()
                    ' Three salesman slots, matched by position: V61–V63 fill the name fields,
                    ' V64–V66 the applied-on fields and V67–V69 the mode fields.
                    RetItem.udtSalemanDetails.SalesmanName1 = reader("V61").ToString()
                    RetItem.udtSalemanDetails.SalesmanName2 = reader("V62").ToString()
                    RetItem.udtSalemanDetails.SalesmanName3 = reader("V63").ToString()
                    RetItem.udtSalemanDetails.SalesManAppliedOn1 = reader("V64").ToString()
                    RetItem.udtSalemanDetails.SalesManAppliedOn2 = reader("V65").ToString()
                    RetItem.udtSalemanDetails.SalesManAppliedOn3 = reader("V66").ToString()
                    RetItem.udtSalemanDetails.Mode1 = reader("V67").ToString()
                    RetItem.udtSalemanDetails.Mode2 = reader("V68").ToString()
                    RetItem.udtSalemanDetails.Mode3 = reader("V69").ToString()

                    RetItem.SpcSalesAcc = reader("B1").ToString()
                    RetItem.SpcPurcAcc = reader("B2").ToString()
                    RetItem.SpcDefMC = reader("B3").ToString()
                    RetItem.SpcDefVender = reader("B4").ToString()
                    RetItem.BatchWise = reader("B5").ToString()
                    RetItem.ParameterDet = reader("B6").ToString()
                    RetItem.SerialNoWise = reader("B7").ToString()
                    RetItem.MRPWise = reader("B8").ToString()
                    RetItem.MultiPriceSale = reader("B9").ToString()
                    RetItem.MultiPricePur = reader("B10").ToString()
                    RetItem.SpcSalesDisStru = reader("B11").ToString()
                    RetItem.SpcPurDisStru = reader("B12").ToString()
                    RetItem.SpcSalesMarkStru = reader("B13").ToString()
                    RetItem.SpcPurMarkStru = reader("B14").ToString()
                    RetItem.SetCritical = reader("B15").ToString()
                    RetItem.MaintainStk = reader("B18").ToString()
                    RetItem.SpcSalesAccYesNo = reader("B19").ToString()
                    RetItem.SpcPurcAccYesNo = reader("B20").ToString()
                    RetItem.SpcDefVenderYesNo = reader("B21").ToString()
                    RetItem.EnableSalemanCommision = reader("B22").ToString()
                    RetItem.StkValueMethod = reader("b23").ToString()
                    RetItem.TaxInclusiveSale = reader("B24").ToString()
                    RetItem.TaxInclusivePur = reader("b25").ToString()
                    RetItem.EnableDefaultSaleMultiPriceList = reader("b29").ToString()
                    RetItem.EnableDefaultPurchaseMultiPriceList = reader("b30").ToString()
                    RetItem.EnableSPCalConfig = reader("B32").ToString()

                    RetItem.HSNCodeGST = reader("T5").ToString()
                    RetItem.SaleCompDis = reader("T6").ToString()
                    RetItem.PurCompDis = reader("T7").ToString()
                    RetItem.SaleCompMarkup = reader("T8").ToString()
                    RetItem.PurCompMarkup = reader("T9").ToString()
                    RetItem.ItmDesc1 = reader("T1").ToString()
                    RetItem.ItmDesc2 = reader("T2").ToString()
                    RetItem.ItmDesc3 = reader("T3").ToString()
                    RetItem.ItmDesc4 = reader("T4").ToString()
                    RetItem.HSNCodeGST = reader("T5").ToString()
                    RetItem.SaleCompDis = reader("T6").ToString()
                    RetItem.PurCompDis = reader("T7").ToString()
                    RetItem.SaleCompMarkup = reader("T8").ToString()
                    RetItem.PurCompMarkup = reader("T9").ToString()
                    ' T71–T76 supply descriptions 5 to 10, continuing the T1–T4 descriptions
                    ' above.
                    RetItem.ItmDesc5 = reader("T71").ToString()
                    RetItem.ItmDesc6 = reader("T72").ToString()
                    RetItem.ItmDesc7 = reader("T73").ToString()
                    RetItem.ItmDesc8 = reader("T74").ToString()
                    RetItem.ItmDesc9 = reader("T75").ToString()
                    RetItem.ItmDesc10 = reader("T76").ToString()
                    RetItem.OptFld1 = reader("T51").ToString()
                    RetItem.OptFld2 = reader("T52").ToString()
                    RetItem.OptFld3 = reader("T53").ToString()
                    ' With TreatMRPAsSalePrice on, each unit's MRP replaces its sale price: V25 =
                    ' 120 with V19 = 100 leaves MainSalePrice at 120. The sales loaders further
                    ' down apply the same setting again to their own results.
                    If AppGlobals.InventorySettings.TreatMRPAsSalePrice Then
                        RetItem.MainSalePrice = RetItem.MainMRPPrice
                        RetItem.AltSalePrice = RetItem.AltMRPPrice
                        RetItem.SubSalePrice = RetItem.SubMRPPrice
                    End If
                    ' Val reads the leading number of the text and yields 0 for empty or
                    ' non-numeric text, so a NULL T82 or T83 becomes list 0 and "12abc" becomes
                    ' 12.
                    RetItem.DefaultSaleMultiPriceList = Val(reader("T82").ToString())
                    RetItem.DefaultPurchaseMultiPriceList = Val(reader("T83").ToString())
                    If Not IsDBNull(reader("MatCentreName").ToString) Then
                        RetItem.MatCentreName = reader("MatCentreName").ToString
                    End If
                    ' MCName takes the raw V36 value, while MatCentreName above takes the name
                    ' looked up from it.
                    RetItem.MCName = reader("V36").ToString()
                    RetItem.MainUnitName = reader("MainUnitName").ToString
                    RetItem.AltUnitName = reader("AltUnitName").ToString
                    If Not IsDBNull(reader("SubUnitName").ToString) Then
                        RetItem.SubUnitName = reader("SubUnitName").ToString
                    End If
                    If Not IsDBNull(reader("PurAccountName").ToString) Then
                        RetItem.PurAccountName = reader("PurAccountName").ToString
                    End If
                    If Not IsDBNull(reader("SalesAccountName").ToString) Then
                        RetItem.SalesAccountName = reader("SalesAccountName").ToString
                    End If
                    ' PurAccName and SalesAccName hold the raw v35 and v34 values, beside the
                    ' looked-up names in PurAccountName and SalesAccountName.
                    If Not IsDBNull(reader("PurAccountName").ToString) Then
                        RetItem.PurAccName = reader("v35").ToString
                    End If
                    If Not IsDBNull(reader("SalesAccountName").ToString) Then
                        RetItem.SalesAccName = reader("v34").ToString
                    End If

                End While
            End Using
        Catch ex As Exception
            ' Read errors are only written to the console. Execution continues into the price
            ' steps with whatever fields were filled before the failure.
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try

        ' With multi-price list mode on, the latest list entry for this item and price grid
        ' (GrdID) dated on or before VchDated overrides the main price. Sales, sales order and
        ' sales challan vouchers use SalePurType 9 and write the sale fields. Purchase, purchase
        ' order and purchase challan vouchers use SalePurType 2 and write the purchase fields.
        If SalePriceMode_MultiPriceList = True Then

            If VchTypeCode = VchType.Sales Or VchTypeCode = VchType.SalesOrder Or VchTypeCode = VchType.SalesChallan Then
                ' top 1 with order by AppDate desc picks the entry most recently in force. With
                ' entries at AppDate d1 < d2 and a voucher date between them, the d1 entry is
                ' used; an entry dated after the voucher is never seen.
                SQL = "select top 1 * from  MutiPriceList  where MasterCode = " & Master_Code & " and  GrdID = " & ItemMultiPriceGrdID & " and SalePurType =  " & 9 & " and AppDate <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "  order by AppDate desc"
            ElseIf VchTypeCode = VchType.Purchase Or VchTypeCode = VchType.PurchaseOrder Or VchTypeCode = VchType.PurchaseChallan Then
                SQL = "select top 1 * from  MutiPriceList  where MasterCode = " & Master_Code & " and  GrdID = " & ItemMultiPriceGrdID & " and SalePurType =  " & 2 & " and AppDate <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "  order by AppDate desc"
            End If

            ' CacheRecordset is shared through DatabaseHandles, so it is closed first if an
            ' earlier user left it open. ADODB raises an error when Open is called on an already
            ' open recordset.
            If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
            ' Runs against CacheConnection, unlike the party price structure queries below, which
            ' use BackupConnection.
            DatabaseHandles.CacheRecordset.Open(SQL, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
            If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                If VchTypeCode = VchType.Sales Or VchTypeCode = VchType.SalesOrder Or VchTypeCode = VchType.SalesChallan Then
                    ' Only the main-unit price comes from the list; the alternate and sub-unit
                    ' sale prices keep their earlier values.
                    RetItem.MainSalePrice = DatabaseHandles.CacheRecordset.Fields("Price").Value

                    ' Compound discount and markup override only when positive, so a 0 or blank in
                    ' the list keeps the item's own values. Notional overrides on any non-zero
                    ' value, negatives included, and CDbl makes it a number before concatenation
                    ' turns it back into text.
                    If Val(DatabaseHandles.CacheRecordset.Fields("CompDis").Value) > 0 Then RetItem.SaleCompDis = "" & DatabaseHandles.CacheRecordset.Fields("CompDis").Value

                    If Val(DatabaseHandles.CacheRecordset.Fields("CompMark").Value) > 0 Then RetItem.SaleCompMarkup = "" & DatabaseHandles.CacheRecordset.Fields("CompMark").Value

                    If Not Val(DatabaseHandles.CacheRecordset.Fields("Notional").Value) = 0 Then RetItem.SaleNotionalValue = "" & CDbl(DatabaseHandles.CacheRecordset.Fields("Notional").Value)
                ElseIf VchTypeCode = VchType.Purchase Or VchTypeCode = VchType.PurchaseOrder Or VchTypeCode = VchType.PurchaseChallan Then
                    ' The purchase side mirrors the sales branch and writes the main purchase
                    ' price and the purchase discount, markup and notional fields under the same
                    ' positive and non-zero rules.
                    RetItem.MainPurPrice = DatabaseHandles.CacheRecordset.Fields("Price").Value
                    If Val(DatabaseHandles.CacheRecordset.Fields("CompDis").Value) > 0 Then RetItem.PurCompDis = "" & DatabaseHandles.CacheRecordset.Fields("CompDis").Value
                    If Val(DatabaseHandles.CacheRecordset.Fields("CompMark").Value) > 0 Then RetItem.PurCompMarkup = "" & DatabaseHandles.CacheRecordset.Fields("CompMark").Value
                    If Not Val(DatabaseHandles.CacheRecordset.Fields("Notional").Value) = 0 Then RetItem.PurNotionalValue = "" & CDbl(DatabaseHandles.CacheRecordset.Fields("Notional").Value)
                End If
            End If
            ' Closed here so that the next step finds the shared recordset closed.
            DatabaseHandles.CacheRecordset.Close()

        End If
        ' And binds tighter than Or, so this reads: Purchase, ProformaPurchase, ServicePurchase,
        ' or PurchaseChallan with Mode "Purchase Challan". Sales vouchers never enter this chain.
        If VchTypeCode = VchType.Purchase Or VchTypeCode = VchType.ProformaPurchase Or VchTypeCode = VchType.ServicePurchase Or VchTypeCode = VchType.PurchaseChallan And Mode = "Purchase Challan" Then
            ' PartyPriceStracture is searched from most to least specific: Type 1 is item and
            ' party, Type 2 party only, Type 3 item only, Type 4 any. Each level takes the latest
            ' VchType.Purchase row dated on or before VchDated. The first level that returns a row
            ' sets PriceFoundPur, and the later levels are skipped.
            If PriceFoundPur = False Then
                If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()

                SQL = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & Master_Code & "  and PartyCode = " & LastParty & " and VchType = " & VchType.Purchase & " and Type =1 order by Dated desc"

                ' BackupConnection is used at every level of this chain.
                DatabaseHandles.CacheRecordset.Open(SQL, DatabaseHandles.BackupConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                    PriceFoundPur = True
                    ' Only the Type 1 level copies prices. Its SalePrice, altPrice and SubPrice
                    ' columns become the main, alternate and sub-unit purchase prices.
                    RetItem.MainPurPrice = DatabaseHandles.CacheRecordset.Fields("SalePrice").Value
                    RetItem.AltPurPrice = DatabaseHandles.CacheRecordset.Fields("altPrice").Value
                    RetItem.SubPurPrice = DatabaseHandles.CacheRecordset.Fields("SubPrice").Value

                    ' The three checks run in order and the last positive one wins: SalePrice 50,
                    ' altPrice 0 and SubPrice 5 give PurPriceAppON 2. If none is positive, the V17
                    ' value from Master1 stays.
                    If DatabaseHandles.CacheRecordset.Fields("SalePrice").Value > 0 Then : RetItem.PurPriceAppON = 0
                    End If

                    If DatabaseHandles.CacheRecordset.Fields("altPrice").Value > 0 Then : RetItem.PurPriceAppON = 1
                    End If

                    If DatabaseHandles.CacheRecordset.Fields("SubPrice").Value > 0 Then : RetItem.PurPriceAppON = 2
                    End If

                    ' The structure row's MRP replaces the master MRP at whichever level matches.
                    RetItem.MainMRPPrice = DatabaseHandles.CacheRecordset.Fields("MRP").Value
                    If VchTypeCode = VchType.Sales Then
                        If Val(DatabaseHandles.CacheRecordset.Fields("CompDiscount").Value) > 0 Then RetItem.SaleCompDis = DatabaseHandles.CacheRecordset.Fields("CompDiscount").Value & "+0+0+0+0+0"
                        If Val(DatabaseHandles.CacheRecordset.Fields("Markup1").Value) > 0 Then RetItem.SaleCompMarkup = DatabaseHandles.CacheRecordset.Fields("Markup1").Value & "+0+0+0+0+0"
                        RetItem.SaleNotionalValue = DatabaseHandles.CacheRecordset.Fields("Notional").Value
                    ElseIf VchTypeCode = VchType.Purchase Or VchTypeCode = VchType.ProformaPurchase Or VchTypeCode = VchType.PurchaseChallan Then

                    End If
                End If
                DatabaseHandles.CacheRecordset.Close()
            End If
            ' Type 2 has no item filter, so the latest party-wide row applies to any item. This
            ' level, like Types 3 and 4, carries only the MRP into RetItem.
            If PriceFoundPur = False Then
                If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()

                SQL = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "   and PartyCode = " & LastParty & " and VchType = " & VchType.Purchase & " and Type =2 order by Dated desc"

                DatabaseHandles.CacheRecordset.Open(SQL, DatabaseHandles.BackupConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                    PriceFoundPur = True
                    RetItem.MainMRPPrice = DatabaseHandles.CacheRecordset.Fields("MRP").Value
                    If VchTypeCode = VchType.Sales Then
                        If Val(DatabaseHandles.CacheRecordset.Fields("CompDiscount").Value) > 0 Then RetItem.SaleCompDis = DatabaseHandles.CacheRecordset.Fields("CompDiscount").Value & "+0+0+0+0+0"
                        If Val(DatabaseHandles.CacheRecordset.Fields("Markup1").Value) > 0 Then RetItem.SaleCompMarkup = DatabaseHandles.CacheRecordset.Fields("Markup1").Value & "+0+0+0+0+0"
                        RetItem.SaleNotionalValue = DatabaseHandles.CacheRecordset.Fields("Notional").Value
                    ElseIf VchTypeCode = VchType.Purchase Or VchTypeCode = VchType.ProformaPurchase Or VchTypeCode = VchType.PurchaseChallan Then

                    End If
                End If
                DatabaseHandles.CacheRecordset.Close()

            End If
            ' Type 3 matches this item for any party.
            If PriceFoundPur = False Then
                If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()

                SQL = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "   and ItemCode = " & Master_Code & "  and VchType = " & VchType.Purchase & " and Type =3 order by Dated desc"

                DatabaseHandles.CacheRecordset.Open(SQL, DatabaseHandles.BackupConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                    PriceFoundPur = True
                    RetItem.MainMRPPrice = DatabaseHandles.CacheRecordset.Fields("MRP").Value
                    If VchTypeCode = VchType.Sales Then
                        If Val(DatabaseHandles.CacheRecordset.Fields("CompDiscount").Value) > 0 Then RetItem.SaleCompDis = DatabaseHandles.CacheRecordset.Fields("CompDiscount").Value & "+0+0+0+0+0"
                        If Val(DatabaseHandles.CacheRecordset.Fields("Markup1").Value) > 0 Then RetItem.SaleCompMarkup = DatabaseHandles.CacheRecordset.Fields("Markup1").Value & "+0+0+0+0+0"
                        RetItem.SaleNotionalValue = DatabaseHandles.CacheRecordset.Fields("Notional").Value
                    ElseIf VchTypeCode = VchType.Purchase Or VchTypeCode = VchType.ProformaPurchase Or VchTypeCode = VchType.PurchaseChallan Then

                    End If
                End If
                DatabaseHandles.CacheRecordset.Close()

            End If
            ' Type 4 has neither an item nor a party filter, so the latest Type 4 purchase row
            ' applies when no narrower level matched.
            If PriceFoundPur = False Then
                If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
                SQL = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "     and VchType = " & VchType.Purchase & " and Type =4 order by Dated desc"

                DatabaseHandles.CacheRecordset.Open(SQL, DatabaseHandles.BackupConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
                    PriceFoundPur = True
                    RetItem.MainMRPPrice = DatabaseHandles.CacheRecordset.Fields("MRP").Value
                    If VchTypeCode = VchType.Sales Then
                        If Val(DatabaseHandles.CacheRecordset.Fields("CompDiscount").Value) > 0 Then RetItem.SaleCompDis = DatabaseHandles.CacheRecordset.Fields("CompDiscount").Value & "0+0+0+0+0"
                        If Val(DatabaseHandles.CacheRecordset.Fields("Markup1").Value) > 0 Then RetItem.SaleCompMarkup = DatabaseHandles.CacheRecordset.Fields("Markup1").Value & "0+0+0+0+0"
                        RetItem.SaleNotionalValue = DatabaseHandles.CacheRecordset.Fields("Notional").Value
                    ElseIf VchTypeCode = VchType.Purchase Or VchTypeCode = VchType.ProformaPurchase Or VchTypeCode = VchType.PurchaseChallan Then

                    End If
                End If
                DatabaseHandles.CacheRecordset.Close()

            End If
        End If

        ' For these voucher types a price loader supplies the sale prices, MRP, notional value,
        ' compound discount and markup, and salesman commission. This replaces everything set
        ' above for those fields. A DeliveryNote in "Job Order" mode uses LoadDLN_Price; every
        ' other type here uses LoadSale_Price.
        If VchTypeCode = VchType.Sales Or VchTypeCode = VchType.DeliveryNote Or VchTypeCode = VchType.Service Or VchTypeCode = VchType.SalesOrder Then
            Dim RetPrice As New udtPrice
            If VchTypeCode = VchType.DeliveryNote And Mode = "Job Order" Then
                ' RetItem.UnderGrp comes from the Master1 row, so the loader receives the item's
                ' group only if that read succeeded.
                RetPrice = LoadDLN_Price(Master_Code, VchDated, LastParty, VchTypeCode, RetItem.UnderGrp, ItemMultiPriceGrdID)
            Else
                RetPrice = LoadSale_Price(Master_Code, VchDated, LastParty, VchTypeCode, RetItem.UnderGrp, ItemMultiPriceGrdID)
            End If
            RetItem.MainSalePrice = RetPrice.MainPrice
            RetItem.AltSalePrice = RetPrice.AltPrice
            RetItem.SubSalePrice = RetPrice.SubPrice
            RetItem.MainMRPPrice = RetPrice.MainMRP
            RetItem.SaleNotionalValue = RetPrice.NotionalValue
            RetItem.SaleCompDis = RetPrice.Compound_Discount
            RetItem.SaleCompMarkup = RetPrice.Compound_Markup
            RetItem.SaleSaleManCommison = RetPrice.SaleManCommison

            ' The colon after Then makes this a block If, so all three MRP assignments run only
            ' when TreatMRPAsSalePrice is on. The substitution is repeated here because the loader
            ' has just replaced the sale prices.
            If AppGlobals.InventorySettings.TreatMRPAsSalePrice Then : RetItem.MainSalePrice = RetPrice.MainMRP
                RetItem.AltSalePrice = RetPrice.AltMRP
                RetItem.SubSalePrice = RetPrice.SubMRP
            End If
        End If
        ' These vouchers take their purchase prices, MRP, notional value, compound discount and
        ' markup, and commission from LoadPurchase_Price. For Purchase, ProformaPurchase and
        ' ServicePurchase this overwrites what the party price structure chain wrote, except
        ' PurPriceAppON. No MRP substitution is made on the purchase side.
        If VchTypeCode = VchType.Purchase Or VchTypeCode = VchType.ProformaPurchase Or VchTypeCode = VchType.ServicePurchase Or VchTypeCode = VchType.PurchaseOrder Then
            Dim RetPrice As New udtPrice
            RetPrice = LoadPurchase_Price(Master_Code, VchDated, LastParty, VchTypeCode, RetItem.UnderGrp, ItemMultiPriceGrdID)
            RetItem.MainPurPrice = RetPrice.MainPrice
            RetItem.AltPurPrice = RetPrice.AltPrice
            RetItem.SubPurPrice = RetPrice.SubPrice
            RetItem.MainMRPPrice = RetPrice.MainMRP
            RetItem.PurNotionalValue = RetPrice.NotionalValue
            RetItem.PurCompDis = RetPrice.Compound_Discount
            RetItem.PurCompMarkup = RetPrice.Compound_Markup
            RetItem.PurSaleManCommison = RetPrice.SaleManCommison
        End If

        ' Challans are routed by the Mode text rather than by voucher type, so either challan type
        ' can be priced on the sale or the purchase side. A Mode outside the six values tested
        ' here gets no loader.
        If VchTypeCode = VchType.SalesChallan Or VchTypeCode = VchType.PurchaseChallan Then
            ' Sale and sale-return challans use LoadSale_Price and the sale fields, with the same
            ' MRP substitution as the sales block above.
            If Mode = "Sales Challan" Or Mode = "Sales Return Challan" Then
                Dim RetPrice As New udtPrice
                RetPrice = LoadSale_Price(Master_Code, VchDated, LastParty, VchTypeCode, RetItem.UnderGrp, ItemMultiPriceGrdID)
                RetItem.MainSalePrice = RetPrice.MainPrice
                RetItem.AltSalePrice = RetPrice.AltPrice
                RetItem.SubSalePrice = RetPrice.SubPrice
                RetItem.MainMRPPrice = RetPrice.MainMRP
                RetItem.SaleNotionalValue = RetPrice.NotionalValue
                RetItem.SaleCompDis = RetPrice.Compound_Discount
                RetItem.SaleCompMarkup = RetPrice.Compound_Markup
                RetItem.SaleSaleManCommison = RetPrice.SaleManCommison

                If AppGlobals.InventorySettings.TreatMRPAsSalePrice Then : RetItem.MainSalePrice = RetPrice.MainMRP
                    RetItem.AltSalePrice = RetPrice.AltMRP
                    RetItem.SubSalePrice = RetPrice.SubMRP
                End If
            End If
            ' Purchase and purchase-return challans fill the purchase fields from
            ' LoadPurchase_Price.
            If Mode = "Purchase Challan" Or Mode = "Purchase Return Challan" Then
                Dim RetPrice As New udtPrice
                RetPrice = LoadPurchase_Price(Master_Code, VchDated, LastParty, VchTypeCode, RetItem.UnderGrp, ItemMultiPriceGrdID)
                RetItem.MainPurPrice = RetPrice.MainPrice
                RetItem.AltPurPrice = RetPrice.AltPrice
                RetItem.SubPurPrice = RetPrice.SubPrice
                RetItem.MainMRPPrice = RetPrice.MainMRP
                RetItem.PurNotionalValue = RetPrice.NotionalValue
                RetItem.PurCompDis = RetPrice.Compound_Discount
                RetItem.PurCompMarkup = RetPrice.Compound_Markup
                RetItem.PurSaleManCommison = RetPrice.SaleManCommison
            End If

            ' Goods issued after job work are priced by LoadDLN_Price into the sale fields.
            If Mode = "Issued after Job Work" Then
                Dim RetPrice As New udtPrice
                RetPrice = LoadDLN_Price(Master_Code, VchDated, LastParty, VchTypeCode, RetItem.UnderGrp, ItemMultiPriceGrdID)
                RetItem.MainSalePrice = RetPrice.MainPrice
                RetItem.AltSalePrice = RetPrice.AltPrice
                RetItem.SubSalePrice = RetPrice.SubPrice
                RetItem.MainMRPPrice = RetPrice.MainMRP
                RetItem.SaleNotionalValue = RetPrice.NotionalValue
                RetItem.SaleCompDis = RetPrice.Compound_Discount
                RetItem.SaleCompMarkup = RetPrice.Compound_Markup
                RetItem.SaleSaleManCommison = RetPrice.SaleManCommison

                If AppGlobals.InventorySettings.TreatMRPAsSalePrice Then : RetItem.MainSalePrice = RetPrice.MainMRP
                    RetItem.AltSalePrice = RetPrice.AltMRP
                    RetItem.SubSalePrice = RetPrice.SubMRP
                End If
            End If
            ' Goods received after job work are priced by LoadMRN_Price into the purchase fields.
            If Mode = "Received after Job Work" Then
                Dim RetPrice As New udtPrice
                RetPrice = LoadMRN_Price(Master_Code, VchDated, LastParty, VchTypeCode, RetItem.UnderGrp, ItemMultiPriceGrdID)
                RetItem.MainPurPrice = RetPrice.MainPrice
                RetItem.AltPurPrice = RetPrice.AltPrice
                RetItem.SubPurPrice = RetPrice.SubPrice
                RetItem.MainMRPPrice = RetPrice.MainMRP
                RetItem.PurNotionalValue = RetPrice.NotionalValue
                RetItem.PurCompDis = RetPrice.Compound_Discount
                RetItem.PurCompMarkup = RetPrice.Compound_Markup
                RetItem.PurSaleManCommison = RetPrice.SaleManCommison
            End If
        End If

        ' These voucher types are valued at cost. Every sale and purchase price, both default
        ' units and both applied-on values are reset to 0, then the main purchase and sale prices
        ' both take the ItemCosting_Main result.
        If VchTypeCode = VchType.RawMaterialsInward Or VchTypeCode = VchType.ItemReceipt _
                                             Or VchTypeCode = VchType.RawMaterialsReturn Or VchTypeCode = VchType.ItemIssue _
                                             Or VchTypeCode = VchType.P_and_L Or VchTypeCode = VchType.LessProduction Then
            RetItem.MainPurPrice = 0
            RetItem.AltPurPrice = 0
            RetItem.SubPurPrice = 0
            RetItem.MainSalePrice = 0
            RetItem.AltSalePrice = 0
            RetItem.SubSalePrice = 0
            RetItem.DefUnitPur = 0
            RetItem.PurPriceAppON = 0
            ' The cost is computed for RetItem.MasterCode with MCCode and VchDated, and Mode and
            ' txtype2 are passed through. Only the main unit gets a value, so the alternate and
            ' sub-unit prices stay 0.
            RetItem.MainPurPrice = ItemCosting_Main(RetItem.MasterCode, MCCode, VchDated, 0, 0, 0, VchTypeCode, Mode, txtype2)
            ' The sale price mirrors the cost, so both sides carry the same value: a cost of 37.5
            ' gives 37.5 for MainPurPrice and MainSalePrice.
            RetItem.MainSalePrice = RetItem.MainPurPrice
            RetItem.DefUnitSale = 0
            RetItem.SalePriceAppON = 0
        ElseIf VchTypeCode = VchType.SalesChallan Or VchTypeCode = VchType.PurchaseChallan Then
            ' Every other challan Mode takes this path, including both job-work modes, so for
            ' those modes the costing result replaces what their loader set above.
            If Not (Mode = "Purchase Challan") And Not (Mode = "Sales Challan") And Not (Mode = "Purchase Return Challan") And Not (Mode = "Sales Return Challan") Then '- At time of HSN updation mode is showing Challan Type  so this line is added
                RetItem.MainPurPrice = 0
                RetItem.AltPurPrice = 0
                RetItem.SubPurPrice = 0
                RetItem.MainSalePrice = 0
                RetItem.AltSalePrice = 0
                RetItem.SubSalePrice = 0
                RetItem.DefUnitPur = 0
                RetItem.PurPriceAppON = 0
                RetItem.MainPurPrice = ItemCosting_Main(RetItem.MasterCode, MCCode, VchDated, 0, 0, 0, VchTypeCode, Mode, txtype2)
                RetItem.MainSalePrice = RetItem.MainPurPrice
                RetItem.DefUnitSale = 0
                RetItem.SalePriceAppON = 0
            End If
        End If

        ' The item is returned even after a failed Master1 read, holding defaults plus whatever
        ' price steps succeeded. Errors from the ADODB steps, the loaders and the costing call are
        ' not caught here and reach the caller.
        Return RetItem
    End Function
End Class
