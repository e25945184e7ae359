' Declares the value-type records that carry master data for sale/purchase types, tax categories
' with dated rate changes, accounts with contacts and opening balances, item opening stock by MC
' and bin, and voucher series settings. Parent records hold their child rows in array fields, and
' most child row types carry their own MasterCode and an SrNo to order them. A caller fills the
' header, sizes each array with ReDim, then fills the rows, because an array field of a new
' structure is Nothing and indexing it throws. Every type here is a Structure, so assigning one
' copies its scalar fields but only the reference of each array field, and a copy shares its child
' rows with its source.
Partial Public Class NewMasterService

    ''' <summary>
    ''' One sale/purchase type: its posting accounts, tax type and rate, the value of each tax
    ''' component and the account each component posts to. Dim inside a Structure declares a public
    ''' field, so the mix of Dim and Public here makes no difference to access.
    ''' </summary>
    Structure udtMasterSalePurchaseType
        Dim MasterCode As Int64
        Public Name As String
        Dim AccInfo As Int64
        Dim GoodsAcc As Int64
        Dim ServiceAcc As Int64
        Dim TaxType As Int64
        Dim Region As Int64 'New from flutter - foreign tax type selection (1-Intra, 2-Inter) for foreign currency, irrespective of GST attached
        Dim TypeTrans As Int64
        Dim TaxRate As Int64
        ''' <summary>
        ''' Each component value is a separate Double. Nothing in this structure derives one from
        ''' another or checks that they sum to TaxRate.
        ''' </summary>
        Dim CGST As Double
        Dim SGST As Double
        Dim IGST As Double
        Dim Cess As Double
        Dim AdCess As Double
        Dim SaleECom As Boolean 'GSTR Sale From ECom
        Dim SupplyNotify As Boolean 'Suppy Notify
        Dim PortalName As Int64 'Portal Name
        Dim CalMRP As Boolean  'Tax On MRP
        Dim CalTaxOn As Double       'Parameter for Tax Calculation on Item Grid - Add, (NEW FOR 3 CURRENCY)
        Dim TaxMRPMode As Int64 'Dropdown Mode for VAT - On, Less, 
        Dim TaxInclu As Boolean   'TaxInclusive Check Box
        Dim HideTaxRate As Boolean 'To Hide Tax Field In Invoice window.
        Dim AdjTaxInSale As Boolean 'Adjust Addl Tax in Sale Invoices
        ''' <summary>
        ''' Each TaxAcc field is the Int64 code of the account for one component, matched by name to
        ''' the values above. A field that was never filled reads 0.
        ''' </summary>
        Dim TaxAccCGST As Int64
        Dim TaxAccSGST As Int64
        Dim TaxAccIGST As Int64
        Dim TaxAccCess As Int64 'New from flutter
        Dim TaxAccAddcess As Int64 'New from flutter
        Dim SkipGST As Boolean 'New from flutter
        Public InvHeading As String
        Public InvDescription As String
        ''' <summary>
        ''' Rows of the multi-tax grid. On a fresh record this is Nothing, so UBound or For Each on
        ''' it throws until it is sized.
        ''' </summary>
        Dim stptMultitax() As udtMasterSTPTMultiTax
    End Structure

    ''' <summary>
    ''' One row of a sale/purchase type's multi-tax grid, ordered by SrNo. It holds the three
    ''' component percentages with the sale account and one posting account per component.
    ''' </summary>
    Structure udtMasterSTPTMultiTax
        Dim SrNo As Integer
        Dim MasterCode As Int64
        Dim Taxtype As Int64
        Dim CGSTPer As Double
        Dim SGSTPer As Double
        Dim IGSTPer As Double
        Dim Type As Int64
        Dim SaleAcc As Int64
        Dim CGSTAcc As Int64
        Dim SGSTAcc As Int64
        Dim IGSTAcc As Int64
    End Structure

    ''' <summary>
    ''' One dated rate row of a tax category. WEF is a Date, so a row that was never filled carries
    ''' Date.MinValue (1 January of year 1) rather than an empty value.
    ''' </summary>
    Structure udtMasterCateTaxChange
        Dim SrNo As Integer
        Dim MasterCode As Int64
        Dim WEF As Date
        Dim CGSTPer As Double
        Dim SGSTPer As Double
        Dim IGSTPer As Double
        Dim TaxType As Int64
        Dim PriceBaseTaxBasis As Double
    End Structure

    ''' <summary>
    ''' Tax category master: base component rates, cess rates with their posting accounts, a basis
    ''' block, and in Info the dated rate changes held as udtMasterCateTaxChange rows.
    ''' </summary>
    Structure udtMasterTaxCategory
        Dim MasterCode As Int64
        Public Name As String
        Dim Type As Int64
        Dim TaxIGST As Double
        Dim TaxCGST As Double
        Dim TaxSGST As Double
        Dim ZeroTaxType As Int64
        Dim TaxOnMRP As Boolean
        Dim TaxChange As Boolean
        Public TaxMRPName As String
        Dim BasisAmt As Double
        Dim BasisIGST As Double
        Dim BasisCGST As Double
        Dim BasisSGST As Double
        Dim CessPer As Double
        Dim ACessPer As Double
        Dim CessAccPost As Int64
        Dim ACessAccPost As Int64
        ''' <summary>
        ''' The Basis fields and the Basis _ForVch fields are two parallel sets of four values each.
        ''' They are stored separately, so writing one set leaves the other unchanged.
        ''' </summary>
        Dim BasisAmt_ForVch As Double
        Dim BasisIGST_ForVch As Double
        Dim BasisCGST_ForVch As Double
        Dim BasisSGST_ForVch As Double
        Dim CalTaxOn As Double
        Dim ZeroTax As Int64
        Dim BasisAppOn As Int64
        Dim BasisCondition As Int64
        Dim StockAccount As Int64
        Dim EnableGrid As Boolean
        ''' <summary>
        ''' Dated rate rows, Nothing until sized. A copy of the category shares these rows: after b
        ''' = a, setting b.Info(0).CGSTPer = 9 also makes a.Info(0).CGSTPer read 9, because both
        ''' fields point to one array.
        ''' </summary>
        Dim Info() As udtMasterCateTaxChange
    End Structure

    ''' <summary>
    ''' Stock limits for an item per MCCode. Each limit is held both as a Double quantity and as an
    ''' Integer number of days, and the two are independent fields.
    ''' </summary>
    Structure udtMasterItemCritical
        Dim SrNo As Integer
        Dim MasterCode As Int64
        Dim MCCode As Int64
        Dim MinQty As Double
        Dim MinDays As Integer
        Dim MaxQty As Double
        Dim MaxDays As Integer
        Dim ReOrdQty As Double
        Dim ReOrdDays As Integer
    End Structure

    ''' <summary>
    ''' One price-list row. Price, MRP, CompDis, CompMark and Notional are held as String rather
    ''' than Double, so they must be converted before any arithmetic. PriceListCode is text while
    ''' MasterCode is Int64.
    ''' </summary>
    Structure udtMasterItemMultiPriceList
        Dim MasterCode As Int64
        Dim GrdID As Integer
        Dim AppDate As Date
        Dim SalePurType As Integer
        Dim PriceListCode As String
        Dim Price As String
        Dim MRP As String
        Dim CompDis As String
        Dim CompMark As String
        Dim Notional As String 'Added new
    End Structure

    ''' <summary>
    ''' Prices and MRP for the main, alternate and sub units are Doubles. The compound discount,
    ''' compound markup and commission are strings, so each can hold text that is not a single
    ''' number.
    ''' </summary>
    Structure udtPrice
        Dim MainPrice As Double
        Dim AltPrice As Double
        Dim SubPrice As Double
        Dim NotionalValue As Double
        Dim MainMRP As Double
        Dim AltMRP As Double
        Dim SubMRP As Double
        Dim Compound_Discount As String
        Dim Compound_Markup As String
        Dim SaleManCommison As String
    End Structure

    ''' <summary>
    ''' One optional field definition: its caption, an Int64 type code and Decimals kept as a
    ''' String. MasterTypecode is a separate Int64 from MasterCode.
    ''' </summary>
    Structure udtMasterOptFld
        Dim SrNo As Integer
        Dim Caption As String
        Dim MasterCode As Int64
        Dim Type As Int64
        Dim Decimals As String
        Dim MaintainDatabase As Boolean
        Dim MasterTypecode As Int64
    End Structure

    ''' <summary>
    ''' One extra contact of a master, stored as an Int64 code in ContactName rather than as text.
    ''' </summary>
    Structure udtMasterMultiContact
        Dim SrNo As Integer
        Dim MasterCode As Int64
        Dim ContactName As Int64
    End Structure

    ''' <summary>
    ''' Account master. It holds the general, profile, address, tax, bank and optional-field
    ''' sections as flat fields, plus arrays for extra contacts, category tags and opening
    ''' references. The commented section headers only group fields and have no effect on layout or
    ''' access.
    ''' </summary>
    Structure udtMasterAcc
        '---------------General Tab-------------------------
        Dim MasterCode As Int64
        Public Name As String
        Public AliasName As String
        Public PrintName As String
        Dim UnderGrp As Int64
        ''' <summary>
        ''' Each balance has its own Int64 DRCR field next to it. A balance and its side are
        ''' therefore set separately, and the code that fills them has to keep the two in step.
        ''' </summary>
        Dim OpnBal As Double
        Dim PrvBal As Double
        Dim OpnBalOrginal As Double
        Dim PrvBalOrginal As Double
        Dim OpnBalDRCR As Int64
        Dim PrvBalDRCR As Int64
        Dim BillByBill As Boolean
        '------------Profile Configuration----------
        Dim AccCategory1 As Int64 'Credit
        Dim AccCategory2 As Int64 'Debit
        Dim CreditDaySale As Int64
        Dim CreditDayPur As Int64
        Dim TagSalesPList As Int64
        Dim TagPurPList As Int64
        Dim AutoAliasSrNo As Int64
        Dim TDSTCSAccount As Int64
        Dim TypeDealer As Int64
        '-----------Address Configuration----------
        Public Transport As String
        Public Station As String
        'User Default
        Dim SpcDefSaleType As Boolean
        Dim DefaultSaleType As Int64
        Public DefaultSaleTypeName As String
        Dim SpcDefPurType As Boolean
        Dim DefaultPurcType As Int64
        Public DefaultPurcTypeName As String
        Dim SpcContact As Boolean 'Multiple Cont
        Dim Contact As Int64
        Dim ChequeFormatName As Int64
        Dim TDSApplicable As Boolean
        Dim TCSApplicable As Boolean
        Dim PartyPayee As Int64
        Dim FreezeSaleType As Boolean
        Dim FreezePurType As Boolean
        Dim SpcContactLedger As Boolean
        Dim SpcDateofBirth As Boolean
        Dim SpcDateOfAnniversry As Boolean
        'For Price List
        Dim DrugExpiryDate1 As Date
        Dim DrugExpiryDate2 As Date
        Dim Parameter_SalePrice As Int32
        Dim Batch_SalePrice As Int32
        Dim ItemSRNo_SalePrice As Int32
        Dim MRP_SalePrice As Int32
        Dim Bundle_SalePrice As Int32
        '----------S/L Detail Configuration--------------
        Dim TradeType As Int64
        Dim Department As Int64
        Dim ContactLedger As Int64
        ''' <summary>
        ''' Birth and anniversary dates are kept as String, unlike DrugExpiryDate1 and 2, so the
        ''' type does not check that they hold valid dates.
        ''' </summary>
        Public DateofBirth As String
        Public DateOfAnniversary As String
        Public Organisation As String
        '-------------Address Configuartion-------------------------
        Public Add1 As String
        Public Add2 As String
        Public Add3 As String
        Public Add4 As String
        ''' <summary>
        ''' City, state and country are Int64 codes, and the state is also kept as text in
        ''' StateNameString. These are separate fields, and nothing here keeps them matching.
        ''' </summary>
        Dim City As Int64
        Dim StateName As Int64
        Public StateNameString As String
        Dim CountryName As Int64
        Public TelNo As String
        Public ContactPerson As String
        Public MobileNo As String
        Public EMAil As String
        Public Skype As String
        Public Website As String

        ''' <summary>
        ''' Alternate address block that mirrors the main one field for field, except that it has no
        ''' text form of the state.
        ''' </summary>
        Public AddAlt1 As String
        Public AddAlt2 As String
        Public AddAlt3 As String
        Public AddAlt4 As String
        Dim CityAlt As Int64
        Dim StateNameAlt As Int64
        Dim CountryNameAlt As Int64
        Public TelNoAlt As String
        Public ContactPersonAlt As String
        Public MobileNoAlt As String
        Public EMAilAlt As String
        Public SkypeAlt As String
        Public WebsiteAlt As String
        Public Fax As String
        Public EnableEmailQuery As String
        Public EnableSMSQuery As String
        Public ITPan As String
        Public AadhaarNo As String
        Public Ward As String
        Public LSTNo As String
        Public CSTNo As String
        Public TIN As String
        Public LBTNo As String
        Public GSTIN As String
        Public ServiceTaxNo As String
        Public IECode As String
        'Multiple Currency Details
        Dim MultiCurrency As Boolean
        Dim MultiOpDefCurr As Double
        Dim MultiDefCurr As Int32
        '------------Other Field-----------------------
        Public DrugLic1 As String
        Public DrugLic2 As String
        Public ChequeName As String
        Dim BankName As Int64
        Public BankAccNo As String
        Public BranchName As String
        Public IFSCCode As String
        Dim MaxCrLmt As Double
        Public Notes1 As String
        Public Notes2 As String
        Public Notes3 As String
        Public Notes4 As String
        Public Notes5 As String
        Public Notes6 As String
        Public Notes7 As String
        Public Notes8 As String
        Public Notes9 As String
        Public Notes10 As String
        ''' <summary>
        ''' Twenty fixed optional-field slots and ten notes above, all strings. They are separate
        ''' fields rather than an array, so adding a slot means adding a field and every place that
        ''' reads them by name.
        ''' </summary>
        Public OptFld1 As String
        Public OptFld2 As String
        Public OptFld3 As String
        Public OptFld4 As String
        Public OptFld5 As String
        Public OptFld6 As String
        Public OptFld7 As String
        Public OptFld8 As String
        Public OptFld9 As String
        Public OptFld10 As String
        Public OptFld11 As String
        Public OptFld12 As String
        Public OptFld13 As String
        Public OptFld14 As String
        Public OptFld15 As String
        Public OptFld16 As String
        Public OptFld17 As String
        Public OptFld18 As String
        Public OptFld19 As String
        Public OptFld20 As String
        Dim EnableTagItemCategory As Boolean
        Dim TagItemCategory As Int64
        Dim TDSTCSApplicable As Boolean
        Dim TDS194Q As Int32
        Dim TCS206C As Int32
        ''' <summary>
        ''' Child arrays of the account. Each is Nothing on a new record and is shared, not
        ''' duplicated, when the account is assigned to another variable.
        ''' </summary>
        Dim udtMasterMultiContactDetails() As udtMasterMultiContact
        Dim OpnInfo() As udtMasterOpn
        Dim OpnInfoMultiCurr() As udtMasterMultiCurrOp
        ''' <summary>
        ''' Two-dimensional array of the same row type as OpnInfo, sized with two bounds. For
        ''' example, ReDim OpnInfohh(2, 4) gives 3 by 5 = 15 rows, since VB bounds are inclusive.
        ''' </summary>
        Dim OpnInfohh(,) As udtMasterOpn
        ''' <summary>
        ''' Embedded structure rather than an array, so it exists with default values on every
        ''' account and is copied along with the account.
        ''' </summary>
        Dim udtSalemanDetails As udtAccountSaleman
        Dim udtMasterCategoryDetail() As udtMasterCategory 'Adding for Retail
        Dim TaxType As Int64
        Dim AnnualDepRate As Double
        Dim HalfDepRate As Double
        Dim BalanceCompAct As Double
        Dim GSTApplicaple As Boolean
        Dim ITCEligibilty As Int64
        Dim GSTCate As Int64
        ''' <summary>
        ''' HSNCode, ReverseCharge, PinCode and Distance are strings, so leading zeros such as those
        ''' in a pin code are kept as entered.
        ''' </summary>
        Public HSNCode As String
        Public ReverseCharge As String
        Public PinCode As String
        Public Distance As String
        Dim Mode As Int64
        Dim MaintainCr As Boolean
        Dim AllocateItemCost As Boolean
        Dim SpcSalesman As Boolean
        Dim External As Boolean
    End Structure

    'Account Multi Currency Opening Balance Details
    Structure udtMasterMultiCurrOp
        ''' <summary>
        ''' Opening balance in one currency: the foreign amount, its Int32 side in DC, the rate, the
        ''' amount in OpBalRs and AccOpnTotal, plus three salesman slots each with its own enable
        ''' flag.
        ''' </summary>
        Dim SrNo As Integer
        Dim MasterCode As Int64
        Dim Currency As Int64
        Dim OpBalCurr As Double
        Dim DC As Int32
        Dim OpBalRs As Double
        Dim CurrencyRate As Double
        Dim AccOpnTotal As Double
        Dim SaleMan1 As Int64
        Dim SaleMan2 As Int64
        Dim SaleMan3 As Int64
        Dim SaleManEnable1 As Boolean
        Dim SaleManEnable2 As Boolean
        Dim SaleManEnable3 As Boolean
        ''' <summary>
        ''' Typed from AccountingVoucherUDT rather than from the udtMasterOpn of this class. Rows
        ''' moving between the two have to be copied field by field.
        ''' </summary>
        Dim AccRef() As AccountingVoucherUDT.udtMasterOpn

    End Structure

    ''' <summary>
    ''' Reference data for one earlier purchase voucher: its code, date, taxable and tax amounts,
    ''' currency code and rate, and Response text. DateString keeps a text form of the date beside
    ''' VchDate.
    ''' </summary>
    Structure udtPurchaseVch_Details 'Added to Get Vch Refrence
        Dim VchCode As Int64
        Dim VchDate As Date
        Dim VchTaxableAmt As Double
        Dim IGSTAmt As Double
        Dim CGSTAmt As Double
        Dim SGSTAmt As String
        Dim Response As String
        Dim DateString As String
        Dim STPTType As String
        Dim CurrencyCode As Int64
        Dim CurrencyRate As Double
    End Structure

    'new Code for Purchase Agst Vch
    Structure udtTran_PreviousVchHeaderDetails 'New Purchase VOucher
        ''' <summary>
        ''' Header of a previous voucher, loaded so another voucher can be made against it. It
        ''' carries two parties, MatCent, the sale/purchase type, currency, price-list switches and
        ''' later the BOM and job work fields, each code paired with its display name.
        ''' </summary>
        Dim Response As String
        Dim ITCEligility As String
        Dim Party As Int64
        Dim PartyName As String
        Dim Party2 As Int64
        Dim PartyName2 As String
        Dim MatCent As Int64
        Dim MatCentName As String
        Dim SalePurType As Int64
        Dim SalePurTypeName As String
        Dim STPTSaleAccount As Int64
        Dim CurrencyCode As Int64 'Declared for Multiple Currency
        Dim CurrencyName As String 'Declared for Multiple Currency
        Dim CurrencyRate As Double
        ''' <summary>
        ''' The five PriceLst fields are independent Int32 values, one per kind of price list, and
        ''' none is derived from another.
        ''' </summary>
        Dim ItemMultiPriceLst As Int32
        Dim ParameterPriceLst As Int32
        Dim ItemSrnoPriceLst As Int32
        Dim BatchPriceLst As Int32
        Dim MRPWisePriceLst As Int32
        Dim MatIssRecType As Int32
        Dim Type As Int32
        Dim Rectype As Int32  'WHOLE/PART/ADJUST ENTRY
        Dim RectypeAdjustID As Int32
        'new for Manufucture War
        Dim BOMCode As Int64
        Dim BOMQty As Double
        Dim BomUnitCode As Int64
        ''' <summary>
        ''' JobworkDate is a Date, so a header that was never filled reads Date.MinValue.
        ''' </summary>
        Dim JobworkDate As Date
        Dim JobworkProcess As Int64
        Dim JobworkProcessName As String 'Cheque Format Selection
    End Structure
    'new End for Purchase Agst Vch

    Structure udtMasterOpnItem
        ''' <summary>
        ''' Opening stock of an item at one MC: quantities in the main, alternate and sub units, an
        ''' amount, and an EnableBin flag beside the bin-wise rows in udtItemBinRef. Serial, batch,
        ''' parameter and MRP-wise detail arrays sit next to them.
        ''' </summary>
        Dim SrNo As Integer
        Dim MasterCode As Int64
        Dim MC As Int64
        Dim MainQty As Double
        Dim AltQty As Double
        Dim SubQty As Double
        Dim Amt As Integer
        Dim EnableBin As Boolean
        ''' <summary>
        ''' Bin rows repeat the quantity and detail arrays one level down, so detail can be held at
        ''' item level, at bin level or both. The type does not force bin rows to add up to the item
        ''' totals.
        ''' </summary>
        Dim udtItemBinRef() As udtMasterOpnItemMCBin
        Public udtItemSerialNo As udtItemSerialNoSetting  'For Item Master Only   - Added on 29 Oct 07
        Public udtItemSRNoRef() As udtItemSRNo 'For Transaction to Save SRNo. for Grid... - Added on 13 Jan 09
        Public udtItemBatchRef() As udtItmBatchDetails
        Public udtItmParameterRef() As udtItmParameterDetails 'Specifically developed for OIL Version
        Public udtItmMRPWiseRef() As udtItmMRPWiseDetails
    End Structure

    ''' <summary>
    ''' One bin row of an item's opening stock at MCCode. Amount, Discount and NetAmt are three
    ''' separate Doubles, and the type does not derive NetAmt from the other two.
    ''' </summary>
    Structure udtMasterOpnItemMCBin
        Dim SrNo As Integer
        Dim MCSrNo As Integer 'Declared for Edit Purpose
        Dim MasterCode As Int64
        Dim MCCode As Int64
        Dim Bin As Int64
        Dim MainQty As Double
        Dim AltQty As Double
        Dim SubQty As Double
        Dim Amount As Double
        Dim Discount As Double
        Dim NetAmt As Double
        Public udtItemSerialNo As udtItemSerialNoSetting  'For Item Master Only - Added on 30 Oct 07
        Public udtItemSRNoRef() As udtItemSRNo 'For Transaction to Save SRNo. for Grid... - Added on 13 Jan 09
        Public udtItemBatchRef() As udtItmBatchDetails
        Public udtItmParameterRef() As udtItmParameterDetails 'Specifically developed for OIL Version
        Public udtItmMRPWiseRef() As udtItmMRPWiseDetails
    End Structure

    ''' <summary>
    ''' One bill-by-bill opening reference: method, reference number and date, debit, credit and
    ''' plain amounts with DC_Nature, a due date, currency fields and salesman data. Rows are value
    ''' types, so For Each over an array of them yields copies; edits must go through the index, as
    ''' in OpnInfo(i).Amount = 500.
    ''' </summary>
    Structure udtMasterOpn
        Dim SrNo As Integer
        Dim Method As String
        Dim MasterCode As Int64
        Dim RefNo As String
        Dim Dated As Date
        Dim DebitAmt As Double
        Dim CreditAmt As Double
        Dim Amount As Double
        Dim DC_Nature As Integer
        Dim DueDate As Date
        Dim MultiCur As Int64
        Dim MiltiCurrAmt As Double
        Dim OrgnalBillAmt As Double
        Dim RefGrp As Int64
        Dim Narration As String
        Dim RefCode As String 'Only used for Load Reason in Invetory Voucher Will not store in DB
        Dim AccountRow As Integer
        Dim MultiCurrSrno As Integer
        Dim DefaultAmtRS As Double
        'Declaration for Multi Curency at Agst Ref'
        Dim CurrencyCode As Int64      'Declared for Multiple Currency
        Dim CurrencyRate As Double     'Declared for Multiple Currency
        Dim DefCurrencyAmt As Double   'Declared for Multiple Currency
        Dim SaleMan1 As Int64
        Dim SaleMan2 As Int64
        Dim SaleMan3 As Int64
        Dim SaleManEnable1 As Boolean
        Dim SaleManEnable2 As Boolean
        Dim SaleManEnable3 As Boolean
        ''' <summary>
        ''' Embedded salesman detail for this row, held apart from the three SaleMan and
        ''' SaleManEnable pairs above.
        ''' </summary>
        Dim udtSalemanDetail As udtVchSaleman
    End Structure

    ''' <summary>
    ''' Three salesman slots with identical field sets, told apart only by the suffix 1, 2 or 3.
    ''' Each slot has a specify flag, salesman code, applied-on code, mode, commission value and
    ''' amount, and sale and purchase posting accounts. AccountPostDefaultCredit is the one field
    ''' not repeated per slot.
    ''' </summary>
    Structure udtVchSaleman
        Dim AccountPostDefaultCredit As Int64
        Dim SpecifySalesman1 As Boolean
        Dim SalesmanName1 As Int64
        Dim SalesManAppliedOn1 As Int32
        Dim Mode1 As Int64
        Dim Commission1 As Double
        Dim CommissionAmt1 As Double
        Dim AccountPostSaleAcc1 As Int64
        Dim AccountPostPurAcc1 As Int64

        Dim SpecifySalesman2 As Boolean
        Dim SalesmanName2 As Int64
        Dim SalesManAppliedOn2 As Int32
        Dim Mode2 As Int64
        Dim Commission2 As Double
        Dim CommissionAmt2 As Double
        Dim AccountPostSaleAcc2 As Int64
        Dim AccountPostPurAcc2 As Int64

        Dim SpecifySalesman3 As Boolean
        Dim SalesmanName3 As Int64
        Dim SalesManAppliedOn3 As Int32
        Dim Mode3 As Int64
        Dim Commission3 As Double
        Dim CommissionAmt3 As Double
        Dim AccountPostSaleAcc3 As Int64
        Dim AccountPostPurAcc3 As Int64
    End Structure

    ''' <summary>
    ''' One POS grid row. BSType and BSAppliedOn are strings, while BSCode is an Int64 code.
    ''' </summary>
    Structure udtPosGrid
        Dim SrNo As Integer
        Dim BSType As String
        Dim BSCode As Int64
        Dim BSAppliedOn As String
    End Structure
    ''' <summary>
    ''' Calculation settings made of three formula strings, Integer codes for the calculation type,
    ''' profit basis, purchase price basis and rounding, three Double values, and RoundOffNear as
    ''' Int64.
    ''' </summary>
    Structure udtMasterSPCalConfig
        Dim Formula1 As String
        Dim Formula2 As String
        Dim Formula3 As String
        Dim CalcuationType As Integer
        Dim ProfitBasis As Integer
        Dim Values As Double
        Dim Values1 As Double
        Dim Values2 As Double
        Dim PurchasePriceBasis As Integer 'This is Purchase Price Basis as on Date(1), Latest Purchase(2), Standard Cost(3) changed for Pharma VERSION
        Dim RoundOff As Integer
        Dim RoundOffNear As Int64
    End Structure
    ''' <summary>
    ''' One extra alias of an item, with its own quantity, unit code and sale, purchase and MRP
    ''' prices as Doubles. MinSalePrice is an Integer and so holds whole numbers only.
    ''' </summary>
    Structure udtMasterMultiAlias
        Dim SrNo As Integer
        Dim MasterCode As Int64
        Public ItemAlias As String
        Dim Qty As Double
        Dim Unit As Int64
        Dim SalePrice As Double
        Dim PurcPrice As Double
        Dim MRPPrice As Double
        Dim MinSalePrice As Integer
    End Structure
    ''' <summary>
    ''' Tag of one category code to a master, ordered by SrNo. udtMasterAcc keeps a list of these in
    ''' udtMasterCategoryDetail.
    ''' </summary>
    Structure udtMasterCategory
        Dim MasterCode As Int64
        Dim SrNo As Int32
        Dim CateCode As Int64
    End Structure

    ''' <summary>
    ''' Voucher series master: numbering rules, item editor layout, miscellaneous switches,
    ''' round-off settings, print and price-list options, and nested configuration fields and
    ''' arrays.
    ''' </summary>
    Structure udtMasterVchSeries
        '-----------General Tab-----------------
        Dim MasterCode As Int64
        Public Name As String
        Public AliasName As String
        Public PrintName As String
        Dim SeriesID As Integer
        Dim Vchtype As Int64
        Dim NumberType As Int64
        Dim DuplicateVch As Int64
        Dim BlankVch As Int64
        Dim RenumFrequency As Int64
        Dim EmbYear As Int64
        Dim AsPrefix As Int64
        Public Separator As String
        Public Prefix As String
        Public Suffix As String
        ''' <summary>
        ''' StartingNo, EndingNo with SpcEndNo, WarningBefore, and Fixlen with TotalLen and
        ''' PaddingChr are stored as separate values. Nothing in the type ties EndingNo to SpcEndNo
        ''' or TotalLen to Fixlen.
        ''' </summary>
        Dim StartingNo As Int64
        Dim SpcEndNo As Boolean
        Dim EndingNo As Int64
        Dim WarningBefore As Int64
        Public WarningMsg As String
        Dim MaintainBook As Boolean
        Dim BookSize As Int64
        Dim Fixlen As Boolean
        Dim TotalLen As Int64
        ''' <summary>
        ''' PaddingChr is a String, so the type does not limit it to one character.
        ''' </summary>
        Public PaddingChr As String
        Dim ItmDiscMaster As Int64
        Dim ItmMarkMaster As Int64
        Dim EnableImage As Boolean
        Dim EnableNotes As Boolean
        '--------------Item Editor---------------------------------------
        Dim ItemDescFld As Int32
        Public ItemAddFldName As String
        Dim ItemDesFldChar As Int32
        Dim ListItemSorting As Int32
        Dim RowsShowItem As Int32
        Dim RowsShowBSun As Int32
        Dim OptFld As Int64
        Dim ItmDescription As Boolean
        Dim AddFld As Boolean
        Dim ItmDiscount As Boolean
        Dim ItmMarkup As Boolean
        Dim SetDefDate As Int64
        '-----------Mis. Configuration------------------
        Dim SepBillingDet As Int64
        Dim ZeroValue As Boolean
        Dim InputItmMRP As Boolean
        Dim SendSMS As Boolean
        Dim SendEMail As Boolean
        Dim InputTrans As Boolean
        Dim ItmSorting As Boolean
        Dim SkipItmQty As Boolean
        Dim AutoRound As Boolean
        Dim PrintAccVch As Boolean 'Make it General For A/c Vchs
        Dim PrintInventVch As Boolean 'Make it General For Inv Vchs
        Dim PrintSaleInvVch As Boolean 'Make it Available Only for Sales Vchs
        Dim VchAfterSave As Boolean
        Dim PrintBarcode As Boolean
        Dim EnableSettlement As Boolean
        Dim PromptCopyVch As Boolean
        Dim EnablePOS As Boolean 'for RegPOS Cr/Dr return code
        Dim ShowRefWindow As Boolean
        Dim AutoCalculateQty As Boolean 'Auto calculate QTY in Adjustment voucher
        Dim AskSaveVch As Boolean
        Dim EnableCashDef As Boolean
        Dim EnableTransport As Boolean
        Dim EnableItemSorting As Boolean
        Dim EnableCashTender As Boolean
        Dim VchDateSetting As Integer 'Transaction Voucher Date Seting
        Dim ShowSideWayPreBill As Boolean
        Dim ShowSideWayParty As Boolean
        Dim ShowSideWayItem As Boolean
        Dim ShowSideWaySubDetails As Boolean
        Dim ShowSideWayTaxSumm As Boolean
        '---------------------------------------------
        Dim RoundedMode As Integer 'Round Off Mode - On,Up,Dn,None
        Dim RoundedUpperAcc As Int64 'Round Off Upper Account
        Dim RoundedLowerAcc As Int64 'Round Off Lower Acc
        Dim RoundedNearest As Double 'Round Off Near
        Dim RoundedAskBefore As Boolean 'Round Off Ask

        Dim EnableSettlementPartyAccount As Boolean
        Dim EnableAccountPostForLabourCharge As Boolean
        Dim EnableEInvoice As Boolean
        Dim EnableEWayBill As Boolean
        Dim EnableQC As Boolean
        Dim ConsolidateItemPendingRef As Boolean
        Dim EnableJobCardNo As Boolean
        Dim udtConfigSepBills As udtConfigEnableSeparateBilling
        Dim udtConfigEnaSettle As udtConfigEnableSettlement
        Dim SeriesConfig_Misc As MasterSeriesConfig_Misc
        '---------General Tab-----------------
        Public VoucherCaption As String
        Dim VoucherEdition As Int64
        '-----------Purchase Control Bill Register Tool Configuration---------
        Dim ShowItemGrp As Boolean
        '----------------Price List Configuration------------------------------
        Dim CheckBox_ItmMC As Boolean 'Show Item-MC in Price List Config
        Dim CheckBox_AltQty As Boolean 'Show Qty in Price List Config
        Dim CheckBox_AltUnit As Boolean 'Show Unit in Price List Config
        Dim CheckBox_AltPrice As Boolean 'Show Price in Price List Config
        Dim CheckBox_ItmDisc As Boolean 'Show Item Discount in Price List Config
        Dim CheckItemDescription As Boolean 'Show Item Description in Price List Config
        Dim CheckBox_SubQty As Boolean 'Show Sub-Qty in Price List Config
        Dim CheckBox_SubUnit As Boolean 'Show Sub-Unit in Price List Config
        Dim CheckBox_SubPrice As Boolean 'Show Sub-Price in Price List Config
        Dim CheckBox_ItmMark As Boolean 'Show Item-Markup in Price List Config
        Dim CheckBox_Parameter As Boolean 'Show Parameter in Price List Config
        Dim CheckBox_ItemMRP As Boolean 'Show Item-MRP in Price List Config
        Dim CheckBox_ItemGrp As Boolean 'Show Item-Group in Price List Config
        '----------Trn Optional Fields---------------------------------------
        Dim EnableShortcutAccCreation As Boolean
        Dim udtEnableCashTender As Boolean
        Dim udtMConfigAccCreationFld As udtMConfigAccCreation

        ''' <summary>
        ''' The series' optional field definitions, one udtMasterOptFld per SrNo. This array is
        ''' Nothing until sized.
        ''' </summary>
        Dim udtMasterOptionalFld() As udtMasterOptFld
        Dim udtConfigVchQCDet As udtConfigVchQC
        Dim udtPOSSetting As udtConfigPOSData
        Dim udtConfigZeroValid As udtConfigZeroValidation 'New Structure
        'Added for Book Printing
        Dim udtConfigPrintOpt As udtConfigPrintOption 'Changed to New Configurations
        Dim udtConfigPrtAcc As udtConfigPrintAcc 'New Structure for Accounts Vch
        Dim udtConfigPrtInv As udtConfigPrintInv 'New Structure for Inv Vch
        '----------------------------------------------------------------
        Public udtMasterConfigAddFld As udtMConfigAddFld
        Public udtMasterConfigDesFld As udtMConfigDesFld
        ''' <summary>
        ''' These two fields share one type but are distinct fields, so assigning one leaves the
        ''' other as it was.
        ''' </summary>
        Public udtConfigNotationals As udtConfigNotational
        Public udtConfigNotationalDetails As udtConfigNotational
        ''' <summary>
        ''' Rows for the previous-bill, party and item side-way grids. Each array is Nothing until
        ''' sized and is shared by any copy of the series.
        ''' </summary>
        Public udtSideWaysPrvBilldetails() As udtSideWaysPrvBill
        Public udtSideWaysGridPartydetails() As udtSideWaysGridParty
        Public udtSideWaysGridItemdetails() As udtSideWaysGridItem
    End Structure

    ''' <summary>
    ''' The three side-way row types have the same fields but are separate types, so a row of one
    ''' cannot be stored in an array of another without copying each field. SeriesCode is Long,
    ''' which in VB is the same as Int64.
    ''' </summary>
    Structure udtSideWaysPrvBill
        Dim Srno As Integer
        Public Caption As String
        Public FeildTagNameID As String
        Dim SeriesCode As Long
        Dim Type As Integer '0 Means Item , 1 Means Parameter , 2 Means Batch
    End Structure
    ''' <summary>
    ''' Rows for the party side-way grid, kept in udtSideWaysGridPartydetails of the series.
    ''' </summary>
    Structure udtSideWaysGridParty
        Dim Srno As Integer
        Public Caption As String
        Public FeildTagNameID As String
        Dim SeriesCode As Long
        Dim Type As Integer '0 Means Item , 1 Means Parameter , 2 Means Batch
    End Structure
    ''' <summary>
    ''' Rows for the item side-way grid, kept in udtSideWaysGridItemdetails of the series.
    ''' </summary>
    Structure udtSideWaysGridItem
        Dim Srno As Integer
        Public Caption As String
        Public FeildTagNameID As String
        Dim SeriesCode As Long
        Dim Type As Integer '0 Means Item , 1 Means Parameter , 2 Means Batch
    End Structure

End Class
