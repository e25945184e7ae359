''' <summary>
''' The company's configuration: one structure for each group of settings and the loaders that read
''' them from the tables CreateCompDB makes. Configuration2 holds each group in its own row (MasterCode
''' and MasterType both give the group: 1 accounts, 6 inventory with its further rows 6/5 and 6/3, 9
''' hardware); a voucher series keeps its settings in Master1, SeriesVchNoConf, SeriesConfig,
''' SeriesConfig2, MasterOptional, MasterAddFldDesc and SeriesSideWays; the parameter captions of an
''' item group are in ParameterConfig. A loader reads each query in its own Try, as the series loader
''' of NewMasterService does: a failed query is written to the console, its fields keep their
''' defaults and the next query still runs.
''' </summary>
Public Class ConfigurationInfo

#Region "Voucher Series"
    ''' <summary>
    ''' One voucher series. The optional-field array and the sideways arrays are references, so a
    ''' copy of the structure shares them.
    ''' </summary>
    Public Structure udtVoucherSeriesConfig
        ''' <summary>
        ''' Code of the series' Master1 row. LoadVoucherSeriesConfig fills the plain fields of this
        ''' structure from Master1's T, V, B, d and G columns unless a comment here names another
        ''' table. The nested structures take parts from several tables in turn, and a later table
        ''' overwrites what an earlier one set.
        ''' </summary>
        Dim MasterCode As Int64
        Dim Name As String
        Dim AliasName As String
        Dim PrintName As String
        ''' <summary>
        ''' Comes from Master1 V1, the same column the loader keeps in its local Vtype to decide
        ''' which voucher types lose e-invoice or e-way bill. Vchtype below comes from V2 and plays
        ''' no part in that choice.
        ''' </summary>
        Dim SeriesID As Integer
        Dim Vchtype As Int64
        ''' <summary>
        ''' NumberType down to TotalLen, with Separator, Prefix, Suffix, WarningMsg and PaddingChr,
        ''' hold the numbering. Master1 fills them first. A SeriesVchNoConf row for the year passed
        ''' to the loader then replaces all of them except AsPrefix. Its columns are laid out
        ''' differently: there V1 is NumberType, V6 StartingNo and T6 PaddingChr.
        ''' </summary>
        Dim NumberType As Int64
        Dim DuplicateVch As Int64
        Dim BlankVch As Int64
        Dim RenumFrequency As Int64
        Dim EmbYear As Int64
        ''' <summary>
        ''' Comes only from Master1 V8. The year's numbering row has no column for it, so it stays
        ''' the same for every year.
        ''' </summary>
        Dim AsPrefix As Int64
        Dim Separator As String
        Dim Prefix As String
        Dim Suffix As String
        Dim StartingNo As Int64
        Dim SpcEndNo As Boolean
        Dim EndingNo As Int64
        Dim WarningBefore As Int64
        Dim WarningMsg As String
        Dim MaintainBook As Boolean
        Dim BookSize As Int64
        Dim Fixlen As Boolean
        Dim TotalLen As Int64
        Dim PaddingChr As String
        ''' <summary>
        ''' ItmDiscMaster and ItmMarkMaster take Master1 V23 and V60. The on/off switches
        ''' ItmDiscount and ItmMarkup take B33 and v16 of the same row.
        ''' </summary>
        Dim ItmDiscMaster As Int64
        Dim ItmMarkMaster As Int64
        Dim EnableImage As Boolean
        Dim EnableNotes As Boolean
        ''' <summary>
        ''' ItemDescFld is Master1 V25 and ItemDesFldChar is V30. ItemAddFldName is the text column
        ''' T30.
        ''' </summary>
        Dim ItemDescFld As Int32
        Dim ItemAddFldName As String
        Dim ItemDesFldChar As Int32
        ''' <summary>
        ''' ListItemSorting is the number in V15. EnableItemSorting, the switch, is B12.
        ''' </summary>
        Dim ListItemSorting As Int32
        ''' <summary>
        ''' RowsShowItem and RowsShowBSun are read from the text columns T98 and T99 through Val.
        ''' Text that does not start with a number therefore gives 0 instead of throwing.
        ''' </summary>
        Dim RowsShowItem As Int32
        Dim RowsShowBSun As Int32
        Dim ColHeight As Int32
        ''' <summary>
        ''' Holds Master1 V14. The MasterOptional query brings the same column into every one of its
        ''' rows and writes it here again, so the value does not change.
        ''' </summary>
        Dim OptFld As Int64
        ''' <summary>
        ''' ItmDescription (B4) and AddFld (B5) are the switches. The lists of description fields
        ''' and additional fields come from MasterAddFldDesc kinds 1 and 0.
        ''' </summary>
        Dim ItmDescription As Boolean
        Dim AddFld As Boolean
        Dim ItmDiscount As Boolean
        Dim ItmMarkup As Boolean
        ''' <summary>
        ''' An Int64 read from Master1's switch column B6. The related udtConfigSepBills takes its
        ''' three values from V31 to V33.
        ''' </summary>
        Dim SepBillingDet As Int64
        Dim InputItmMRP As Boolean
        ''' <summary>
        ''' SendSMS is B9 and SendEMail is B10. Their formats and copy settings sit in
        ''' udtConfigPrtSMS and udtConfigPrtEMail, which are read from SeriesConfig2.
        ''' </summary>
        Dim SendSMS As Boolean
        Dim SendEMail As Boolean
        Dim EnableTransport As Boolean
        Dim EnableItemSorting As Boolean
        Dim SkipItmQty As Boolean
        Dim AutoRound As Boolean
        ''' <summary>
        ''' PrintAccVch to PrintBarcode are Master1 B15 to B18. The accounting and inventory print
        ''' formats are in udtConfigPrtAcc and udtConfigPrtInv, read from SeriesConfig.
        ''' </summary>
        Dim PrintAccVch As Boolean
        Dim PrintInventVch As Boolean
        Dim PrintSaleInvVch As Boolean
        Dim PrintBarcode As Boolean
        ''' <summary>
        ''' Master1 B19. The settlement accounts, switches and captions come from SeriesConfig into
        ''' udtConfigEnaSettle.
        ''' </summary>
        Dim EnableSettlement As Boolean
        Dim EnablePOS As Boolean
        Dim AutoCalculateQty As Boolean
        Dim AskSaveVch As Boolean
        ''' <summary>
        ''' Read from SeriesConfig B62, not from Master1.
        ''' </summary>
        Dim EnableCashTender As Boolean
        Dim VchDateSetting As Integer
        ''' <summary>
        ''' Master1 V18 to V22 fill these five in a different order from the declaration: V21 goes
        ''' to ShowSideWayTaxSumm and V22 to ShowSideWaySubDetails. The rows of the three grids come
        ''' from SeriesSideWays types 0, 1 and 2.
        ''' </summary>
        Dim ShowSideWayPreBill As Boolean
        Dim ShowSideWayParty As Boolean
        Dim ShowSideWayItem As Boolean
        Dim ShowSideWaySubDetails As Boolean
        Dim ShowSideWayTaxSumm As Boolean
        ''' <summary>
        ''' SideWaysImageSpecify and ParaWindowType are SeriesConfig2 v36 and v37.
        ''' </summary>
        Dim SideWaysImageSpecify As Integer
        Dim ParaWindowType As Integer
        ''' <summary>
        ''' VoucherCaption is Master1 T100 and VoucherEdition is V45.
        ''' </summary>
        Dim VoucherCaption As String
        Dim VoucherEdition As Int64
        Dim ShowItemGrp As Boolean
        ''' <summary>
        ''' Filled from Master1 V24, the same column that fills
        ''' udtConfigNotationalDetails.NotionalEnable, so after a successful read the two always
        ''' agree.
        ''' </summary>
        Dim NotionalEnable As Boolean
        ''' <summary>
        ''' Master1 v61. The account-creation values Master1 gives in v63 to v66 are replaced by
        ''' SeriesConfig v31 to v34 when that row is read.
        ''' </summary>
        Dim EnableShortcutAccCreation As Boolean
        ''' <summary>
        ''' EnableWeighMachineConfig is Master1 B25 and EnableWeighBridgeIntegration is B28. The
        ''' serial port settings are in udtWeighMachineConfigDet.
        ''' </summary>
        Dim EnableWeighMachineConfig As Boolean
        Dim EnableWeighBridgeIntegration As Boolean
        ''' <summary>
        ''' SeriesConfig B6, the switch for the five zero checks in udtConfigZeroValid, which come
        ''' from B1 to B5 of the same row.
        ''' </summary>
        Dim ConfigZeroValidation As Boolean
        ''' <summary>
        ''' EnableBankInstrument to EnableAllocationFirstStageRawMaterial are SeriesConfig B82 and
        ''' B84 to B90. EnableElecPaymentMode and the two prompts are SeriesConfig2 B42, B48 and
        ''' B49.
        ''' </summary>
        Dim EnableBankInstrument As Boolean
        Dim EnableAccountPostForLabourCharge As Boolean
        ''' <summary>
        ''' Read from SeriesConfig B85 and B86. The loader then clears one or both of them for the
        ''' voucher types listed in its Select Case.
        ''' </summary>
        Dim EnableEInvoice As Boolean
        Dim EnableEWayBill As Boolean
        Dim EnableQC As Boolean
        Dim ConsolidateItemPendingRef As Boolean
        Dim EnableJobCardNo As Boolean
        Dim EnableAllocationFirstStageRawMaterial As Boolean
        Dim EnableElecPaymentMode As Boolean
        Dim PromptCopyVoucherAfterSaving As Boolean
        Dim PromptSchemeatPartyLevel As Boolean
        ''' <summary>
        ''' Master1 fills all five values of the round-off: mode V26, the two accounts V27 and V28,
        ''' the nearest step V29 and the ask-first switch B36.
        ''' </summary>
        Dim udtVchudtVchRoundOffDetail As udtVchRoundOff
        ''' <summary>
        ''' Each NewMasterService structure here is filled piece by piece. udtPOSSetting, for
        ''' example, first takes Master1 V34 to V44, V47 to V55, V70, B24, B38 to B45, d1 and G15 to
        ''' G20. It then takes SeriesConfig V39 to V44 and V57, then SeriesConfig2 v24 and B43 to
        ''' B47. Its bill sundry list comes from MasterAddFldDesc kind 5.
        ''' </summary>
        Dim udtConfigSepBills As NewMasterService.udtConfigEnableSeparateBilling
        Dim udtConfigEnaSettle As NewMasterService.udtConfigEnableSettlement
        Dim udtPOSSetting As NewMasterService.udtConfigPOSData
        Dim udtConfigZeroValid As NewMasterService.udtConfigZeroValidation
        Dim udtConfigVchQCDet As NewMasterService.udtConfigVchQC
        ''' <summary>
        ''' Filled from SeriesConfig v1 to v11 and B7 to B26: the number of formats, five format
        ''' names, five copy counts, and for each format its prompt after saving, print option,
        ''' specified default copies and change-copies switch. udtConfigPrtSMS and udtConfigPrtEMail
        ''' share this type and layout, but are read from SeriesConfig2.
        ''' </summary>
        Dim udtConfigPrintOpt As NewMasterService.udtConfigPrintOption
        ''' <summary>
        ''' SMS is read from SeriesConfig2 v1 to v11 and b1 to b20. E-mail is read from v12 to v22
        ''' and b21 to b40.
        ''' </summary>
        Dim udtConfigPrtSMS As NewMasterService.udtConfigPrintOption
        Dim udtConfigPrtEMail As NewMasterService.udtConfigPrintOption
        ''' <summary>
        ''' udtConfigPrtAcc takes SeriesConfig v12, V13 and B27 to B30. udtConfigPrtInv takes v14,
        ''' V15 and B31 to B34.
        ''' </summary>
        Dim udtConfigPrtAcc As NewMasterService.udtConfigPrintAcc
        Dim udtConfigPrtInv As NewMasterService.udtConfigPrintInv
        ''' <summary>
        ''' Master1 T36 gives FormulaString first, and SeriesConfig T13 overwrites it. The alias and
        ''' print-name formulas, the separator, the form creation value and two switches also come
        ''' from SeriesConfig. The field list is MasterAddFldDesc kind 2.
        ''' </summary>
        Dim udtMConfigAccCreationFld As NewMasterService.udtMConfigAccCreation
        ''' <summary>
        ''' Master1 gives T31, T33, T38, T41, v56, v57, V68 and B34. SeriesConfig V17 then replaces
        ''' BlankDefValue and B61 sets multiline, and SeriesConfig2 B57 sets the repeat in the next
        ''' row. The list is MasterAddFldDesc kind 0, ordered by SrNo.
        ''' </summary>
        Dim udtMasterConfigAddFld As NewMasterService.udtMConfigAddFld
        ''' <summary>
        ''' Master1 gives T37, T39, T42 to T45, v58, v59, V62, v67 and B35. SeriesConfig V16 then
        ''' replaces BlankDefValue. The list is MasterAddFldDesc kind 1, ordered by SrNo.
        ''' </summary>
        Dim udtMasterConfigDesFld As NewMasterService.udtMConfigDesFld
        ''' <summary>
        ''' Master1 gives the caption T35 and the switch V24. SeriesConfig adds what the value is
        ''' calculated on (V36), its nature (V37) and its effect on cost (B81).
        ''' </summary>
        Dim udtConfigNotationalDetails As NewMasterService.udtConfigNotational
        Dim udtConfigImageInfo As udtConfigImage
        Dim udtWeighMachineConfigDet As udtWeighMachineConfig
        Dim udtConfigSplitVchDet As udtConfigSplitVch
        Dim udtConfigVchOpenJobCardDet As udtConfigVchOpenJobCard
        Dim udtPackGrossWeightDet As udtPackGrossWeight
        Dim udtConfigCopyVchDataDet As udtConfigCopyVchData
        ''' <summary>
        ''' Sized to 101 slots (0 to 100) before the MasterOptional rows are read, so it exists even
        ''' for a series with no optional field. Slots past the last row keep their defaults.
        ''' </summary>
        Dim udtMasterOptionalFld() As NewMasterService.udtMasterOptFld
        ''' <summary>
        ''' These three arrays are sized only when their grid has rows, so a grid with no rows
        ''' leaves its array as Nothing. With rows, each array has one more slot than it has rows.
        ''' </summary>
        Dim udtSideWaysPrvBilldetails() As NewMasterService.udtSideWaysPrvBill
        Dim udtSideWaysGridPartydetails() As NewMasterService.udtSideWaysGridParty
        Dim udtSideWaysGridItemdetails() As NewMasterService.udtSideWaysGridItem
    End Structure

    ''' <summary>Round-off of the voucher total: mode, the two accounts, the nearest step.</summary>
    Public Structure udtVchRoundOff
        Dim RoundedMode As Integer
        Dim RoundedUpper As Int64
        Dim RoundedLower As Int64
        Dim RoundedNearest As Double
        Dim RoundedAskBefore As Boolean
    End Structure

    ''' <summary>Three image slots, each with its live camera (address, port, user, password).</summary>
    Public Structure udtConfigImage
        ''' <summary>
        ''' VchImage is Master1 D2 and Image1 to Image3 are t46 to t48. The live-camera settings all
        ''' come from SeriesConfig2.
        ''' </summary>
        Dim VchImage As Boolean
        Dim Image1 As String
        Dim Image2 As String
        Dim Image3 As String
        ''' <summary>
        ''' SeriesConfig2 B54 to B56 switch the three live images. Address, port, user and password
        ''' are read as text from T2 to T5 for slot 1, T6 to T9 for slot 2 and T10 to T13 for slot
        ''' 3.
        ''' </summary>
        Dim EnableLiveImage1 As Boolean
        Dim EnableLiveImage2 As Boolean
        Dim EnableLiveImage3 As Boolean
        Dim LiveImage1_IPAdress As String
        Dim LiveImage1_PortNo As String
        Dim LiveImage1_UserName As String
        Dim LiveImage1_Password As String
        Dim LiveImage2_IPAdress As String
        Dim LiveImage2_PortNo As String
        Dim LiveImage2_UserName As String
        Dim LiveImage2_Password As String
        Dim LiveImage3_IPAdress As String
        Dim LiveImage3_PortNo As String
        Dim LiveImage3_UserName As String
        Dim LiveImage3_Password As String
    End Structure

    ''' <summary>The serial port of the weighing machine.</summary>
    Public Structure udtWeighMachineConfig
        ''' <summary>
        ''' SeriesConfig V67 to V75 fill DeviceType to DelayAfterPortClose in declaration order,
        ''' skipping PortNo. PortNo is T37 of the same row. EnableDTR and EnableRTS come from
        ''' Master1 B26 and B27.
        ''' </summary>
        Dim DeviceType As Integer
        Dim DeviceName As Integer
        Dim PortNo As String
        Dim BaudRate As Integer
        Dim DataBits As Integer
        Dim Parity As Integer
        Dim StopBits As Integer
        Dim HandShake As Integer
        Dim TimeOut As Integer
        Dim DelayAfterPortClose As Integer
        Dim EnableDTR As Boolean
        Dim EnableRTS As Boolean
    End Structure

    ''' <summary>Splitting a voucher into another voucher and series.</summary>
    Public Structure udtConfigSplitVch
        ''' <summary>
        ''' All read from SeriesConfig2. EnableSplit is B50. v25 to v35 fill EnableSplitActivityType
        ''' to AccountGrpCode in declaration order, skipping SplitValue, which is T1. B51 to B53
        ''' fill the last three switches.
        ''' </summary>
        Dim EnableSplit As Boolean
        Dim EnableSplitActivityType As Integer
        Dim EnableSplitAction As Integer
        Dim EnableSplitBasis As Integer
        Dim ItemGrpCode As Int64
        Dim TaxCategoryCode As Int64
        Dim FieldNo As Integer
        Dim SplitValue As String
        Dim TargetVoucher As Int64
        Dim TargetSeries As Int64
        Dim EnableAccountRange As Integer
        Dim AccountCode As Int64
        Dim AccountGrpCode As Int64
        Dim PromptBeforeSplit As Boolean
        Dim DeleteSourceAfterSplit As Boolean
        Dim PromptBeforeDelete As Boolean
    End Structure

    ''' <summary>
    ''' Filled from SeriesConfig V58 and V59. EnableAllocationFirstStageRawMaterial, the switch on
    ''' the series, is B90 of the same row.
    ''' </summary>
    Public Structure udtConfigVchOpenJobCard
        Dim AllocationFirstStageRawMaterial As Integer
        Dim AllocationFirstStageRawMaterialSeries As Int64
    End Structure

    ''' <summary>
    ''' Filled from SeriesConfig V60, V61 and V62, in declaration order.
    ''' </summary>
    Public Structure udtPackGrossWeight
        Dim PackMaterialUnit As Int64
        Dim PackQtyUnit As Int64
        Dim GrossOperator As Integer
    End Structure

    ''' <summary>
    ''' Filled from SeriesConfig V63 to V66, in declaration order.
    ''' </summary>
    Public Structure udtConfigCopyVchData
        Dim VchType As Integer
        Dim VchSeries As Int64
        Dim VchMode As Integer
        Dim VchModeType As Integer
    End Structure
#End Region

#Region "Accounts"
    ''' <summary>
    ''' LoadConfigAccount fills only the nested salesman and bill-by-bill parts, from Configuration2
    ''' row 1/1. No loader in this class sets the nine switches here or the multi-currency decimals,
    ''' so they keep their defaults.
    ''' </summary>
    Public Structure udtAccountConfiguration
        Dim AccountCurrentBalanceTillDate As Boolean
        Dim CreditBalUnderCrGrp As Boolean
        Dim DebitBalUnderDrGrp As Boolean
        Dim EnableSubAccount As Boolean
        Dim SalesManBroker As Boolean
        Dim CostCentres As Boolean
        Dim AccountAddCategory As Boolean
        Dim EnableMultiContacts As Boolean
        Dim MultiCurrency As Boolean
        Dim udtAccountSalesManConfigDet As udtAccountSalesManConfig
        Dim udtAccountBillByBillConfigDet As udtAccountBillByBillConfig
        Dim udtAccountMultiCurConfigDet As udtAccountMultiCurConfig
    End Structure

    ''' <summary>
    ''' Up to three salesmen on a voucher: each has a caption (the code of its master) and the level
    ''' its commission applies at ("Voucher Level" or item level).
    ''' </summary>
    Public Structure udtAccountSalesManConfig
        Dim NumberOfSaleman As Integer
        Dim SalesManCaption1 As Int64
        Dim SalesManCaption2 As Int64
        Dim CommissionApp1 As String
        Dim CommissionApp2 As String
        Dim CommissionApp3 As String
        ''' <summary>
        ''' LoadConfigAccount does not read SMSale to SMSepComm, so they stay False and 0 in what it
        ''' returns.
        ''' </summary>
        Dim SMSale As Boolean
        Dim SMPurchase As Boolean
        Dim SMReceipt As Boolean
        Dim SMPayment As Boolean
        Dim SMSepComm As Integer
    End Structure

    ''' <summary>The decimals of foreign currency rates.</summary>
    Public Structure udtAccountMultiCurConfig
        Dim CurrecyDecimal As Integer
    End Structure

    ''' <summary>
    ''' LoadConfigAccount sets MaintainNonPartyAccBillByBill from B38. EnableGrpRef is not read and
    ''' stays False.
    ''' </summary>
    Public Structure udtAccountBillByBillConfig
        Dim MaintainNonPartyAccBillByBill As Boolean
        Dim EnableGrpRef As Boolean
    End Structure
#End Region

#Region "Default Info, General, GST, TDS/TCS"
    ''' <summary>
    ''' LoadConfigDefaultInfo sets only CurrencySymbol, CurrencyDecimalPlace and FormatCurrency.
    ''' Country and IRD_Normal keep their defaults there.
    ''' </summary>
    Public Structure udtDefaultInfoConfiguration
        Dim Country As Long
        Dim IRD_Normal As Integer
        Dim CurrencySymbol As String
        Dim CurrencyDecimalPlace As Integer
        ''' <summary>NumberToWords.CurrencyFormatIndian or CurrencyFormatBritish.</summary>
        Dim FormatCurrency As Integer
    End Structure

    ''' <summary>
    ''' No loader in this class fills this group or its freezing flags. All of them stay at their
    ''' defaults until other code assigns them.
    ''' </summary>
    Public Structure udtGeneralConfiguration
        ''' <summary>0 not applicable, 1 everything up to DataFreezingDate, 2 by voucher type.</summary>
        Dim DataFreezing As Integer
        Dim DataFreezingDate As Date
        Dim EnableMasterApproval As Boolean
        Dim EnableVoucherApproval As Boolean
        Dim udtDataFreezDet As udtDataFreez
    End Structure

    ''' <summary>The voucher types and openings frozen when DataFreezing is 2.</summary>
    Public Structure udtDataFreez
        Dim Sale_Quotation As Boolean
        Dim Sale_Order As Boolean
        Dim Delivery_Note As Boolean
        Dim Sales As Boolean
        Dim Sale_Return As Boolean
        Dim Gate_Pass_Out As Boolean
        Dim Purchase_Quotation As Boolean
        Dim Purchase_Order As Boolean
        Dim Material_Receipt_Note As Boolean
        Dim Purchase As Boolean
        Dim Purchase_Return As Boolean
        Dim Gate_Pass_In As Boolean
        Dim Job_Work_Transfer As Boolean
        Dim Receipt As Boolean
        Dim Payment As Boolean
        Dim Journal As Boolean
        Dim Contra As Boolean
        Dim Debit_Note As Boolean
        Dim Credit_Note As Boolean
        Dim Internal_Challan_Out As Boolean
        Dim Internal_Challan_In As Boolean
        Dim Stock_Transfer As Boolean
        Dim Stock_Journal As Boolean
        Dim Production As Boolean
        Dim Unassemble As Boolean
        Dim Indent As Boolean
        Dim Job_Card As Boolean
        Dim Work_Order As Boolean
        Dim Packing_List As Boolean
        Dim Accounts_Opening_Bal As Boolean
        Dim Items_Opening_Bal As Boolean
    End Structure

    ''' <summary>
    ''' LoadConfigGSTInfo sets the three switches from CompanyInfo. It leaves udtGSTEWayBillDet
    ''' untouched.
    ''' </summary>
    Public Structure udtGSTInfoConfiguration
        Dim EnableGST As Boolean
        Dim EnableCess As Boolean
        Dim EnableAddCess As Boolean
        Dim udtGSTEWayBillDet As udtGSTEWayBillConfig
    End Structure

    ''' <summary>The company's e-way bill details the e-way bill error list checks a voucher against.</summary>
    Public Structure udtGSTEWayBillConfig
        ''' <summary>
        ''' No loader in this class fills these fields. Their values have to be assigned elsewhere
        ''' before the error list can compare a voucher with them.
        ''' </summary>
        Dim CompanyDeliveryPlace As String
        Dim PinCode As String
        Dim EwayBillDistance As Double
        Dim GSPUserID As String
        Dim GSPPassword As String
    End Structure

    ''' <summary>No caller reads a field of this group yet (see udtWarningAlarm).</summary>
    Public Structure udtTDSTCSConfiguration
        Dim EnableTDS As Boolean
        Dim EnableTCS As Boolean
    End Structure
