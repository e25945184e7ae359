' Declares, inside the partial NewMasterService class, the value-type records for item master
' data, for detail rows keyed by Vchcode, Vchtype, ItemSrno and Srno, and for many configuration
' settings. It also holds helpers that walk the master1 group tree and turn raw text into
' SQL-ready values. udtMasterItem is the largest record and nests udtAccountSaleman along with
' several arrays of other records, which start out as Nothing and have to be sized before use.
' getAccGrpCode and getItemGrpCode query through AppGlobals.QueryExecutor and join the starting
' code and the group codes below it into one comma-separated string. The KP_ Double, Long and
' String helpers trap conversion errors and return 0 or an empty string instead of raising.
Partial Public Class NewMasterService

#Region "UDT Master Item"
    ''' <summary>
    ''' Being a Structure, assigning a udtMasterItem copies every field, but the array members
    ''' further down are references. A copy and its source therefore share the same OpnInfo, OpnItm
    ''' and other array contents until one side re-dimensions its own array.
    ''' </summary>
    Public Structure udtMasterItem

        ''' <summary>
        ''' Dim inside a Structure declares a Public field, so every plain field here is public and
        ''' can be written directly; Name is the only member that goes through a property.
        ''' </summary>
        Dim MasterCode As Long
        Private _nameValue As String
        ''' <summary>
        ''' Stores and returns _nameValue unchanged, with no trimming or validation; in a new
        ''' udtMasterItem it reads as Nothing until set.
        ''' </summary>
        Public Property Name() As String
            Get
                Return _nameValue
            End Get
            Set(ByVal value As String)
                _nameValue = value
            End Set
        End Property
        Dim AliasName As String
        Dim PrintName As String
        Dim UnderGrp As Long
        Dim UnderGrpName As String
        Dim ItmCategory1 As Long
        Dim ItmCategory2 As Long
        Dim MainUnit As Long
        Dim MainUnitName As String
        Dim MainOpnBal As Double
        Dim MainOpnStkValue As Double
        Dim RefGrpCode As Long

        Dim CreditDaysLimit As Long
        Dim SaleNotionalValue As Double
        Dim PurNotionalValue As Double
        Dim AutoAliasSrNo As Long


        Dim AltUnit As Long
        Dim AltUnitName As String
        Dim AltConFact As Double
        Dim AltConType As Long
        Dim AltOpnBal As Double
        Dim AltOpnStkValue As Double

        Dim EnableTagBomProcessBOM As Boolean
        Dim TagBomProcessBOM As Long

        Dim EnableSPCalConfig As Boolean

        Dim SubUnit As Long
        Dim SubUnitName As String
        Dim SubConFact As Double
        Dim subConType As Long
        Dim SubOpnBal As Double
        Dim SubOpnStkValue As Double

        Dim SalePriceAppON As Long
        Dim PurPriceAppON As Long
        Dim SubPriceAppON As Long

        Dim SaleSpcDiscount As Long
        Dim PurSpcDiscount As Long
        Dim SaleSpcMarkup As Long
        Dim PurSpcMarkup As Long


        Dim SalemanMode As Long
        Dim SalemanCommission As Double

        Dim PickItemInfo As Integer
        Dim StkValuation As Integer
        Dim StkValueMethod As Boolean

        Dim MainSalePrice As Double
        Dim AltSalePrice As Double
        Dim SubSalePrice As Double
        Dim MainPurPrice As Double
        Dim AltPurPrice As Double
        Dim SubPurPrice As Double
        Dim MainMRPPrice As Double
        Dim AltMRPPrice As Double
        Dim SubMRPPrice As Double
        Dim NotionalPer As Double
        Dim MultiItemQty As Double
        Dim MainMinPrice As Double
        Dim AltMinPrice As Double
        Dim SubMinPrice As Double
        Dim MainSelfPrice As Double
        Dim AltSelfPrice As Double
        Dim SubSelfPrice As Double

        Dim PackingUnit As Double
        Dim PackingSalePrice As Double
        Dim PackingConFactor As Double
        Dim PackingPurPrice As Double

        Dim DefUnitSale As Long
        Dim DefUnitPur As Long

        Dim TaxCategory As Long
        Dim HSNCodeGST As String
        Dim TaxGoods_Service As String
        Dim SaleDisount As Double
        Dim SaleCompDis As String
        Dim SpcSalesDisStru As Boolean
        Dim PurDiscount As Double
        Dim PurCompDis As String
        Dim SpcPurDisStru As Boolean
        Dim SaleSaleManCommison As String
        Dim PurSaleManCommison As String
        Dim TaxInclusiveSale As Boolean
        Dim TaxInclusivePur As Boolean
        Dim EnableDefaultSaleMultiPriceList As Boolean
        Dim EnableDefaultPurchaseMultiPriceList As Boolean

        Dim SaleMarkup As Double
        Dim SaleCompMarkup As String
        Dim SpcSalesMarkStru As Boolean
        Dim PurMarkup As Double
        Dim PurCompMarkup As String
        Dim SpcPurMarkStru As Boolean

        Dim ItmDesc1 As String
        Dim ItmDesc2 As String
        Dim ItmDesc3 As String
        Dim ItmDesc4 As String
        Dim ItmDesc5 As String
        Dim ItmDesc6 As String
        Dim ItmDesc7 As String
        Dim ItmDesc8 As String
        Dim ItmDesc9 As String
        Dim ItmDesc10 As String

        Dim DefaultSaleMultiPriceList As Integer
        Dim DefaultPurchaseMultiPriceList As Integer

        Dim TaxTypeName As String
        Dim TaxTypeNameCode As Long

        Dim SetCritical As Boolean

        Dim MaintainRG23 As Boolean
        Dim TariffHeading As String

        Dim SerialNoWise As Boolean
        Dim ParameterDet As Boolean

        ''' <summary>
        ''' In VB.NET the single As Boolean clause applies to every name in the list, so MRPWise,
        ''' BatchWise and ExpMfgDate are all Boolean.
        ''' </summary>
        Dim MRPWise, BatchWise, ExpMfgDate As Boolean
        Dim ExpiryDays As Double

        Dim SerialNoTrackSaleWaranty As Boolean
        Dim SerialNoTrackPurWaranty As Boolean
        Dim SerialNoTrackInstallWaranty As Boolean
        Dim SerialNoSaleWarantyMonth As Double
        Dim SerialNoPurWarantyMonth As Double
        Dim SerialNoInstallWarantyMonth As Double

        Dim SpcSalesAccYesNo As Boolean
        Dim SpcSalesAcc As Boolean
        Dim SalesAccName As Long
        Dim SalesAccountName As String

        Dim SpcPurcAccYesNo As Boolean
        Dim SpcPurcAcc As Boolean
        Dim PurAccName As Long
        Dim PurAccountName As String

        Dim SpcDefVenderYesNo As Boolean
        Dim SpcDefVender As Boolean
        Dim VenderName As Long

        Dim SpcDefMC As Boolean
        Dim MCName As Long
        Dim MatCentreName As String

        Dim FreezeMC As Boolean
        Dim FreezeMCName As String

        Dim AuthorsNo As Double
        Dim MaintainStk As Boolean

        Dim MultiPriceSale As Boolean
        Dim MultiPricePur As Boolean
        Dim TypeOfItem As Integer

        ''' <summary>
        ''' Apart from udtItemSPCalConfigDetails, the members of this block are arrays declared
        ''' without bounds, so they are Nothing in a fresh udtMasterItem; they need ReDim before
        ''' elements are written, and UBound on one that is still Nothing raises an error.
        ''' </summary>
        Dim OpnInfo() As udtMasterOpn
        Dim OpnItm() As udtMasterOpnItem
        Dim udtItemSPCalConfigDetails As udtMasterSPCalConfig
        Dim udtMasterMultiAliasDetails() As udtMasterMultiAlias
        Dim udtMasterCategoryDetail() As udtMasterCategory
        Dim udtMasterItemCriticalInfo() As udtMasterItemCritical
        Dim udtMasterItemMultiPriceList() As udtMasterItemMultiPriceList

        'Notes Field

        Dim Notes1 As String
        Dim Notes2 As String
        Dim Notes3 As String
        Dim Notes4 As String
        Dim Notes5 As String
        Dim Notes6 As String
        Dim Notes7 As String
        Dim Notes8 As String
        Dim Notes9 As String
        Dim Notes10 As String

        'Option Fields


        Dim OptFld1 As String
        Dim OptFld2 As String
        Dim OptFld3 As String
        Dim OptFld4 As String
        Dim OptFld5 As String
        Dim OptFld6 As String
        Dim OptFld7 As String
        Dim OptFld8 As String
        Dim OptFld9 As String
        Dim OptFld10 As String
        Dim OptFld11 As String
        Dim OptFld12 As String
        Dim OptFld13 As String
        Dim OptFld14 As String
        Dim OptFld15 As String
        Dim OptFld16 As String
        Dim OptFld17 As String
        Dim OptFld18 As String
        Dim OptFld19 As String
        Dim OptFld20 As String

        ' all Account Saleman
        Dim udtSalemanDetails As udtAccountSaleman


        ''' <summary>
        ''' These four Long fields are separate storage from SaleSpcDiscount, PurSpcDiscount,
        ''' SaleSpcMarkup and PurSpcMarkup declared earlier; writing one set leaves the other
        ''' unchanged.
        ''' </summary>
        Dim spcSaleDiscount As Long

        Dim spcPurDiscount As Long

        Dim spcPurMarkup As Long

        Dim spcSaleMarkup As Long

        Dim EnableSalemanCommision As Boolean
        Dim External As Boolean
    End Structure

#End Region
#Region "POSData"
    ''' <summary>
    ''' Most settings come as a FldType Integer paired with a DefType Long, as in DateFldType with
    ''' DateDefType or SalesManFldType2 with SalesManDefType2; NarrationFldType2 has no DefType
    ''' partner, and TargetMCType pairs with TargetMCDefType.
    ''' </summary>
    Public Structure udtConfigPOSData
        Dim JobIdField As Integer
        Dim QtyFldType As Integer
        Dim BarcodeInCompGrid As Boolean
        Dim EnableBulkScanVch As Boolean
        Dim EnableScanMultiItem As Boolean
        Dim EnableQtyWithBarcode As Boolean
        Dim PickPendingRefTrackID As Boolean
        Dim DateFldType As Integer
        Dim DateDefType As Long
        Dim MCFldType As Integer
        Dim MCDefType As Long
        Dim TargetMCType As Integer
        Dim TargetMCDefType As Long
        Dim ProcessFldType As Integer
        Dim ProcessDefType As Long
        Dim PartyFldType As Integer
        Dim PartyDefType As Long
        Dim SaleFldType As Integer
        Dim SaleDefType As Long
        Dim TranFldType As Integer
        Dim TranDefType As Long
        Dim VchModeFldType As Integer
        Dim VchModeDefType As Long
        Dim CashFldType As Integer
        Dim CashDefType As Long
        Dim SalesManFldType1 As Integer
        Dim SalesManDefType1 As Long
        Dim SalesManFldType2 As Integer
        Dim SalesManDefType2 As Long
        Dim SalesManFldType3 As Integer
        Dim SalesManDefType3 As Long
        Dim NarrationFldType As Integer
        Dim NarrationDefType As Long
        Dim NarrationFldType2 As Integer
        Dim NarrationRequire As Boolean
        Dim NarrationRequire2 As Boolean
        Dim PickBarcode As Boolean
        Dim PickBatch As Boolean
        Dim PickSerial As Boolean
        Dim PickParameter As Boolean
        Dim PickSalesMan As Boolean
        Dim ConsolidateItem As Boolean
        Dim DefaultQty As Integer
        Dim Priority1 As Integer
        Dim Priority2 As Integer
        Dim Priority3 As Integer
        Dim Priority4 As Integer
        Dim Priority5 As Integer
        Dim AutoInsertBSun As Boolean
        Dim DisableBillSundry As Boolean
        ''' <summary>
        ''' Like the arrays in udtMasterItem, udtBSundry is Nothing in a new value and is shared
        ''' rather than duplicated when the structure is copied.
        ''' </summary>
        Dim udtBSundry() As udtPosGrid


    End Structure
