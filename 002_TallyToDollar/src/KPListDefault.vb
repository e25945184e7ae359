''' <summary>
''' Implements a text box with a drop-down list box that opens beneath it, so the user picks an
''' entry by typing its first letters or by using the arrow keys, and the chosen entry is copied
''' into the text box. Gaining focus grows the control to the list height (never below 81). Losing
''' focus, or pressing Enter or Tab, shrinks it back to 27 and writes the selected list text into
''' the text box. Keystrokes pass through KeyDown (arrow navigation and focus moves), KeyPress
''' (Enter handling, locking and prefix matching) and KeyUp (re-syncing the selection with the
''' text). External flags such as EnterKey_GridList, EnterKey_ValidateSendKey and EnterKey_NotValid
''' coordinate the Enter and Tab handling with the host, which hears about text box activity through
''' the Text_* events.
''' </summary>
Public Class KPListDefault

    ''' <summary>
    ''' Each Text_* event passes the inner text box as sender. Text_GotFocus fires before the
    ''' control recolours itself, Text_LostFocus fires after the selection has been written into the
    ''' text, Text_Validate fires only on Enter, and Text_KeyDown fires after the arrow keys have
    ''' been handled, so handlers see the updated selection.
    ''' </summary>
    Public Event Text_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event Text_Change(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Text_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Text_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Text_Validate(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' When True, typed text is restricted to prefixes of list entries. Non-matching characters are
    ''' blanked in KeyPress, KeyUp re-selects the matching entry, Up and Down copy the entry into
    ''' the text, and Tab or Enter in KeyUp replace the text with the selection. When False, free
    ''' text is kept and only the highlight follows it.
    ''' </summary>
    Public LoadListOnly As Boolean = True
    Dim myListLoadType As ListLoadType
    ''' <summary>
    ''' Backing field for TextListDefLocke. It starts as LockFalse, the first member of
    ''' TextListDefLock (value 0), so a new control accepts typing until it is locked.
    ''' </summary>
    Dim myTextListLocked3 As TextListDefLock
    ''' <summary>
    ''' Requested height of the whole control while the list is open. GotFocus and KeyPress apply it
    ''' with a floor of 81, and Resize then sizes the list box to the control height minus 28, so
    ''' the default of 114 leaves 86 for the list.
    ''' </summary>
    Dim ListHeight As Integer = 114

    ''' <summary>
    ''' No member has an explicit value, so each one is numbered from 0 in declaration order, and
    ''' the blank lines between groups do not affect the count. Inserting or removing a member
    ''' shifts the numeric value of every later member, which matters anywhere these values are
    ''' stored or compared as numbers.
    ''' </summary>
    Enum ListLoadType
        AccCategory
        AccCategory1
        AccCategory2
        AccDealerType
        AccGrpCategory
        Account
        ModAccount
        AccountDepr
        AccountGrp
        AccountingVchPartyList
        AccountSalePurchase
        AccountSalePurGrp
        AccountSearchKey
        AccountSundryDrCr
        AccUdrStkGrp
        AccWOStkGrp
        AllSeries
        BankCashAcc
        BankCashVchAcc
        Bin
        BinAllocateMC
        BinMC_WithCurrStk
        BinMC_WithCurrStkEmpty
        BlendMaster
        BOM
        BSundry
        BSundry_CostOfProd
        TargetAccGrp
        BudgetAccGrp
        City
        Contact
        ContactGrp
        ContactSearchKey
        CostofProduction
        Country
        CountryCompany
        CostCenter
        CostCenterGrp
        Currency
        Currency_BaseHide
        CurrencyConversion
        DealerType
        Department
        DiscountStruct
        F4Trasport_GRNo
        F4Trasport_Pin
        F4Trasport_Station
        F4Trasport_Vechileno
        Item
        ModItem
        ItemBundle
        ItemPacking
        ItemWithoutPacking
        ItemCategory1
        ItemCategory2
        ItemCategoryBoth
        ItemDiscount
        ItemGrp
        ItemGrpCategory
        ItemMarkup
        MarkupStruct
        MC
        MC_WithCurrStk
        MCGrp
        MiscBankAccount
        Parameter1
        Parameter2
        Parameter3
        Parameter4
        Parameter5
        PortCodeMaster
        ProcessMaster
        ProcessCategory
        ProcessBOM
        Purc_Type
        Purc_Type_All
        ReCreateList
        RefGrp
        RepAccountGrp
        RevenueGrpAcc
        Sale_Type
        Sale_Type_All
        SalesMan
        SalesMan1
        SalesMan2
        SalesMan3
        SerialStructureName
        BatchStructureName
        Series
        State
        StateCompany
        TaxCategory
        TDS_TCS
        TDSDutiesTaxesAccount
        TradeType
        Transport
        Unit
        UnitCover
        UnitGST
        UserNames
        Worker
        WorkerGroup
        Machine
        VchSeriesGroup
        VchBOMProcessList

        PrintFormatPurchase
        PrintFormatStockTransfer
        PrintFormatProduction
        PrintFormatSale
        PrintFormatPurchaseReturn
        PrintFormatSaleReturn
        PrintFormatMaterialReceipt
        PrintFormatUnassemble
        PrintFormatStaockJournal
        PrintFormatMaterialIssue
        PrintFormatSaleOrder
        PrintFormatPurchaseOrder
        PrintFormatReceipt
        PrintFormatDrNote
        PrintFormatCrNote
        PrintFormatPurchaseQuotation
        PrintFormatGatePassIN
        PrintFormatIndent
        PrintFormatPurchaseRequisition
        PrintFormatPackingList
        PrintFormatPStk_Verification
        PrintFormatContra
        PrintFormatJOURNAL
        PrintFormatPayment
        PrintFormatSaleQuotation
        PrintFormatGatePassOut
        PrintFormatWorkOrder
        PrintFormatQCMaterialIn
        PrintFormatQCMaterialOut
        PrintFormatOpenSalesOrder
        PrintFormatOpenPurchaseOrder

        PrintFormatPurchaseAcc
        PrintFormatStockTransferAcc
        PrintFormatProductionAcc
        PrintFormatSaleAcc
        PrintFormatPurchaseReturnAcc
        PrintFormatSaleReturnAcc
        PrintFormatMaterialReceiptAcc
        PrintFormatUnassembleAcc
        PrintFormatStaockJournalAcc
        PrintFormatMaterialIssueAcc
        PrintFormatSaleOrderAcc
        PrintFormatPurchaseOrderAcc
        PrintFormatReceiptAcc
        PrintFormatDrNoteAcc
        PrintFormatCrNoteAcc
        PrintFormatPurchaseQuotationAcc
        PrintFormatGatePassINAcc
        PrintFormatIndentAcc
        PrintFormatPurchaseRequisitionAcc
        PrintFormatPackingListAcc
        PrintFormatPStk_VerificationAcc
        PrintFormatContraAcc
        PrintFormatJOURNALAcc
        PrintFormatPaymentAcc
        PrintFormatSaleQuotationAcc
        PrintFormatGatePassOutAcc
        PrintFormatWorkOrderAcc
        PrintFormatQCMaterialInAcc
        PrintFormatQCMaterialOutAcc
        PrintFormatOpenSalesOrderAcc
        PrintFormatOpenPurchaseOrderAcc
        F4Description_1
        F4Description_2
        F4Description_3
        F4Description_4
        F4Description_5
        F4Description_6
        F4Description_7
        F4Description_8
        F4Description_9
        F4Description_10
        F4Description_11
        F4Description_12
        F4Description_13
        F4Description_14
        F4Description_15
        F4Description_16
        F4Description_17
        F4Description_18
        F4Description_19
        F4Description_20
        F4AddFeild_1
        F4AddFeild_2
        F4AddFeild_3
        Sale_OF1
        Sale_OF2
        Sale_OF3
        Sale_OF4
        Sale_OF5
        Sale_OF6
        Sale_OF7
        Sale_OF8
        Sale_OF9
        Sale_OF10
        Sale_OF11
        Sale_OF12
        Sale_OF13
        Sale_OF14
        Sale_OF15
        Sale_OF16
        Sale_OF17
        Sale_OF18
        Sale_OF19
        Sale_OF20
        Purchase_OF1
        Purchase_OF2
        Purchase_OF3
        Purchase_OF4
        Purchase_OF5
        Purchase_OF6
        Purchase_OF7
        Purchase_OF8
        Purchase_OF9
        Purchase_OF10
        Purchase_OF11
        Purchase_OF12
        Purchase_OF13
        Purchase_OF14
        Purchase_OF15
        Purchase_OF16
        Purchase_OF17
        Purchase_OF18
        Purchase_OF19
        Purchase_OF20
        Purchase_Return_OF1
        Purchase_Return_OF2
        Purchase_Return_OF3
        Purchase_Return_OF4
        Purchase_Return_OF5
        Purchase_Return_OF6
        Purchase_Return_OF7
        Purchase_Return_OF8
        Purchase_Return_OF9
        Purchase_Return_OF10
        Purchase_Return_OF11
        Purchase_Return_OF12
        Purchase_Return_OF13
        Purchase_Return_OF14
        Purchase_Return_OF15
        Purchase_Return_OF16
        Purchase_Return_OF17
        Purchase_Return_OF18
        Purchase_Return_OF19
        Purchase_Return_OF20
        Sale_Return_OF1
        Sale_Return_OF2
        Sale_Return_OF3
        Sale_Return_OF4
        Sale_Return_OF5
        Sale_Return_OF6
        Sale_Return_OF7
        Sale_Return_OF8
        Sale_Return_OF9
        Sale_Return_OF10
        Sale_Return_OF11
        Sale_Return_OF12
        Sale_Return_OF13
        Sale_Return_OF14
        Sale_Return_OF15
        Sale_Return_OF16
        Sale_Return_OF17
        Sale_Return_OF18
        Sale_Return_OF19
        Sale_Return_OF20
        Receipt_OF1
        Receipt_OF2
        Receipt_OF3
        Receipt_OF4
        Receipt_OF5
        Receipt_OF6
        Receipt_OF7
        Receipt_OF8
        Receipt_OF9
        Receipt_OF10
        Receipt_OF11
        Receipt_OF12
        Receipt_OF13
        Receipt_OF14
        Receipt_OF15
        Receipt_OF16
        Receipt_OF17
        Receipt_OF18
        Receipt_OF19
        Receipt_OF20
        Acc_Contact1
        Acc_Contact2
        Acc_Contact3
        Acc_Contact4
        Acc_Contact5
        Acc_Contact6
        Acc_Contact7
        Acc_Contact8
        Acc_Contact9
        Acc_Contact10
        Acc_Contact11
        Acc_Contact12
        Acc_Contact13
        Acc_Contact14
        Acc_Contact15
        Acc_Contact16
        Acc_Contact17
        Acc_Contact18
        Acc_Contact19
        Acc_Contact20
        Acc_OF1
        Acc_OF2
        Acc_OF3
        Acc_OF4
        Acc_OF5
        Acc_OF6
        Acc_OF7
        Acc_OF8
        Acc_OF9
        Acc_OF10
        Acc_OF11
        Acc_OF12
        Acc_OF13
        Acc_OF14
        Acc_OF15
        Acc_OF16
        Acc_OF17
        Acc_OF18
        Acc_OF19
        Acc_OF20
        Itm_OF1
        Itm_OF2
        Itm_OF3
        Itm_OF4
        Itm_OF5
        Itm_OF6
        Itm_OF7
        Itm_OF8
        Itm_OF9
        Itm_OF10
        Itm_OF11
        Itm_OF12
        Itm_OF13
        Itm_OF14
        Itm_OF15
        Itm_OF16
        Itm_OF17
        Itm_OF18
        Itm_OF19
        Itm_OF20
        MC_OF1
        MC_OF2
        MC_OF3
        MC_OF4
        MC_OF5
        MC_OF6
        MC_OF7
        MC_OF8
        MC_OF9
        MC_OF10
        MC_OF11
        MC_OF12
        MC_OF13
        MC_OF14
        MC_OF15
        MC_OF16
        MC_OF17
        MC_OF18
        MC_OF19
        MC_OF20
        Contact_OF1
        Contact_OF2
        Contact_OF3
        Contact_OF4
        Contact_OF5
        Contact_OF6
        Contact_OF7
        Contact_OF8
        Contact_OF9
        Contact_OF10
        Contact_OF11
        Contact_OF12
        Contact_OF13
        Contact_OF14
        Contact_OF15
        Contact_OF16
        Contact_OF17
        Contact_OF18
        Contact_OF19
        Contact_OF20
        Payment_OF1
        Payment_OF2
        Payment_OF3
        Payment_OF4
        Payment_OF5
        Payment_OF6
        Payment_OF7
        Payment_OF8
        Payment_OF9
        Payment_OF10
        Payment_OF11
        Payment_OF12
        Payment_OF13
        Payment_OF14
        Payment_OF15
        Payment_OF16
        Payment_OF17
        Payment_OF18
        Payment_OF19
        Payment_OF20
        Journal_OF1
        Journal_OF2
        Journal_OF3
        Journal_OF4
        Journal_OF5
        Journal_OF6
        Journal_OF7
        Journal_OF8
        Journal_OF9
        Journal_OF10
        Journal_OF11
        Journal_OF12
        Journal_OF13
        Journal_OF14
        Journal_OF15
        Journal_OF16
        Journal_OF17
        Journal_OF18
        Journal_OF19
        Journal_OF20
        Contra_OF1
        Contra_OF2
        Contra_OF3
        Contra_OF4
        Contra_OF5
        Contra_OF6
        Contra_OF7
        Contra_OF8
        Contra_OF9
        Contra_OF10
        Contra_OF11
        Contra_OF12
        Contra_OF13
        Contra_OF14
        Contra_OF15
        Contra_OF16
        Contra_OF17
        Contra_OF18
        Contra_OF19
        Contra_OF20
        Cr_Note_OF1
        Cr_Note_OF2
        Cr_Note_OF3
        Cr_Note_OF4
        Cr_Note_OF5
        Cr_Note_OF6
        Cr_Note_OF7
        Cr_Note_OF8
        Cr_Note_OF9
        Cr_Note_OF10
        Cr_Note_OF11
        Cr_Note_OF12
        Cr_Note_OF13
        Cr_Note_OF14
        Cr_Note_OF15
        Cr_Note_OF16
        Cr_Note_OF17
        Cr_Note_OF18
        Cr_Note_OF19
        Cr_Note_OF20
        Dr_Note_OF1
        Dr_Note_OF2
        Dr_Note_OF3
        Dr_Note_OF4
        Dr_Note_OF5
        Dr_Note_OF6
        Dr_Note_OF7
        Dr_Note_OF8
        Dr_Note_OF9
        Dr_Note_OF10
        Dr_Note_OF11
        Dr_Note_OF12
        Dr_Note_OF13
        Dr_Note_OF14
        Dr_Note_OF15
        Dr_Note_OF16
        Dr_Note_OF17
        Dr_Note_OF18
        Dr_Note_OF19
        Dr_Note_OF20
        Material_Receipt_OF1
        Material_Receipt_OF2
        Material_Receipt_OF3
        Material_Receipt_OF4
        Material_Receipt_OF5
        Material_Receipt_OF6
        Material_Receipt_OF7
        Material_Receipt_OF8
        Material_Receipt_OF9
        Material_Receipt_OF10
        Material_Receipt_OF11
        Material_Receipt_OF12
        Material_Receipt_OF13
        Material_Receipt_OF14
        Material_Receipt_OF15
        Material_Receipt_OF16
        Material_Receipt_OF17
        Material_Receipt_OF18
        Material_Receipt_OF19
        Material_Receipt_OF20
        Material_Issue_OF1
        Material_Issue_OF2
        Material_Issue_OF3
        Material_Issue_OF4
        Material_Issue_OF5
        Material_Issue_OF6
        Material_Issue_OF7
        Material_Issue_OF8
        Material_Issue_OF9
        Material_Issue_OF10
        Material_Issue_OF11
        Material_Issue_OF12
        Material_Issue_OF13
        Material_Issue_OF14
        Material_Issue_OF15
        Material_Issue_OF16
        Material_Issue_OF17
        Material_Issue_OF18
        Material_Issue_OF19
        Material_Issue_OF20
        Sale_Order_OF1
        Sale_Order_OF2
        Sale_Order_OF3
        Sale_Order_OF4
        Sale_Order_OF5
        Sale_Order_OF6
        Sale_Order_OF7
        Sale_Order_OF8
        Sale_Order_OF9
        Sale_Order_OF10
        Sale_Order_OF11
        Sale_Order_OF12
        Sale_Order_OF13
        Sale_Order_OF14
        Sale_Order_OF15
        Sale_Order_OF16
        Sale_Order_OF17
        Sale_Order_OF18
        Sale_Order_OF19
        Sale_Order_OF20
        Open_Sale_Order_OF1
        Open_Sale_Order_OF2
        Open_Sale_Order_OF3
        Open_Sale_Order_OF4
        Open_Sale_Order_OF5
        Open_Sale_Order_OF6
        Open_Sale_Order_OF7
        Open_Sale_Order_OF8
        Open_Sale_Order_OF9
        Open_Sale_Order_OF10
        Open_Sale_Order_OF11
        Open_Sale_Order_OF12
        Open_Sale_Order_OF13
        Open_Sale_Order_OF14
        Open_Sale_Order_OF15
        Open_Sale_Order_OF16
        Open_Sale_Order_OF17
        Open_Sale_Order_OF18
        Open_Sale_Order_OF19
        Open_Sale_Order_OF20
        Purchase_Order_OF1
        Purchase_Order_OF2
        Purchase_Order_OF3
        Purchase_Order_OF4
        Purchase_Order_OF5
        Purchase_Order_OF6
        Purchase_Order_OF7
        Purchase_Order_OF8
        Purchase_Order_OF9
        Purchase_Order_OF10
        Purchase_Order_OF11
        Purchase_Order_OF12
        Purchase_Order_OF13
        Purchase_Order_OF14
        Purchase_Order_OF15
        Purchase_Order_OF16
        Purchase_Order_OF17
        Purchase_Order_OF18
        Purchase_Order_OF19
        Purchase_Order_OF20
        Open_Purchase_Order_OF1
        Open_Purchase_Order_OF2
        Open_Purchase_Order_OF3
        Open_Purchase_Order_OF4
        Open_Purchase_Order_OF5
        Open_Purchase_Order_OF6
        Open_Purchase_Order_OF7
        Open_Purchase_Order_OF8
        Open_Purchase_Order_OF9
        Open_Purchase_Order_OF10
        Open_Purchase_Order_OF11
        Open_Purchase_Order_OF12
        Open_Purchase_Order_OF13
        Open_Purchase_Order_OF14
        Open_Purchase_Order_OF15
        Open_Purchase_Order_OF16
        Open_Purchase_Order_OF17
        Open_Purchase_Order_OF18
        Open_Purchase_Order_OF19
        Open_Purchase_Order_OF20
        Stock_Journal_OF1
        Stock_Journal_OF2
        Stock_Journal_OF3
        Stock_Journal_OF4
        Stock_Journal_OF5
        Stock_Journal_OF6
        Stock_Journal_OF7
        Stock_Journal_OF8
        Stock_Journal_OF9
        Stock_Journal_OF10
        Stock_Journal_OF11
        Stock_Journal_OF12
        Stock_Journal_OF13
        Stock_Journal_OF14
        Stock_Journal_OF15
        Stock_Journal_OF16
        Stock_Journal_OF17
        Stock_Journal_OF18
        Stock_Journal_OF19
        Stock_Journal_OF20
        Stock_Transfer_OF1
        Stock_Transfer_OF2
        Stock_Transfer_OF3
        Stock_Transfer_OF4
        Stock_Transfer_OF5
        Stock_Transfer_OF6
        Stock_Transfer_OF7
        Stock_Transfer_OF8
        Stock_Transfer_OF9
        Stock_Transfer_OF10
        Stock_Transfer_OF11
        Stock_Transfer_OF12
        Stock_Transfer_OF13
        Stock_Transfer_OF14
        Stock_Transfer_OF15
        Stock_Transfer_OF16
        Stock_Transfer_OF17
        Stock_Transfer_OF18
        Stock_Transfer_OF19
        Stock_Transfer_OF20
        Sale_Quotation_OF1
        Sale_Quotation_OF2
        Sale_Quotation_OF3
        Sale_Quotation_OF4
        Sale_Quotation_OF5
        Sale_Quotation_OF6
        Sale_Quotation_OF7
        Sale_Quotation_OF8
        Sale_Quotation_OF9
        Sale_Quotation_OF10
        Sale_Quotation_OF11
        Sale_Quotation_OF12
        Sale_Quotation_OF13
        Sale_Quotation_OF14
        Sale_Quotation_OF15
        Sale_Quotation_OF16
        Sale_Quotation_OF17
        Sale_Quotation_OF18
        Sale_Quotation_OF19
        Sale_Quotation_OF20
        Purchase_Quotation_OF1
        Purchase_Quotation_OF2
        Purchase_Quotation_OF3
        Purchase_Quotation_OF4
        Purchase_Quotation_OF5
        Purchase_Quotation_OF6
        Purchase_Quotation_OF7
        Purchase_Quotation_OF8
        Purchase_Quotation_OF9
        Purchase_Quotation_OF10
        Purchase_Quotation_OF11
        Purchase_Quotation_OF12
        Purchase_Quotation_OF13
        Purchase_Quotation_OF14
        Purchase_Quotation_OF15
        Purchase_Quotation_OF16
        Purchase_Quotation_OF17
        Purchase_Quotation_OF18
        Purchase_Quotation_OF19
        Purchase_Quotation_OF20
        Work_Order_OF1
        Work_Order_OF2
        Work_Order_OF3
        Work_Order_OF4
        Work_Order_OF5
        Work_Order_OF6
        Work_Order_OF7
        Work_Order_OF8
        Work_Order_OF9
        Work_Order_OF10
        Work_Order_OF11
        Work_Order_OF12
        Work_Order_OF13
        Work_Order_OF14
        Work_Order_OF15
        Work_Order_OF16
        Work_Order_OF17
        Work_Order_OF18
        Work_Order_OF19
        Work_Order_OF20
        Unassemble_OF1
        Unassemble_OF2
        Unassemble_OF3
        Unassemble_OF4
        Unassemble_OF5
        Unassemble_OF6
        Unassemble_OF7
        Unassemble_OF8
        Unassemble_OF9
        Unassemble_OF10
        Unassemble_OF11
        Unassemble_OF12
        Unassemble_OF13
        Unassemble_OF14
        Unassemble_OF15
        Unassemble_OF16
        Unassemble_OF17
        Unassemble_OF18
        Unassemble_OF19
        Unassemble_OF20
        Gate_Pass_Out_OF1
        Gate_Pass_Out_OF2
        Gate_Pass_Out_OF3
        Gate_Pass_Out_OF4
        Gate_Pass_Out_OF5
        Gate_Pass_Out_OF6
        Gate_Pass_Out_OF7
        Gate_Pass_Out_OF8
        Gate_Pass_Out_OF9
        Gate_Pass_Out_OF10
        Gate_Pass_Out_OF11
        Gate_Pass_Out_OF12
        Gate_Pass_Out_OF13
        Gate_Pass_Out_OF14
        Gate_Pass_Out_OF15
        Gate_Pass_Out_OF16
        Gate_Pass_Out_OF17
        Gate_Pass_Out_OF18
        Gate_Pass_Out_OF19
        Gate_Pass_Out_OF20
        Gate_Pass_In_OF1
        Gate_Pass_In_OF2
        Gate_Pass_In_OF3
        Gate_Pass_In_OF4
        Gate_Pass_In_OF5
        Gate_Pass_In_OF6
        Gate_Pass_In_OF7
        Gate_Pass_In_OF8
        Gate_Pass_In_OF9
        Gate_Pass_In_OF10
        Gate_Pass_In_OF11
        Gate_Pass_In_OF12
        Gate_Pass_In_OF13
        Gate_Pass_In_OF14
        Gate_Pass_In_OF15
        Gate_Pass_In_OF16
        Gate_Pass_In_OF17
        Gate_Pass_In_OF18
        Gate_Pass_In_OF19
        Gate_Pass_In_OF20
        QC_Material_In_OF1
        QC_Material_In_OF2
        QC_Material_In_OF3
        QC_Material_In_OF4
        QC_Material_In_OF5
        QC_Material_In_OF6
        QC_Material_In_OF7
        QC_Material_In_OF8
        QC_Material_In_OF9
        QC_Material_In_OF10
        QC_Material_In_OF11
        QC_Material_In_OF12
        QC_Material_In_OF13
        QC_Material_In_OF14
        QC_Material_In_OF15
        QC_Material_In_OF16
        QC_Material_In_OF17
        QC_Material_In_OF18
        QC_Material_In_OF19
        QC_Material_In_OF20
        QC_Material_Out_OF1
        QC_Material_Out_OF2
        QC_Material_Out_OF3
        QC_Material_Out_OF4
        QC_Material_Out_OF5
        QC_Material_Out_OF6
        QC_Material_Out_OF7
        QC_Material_Out_OF8
        QC_Material_Out_OF9
        QC_Material_Out_OF10
        QC_Material_Out_OF11
        QC_Material_Out_OF12
        QC_Material_Out_OF13
        QC_Material_Out_OF14
        QC_Material_Out_OF15
        QC_Material_Out_OF16
        QC_Material_Out_OF17
        QC_Material_Out_OF18
        QC_Material_Out_OF19
        QC_Material_Out_OF20
        Production_OF1
        Production_OF2
        Production_OF3
        Production_OF4
        Production_OF5
        Production_OF6
        Production_OF7
        Production_OF8
        Production_OF9
        Production_OF10
        Production_OF11
        Production_OF12
        Production_OF13
        Production_OF14
        Production_OF15
        Production_OF16
        Production_OF17
        Production_OF18
        Production_OF19
        Production_OF20
        Pstk_Verification_OF1
        Pstk_Verification_OF2
        Pstk_Verification_OF3
        Pstk_Verification_OF4
        Pstk_Verification_OF5
        Pstk_Verification_OF6
        Pstk_Verification_OF7
        Pstk_Verification_OF8
        Pstk_Verification_OF9
        Pstk_Verification_OF10
        Pstk_Verification_OF11
        Pstk_Verification_OF12
        Pstk_Verification_OF13
        Pstk_Verification_OF14
        Pstk_Verification_OF15
        Pstk_Verification_OF16
        Pstk_Verification_OF17
        Pstk_Verification_OF18
        Pstk_Verification_OF19
        Pstk_Verification_OF20
        Packing_List_OF1
        Packing_List_OF2
        Packing_List_OF3
        Packing_List_OF4
        Packing_List_OF5
        Packing_List_OF6
        Packing_List_OF7
        Packing_List_OF8
        Packing_List_OF9
        Packing_List_OF10
        Packing_List_OF11
        Packing_List_OF12
        Packing_List_OF13
        Packing_List_OF14
        Packing_List_OF15
        Packing_List_OF16
        Packing_List_OF17
        Packing_List_OF18
        Packing_List_OF19
        Packing_List_OF20
        Purchase_Requisition_OF1
        Purchase_Requisition_OF2
        Purchase_Requisition_OF3
        Purchase_Requisition_OF4
        Purchase_Requisition_OF5
        Purchase_Requisition_OF6
        Purchase_Requisition_OF7
        Purchase_Requisition_OF8
        Purchase_Requisition_OF9
        Purchase_Requisition_OF10
        Purchase_Requisition_OF11
        Purchase_Requisition_OF12
        Purchase_Requisition_OF13
        Purchase_Requisition_OF14
        Purchase_Requisition_OF15
        Purchase_Requisition_OF16
        Purchase_Requisition_OF17
        Purchase_Requisition_OF18
        Purchase_Requisition_OF19
        Purchase_Requisition_OF20
        Indent_OF1
        Indent_OF2
        Indent_OF3
        Indent_OF4
        Indent_OF5
        Indent_OF6
        Indent_OF7
        Indent_OF8
        Indent_OF9
        Indent_OF10
        Indent_OF11
        Indent_OF12
        Indent_OF13
        Indent_OF14
        Indent_OF15
        Indent_OF16
        Indent_OF17
        Indent_OF18
        Indent_OF19
        Indent_OF20
        BatchDescription_1
        BatchDescription_2
        BatchDescription_3
        BatchDescription_4
        BatchDescription_5
        BatchDescription_6
        BatchDescription_7
        BatchDescription_8
        BatchDescription_9
        BatchDescription_10
        BatchDescription_11
        BatchDescription_12
        BatchDescription_13
        BatchDescription_14
        BatchDescription_15
        BatchDescription_16
        BatchDescription_17
        BatchDescription_18
        BatchDescription_19
        BatchDescription_20
        SerialDescription_1
        SerialDescription_2
        SerialDescription_3
        SerialDescription_4
        SerialDescription_5
        SerialDescription_6
        SerialDescription_7
        SerialDescription_8
        SerialDescription_9
        SerialDescription_10
        SerialDescription_11
        SerialDescription_12
        SerialDescription_13
        SerialDescription_14
        SerialDescription_15
        SerialDescription_16
        SerialDescription_17
        SerialDescription_18
        SerialDescription_19
        SerialDescription_20
        F4PurchaseGSTDescription
        ChequeFormatName
    End Enum

    ''' <summary>
    ''' Controls whether the user may type into the control. LockTrue makes GotFocus paint the text
    ''' box red without opening the list, and makes KeyPress discard every key except Escape and
    ''' Enter.
    ''' </summary>
    Public Property TextListDefLocke() As TextListDefLock
        Get
            Return myTextListLocked3
        End Get
        Set(ByVal value As TextListDefLock)
            myTextListLocked3 = value
        End Set
    End Property

    ''' <summary>
    ''' The lock states read by GotFocus and KeyPress. Enter is checked before the lock in KeyPress,
    ''' so a locked control still validates and moves on when Enter is pressed.
    ''' </summary>
    Enum TextListDefLock
        LockFalse
        LockTrue
    End Enum

    ''' <summary>
    ''' Reads or writes the text box directly. Setting it raises TextChanged and therefore
    ''' Text_Change, but it does not move the list selection, so the next commit can overwrite it
    ''' with ListBox1.Text.
    ''' </summary>
    Public Property TextControl() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property


    ''' <summary>
    ''' Stores the open-list height and also sets the list box height at once. The next Resize
    ''' recomputes the list box as the control height minus 28, so the lasting effect is through
    ''' ListHeight when the list is opened.
    ''' </summary>
    Public Property TextListHeight() As Integer
        Get
            Return ListHeight
        End Get
        Set(ByVal value As Integer)
            ListHeight = value
            ListBox1.Height = value
        End Set
    End Property

    ''' <summary>
    ''' The host is notified first, and then the appearance is chosen. A locked control turns red
    ''' and stays collapsed. An unlocked one gets a silver background and opens the list only when
    ''' the text is empty, so re-entering a filled field does not drop the list until a key is
    ''' typed.
    ''' </summary>
    Private Sub TextBox1_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        RaiseEvent Text_GotFocus(sender, e)
        If TextListDefLocke = TextListDefLock.LockTrue Then
            TextBox1.BackColor = Color.Red
            TextBox1.SelectionStart = 0
        Else
            TextBox1.ForeColor = Color.Black
            TextBox1.SelectionStart = 0
            TextBox1.BackColor = Color.Silver
            ' The list opens automatically only for an empty field. For example, with ListHeight
            ' 60 the control becomes 81 high, and with ListHeight 114 it becomes 114.
            If Len(TextBox1.Text) = 0 Then
                ListBox1.Visible = True
                ' The floor keeps room for the 27-pixel text row plus a usable list. Any
                ' ListHeight of 81 or less gives exactly 81, and 82 or more is used as is.
                If ListHeight < 82 Then
                    Me.Height = 81
                Else
                    Me.Height = ListHeight
                End If
            End If
            ' The caret is left at the start, so the first key typed in KeyPress finds
            ' SelectionStart 0 and clears the old text before matching begins.
            TextBox1.SelectionStart = 0
        End If
    End Sub

    ''' <summary>
    ''' Commits the selection when focus leaves. The control collapses to its single-row height, the
    ''' list box's current text replaces whatever was typed, and the background returns to white.
    ''' Text_LostFocus is raised only after this, so handlers read the committed value.
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        On Error GoTo LabError
        TextBox1.ForeColor = Color.Black
        ' Cleared on every focus loss so that a suppression set for one Enter or Tab in KeyUp does
        ' not carry over to the next visit to this or another field.
        EnterKey_NotValid = False


        Me.Height = 27
        ListBox1.Visible = False
        ' Whatever is typed is discarded in favour of ListBox1.Text, so the value left in the
        ' field is always the list's text at this moment rather than the raw keystrokes.
        TextBox1.Text = ListBox1.Text
        Me.Height = 27
        TextBox1.BackColor = Color.White
        ListBox1.Visible = False
        ' Set on both the normal path and the error path, so code waiting on this flag is released
        ' even if committing the text fails.
        tmptestEnter_ProcessComplete = True
        RaiseEvent Text_LostFocus(sender, e)
        Exit Sub
LabError:
        tmptestEnter_ProcessComplete = True
        MsgBox(Err.Description)
    End Sub

    Private Sub KPListDefault_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
    End Sub

    Private Sub KPListDefault_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Keeps both inner controls one pixel narrower than the control. The list takes the height
    ''' below the 28-pixel text row; for example, a control height of 81 gives a list height of 53.
    ''' </summary>
    Private Sub KPLst_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        TextBox1.Width = Me.Width - 1
        ListBox1.Width = Me.Width - 1
        ListBox1.Height = Me.Height - 28
    End Sub

    ''' <summary>
    ''' KeyPress runs before the character reaches the text box, so the text here does not yet
    ''' include e.KeyChar. That is why matching below appends the character itself, and why
    ''' Backspace matches on the text before deletion.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim IsBackSpace As Boolean
        Dim SelectStart As Integer
        On Error GoTo LabError
        ' Escape is compared by its key code (27) and ignored here, as it also is in KeyDown and
        ' KeyUp, so it neither commits nor alters the text.
        If Asc(e.KeyChar) = Keys.Escape Then Exit Sub
        ' Enter (character 13) commits: the list collapses and its selected text replaces the
        ' typed text. Unless EnterKey_GridList is set, the host validates through Text_Validate.
        ' If the text is still blank, the first list entry is used, and focus then moves on with a
        ' Tab keystroke.
        If Asc(e.KeyChar) = 13 Then
            Me.Height = 27
            ListBox1.Visible = False
            TextBox1.Text = ListBox1.Text
            If EnterKey_GridList = False Then
                RaiseEvent Text_Validate(sender, e)
                ' Lets pending messages run after the validation event before the flags are read
                ' again, so a handler that sets EnterKey_GridList or EnterKey_ValidateSendKey
                ' during that processing is taken into account.
                Application.DoEvents()
                If EnterKey_GridList = False Then
                    ' An empty commit is replaced by the first list entry (index 0), so Enter
                    ' never leaves the field blank when the list has items.
                    If Trim(TextBox1.Text) = "" Then
                        ListBox1.SelectedIndex = 0
                        TextBox1.Text = ListBox1.Text
                    End If

                    ' A handler can set EnterKey_ValidateSendKey to keep focus in place after
                    ' Enter. The flag is cleared right after being read, so the suppression
                    ' applies to that one Enter only.
                    If EnterKey_ValidateSendKey = False Then 'Code for Global AutoSearch
                        SendKeys.Send("{TAB}") 'Code for Global AutoSearch
                    End If
                    EnterKey_ValidateSendKey = False
                End If
            End If
            ' Reset after every Enter, whatever path was taken, so setting EnterKey_GridList skips
            ' validation and the Tab for a single Enter press only.
            EnterKey_GridList = False
            Exit Sub
        ElseIf TextListDefLocke = TextListDefLock.LockTrue Then
            TextBox1.BackColor = Color.Red
            e.Handled = True
            Exit Sub
        End If

        ' Backspace with the caret at position 0 has nothing to delete, so it is turned into
        ' Shift+Tab, moving focus to the previous field and discarding the key.
        IsBackSpace = Asc(e.KeyChar) = 8
        SelectStart = TextBox1.SelectionStart
        If IsBackSpace And SelectStart.ToString = "0" Then
            SendKeys.Send("+{TAB}")
            e.Handled = True
            Exit Sub
        End If
        ' Any accepted key opens the list, using the same 81-pixel floor as GotFocus, so the user
        ' sees matches while typing.
        TextBox1.Width = Me.Width - 1
        ListBox1.Visible = True
        If ListHeight < 82 Then
            Me.Height = 81
        Else
            Me.Height = ListHeight
        End If

        ' With the caret at the start, the old entry is cleared before the new character arrives.
        ' This makes the first key after GotFocus (which puts the caret at 0) start a fresh search
        ' instead of editing the old value.
        If TextBox1.SelectionStart = 0 Then TextBox1.Text = ""

        If Not e.KeyChar = vbBack Then
            ' FindString does a case-insensitive prefix search and returns -1 when nothing
            ' matches. For example, with text "Ca" and key "s", the first entry beginning with
            ' "Cas" becomes selected.
            ListBox1.SelectedIndex = ListBox1.FindString(TextBox1.Text & e.KeyChar)
            ' In list-only mode, a character that makes the text match no entry is blanked by
            ' replacing e.KeyChar. If even the current text matches nothing and is a single
            ' character long, it is cleared, so the field cannot keep an invalid one-letter start.
            If ListBox1.SelectedIndex = -1 And LoadListOnly = True Then
                e.KeyChar = ""
                If ListBox1.FindString(TextBox1.Text.Trim) = -1 Then
                    If Len(TextBox1.Text) = 1 Then
                        TextBox1.Text = ""
                    End If
                End If
            End If
            ' A match on the first entry is moved to the second whenever the list has more than
            ' one item. For example, with three items and a match at index 0, index 1 is selected.
            If ListBox1.SelectedIndex = 0 And ListBox1.Items.Count > 1 Then ListBox1.SelectedIndex = 1
        Else
            ' For Backspace the search uses the text before the deletion, because KeyPress
            ' precedes it. KeyUp repeats the search afterwards on the shortened text when
            ' LoadListOnly is on.
            ListBox1.SelectedIndex = ListBox1.FindString(TextBox1.Text.Trim)
        End If
        Exit Sub
LabError:
        MsgBox(Err.Description)
    End Sub

    ''' <summary>
    ''' KeyUp runs after the text box has applied the key, so this is where the selection is
    ''' re-synced with the final text and where a Tab or Enter commits the selection and collapses
    ''' the list.
    ''' </summary>
    Private Sub TextBox1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        On Error GoTo LabError
        If e.KeyCode = Keys.Escape Then Exit Sub

        ' A search on the trimmed, now-updated text. No match leaves SelectedIndex at -1 and
        ' clears the highlight.
        If LoadListOnly = True Then ListBox1.SelectedIndex = ListBox1.FindString(TextBox1.Text.Trim)

        ' EnterKey_NotValid blocks this commit. It is cleared on the next LostFocus of either the
        ' text box or the list box, so it lasts at most until focus leaves.
        If (e.KeyCode = Keys.Tab Or e.KeyCode = Keys.Enter) And EnterKey_NotValid = False And LoadListOnly = True Then
            TextBox1.Text = ListBox1.Text
            Me.Height = 27
            ListBox1.Visible = False
        End If
        Exit Sub