#End Region

#Region "Inventory"
    ''' <summary>
    ''' LoadConfigInventory sets only the columns its comment lists. The other switches,
    ''' ImgItmFolder, ItemImageBasis and most of the nested groups keep their defaults after it
    ''' runs.
    ''' </summary>
    Public Structure udtInventoryConfiguration
        Dim StkValueMethod As Integer
        Dim SeparateStkValuationMethodForItems As Boolean
        Dim QtyDecimal As Integer
        Dim AltQtyDecimal As Integer
        Dim SubUnitDecimal As Integer
        Dim ItemPriceDecimal As Integer
        Dim AltUnit As Boolean
        Dim SubUnit As Boolean
        Dim EnableBin As Boolean
        Dim EnableBatch As Boolean
        Dim SerialNoWiseDetails As Boolean
        Dim ParameterDetails As Boolean
        Dim MRPWiseDetails As Boolean
        Dim EnableMultiGodown As Boolean
        Dim EnableMultiBranch As Boolean
        Dim ItemAddCategory As Boolean
        Dim EnableItemWiseDiscount As Boolean
        Dim EnableItemWiseMarkup As Boolean
        Dim EnableSaleDiscountStructure As Boolean
        Dim EnableSaleMarkupStructure As Boolean
        Dim EnableDateWiseItemPricing As Boolean
        Dim EnableNotional As Boolean
        Dim TreatMRPAsSalePrice As Boolean
        Dim AllocateCostFactors As Boolean
        Dim AccountingPureInventoryVch As Boolean
        Dim ShowInvBalTillVchDate As Boolean
        Dim ShowEffectiveStkDurOrder As Boolean
        Dim EnablePurchasePlanning As Boolean
        Dim EnableManufactureFeatures As Boolean
        Dim EnableProcessManagement As Boolean
        Dim EnableSalePurcQuotation As Boolean
        Dim EnableSalePurOrder As Boolean
        Dim EnablePurcQuotation As Boolean
        Dim EnablePurcOrder As Boolean
        Dim EnableGatePassSystem As Boolean
        Dim EnableJobWorkOutSite As Boolean
        Dim EnablePackingList As Boolean
        Dim EnableIndent As Boolean
        Dim EnableWorkOrder As Boolean
        Dim EnableInternalChalanSystem As Boolean
        Dim EnableWeighBridge As Boolean
        Dim EnableJobCardNo As Boolean
        Dim ImgItmFolder As String
        Dim ItemImageBasis As Integer
        Dim udtInvParameterDet As udtInvParameter
        Dim udtInvBatchDet As udtInvBatch
        Dim udtInvSerialNoDet As udtInvSerialNo
        Dim udtInvMRPDet As udtInvMRP
        Dim udtInvPureInventoryDet As udtInvPureInventory
        Dim udtInvJobworkOutDet As udtInvJobworkOut
        Dim udtInvJobCardDet As udtInvJobCard
        Dim udtInvSaleOrderDet As udtInvSaleOrder
        Dim udtInvPurchaseOrderDet As udtInvPurchaseOrder
        Dim udtInvWorkOrderDet As udtInvWorkOrder
        Dim udtInvManufFeatureDet As udtInvManufFeature
        Dim udtInvProcessManageDet As udtInvProcessManage
        Dim udtInvPriceModeConfigDet As udtInvPriceModeConfig
        Dim udtInvCompositeBarcodeDet As udtInvCompositeBarcode
    End Structure

    ''' <summary>Item parameters: how many, what each line keeps, and the company-wide captions.</summary>
    Public Structure udtInvParameter
        ''' <summary>
        ''' NumberofParameter is V25 of row 6/6. It is separate from udtInvParameterSettingDet.SrNo,
        ''' which holds the count from ParameterConfig, and the two are not compared here.
        ''' </summary>
        Dim NumberofParameter As Integer
        Dim NumberofPriceFld As Integer
        Dim ParameterSalePriceName1 As String
        Dim ParameterSalePriceName2 As String
        Dim ParameterSalePriceName3 As String
        ''' <summary>
        ''' MaintainMRP, MaintainSalesPrice and MaintainLotNumber come from row 6/5, and
        ''' MaintainTrackingNo from row 6/3. MaintainBarcode, MaintainSupplierDetails,
        ''' LotNoImagePath and the three sale price names are not read by LoadConfigInventory.
        ''' </summary>
        Dim MaintainMRP As Boolean
        Dim MaintainSalesPrice As Boolean
        Dim MaintainLotNumber As Boolean
        Dim MaintainBarcode As Boolean
        Dim MaintainTrackingNo As Boolean
        Dim MaintainSupplierDetails As Boolean
        Dim LotNoImagePath As String
        ''' <summary>
        ''' Assigned last in LoadConfigInventory from LoadConfigParameter(-1), so these captions are
        ''' always the company's own and never those of an item group.
        ''' </summary>
        Dim udtInvParameterSettingDet As udtInvParameterSetting
        Dim udtInvParameterUBCDet As udtInvParameterUBC
    End Structure

    ''' <summary>
    ''' No loader in this class reads the barcode image path.
    ''' </summary>
    Public Structure udtInvParameterUBC
        Dim BarcodeImagePath As String
    End Structure

    ''' <summary>
    ''' LoadConfigInventory sets only MaintainMRP, MaintainManuFacturingDate and MaintainExpDate,
    ''' from row 6/5. The rest of the batch settings keep their defaults.
    ''' </summary>
    Public Structure udtInvBatch
        Dim MaintainMRP As Boolean
        Dim MaintainManuFacturingDate As Boolean
        Dim MaintainExpDate As Boolean
        Dim MaintainManufactureName As Boolean
        Dim MaintainSupplier As Boolean
        Dim MaintainNarration As Boolean
        Dim MaintainSalePrice As Boolean
        Dim NoOfDescription As Integer
        Dim PriceFld As Integer
        Dim BatchSalePriceName1 As String
        Dim BatchSalePriceName2 As String
        Dim BatchSalePriceName3 As String
    End Structure

    ''' <summary>
    ''' No loader in this class fills the serial number settings.
    ''' </summary>
    Public Structure udtInvSerialNo
        Dim MaintainMRP As Boolean
        Dim MaintainDescription As Boolean
        Dim MaintainNameofSupplier As Boolean
        Dim MaintainItemSerialWarranty As Boolean
        Dim DescriptionNumber As Integer
        Dim NumberofPriceFld As Integer
        Dim SerialNoSalePriceName1 As String
        Dim SerialNoSalePriceName2 As String
        Dim SerialNoSalePriceName3 As String
    End Structure

    ''' <summary>
    ''' No loader in this class fills the MRP settings.
    ''' </summary>
    Public Structure udtInvMRP
        Dim MaintainSalePrice As Boolean
        Dim NoofSalePriceFld As Integer
    End Structure

    ''' <summary>Material issue, receipt and stock transfer kept as pure inventory vouchers.</summary>
    Public Structure udtInvPureInventory
        ''' <summary>
        ''' LoadConfigInventory gives no value to this group or to the groups after it down to
        ''' udtInvCompositeBarcode, with the single exception of udtInvPriceModeConfig.
        ''' </summary>
        Dim EnablePureInvMatIssue As Boolean
        Dim EnablePureInvMatRece As Boolean
        Dim EnablePureInvStkTrans As Boolean
    End Structure

    Public Structure udtInvJobworkOut
        Dim EnableJobWorkOut_JobTranfQty As Boolean
        Dim EnableJobWorkOutDirectTransfer As Boolean
    End Structure

    Public Structure udtInvJobCard
        Dim TagParty As Boolean
        Dim TagBom As Boolean
        Dim TagProcessBom As Boolean
    End Structure

    Public Structure udtInvSaleOrder
        Dim EnableSaleOrderOpenOrder As Boolean
    End Structure

    Public Structure udtInvPurchaseOrder
        Dim EnablePurchOrderOpenOrder As Boolean
    End Structure

    Public Structure udtInvWorkOrder
        Dim ShowItemTrackingNo As Boolean
    End Structure

    Public Structure udtInvManufFeature
        Dim EnableMultiBomProduction As Boolean
        Dim EnableStandardWastage As Boolean
    End Structure

    Public Structure udtInvProcessManage
        Dim EnableWorker As Boolean
        Dim EnableMachine As Boolean
    End Structure

    Public Structure udtInvPriceModeConfig
        ''' <summary>
        ''' Set by LoadConfigInventory from B60 of row 6/6.
        ''' </summary>
        Dim SalePriceMode_PartyItemWise As Boolean
    End Structure

    Public Structure udtInvCompositeBarcode
        ''' <summary>
        ''' No loader in this class fills the composite barcode settings.
        ''' </summary>
        Dim BarCodeType As Integer
        Dim DefaultStucture As Int64
        Dim SpecialChar As String
    End Structure

    ''' <summary>
    ''' The parameters of an item group (ItemGrpCode -1 for the company's own): SrNo is how many
    ''' are in use and ParaCaption1 to ParaCaption12 their names. PredefineN is 1 when parameter N
    ''' takes its values from PreDefineParameter.
    ''' </summary>
    Public Structure udtInvParameterSetting
        Dim SrNo As Integer
        Dim ParaCaption1 As String
        Dim ParaCaption2 As String
        Dim ParaCaption3 As String
        Dim ParaCaption4 As String
        Dim ParaCaption5 As String
        Dim ParaCaption6 As String
        Dim ParaCaption7 As String
        Dim ParaCaption8 As String
        Dim ParaCaption9 As String
        Dim ParaCaption10 As String
        Dim ParaCaption11 As String
        Dim ParaCaption12 As String
        ''' <summary>
        ''' LoadConfigParameter does not read Predefine1 to Predefine5, so they stay 0 in what it
        ''' returns. There are five of these flags against twelve captions.
        ''' </summary>
        Dim Predefine1 As Integer
        Dim Predefine2 As Integer
        Dim Predefine3 As Integer
        Dim Predefine4 As Integer
        Dim Predefine5 As Integer
    End Structure