#End Region
#Region "ItemSerialNOSetting"
    ''' <summary>
    ''' Every member except the three tracking flags is Double, including ItemCode and
    ''' structureName, so whole-number codes placed here are held as floating-point values.
    ''' </summary>
    Structure udtItemSerialNoSetting
        Dim ItemCode As Double
        Dim ItemSerialType As Double
        Dim startingNumber As Double
        Dim RenumberFrequency As Double
        Dim structureName As Double
        Dim PurchaseMonth As Double
        Dim SaleMonth As Double
        Dim InstallationMonth As Double
        ''' <summary>
        ''' One As Boolean clause covers all three names, so TrackPurchase, TrackSale and
        ''' TrackInstallation are each Boolean.
        ''' </summary>
        Dim TrackPurchase, TrackSale, TrackInstallation As Boolean
    End Structure
#End Region
    ''' <summary>
    ''' Quantities come in three unit levels (MainQty, AltQty, SubQty) beside MRP, three sale prices
    ''' and three amount stages; unlike udtItmParameterDetails this shape has no BatchNo or
    ''' MasterCode2.
    ''' </summary>
    Public Structure udtItmMRPWiseDetails
        Dim Vchcode As Long    'Pk
        Dim Vchtype As Integer  'Pk
        Dim Rectype As Integer  'PK
        Dim VchNo As String
        ''' <summary>
        ''' Date fields in a new structure hold Date.MinValue (#1/1/0001#) until assigned, so an
        ''' unset date is not Nothing.
        ''' </summary>
        Dim VchDate As Date
        Dim Dated As Date
        Dim ItemCode As Long   'PK
        Dim MasterCode1 As Long  'PK Corresponding Account
        Dim BinCode As Long  'PK
        Dim ItemSrno As Integer  'PK
        Dim Srno As Integer  'PK
        Dim MainQty As Double
        Dim AltQty As Double
        Dim SubQty As Double
        Dim MRP As Double
        Dim SalePrice1 As Double
        Dim SalePrice2 As Double
        Dim SalePrice3 As Double
        Dim Amount As Double
        Dim AmountDis As Double
        Dim AmountFinal As Double
    End Structure
#Region "POS"
    'For Print Item Info
    Public Structure udtConfigPrintInv
        ''' <summary>
        ''' A single print format with its copy settings; udtConfigPrintOption spreads the same
        ''' settings over five numbered slots.
        ''' </summary>
        Dim NoOfFormat As Integer
        Dim FormatName As Long
        Dim PromptAftSave As Boolean
        Dim ShowPrintOption As Boolean
        Dim SpcDefNoofCopies As Boolean
        Dim NumberCopies As Integer
        Dim CanChangeCopies As Boolean
    End Structure
    ''' <summary>
    ''' Keeps one NoOfFormat and then six field families (FormatName, PromptAftSave,
    ''' ShowPrintOption, SpcDefNoofCopies, NumberCopies, CanChangeCopies), each numbered 1 to 5; the
    ''' fields sharing a suffix make up one slot.
    ''' </summary>
    Public Structure udtConfigPrintOption
        Dim NoOfFormat As Integer
        Dim FormatName1 As Long
        Dim FormatName2 As Long
        Dim FormatName3 As Long
        Dim FormatName4 As Long
        Dim FormatName5 As Long

        Dim PromptAftSave1 As Boolean
        Dim PromptAftSave2 As Boolean
        Dim PromptAftSave3 As Boolean
        Dim PromptAftSave4 As Boolean
        Dim PromptAftSave5 As Boolean

        Dim ShowPrintOption1 As Boolean
        Dim ShowPrintOption2 As Boolean
        Dim ShowPrintOption3 As Boolean
        Dim ShowPrintOption4 As Boolean
        Dim ShowPrintOption5 As Boolean

        Dim SpcDefNoofCopies1 As Boolean
        Dim SpcDefNoofCopies2 As Boolean
        Dim SpcDefNoofCopies3 As Boolean
        Dim SpcDefNoofCopies4 As Boolean
        Dim SpcDefNoofCopies5 As Boolean

        Dim NumberCopies1 As Integer
        Dim NumberCopies2 As Integer
        Dim NumberCopies3 As Integer
        Dim NumberCopies4 As Integer
        Dim NumberCopies5 As Integer

        Dim CanChangeCopies1 As Boolean
        Dim CanChangeCopies2 As Boolean
        Dim CanChangeCopies3 As Boolean
        Dim CanChangeCopies4 As Boolean
        Dim CanChangeCopies5 As Boolean

    End Structure
    'For Print Accounts Info
    Public Structure udtConfigPrintAcc
        ''' <summary>
        ''' udtConfigPrintAcc has exactly the same field list as udtConfigPrintInv but is a distinct
        ''' type, so a value of one cannot be assigned to the other; the fields have to be copied
        ''' one by one.
        ''' </summary>
        Dim NoOfFormat As Integer
        Dim FormatName As Long
        Dim PromptAftSave As Boolean
        Dim ShowPrintOption As Boolean
        Dim SpcDefNoofCopies As Boolean
        Dim NumberCopies As Integer
        Dim CanChangeCopies As Boolean
    End Structure

#End Region
#Region " Master Configuration for Account Creation "
    ''' <summary>
    ''' One entry of the AccCreationFields list held by udtMConfigAccCreation; each entry carries
    ''' its own SrNo, Caption and MasterCode.
    ''' </summary>
    Public Structure udtMasConfigAccCreation

        Dim SrNo As Integer
        Dim Caption As String

        Dim MasterCode As Long
        Dim CharSize As Integer

        Dim NatureValue As String
        Dim MapWith As String
        Dim MasterType As Long

    End Structure
    ''' <summary>
    ''' The settings themselves are scalars, while the per-field entries sit in AccCreationFields,
    ''' which is Nothing until it is ReDim'd.
    ''' </summary>
    Public Structure udtMConfigAccCreation

        Dim MasterCreated As Integer
        Dim MasterCode As Long
        Dim MasterGroup As Long
        Dim KeyField As Integer
        Dim FormCreation As Integer
        Dim NumberOtherFields As Integer
        Dim NumberOfCharInLine As Integer
        Dim FormulaString As String
        Dim AliasFormulaString As String
        Dim PrintFormulaString As String
        Dim Seprater As String
        Dim EnableSettlementInfo As Boolean
        Dim EnableCopyAliasMob As Boolean
        ''' <summary>
        ''' Array of the entry type declared just above; its length is set separately from
        ''' NumberOtherFields, so the two are not tied together by this structure.
        ''' </summary>
        Dim AccCreationFields() As udtMasConfigAccCreation

    End Structure
#End Region
#Region " Master Configuration Additional Fields "
    ''' <summary>
    ''' Entry type used by the AFields arrays of both udtMConfigAddFld and udtMConfigDesFld.
    ''' </summary>
    Public Structure udtMasConfigAddFld


        Dim SrNo As Integer
        Dim Caption As String
        Dim MasterCode As Long
        Dim CharSize As Integer
        Dim PickItemInfo As Boolean
        Dim AddDesType As Integer
        Dim ValueThrough As String

    End Structure
    ''' <summary>
    ''' Carries three formula strings, each paired with a matching FormulaStringThrough, plus the
    ''' AFields list of udtMasConfigAddFld entries.
    ''' </summary>
    Public Structure udtMConfigAddFld
        Dim RepeatAddFieldInNextRow As Boolean

        Dim SpcFormula As Boolean

        Dim FormulaString As String
        Dim FormulaString2 As String
        Dim FormulaString3 As String

        Dim FormulaStringThrough As String
        Dim FormulaStringThrough2 As String
        Dim FormulaStringThrough3 As String

        'For Each Add Field 
        Dim ShowInItmMaster As Boolean
        Dim ShowInItmMasterAddField As Boolean
        Dim MasterCode As Long
        Dim NoofAddFld As Integer
        Dim NoofFormula As Integer
        Dim BlankDefValue As Double
        Dim EnableMultiline As Boolean
        Dim DefOperatorValue As String
        Dim SetCountSrNo As String
        ''' <summary>
        ''' Nothing in a new value; its length is independent of NoofAddFld, since nothing in the
        ''' structure ties the two together.
        ''' </summary>
        Dim AFields() As udtMasConfigAddFld

    End Structure
    ''' <summary>
    ''' Holds the same members as udtMConfigAddFld except RepeatAddFieldInNextRow, EnableMultiline,
    ''' DefOperatorValue and SetCountSrNo, and lists them in a different order; the two are separate
    ''' types and cannot be assigned to each other.
    ''' </summary>
    Public Structure udtMConfigDesFld

        Dim SpcFormula As Boolean
        Dim FormulaString As String
        Dim FormulaStringThrough As String
        Dim ShowInItmMaster As Boolean
        Dim ShowInItmMasterAddField As Boolean
        Dim FormulaString2 As String
        Dim FormulaStringThrough2 As String
        Dim FormulaString3 As String
        Dim FormulaStringThrough3 As String
        Dim MasterCode As Long
        Dim NoofAddFld As Integer
        Dim NoofFormula As Integer
        Dim BlankDefValue As Double
        ''' <summary>
        ''' Shares its element type with udtMConfigAddFld.AFields, so an AFields array can be
        ''' assigned from one structure to the other; the two then refer to the same array.
        ''' </summary>
        Dim AFields() As udtMasConfigAddFld

    End Structure

#End Region

    ''' <summary>
    ''' Rows of this shape carry batch data together with expiry and manufacture dates, prices at
    ''' three unit levels, V1 to V3, two drug licence strings, manufacturer and supplier codes, and
    ''' twenty description strings.
    ''' </summary>
    Public Structure udtItmBatchDetails

        Dim Vchcode As Long 'Pk
        Dim Vchtype As Integer 'Pk
        Dim Method As String
        Dim VchNo As String
        Dim Dated As Date
        ''' <summary>
        ''' ExpDated and MfgDated start as Date.MinValue, not Nothing, when a row is created without
        ''' them.
        ''' </summary>
        Dim ExpDated As Date
        Dim MfgDated As Date
        Dim BatchNo As String   'PK
        Dim MasterCode1 As Long  'PK Corresponding Account
        Dim MasterCode2 As Long  'PK Member
        Dim BinCode As Long
        Dim ItemSrno As Integer 'PK 
        Dim Srno As Integer  'PK
        Dim MainQty As Double
        Dim MainPrice As Double
        'This fields are filled alt Qty & Price of Item
        Dim AltQty As Double
        Dim AltPrice As Double
        'Sub Unit Qty and Price in Item Master
        Dim SubQty As Double
        Dim SubPrice As Double
        Dim MRP As Double
        Dim SalePrice1 As Double
        Dim SalePrice2 As Double
        Dim SalePrice3 As Double
        Dim ListPrice As Double
        Dim Discount As Double
        Dim Markup As Double
        Dim GrdPrice As Double
        Dim GrdAmount As Double
        Dim Narration As String
        Dim V1 As Double
        Dim V2 As Double
        Dim V3 As Double
        Dim DrugLic1 As String
        Dim DrugLic2 As String
        Dim ManufactureName As Long
        Dim SupplierName As Long
        Dim Desc1 As String
        Dim Desc2 As String
        Dim Desc3 As String
        Dim Desc4 As String
        Dim Desc5 As String
        Dim Desc6 As String
        Dim Desc7 As String
        Dim Desc8 As String
        Dim Desc9 As String
        Dim Desc10 As String
        Dim Desc11 As String
        Dim Desc12 As String
        Dim Desc13 As String
        Dim Desc14 As String
        Dim Desc15 As String
        Dim Desc16 As String
        Dim Desc17 As String
        Dim Desc18 As String
        Dim Desc19 As String
        Dim Desc20 As String
    End Structure

