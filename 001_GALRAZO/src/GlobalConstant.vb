''' <summary>
''' Holds the program-wide state and numeric codes that other modules share. It creates single
''' instances of the configuration, master, company, user, database and query services when the
''' module is first used, and declares configuration structures that other code fills and reads.
''' Integer constants give each voucher kind, master kind, tax mode and bill-sundry nature a number.
''' Three enums re-expose the voucher numbers under many alias names, and several of those aliases
''' reuse one number for different meanings. Conversion helpers turn user or database text into
''' Double, Long and -1/0 flag values, and the numeric ones return 0 instead of raising an error on
''' bad input. Everything here is Public and module-level, so a change to any value is seen by the
''' whole program at once.
''' </summary>
Module GlobalConstant
    Public ConfVoucherSeries As ConfigurationInfo.udtVoucherSeriesConfig
    Public ConfUserControl As UserControl.udtUserControl
    ''' <summary>
    ''' Each service object here is created once, when the module is first used, and the same
    ''' instance is shared by every caller; because these are fields, not constants, assigning a new
    ''' object replaces it for the whole program.
    ''' </summary>
    Public c_config As ConfigurationInfo = New ConfigurationInfo
    Public C_MS As MasterService = New MasterService
    Public C_CI As CompanyInfo = New CompanyInfo
    Public C_User As UserControl = New UserControl
    Public C_NMS As NewMasterService = New NewMasterService
    ''' <summary>
    ''' Program-wide mutable values with no initializer, so PageNo starts at 0 and regenrateTriger
    ''' at False until some caller sets them.
    ''' </summary>
    Public PageNo As Integer
    Public regenrateTriger As Boolean
    'Constants
    Public Const SALE_ORDER As Integer = 12
    ''' <summary>
    ''' The voucher type codes are not listed in numeric order and have gaps (1, 20 to 25, 37 and 38
    ''' are not assigned here), so look a code up by its name, not by its position in the list.
    ''' </summary>
    Public Const CR_NOTE As Integer = 18
    Public Const QCMATERIAL_OUT As Integer = 34
    Public Const QCMATERIAL_IN As Integer = 33
    Public Const PURCHASE_REQUISITION As Integer = 32
    Public Const INDENT As Integer = 31
    Public Const WORK_ORDER As Integer = 30
    Public Const GATE_PASS_OUT As Integer = 29
    Public Const GATE_PASS_IN As Integer = 28
    Public Const PURCHASE_QUOTATION As Integer = 27
    Public Const SALE_QUOTATION As Integer = 26
    Public Const PAYMENT As Integer = 19
    Public Const PACKING_LIST As Integer = 35
    Public Const SALE As Integer = 9
    Public Const PURCHASE As Integer = 2
    Public Const SALE_RETURN As Integer = 3
    Public Const MATERIAL_RECEIPT As Integer = 4
    Public Const STOCK_TRANSFER As Integer = 5
    Public Const PRODUCTION As Integer = 6
    Public Const RECEIPT As Integer = 14
    Public Const STOCK_JOURNAL As Integer = 8
    Public Const DR_NOTE As Integer = 17
    Public Const PURCHASE_RETURN As Integer = 10
    Public Const MATERIAL_ISSUE As Integer = 11
    Public Const PSTK_VERIFICATION As Integer = 36
    Public Const PURCHASE_ORDER As Integer = 13
    Public Const CONTRA As Integer = 15
    Public Const JOURNAL As Integer = 16
    Public Const UNASSEMBLE As Integer = 7
    Public Const JOB_WORK_TRANSFER As Integer = 39
    Public Const INTERNAL_CHALLAN_OUT As Integer = 40
    Public Const INTERNAL_CHALLAN_IN As Integer = 41
    Public Const Job_Card_No As Integer = 42
    Public Const Weigh_Bridge As Integer = 43
    Public Const Test_Certificate As Integer = 44

    ''' <summary>
    ''' The voucher type codes above under the names the reports and the item loader give them.
    ''' Delivery Note, Sales Challan and Challan are the material issue; Material Receipt Note,
    ''' Purchase Challan and BChallan the material receipt; the service and proforma kinds are the
    ''' sale and purchase of this program. The last names stand for what one report's list holds in
    ''' their place: the types a ledger leaves out (12, 13, 26, 27, 31), the adjustment rectypes
    ''' (25, 8), the order and job order rectypes (801, 41) and the stock vouchers ItemCosting_Main
    ''' values.
    ''' </summary>
    Public Enum VchType
        ''' <summary>
        ''' Many names share one number, so a VchType value cannot show which alias was written;
        ''' Enum.ToString or GetName on 11 returns one of the eight material-issue names with no
        ''' guaranteed choice, and a Select Case listing two aliases of one number only ever runs
        ''' the first matching Case.
        ''' </summary>
        Sales = GlobalConstant.SALE
        Sale = GlobalConstant.SALE
        SaleInvoice = GlobalConstant.SALE
        Service = GlobalConstant.SALE
        Purchase = GlobalConstant.PURCHASE
        ServicePurchase = GlobalConstant.PURCHASE
        ProformaPurchase = GlobalConstant.PURCHASE
        SalesReturn = GlobalConstant.SALE_RETURN
        Sales_Return = GlobalConstant.SALE_RETURN
        PurchaseReturn = GlobalConstant.PURCHASE_RETURN
        Purchase_Return = GlobalConstant.PURCHASE_RETURN
        MatrialIssue = GlobalConstant.MATERIAL_ISSUE
        MaterialIssue = GlobalConstant.MATERIAL_ISSUE
        Material_Issue = GlobalConstant.MATERIAL_ISSUE
        Stock_MatIssue = GlobalConstant.MATERIAL_ISSUE
        Delivery_Note = GlobalConstant.MATERIAL_ISSUE
        DeliveryNote = GlobalConstant.MATERIAL_ISSUE
        SalesChallan = GlobalConstant.MATERIAL_ISSUE
        Challan = GlobalConstant.MATERIAL_ISSUE
        BChallan = GlobalConstant.MATERIAL_RECEIPT
        Mat_Receipt_Note = GlobalConstant.MATERIAL_RECEIPT
        MaterialReceipt = GlobalConstant.MATERIAL_RECEIPT
        Material_Receipt = GlobalConstant.MATERIAL_RECEIPT
        Material_Receipts = GlobalConstant.MATERIAL_RECEIPT
        Stock_MatReceipt = GlobalConstant.MATERIAL_RECEIPT
        PurchaseChallan = GlobalConstant.MATERIAL_RECEIPT
        StockTransfer = GlobalConstant.STOCK_TRANSFER
        Stock_Transfer = GlobalConstant.STOCK_TRANSFER
        Production = GlobalConstant.PRODUCTION
        Manufacturing = GlobalConstant.PRODUCTION
        UnAssemble = GlobalConstant.UNASSEMBLE
        StockJournal = GlobalConstant.STOCK_JOURNAL
        SalesOrder = GlobalConstant.SALE_ORDER
        SaleOrder = GlobalConstant.SALE_ORDER
        Sales_Order = GlobalConstant.SALE_ORDER
        PurchaseOrder = GlobalConstant.PURCHASE_ORDER
        Purchase_Order = GlobalConstant.PURCHASE_ORDER
        Receipt = GlobalConstant.RECEIPT
        Contra = GlobalConstant.CONTRA
        Journal = GlobalConstant.JOURNAL
        DebitNote = GlobalConstant.DR_NOTE
        CreditNote = GlobalConstant.CR_NOTE
        Payment = GlobalConstant.PAYMENT
        Sale_Quotation = GlobalConstant.SALE_QUOTATION
        SaleQuotation = GlobalConstant.SALE_QUOTATION
        Purchase_Quotation = GlobalConstant.PURCHASE_QUOTATION
        PurchaseQuotation = GlobalConstant.PURCHASE_QUOTATION
        Gate_Pass_IN = GlobalConstant.GATE_PASS_IN
        GatePassIn = GlobalConstant.GATE_PASS_IN
        Gate_Pass_OUT = GlobalConstant.GATE_PASS_OUT
        GatePassOut = GlobalConstant.GATE_PASS_OUT
        Work_Order = GlobalConstant.WORK_ORDER
        WorkOrder = GlobalConstant.WORK_ORDER
        Indent = GlobalConstant.INDENT
        PurchaseRequisition = GlobalConstant.PURCHASE_REQUISITION
        QC_Material_IN = GlobalConstant.QCMATERIAL_IN
        QCMaterialIn = GlobalConstant.QCMATERIAL_IN
        QC_Material_OUT = GlobalConstant.QCMATERIAL_OUT
        QCMaterialOut = GlobalConstant.QCMATERIAL_OUT
        PackingList = GlobalConstant.PACKING_LIST
        Stock_Verification = GlobalConstant.PSTK_VERIFICATION
        StockVerification = GlobalConstant.PSTK_VERIFICATION
        Job_Processing = GlobalConstant.JOB_WORK_TRANSFER
        JobWorkTransfer = GlobalConstant.JOB_WORK_TRANSFER
        InternalChallanOut = GlobalConstant.INTERNAL_CHALLAN_OUT
        InterStockTransfer = GlobalConstant.INTERNAL_CHALLAN_IN
        Job_Worker_Challan_New = GlobalConstant.Job_Card_No
        JobCard = GlobalConstant.Job_Card_No
        ''' <summary>
        ''' From here several names take the number of an unrelated constant: debitNoteStM is 14
        ''' like Receipt, OP_Receipt is 26 like SaleQuotation, and Stock_Journal is 31 like Indent
        ''' rather than 8 like StockJournal, so a comparison against one of these names also matches
        ''' those other vouchers.
        ''' </summary>
        debitNoteStM = GlobalConstant.RECEIPT
        OP_Receipt = GlobalConstant.SALE_QUOTATION
        OP_Bill = GlobalConstant.PURCHASE_QUOTATION
        Stock_Journal = GlobalConstant.INDENT
        GST_TDS = GlobalConstant.SALE_QUOTATION
        J = GlobalConstant.PURCHASE_QUOTATION
        Material_Receipts_Note = GlobalConstant.INDENT
        Osn = GlobalConstant.SALE_ORDER
        Ctr = GlobalConstant.PURCHASE_ORDER
        WagesProcessing = GlobalConstant.PURCHASE_QUOTATION
        WagesReceipt = GlobalConstant.SALE_QUOTATION
        WagesPayment = GlobalConstant.INDENT
        ''' <summary>
        ''' These are the only members given literal numbers; 25 and 801 match no voucher constant
        ''' above, while 8 equals STOCK_JOURNAL and 41 equals INTERNAL_CHALLAN_IN, so BomAdj is the
        ''' same value as StockJournal and JobOrderCreateMemo the same value as InterStockTransfer.
        ''' </summary>
        ItemLocTransfer = 25
        BomAdj = 8
        OrderForm = 801
        JobOrderCreateMemo = 41
        ''' <summary>
        ''' These names take stock-voucher numbers: RawMaterialsInward is 5, ItemReceipt 8,
        ''' RawMaterialsReturn 6, ItemIssue 31, P_and_L 40 and LessProduction 7.
        ''' </summary>
        RawMaterialsInward = GlobalConstant.STOCK_TRANSFER
        ItemReceipt = GlobalConstant.STOCK_JOURNAL
        RawMaterialsReturn = GlobalConstant.PRODUCTION
        ItemIssue = GlobalConstant.INDENT
        P_and_L = GlobalConstant.INTERNAL_CHALLAN_OUT
        LessProduction = GlobalConstant.UNASSEMBLE
    End Enum

    ''' <summary>
    ''' The voucher types the outstanding reports, the trial balance and the debit note list name
    ''' this way. Pay, Rec, Journal, Contra and OpeningBalance (like ReversingJournal, WriteOff, PCash,
    ''' RCash and DC) are the types a ledger leaves out: orders, quotations and indents.
    ''' </summary>
    Public Enum EnumVoucherType
        ''' <summary>
        ''' The same member name carries different numbers in different enums: Journal is 27 here,
        ''' 16 in VchType and 12 in VoucherType, and Contra is 26 here but 15 in VchType, so casting
        ''' a value from one enum to another by number changes which voucher it names.
        ''' </summary>
        DebitNote = GlobalConstant.DR_NOTE
        CreditNote = GlobalConstant.CR_NOTE
        Pay = GlobalConstant.SALE_ORDER
        Rec = GlobalConstant.PURCHASE_ORDER
        Journal = GlobalConstant.PURCHASE_QUOTATION
        Contra = GlobalConstant.SALE_QUOTATION
        OpeningBalance = GlobalConstant.INDENT
        ReversingJournal = GlobalConstant.PURCHASE_QUOTATION
        WriteOff = GlobalConstant.INDENT
        PCash = GlobalConstant.PURCHASE_QUOTATION
        RCash = GlobalConstant.SALE_QUOTATION
        DC = GlobalConstant.INDENT
        ''' <summary>
        ''' MatIssue, PureInventoryMatIssue and MaterialI are all 11, and the receipt trio (4) and
        ''' the transfer trio (5) match in the same way, so the pure-inventory names cannot be told
        ''' apart from the plain ones by value.
        ''' </summary>
        MatIssue = GlobalConstant.MATERIAL_ISSUE
        MatRec = GlobalConstant.MATERIAL_RECEIPT
        StockTransfer = GlobalConstant.STOCK_TRANSFER
        PureInventoryMatIssue = GlobalConstant.MATERIAL_ISSUE
        PureInventoryMatReceipt = GlobalConstant.MATERIAL_RECEIPT
        PureInventoryStockTransfer = GlobalConstant.STOCK_TRANSFER
        MaterialI = GlobalConstant.MATERIAL_ISSUE
        MaterialR = GlobalConstant.MATERIAL_RECEIPT
        Trans = GlobalConstant.STOCK_TRANSFER
    End Enum


    Public Const UNASSEMBLEPURCHASE As Integer = 700
    Public Const Acc_DB_Password As String = "YOUR_DB_PASSWORD"
    Public SaveAfterVchcode As Long
    ''' <summary>
    ''' Most group kinds sit one below their member kind (AccGrp 1 and Acc 2, CostCenterGrp 3 and
    ''' CostCenter 4, ItemGrp 5 and Item 6, MCGrp 10 and MC 11), but ContactGrp is 110 above Contact
    ''' 109, so no arithmetic rule between a group code and its member code holds for every pair.
    ''' </summary>
    Public Const ConstMasterAcc As Integer = 2
    Public Const ConstMasterAccGrp As Integer = 1
    Public Const ConstMasterItem As Integer = 6
    Public Const ConstMasterItemGrp As Integer = 5
    Public Const ConstMasterMC As Integer = 11
    Public Const ConstMasterMCGrp As Integer = 10
    Public Const ConstMasterCostCenter As Integer = 4
    Public Const ConstMasterCostCenterGrp As Integer = 3
    Public Const ConstMasterUnit As Integer = 8
    Public Const ConstMasterBSundry As Integer = 9
    Public Const ConstMasterSale_Type As Integer = 13
    Public Const ConstMasterPurc_Type As Integer = 14
    Public Const ConstMasterTaxCategory As Integer = 25
    Public Const ConstMasterAccCategory As Integer = 101
    Public Const ConstMasterItemCategoryBoth As Integer = 121
    Public Const ConstMasterSaleMan As Integer = 19
    Public Const ConstMasterTDSTCS As Integer = 201
    Public Const ConstMasterContact As Integer = 109
    Public Const ConstMasterContactGrp As Integer = 110
    Public Const ConstMasterCurrency As Integer = 7
    Public Const ConstMasterBOM As Integer = 15
    Public Const ConstMasterProcessMaster As Integer = 206
    Public Const ConstMasterProcessCategory As Integer = 207
    Public Const ConstMasterProcessBOM As Integer = 208
    Public Const ConstMasterWorker As Integer = 210
    Public Const ConstMasterWorkerGroup As Integer = 209
    Public Const ConstMasterMachine As Integer = 211
    Public Const ConstMasterPortCode As Integer = 212
    Public Const ConstDisStructure As Integer = 30
    Public Const ConstMarkupStructure As Integer = 31
    Public Const ConstMasterScheme As Integer = 32
    Public Const ConstMasterState As Integer = 56
    Public Const ConstMasterCountry As Integer = 55
    Public Const ConstTransport As Integer = 70
    Public Const ConstMasterBin As Integer = 130
    Public Const ConstDefF3City As Integer = 114
    Public Const Master_StdNarr As Integer = 116
    Public Const ConstVoucherSeriesGroup As Integer = 51
    ''' <summary>
    ''' These repeat the numbers of ConstMasterCountry (55) and ConstMasterState (56), so a code of
    ''' 55 or 56 matches both names of its pair.
    ''' </summary>
    Public Const ConstDefF3Country As Integer = 55
    Public Const ConstDefF3State As Integer = 56
    Public Const ConstMasterSerialNumberStructure As Integer = 131
    Public Const ConstMasterBatchStructure As Integer = 172
    Public Const ConstMasterParFormulaStructure As Integer = 173
    Public Const ConstMasterCompositeParcodeStructure As Integer = 174

    ''' <summary>
    ''' Unlike every other code in this module, this one is negative.
    ''' </summary>
    Public Const ConstMasterBlend As Integer = -123

    'PROD
    Public Const ConstMasterAddTermsGrp As Integer = 213
    ''' <summary>
    ''' These continue the run after ConstMasterPortCode (212), one number each from 213 up to 219.
    ''' </summary>
    Public Const ConstMasterAddTerms As Integer = 214
    Public Const ConstMasterDBOM As Integer = 215
    Public Const ConstMasterDownTimeReason As Integer = 216
    Public Const ConstMasterTestCertificate As Integer = 217
    Public Const ConstMasterPaymentReminder As Integer = 218
    Public Const ConstMasterParameterMaster As Integer = 219
    'END

    Public Dll_CurrentUser As String


    Public Const STPTTaxMRPMode_Inclusive As Integer = 0
    Public Const STPTTaxMRPMode_OverAbove As Integer = 1
    Public Const STPTTaxationType_SingleTaxVchWise As Integer = 0
    Public Const STPTTaxationType_MultiTaxVchWise As Integer = 1
    Public Const STPTTaxationType_MultiTaxItemWise As Integer = 2
    Public Const STPTTaxationType_Exempt As Integer = 3
    Public Const STPTTaxationType_NonGST As Integer = 4
    ''' <summary>
    ''' ReverseCharge and UnRegRCM share 5, and ZeroRated and TaxFree below share 6, so a stored
    ''' taxation type of 5 or 6 matches both names of its pair.
    ''' </summary>
    Public Const STPTTaxationType_ReverseCharge As Integer = 5
    Public Const STPTTaxationType_UnRegRCM As Integer = 5
    Public Const STPTTaxationType_ZeroRated As Integer = 6
    Public Const STPTTaxationType_TaxFree As Integer = 6
    Public Const STPTTaxationType_NilRated As Integer = 7
    Public Const STPTTaxationType_TaxPaid As Integer = 8
    Public Const STPTTaxationType_LumpSumDealer As Integer = 9
    Public Const STPTTypesRegion_Local As Integer = 0   ' Same as Intra State for Item Wise
    ''' <summary>
    ''' InterState, Export and Import are all 1, so code comparing a region against any one of them
    ''' also accepts the other two; only Local is 0.
    ''' </summary>
    Public Const STPTTypesRegion_InterState As Integer = 1
    Public Const STPTTypesRegion_Export As Integer = 1
    Public Const STPTTypesRegion_Import As Integer = 1
    Public Const STPTTypeTrans_StockTransfer As Integer = 0
    Public Const STPTTypeTrans_Others As Integer = 1
    Public Const STPTTypeTrans_ExportNormal As Integer = 2
    Public Const STPTTypeTrans_DeemedExport As Integer = 3
    Public Const STPTTypeTrans_SezUnit As Integer = 4
    Public Const STPTTypeTrans_ImportNormal As Integer = 5

    ''' <summary>
    ''' These codes are numbered apart from the STPTTaxationType codes, so a number names a
    ''' different case in each set: 3 is Exempt there but NonGST here, and UnRegRCM is 5 there but 6
    ''' here.
    ''' </summary>
    Public Const ZeroTax_Exempt As Integer = 0
    Public Const ZeroTax_ZeroRated As Integer = 1
    Public Const ZeroTax_NilRated As Integer = 2
    Public Const ZeroTax_NonGST As Integer = 3
    Public Const ZeroTax_Taxable As Integer = 4
    Public Const ZeroTax_ReverseCharge As Integer = 5
    Public Const ZeroTax_UnRegRCM As Integer = 6

    'FOR AUTO UPDATE
    Public CurrentMajorVer As Int64 = My.Application.Info.Version.Major
    Public CurrentMinnorVer As Int64 = My.Application.Info.Version.Minor
    Public CurrentBuildVer As Int64 = My.Application.Info.Version.Build
    Public CurrentRevisionVer As Int64 = My.Application.Info.Version.Revision

    Public ConfAcctVij As ConfigurationInfo.udtAccountConfiguration
    Public ConfDefaultInfoVij As ConfigurationInfo.udtDefaultInfoConfiguration
    Public ConfGeneralVij As ConfigurationInfo.udtGeneralConfiguration
    Public ConfGSTVij As ConfigurationInfo.udtGSTInfoConfiguration
    Public ConfTDSTCSVij As ConfigurationInfo.udtTDSTCSConfiguration
    Public ConfInventoryVij As ConfigurationInfo.udtInventoryConfiguration
    Public ConfWarningVij As ConfigurationInfo.udtWarningAlarm
    Public ConfAccMasterOpnFldVij As ConfigurationInfo.udtAccountMasterOpFldConfig
    Public ConfItmMasterOpnFldVij As ConfigurationInfo.udtItemMasterOpFldConfig
    Public ConfMCMasterOpnFldVij As ConfigurationInfo.udtMCMasterOpFldConfig
    Public ConfContactMasterOpnFldVij As ConfigurationInfo.udtContactMasterOpFldConfig
    Public ConfHardwareVij As ConfigurationInfo.udtHardwareConfig
    Public ConfAccSlabVij As ConfigurationInfo.udtConfigAccountSlab
    Public ConfItmSlabVij As ConfigurationInfo.udtConfigItemSlab
    Public ConfReportFontSizeVij As ConfigurationInfo.udtConfigReportFontSize

    Public ConfLoyalityPointsVij As ConfigurationInfo.udtLoyalityPoints

    'FOR ITEM SLAB
    Public BSNature_Others As Integer = 0
    Public BSNature_VAT As Integer = 1
    Public BSNature_CST As Integer = 2
    Public BSNature_AddTaxSchgonVAT As Integer = 3
    Public BSNature_CGST As Integer = 4
    Public BSNature_SGST As Integer = 5
    Public BSNature_IGST As Integer = 6
    Public BSNature_CessonGST As Integer = 7
    Public BSNature_AddCessonGST As Integer = 8
    Public BSNature_BED As Integer = 9
    Public BSNature_OED As Integer = 10
    Public BSNature_EduCessonExcise As Integer = 11
    Public BSNature_SHECessonExcise As Integer = 12
    Public BSNature_ServiceTax As Integer = 13
    Public BSNature_SBConServiceTax As Integer = 14
    Public BSNature_KKConServiceTax As Integer = 15
    Public BSNature_EduCessonServiceTax As Integer = 16
    Public BSNature_SHECessonServiceTax As Integer = 17
    Public BSNature_Discount As Integer = 18
    Public BSNature_CostofProduction As Integer = 19
    Public BSNature_TCS As Integer = 20
    Public BSNature_TDS As Integer = 21

    'FOR PERCENTAGE APPLICABLE ON
    Public BSPerAppOn_NettBillAmount As Integer = 0
    Public BSPerAppOn_ItemsBasicAmount As Integer = 1
    Public BSPerAppOn_MRPGrandtotal As Integer = 2
    Public BSPerAppOn_TaxableAmount As Integer = 3
    Public BSPerAppOn_PreviousBSunAmount As Integer = 4
    Public BSPerAppOn_OtherBillSundry As Integer = 5
    Public BSPerAppOn_NotionalAmount As Integer = 6
    Public BSPerAppOn_Selective As Integer = 7

    'FOR CLICK IN ADHOC BILL
    Public YesNoClick As Integer = 0

    ''' <summary>
    ''' Like the services at the top, these are created when the module initializes, so database
    ''' creation and query execution go through these single shared instances.
    ''' </summary>
    Public C_DB As CreateCompDB = New CreateCompDB
    Public C_EQ As ExecuteQuery = New ExecuteQuery

    Public BarcodeFormat_AlphaNumeric As Integer = 0
    Public BarcodeFormat_Numeric As Integer = 1
    Public BarcodeFormat_Continuous_Mode As Integer = 2

    'OTHERS
    Public Function KP_DoubleValue(ByVal tmpDoubleValue As String, Optional ByVal NumDeci As Integer = 0) As Double
        ' Any conversion error, such as text that is not a number ("abc"), jumps to err and yields
        ' 0, so a caller cannot tell bad input from a real zero.
        On Error GoTo err
        ' Empty text and the exact text "NaN" are replaced by 0, stored as the string "0"; the NaN
        ' test is case-sensitive, so any other spelling goes on to CDbl unchanged.
        If tmpDoubleValue = "" Or tmpDoubleValue = "NaN" Or Len(tmpDoubleValue) = 0 Then
            tmpDoubleValue = 0
        End If
        ' With no decimals requested, the text converts as it stands; otherwise FormatNumber
        ' rounds it to NumDeci places as text and CDbl reads that back, so "12.3456" with 2 gives
        ' "12.35" and then 12.35.
        If NumDeci = 0 Then
            KP_DoubleValue = CDbl(tmpDoubleValue)
        Else
            KP_DoubleValue = CDbl(FormatNumber(tmpDoubleValue, NumDeci))
        End If
        Exit Function
err:
        KP_DoubleValue = 0
    End Function

    Public Function KP_LongValue(ByVal tmpLongValue As String) As Long
        On Error GoTo err
        If tmpLongValue = "" Or Len(tmpLongValue) = 0 Then
            tmpLongValue = 0
        End If

        ' Val reads only the leading numeric part of the text, and CLng then rounds to a whole
        ' number with banker's rounding: "12abc" gives 12, "abc" gives 0, "3.7" gives 4 and "2.5"
        ' gives 2; a result outside the Long range raises an error, which the handler turns into
        ' 0.
        KP_LongValue = CLng(Val(tmpLongValue))
        Exit Function
err:
        KP_LongValue = 0
    End Function

    ''' <summary>
    ''' Only "y" or "Y" gives -1, the integer value of a VB True; anything else, including "Yes" or
    ''' an empty string, gives 0.
    ''' </summary>
    Public Function KP_YesNoValue(ByVal YesNo As String) As Integer
        If UCase(YesNo) = "Y" Then
            KP_YesNoValue = -1
        Else
            KP_YesNoValue = 0
        End If
    End Function


    ''' <summary>
    ''' The voucher types the interest ledger, the inventory and the production reports name this
    ''' way. Sales is the sale, ProductionVariance the production (its series). The names in a
    ''' report's "Vchtype not in (...)" list stand for what that list holds in their place: the
    ''' orders (12, 13), quotations (27, 26) and indent (31), then the material issue, material
    ''' receipt and stock transfer.
    ''' </summary>
    Public Enum VoucherType
        ''' <summary>
        ''' Payment here is 13 while VchType.Payment is 19, and receipt here is 27 while
        ''' VchType.Receipt is 14, so a value passed between these enums by number names a different
        ''' voucher.
        ''' </summary>
        Sales = GlobalConstant.SALE
        ProductionVariance = GlobalConstant.PRODUCTION
        Journal = GlobalConstant.SALE_ORDER
        Payment = GlobalConstant.PURCHASE_ORDER
        receipt = GlobalConstant.PURCHASE_QUOTATION
        Contra = GlobalConstant.SALE_QUOTATION
        FundTransfer = GlobalConstant.INDENT
        MaterialIssue = GlobalConstant.MATERIAL_ISSUE
        MaterialReceipt = GlobalConstant.MATERIAL_RECEIPT
        Stktransfer = GlobalConstant.STOCK_TRANSFER
    End Enum
End Module