LabError:
        MsgBox(Err.Description)
    End Sub

    ''' <summary>
    ''' Every text change, including those made by the TextControl setter and the commit code in
    ''' this class, is forwarded to the host.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        On Error GoTo LabError
        RaiseEvent Text_Change(sender, e)
        Exit Sub
LabError:
        MsgBox(Err.Description)
    End Sub

    ''' <summary>
    ''' KeyDown handles arrow navigation before the host hears the key. Escape returns early without
    ''' raising Text_KeyDown, so the host never receives it from this handler.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        On Error GoTo LabError
        If e.KeyCode = Keys.Escape Then Exit Sub

        ' Up moves the highlight one entry higher only when something below the top is selected.
        ' At index 0, or with no selection (-1), it does nothing. In list-only mode the entry is
        ' copied into the text with the caret at its end.
        If e.KeyCode = Keys.Up And ListBox1.Visible = True Then
            If ListBox1.SelectedIndex > 0 Then
                ListBox1.SelectedIndex = ListBox1.SelectedIndex - 1
                If LoadListOnly = True Then
                    TextBox1.Text = ListBox1.Text
                    TextBox1.SelectionStart = Len(TextBox1.Text)
                End If
            End If
        ElseIf e.KeyCode = Keys.Up And ListBox1.Visible = False Then
            SendKeys.Send("+{TAB}")
            e.Handled = True
            Exit Sub
        End If

        ' Down advances the selection while the list is shown, starting at 0 when nothing is
        ' selected, and stops at the last item. The text follows only while LoadListOnly is on.
        ' With the list closed it goes to the next field.
        If e.KeyCode = Keys.Down And ListBox1.Visible = True Then
            If ListBox1.SelectedIndex < ListBox1.Items.Count - 1 Then
                ListBox1.SelectedIndex = ListBox1.SelectedIndex + 1
                If ListBox1.Visible = True And LoadListOnly = True Then
                    TextBox1.Text = ListBox1.Text
                    TextBox1.SelectionStart = Len(TextBox1.Text)
                End If
            End If
        ElseIf e.KeyCode = Keys.Down And ListBox1.Visible = False Then
            SendKeys.Send("{TAB}")
            e.Handled = True
        End If

        ' Raised last, so a host handler sees the selection and text after arrow navigation and
        ' can still inspect or mark the key as handled.
        RaiseEvent Text_KeyDown(sender, e)
        Exit Sub
LabError:
        MsgBox(Err.Description)
    End Sub

    ''' <summary>
    ''' Focus leaving the list box also clears EnterKey_NotValid, matching the reset in
    ''' TextBox1_LostFocus, so the KeyUp commit is blocked no longer than one focus visit.
    ''' </summary>
    Private Sub ListBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.LostFocus
        EnterKey_NotValid = False
    End Sub
End Class