#Region "UDT Master Parameter"
    ''' <summary>
    ''' The compound discount, markup and commission are held as String while the prices are Double,
    ''' so the compound values are kept as text here rather than as numbers.
    ''' </summary>
    Public Structure UdtParameterPrice
        Dim MRP As Double
        Dim SalePrice As Double
        Dim AltPrice As Double
        Dim SubPrice As Double
        Dim Compound_Discount As String
        Dim Compound_Markup As String
        Dim SaleManCommison As String
    End Structure
#End Region

#Region "UDT Item Parameter Details"
    ''' <summary>
    ''' Has the same Vchcode, Vchtype, Rectype, ItemCode, BinCode, ItemSrno and Srno fields as
    ''' udtItmMRPWiseDetails, and adds BatchNo, dates, five Para strings, BCN, AutoBCN, LotNo, V1 to
    ''' V5 and a supplier code.
    ''' </summary>
    Public Structure udtItmParameterDetails
        Dim Vchcode As Long
        Dim Vchtype As Integer
        Dim Rectype As Integer
        Dim VchNo As String
        Dim VchDate As Date
        Dim Dated As Date
        Dim ItemCode As Long
        Dim MasterCode1 As Long
        Dim MasterCode2 As Long
        Dim BinCode As Long
        Dim BatchNo As String
        Dim ManuFacDate As Date
        Dim ExpiryDate As Date
        Dim ItemSrno As Integer
        Dim Srno As Integer
        Dim MainQty As Double
        Dim MainPrice As Double
        Dim AltQty As Double
        Dim AltPrice As Double
        Dim SubQty As Double
        Dim SubPrice As Double
        Dim MRP As Double
        Dim SalePrice1 As Double
        Dim SalePrice2 As Double
        Dim SalePrice3 As Double
        Dim Narration As String
        Dim Para1 As String
        Dim Para2 As String
        Dim Para3 As String
        Dim Para4 As String
        Dim Para5 As String
        Dim ListPrice As Double
        Dim Discount As Double
        Dim Markup As Double
        Dim Amount As Double
        Dim BCN As String
        Dim AutoBCN As Double
        Dim LotNo As String
        Dim V1 As Double
        Dim V2 As Double
        Dim V3 As Double
        Dim V4 As Double
        Dim V5 As Double
        Dim SupplierName As Long
    End Structure
#End Region
#Region "Tracking Item Base Version - 16.3"
    ''' <summary>
    ''' All three members are String, whereas Vchcode is a Long in the other structures of this
    ''' file, so values moved between them need a conversion.
    ''' </summary>
    Public Structure UdtTrackingData
        Dim Vchcode As String
        Dim RefCode As String
        Dim SrNo As String
    End Structure
#End Region
#Region "Structure For Notational Account in Configuration"

    ''' <summary>
    ''' Five independent settings; NotionalNature and NotionalCalOn are Integer selectors whose
    ''' values are not listed here.
    ''' </summary>
    Public Structure udtConfigNotational
        Dim NotionalEnable As Boolean
        Dim NotionalCaption As String
        Dim NotionalNature As Integer
        Dim NotionalCalOn As Integer
        Dim EffectOfCostInVch As Boolean
    End Structure
#End Region
#Region "Structure for Account Saleman"
    ''' <summary>
    ''' Three numbered salesman slots, each made of the same five fields; udtMasterItem embeds one
    ''' of these in udtSalemanDetails.
    ''' </summary>
    Public Structure udtAccountSaleman
        Dim SpecifySalesman1 As Boolean
        Dim SalesmanName1 As Long
        Dim Mode1 As Long
        Dim Commission1 As Double
        Dim SalesManAppliedOn1 As Integer
        Dim SpecifySalesman2 As Boolean
        Dim SalesmanName2 As Long
        Dim Mode2 As Long
        Dim Commission2 As Double
        Dim SalesManAppliedOn2 As Integer
        Dim SpecifySalesman3 As Boolean
        Dim SalesmanName3 As Long
        Dim Mode3 As Long
        Dim Commission3 As Double
        Dim SalesManAppliedOn3 As Integer
    End Structure
#End Region
#Region "Enable Separate Billing"
    ''' <summary>
    ''' Three Integer selectors whose allowed values are not listed in this structure.
    ''' </summary>
    Public Structure udtConfigEnableSeparateBilling
        Dim ApplicableFor As Integer
        Dim SpecifyKeyFeild As Integer
        Dim GSTReportBasis As Integer
    End Structure