#End Region

#Region "Other settings"
    ''' <summary>The page length of a printed report, upright and sideways.</summary>
    Public Structure udtHardwareConfig
        ''' <summary>
        ''' LinesPerPage_Normal and LinesPerPage_Landscape are V2 and V3 of Configuration2 row 9/9,
        ''' read by LoadConfigHardware.
        ''' </summary>
        Dim LinesPerPage_Normal As Integer
        Dim LinesPerPage_Landscape As Integer
    End Structure

    ''' <summary>0 keeps a customer's points on the voucher's contact, otherwise on its party.</summary>
    Public Structure udtLoyalityPoints
        ''' <summary>
        ''' No loader in this class fills the loyalty settings.
        ''' </summary>
        Dim MaintCustMast As Integer
        ''' <summary>Above 0 when points are given on the voucher's lines, which the point ledger then shows.</summary>
        Dim PointsAppOn As Integer
    End Structure

    ''' <summary>
    ''' AppGlobals and GlobalConstant keep the groups below, but no caller reads a field of theirs
    ''' yet, so each holds only the key of a Configuration2 row (a structure needs one member) and
    ''' has no loader.
    ''' </summary>
    Public Structure udtWarningAlarm
        Dim MasterCode As Int64
    End Structure
    Public Structure udtAccountMasterOpFldConfig
        Dim MasterCode As Int64
    End Structure
    Public Structure udtItemMasterOpFldConfig
        Dim MasterCode As Int64
    End Structure
    Public Structure udtMCMasterOpFldConfig
        Dim MasterCode As Int64
    End Structure
    Public Structure udtContactMasterOpFldConfig
        Dim MasterCode As Int64
    End Structure
    Public Structure udtConfigAccountSlab
        Dim MasterCode As Int64
    End Structure
    Public Structure udtConfigItemSlab
        Dim MasterCode As Int64
    End Structure
    Public Structure udtConfigReportFontSize
        Dim MasterCode As Int64
    End Structure
#End Region

    ''' <summary>
    ''' Runs one query of a loader on the year file with its ? marks bound to Values, and returns
    ''' its rows, or Nothing when the query fails (the error is written to the console).
    ''' </summary>
    Private Function ReadRows(ByVal SqlText As String, ByVal ParamArray Values() As Object) As ADODB.Recordset
        ' Values arrives as one array even when the caller lists the values one by one. Its order
        ' must match the ? marks from left to right. A recordset that opens but has no rows is
        ' returned as it is, so callers still test EOF.
        Try
            Return AccountingVoucherUDT.RunParamQuery(SqlText, Values)
        Catch ex As Exception
            ' The error goes only to the console and is swallowed. The caller gets Nothing, and
            ' every caller in this class treats that the same way as a missing row.
            Console.WriteLine("An error occurred: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>The Configuration2 row of one settings group, or Nothing when it has none.</summary>
    Private Function ConfigRow(ByVal MasterCode As Integer, ByVal MasterType As Integer) As ADODB.Recordset
        ' Both keys are bound as parameters. The returned recordset is positioned on the first
        ' match, and the loaders read only that row, so any further row with the same pair is
        ' never read.
        Dim rs As ADODB.Recordset = ReadRows("SELECT * FROM Configuration2 WHERE MasterCode = ? AND MasterType = ?", MasterCode, MasterType)
        ' An empty result and a failed query both become Nothing. Callers therefore need a single
        ' Is Nothing test before reading any field.
        If rs Is Nothing OrElse rs.EOF Then Return Nothing
        Return rs
    End Function

    ''' <summary>
    ''' The ADO form of NewMasterService.LoadVoucherSeriesConfig_ole: the same tables in the same
    ''' order (Master1, SeriesVchNoConf for CurrentYear, SeriesConfig, SeriesConfig2, MasterOptional,
    ''' MasterAddFldDesc for field kinds 0, 1, 2 and 5, SeriesSideWays for grids 0, 1 and 2), read
    ''' on the year file, so a later table overwrites what an earlier one set. SkipTo is taken as the
    ''' _ole form takes it: every part is read whatever it holds.
    ''' </summary>
    Public Function LoadVoucherSeriesConfig(ByVal SeriesCode As Long, Optional ByVal SkipTo As String = "", Optional ByVal CurrentYear As Integer = 0) As udtVoucherSeriesConfig
        ' New leaves every field at its default: 0, False, or Nothing for strings and arrays. A
        ' table that has no row for this series, or whose query fails, leaves its fields that way,
        ' and the method still reads the tables after it.
        Dim ReturnVal As New udtVoucherSeriesConfig
        Dim rs As ADODB.Recordset
        ' Master1's V1 is the voucher type of a series; the SeriesConfig part reads it back.
        Dim Vtype As Integer
        Dim i As Integer

        rs = ReadRows("SELECT * FROM Master1 WHERE Code = ?", SeriesCode)
        If Not rs Is Nothing AndAlso Not rs.EOF Then
            Try
                ' Vtype is read before the With block so the voucher-type rules in the
                ' SeriesConfig part can use it. If this line throws, Vtype stays 0 and no Master1
                ' field is set.
                Vtype = rs("V1").Value
                With ReturnVal
                    ' Each assignment converts the column value to the field's type. A null or
                    ' unconvertible value throws, and that ends this block: fields set before it
                    ' keep their values, the rest keep their defaults, and the next table is still
                    ' read.
                    .MasterCode = rs("Code").Value
                    .Name = rs("Name").Value
                    .AliasName = rs("Alias").Value
                    .PrintName = rs("Printname").Value
                    .Separator = rs("T1").Value
                    .Prefix = rs("T2").Value
                    .Suffix = rs("T3").Value
                    .WarningMsg = rs("T4").Value
                    .ItemAddFldName = rs("T30").Value
                    .udtMasterConfigAddFld.FormulaString = rs("T31").Value
                    .udtMasterConfigAddFld.FormulaStringThrough = rs("T33").Value
                    .udtConfigNotationalDetails.NotionalCaption = rs("T35").Value
                    .udtMConfigAccCreationFld.FormulaString = rs("T36").Value
                    .udtMasterConfigDesFld.FormulaString = rs("T37").Value
                    .udtMasterConfigAddFld.DefOperatorValue = rs("T38").Value
                    .udtMasterConfigDesFld.FormulaStringThrough = rs("T39").Value
                    .PaddingChr = rs("T40").Value
                    .udtMasterConfigAddFld.SetCountSrNo = rs("T41").Value
                    .udtMasterConfigDesFld.FormulaStringThrough2 = rs("T42").Value
                    .udtMasterConfigDesFld.FormulaStringThrough3 = rs("T43").Value
                    .udtMasterConfigDesFld.FormulaString2 = rs("T44").Value
                    .udtMasterConfigDesFld.FormulaString3 = rs("T45").Value
                    .udtConfigImageInfo.Image1 = rs("t46").Value
                    .udtConfigImageInfo.Image2 = rs("t47").Value
                    .udtConfigImageInfo.Image3 = rs("t48").Value
                    ' Val takes the leading number of the text, so "15" gives 15, and "" or "abc"
                    ' gives 0.
                    .RowsShowItem = Val(rs("T98").Value)
                    .RowsShowBSun = Val(rs("T99").Value)
                    .VoucherCaption = rs("T100").Value
                    .SeriesID = rs("V1").Value
                    .Vchtype = rs("V2").Value
                    .NumberType = rs("V3").Value
                    .DuplicateVch = rs("V4").Value
                    .BlankVch = rs("V5").Value
                    .RenumFrequency = rs("V6").Value
                    .EmbYear = rs("V7").Value
                    .AsPrefix = rs("V8").Value
                    .StartingNo = rs("V9").Value
                    .EndingNo = rs("V10").Value
                    .WarningBefore = rs("V11").Value
                    .BookSize = rs("V12").Value
                    .TotalLen = rs("V13").Value
                    .OptFld = rs("V14").Value
                    .ListItemSorting = rs("V15").Value
                    .ItmMarkup = rs("v16").Value
                    .VchDateSetting = rs("V17").Value
                    .ShowSideWayPreBill = rs("V18").Value
                    .ShowSideWayParty = rs("V19").Value
                    .ShowSideWayItem = rs("V20").Value
                    .ShowSideWayTaxSumm = rs("V21").Value
                    .ShowSideWaySubDetails = rs("V22").Value
                    .ItmDiscMaster = rs("V23").Value
                    ' V24 is written twice, once to the top-level NotionalEnable and once to the
                    ' notional structure's own copy.
                    .NotionalEnable = rs("V24").Value
                    .udtConfigNotationalDetails.NotionalEnable = rs("V24").Value
                    .ItemDescFld = rs("V25").Value
                    .udtVchudtVchRoundOffDetail.RoundedMode = rs("V26").Value
                    .udtVchudtVchRoundOffDetail.RoundedUpper = rs("V27").Value
                    .udtVchudtVchRoundOffDetail.RoundedLower = rs("V28").Value
                    .udtVchudtVchRoundOffDetail.RoundedNearest = rs("V29").Value
                    .ItemDesFldChar = rs("V30").Value
                    ' V31 to V33 fill the separate-billing structure: what it applies for, its key
                    ' field and its GST report basis.
                    .udtConfigSepBills.ApplicableFor = rs("V31").Value
                    .udtConfigSepBills.SpecifyKeyFeild = rs("V32").Value
                    .udtConfigSepBills.GSTReportBasis = rs("V33").Value
                    ' V34 to V44 and V47 to V49 hold the POS default and field types for cash,
                    ' date, material centre, narration, party, sale and transport. v50 to v55 hold
                    ' a second narration type and five priorities.
                    .udtPOSSetting.CashDefType = rs("V34").Value
                    .udtPOSSetting.CashFldType = rs("V35").Value
                    .udtPOSSetting.DateDefType = rs("V36").Value
                    .udtPOSSetting.DateFldType = rs("V37").Value
                    .udtPOSSetting.MCDefType = rs("V38").Value
                    .udtPOSSetting.MCFldType = rs("V39").Value
                    .udtPOSSetting.NarrationDefType = rs("V40").Value
                    .udtPOSSetting.NarrationFldType = rs("V41").Value
                    .udtPOSSetting.PartyDefType = rs("V42").Value
                    .udtPOSSetting.PartyFldType = rs("V43").Value
                    .udtPOSSetting.SaleDefType = rs("V44").Value
                    .VoucherEdition = rs("V45").Value
                    .EnableImage = rs("V46").Value
                    .udtPOSSetting.DefaultQty = rs("V47").Value
                    .udtPOSSetting.TranDefType = rs("V48").Value
                    .udtPOSSetting.TranFldType = rs("V49").Value
                    .udtPOSSetting.NarrationFldType2 = rs("v50").Value
                    .udtPOSSetting.Priority1 = rs("v51").Value
                    .udtPOSSetting.Priority2 = rs("v52").Value
                    .udtPOSSetting.Priority3 = rs("v53").Value
                    .udtPOSSetting.Priority4 = rs("v54").Value
                    .udtPOSSetting.Priority5 = rs("v55").Value
                    .udtMasterConfigAddFld.NoofAddFld = rs("v56").Value
                    .udtMasterConfigAddFld.SpcFormula = rs("v57").Value
                    .udtMasterConfigDesFld.NoofAddFld = rs("v58").Value
                    .udtMasterConfigDesFld.SpcFormula = rs("v59").Value
                    .ItmMarkMaster = rs("V60").Value
                    .EnableShortcutAccCreation = rs("v61").Value
                    ' V62 is the number of formulas for the description fields. The formula texts
                    ' themselves are T37 and T42 to T45.
                    .udtMasterConfigDesFld.NoofFormula = rs("V62").Value
                    ' These four account-creation values are replaced by SeriesConfig v31 to v34
                    ' when that row is read.
                    .udtMConfigAccCreationFld.NumberOtherFields = rs("v63").Value
                    .udtMConfigAccCreationFld.KeyField = rs("v64").Value
                    .udtMConfigAccCreationFld.MasterCreated = rs("v65").Value
                    .udtMConfigAccCreationFld.MasterGroup = rs("v66").Value
                    .udtMasterConfigDesFld.BlankDefValue = rs("v67").Value
                    ' V68 here and v67 above are overwritten by SeriesConfig V17 and V16 whenever
                    ' that row exists.
                    .udtMasterConfigAddFld.BlankDefValue = rs("V68").Value
                    .ColHeight = rs("V69").Value
                    .udtPOSSetting.SaleFldType = rs("V70").Value
                    .SpcEndNo = rs("B1").Value
                    .MaintainBook = rs("B2").Value
                    .Fixlen = rs("B3").Value
                    .ItmDescription = rs("B4").Value
                    .AddFld = rs("B5").Value
                    .SepBillingDet = rs("B6").Value
                    .InputItmMRP = rs("B8").Value
                    .SendSMS = rs("B9").Value
                    .SendEMail = rs("B10").Value
                    .EnableTransport = rs("B11").Value
                    .EnableItemSorting = rs("B12").Value
                    .SkipItmQty = rs("B13").Value
                    .AutoRound = rs("B14").Value
                    .PrintAccVch = rs("B15").Value
                    .PrintInventVch = rs("B16").Value
                    .PrintSaleInvVch = rs("B17").Value
                    .PrintBarcode = rs("B18").Value
                    .EnableSettlement = rs("B19").Value
                    .EnablePOS = rs("B21").Value
                    .AutoCalculateQty = rs("B22").Value
                    .AskSaveVch = rs("B23").Value
                    .udtPOSSetting.DisableBillSundry = rs("B24").Value
                    .EnableWeighMachineConfig = rs("B25").Value
                    .udtWeighMachineConfigDet.EnableDTR = rs("B26").Value
                    .udtWeighMachineConfigDet.EnableRTS = rs("B27").Value
                    .EnableWeighBridgeIntegration = rs("B28").Value
                    .ItmDiscount = rs("B33").Value
                    ' B34 fills two fields of the additional-field structure with the same value.
                    .udtMasterConfigAddFld.ShowInItmMasterAddField = rs("B34").Value
                    .udtMasterConfigAddFld.ShowInItmMaster = rs("B34").Value
                    .udtMasterConfigDesFld.ShowInItmMaster = rs("B35").Value
                    .udtVchudtVchRoundOffDetail.RoundedAskBefore = rs("B36").Value
                    .ShowItemGrp = rs("B37").Value
                    .udtPOSSetting.NarrationRequire = rs("B38").Value
                    .udtPOSSetting.PickBarcode = rs("B39").Value
                    .udtPOSSetting.PickBatch = rs("B40").Value
                    .udtPOSSetting.PickSerial = rs("B41").Value
                    .udtPOSSetting.PickParameter = rs("B42").Value
                    .udtPOSSetting.PickSalesMan = rs("B43").Value
                    .udtPOSSetting.ConsolidateItem = rs("B44").Value
                    .udtPOSSetting.AutoInsertBSun = rs("B45").Value
                    ' d1 is a second narration-required switch, next to B38 above.
                    .udtPOSSetting.NarrationRequire2 = rs("d1").Value
                    .udtConfigImageInfo.VchImage = rs("D2").Value
                    ' G15 to G17 are the default types and G18 to G20 the field types of the three
                    ' salesmen.
                    .udtPOSSetting.SalesManDefType1 = rs("G15").Value
                    .udtPOSSetting.SalesManDefType2 = rs("G16").Value
                    .udtPOSSetting.SalesManDefType3 = rs("G17").Value
                    .udtPOSSetting.SalesManFldType1 = rs("G18").Value
                    .udtPOSSetting.SalesManFldType2 = rs("G19").Value
                    .udtPOSSetting.SalesManFldType3 = rs("G20").Value
                End With
            Catch ex As Exception
                ' Only the console sees the error. Values assigned before the failing column stay,
                ' and the method continues with SeriesVchNoConf.
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        End If

        ' A year with its own numbering row replaces the series-wide numbering read above.
        rs = ReadRows("SELECT * FROM SeriesVchNoConf WHERE SeriesCode = ? AND Year1 = ?", SeriesCode, CurrentYear)
        ' With the default CurrentYear of 0 the query looks for Year1 = 0. When no row matches,
        ' the Master1 numbering stays as it is.
        If Not rs Is Nothing AndAlso Not rs.EOF Then
            Try
                With ReturnVal
                    ' SeriesVchNoConf's columns map differently from Master1's: V1 to V10 fill
                    ' NumberType to TotalLen, skipping AsPrefix, and T6 rather than T40 gives
                    ' PaddingChr.
                    .SpcEndNo = rs("B1").Value
                    .MaintainBook = rs("B2").Value
                    .Fixlen = rs("B3").Value
                    .Separator = rs("T1").Value
                    .Prefix = rs("T2").Value
                    .Suffix = rs("T3").Value
                    .WarningMsg = rs("T4").Value
                    .PaddingChr = rs("T6").Value
                    .NumberType = rs("V1").Value
                    .DuplicateVch = rs("V2").Value
                    .BlankVch = rs("V3").Value
                    .RenumFrequency = rs("V4").Value
                    .EmbYear = rs("V5").Value
                    .StartingNo = rs("V6").Value
                    .EndingNo = rs("V7").Value
                    .WarningBefore = rs("V8").Value
                    .BookSize = rs("V9").Value
                    .TotalLen = rs("V10").Value
                End With
            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        End If

        ' SeriesConfig is keyed by the series code, like Master1. It holds print, settlement,
        ' account-creation, QC, weighing and e-document settings, and it overwrites some values
        ' Master1 set.
        rs = ReadRows("SELECT * FROM SeriesConfig WHERE Code = ?", SeriesCode)
        If Not rs Is Nothing AndAlso Not rs.EOF Then
            Try
                With ReturnVal
                    ' v1 is the number of print formats, v2 to v6 their names and V7 to V11 their
                    ' copy counts. The B7 to B26 switches further down belong to the same five
                    ' formats.
                    .udtConfigPrintOpt.NoOfFormat = rs("v1").Value
                    .udtConfigPrintOpt.FormatName1 = rs("v2").Value
                    .udtConfigPrintOpt.FormatName2 = rs("v3").Value
                    .udtConfigPrintOpt.FormatName3 = rs("v4").Value
                    .udtConfigPrintOpt.FormatName4 = rs("v5").Value
                    .udtConfigPrintOpt.FormatName5 = rs("v6").Value
                    .udtConfigPrintOpt.NumberCopies1 = rs("V7").Value
                    .udtConfigPrintOpt.NumberCopies2 = rs("v8").Value
                    .udtConfigPrintOpt.NumberCopies3 = rs("v9").Value
                    .udtConfigPrintOpt.NumberCopies4 = rs("v10").Value
                    .udtConfigPrintOpt.NumberCopies5 = rs("V11").Value
                    ' v12 and V13 are the accounting voucher's format and copies. v14 and V15 are
                    ' the inventory voucher's.
                    .udtConfigPrtAcc.FormatName = rs("v12").Value
                    .udtConfigPrtAcc.NumberCopies = rs("V13").Value
                    .udtConfigPrtInv.FormatName = rs("v14").Value
                    .udtConfigPrtInv.NumberCopies = rs("V15").Value
                    ' V16 and V17 replace the blank default values that Master1 v67 and V68 set.
                    .udtMasterConfigDesFld.BlankDefValue = rs("V16").Value
                    .udtMasterConfigAddFld.BlankDefValue = rs("V17").Value
                    ' The settlement columns all follow one order: cash, ten cards, cheque.
                    ' Accounts are V18 to V29 (V30 is cash credit), switches B35 to B46,
                    ' change-in-voucher B47 to B58, narration B65 to B76, and captions T1 to T12.
                    .udtConfigEnaSettle.AccountCash = rs("V18").Value
                    .udtConfigEnaSettle.AccountCard1 = rs("V19").Value
                    .udtConfigEnaSettle.AccountCard2 = rs("V20").Value
                    .udtConfigEnaSettle.AccountCard3 = rs("V21").Value
                    .udtConfigEnaSettle.AccountCard4 = rs("V22").Value
                    .udtConfigEnaSettle.AccountCard5 = rs("V23").Value
                    .udtConfigEnaSettle.AccountCard6 = rs("V24").Value
                    .udtConfigEnaSettle.AccountCard7 = rs("V25").Value
                    .udtConfigEnaSettle.AccountCard8 = rs("V26").Value
                    .udtConfigEnaSettle.AccountCard9 = rs("V27").Value
                    .udtConfigEnaSettle.AccountCard10 = rs("V28").Value
                    .udtConfigEnaSettle.AccountCheque = rs("V29").Value
                    .udtConfigEnaSettle.AccountCashCredit = rs("V30").Value
                    ' v31 to v34 overwrite the four account-creation values that Master1 v63 to
                    ' v66 set.
                    .udtMConfigAccCreationFld.NumberOtherFields = rs("v31").Value
                    .udtMConfigAccCreationFld.KeyField = rs("v32").Value
                    .udtMConfigAccCreationFld.MasterCreated = rs("v33").Value
                    .udtMConfigAccCreationFld.MasterGroup = rs("v34").Value
                    .udtConfigNotationalDetails.NotionalCalOn = rs("V36").Value
                    .udtConfigNotationalDetails.NotionalNature = rs("V37").Value
                    .udtMConfigAccCreationFld.FormCreation = rs("V38").Value
                    .udtPOSSetting.VchModeDefType = rs("V39").Value
                    .udtPOSSetting.VchModeFldType = rs("V40").Value
                    .udtPOSSetting.ProcessFldType = rs("V41").Value
                    .udtPOSSetting.ProcessDefType = rs("V42").Value
                    .udtPOSSetting.TargetMCType = rs("V43").Value
                    .udtPOSSetting.TargetMCDefType = rs("V44").Value
                    ' V45 to V56 give an action, a material centre and a series for each QC
                    ' outcome. Rejected uses V45 to V47 and shorted V48 to V50. Rework and
                    ' accepted take their action and centre from V51 to V54, and their series from
                    ' V55 and V56.
                    .udtConfigVchQCDet.ActionForRejected = rs("V45").Value
                    .udtConfigVchQCDet.MCForRejected = rs("V46").Value
                    .udtConfigVchQCDet.SeriesForRejected = rs("V47").Value
                    .udtConfigVchQCDet.ActionForShorted = rs("V48").Value
                    .udtConfigVchQCDet.MCForShorted = rs("V49").Value
                    .udtConfigVchQCDet.SeriesForShorted = rs("V50").Value
                    .udtConfigVchQCDet.ActionForReWork = rs("V51").Value
                    .udtConfigVchQCDet.MCForReWork = rs("V52").Value
                    .udtConfigVchQCDet.ActionForAcceptedMaterial = rs("V53").Value
                    .udtConfigVchQCDet.MCForAcceptedMaterial = rs("V54").Value
                    .udtConfigVchQCDet.SeriesForReWork = rs("V55").Value
                    .udtConfigVchQCDet.SeriesForAcceptedMaterial = rs("V56").Value
                    .udtPOSSetting.QtyFldType = rs("V57").Value
                    .udtConfigVchOpenJobCardDet.AllocationFirstStageRawMaterial = rs("V58").Value
                    .udtConfigVchOpenJobCardDet.AllocationFirstStageRawMaterialSeries = rs("V59").Value
                    .udtPackGrossWeightDet.PackMaterialUnit = rs("V60").Value
                    .udtPackGrossWeightDet.PackQtyUnit = rs("V61").Value
                    .udtPackGrossWeightDet.GrossOperator = rs("V62").Value
                    .udtConfigCopyVchDataDet.VchType = rs("V63").Value
                    .udtConfigCopyVchDataDet.VchSeries = rs("V64").Value
                    .udtConfigCopyVchDataDet.VchMode = rs("V65").Value
                    .udtConfigCopyVchDataDet.VchModeType = rs("V66").Value
                    ' V67 to V75 fill the weighing machine settings in declaration order. PortNo
                    ' comes later from T37.
                    .udtWeighMachineConfigDet.DeviceType = rs("V67").Value
                    .udtWeighMachineConfigDet.DeviceName = rs("V68").Value
                    .udtWeighMachineConfigDet.BaudRate = rs("V69").Value
                    .udtWeighMachineConfigDet.DataBits = rs("V70").Value
                    .udtWeighMachineConfigDet.Parity = rs("V71").Value
                    .udtWeighMachineConfigDet.StopBits = rs("V72").Value
                    .udtWeighMachineConfigDet.HandShake = rs("V73").Value
                    .udtWeighMachineConfigDet.TimeOut = rs("V74").Value
                    .udtWeighMachineConfigDet.DelayAfterPortClose = rs("V75").Value
                    ' B1 to B5 choose which zero values are checked, and B6 is the switch for the
                    ' whole check.
                    .udtConfigZeroValid.ZeroItemMainQty = rs("B1").Value
                    .udtConfigZeroValid.ZeroItemMainPrice = rs("B2").Value
                    .udtConfigZeroValid.ZeroItemMainAmount = rs("B3").Value
                    .udtConfigZeroValid.ZeroVchQty = rs("B4").Value
                    .udtConfigZeroValid.ZeroVchAmt = rs("B5").Value
                    .ConfigZeroValidation = rs("B6").Value
                    .udtConfigPrintOpt.PromptAftSave1 = rs("B7").Value
                    .udtConfigPrintOpt.PromptAftSave2 = rs("B8").Value
                    .udtConfigPrintOpt.PromptAftSave3 = rs("B9").Value
                    .udtConfigPrintOpt.PromptAftSave4 = rs("B10").Value
                    .udtConfigPrintOpt.PromptAftSave5 = rs("B11").Value
                    .udtConfigPrintOpt.ShowPrintOption1 = rs("B12").Value
                    .udtConfigPrintOpt.ShowPrintOption2 = rs("B13").Value
                    .udtConfigPrintOpt.ShowPrintOption3 = rs("B14").Value
                    .udtConfigPrintOpt.ShowPrintOption4 = rs("B15").Value
                    .udtConfigPrintOpt.ShowPrintOption5 = rs("B16").Value
                    .udtConfigPrintOpt.SpcDefNoofCopies1 = rs("B17").Value
                    .udtConfigPrintOpt.SpcDefNoofCopies2 = rs("B18").Value
                    .udtConfigPrintOpt.SpcDefNoofCopies3 = rs("B19").Value
                    .udtConfigPrintOpt.SpcDefNoofCopies4 = rs("B20").Value
                    .udtConfigPrintOpt.SpcDefNoofCopies5 = rs("B21").Value
                    .udtConfigPrintOpt.CanChangeCopies1 = rs("B22").Value
                    .udtConfigPrintOpt.CanChangeCopies2 = rs("B23").Value
                    .udtConfigPrintOpt.CanChangeCopies3 = rs("B24").Value
                    .udtConfigPrintOpt.CanChangeCopies4 = rs("B25").Value
                    .udtConfigPrintOpt.CanChangeCopies5 = rs("B26").Value
                    .udtConfigPrtAcc.PromptAftSave = rs("B27").Value
                    .udtConfigPrtAcc.ShowPrintOption = rs("B28").Value
                    .udtConfigPrtAcc.SpcDefNoofCopies = rs("B29").Value
                    .udtConfigPrtAcc.CanChangeCopies = rs("B30").Value
                    .udtConfigPrtInv.PromptAftSave = rs("B31").Value
                    .udtConfigPrtInv.ShowPrintOption = rs("B32").Value
                    .udtConfigPrtInv.SpcDefNoofCopies = rs("B33").Value
                    .udtConfigPrtInv.CanChangeCopies = rs("B34").Value
                    .udtConfigEnaSettle.EnableCash = rs("B35").Value
                    .udtConfigEnaSettle.EnableCard1 = rs("B36").Value
                    .udtConfigEnaSettle.EnableCard2 = rs("B37").Value
                    .udtConfigEnaSettle.EnableCard3 = rs("B38").Value
                    .udtConfigEnaSettle.EnableCard4 = rs("B39").Value
                    .udtConfigEnaSettle.EnableCard5 = rs("B40").Value
                    .udtConfigEnaSettle.EnableCard6 = rs("B41").Value
                    .udtConfigEnaSettle.EnableCard7 = rs("B42").Value
                    .udtConfigEnaSettle.EnableCard8 = rs("B43").Value
                    .udtConfigEnaSettle.EnableCard9 = rs("B44").Value
                    .udtConfigEnaSettle.EnableCard10 = rs("B45").Value
                    .udtConfigEnaSettle.EnableCheque = rs("B46").Value
                    .udtConfigEnaSettle.ChangeInVchCash = rs("B47").Value
                    .udtConfigEnaSettle.ChangeInVchCard1 = rs("B48").Value
                    .udtConfigEnaSettle.ChangeInVchCard2 = rs("B49").Value
                    .udtConfigEnaSettle.ChangeInVchCard3 = rs("B50").Value
                    .udtConfigEnaSettle.ChangeInVchCard4 = rs("B51").Value
                    .udtConfigEnaSettle.ChangeInVchCard5 = rs("B52").Value
                    .udtConfigEnaSettle.ChangeInVchCard6 = rs("B53").Value
                    .udtConfigEnaSettle.ChangeInVchCard7 = rs("B54").Value
                    .udtConfigEnaSettle.ChangeInVchCard8 = rs("B55").Value
                    .udtConfigEnaSettle.ChangeInVchCard9 = rs("B56").Value
                    .udtConfigEnaSettle.ChangeInVchCard10 = rs("B57").Value
                    .udtConfigEnaSettle.ChangeInVchCheque = rs("B58").Value
                    .udtConfigEnaSettle.EnableCashCredit = rs("B59").Value
                    .udtMasterConfigAddFld.EnableMultiline = rs("B61").Value
                    .EnableCashTender = rs("B62").Value
                    .udtMConfigAccCreationFld.EnableSettlementInfo = rs("B63").Value
                    .udtMConfigAccCreationFld.EnableCopyAliasMob = rs("B64").Value
                    .udtConfigEnaSettle.EnableNarrCash = rs("B65").Value
                    .udtConfigEnaSettle.EnableNarrCard1 = rs("B66").Value
                    .udtConfigEnaSettle.EnableNarrCard2 = rs("B67").Value
                    .udtConfigEnaSettle.EnableNarrCard3 = rs("B68").Value
                    .udtConfigEnaSettle.EnableNarrCard4 = rs("B69").Value
                    .udtConfigEnaSettle.EnableNarrCard5 = rs("B70").Value
                    .udtConfigEnaSettle.EnableNarrCard6 = rs("B71").Value
                    .udtConfigEnaSettle.EnableNarrCard7 = rs("B72").Value
                    .udtConfigEnaSettle.EnableNarrCard8 = rs("B73").Value
                    .udtConfigEnaSettle.EnableNarrCard9 = rs("B74").Value
                    .udtConfigEnaSettle.EnableNarrCard10 = rs("B75").Value
                    .udtConfigEnaSettle.EnableNarrCheque = rs("B76").Value
                    .udtConfigEnaSettle.EnableShowCashSettlement = rs("B77").Value
                    .udtConfigEnaSettle.EnableShowCreditSettlement = rs("B78").Value
                    .EnableNotes = rs("B80").Value
                    .udtConfigNotationalDetails.EffectOfCostInVch = rs("B81").Value
                    .EnableBankInstrument = rs("B82").Value
                    .udtConfigEnaSettle.EnableSettlementPartyAccount = rs("B83").Value
                    .EnableAccountPostForLabourCharge = rs("B84").Value
                    ' B85 and B86 are stored first. The Select Case at the end of this block may
                    ' then clear them by voucher type.
                    .EnableEInvoice = rs("B85").Value
                    .EnableEWayBill = rs("B86").Value
                    .EnableQC = rs("B87").Value
                    .ConsolidateItemPendingRef = rs("B88").Value
                    .EnableJobCardNo = rs("B89").Value
                    .EnableAllocationFirstStageRawMaterial = rs("B90").Value
                    .udtConfigEnaSettle.CaptionCash = rs("T1").Value
                    .udtConfigEnaSettle.CaptionCard1 = rs("T2").Value
                    .udtConfigEnaSettle.CaptionCard2 = rs("T3").Value
                    .udtConfigEnaSettle.CaptionCard3 = rs("T4").Value
                    .udtConfigEnaSettle.CaptionCard4 = rs("T5").Value
                    .udtConfigEnaSettle.CaptionCard5 = rs("T6").Value
                    .udtConfigEnaSettle.CaptionCard6 = rs("T7").Value
                    .udtConfigEnaSettle.CaptionCard7 = rs("T8").Value
                    .udtConfigEnaSettle.CaptionCard8 = rs("T9").Value
                    .udtConfigEnaSettle.CaptionCard9 = rs("T10").Value
                    .udtConfigEnaSettle.CaptionCard10 = rs("T11").Value
                    .udtConfigEnaSettle.CaptionCheque = rs("T12").Value
                    ' T13 replaces the account-creation formula that Master1 T36 set. T14 and T15
                    ' add the alias and print-name formulas, and T36 the separator.
                    .udtMConfigAccCreationFld.FormulaString = rs("T13").Value
                    .udtMConfigAccCreationFld.AliasFormulaString = rs("T14").Value
                    .udtMConfigAccCreationFld.PrintFormulaString = rs("T15").Value
                    .udtMConfigAccCreationFld.Seprater = rs("T36").Value
                    .udtWeighMachineConfigDet.PortNo = rs("T37").Value
                    ' Quotations, orders, gate passes, accounting and production vouchers make no
                    ' e-invoice and no e-way bill; issues, receipts and returns no e-invoice; debit
                    ' and credit notes no e-way bill.
                    Select Case Vtype
                        ' Vtype is Master1 V1 read at the top, or 0 when that read failed. The
                        ' cases mix named constants and bare numbers, all compared with Vtype, and
                        ' only the first matching case runs. A type matched by no case keeps B85
                        ' and B86 as read.
                        Case SALE_QUOTATION, SALE_ORDER, PURCHASE_QUOTATION, PURCHASE_ORDER, 44,
                             NewMasterService.Gate_Pass_Out, NewMasterService.Gate_Pass_IN, NewMasterService.PStk_Verification, RECEIPT, PAYMENT,
                             JOURNAL, CONTRA, 8, 6, 43, 7, NewMasterService.Indent, 42, NewMasterService.Work_Order, NewMasterService.Packing_List
                            .EnableEInvoice = False
                            .EnableEWayBill = False
                        ' Only e-invoice is cleared here, so the e-way bill switch keeps the value
                        ' of B86.
                        Case MATERIAL_ISSUE, 4, 2, PURCHASE_RETURN, 41, 40, 5
                            .EnableEInvoice = False
                        ' Only the e-way bill is cleared here, so e-invoice keeps the value of
                        ' B85.
                        Case DR_NOTE, CR_NOTE
                            .EnableEWayBill = False
                    End Select
                End With
            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        End If

        ' SeriesConfig2 is read after SeriesConfig. No earlier table sets any of the fields it
        ' fills, so nothing read before is overwritten here.
        rs = ReadRows("SELECT * FROM SeriesConfig2 WHERE Code = ?", SeriesCode)
        If Not rs Is Nothing AndAlso Not rs.EOF Then
            Try
                With ReturnVal
                    .udtConfigPrtSMS.NoOfFormat = rs("v1").Value
                    .udtConfigPrtSMS.FormatName1 = rs("v2").Value
                    .udtConfigPrtSMS.FormatName2 = rs("v3").Value
                    .udtConfigPrtSMS.FormatName3 = rs("v4").Value
                    .udtConfigPrtSMS.FormatName4 = rs("v5").Value
                    .udtConfigPrtSMS.FormatName5 = rs("v6").Value
                    .udtConfigPrtSMS.NumberCopies1 = rs("v7").Value
                    .udtConfigPrtSMS.NumberCopies2 = rs("v8").Value
                    .udtConfigPrtSMS.NumberCopies3 = rs("v9").Value
                    .udtConfigPrtSMS.NumberCopies4 = rs("v10").Value
                    .udtConfigPrtSMS.NumberCopies5 = rs("v11").Value
                    .udtConfigPrtEMail.NoOfFormat = rs("v12").Value
                    .udtConfigPrtEMail.FormatName1 = rs("v13").Value
                    .udtConfigPrtEMail.FormatName2 = rs("v14").Value
                    .udtConfigPrtEMail.FormatName3 = rs("v15").Value
                    .udtConfigPrtEMail.FormatName4 = rs("v16").Value
                    .udtConfigPrtEMail.FormatName5 = rs("v17").Value
                    .udtConfigPrtEMail.NumberCopies1 = rs("v18").Value
                    .udtConfigPrtEMail.NumberCopies2 = rs("v19").Value
                    .udtConfigPrtEMail.NumberCopies3 = rs("v20").Value
                    .udtConfigPrtEMail.NumberCopies4 = rs("v21").Value
                    .udtConfigPrtEMail.NumberCopies5 = rs("v22").Value
                    ' v24 is the POS job id field. v25 to v35 that follow fill the split settings.
                    .udtPOSSetting.JobIdField = rs("v24").Value
                    .udtConfigSplitVchDet.EnableSplitActivityType = rs("v25").Value
                    .udtConfigSplitVchDet.EnableSplitAction = rs("v26").Value
                    .udtConfigSplitVchDet.EnableSplitBasis = rs("v27").Value
                    .udtConfigSplitVchDet.ItemGrpCode = rs("v28").Value
                    .udtConfigSplitVchDet.TaxCategoryCode = rs("v29").Value
                    .udtConfigSplitVchDet.FieldNo = rs("v30").Value
                    .udtConfigSplitVchDet.TargetVoucher = rs("v31").Value
                    .udtConfigSplitVchDet.TargetSeries = rs("v32").Value
                    .udtConfigSplitVchDet.EnableAccountRange = rs("v33").Value
                    .udtConfigSplitVchDet.AccountCode = rs("v34").Value
                    .udtConfigSplitVchDet.AccountGrpCode = rs("v35").Value
                    .SideWaysImageSpecify = rs("v36").Value
                    .ParaWindowType = rs("v37").Value
                    .udtConfigPrtSMS.PromptAftSave1 = rs("b1").Value
                    .udtConfigPrtSMS.PromptAftSave2 = rs("b2").Value
                    .udtConfigPrtSMS.PromptAftSave3 = rs("b3").Value
                    .udtConfigPrtSMS.PromptAftSave4 = rs("b4").Value
                    .udtConfigPrtSMS.PromptAftSave5 = rs("b5").Value
                    .udtConfigPrtSMS.ShowPrintOption1 = rs("b6").Value
                    .udtConfigPrtSMS.ShowPrintOption2 = rs("b7").Value
                    .udtConfigPrtSMS.ShowPrintOption3 = rs("b8").Value
                    .udtConfigPrtSMS.ShowPrintOption4 = rs("b9").Value
                    .udtConfigPrtSMS.ShowPrintOption5 = rs("b10").Value
                    .udtConfigPrtSMS.SpcDefNoofCopies1 = rs("b11").Value
                    .udtConfigPrtSMS.SpcDefNoofCopies2 = rs("b12").Value
                    .udtConfigPrtSMS.SpcDefNoofCopies3 = rs("b13").Value
                    .udtConfigPrtSMS.SpcDefNoofCopies4 = rs("b14").Value
                    .udtConfigPrtSMS.SpcDefNoofCopies5 = rs("b15").Value
                    .udtConfigPrtSMS.CanChangeCopies1 = rs("b16").Value
                    .udtConfigPrtSMS.CanChangeCopies2 = rs("b17").Value
                    .udtConfigPrtSMS.CanChangeCopies3 = rs("b18").Value
                    .udtConfigPrtSMS.CanChangeCopies4 = rs("b19").Value
                    .udtConfigPrtSMS.CanChangeCopies5 = rs("b20").Value
                    .udtConfigPrtEMail.PromptAftSave1 = rs("b21").Value
                    .udtConfigPrtEMail.PromptAftSave2 = rs("b22").Value
                    .udtConfigPrtEMail.PromptAftSave3 = rs("b23").Value
                    .udtConfigPrtEMail.PromptAftSave4 = rs("b24").Value
                    .udtConfigPrtEMail.PromptAftSave5 = rs("b25").Value
                    .udtConfigPrtEMail.ShowPrintOption1 = rs("b26").Value
                    .udtConfigPrtEMail.ShowPrintOption2 = rs("b27").Value
                    .udtConfigPrtEMail.ShowPrintOption3 = rs("b28").Value
                    .udtConfigPrtEMail.ShowPrintOption4 = rs("b29").Value
                    .udtConfigPrtEMail.ShowPrintOption5 = rs("b30").Value
                    .udtConfigPrtEMail.SpcDefNoofCopies1 = rs("b31").Value
                    .udtConfigPrtEMail.SpcDefNoofCopies2 = rs("b32").Value
                    .udtConfigPrtEMail.SpcDefNoofCopies3 = rs("b33").Value
                    .udtConfigPrtEMail.SpcDefNoofCopies4 = rs("b34").Value
                    .udtConfigPrtEMail.SpcDefNoofCopies5 = rs("b35").Value
                    .udtConfigPrtEMail.CanChangeCopies1 = rs("b36").Value
                    .udtConfigPrtEMail.CanChangeCopies2 = rs("b37").Value
                    .udtConfigPrtEMail.CanChangeCopies3 = rs("b38").Value
                    .udtConfigPrtEMail.CanChangeCopies4 = rs("b39").Value
                    .udtConfigPrtEMail.CanChangeCopies5 = rs("b40").Value
                    ' b41 is the only QC value in this table; the rest of the QC settings came
                    ' from SeriesConfig.
                    .udtConfigVchQCDet.EnableQCRemark = rs("b41").Value
                    .EnableElecPaymentMode = rs("B42").Value
                    .udtPOSSetting.BarcodeInCompGrid = rs("B43").Value
                    .udtPOSSetting.EnableBulkScanVch = rs("B44").Value
                    .udtPOSSetting.EnableScanMultiItem = rs("B45").Value
                    .udtPOSSetting.EnableQtyWithBarcode = rs("B46").Value
                    .udtPOSSetting.PickPendingRefTrackID = rs("B47").Value
                    .PromptCopyVoucherAfterSaving = rs("B48").Value
                    .PromptSchemeatPartyLevel = rs("B49").Value
                    .udtConfigSplitVchDet.EnableSplit = rs("B50").Value
                    .udtConfigSplitVchDet.PromptBeforeSplit = rs("B51").Value
                    .udtConfigSplitVchDet.DeleteSourceAfterSplit = rs("B52").Value
                    .udtConfigSplitVchDet.PromptBeforeDelete = rs("B53").Value
                    .udtConfigImageInfo.EnableLiveImage1 = rs("B54").Value
                    .udtConfigImageInfo.EnableLiveImage2 = rs("B55").Value
                    .udtConfigImageInfo.EnableLiveImage3 = rs("B56").Value
                    .udtMasterConfigAddFld.RepeatAddFieldInNextRow = rs("B57").Value
                    .udtConfigSplitVchDet.SplitValue = rs("T1").Value
                    .udtConfigImageInfo.LiveImage1_IPAdress = rs("T2").Value
                    .udtConfigImageInfo.LiveImage1_PortNo = rs("T3").Value
                    .udtConfigImageInfo.LiveImage1_UserName = rs("T4").Value
                    .udtConfigImageInfo.LiveImage1_Password = rs("T5").Value
                    .udtConfigImageInfo.LiveImage2_IPAdress = rs("T6").Value
                    .udtConfigImageInfo.LiveImage2_PortNo = rs("T7").Value
                    .udtConfigImageInfo.LiveImage2_UserName = rs("T8").Value
                    .udtConfigImageInfo.LiveImage2_Password = rs("T9").Value
                    .udtConfigImageInfo.LiveImage3_IPAdress = rs("T10").Value
                    .udtConfigImageInfo.LiveImage3_PortNo = rs("T11").Value
                    .udtConfigImageInfo.LiveImage3_UserName = rs("T12").Value
                    .udtConfigImageInfo.LiveImage3_Password = rs("T13").Value
                End With
            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        End If

        ' 101 optional-field slots, filled in the order the rows come; each row also repeats the
        ' series' count of optional fields (Master1 V14).
        ReDim ReturnVal.udtMasterOptionalFld(100)
        ' The subquery brings Master1 V14 into every row as NoOfOptFld. There is no ORDER BY, so
        ' the slots follow whatever order the database returns, and each slot carries its SrNo.
        rs = ReadRows("SELECT *, (SELECT V14 FROM Master1 WHERE Code = MasterOptional.MasterCode) AS NoOfOptFld FROM MasterOptional WHERE MasterCode = ?", SeriesCode)
        Try
            i = 0
            ' A failed query leaves rs as Nothing and the loop never runs. The array still has its
            ' 101 empty slots.
            Do While Not rs Is Nothing AndAlso Not rs.EOF
                ReturnVal.OptFld = rs("NoOfOptFld").Value
                ' A 102nd row would index past slot 100. The exception ends the loop, the first
                ' 101 rows stay loaded, and the error goes to the console.
                With ReturnVal.udtMasterOptionalFld(i)
                    .SrNo = rs("SrNo").Value
                    .Caption = rs("Caption").Value
                    .Type = rs("Type").Value
                    .Decimals = rs("Decimal").Value
                    .MaintainDatabase = rs("MaintainData").Value
                    .MasterTypecode = rs("MasterTypeCode").Value
                End With
                i = i + 1
                rs.MoveNext()
            Loop
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try

        ' Field kind 0 is the additional fields, 1 the description fields, 2 the fields of an
        ' account made from the voucher and 5 the bill sundries of the POS. Each list grows one slot
        ' ahead of its rows, as in the _ole form; the bill sundries have one slot even with no row.
        ReDim ReturnVal.udtPOSSetting.udtBSundry(0)
        ' Each kind runs its own query inside its own Try, so a failure in one kind leaves the
        ' other kinds loaded. i restarts at 0 for each kind.
        For Each AddDesType As Integer In New Integer() {0, 1, 2, 5}
            rs = ReadRows("SELECT * FROM MasterAddFldDesc WHERE AddDesType = ? AND MasterCode = ? ORDER BY SrNo", AddDesType, SeriesCode)
            Try
                i = 0
                Do While Not rs Is Nothing AndAlso Not rs.EOF
                    Select Case AddDesType
                        Case 0
                            ' After three rows, AFields has indexes 0 to 3 and slot 3 holds
                            ' defaults. With no rows this line never runs and the array stays as
                            ' it was.
                            ReDim Preserve ReturnVal.udtMasterConfigAddFld.AFields(i + 1)
                            With ReturnVal.udtMasterConfigAddFld.AFields(i)
                                .SrNo = rs("SrNo").Value
                                .Caption = rs("Caption").Value
                                .PickItemInfo = rs("PickItemInfo").Value
                                .CharSize = rs("ChrSize").Value
                                .AddDesType = rs("AddDesType").Value
                                ' Only kind 0 reads ValueThrough. Kind 1 reads the same other
                                ' columns without it.
                                .ValueThrough = rs("ValueThrough").Value
                            End With
                        Case 1
                            ReDim Preserve ReturnVal.udtMasterConfigDesFld.AFields(i + 1)
                            With ReturnVal.udtMasterConfigDesFld.AFields(i)
                                .SrNo = rs("SrNo").Value
                                .Caption = rs("Caption").Value
                                .PickItemInfo = rs("PickItemInfo").Value
                                .CharSize = rs("ChrSize").Value
                                .AddDesType = rs("AddDesType").Value
                            End With
                        Case 2
                            ReDim Preserve ReturnVal.udtMConfigAccCreationFld.AccCreationFields(i + 1)
                            ' Kind 2 reads NatureValue and MapWith in addition. Kind 5 reuses
                            ' these columns with other meanings.
                            With ReturnVal.udtMConfigAccCreationFld.AccCreationFields(i)
                                .SrNo = rs("SrNo").Value
                                .Caption = rs("Caption").Value
                                .NatureValue = rs("NatureValue").Value
                                .CharSize = rs("ChrSize").Value
                                .MapWith = rs("MapWith").Value
                            End With
                        Case 5
                            ' Here NatureValue holds the sundry's type, ChrSize its code and MapWith
                            ' what it is applied on.
                            ReDim Preserve ReturnVal.udtPOSSetting.udtBSundry(i + 1)
                            With ReturnVal.udtPOSSetting.udtBSundry(i)
                                .SrNo = rs("SrNo").Value
                                .BSType = rs("NatureValue").Value
                                .BSCode = rs("ChrSize").Value
                                .BSAppliedOn = rs("MapWith").Value
                            End With
                    End Select
                    i = i + 1
                    rs.MoveNext()
                Loop
            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        Next

        ' Sideways grid 0 shows the previous bills, 1 the party and 2 the item; Particular names
        ' the field a row shows.
        For Each SideWayType As Integer In New Integer() {0, 1, 2}
            ' Unlike MasterAddFldDesc, this query has no ORDER BY, so the slots follow the
            ' database's order and each one carries the SrNo of its row.
            rs = ReadRows("SELECT * FROM SeriesSideWays WHERE SideWayType = ? AND Code = ?", SideWayType, SeriesCode)
            Try
                i = 0
                Do While Not rs Is Nothing AndAlso Not rs.EOF
                    Select Case SideWayType
                        Case 0
                            ' The array grows one slot ahead of its rows, as the lists above do.
                            ' Nothing earlier in the method sizes these arrays.
                            ReDim Preserve ReturnVal.udtSideWaysPrvBilldetails(i + 1)
                            ReturnVal.udtSideWaysPrvBilldetails(i).Srno = rs("SrNo").Value
                            ReturnVal.udtSideWaysPrvBilldetails(i).Caption = rs("Caption").Value
                            ReturnVal.udtSideWaysPrvBilldetails(i).FeildTagNameID = rs("Particular").Value
                        Case 1
                            ReDim Preserve ReturnVal.udtSideWaysGridPartydetails(i + 1)
                            ReturnVal.udtSideWaysGridPartydetails(i).Srno = rs("SrNo").Value
                            ReturnVal.udtSideWaysGridPartydetails(i).Caption = rs("Caption").Value
                            ReturnVal.udtSideWaysGridPartydetails(i).FeildTagNameID = rs("Particular").Value
                        Case 2
                            ReDim Preserve ReturnVal.udtSideWaysGridItemdetails(i + 1)
                            ReturnVal.udtSideWaysGridItemdetails(i).Srno = rs("SrNo").Value
                            ReturnVal.udtSideWaysGridItemdetails(i).Caption = rs("Caption").Value
                            ReturnVal.udtSideWaysGridItemdetails(i).FeildTagNameID = rs("Particular").Value
                    End Select
                    i = i + 1
                    rs.MoveNext()
                Loop
            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        Next
        ' The method returns after every part has been tried, whether or not any of them failed. A
        ' caller cannot tell a failed read from a stored default value.
        Return ReturnVal
    End Function

    ''' <summary>
    ''' The parameters of an item group from its ParameterConfig row (-1 gives the company's own);
    ''' a group with no row gives no parameters.
    ''' </summary>
    Public Function LoadConfigParameter(ByVal ItemGrpCode As Long) As udtInvParameterSetting
        Dim ReturnVal As New udtInvParameterSetting
        ' Only the first row for the group is read.
        Dim rs As ADODB.Recordset = ReadRows("SELECT * FROM ParameterConfig WHERE ItemGrpCode = ?", ItemGrpCode)
        ' With no row, every caption is Nothing and SrNo is 0.
        If rs Is Nothing OrElse rs.EOF Then Return ReturnVal
        Try
            With ReturnVal
                ' NumberOfParameter goes into SrNo. All twelve captions are read whatever that
                ' count is, so captions beyond it still come through.
                .SrNo = rs("NumberOfParameter").Value
                .ParaCaption1 = rs("P1").Value
                .ParaCaption2 = rs("P2").Value
                .ParaCaption3 = rs("P3").Value
                .ParaCaption4 = rs("P4").Value
                .ParaCaption5 = rs("P5").Value
                .ParaCaption6 = rs("P6").Value
                .ParaCaption7 = rs("P7").Value
                .ParaCaption8 = rs("P8").Value
                .ParaCaption9 = rs("P9").Value
                .ParaCaption10 = rs("P10").Value
                .ParaCaption11 = rs("P11").Value
                .ParaCaption12 = rs("P12").Value
            End With
        Catch ex As Exception
            ' A null caption throws and ends the block. Captions before it keep their values and
            ' the later ones stay Nothing.
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' The accounts settings, Configuration2 row 1/1: B38 keeps every account bill by bill; V7 is
    ''' the number of salesmen on a voucher, V8 and V9 the captions of the first two, and T4, T6 and
    ''' T8 the level each one's commission applies at (T3, T5 and T7 are their captions).
    ''' </summary>
    Public Function LoadConfigAccount() As udtAccountConfiguration
        Dim ReturnVal As New udtAccountConfiguration
        ' ConfigRow gives Nothing both for a missing row and for a failed query. Either way the
        ' caller gets a structure of defaults.
        Dim rs As ADODB.Recordset = ConfigRow(1, 1)
        If rs Is Nothing Then Return ReturnVal
        Try
            With ReturnVal
                ' Only these seven values are read from row 1/1. Every other field keeps its
                ' default.
                .udtAccountBillByBillConfigDet.MaintainNonPartyAccBillByBill = rs("B38").Value
                .udtAccountSalesManConfigDet.NumberOfSaleman = rs("V7").Value
                .udtAccountSalesManConfigDet.SalesManCaption1 = rs("V8").Value
                .udtAccountSalesManConfigDet.SalesManCaption2 = rs("V9").Value
                .udtAccountSalesManConfigDet.CommissionApp1 = rs("T4").Value
                .udtAccountSalesManConfigDet.CommissionApp2 = rs("T6").Value
                .udtAccountSalesManConfigDet.CommissionApp3 = rs("T8").Value
            End With
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' The currency of the company record (CompanyInfo on the company file): its symbol, and from
    ''' its currency format, a number pattern such as ##,##,##0.00, the currency decimal places (the
    ''' digits after the point) and the grouping: Indian where the pattern groups digits in twos,
    ''' British where it groups them otherwise.
    ''' </summary>
    Public Function LoadConfigDefaultInfo() As udtDefaultInfoConfiguration
        Dim ReturnVal As New udtDefaultInfoConfiguration
        ' Unlike the other loaders, this one has no Try, so an exception thrown by these lines
        ' reaches the caller. Only the first CompanyInfo row is used.
        Dim rs As ADODB.Recordset = AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT CurrSymbol, CurrFormat FROM CompanyInfo", 0)
        If rs Is Nothing OrElse rs.EOF Then Return ReturnVal
        ' Appending "" makes each column value a string before it is stored or searched.
        ReturnVal.CurrencySymbol = rs("CurrSymbol").Value & ""
        Dim CurrFormat As String = rs("CurrFormat").Value & ""
        ' For ##,##,##0.00 the point is at position 10 and Mid from 11 gives 00, so the value is
        ' 2. #,##0. gives 0, and a format with no point leaves the value at 0.
        If InStr(CurrFormat, ".") > 0 Then ReturnVal.CurrencyDecimalPlace = Len(Mid(CurrFormat, InStr(CurrFormat, ".") + 1))
        ' And evaluates both tests. #,##0.00 has a comma but no ,##, so British is set. In
        ' ##,##,##0.00 the ,##, at position 3 keeps the default, and a format with no comma keeps
        ' it too.
        If InStr(CurrFormat, ",") > 0 And InStr(CurrFormat, ",##,") = 0 Then ReturnVal.FormatCurrency = NumberToWords.CurrencyFormatBritish
        Return ReturnVal
    End Function

    ''' <summary>GST, cess and additional cess as the company record switches them on.</summary>
    Public Function LoadConfigGSTInfo() As udtGSTInfoConfiguration
        Dim ReturnVal As New udtGSTInfoConfiguration
        ' Only the first CompanyInfo row is used.
        Dim rs As ADODB.Recordset = AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT EnableGST, EnableCess, EnableACess FROM CompanyInfo", 0)
        If rs Is Nothing OrElse rs.EOF Then Return ReturnVal
        Try
            ' Each column is converted to Boolean. A null throws, which is caught below: switches
            ' set before it keep their values and later ones stay False.
            ReturnVal.EnableGST = rs("EnableGST").Value
            ReturnVal.EnableCess = rs("EnableCess").Value
            ReturnVal.EnableAddCess = rs("EnableACess").Value
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' The inventory settings. Configuration2 row 6/6: V1 the stock valuation method, V7, V10, V11
    ''' and V8 the decimals of main, alternate and sub quantity and of item prices, V25 and V26 the
    ''' number of parameters and of parameter sale prices, B57 and B58 the alternate and sub unit,
    ''' B34 date-wise item prices, B38 stock only up to the voucher date, B60 the party-item price
    ''' list. Row 6/5: B63, B62 and B72 the MRP, sale prices and lot number of a parameter line, B85,
    ''' B82 and B83 the MRP, manufacturing and expiry date of a batch. Row 6/3: B9 the tracking
    ''' number. The parameter captions are the company's own (ParameterConfig -1).
    ''' </summary>
    Public Function LoadConfigInventory() As udtInventoryConfiguration
        Dim ReturnVal As New udtInventoryConfiguration
        ' Three Configuration2 rows are read one after another, each with its own test and Try. A
        ' missing or bad row affects only the fields it carries.
        Dim rs As ADODB.Recordset

        rs = ConfigRow(6, 6)
        If Not rs Is Nothing Then
            Try
                With ReturnVal
                    .StkValueMethod = rs("V1").Value
                    .QtyDecimal = rs("V7").Value
                    .ItemPriceDecimal = rs("V8").Value
                    .AltQtyDecimal = rs("V10").Value
                    .SubUnitDecimal = rs("V11").Value
                    .udtInvParameterDet.NumberofParameter = rs("V25").Value
                    .udtInvParameterDet.NumberofPriceFld = rs("V26").Value
                    .AltUnit = rs("B57").Value
                    .SubUnit = rs("B58").Value
                    .EnableDateWiseItemPricing = rs("B34").Value
                    .ShowInvBalTillVchDate = rs("B38").Value
                    .udtInvPriceModeConfigDet.SalePriceMode_PartyItemWise = rs("B60").Value
                End With
            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        End If

        rs = ConfigRow(6, 5)
        If Not rs Is Nothing Then
            Try
                With ReturnVal
                    .udtInvParameterDet.MaintainMRP = rs("B63").Value
                    .udtInvParameterDet.MaintainSalesPrice = rs("B62").Value
                    .udtInvParameterDet.MaintainLotNumber = rs("B72").Value
                    .udtInvBatchDet.MaintainMRP = rs("B85").Value
                    .udtInvBatchDet.MaintainManuFacturingDate = rs("B82").Value
                    .udtInvBatchDet.MaintainExpDate = rs("B83").Value
                End With
            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        End If

        rs = ConfigRow(6, 3)
        If Not rs Is Nothing Then
            Try
                ReturnVal.udtInvParameterDet.MaintainTrackingNo = rs("B9").Value
            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        End If

        ' This runs last and assigns the whole structure, so the parameter captions come from
        ' ParameterConfig -1 even when all three Configuration2 rows were missing.
        ReturnVal.udtInvParameterDet.udtInvParameterSettingDet = LoadConfigParameter(-1)
        Return ReturnVal
    End Function

    ''' <summary>Lines on a printed page, Configuration2 row 9/9: V2 upright, V3 sideways.</summary>
    Public Function LoadConfigHardware() As udtHardwareConfig
        Dim ReturnVal As New udtHardwareConfig
        Dim rs As ADODB.Recordset = ConfigRow(9, 9)
        If rs Is Nothing Then Return ReturnVal
        Try
            ' A null V2 throws before V3 is read, which leaves both values at 0.
            ReturnVal.LinesPerPage_Normal = rs("V2").Value
            ReturnVal.LinesPerPage_Landscape = rs("V3").Value
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        Return ReturnVal
    End Function
End Class
