''' <summary>
''' Opens a company's two files for an add-on (ActivateAddOn / DeActivateAddOn) and saves masters
''' into Master1 and the tables beside it, in the columns that NewMasterService, MasterService and
''' the master lists read back. The account, item, tax category and sale/purchase type structures
''' are NewMasterService's, reached here through the base class; the others are declared below.
''' A Set…Master call with MasterCode 0 adds a master under the next free code (5000 and up, the
''' codes below being the program's own); with a code it saves over that master. Each returns
''' "Saved" or the reason it saved nothing, and leaves the code written in AfterSaveMasterCode.
''' </summary>
Public Class MasterConfig
    Inherits NewMasterService

    ''' <summary>The code of the master the last Set…Master call wrote; 0 when it wrote none.</summary>
    Public AfterSaveMasterCode As Long
    Private ReadOnly MasterSrv As New MasterService

#Region "Enums"
    ''' <summary>
    ''' Master types, the MasterType column of Master1. The names callers use for one type stand
    ''' side by side with the same value.
    ''' </summary>
    Public Enum eMasterType
        AccountGroup = 1
        Account_Group = 1
        Account = 2
        PARTY = 2
        CostCenterGroup = 3
        CostCenter = 4
        ItemGroup = 5
        Item_Group = 5
        Item = 6
        Items = 6
        ItemName = 6
        ItemMaster = 6
        Currency = 7
        Item_Unit = 8
        Unit = 8
        Bill_Sundry = 9
        Material_Center_Group = 10
        MCGroup = 10
        Material_Center = 11
        MC = 11
        MCName = 11
        Sale_Type = 13
        Purchase_Type = 14
        ''' <summary>Passed by the purchase order report as the voucher type of its series (13).</summary>
        SeriesName = 13
        Item_BOM = 15
        SalesMan = 19
        Voucher_Type = 21
        ''' <summary>The master type of a voucher series, and the voucher type of a sales series.</summary>
        VoucherSeries = 21
        SaleSeries = GlobalConstant.SALE
        Tax_Category = 25
        Country = GlobalConstant.ConstMasterCountry
        Countries = GlobalConstant.ConstMasterCountry
        State = GlobalConstant.ConstMasterState
        States = GlobalConstant.ConstMasterState
        Transport = GlobalConstant.ConstTransport
        Customers = 101
        AccountCategory = 101
        Category = 121
        ItemCategory = 121
        ''' <summary>The item category as the process-wise report passes it.</summary>
        RateLocation = 121
        City = GlobalConstant.ConstDefF3City
        StandardNarration = GlobalConstant.Master_StdNarr
        Bin = GlobalConstant.ConstMasterBin
        ProcessMaster = 206
        ''' <summary>The process and its category as the process-wise reports pass them.</summary>
        Parameter2 = 206
        Parameter1 = 207
        ProcessGroup = 207
        ProcessBOM = 208
        MasterTestCertificate = GlobalConstant.ConstMasterTestCertificate
        PaymentReminder = GlobalConstant.ConstMasterPaymentReminder
        Bill_Reference_Group = 115
        ''' <summary>The names the stock journal report passes (MixReport.StockJournalParm): its item category and
        ''' group, the material centre of a line, and the process master ("Cutting Process").</summary>
        ItemCate = Category
        ItemGrp = ItemGroup
        MachineName = Material_Center
        ''' <summary>The material centre as the indent-wise statement (MixReport2.loadIndentwiseStatementReportParadet) passes it.</summary>
        Machine = Material_Center
        Member = ProcessMaster
    End Enum

    ' An item group's ParameterConfigType: 0 reads the common parameter configuration (the
    ' ParameterConfig row of group -1), any other value the group's own row. Each report names
    ' the common value in its own way.
    Public Enum EnumGrpCategory
        DefaultConfig = 0
        GroupConfig = 1
    End Enum
    Public Enum ItemConfigType
        udtMasterItemGrp_ItemGrp = 0
    End Enum
    Public Enum enmMasterItemGrp
        No = 0
    End Enum
    Public Enum enumItemGrpParameterTypes
        None = 0
    End Enum
    Public Enum ParameterWiseConfig
        NoParameter = 0
    End Enum
    Public Enum ParameterConfigurationType
        DefaultParameter = 0
    End Enum
    Public Enum ParameterConfig_Type
        Bottom_up = 0
    End Enum
    Public Enum Global_ConfigType
        ConfigAsPerGroups = 0
    End Enum
    Public Enum ENUM_ITEMCONFIG
        NOTAPPLICABLE = 0
    End Enum
    Public Enum udtParameterConfigType
        Paramaterwise = 0
        ItemGroupLevel = 0
    End Enum
    Public Structure udtParConfigType
        Dim ParameterConfigType As Integer
        Public Enum ParameterType
            ParByMaterial = 0
        End Enum
    End Structure
#End Region

#Region "Structures"
    Public Structure udtMasterAccGrp
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrimaryGrp As Boolean
        Dim UnderGrp As Long
    End Structure

    Public Structure udtMasterItemGrp
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrimaryGrp As Boolean
        Dim UnderGrp As Long
        Dim ParameterConfigType As Integer
        Public Enum ParameterConfigTypes
            Normal = 0
            GroupWise = 1
        End Enum
    End Structure

    Public Structure udtMasterMCGrp
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrimaryGrp As Boolean
        Dim UnderGrp As Long
    End Structure

    Public Structure udtMasterMC
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrintName As String
        Dim Group As Long
        Dim StockAccount As Long
        Dim ReflectBSheet As Boolean
    End Structure

    Public Structure udtMasterUnit
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrintName As String
        Dim GSTEReturn As String
        Dim EWayBill As String
        Dim EInvoice As String
    End Structure

    ''' <summary>A currency: Name its symbol, PrintName its name and SubString its fraction's, as amounts are worded in it.</summary>
    Public Structure udtMasterCurrency
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrintName As String
        Dim SubString As String
        Dim ConvMode As Integer
    End Structure

    ''' <summary>A master of a type with no fields of its own (bank, transporter, ...), saved under MasterType.</summary>
    Public Structure udtMasterGeneral
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrintName As String
        Dim MasterType As Integer
    End Structure

    Public Structure udtMasterBillSundry
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrintName As String
        Dim Type As Integer
        Dim Nature As Integer
        Dim BSFedAs As Integer
        Dim BSPercentAppliedOn As Integer
        Dim BSCalculatedOn As Integer
        Dim DefaultValue As Double
        Dim PrvBSNo As Integer
        Dim BSCalAccount As Long
        Dim SubTotalHeading As String
        Dim ConsolidateBSAmt As Boolean
        Dim SaleAffectAccounting As Boolean
        Dim SaleSpcAccHere As Boolean
        Dim SaleAdjustInAmt As Boolean
        Dim SaleSpcPartyHere As Boolean
        Dim SaleAdjustPartyAmt As Boolean
        Dim PurAffectAccounting As Boolean
        Dim PurSpcAccHere As Boolean
        Dim PurAdjustInAmt As Boolean
        Dim PurSpcPartyHere As Boolean
        Dim PurAdjustPartyAmt As Boolean
        Dim SaleAccHeadPost As Long
        Dim PurAccHeadPost As Long
        Dim SalePartyHeadPost As Long
        Dim PurPartyHeadPost As Long
        Dim AffectGoodsInSale As Boolean
        Dim AffectGoodsInPurchase As Boolean
        Dim AffectGoodsInMatIssue As Boolean
        Dim AffectGoodsInMatReceipt As Boolean
        Dim AffectGoodsInStkTransfer As Boolean
    End Structure

    ''' <summary>One line of a bill of material: Type 1 a raw material consumed, 2 a by-product, 3 a bill sundry.</summary>
    Public Structure udtMasterBOMDetail
        Dim SrNo As Integer
        Dim Type As Integer
        Dim MasterCode As Long
        Dim Qty As Double
        Dim Unit As Long
        Dim YesNo As Boolean
        Dim SubBom As Long
        Dim ParamYesNo As Boolean
        Dim Param1 As String
        Dim Param2 As String
        Dim Param3 As String
        Dim Param4 As String
        Dim Param5 As String
        Dim BomType As Integer
        Dim WastageQty As Double
        Dim WastageUnit As Long
    End Structure

    Public Structure udtMasterBOM
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim ItemProduce As Long
        Dim Unit As Long
        Dim Qty As Double
        Dim DefaultMCGenerate As Long
        Dim DefaultMCConsume As Long
        Dim MarkupStructure As Long
        Dim ProcessMaster As Long
        Dim CompoundMarkup As String
        Dim BOMParam1 As String
        Dim BOMParam2 As String
        Dim BOMParam3 As String
        Dim BOMParam4 As String
        Dim BOMParam5 As String
        Dim EnableParameter As Boolean
        Dim EnableMCGenerate As Boolean
        Dim EnableMCConsume As Boolean
        Dim udtMasterBOMRawConsumedDetails() As udtMasterBOMDetail
        Dim udtMasterBOMByProductDetails() As udtMasterBOMDetail
        Dim udtMasterBOMBillSundryDetails() As udtMasterBOMDetail
    End Structure

    Public Structure udtMasterSalesMan
        Dim MasterCode As Long
        Dim Name As String
        Dim AliasName As String
        Dim PrintName As String
        Dim Add1 As String
        Dim Add2 As String
        Dim Add3 As String
        Dim Add4 As String
        Dim Telno As String
        Dim MobNo As String
        Dim Email As String
        Dim CommDetails As Boolean
        Dim CommMode As Long
        Dim Commision As Double
        Dim CommFrz As Boolean
        Dim SalesManCreditAcc As Long
        Dim SalesManDebitSaleAcc As Long
        Dim SalesManDebitSaleAmt As Long
        Dim SalesManAppliedOn As Integer
        Dim SalesManDebitPurAcc As Long
        Dim SalesManDebitPurAmt As Long
        Dim SalesManType As Integer
        Dim SalesManDebitReceiptMode As Long
        Dim SalesManDebitReceiptAcc As Long
        Dim SalesManDebitPaymentMode As Long
        Dim SalesManDebitPaymentAcc As Long
    End Structure

    Public Structure udtMasterPaymentReminder
        Dim MasterCode As Long
        Dim PaymentReminderFor As Integer
    End Structure
#End Region

#Region "Company"
    ''' <summary>
    ''' Opens a company for an add-on as the program opens one (CompanyInfo.ActiveDatase, which
    ''' also loads the company's record and settings): the year file under the first connection
    ''' string (TallyToDollar's DollarConn, where Master1 is), the company file under the second, for
    ''' the model named ("Acc_Model" or "SQL_Model"). Returns "Sucess"; when the files cannot be
    ''' opened ActiveDatase has shown the error, and this says so.
    ''' </summary>
    Public Function ActivateAddOn(ByVal FYConnectionString As String, ByVal CompanyConnectionString As String, ByVal Model As String) As String
        If AppGlobals.Company.ActiveDatase(CompanyConnectionString, FYConnectionString, Model) Then Return "Sucess"
        Return "The company files could not be opened."
    End Function

    Public Sub DeActivateAddOn()
        AppGlobals.Company.DeActiveDatase()
    End Sub

    ''' <summary>Compacts the Jet file SourceDB through TempDB, which then replaces it.</summary>
    Public Sub CompactDatabase(ByVal SourceDB As String, ByVal TempDB As String, ByVal Password As String)
        Dim JetEngine As Object = CreateObject("JRO.JetEngine")
        If System.IO.File.Exists(TempDB) Then System.IO.File.Delete(TempDB)
        JetEngine.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SourceDB & ";Jet OLEDB:Database Password=" & Password,
                                  "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TempDB & ";Jet OLEDB:Database Password=" & Password)
        System.IO.File.Copy(TempDB, SourceDB, True)
        System.IO.File.Delete(TempDB)
    End Sub
#End Region

#Region "Save"
    ''' <summary>Account group: B1 primary.</summary>
    Public Function SetAccountGrpMaster(ByVal Grp As udtMasterAccGrp, ByVal UserName As String) As String
        Return SaveMaster(Grp.MasterCode, eMasterType.AccountGroup, Grp.Name, Grp.AliasName, Grp.Name, Grp.UnderGrp, Nothing, "B1", Grp.PrimaryGrp)
    End Function

    ''' <summary>Item group: B1 primary, V21 its ParameterConfigType.</summary>
    Public Function SetItemGrpMaster(ByVal Grp As udtMasterItemGrp, ByVal UserName As String) As String
        Return SaveMaster(Grp.MasterCode, eMasterType.ItemGroup, Grp.Name, Grp.AliasName, Grp.Name, Grp.UnderGrp, Nothing, "B1", Grp.PrimaryGrp, "V21", Grp.ParameterConfigType)
    End Function

    ''' <summary>Material centre group: V1 primary.</summary>
    Public Function SetMCGrpMaster(ByVal Grp As udtMasterMCGrp, ByVal UserName As String) As String
        Return SaveMaster(Grp.MasterCode, eMasterType.MCGroup, Grp.Name, Grp.AliasName, Grp.Name, Grp.UnderGrp, Nothing, "V1", Grp.PrimaryGrp)
    End Function

    ''' <summary>
    ''' Material centre: ParentGrp its group, V1 stock account, B1 reflected in the balance sheet. A
    ''' centre without a default bin (a bin master, V1 its centre, B2 True: the one a voucher line's
    ''' stock goes to, MasterService.MasterMC2BinDefCode) gets one under its own name.
    ''' </summary>
    Public Function SetMCMaster(ByVal MC As udtMasterMC, ByVal UserName As String) As String
        Dim Result As String = SaveMaster(MC.MasterCode, eMasterType.MC, MC.Name, MC.AliasName, MC.PrintName, MC.Group, Nothing, "V1", MC.StockAccount, "B1", MC.ReflectBSheet)
        Dim MCCode As Long = AfterSaveMasterCode
        If Result = "Saved" AndAlso MasterSrv.MasterMC2BinDefCode(MCCode) = 0 Then
            Result = SaveMaster(0, eMasterType.Bin, MC.Name, "", MC.Name, 0, Nothing, "V1", MCCode, "B2", True)
            AfterSaveMasterCode = MCCode
        End If
        Return Result
    End Function

    ''' <summary>Unit: T1 its GST unit (UQC), T2 e-way bill unit, T3 e-invoice unit.</summary>
    Public Function SetUnitMaster(ByVal Unit As udtMasterUnit, ByVal UserName As String) As String
        Return SaveMaster(Unit.MasterCode, eMasterType.Unit, Unit.Name, Unit.AliasName, Unit.PrintName, 0, Nothing, "T1", Unit.GSTEReturn, "T2", Unit.EWayBill, "T3", Unit.EInvoice)
    End Function

    ''' <summary>
    ''' Currency: T1 its fraction's name, read with PrintName by the amount-in-words print fields and
    ''' the currency list; V1 its conversion mode (0 BPA, else APB).
    ''' </summary>
    Public Function SetCurrencyMaster(ByVal Curr As udtMasterCurrency, ByVal UserName As String) As String
        Return SaveMaster(Curr.MasterCode, eMasterType.Currency, Curr.Name, Curr.AliasName, Curr.PrintName, 0, Nothing, "T1", Curr.SubString, "V1", Curr.ConvMode)
    End Function

    Public Function SetGeneralMaster(ByVal General As udtMasterGeneral, ByVal UserName As String) As String
        Return SaveMaster(General.MasterCode, General.MasterType, General.Name, General.AliasName, General.PrintName, 0, Nothing)
    End Function

    ''' <summary>
    ''' Bill sundry: V1 type, V2 nature, V3 fed as, V4 % applied on, V5 calculated on, V6 default
    ''' value, V7 previous sundry number, V8 calculation account, V9/V10 sale/purchase account head,
    ''' V11/V12 sale/purchase party head, T1 sub-total heading, B1 to B16 the flags in the order of
    ''' the structure.
    ''' </summary>
    Public Function SetBillSundryMaster(ByVal BS As udtMasterBillSundry, ByVal UserName As String) As String
        With BS
            Return SaveMaster(.MasterCode, eMasterType.Bill_Sundry, .Name, .AliasName, .PrintName, 0, Nothing,
                "V1", .Type, "V2", .Nature, "V3", .BSFedAs, "V4", .BSPercentAppliedOn, "V5", .BSCalculatedOn, "V6", .DefaultValue,
                "V7", .PrvBSNo, "V8", .BSCalAccount, "V9", .SaleAccHeadPost, "V10", .PurAccHeadPost, "V11", .SalePartyHeadPost,
                "V12", .PurPartyHeadPost, "T1", .SubTotalHeading, "B1", .ConsolidateBSAmt, "B2", .SaleAffectAccounting,
                "B3", .SaleSpcAccHere, "B4", .SaleAdjustInAmt, "B5", .SaleSpcPartyHere, "B6", .SaleAdjustPartyAmt,
                "B7", .PurAffectAccounting, "B8", .PurSpcAccHere, "B9", .PurAdjustInAmt, "B10", .PurSpcPartyHere,
                "B11", .PurAdjustPartyAmt, "B12", .AffectGoodsInSale, "B13", .AffectGoodsInPurchase, "B14", .AffectGoodsInMatIssue,
                "B15", .AffectGoodsInMatReceipt, "B16", .AffectGoodsInStkTransfer)
        End With
    End Function

    ''' <summary>
    ''' Tax category: V1 type, V2 IGST, V3 CGST, V4 SGST (the columns the tax category list reads),
    ''' V5 zero-tax type, then the basis; its dated rates go to TaxCateChangeTax.
    ''' </summary>
    Public Function SetTaxCategoryMaster(ByVal Tax As udtMasterTaxCategory, ByVal UserName As String) As String
        Dim Rows As New DetailRows("TaxCateChangeTax.MasterCode")
        If Tax.Info IsNot Nothing Then
            For Each R As udtMasterCateTaxChange In Tax.Info
                If R.SrNo > 0 Then Rows.Add("INSERT INTO TaxCateChangeTax (MasterCode,SrNo,WEF,IGSTTax,CGSTTax,SGSTTax,TaxType,PriceBaseTaxBasis) VALUES (@Code,?,?,?,?,?,?,?)",
                                            R.SrNo, R.WEF, R.IGSTPer, R.CGSTPer, R.SGSTPer, R.TaxType, R.PriceBaseTaxBasis)
            Next
        End If
        With Tax
            Return SaveMaster(.MasterCode, eMasterType.Tax_Category, .Name, "", .Name, 0, Rows,
                "V1", .Type, "V2", .TaxIGST, "V3", .TaxCGST, "V4", .TaxSGST, "V5", .ZeroTaxType, "V6", .CalTaxOn,
                "V7", .BasisAmt, "V8", .BasisIGST, "V9", .BasisCGST, "V10", .BasisSGST, "V11", .BasisAppOn, "V12", .BasisCondition,
                "V13", .CessPer, "V14", .ACessPer, "V15", .CessAccPost, "V16", .ACessAccPost, "V17", .StockAccount,
                "T1", .TaxMRPName, "B1", .TaxOnMRP, "B2", .TaxChange, "B3", .EnableGrid)
        End With
    End Function

    Public Function SetSaleTypeMaster(ByVal SType As udtMasterSalePurchaseType, ByVal UserName As String) As String
        Return SaveSalePurchaseType(SType, eMasterType.Sale_Type)
    End Function

    Public Function SetPurchaseTypeMaster(ByVal PType As udtMasterSalePurchaseType, ByVal UserName As String) As String
        Return SaveSalePurchaseType(PType, eMasterType.Purchase_Type)
    End Function

    ''' <summary>
    ''' Sale or purchase type: V5 the kind of transaction (STPTTypeTrans_*), V4 tax type, V6 region
    ''' (0 local, which the type lists show as Local), V8 to V10 the CGST, SGST and IGST rates, V16
    ''' to V18 their accounts, T1/T2 invoice heading and description; its tax lines go to MasterSTPTMultiTax.
    ''' </summary>
    Private Function SaveSalePurchaseType(ByVal T As udtMasterSalePurchaseType, ByVal MasterType As Integer) As String
        Dim Rows As New DetailRows("MasterSTPTMultiTax.MasterCode")
        If T.stptMultitax IsNot Nothing Then
            For Each R As udtMasterSTPTMultiTax In T.stptMultitax
                If R.SrNo > 0 Then Rows.Add("INSERT INTO MasterSTPTMultiTax (MasterCode,SrNo,Taxtype,CGSTPer,SGSTPer,IGSTPer,Type,SaleAcc,CGSTAcc,SGSTAcc,IGSTAcc) VALUES (@Code,?,?,?,?,?,?,?,?,?,?)",
                                            R.SrNo, R.Taxtype, R.CGSTPer, R.SGSTPer, R.IGSTPer, R.Type, R.SaleAcc, R.CGSTAcc, R.SGSTAcc, R.IGSTAcc)
            Next
        End If
        With T
            Return SaveMaster(.MasterCode, MasterType, .Name, "", .Name, 0, Rows,
                "V1", .AccInfo, "V2", .GoodsAcc, "V3", .ServiceAcc, "V4", .TaxType, "V5", .TypeTrans, "V6", .Region,
                "V7", .TaxRate, "V8", .CGST, "V9", .SGST, "V10", .IGST, "V11", .Cess, "V12", .AdCess, "V13", .PortalName,
                "V14", .CalTaxOn, "V15", .TaxMRPMode, "V16", .TaxAccCGST, "V17", .TaxAccSGST, "V18", .TaxAccIGST,
                "V19", .TaxAccCess, "V20", .TaxAccAddcess, "T1", .InvHeading, "T2", .InvDescription, "B1", .SaleECom,
                "B2", .SupplyNotify, "B3", .CalMRP, "B4", .TaxInclu, "B5", .HideTaxRate, "B6", .AdjTaxInSale, "B7", .SkipGST)
        End With
    End Function

    ''' <summary>Salesman: V1 commission, V8 its type, the accounts in V3 to V13, the address as an account's, T6 the mobile its reports read.</summary>
    Public Function SetSaleManMaster(ByVal SM As udtMasterSalesMan, ByVal UserName As String) As String
        With SM
            Return SaveMaster(.MasterCode, eMasterType.SalesMan, .Name, .AliasName, .PrintName, 0, Nothing,
                "V1", .Commision, "V2", .CommMode, "V3", .SalesManCreditAcc, "V4", .SalesManDebitSaleAcc, "V5", .SalesManDebitSaleAmt,
                "V6", .SalesManAppliedOn, "V7", .SalesManDebitPurAcc, "V8", .SalesManType, "V9", .SalesManDebitPurAmt,
                "V10", .SalesManDebitReceiptMode, "V11", .SalesManDebitReceiptAcc, "V12", .SalesManDebitPaymentMode,
                "V13", .SalesManDebitPaymentAcc, "T2", .Add1, "T3", .Add2, "T4", .Add3, "T5", .Add4, "T8", .Email,
                "T14", .Telno, "T6", .MobNo, "B1", .CommDetails, "B2", .CommFrz)
        End With
    End Function

    ''' <summary>
    ''' Bill of material: V1 item produced, V2 its unit, V5 quantity (as the BOM list reads it), V3/V4 the default material
    ''' centres; its lines go to BomMaster under BomCode (Type 1 consumed, 2 by-product, 3 sundry).
    ''' </summary>
    Public Function SetBomMaster(ByVal Bom As udtMasterBOM, ByVal UserName As String) As String
        Dim Rows As New DetailRows("BomMaster.BomCode")
        For Each Lines As udtMasterBOMDetail() In {Bom.udtMasterBOMRawConsumedDetails, Bom.udtMasterBOMByProductDetails, Bom.udtMasterBOMBillSundryDetails}
            If Lines Is Nothing Then Continue For
            For Each L As udtMasterBOMDetail In Lines
                If L.MasterCode <> 0 Then Rows.Add("INSERT INTO BomMaster (BomCode,ItemProduce,Srno,Type,MasterCode,Qty,unit,B1,SubBom,B2,Param1,Param2,Param3,Param4,Param5,BomType,WastageQty,WastageUnit) VALUES (@Code,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
                                                                Bom.ItemProduce, L.SrNo, L.Type, L.MasterCode, L.Qty, L.Unit, L.YesNo, L.SubBom, L.ParamYesNo,
                                                                L.Param1, L.Param2, L.Param3, L.Param4, L.Param5, L.BomType, L.WastageQty, L.WastageUnit)
            Next
        Next
        With Bom
            Return SaveMaster(.MasterCode, eMasterType.Item_BOM, .Name, .AliasName, .Name, 0, Rows,
                "V1", .ItemProduce, "V2", .Unit, "V3", .DefaultMCConsume, "V4", .DefaultMCGenerate, "V5", .Qty,
                "V6", .MarkupStructure, "V7", .ProcessMaster, "T1", .BOMParam1, "T2", .BOMParam2, "T3", .BOMParam3,
                "T4", .BOMParam4, "T5", .BOMParam5, "T6", .CompoundMarkup, "B1", .EnableParameter, "B2", .EnableMCGenerate,
                "B3", .EnableMCConsume)
        End With
    End Function

    ''' <summary>
    ''' Item: the columns LoadItemInfo_Vch_ole and the item list read (V1/V4/V8 units, V2 opening
    ''' quantity, V19/V22/V25 prices, V40 tax category, T5 HSN code, B18 maintain stock). The opening
    ''' quantity is MainOpnStkValue and its value MainOpnBal (V3), as the Tally import hands them; an
    ''' absent alternate unit is the main unit and an absent sub unit the alternate, as the import
    ''' saves a unit-less item. Its opening in each material centre (OpnItm) goes to MasterOpnItem
    ''' (V1 to V3 the quantities, V4 the value), which the stock balances read and its day-end stock
    ''' ledger (RecalculateBalance.UpdateLedgers), which the stock reports read, opens with.
    ''' </summary>
    Public Function SetItemMaster(ByVal Itm As udtMasterItem, ByVal UserName As String) As String
        Dim Rows As New DetailRows("MasterOpnItem.MasterCode1")
        Dim AltUnit As Long = IIf(Itm.AltUnit = 0, Itm.MainUnit, Itm.AltUnit)
        If Itm.OpnItm IsNot Nothing Then
            For Each O As udtMasterOpnItem In Itm.OpnItm
                If O.MC <> 0 Then Rows.Add("INSERT INTO MasterOpnItem (SrNo,MasterCode1,MasterCode2,V1,V2,V3,V4) VALUES (?,@Code,?,?,?,?,?)", Rows.Rows.Count + 1, O.MC, O.MainQty, O.AltQty, O.SubQty, O.Amt)
            Next
        End If
        With Itm
            SetItemMaster = SaveMaster(.MasterCode, eMasterType.Item, .Name, .AliasName, .PrintName, .UnderGrp, Rows,
                "V1", .MainUnit, "V2", .MainOpnStkValue, "V3", .MainOpnBal, "V4", AltUnit, "V5", .AltConFact,
                "V6", .AltConType, "V8", IIf(.SubUnit = 0, AltUnit, .SubUnit), "V9", .SubConFact, "V10", .subConType, "V19", .MainSalePrice,
                "V20", .AltSalePrice, "V21", .SubSalePrice, "V22", .MainPurPrice, "V23", .AltPurPrice, "V24", .SubPurPrice,
                "V25", .MainMRPPrice, "V26", .AltMRPPrice, "V27", .SubMRPPrice, "V40", .TaxCategory, "V45", .TypeOfItem,
                "T1", .ItmDesc1, "T2", .ItmDesc2, "T3", .ItmDesc3, "T4", .ItmDesc4, "T5", .HSNCodeGST,
                "B5", .BatchWise, "B6", .ParameterDet, "B7", .SerialNoWise, "B8", .MRPWise, "B18", .MaintainStk,
                "V34", .SalesAccName, "V35", .PurAccName, "B1", .SpcSalesAcc, "B2", .SpcPurcAcc)
        End With
        If SetItemMaster = "Saved" Then AppGlobals.BalanceRecalculator.UpdateLedgers(New Dictionary(Of Long, Date) From {{AfterSaveMasterCode, Date.MinValue}})
    End Function

    ''' <summary>
    ''' Account: the Master1 columns LoadAccMaster reads, V12 the opening balance signed as balances
    ''' are (a debit below zero), one MultiCurrency row a currency (debit above zero, as the account
    ''' list reads it), in its Master2 row the columns LoadAccMaster reads there and, billwise, its
    ''' opening references in MasterOpening (VchCode 0, each under its RefCode or the next free one, which a
    ''' voucher's adjusting bill takes up; the references its vouchers made stay).
    ''' </summary>
    Public Function SetAccountMaster(ByVal Acc As udtMasterAcc, ByVal UserName As String) As String
        Dim Rows As New DetailRows("MultiCurrency.Code", "MasterOpening.VchCode = 0 AND MasterCode")
        Dim SNo As Integer = 0
        Dim RefCode As Long = 0
        If Acc.OpnInfoMultiCurr IsNot Nothing Then
            For Each C As udtMasterMultiCurrOp In Acc.OpnInfoMultiCurr
                If C.Currency = 0 And C.OpBalRs = 0 Then Continue For
                SNo = SNo + 1
                Rows.Add("INSERT INTO MultiCurrency (SNo,Code,Currency,OpBal,DC,OpBalRs) VALUES (?,@Code,?,?,?,?)", SNo, C.Currency, C.OpBalCurr, C.DC, IIf(C.DC = 2, -C.OpBalRs, C.OpBalRs))
                If Acc.BillByBill = False Or C.AccRef Is Nothing Then Continue For
                For Each R As AccountingVoucherUDT.udtMasterOpn In C.AccRef
                    If R.SrNo = 0 Then Continue For
                    If RefCode = 0 Then RefCode = New AccountingVoucherUDT().GetMax_RefCode()
                    If R.RefCode = 0 Then R.RefCode = RefCode : RefCode = RefCode + 1
                    Rows.Add("INSERT INTO MasterOpening (MasterCode,Method,MasterType,RefCode,SrNo,Refno,Dated,DebitAmt,CreditAmount,Amount,DC,DueDate,MultiAmount,Narration,RefGrp,Saleman1,Saleman2,Saleman3,MultiCurSymbol,OrginalBillAmt,EnableSaleman1,EnableSaleman2,EnableSaleman3,DefCurrAmt,CurrCode,CurrRate,NepaliDate,NepaliFY) VALUES (@Code,?,2,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
                                           R.Method, R.RefCode, R.SrNo, R.RefNo, R.Dated, R.DebitAmt, R.CreditAmt, R.Amount, R.DC_Nature, R.DueDate, R.MiltiCurrAmt,
                                           R.Narration, R.RefGrp, R.SaleMan1, R.SaleMan2, R.SaleMan3, R.MultiCur, R.OrgnalBillAmt, R.SaleManEnable1,
                                           R.SaleManEnable2, R.SaleManEnable3, R.DefCurrencyAmt, R.CurrencyCode, R.CurrencyRate, R.NepaliDate, R.NepaliFY)
                Next
            Next
        End If
        If SNo = 0 And Acc.OpnBal <> 0 Then Rows.Add("INSERT INTO MultiCurrency (SNo,Code,Currency,OpBal,DC,OpBalRs) VALUES (1,@Code,?,?,?,?)", Acc.MultiDefCurr, Acc.OpnBal, Acc.OpnBalDRCR, IIf(Acc.OpnBalDRCR = 2, -Acc.OpnBal, Acc.OpnBal))
        With Acc
            SetAccountMaster = SaveMaster(.MasterCode, eMasterType.Account, .Name, .AliasName, .PrintName, .UnderGrp, Rows,
                "V1", .OpnBal, "V2", .CountryName, "V3", .CreditDayPur, "V4", .CreditDaySale, "V5", .DefaultSaleType,
                "V6", .OpnBalDRCR, "V7", .PrvBal, "V8", .PrvBalDRCR, "V9", .DefaultPurcType, "V10", .StateName, "V11", .TypeDealer,
                "V12", IIf(.OpnBalDRCR = 1, -.OpnBal, .OpnBal), "V13", IIf(.PrvBalDRCR = 1, -.PrvBal, .PrvBal),
                "V14", .StateNameAlt, "V15", .CountryNameAlt, "V16", .MultiOpDefCurr, "V17", .MultiDefCurr, "V18", .City,
                "V19", .StateName, "V20", .CountryName, "V21", .CityAlt, "V22", .StateNameAlt, "V23", .CountryNameAlt,
                "V24", .MaxCrLmt, "V25", .TaxType, "V26", .AnnualDepRate, "V27", .HalfDepRate, "V28", .BalanceCompAct,
                "V29", .ITCEligibilty, "V30", .GSTCate, "V33", .Mode, "V34", .AccCategory1, "V35", .AccCategory2,
                "V36", .PartyPayee, "V37", .BankName, "V38", .udtSalemanDetails.SalesmanName1, "V39", .udtSalemanDetails.Mode1,
                "V40", .udtSalemanDetails.Commission1, "V41", .udtSalemanDetails.SalesmanName2, "V42", .udtSalemanDetails.Mode2,
                "V43", .udtSalemanDetails.Commission2, "V44", .udtSalemanDetails.SalesmanName3, "V45", .udtSalemanDetails.Mode3,
                "V46", .udtSalemanDetails.Commission3, "V50", .Contact, "V51", .ChequeFormatName, "V52", .TagSalesPList,
                "V53", .TagPurPList, "V59", .AutoAliasSrNo, "V60", .Parameter_SalePrice, "V61", .Batch_SalePrice,
                "V62", .ItemSRNo_SalePrice, "V63", .MRP_SalePrice, "V64", .TDSTCSAccount, "V65", .Bundle_SalePrice,
                "T1", .AadhaarNo, "T2", .Add1, "T3", .Add2, "T4", .Add3, "T5", .Add4, "T6", .ContactPerson, "T7", .CSTNo,
                "T8", .EMAil, "T9", .Fax, "T10", .GSTIN, "T11", .IECode, "T12", .ITPan, "T13", .Station, "T14", .TelNo,
                "T15", .TIN, "T16", .Transport, "T17", .Ward, "T18", .MobileNo, "T19", .MobileNoAlt, "T21", .Website,
                "T22", .LSTNo, "T24", .AddAlt1, "T25", .AddAlt2, "T26", .AddAlt3, "T27", .AddAlt4, "T28", .TelNoAlt,
                "T29", .ContactPersonAlt, "T30", .EMAilAlt, "T31", .SkypeAlt, "T32", .WebsiteAlt, "T33", .DrugLic1,
                "T34", .DrugLic2, "T35", .ChequeName, "T37", .BankAccNo, "T38", .BranchName, "T39", .IFSCCode,
                "T40", .Notes1, "T41", .Notes2, "T42", .Notes3, "T43", .Notes4, "T44", .Notes5, "T45", .Notes6,
                "T46", .Notes7, "T47", .Notes8, "T48", .Notes9, "T49", .Notes10, "T50", .HSNCode, "T71", .PinCode,
                "T72", .Distance, "T90", .DateofBirth, "T91", .DateOfAnniversary, "T92", .ReverseCharge,
                "B1", .BillByBill, "B2", .FreezePurType, "B3", .FreezeSaleType, "B4", .SpcDefPurType, "B5", .SpcDefSaleType,
                "B6", .MultiCurrency, "B7", .GSTApplicaple, "B9", .TDSApplicable, "B10", .TCSApplicable, "B11", .MaintainCr,
                "B12", .SpcDateofBirth, "B13", .SpcDateOfAnniversry, "B14", .udtSalemanDetails.SpecifySalesman1,
                "B15", .udtSalemanDetails.SpecifySalesman2, "B16", .udtSalemanDetails.SpecifySalesman3, "B17", .SpcSalesman,
                "B18", .SpcContact, "B20", .AllocateItemCost)
        End With
        If SetAccountMaster = "Saved" Then
            If RunSql("SELECT Code FROM Master2 WHERE Code = ?", AfterSaveMasterCode).EOF Then RunSql("INSERT INTO Master2 (Code, MasterType) VALUES (?, 2)", AfterSaveMasterCode)
            RunSql("UPDATE Master2 SET V9 = ?, B1 = ?, B2 = ?, V10 = ?, V11 = ? WHERE Code = ?", Acc.TagItemCategory, Acc.EnableTagItemCategory, Acc.TDSTCSApplicable, Acc.TDS194Q, Acc.TCS206C, AfterSaveMasterCode)
        End If
    End Function

    ''' <summary>
    ''' The rows a master keeps in the tables beside Master1: each table of Keys ("Table.KeyColumn",
    ''' the column may follow a condition) is emptied for the master, then Rows inserted, each an
    ''' SQL text and its values, @Code standing for the master's code.
    ''' </summary>
    Private Class DetailRows
        Public Keys() As String
        Public Rows As New List(Of Object())
        Public Sub New(ByVal ParamArray Keys() As String)
            Me.Keys = Keys
        End Sub
        Public Sub Add(ByVal Sql As String, ByVal ParamArray Values() As Object)
            Rows.Add((New Object() {Sql}).Concat(Values).ToArray)
        End Sub
    End Class

    ''' <summary>
    ''' Writes one master: its Master1 row (Columns gives column name and value in turns) and its
    ''' rows in the tables beside it. A blank or taken name saves nothing.
    ''' </summary>
    Private Function SaveMaster(ByVal MasterCode As Long, ByVal MasterType As Integer, ByVal Name As String, ByVal AliasName As String,
                                ByVal PrintName As String, ByVal ParentGrp As Long, ByVal Detail As DetailRows, ByVal ParamArray Columns() As Object) As String
        AfterSaveMasterCode = 0
        Name = Trim(Name)
        If Name = "" Then Return "Master Name Is Blank"
        Try
            If Not RunSql("SELECT Code FROM Master1 WHERE MasterType = ? AND [Name] = ? AND Code <> ?", MasterType, Name, MasterCode).EOF Then
                Return "Master Already Exists"
            End If
            Dim Exists As Boolean = MasterCode > 0 AndAlso Not RunSql("SELECT Code FROM Master1 WHERE Code = ?", MasterCode).EOF
            If MasterCode <= 0 Then MasterCode = Math.Max(MasterSrv.MasterMaxCode(), 5000)

            Dim Names As New List(Of String) From {"MasterType", "[Name]", "[Alias]", "PrintName", "ParentGrp"}
            Dim Values As New List(Of Object) From {MasterType, Name, AliasName, PrintName, ParentGrp}
            For i As Integer = 0 To Columns.Length - 2 Step 2
                Names.Add("[" & Columns(i) & "]")
                Values.Add(Columns(i + 1))
            Next
            If Exists Then
                Values.Add(MasterCode)
                RunSql("UPDATE Master1 SET " & String.Join(" = ?, ", Names) & " = ? WHERE Code = ?", Values.ToArray)
            Else
                Values.Insert(0, MasterCode)
                RunSql("INSERT INTO Master1 (Code, " & String.Join(", ", Names) & ") VALUES (?" & New String(","c, Names.Count).Replace(",", ",?") & ")", Values.ToArray)
            End If

            If Detail IsNot Nothing Then
                For Each Key As String In Detail.Keys
                    RunSql("DELETE FROM " & Key.Replace(".", " WHERE ") & " = ?", MasterCode)
                Next
                For Each Row As Object() In Detail.Rows
                    Dim Sql As String = Row(0)
                    Dim Args As New List(Of Object)(Row.Skip(1))
                    Args.Insert(Sql.Substring(0, Sql.IndexOf("@Code")).Split("?"c).Length - 1, MasterCode)
                    RunSql(Sql.Replace("@Code", "?"), Args.ToArray)
                Next
            End If
            AfterSaveMasterCode = MasterCode
            Return "Saved"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>Runs one statement on the year file with its values as parameters (Nothing as '').</summary>
    Private Function RunSql(ByVal Sql As String, ByVal ParamArray Values() As Object) As ADODB.Recordset
        For i As Integer = 0 To Values.Length - 1
            If Values(i) Is Nothing Then Values(i) = ""
        Next
        Return AccountingVoucherUDT.RunParamQuery(Sql, Values)
    End Function
#End Region

#Region "Load"
    ''' <summary>LoadAccMaster in the form the add-on calls it, the third argument unused.</summary>
    Public Overloads Function LoadAccMaster(ByVal Master_Code As Long, ByVal tmppVchcode As Long, ByVal tmpStr As String) As udtMasterAcc
        Return LoadAccMaster(Master_Code, tmppVchcode)
    End Function

    ''' <summary>An item group as SetItemGrpMaster saves it; an unknown code gives an empty one (ParameterConfigType 0).</summary>
    Public Function LoadItemGrpMaster(ByVal Master_Code As Long) As udtMasterItemGrp
        Dim Grp As New udtMasterItemGrp
        Dim Rs As ADODB.Recordset = RunSql("SELECT Code, [Name], [Alias], ParentGrp, B1, V21 FROM Master1 WHERE Code = ? AND MasterType = ?", Master_Code, eMasterType.ItemGroup)
        If Not Rs.EOF Then
            Grp.MasterCode = Rs.Fields("Code").Value
            Grp.Name = Rs.Fields("Name").Value
            Grp.AliasName = Rs.Fields("Alias").Value
            Grp.UnderGrp = Rs.Fields("ParentGrp").Value
            Grp.PrimaryGrp = Rs.Fields("B1").Value <> 0
            Grp.ParameterConfigType = Rs.Fields("V21").Value
        End If
        Return Grp
    End Function

    ''' <summary>
    ''' A tax category as SetTaxCategoryMaster saves it, its dated rates in Info; the rates of the
    ''' last row dated on or before Dated stand in TaxIGST, TaxCGST and TaxSGST, and again in the
    ''' Basis*_ForVch rates the voucher regeneration charges.
    ''' </summary>
    Public Function LoadTaxCategory(ByVal Master_Code As Long, ByVal Dated As Date) As udtMasterTaxCategory
        Dim Tax As New udtMasterTaxCategory
        Dim Rs As ADODB.Recordset = RunSql("SELECT * FROM Master1 WHERE Code = ? AND MasterType = ?", Master_Code, eMasterType.Tax_Category)
        If Rs.EOF Then Return Tax
        Tax.MasterCode = Rs.Fields("Code").Value
        Tax.Name = Rs.Fields("Name").Value
        Tax.Type = Rs.Fields("V1").Value
        Tax.TaxIGST = Rs.Fields("V2").Value
        Tax.TaxCGST = Rs.Fields("V3").Value
        Tax.TaxSGST = Rs.Fields("V4").Value
        Tax.ZeroTaxType = Rs.Fields("V5").Value
        Tax.CalTaxOn = Rs.Fields("V6").Value
        Tax.BasisAmt = Rs.Fields("V7").Value
        Tax.BasisIGST = Rs.Fields("V8").Value
        Tax.BasisCGST = Rs.Fields("V9").Value
        Tax.BasisSGST = Rs.Fields("V10").Value
        Tax.BasisAppOn = Rs.Fields("V11").Value
        Tax.BasisCondition = Rs.Fields("V12").Value
        Tax.CessPer = Rs.Fields("V13").Value
        Tax.ACessPer = Rs.Fields("V14").Value
        Tax.CessAccPost = Rs.Fields("V15").Value
        Tax.ACessAccPost = Rs.Fields("V16").Value
        Tax.StockAccount = Rs.Fields("V17").Value
        Tax.TaxMRPName = Rs.Fields("T1").Value
        Tax.TaxOnMRP = Rs.Fields("B1").Value <> 0
        Tax.TaxChange = Rs.Fields("B2").Value <> 0
        Tax.EnableGrid = Rs.Fields("B3").Value <> 0
        Rs = RunSql("SELECT * FROM TaxCateChangeTax WHERE MasterCode = ? ORDER BY WEF", Master_Code)
        Dim Info As New List(Of udtMasterCateTaxChange)
        While Not Rs.EOF
            Dim R As New udtMasterCateTaxChange
            R.MasterCode = Master_Code
            R.SrNo = Rs.Fields("SrNo").Value
            R.WEF = Rs.Fields("WEF").Value
            R.IGSTPer = Rs.Fields("IGSTTax").Value
            R.CGSTPer = Rs.Fields("CGSTTax").Value
            R.SGSTPer = Rs.Fields("SGSTTax").Value
            R.TaxType = Rs.Fields("TaxType").Value
            R.PriceBaseTaxBasis = Rs.Fields("PriceBaseTaxBasis").Value
            Info.Add(R)
            If R.WEF <= Dated Then
                Tax.TaxIGST = R.IGSTPer
                Tax.TaxCGST = R.CGSTPer
                Tax.TaxSGST = R.SGSTPer
            End If
            Rs.MoveNext()
        End While
        ' The rates of the voucher's date, which the regeneration charges.
        Tax.BasisIGST_ForVch = Tax.TaxIGST
        Tax.BasisCGST_ForVch = Tax.TaxCGST
        Tax.BasisSGST_ForVch = Tax.TaxSGST
        Tax.Info = Info.ToArray
        Return Tax
    End Function

    Public Function MasterParameterCode2Name(ByVal Master_Code As String) As String
        Return MasterSrv.MasterParameterCode2Name(Master_Code)
    End Function

    Public Function MasterSeriesName2Code(ByVal MasterName As String, ByVal VchType As Integer) As Long
        Return MasterSrv.MasterSeriesName2Code(MasterName, VchType)
    End Function
#End Region
    ''' <summary>
    ''' The payment reminder master Master_Code (master type PaymentReminder): which balances the
    ''' payment reminder lists, in V1. An unknown code gives an empty one (PaymentReminderFor 0,
    ''' the ledger balance alone).
    ''' </summary>
    Public Function LoadPaymentReminderMaster(ByVal Master_Code As Long) As udtMasterPaymentReminder
        Dim Reminder As New udtMasterPaymentReminder
        Dim Rs As ADODB.Recordset = RunSql("SELECT Code, V1 FROM Master1 WHERE Code = ? AND MasterType = ?", Master_Code, eMasterType.PaymentReminder)
        If Not Rs.EOF Then
            Reminder.MasterCode = Rs.Fields("Code").Value
            Reminder.PaymentReminderFor = Rs.Fields("V1").Value
        End If
        Return Reminder
    End Function
End Class