#End Region
#Region "Enable Settlement for Pos"
    ''' <summary>
    ''' Payment modes appear as field families over Cash, Card1 to Card10, Cheque and CashCredit,
    ''' plus EnableSettlementPartyAccount; the Enable family has all 13 modes.
    ''' </summary>
    Public Structure udtConfigEnableSettlement
        Dim EnableSettlementPartyAccount As Boolean
        Dim EnableCash As Boolean
        Dim EnableCard1 As Boolean
        Dim EnableCard2 As Boolean
        Dim EnableCard3 As Boolean
        Dim EnableCard4 As Boolean
        Dim EnableCard5 As Boolean
        Dim EnableCard6 As Boolean
        Dim EnableCard7 As Boolean
        Dim EnableCard8 As Boolean
        Dim EnableCard9 As Boolean
        Dim EnableCard10 As Boolean
        Dim EnableCheque As Boolean
        Dim EnableCashCredit As Boolean

        ''' <summary>
        ''' The EnableNarr family covers the same 13 modes as the Enable family.
        ''' </summary>
        Dim EnableNarrCash As Boolean
        Dim EnableNarrCard1 As Boolean
        Dim EnableNarrCard2 As Boolean
        Dim EnableNarrCard3 As Boolean
        Dim EnableNarrCard4 As Boolean
        Dim EnableNarrCard5 As Boolean
        Dim EnableNarrCard6 As Boolean
        Dim EnableNarrCard7 As Boolean
        Dim EnableNarrCard8 As Boolean
        Dim EnableNarrCard9 As Boolean
        Dim EnableNarrCard10 As Boolean
        Dim EnableNarrCheque As Boolean
        Dim EnableNarrCashCredit As Boolean

        Dim EnableShowCashSettlement As Boolean
        Dim EnableShowCreditSettlement As Boolean

        ''' <summary>
        ''' The ChangeInVch family has 12 members and no CashCredit entry.
        ''' </summary>
        Dim ChangeInVchCash As Boolean
        Dim ChangeInVchCard1 As Boolean
        Dim ChangeInVchCard2 As Boolean
        Dim ChangeInVchCard3 As Boolean
        Dim ChangeInVchCard4 As Boolean
        Dim ChangeInVchCard5 As Boolean
        Dim ChangeInVchCard6 As Boolean
        Dim ChangeInVchCard7 As Boolean
        Dim ChangeInVchCard8 As Boolean
        Dim ChangeInVchCard9 As Boolean
        Dim ChangeInVchCard10 As Boolean
        Dim ChangeInVchCheque As Boolean

        ''' <summary>
        ''' The Account family holds a Long code for each of the 13 modes.
        ''' </summary>
        Dim AccountCash As Long
        Dim AccountCard1 As Long
        Dim AccountCard2 As Long
        Dim AccountCard3 As Long
        Dim AccountCard4 As Long
        Dim AccountCard5 As Long
        Dim AccountCard6 As Long
        Dim AccountCard7 As Long
        Dim AccountCard8 As Long
        Dim AccountCard9 As Long
        Dim AccountCard10 As Long
        Dim AccountCheque As Long
        Dim AccountCashCredit As Long

        ''' <summary>
        ''' The Caption family has 12 members and, like ChangeInVch, no CashCredit entry.
        ''' </summary>
        Dim CaptionCash As String
        Dim CaptionCard1 As String
        Dim CaptionCard2 As String
        Dim CaptionCard3 As String
        Dim CaptionCard4 As String
        Dim CaptionCard5 As String
        Dim CaptionCard6 As String
        Dim CaptionCard7 As String
        Dim CaptionCard8 As String
        Dim CaptionCard9 As String
        Dim CaptionCard10 As String
        Dim CaptionCheque As String

        Dim VchNo As String

    End Structure
