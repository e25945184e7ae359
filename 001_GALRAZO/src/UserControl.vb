' Groups a user's settings into four nested value types: general options with a few numeric
' values, and three large sets of Boolean flags for bulk printing, administration and master
' records. The part of the class shown holds only these type declarations, with no instance state
' and no methods, so other code names them through the class, as UserControl.udtGeneral and so on,
' and keeps its own instances. A newly declared instance has every Boolean False and every number
' 0, so all flags read as off until something assigns them. No field is tied to any other in code:
' a heading flag and the flags that follow it are stored, set and read independently, and any
' gating between them must be done by the code that reads them.
Partial Public Class UserControl

    ''' <summary>
    ''' Per-user general options. Inside the GALRAZO namespace the unqualified name UserControl
    ''' means this class, so the Windows Forms UserControl must be written with its full namespace
    ''' here. Each of these structures is a value type: assigning one or passing it ByVal copies
    ''' every field, and changing the copy leaves the original as it was.
    ''' </summary>
    Structure udtGeneral
        ''' <summary>
        ''' EnableUserImage and the other Boolean options in this structure are plain independent
        ''' fields, so reading one never consults another, and an instance no one has filled in
        ''' reports False for every one of them.
        ''' </summary>
        Public EnableUserImage As Boolean
        ''' <summary>
        ''' Two separate 32-bit Integer fields share one declaration line, and each starts at 0, so
        ''' a stored 0 looks the same as a value that was never assigned.
        ''' </summary>
        Public DefaultUserSaleList, DefaultUserPurchaseList As Integer
        Public RistrictF9 As Boolean
        ''' <summary>
        ''' The print, reprint, hide, email, SMS and export flags down to
        ''' Ristrict_Discount_Markup_Stucture are single Booleans with no sub-flags, unlike the run
        ''' structure used in udtBulkPrint below.
        ''' </summary>
        Public Print_Document As Boolean
        Public RePrint_Document As Boolean
        Public Hide_Item_Value_Vch As Boolean
        Public Hide_Item_Value_Report As Boolean
        Public Email_Report As Boolean
        Public SMS_Report As Boolean
        Public Export_Report As Boolean
        Public Print_Voucher As Boolean
        Public Backup As Boolean
        Public Maintain_Checklist As Boolean
        Public Back_Date_Entry As Boolean
        Public Specified_Hard_Disk As Boolean
        Public Ristrict_Discount_Markup_Stucture As Boolean
        ''' <summary>
        ''' Each EnableTag flag here has a Long of matching name further down (TagMasterGroup,
        ''' TagSeriesGroup, TagMultiBranch), but the structure does not link them, so a Tag value
        ''' can be non-zero while its Enable flag is False, and readers must check both.
        ''' </summary>
        Public EnableTagSeriesGroup As Boolean
        Public EnableTagMasterGroup As Boolean
        Public EnableTagMultiBranch As Boolean
        Public AllowToCreateNewFY As Boolean
        ''' <summary>
        ''' These three are 64-bit Long, unlike the Integer list fields above. Copying one into an
        ''' Integer works up to 2147483647, but a larger value such as 3000000000 raises
        ''' OverflowException, because Visual Basic checks integer overflow by default.
        ''' </summary>
        Public TagMasterGroup As Long
        Public TagSeriesGroup As Long
        Public TagMultiBranch As Long
        ''' <summary>
        ''' SuperUser is stored like any other flag; nothing in the structure makes True here
        ''' override the other fields, so any such rule lives in whatever code reads it.
        ''' </summary>
        Public SuperUser As Boolean
        Public AddOnMenu As Boolean
        Public ActivateUser As Boolean
        ''' <summary>
        ''' The AllowChange and AllowQcExp flags are separate fields, so turning off voucher price
        ''' changes leaves quantity and item changes as they were.
        ''' </summary>
        Public AllowChangeVoucherPrice As Boolean
        Public AllowChangeRefPrice As Boolean
        Public AllowQcExp As Boolean
        Public AllowChangeVoucherQty As Boolean
        Public AllowChangeVoucherItem As Boolean
    End Structure

    ''' <summary>
    ''' Bulk and document printing flags, all Boolean and all False in a new instance. Fields come
    ''' in runs by position: a heading flag such as DocPrint, AccVchPrint, InvVchPrint,
    ''' ReminderPrint, StatementPrint, AccRegPrint, InvRegPrint or FinalAccPrint, followed by flags
    ''' that mostly extend its name with BP and a document kind. Two instances cannot be compared
    ''' with =, since no operator is declared for the structure, but Equals compares them field by
    ''' field.
    ''' </summary>
    Structure udtBulkPrint
        ''' <summary>
        ''' BulkPrintPermission is one more independent field; clearing it leaves every flag below
        ''' unchanged, so a reader that wants it to gate the others has to test it first.
        ''' </summary>
        Public BulkPrintPermission As Boolean
        ''' <summary>
        ''' The DocPrint run continues through DocPrintBPWorkOrder, with one BP flag per document
        ''' kind, and each may be True while DocPrint itself is False.
        ''' </summary>
        Public DocPrint As Boolean
        Public DocPrintBPSaleQuotation As Boolean
        Public DocPrintBPSaleOrder As Boolean
        Public DocPrintBPMaterialIssue As Boolean
        Public DocPrintBPSales As Boolean
        Public DocPrintBPSaleReturn As Boolean
        Public DocPrintBPPurchaseQuotation As Boolean
        Public DocPrintBPPurchaseOrder As Boolean
        Public DocPrintBPMaterialReceipt As Boolean
        Public DocPrintBPJobWorkTransfer As Boolean
        Public DocPrintBPPurchase As Boolean
        Public DocPrintBPPurchaseReturn As Boolean
        Public DocPrintBPReceipt As Boolean
        Public DocPrintBPPayment As Boolean
        Public DocPrintBPJournal As Boolean
        Public DocPrintBPContra As Boolean
        Public DocPrintBPDebitNote As Boolean
        Public DocPrintBPCreditNote As Boolean
        Public DocPrintBPStockTransfer As Boolean
        Public DocPrintBPStockJournal As Boolean
        Public DocPrintBPProduction As Boolean
        Public DocPrintBPUnassemble As Boolean
        Public DocPrintBPPStkVerification As Boolean
        Public DocPrintBPPackingList As Boolean
        Public DocPrintBPGatePassIn As Boolean
        Public DocPrintBPGatePassOut As Boolean
        Public DocPrintBPQCMaterialIn As Boolean
        Public DocPrintBPQCMaterialOut As Boolean
        Public DocPrintBPIndent As Boolean
        Public DocPrintBPWorkOrder As Boolean
        ''' <summary>
        ''' The accounting-voucher run has ten BP flags, from Sales to CreditNote, so it covers
        ''' fewer kinds than the inventory-voucher run that starts at InvVchPrint.
        ''' </summary>
        Public AccVchPrint As Boolean
        Public AccVchPrintBPSales As Boolean
        Public AccVchPrintBPSaleReturn As Boolean
        Public AccVchPrintBPPurchase As Boolean
        Public AccVchPrintBPPurchaseReturn As Boolean
        Public AccVchPrintBPReceipt As Boolean
        Public AccVchPrintBPPayment As Boolean
        Public AccVchPrintBPJournal As Boolean
        Public AccVchPrintBPContra As Boolean
        Public AccVchPrintBPDebitNote As Boolean
        Public AccVchPrintBPCreditNote As Boolean
        ''' <summary>
        ''' The InvVchPrint run repeats many kinds found in the DocPrint run, but the two are
        ''' distinct fields, so setting DocPrintBPSales leaves InvVchPrintBPSales untouched.
        ''' </summary>
        Public InvVchPrint As Boolean
        Public InvVchPrintBPSaleQuotation As Boolean
        Public InvVchPrintBPSaleOrder As Boolean
        Public InvVchPrintBPDeliveryNote As Boolean
        Public InvVchPrintBPSales As Boolean
        Public InvVchPrintBPSaleReturn As Boolean
        Public InvVchPrintBPPurchaseQuotation As Boolean
        Public InvVchPrintBPPurchaseOrder As Boolean
        Public InvVchPrintBPMaterialReceiptNote As Boolean
        Public InvVchPrintBPJobWorkTransfer As Boolean
        Public InvVchPrintBPPurchase As Boolean
        Public InvVchPrintBPPurchaseReturn As Boolean
        Public InvVchPrintBPStockTransfer As Boolean
        Public InvVchPrintBPStockJournal As Boolean
        Public InvVchPrintBPProduction As Boolean
        Public InvVchPrintBPUnassemble As Boolean
        Public InvVchPrintBPPStkVerification As Boolean
        Public InvVchPrintBPPackingList As Boolean
        Public InvVchPrintBPGatePassIn As Boolean
        Public InvVchPrintBPGatePassOut As Boolean
        Public InvVchPrintBPQCMaterialIn As Boolean
        Public InvVchPrintBPQCMaterialOut As Boolean
        Public InvVchPrintBPIndent As Boolean
        Public InvVchPrintBPWorkOrder As Boolean
        ''' <summary>
        ''' The reminder run holds two flags after its heading, and the second,
        ''' ReminderPurchaseRequisition, belongs to it only by position because its name does not
        ''' carry the PrintBP part.
        ''' </summary>
        Public ReminderPrint As Boolean
        Public ReminderPrintBPPaymentReminder As Boolean
        Public ReminderPurchaseRequisition As Boolean
        ''' <summary>
        ''' The StatementPrint run has six BP flags, and each is set on its own, with nothing in the
        ''' structure tying it to StatementPrint.
        ''' </summary>
        Public StatementPrint As Boolean
        Public StatementPrintBPAccStatement As Boolean
        Public StatementPrintBPAccConfirm As Boolean
        Public StatementPrintBPInterestStatement As Boolean
        Public StatementPrintBPBankStatement As Boolean
        Public StatementPrintBPDayBook As Boolean
        Public StatementPrintBPCashBook As Boolean
        ''' <summary>
        ''' The account-register run mirrors the ten kinds of the AccVchPrint run, but in separate
        ''' fields, so register and voucher printing for the same kind can differ.
        ''' </summary>
        Public AccRegPrint As Boolean
        Public AccRegPrintBPSale As Boolean
        Public AccRegPrintBPSaleReturn As Boolean
        Public AccRegPrintBPPurchase As Boolean
        Public AccRegPrintBPPurchaseReturn As Boolean
        Public AccRegPrintBPReceipt As Boolean
        Public AccRegPrintBPPayment As Boolean
        Public AccRegPrintBPJournal As Boolean
        Public AccRegPrintBPContra As Boolean
        Public AccRegPrintBPDebitNote As Boolean
        Public AccRegPrintBPCreditNote As Boolean
        ''' <summary>
        ''' In the inventory-register run, InvRegPrintBPPurchaseReturn is declared among the
        ''' sale-side flags; fields are read and written by name, so where a field sits in the
        ''' declaration changes nothing in how it behaves.
        ''' </summary>
        Public InvRegPrint As Boolean
        Public InvRegPrintBPSaleQuotation As Boolean
        Public InvRegPrintBPSaleOrder As Boolean
        Public InvRegPrintBPDeliveryNote As Boolean
        Public InvRegPrintBPPurchaseReturn As Boolean
        Public InvRegPrintBPSales As Boolean
        Public InvRegPrintBPSaleReturn As Boolean
        Public InvRegPrintBPPurchaseQuotation As Boolean
        Public InvRegPrintBPPurchaseOrder As Boolean
        Public InvRegPrintBPReceiptNote As Boolean
        Public InvRegPrintBPJobWorkTransfer As Boolean
        Public InvRegPrintBPPurchase As Boolean
        Public InvRegPrintBPStockTransfer As Boolean
        Public InvRegPrintBPStockJournal As Boolean
        Public InvRegPrintBPProduction As Boolean
        Public InvRegPrintBPUnassemble As Boolean
        Public InvRegPrintBPIndent As Boolean
        Public InvRegPrintBPWorkOrder As Boolean
        ''' <summary>
        ''' The final-accounts run ends at FinalAccPrintBPBalSheetSchedule, and each statement has
        ''' its own flag under the FinalAccPrint heading.
        ''' </summary>
        Public FinalAccPrint As Boolean
        Public FinalAccPrintBPTrialBal As Boolean
        Public FinalAccPrintBPTradingAcc As Boolean
        Public FinalAccPrintBPPLAcc As Boolean
        Public FinalAccPrintBPTrandingPLAcc As Boolean
        Public FinalAccPrintBPBalSheet As Boolean
        Public FinalAccPrintBPDepChart As Boolean
        Public FinalAccPrintBPPaymentReceipt As Boolean
        Public FinalAccPrintBPIncomeExpenditure As Boolean
        Public FinalAccPrintBPBalSheetSchedule As Boolean
        ''' <summary>
        ''' BarcodePrint heads two smaller runs by position. ItemLblPrint is followed by three
        ''' BarcodeBPPrint flags for items, and AccLblPrint by two BarcodeBPPrintAcc flags, and none
        ''' of them depends on the others.
        ''' </summary>
        Public BarcodePrint As Boolean
        Public ItemLblPrint As Boolean
        Public BarcodeBPPrintItmFromVch As Boolean
        Public BarcodeBPPrintFromStk As Boolean
        Public BarcodeBPPrintFromBCNBatch As Boolean
        Public AccLblPrint As Boolean
        Public BarcodeBPPrintAccFromVch As Boolean
        Public BarcodeBPPrintAccList As Boolean
    End Structure

    ''' <summary>
    ''' Administration flags, all Boolean and False by default. Heading flags such as Configuration,
    ''' UserSetting, DataExportImport, BulkUpdation, ImportFromExcel, MergeMaster and HouseKeeping
    ''' are followed by flags that extend them by name or position. As in the other structures, no
    ''' code here links a heading to the flags after it.
    ''' </summary>
    Structure udtAdmin
        ''' <summary>
        ''' AdminPermission is stored like every other field; nothing in the structure clears or
        ''' hides the fields below when it is False.
        ''' </summary>
        Public AdminPermission As Boolean
        Public Configuration As Boolean
        Public FeatureOptions As Boolean
        Public VoucherConfig As Boolean
        Public SeriesConfig As Boolean
        Public SeriesGroup As Boolean
        Public PrintingConfiguration As Boolean
        Public StandardDocumentSetting As Boolean
        Public StandardVoucherSetting As Boolean
        Public AdvancedDocumentSetting As Boolean
        Public AdvancedVoucherSetting As Boolean
        Public ChequePrintSetting As Boolean
        Public MastersConfiguration As Boolean
        Public HardwareConfiguration As Boolean
        Public WarningAlerts As Boolean
        Public BackupConfiguration As Boolean
        Public AgeingTimeSlabsAccount As Boolean
        Public AgeingTimeSlabsInventory As Boolean
        Public EMailConfiguration As Boolean
        Public SMSConfiguration As Boolean
        Public ReportSizeFontStyle As Boolean
        Public PartyItemPriceStructure As Boolean
        Public PartyItemWiseSales As Boolean
        Public PartyItemWisePurchase As Boolean
        Public ReferenceManagement As Boolean
        Public ClearBBBReferences As Boolean
        Public AutoAdjustBBBReferences As Boolean
        ''' <summary>
        ''' UserSetting is followed by UserAdd, UserModify and UserList as three separate flags, so
        ''' a user can hold list access without add or modify access.
        ''' </summary>
        Public UserSetting As Boolean
        Public UserAdd As Boolean
        Public UserModify As Boolean
        Public UserList As Boolean
        Public DataExportImport As Boolean
        Public ImportAccountsMasterfromExcel As Boolean
        Public ImportItemsMasterfromExcel As Boolean
        Public ImportBusyXMLMaster2DollarERP As Boolean
        Public DataExportXml As Boolean
        Public MiscellaneousDataEntry As Boolean
        Public DashBoard As Boolean
        Public UpdateDailyMessage As Boolean
        Public ListDailyMessage As Boolean
        Public UpdateTransportDetails As Boolean
        Public LabourCharges As Boolean
        Public PartyWiseItemCode As Boolean
        Public ParameterWiseCriticalLevel As Boolean
        Public ItemSerialNoInstallationDetail As Boolean
        ''' <summary>
        ''' Each party-wise rate heading has its own Add and List flags, and the discount and
        ''' interest groups are kept apart, so granting one pair leaves the other as it was.
        ''' </summary>
        Public PartyWiseDiscountRate As Boolean
        Public AddPartyWiseDiscountRate As Boolean
        Public ListPartyWiseDiscountRate As Boolean
        Public PartyWiseIntrestRate As Boolean
        Public AddPartyWiseIntrestRate As Boolean
        Public ListPartyWiseIntrestRate As Boolean
        Public BulkUpdation As Boolean
        Public MasterBulkUpdation As Boolean
        Public DateWisePriceList As Boolean
        Public BlockMaster As Boolean
        Public DeactivateMaster As Boolean
        Public GenerateItemBulkAlias As Boolean
        Public GenerateAccountBulkAlias As Boolean
        Public BarcodeSetting As Boolean
        Public BarcodeConfig As Boolean
        Public GSTMiscUtilities As Boolean
        Public UpdateHSNSACDescription As Boolean
        Public ConfigGoogleDrive As Boolean
        Public ColorThemeConfig As Boolean
        Public GridRowConfig As Boolean
        Public PartyItemWiseJobWorkOut As Boolean
        Public PartyItemWiseJobWorkIn As Boolean
        Public PartyItemList As Boolean
        Public SchemeConfig As Boolean
        Public SingleVchSchem As Boolean
        Public TargetBaseSchem As Boolean
        ''' <summary>
        ''' The Excel import flags under ImportFromExcel are independent of
        ''' ImportAccountsMasterfromExcel and ImportItemsMasterfromExcel above, which sit under
        ''' DataExportImport by position.
        ''' </summary>
        Public ImportFromExcel As Boolean
        Public ImpAccGrpMasterExcel As Boolean
        Public ImpItemGrpMasterExcel As Boolean
        Public ImpItemParameterMasterExcel As Boolean
        Public ImpOpnJobCardRefExcel As Boolean
        Public ImpVchFromExcel As Boolean
        Public ImpAccVchFromExcel As Boolean
        Public ImpProcessBomFromExcel As Boolean
        Public ImpBINFromExcel As Boolean
        Public ImportFromSql As Boolean
        Public ImportFromAccess As Boolean
        Public PTfile As Boolean
        Public UpdateSettlement As Boolean
        Public MisPackingList As Boolean
        Public ManualCPLAdj As Boolean
        Public ClearedJobIdInRef As Boolean
        Public ClearedJobIdOutRef As Boolean
        Public ClearedPendingRef As Boolean
        Public MultiMasterCreation As Boolean
        Public Accounts As Boolean
        Public AccountsAdd As Boolean
        Public AccountsModify As Boolean
        Public Items As Boolean
        Public ItemsAdd As Boolean
        Public ItemsModify As Boolean
        Public MergeMaster As Boolean
        Public MergeAccounts As Boolean
        Public MergeItems As Boolean
        Public CalSalePriceFromIncomingVch As Boolean
        Public CalSalePriceFromIncomingPurcVch As Boolean
        Public CalSalePriceFromIncomingMRNVch As Boolean
        Public GeneratePrintEInvEway As Boolean
        ''' <summary>
        ''' Chat and Chatcreate are separate fields. Visual Basic names ignore case, so adding a
        ''' field spelled ChatCreate to this structure would clash with Chatcreate and fail to
        ''' compile.
        ''' </summary>
        Public Chat As Boolean

        Public Chatcreate As Boolean
        ''' <summary>
        ''' ShortcutKeys and ShortcutKeys1 are two unrelated storage slots; setting one never
        ''' changes the other.
        ''' </summary>
        Public ShortcutKeys As Boolean
        Public ShortcutKeys1 As Boolean
        ''' <summary>
        ''' HouseKeeping heads the regenerate, recalculate and reconcile flags that follow, down to
        ''' ChangeFY, and each of those is still read on its own.
        ''' </summary>
        Public HouseKeeping As Boolean
        Public RegenerateDualVch As Boolean
        Public RegenerateMCBinMisMatch As Boolean
        Public RegenerateAccVch As Boolean
        Public ReIndexDatabase As Boolean
        Public UpdateVchGstSummary As Boolean
        Public RecalItemTaxAmt As Boolean
        Public MismatchAccVch As Boolean
        Public ReGenerateItmMastStk As Boolean
        Public HSNUpdateUtility As Boolean
        Public StockValueReconcilation As Boolean
        ''' <summary>
        ''' The ItemVs flags down to ItemVsBatch are five near-identical names with one suffix each,
        ''' so a typo in a caller's field name is caught at compile time, not at run time.
        ''' </summary>
        Public ItemVsParameter As Boolean
        Public ItemVsParameterBCN As Boolean
        Public ItemVsParameterVsBin As Boolean
        Public ItemVsParameter2 As Boolean
        Public ItemVsSerialNo As Boolean
        Public ItemVsBatch As Boolean
        Public ChangeFY As Boolean
    End Structure

    ''' <summary>
    ''' Master-record permissions. After MasterPermission, each row declares one base flag for a
    ''' master kind followed by ten action flags in a fixed order: _Add, _Modify, _List, _Delete,
    ''' _View, _Cancel, _Print, _EMail, _SMS, _Export. There are 39 such rows, plus
    ''' MasterPermission, AdditionalMasters and ManufacturingMasters, which gives 39 × 11 + 3 = 432
    ''' Boolean fields, and each ByVal pass copies all of them.
    ''' </summary>
    Structure udtMaster
        ''' <summary>
        ''' MasterPermission does not govern any row below in this code; a reader must combine it
        ''' with the row flags itself.
        ''' </summary>
        Public MasterPermission As Boolean

        ''' <summary>
        ''' Each name in these comma lists carries its own As Boolean clause, so each is a separate
        ''' field. Adding a master kind means copying a whole row and renaming all eleven names, so
        ''' the action suffixes keep the same order as every other row.
        ''' </summary>
        Public Account As Boolean, Account_Add As Boolean, Account_Modify As Boolean, Account_List As Boolean, Account_Delete As Boolean, Account_View As Boolean, Account_Cancel As Boolean, Account_Print As Boolean, Account_EMail As Boolean, Account_SMS As Boolean, Account_Export As Boolean
        ''' <summary>
        ''' A group row such as AccountGroup is independent of its base row, so Account_Delete and
        ''' AccountGroup_Delete can differ.
        ''' </summary>
        Public AccountGroup As Boolean, AccountGroup_Add As Boolean, AccountGroup_Modify As Boolean, AccountGroup_List As Boolean, AccountGroup_Delete As Boolean, AccountGroup_View As Boolean, AccountGroup_Cancel As Boolean, AccountGroup_Print As Boolean, AccountGroup_EMail As Boolean, AccountGroup_SMS As Boolean, AccountGroup_Export As Boolean
        Public Item As Boolean, Item_Add As Boolean, Item_Modify As Boolean, Item_List As Boolean, Item_Delete As Boolean, Item_View As Boolean, Item_Cancel As Boolean, Item_Print As Boolean, Item_EMail As Boolean, Item_SMS As Boolean, Item_Export As Boolean
        Public ItemGroup As Boolean, ItemGroup_Add As Boolean, ItemGroup_Modify As Boolean, ItemGroup_List As Boolean, ItemGroup_Delete As Boolean, ItemGroup_View As Boolean, ItemGroup_Cancel As Boolean, ItemGroup_Print As Boolean, ItemGroup_EMail As Boolean, ItemGroup_SMS As Boolean, ItemGroup_Export As Boolean

        ''' <summary>
        ''' MaterialCenter through TaxCategory are eight more rows of the same eleven-field shape.
        ''' </summary>
        Public MaterialCenter As Boolean, MaterialCenter_Add As Boolean, MaterialCenter_Modify As Boolean, MaterialCenter_List As Boolean, MaterialCenter_Delete As Boolean, MaterialCenter_View As Boolean, MaterialCenter_Cancel As Boolean, MaterialCenter_Print As Boolean, MaterialCenter_EMail As Boolean, MaterialCenter_SMS As Boolean, MaterialCenter_Export As Boolean
        Public MaterialCenterGroup As Boolean, MaterialCenterGroup_Add As Boolean, MaterialCenterGroup_Modify As Boolean, MaterialCenterGroup_List As Boolean, MaterialCenterGroup_Delete As Boolean, MaterialCenterGroup_View As Boolean, MaterialCenterGroup_Cancel As Boolean, MaterialCenterGroup_Print As Boolean, MaterialCenterGroup_EMail As Boolean, MaterialCenterGroup_SMS As Boolean, MaterialCenterGroup_Export As Boolean
        Public Unit As Boolean, Unit_Add As Boolean, Unit_Modify As Boolean, Unit_List As Boolean, Unit_Delete As Boolean, Unit_View As Boolean, Unit_Cancel As Boolean, Unit_Print As Boolean, Unit_EMail As Boolean, Unit_SMS As Boolean, Unit_Export As Boolean
        Public UnitConversion As Boolean, UnitConversion_Add As Boolean, UnitConversion_Modify As Boolean, UnitConversion_List As Boolean, UnitConversion_Delete As Boolean, UnitConversion_View As Boolean, UnitConversion_Cancel As Boolean, UnitConversion_Print As Boolean, UnitConversion_EMail As Boolean, UnitConversion_SMS As Boolean, UnitConversion_Export As Boolean
        Public BillSundry As Boolean, BillSundry_Add As Boolean, BillSundry_Modify As Boolean, BillSundry_List As Boolean, BillSundry_Delete As Boolean, BillSundry_View As Boolean, BillSundry_Cancel As Boolean, BillSundry_Print As Boolean, BillSundry_EMail As Boolean, BillSundry_SMS As Boolean, BillSundry_Export As Boolean
        Public SaleType As Boolean, SaleType_Add As Boolean, SaleType_Modify As Boolean, SaleType_List As Boolean, SaleType_Delete As Boolean, SaleType_View As Boolean, SaleType_Cancel As Boolean, SaleType_Print As Boolean, SaleType_EMail As Boolean, SaleType_SMS As Boolean, SaleType_Export As Boolean
        Public PurchaseType As Boolean, PurchaseType_Add As Boolean, PurchaseType_Modify As Boolean, PurchaseType_List As Boolean, PurchaseType_Delete As Boolean, PurchaseType_View As Boolean, PurchaseType_Cancel As Boolean, PurchaseType_Print As Boolean, PurchaseType_EMail As Boolean, PurchaseType_SMS As Boolean, PurchaseType_Export As Boolean
        Public TaxCategory As Boolean, TaxCategory_Add As Boolean, TaxCategory_Modify As Boolean, TaxCategory_List As Boolean, TaxCategory_Delete As Boolean, TaxCategory_View As Boolean, TaxCategory_Cancel As Boolean, TaxCategory_Print As Boolean, TaxCategory_EMail As Boolean, TaxCategory_SMS As Boolean, TaxCategory_Export As Boolean

        ''' <summary>
        ''' The four category rows for accounts and items follow the same shape, and each group row
        ''' sits directly after its base row.
        ''' </summary>
        Public AccountCategory As Boolean, AccountCategory_Add As Boolean, AccountCategory_Modify As Boolean, AccountCategory_List As Boolean, AccountCategory_Delete As Boolean, AccountCategory_View As Boolean, AccountCategory_Cancel As Boolean, AccountCategory_Print As Boolean, AccountCategory_EMail As Boolean, AccountCategory_SMS As Boolean, AccountCategory_Export As Boolean
        Public AccountCategoryGroup As Boolean, AccountCategoryGroup_Add As Boolean, AccountCategoryGroup_Modify As Boolean, AccountCategoryGroup_List As Boolean, AccountCategoryGroup_Delete As Boolean, AccountCategoryGroup_View As Boolean, AccountCategoryGroup_Cancel As Boolean, AccountCategoryGroup_Print As Boolean, AccountCategoryGroup_EMail As Boolean, AccountCategoryGroup_SMS As Boolean, AccountCategoryGroup_Export As Boolean
        Public ItemCategory As Boolean, ItemCategory_Add As Boolean, ItemCategory_Modify As Boolean, ItemCategory_List As Boolean, ItemCategory_Delete As Boolean, ItemCategory_View As Boolean, ItemCategory_Cancel As Boolean, ItemCategory_Print As Boolean, ItemCategory_EMail As Boolean, ItemCategory_SMS As Boolean, ItemCategory_Export As Boolean
        Public ItemCategoryGroup As Boolean, ItemCategoryGroup_Add As Boolean, ItemCategoryGroup_Modify As Boolean, ItemCategoryGroup_List As Boolean, ItemCategoryGroup_Delete As Boolean, ItemCategoryGroup_View As Boolean, ItemCategoryGroup_Cancel As Boolean, ItemCategoryGroup_Print As Boolean, ItemCategoryGroup_EMail As Boolean, ItemCategoryGroup_SMS As Boolean, ItemCategoryGroup_Export As Boolean

        ''' <summary>
        ''' Salesman stands alone in its row, with no group row beside it.
        ''' </summary>
        Public Salesman As Boolean, Salesman_Add As Boolean, Salesman_Modify As Boolean, Salesman_List As Boolean, Salesman_Delete As Boolean, Salesman_View As Boolean, Salesman_Cancel As Boolean, Salesman_Print As Boolean, Salesman_EMail As Boolean, Salesman_SMS As Boolean, Salesman_Export As Boolean

        ''' <summary>
        ''' StandardNarration and TDSCategory are single rows of the usual shape, with no matching
        ''' group rows.
        ''' </summary>
        Public StandardNarration As Boolean, StandardNarration_Add As Boolean, StandardNarration_Modify As Boolean, StandardNarration_List As Boolean, StandardNarration_Delete As Boolean, StandardNarration_View As Boolean, StandardNarration_Cancel As Boolean, StandardNarration_Print As Boolean, StandardNarration_EMail As Boolean, StandardNarration_SMS As Boolean, StandardNarration_Export As Boolean

        Public TDSCategory As Boolean, TDSCategory_Add As Boolean, TDSCategory_Modify As Boolean, TDSCategory_List As Boolean, TDSCategory_Delete As Boolean, TDSCategory_View As Boolean, TDSCategory_Cancel As Boolean, TDSCategory_Print As Boolean, TDSCategory_EMail As Boolean, TDSCategory_SMS As Boolean, TDSCategory_Export As Boolean

        ''' <summary>
        ''' Contact and ContactGroup form one more base-and-group pair, each with its own ten
        ''' actions.
        ''' </summary>
        Public Contact As Boolean, Contact_Add As Boolean, Contact_Modify As Boolean, Contact_List As Boolean, Contact_Delete As Boolean, Contact_View As Boolean, Contact_Cancel As Boolean, Contact_Print As Boolean, Contact_EMail As Boolean, Contact_SMS As Boolean, Contact_Export As Boolean
        Public ContactGroup As Boolean, ContactGroup_Add As Boolean, ContactGroup_Modify As Boolean, ContactGroup_List As Boolean, ContactGroup_Delete As Boolean, ContactGroup_View As Boolean, ContactGroup_Cancel As Boolean, ContactGroup_Print As Boolean, ContactGroup_EMail As Boolean, ContactGroup_SMS As Boolean, ContactGroup_Export As Boolean

        ''' <summary>
        ''' Currency and CurrencyCoversion are separate rows, so conversion rights do not follow
        ''' from currency rights.
        ''' </summary>
        Public Currency As Boolean, Currency_Add As Boolean, Currency_Modify As Boolean, Currency_List As Boolean, Currency_Delete As Boolean, Currency_View As Boolean, Currency_Cancel As Boolean, Currency_Print As Boolean, Currency_EMail As Boolean, Currency_SMS As Boolean, Currency_Export As Boolean
        Public CurrencyCoversion As Boolean, CurrencyCoversion_Add As Boolean, CurrencyCoversion_Modify As Boolean, CurrencyCoversion_List As Boolean, CurrencyCoversion_Delete As Boolean, CurrencyCoversion_View As Boolean, CurrencyCoversion_Cancel As Boolean, CurrencyCoversion_Print As Boolean, CurrencyCoversion_EMail As Boolean, CurrencyCoversion_SMS As Boolean, CurrencyCoversion_Export As Boolean

        ''' <summary>
        ''' AdditionalMasters is a lone flag with no action suffixes; the rows that follow are
        ''' ordinary fields of the structure and are not nested under it.
        ''' </summary>
        Public AdditionalMasters As Boolean
        ''' <summary>
        ''' DiscountStructure and MarkupStructure rows are kept apart from
        ''' Ristrict_Discount_Markup_Stucture in udtGeneral; these structures share no fields, so
        ''' each must be set on its own.
        ''' </summary>
        Public DiscountStructure As Boolean, DiscountStructure_Add As Boolean, DiscountStructure_Modify As Boolean, DiscountStructure_List As Boolean, DiscountStructure_Delete As Boolean, DiscountStructure_View As Boolean, DiscountStructure_Cancel As Boolean, DiscountStructure_Print As Boolean, DiscountStructure_EMail As Boolean, DiscountStructure_SMS As Boolean, DiscountStructure_Export As Boolean
        Public MarkupStructure As Boolean, MarkupStructure_Add As Boolean, MarkupStructure_Modify As Boolean, MarkupStructure_List As Boolean, MarkupStructure_Delete As Boolean, MarkupStructure_View As Boolean, MarkupStructure_Cancel As Boolean, MarkupStructure_Print As Boolean, MarkupStructure_EMail As Boolean, MarkupStructure_SMS As Boolean, MarkupStructure_Export As Boolean

        ''' <summary>
        ''' State, City, Country, Transport, Bin and the two cost-center rows make seven rows of the
        ''' standard eleven fields.
        ''' </summary>
        Public State As Boolean, State_Add As Boolean, State_Modify As Boolean, State_List As Boolean, State_Delete As Boolean, State_View As Boolean, State_Cancel As Boolean, State_Print As Boolean, State_EMail As Boolean, State_SMS As Boolean, State_Export As Boolean
        Public City As Boolean, City_Add As Boolean, City_Modify As Boolean, City_List As Boolean, City_Delete As Boolean, City_View As Boolean, City_Cancel As Boolean, City_Print As Boolean, City_EMail As Boolean, City_SMS As Boolean, City_Export As Boolean
        Public Country As Boolean, Country_Add As Boolean, Country_Modify As Boolean, Country_List As Boolean, Country_Delete As Boolean, Country_View As Boolean, Country_Cancel As Boolean, Country_Print As Boolean, Country_EMail As Boolean, Country_SMS As Boolean, Country_Export As Boolean
        Public Transport As Boolean, Transport_Add As Boolean, Transport_Modify As Boolean, Transport_List As Boolean, Transport_Delete As Boolean, Transport_View As Boolean, Transport_Cancel As Boolean, Transport_Print As Boolean, Transport_EMail As Boolean, Transport_SMS As Boolean, Transport_Export As Boolean
        Public Bin As Boolean, Bin_Add As Boolean, Bin_Modify As Boolean, Bin_List As Boolean, Bin_Delete As Boolean, Bin_View As Boolean, Bin_Cancel As Boolean, Bin_Print As Boolean, Bin_EMail As Boolean, Bin_SMS As Boolean, Bin_Export As Boolean
        Public CostCenter As Boolean, CostCenter_Add As Boolean, CostCenter_Modify As Boolean, CostCenter_List As Boolean, CostCenter_Delete As Boolean, CostCenter_View As Boolean, CostCenter_Cancel As Boolean, CostCenter_Print As Boolean, CostCenter_EMail As Boolean, CostCenter_SMS As Boolean, CostCenter_Export As Boolean
        Public CostCenterGroup As Boolean, CostCenterGroup_Add As Boolean, CostCenterGroup_Modify As Boolean, CostCenterGroup_List As Boolean, CostCenterGroup_Delete As Boolean, CostCenterGroup_View As Boolean, CostCenterGroup_Cancel As Boolean, CostCenterGroup_Print As Boolean, CostCenterGroup_EMail As Boolean, CostCenterGroup_SMS As Boolean, CostCenterGroup_Export As Boolean

        ''' <summary>
        ''' ManufacturingMasters is a second lone heading flag, and like AdditionalMasters it does
        ''' not affect the seven rows after it.
        ''' </summary>
        Public ManufacturingMasters As Boolean
        ''' <summary>
        ''' BOM and ProcessBOM are separate rows, so rights on one kind of bill of materials do not
        ''' carry over to the other.
        ''' </summary>
        Public BOM As Boolean, BOM_Add As Boolean, BOM_Modify As Boolean, BOM_List As Boolean, BOM_Delete As Boolean, BOM_View As Boolean, BOM_Cancel As Boolean, BOM_Print As Boolean, BOM_EMail As Boolean, BOM_SMS As Boolean, BOM_Export As Boolean
        Public ProcessMaster As Boolean, ProcessMaster_Add As Boolean, ProcessMaster_Modify As Boolean, ProcessMaster_List As Boolean, ProcessMaster_Delete As Boolean, ProcessMaster_View As Boolean, ProcessMaster_Cancel As Boolean, ProcessMaster_Print As Boolean, ProcessMaster_EMail As Boolean, ProcessMaster_SMS As Boolean, ProcessMaster_Export As Boolean
        Public ProcessCategory As Boolean, ProcessCategory_Add As Boolean, ProcessCategory_Modify As Boolean, ProcessCategory_List As Boolean, ProcessCategory_Delete As Boolean, ProcessCategory_View As Boolean, ProcessCategory_Cancel As Boolean, ProcessCategory_Print As Boolean, ProcessCategory_EMail As Boolean, ProcessCategory_SMS As Boolean, ProcessCategory_Export As Boolean
        Public ProcessBOM As Boolean, ProcessBOM_Add As Boolean, ProcessBOM_Modify As Boolean, ProcessBOM_List As Boolean, ProcessBOM_Delete As Boolean, ProcessBOM_View As Boolean, ProcessBOM_Cancel As Boolean, ProcessBOM_Print As Boolean, ProcessBOM_EMail As Boolean, ProcessBOM_SMS As Boolean, ProcessBOM_Export As Boolean
        Public Worker As Boolean, Worker_Add As Boolean, Worker_Modify As Boolean, Worker_List As Boolean, Worker_Delete As Boolean, Worker_View As Boolean, Worker_Cancel As Boolean, Worker_Print As Boolean, Worker_EMail As Boolean, Worker_SMS As Boolean, Worker_Export As Boolean
        Public WorkerGroup As Boolean, WorkerGroup_Add As Boolean, WorkerGroup_Modify As Boolean, WorkerGroup_List As Boolean, WorkerGroup_Delete As Boolean, WorkerGroup_View As Boolean, WorkerGroup_Cancel As Boolean, WorkerGroup_Print As Boolean, WorkerGroup_EMail As Boolean, WorkerGroup_SMS As Boolean, WorkerGroup_Export As Boolean
        ''' <summary>
        ''' Machine is the last row; a row added after it needs all eleven names, or the structure
        ''' no longer matches the shape the other rows share.
        ''' </summary>
        Public Machine As Boolean, Machine_Add As Boolean, Machine_Modify As Boolean, Machine_List As Boolean, Machine_Delete As Boolean, Machine_View As Boolean, Machine_Cancel As Boolean, Machine_Print As Boolean, Machine_EMail As Boolean, Machine_SMS As Boolean, Machine_Export As Boolean
    End Structure
End Class