#End Region

#Region "Master Series Config"
    ''' <summary>
    ''' A series code followed by two flags.
    ''' </summary>
    Public Structure MasterSeriesConfig_Misc
        Dim SeriesCode As Long
        Dim EnableNotes As Boolean
        Dim EnableBankInstrument As Boolean

    End Structure
#End Region
#Region "Zero Validation"
    ''' <summary>
    ''' Every member is Boolean, so in a new value every flag is False.
    ''' </summary>
    Public Structure udtConfigZeroValidation
        Dim ConfigZeroValidation As Boolean
        Dim ZeroItemMainQty As Boolean
        Dim ZeroItemMainPrice As Boolean
        Dim ZeroItemMainAmount As Boolean
        Dim ZeroVchQty As Boolean
        Dim ZeroVchAmt As Boolean
    End Structure
#End Region
#Region "Vch QC"
    ''' <summary>
    ''' Action, MC and Series Long codes are kept in four groups: ReWork, AcceptedMaterial, Rejected
    ''' and Shorted; EnableQCRemark is the only flag.
    ''' </summary>
    Public Structure udtConfigVchQC
        Dim ActionForReWork As Long
        Dim MCForReWork As Long
        Dim SeriesForReWork As Long
        Dim ActionForAcceptedMaterial As Long
        Dim MCForAcceptedMaterial As Long
        Dim SeriesForAcceptedMaterial As Long
        Dim EnableQCRemark As Boolean
        'vch qc
        Dim ActionForRejected As Long
        Dim MCForRejected As Long
        Dim SeriesForRejected As Long

        'short qc
        Dim ActionForShorted As Long
        Dim MCForShorted As Long

        Dim SeriesForShorted As Long
    End Structure
#End Region
#Region "UDT Item Serial No Details"
    ''' <summary>
    ''' Here MainUnit, AltUnit and SubUnit are Double, while udtMasterItem uses Long fields with the
    ''' same names.
    ''' </summary>
    Public Structure udtItemSRNo
        Dim VchCode As Long
        Dim VchType As Integer
        Dim VchNo As String
        Dim VchItemSN As Integer
        Dim Dated As Date
        Dim ItemCode As Long
        Dim MCCode As Long
        Dim BINCode As Long
        Dim GridSN As Integer
        Dim AutoSrNo As Integer
        Dim MonthVal As Integer
        Dim WarrantyMonth As Integer
        Dim SerialNum As String
        Dim SerialDate As Date
        Dim MainUnit As Double
        Dim AltUnit As Double
        Dim SubUnit As Double
        Dim MRP As Double
        Dim SalePrice1 As Double
        Dim SalePrice2 As Double
        Dim SalePrice3 As Double
        Dim MainAmount As Double
        Dim MainAfterDiscount As Double
        Dim MainRsCosting As Double
        Dim Desc1 As String
        Dim Desc2 As String
        Dim Desc3 As String
        Dim Desc4 As String
        Dim Desc5 As String
        Dim Desc6 As String
        Dim Desc7 As String
        Dim Desc8 As String
        Dim Desc9 As String
        Dim Desc10 As String
        Dim Desc11 As String
        Dim Desc12 As String
        Dim Desc13 As String
        Dim Desc14 As String
        Dim Desc15 As String
        Dim Desc16 As String
        Dim Desc17 As String
        Dim Desc18 As String
        Dim Desc19 As String
        Dim Desc20 As String
        Dim Supplier As Long
    End Structure
#End Region

#Region "Function to get Account Group Under the main group......."

    ''' <summary>
    ''' Shared, so it can be called without an instance. The codes come from mastertype 1 rows of
    ''' master1 linked through parentgrp, and the returned string ends in a comma.
    ''' </summary>
    Shared Function getAccGrpCode(ByVal tempGrpName As Long) As String
        Dim tmpBrowseParent As String
        Dim tmpQry As String
        Dim rsPop As ADODB.Recordset
        Dim strCode As String
        Dim iCounter As Integer

        ' The final assignment after the loop replaces this value on every normal return.
        getAccGrpCode = ""


        ' The Long is converted implicitly to its decimal text, which becomes the IN list of the
        ' first query.
        tmpBrowseParent = tempGrpName
        strCode = tempGrpName & " ,"
        ' There are at most 21 passes, each adding two levels, so groups nested more than 42
        ' levels down are never reached.
        ' Example: if 10 has child 11 and 11 has child 12, the result is "10 ,12, 11, ".
        For iCounter = 0 To 20
            ' A new Recordset is created each pass, and then replaced by the one RunSqlQueryReturn
            ' returns.
            rsPop = New ADODB.Recordset
            ' Codes are concatenated into the SQL text. tmpBrowseParent holds either the Long
            ' argument or codes read back from master1.
            tmpQry = "select code from master1 where  mastertype=1 and parentgrp in(" & tmpBrowseParent & " )"
            rsPop = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpQry, 1)
            ' An ADO RecordCount of -1 (count unknown) also passes this test; the EOF loop is what
            ' stops on an empty result. When no row is found, no further codes are added.
            If rsPop.RecordCount <> 0 Then
                ' This collects the grandchild codes found in this pass, under which the next
                ' pass queries.
                tmpBrowseParent = ""
                While rsPop.EOF = False
                    Dim rsPopUnderParent As ADODB.Recordset
                    rsPopUnderParent = New ADODB.Recordset
                    Dim tmpQryUnderParent As String
                    ' One extra query runs for each child row, so a pass with n children issues n
                    ' + 1 queries.
                    tmpQryUnderParent = "select code from master1 where  mastertype=1 and parentgrp in(" & rsPop.Fields("Code").Value & " )"
                    rsPopUnderParent = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpQryUnderParent, 1)
                    While rsPopUnderParent.EOF = False
                        If tmpBrowseParent <> "" Then tmpBrowseParent = tmpBrowseParent & ", "
                        tmpBrowseParent = tmpBrowseParent & rsPopUnderParent.Fields("Code").Value
                        ' Each grandchild code goes both into the result and into the IN list of
                        ' the next pass.
                        strCode = strCode & rsPopUnderParent.Fields("Code").Value & ", "
                        rsPopUnderParent.MoveNext()
                    End While

                    ' Each child is appended only after its own children, which gives the reversed
                    ' "12, 11" order in the example above.
                    strCode = strCode & rsPop.Fields("Code").Value & ", "

                    rsPop.MoveNext()
                End While
                ' Stops when no grandchild was found; otherwise the next query would carry an
                ' empty IN list.
                If tmpBrowseParent = "" Then Exit For
            End If
        Next

        ' The string ends in ", " whenever any descendant was found, and in " ," when only the
        ' starting code is present.
        getAccGrpCode = strCode
    End Function

    ''' <summary>
    ''' Same walk as getAccGrpCode but over mastertype 5 rows. Each pass queries the children of the
    ''' current list, then the children of each child, and the next pass starts from those
    ''' grandchildren, covering two levels per pass for at most 21 passes.
    ''' </summary>
    Shared Function getItemGrpCode(ByVal tempGrpName As Long) As String
        Dim tmpBrowseParent As String
        Dim tmpQry As String
        Dim rsPop As ADODB.Recordset
        Dim strCode As String
        Dim iCounter As Integer

        getItemGrpCode = ""


        tmpBrowseParent = tempGrpName
        ' Example: start 4 with one child 7 that has no child of its own gives "4 ,7, "; the first
        ' pass finds 7, its inner query finds nothing, and the loop exits.
        strCode = tempGrpName & " ,"
        For iCounter = 0 To 20
            rsPop = New ADODB.Recordset
            ' The IN list is either the starting code or the grandchild codes joined with ", " by
            ' the previous pass.
            tmpQry = "select code from master1 where  mastertype=5 and parentgrp in(" & tmpBrowseParent & " )"
            rsPop = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpQry, 1)
            ' ADO can report -1 for an unknown count, which also enters this block; the EOF loop
            ' below is what ends on an empty result.
            If rsPop.RecordCount <> 0 Then
                tmpBrowseParent = ""
                While rsPop.EOF = False
                    Dim rsPopUnderParent As ADODB.Recordset
                    rsPopUnderParent = New ADODB.Recordset
                    Dim tmpQryUnderParent As String
                    ' The child code read from the recordset is concatenated straight into the SQL
                    ' text.
                    tmpQryUnderParent = "select code from master1 where  mastertype=5 and parentgrp in(" & rsPop.Fields("Code").Value & " )"
                    rsPopUnderParent = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpQryUnderParent, 1)
                    While rsPopUnderParent.EOF = False
                        If tmpBrowseParent <> "" Then tmpBrowseParent = tmpBrowseParent & ", "
                        tmpBrowseParent = tmpBrowseParent & rsPopUnderParent.Fields("Code").Value
                        ' The same code feeds both the output string and the IN list of the next
                        ' pass.
                        strCode = strCode & rsPopUnderParent.Fields("Code").Value & ", "
                        rsPopUnderParent.MoveNext()
                    End While

                    ' The child is appended after its own children, matching the order
                    ' getAccGrpCode produces.
                    strCode = strCode & rsPop.Fields("Code").Value & ", "

                    rsPop.MoveNext()
                End While
                ' Without grandchildren there is nothing deeper to query, so the remaining passes
                ' are skipped.
                If tmpBrowseParent = "" Then Exit For
            End If
        Next

        getItemGrpCode = strCode

    End Function
    ''' <summary>
    ''' Instance method, unlike the two group functions, so it needs a NewMasterService object.
    ''' Example: "1234.5678" with NumDeci 2 is formatted to "1,234.57" under a culture that groups
    ''' by comma, and CDbl reads that back as 1234.57; with NumDeci 0 the text is converted
    ''' unrounded.
    ''' </summary>
    Function KP_DoubleValue(ByVal tmpDoubleValue As String, Optional ByVal NumDeci As Integer = 0) As Double

        'NumDeci:     Number of decimal place, this value -1 for Double in database
        On Error GoTo ErrHand
        ' Assigning the Integer 0 to the String parameter stores "0", so empty and "NaN" input
        ' both give 0. VB string comparison treats Nothing as equal to "", so a Nothing argument
        ' is replaced as well.
        If tmpDoubleValue = "" Or tmpDoubleValue = "NaN" Or Len(tmpDoubleValue) = 0 Then tmpDoubleValue = 0

        If NumDeci = 0 Then
            KP_DoubleValue = CDbl(tmpDoubleValue)
        Else
            ' FormatNumber rounds to NumDeci places and returns text, which CDbl parses back; with
            ' NumDeci -1, FormatNumber uses the locale's default number of decimals.
            KP_DoubleValue = CDbl(FormatNumber(tmpDoubleValue, NumDeci, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
        End If

exithere:
        Exit Function
ErrHand:
        ' Any conversion error, such as text like "abc", lands here and yields 0 instead of
        ' raising to the caller.
        KP_DoubleValue = 0
        Resume exithere

    End Function

    ''' <summary>
    ''' Instance method. Val reads only the leading numeric part, so "12abc" gives 12, "abc" gives 0
    ''' and "1 2" gives 12 because Val skips spaces.
    ''' </summary>
    Function KP_LongValue(ByVal tmpLongValue As String) As Long
        On Error GoTo ErrHand
        ' The String parameter receives "0" from the Integer literal; since Val("") is already 0,
        ' this only makes the empty case explicit.
        If tmpLongValue = "" Or Len(tmpLongValue) = 0 Then tmpLongValue = 0
        ' Val uses "." as the decimal point whatever the locale, and CLng rounds half to even, so
        ' "2.5" gives 2 and "3.5" gives 4.
        KP_LongValue = CLng(Val(tmpLongValue))

exithere:
        Exit Function
ErrHand:
        ' Reached on overflow, for example Val returning 1E20, which is beyond the Long range; the
        ' result is then 0.
        KP_LongValue = 0
        Resume exithere

    End Function

    ''' <summary>
    ''' Example: O'Neil becomes 'O''Neil' (quotes included), a single-quoted SQL literal with each
    ''' embedded quote doubled.
    ''' </summary>
    Function KP_StringValue(ByVal tmpStringValue As String) As String
        On Error GoTo ErrHand
        ' A Nothing or empty argument becomes "", so the function returns two quote characters
        ' ('') rather than an empty string.
        If tmpStringValue = Nothing Or Len(tmpStringValue) = 0 Then tmpStringValue = ""
        KP_StringValue = ("'" & Replace(tmpStringValue, "'", "''") & "'")

exithere:
        Exit Function
ErrHand:
        ' On error the result is an empty string with no quotes, unlike the '' returned for empty
        ' input.
        KP_StringValue = ""
        Resume exithere

    End Function

    ''' <summary>
    ''' No error handler; the result is -1 or 0 for Yes or No, as in the comment below.
    ''' </summary>
    Function KP_YesNoValue(ByVal YesNo As String) As Integer
        ' Yes = -1 ; No = 0 ... For Microsoft Access
        If UCase(YesNo) = "Y" Then
            KP_YesNoValue = -1
        Else
            KP_YesNoValue = 0
        End If
    End Function
#End Region

End Class
