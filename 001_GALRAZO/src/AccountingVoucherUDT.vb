' Builds an accounting voucher from the caller's data and writes it to the company database.
' SetAccvchDetails drives the save: it clears an existing voucher's rows or takes a new Vchcode
' from TranMaxCode, writes the tran1 header through SetReGeneratevchDetails and
' SaveRegenrateTransaction, then writes ledger lines, bill references, TDS and TCS rows through
' SaveRow and RunParamQuery. The header is sent as literal SQL text built from SqlFormatter
' values, while detail rows bind their values as ADO parameters. The same Touched dictionary is
' passed to LedgerMasters before the old rows are deleted and again after the new rows are
' written, and UpdateLedgers gets the result of that second call.
Imports ADODB

Public Class AccountingVoucherUDT

    ''' <summary>
    ''' One test-certificate row: a particular with its standard values, up to ten tested values as
    ''' text, and the codes of the originating voucher, item and units. Vouchers carry it in
    ''' UDT_TestCertInfo and headers carry it in GridTestCertInfo.
    ''' </summary>
    Structure Udt_TestCertificate
        Dim SrNo As Long
        Dim Particular As String
        Dim Type As String
        Dim Standrad_value1 As String
        Dim Standrad_value2 As String
        Dim Standrad_valueCombine As String
        Dim DecimalValue As String
        Dim Method As String
        Dim BatchNo As String
        Dim Tested_value As String
        Dim Tested_value2 As String
        Dim Tested_value3 As String
        Dim Tested_value4 As String
        Dim Tested_value5 As String
        Dim Tested_value6 As String
        Dim Tested_value7 As String
        Dim Tested_value8 As String
        Dim Tested_value9 As String
        Dim Tested_value10 As String

        Dim TestCertificateCode As Long
        Dim PartyCode As Long
        Dim MCCode As Long
        Dim OrgVchCode As Long
        Dim OrgItemCode As Long
        Dim OrgItemSrNo As Long
        Dim OrgVchNo As String
        Dim ItemUnitCode As Long
        Dim ItemAltUnitCode As Long
        Dim ItemSubUnitCode As Long


        Dim Value1 As Double
        Dim Value2 As Double
        Dim Value3 As Double

        Dim V1 As Long
        Dim V2 As Long
        Dim V3 As Long
        Dim V4 As Long
        Dim V5 As Long
        Dim V23 As Long
        Dim V39 As Long

    End Structure

    ''' <summary>
    ''' Numeric form of a test-certificate row, with twenty Double slots, two master codes and ten
    ''' text slots. Vouchers carry it in UDT_TestCertInfo2 and headers carry it in
    ''' GridTestCertInfo2.
    ''' </summary>
    Structure Udt_TestCertificate2
        Dim SrNo As Long
        Dim Type As Integer
        Dim Particular As String
        Dim MasterCode1 As Long
        Dim MasterCode2 As Long
        Dim Value1 As Double
        Dim Value2 As Double
        Dim Value3 As Double
        Dim Value4 As Double
        Dim Value5 As Double
        Dim Value6 As Double
        Dim Value7 As Double
        Dim Value8 As Double
        Dim Value9 As Double
        Dim Value10 As Double
        Dim Value11 As Double
        Dim Value12 As Double
        Dim Value13 As Double
        Dim Value14 As Double
        Dim Value15 As Double
        Dim Value16 As Double
        Dim Value17 As Double
        Dim Value18 As Double
        Dim Value19 As Double
        Dim Value20 As Double
        Dim T1 As String
        Dim T2 As String
        Dim T3 As String
        Dim T4 As String
        Dim T5 As String
        Dim T6 As String
        Dim T7 As String
        Dim T8 As String
        Dim T9 As String
        Dim T10 As String
    End Structure

    ''' <summary>
    ''' Set to the code of the last voucher that SetAccvchDetails saved, just before that method
    ''' returns. If a save throws, the previous value stays.
    ''' </summary>
    Public SaveAfterVchcode As Long
    ''' <summary>
    ''' Overwritten with freshly loaded company data on every SaveRegenrateTransaction call.
    ''' </summary>
    Public CompanyInfo As CompanyInfo.udtCompanyInfo
    ''' <summary>
    ''' Input to SetAccvchDetails. It is passed ByVal, so the Vchcode and CurrencyCode that the save
    ''' fills in change only the method's copy. The caller gets the new code from the return value
    ''' or from SaveAfterVchcode.
    ''' </summary>
    Public Structure udtAccountingVch
        Dim SeriesCode As Long
        Dim VchType As Long
        Dim VchNo As String
        Dim AutoVchNo As Long
        ''' <summary>
        ''' Above zero, the save replaces the voucher with this code. Zero or below, the save gives
        ''' the voucher the next code after the highest one in tran1.
        ''' </summary>
        Dim Vchcode As Long
        ''' <summary>
        ''' Copied to tran1.V15 through TranHeaderDetails.V15.
        ''' </summary>
        Dim ExternalVchCode As Long
        Dim VchDate As Date
        ''' <summary>
        ''' Stored in tran1.T1 through TranHeaderDetails.T1.
        ''' </summary>
        Dim GstNature As String
        Dim Narr1 As String
        Dim Narr2 As String
        ''' <summary>
        ''' Stored as tran1.Amount.
        ''' </summary>
        Dim VchAmt As Double
        Dim PDCDate As Date
        ''' <summary>
        ''' Stored as tran1.V1 through TranHeaderDetails.V1.
        ''' </summary>
        Dim PartyCode As Long
        Dim PDCType As Long
        Dim ClrVch As Boolean
        Dim ClrDate As Date
        ''' <summary>
        ''' Stored in tran1.V23. When it is zero, the save first puts CompanyCurrency() here.
        ''' </summary>
        Dim CurrencyCode As Long
        Dim CurrencyRate As Double
        Dim NepaliDate As String
        Dim NepaliFY As String
        ''' <summary>
        ''' Stored in tran1.T15.
        ''' </summary>
        Dim VchRemark As String
        ''' <summary>
        ''' Copied as-is to TranHeaderDetails.V16 and then to tran1.V16.
        ''' </summary>
        Dim V16 As Long
        Dim ExternalVchId As String
        Dim DrCrReasonType As Long
        Dim UserName As String
        ''' <summary>
        ''' A blank or Nothing value is replaced with the current moment, written as text, in
        ''' SetReGeneratevchDetails. PrintingTime is handled the same way.
        ''' </summary>
        Dim CreationTime As String
        Dim PrintingTime As String
        ''' <summary>
        ''' The default Date (Nothing) is replaced with Now before the header is written.
        ''' PrintingDate is handled the same way.
        ''' </summary>
        Dim CreationDate As Date
        Dim PrintingDate As Date
        Dim ModifyDate As Date
        ''' <summary>
        ''' A blank value takes the saving user's name. UserName and AuditBy are handled the same
        ''' way.
        ''' </summary>
        Dim ApprovedBy As String
        Dim AuditBy As String
        Dim FromExe As Boolean

        Dim UDT_TestCertInfo() As Udt_TestCertificate
        Dim UDT_TestCertInfo2() As Udt_TestCertificate2
        ''' <summary>
        ''' Each entry whose Mastercode1 is above zero becomes one tran2 posting. Entries with no
        ''' account are skipped without renumbering, so the SrNo values of the kept entries are
        ''' stored exactly as given.
        ''' </summary>
        Dim UdtTranBodyDetails() As udtPaymentGrid
        ''' <summary>
        ''' Each bill whose MasterCode is above zero becomes one MasterOpening row. The bills are
        ''' written in array order, and that order matters when an adjusting bill relies on a new
        ''' reference written earlier in the same voucher.
        ''' </summary>
        Dim udtMasterOpnDetails() As udtMasterOpn
        Dim udtAdvReceiptDetails() As udtAdvReceipt
        Dim udtMasterGstPymtDetails As udtMasterGstPymt
        Dim udtTransportDetails As udtTransportDetails
        Dim udtRegB2BDetails() As udttmpB2B
        Dim udtAccGSTSummaryDetails() As udtAccGSTSummary
        ''' <summary>
        ''' Rows with MasterCode1 above zero go to the TDS table.
        ''' </summary>
        Dim udtAccTDSDetails() As udtAccTDS
        ''' <summary>
        ''' Rows with MasterCode1 above zero go to the TCS table.
        ''' </summary>
        Dim udtAccTCSDetails() As udtAccTCS
        Dim udtAccTranCostCenterDetails() As udtAccTranCostCenter
        Dim OFld() As String
        Dim UdtAddTermsDetails() As UdtAddTerms
    End Structure
    ''' <summary>
    ''' One ledger line of a voucher. Only the fields that SetAccvchDetails names reach tran2.
    ''' DebitAmt and CreditAmt are netted into a single signed amount, with credit counted as
    ''' positive.
    ''' </summary>
    Public Structure udtPaymentGrid
        Dim SrNo As Integer
        Dim SeriesCode As Long
        Dim TranType As Long
        Dim DC_Nature As Long
        Dim VchType As Long
        Dim vchcode As Double
        Dim VchDate As Date
        Dim VchNo As String
        Dim Mastercode1 As Long
        Dim Mastercode2 As Long
        Dim Narration As String
        Dim DebitAmt As Double
        Dim CreditAmt As Double
        Dim Amount As Double
        ''' <summary>
        ''' Written to tran2.V4.
        ''' </summary>
        Dim InstType As Long
        Dim TransactionType As String
        Dim InstNo As String
        Dim Saleman1 As Long 'V9
        Dim Saleman2 As Long 'V10
        Dim Saleman3 As Long
        Dim SubAccount As Long 'V17

        Dim SalemanMode1 As Integer
        Dim SalemanMode2 As Integer
        Dim SalemanMode3 As Integer
        Dim SalemanPer1 As Double
        Dim SalemanPer2 As Double
        Dim SalemanPer3 As Double
        Dim SalemanAmt1 As Double
        Dim SalemanAmt2 As Double
        Dim SalemanAmt3 As Double
        Dim SpcSalemanApplied1 As Boolean
        Dim SpcSalemanApplied2 As Boolean
        Dim SpcSalemanApplied3 As Boolean
        Dim CurrencyCode As Long
        Dim CurrencyRate As Double
        Dim NepaliDate As String
        Dim NepaliFY As String
        ''' <summary>
        ''' Written twice to tran2, to ClrVch and to V22, and sent as -1 for True and 0 for False by
        ''' RunParamQuery.
        ''' </summary>
        Dim ClrVch As Boolean
        ''' <summary>
        ''' An unset date is written as 01-Apr-1900 through ParamDate.
        ''' </summary>
        Dim ClrDate As Date
    End Structure

    ''' <summary>
    ''' An advance receipt with its GST split. It holds the tax rate, the IGST, CGST and SGST
    ''' percentages and amounts, and the party and state codes that decide between a local and an
    ''' interstate split.
    ''' </summary>
    Public Structure udtAdvReceipt
        Dim SrNo As Integer
        Dim RefNo As String
        Dim Dated As Date
        Dim AdvAmt As Double
        Dim TaxRate As Double
        Dim IGSTPer As Double
        Dim CGSTPer As Double
        Dim SGSTPer As Double
        Dim IGSTAmt As Double
        Dim CGSTAmt As Double
        Dim SGSTAmt As Double
        Dim TaxAmt As Double
        Dim Vchcode As Long
        Dim PartyCode As Long
        Dim PartyStateCode As Long
        Dim StateCode As Long
        Dim LocalInterstate As Integer
        Dim HSNNo As String
        Dim ITC As Long
        Dim UNIT As Long
        Dim TranNature As Long
        Dim TaxationType As Long
        Dim TransactionType As Long
        Dim ZeroTaxType As Long
    End Structure

    ''' <summary>
    ''' A GST payment record. It holds the challan and cheque details and a separate tax, interest,
    ''' penalty and late-fee amount for each of CGST, SGST, IGST, Cess and Acess, alongside the
    ''' totals.
    ''' </summary>
    Public Structure udtMasterGstPymt
        Dim PeriodEnding As Date
        Dim TotalTax As Double
        Dim RecType As String
        Dim RecTypeID As String
        Dim Description As String
        Dim I1 As Long
        Dim ChallaNo As String
        Dim ChallanDate As Date
        Dim ChequeNo As String
        Dim ChequeDate As Date
        Dim BankName As String
        Dim BankCode As String
        Dim TotalInt As Double
        Dim TotalPen As Double
        Dim PayMentType As String
        Dim PayMentID As String
        Dim PerCGST As Double
        Dim PerSGST As Double
        Dim PerIGST As Double
        Dim PerCess As Double
        Dim PerAcess As Double
        Dim TaxCGST As Double
        Dim TaxSGST As Double
        Dim TaxIGST As Double
        Dim TaxCess As Double
        Dim TaxAcess As Double
        Dim IntCGST As Double
        Dim IntSGST As Double
        Dim IntIGST As Double
        Dim IntCess As Double
        Dim IntAcess As Double
        Dim PenlCGST As Double
        Dim PenlSGST As Double
        Dim PenlIGST As Double
        Dim PenlCess As Double
        Dim PenlAcess As Double
        Dim LateFCGST As Double
        Dim LateFSGST As Double
        Dim LateFIGST As Double
        Dim LateFCess As Double
        Dim LateFAcess As Double
        Dim TotalLatefee As Double
    End Structure

    ''' <summary>
    ''' One bill reference against an account. SetAccvchDetails writes it to MasterOpening under the
    ''' voucher's code, with MasterType 2.
    ''' </summary>
    Public Structure udtMasterOpn
        Dim SrNo As Integer
        ''' <summary>
        ''' "Adj. Ref." with a zero RefCode makes the save look up the account's "New Ref." row that
        ''' has the same RefNo, and reuse its RefCode.
        ''' </summary>
        Dim Method As String
        Dim MasterCode As Long

        Dim RefNo As String
        Dim Dated As Date
        Dim DebitAmt As Double
        Dim CreditAmt As Double
        Dim Amount As Double
        ''' <summary>
        ''' Stored in the MasterOpening DC column.
        ''' </summary>
        Dim DC_Nature As Integer
        Dim DueDate As Date
        ''' <summary>
        ''' Stored in the MultiCurSymbol column. MiltiCurrAmt below goes to MultiAmount.
        ''' </summary>
        Dim MultiCur As Long
        Dim MiltiCurrAmt As Double
        Dim OrgnalBillAmt As Double
        Dim RefGrp As Long
        Dim Narration As String
        ''' <summary>
        ''' Zero means the code is not yet known. The save looks it up for an adjusting bill, or
        ''' allocates max+1 from MasterOpening.
        ''' </summary>
        Dim RefCode As Long
        ''' <summary>
        ''' Stored as ItemSrNo, which ties the bill to its ledger line.
        ''' </summary>
        Dim AccountRow As Integer
        Dim MultiCurrSrno As Integer
        Dim DefaultAmtRS As Double
        Dim CurrencyCode As Long
        Dim CurrencyRate As Double
        Dim DefCurrencyAmt As Double
        Dim SaleMan1 As Long
        Dim SaleMan2 As Long
        Dim SaleMan3 As Long
        Dim SaleManEnable1 As Boolean
        Dim SaleManEnable2 As Boolean
        Dim SaleManEnable3 As Boolean
        Dim udtSalemanDetail As udtVchSaleman
        Dim NepaliDate As String
        Dim NepaliFY As String
        Dim RomanDated As Date
    End Structure

    ''' <summary>
    ''' One terms-and-notes entry attached to a voucher by VchCode.
    ''' </summary>
    Structure UdtAddTerms

        Dim SrNo As Integer
        Dim TermsCode As Long
        Dim VchCode As Long
        Dim NotesTerms As String

    End Structure

    ''' <summary>
    ''' Replaces AppGlobals.AccountSettings with the account configuration that
    ''' AppGlobals.Configuration loads.
    ''' </summary>
    Public Function LoadConfiguration() As String
        AppGlobals.AccountSettings = AppGlobals.Configuration.LoadConfigAccount()
    End Function

    ''' <summary>
    ''' Flat header shape that SaveRegenrateTransaction turns into one tran1 row. Only the scalar
    ''' fields named in that method's column list are stored. The arrays and the other slots travel
    ''' with the structure for other callers.
    ''' </summary>
    Public Structure TranHeaderDetails
        Dim SeriesCode As Long
        Dim TranType As Long
        Dim VchType As Long
        Dim VchDate As Date
        Dim VchCode As Long
        Dim AutoVchNo As Long
        Dim Vchno As String
        Dim GstNature As String
        Dim Narr1 As String
        Dim Narr2 As String
        Dim Amount As Double
        Dim OFld() As String
        ''' <summary>
        ''' Stored as tran1.Dated2. Left unset, it gets FormatDateLiteral's treatment of the default
        ''' Date.
        ''' </summary>
        Dim PDCDate As Date
        ''' <summary>
        ''' Stored in tran1.V21 as a Double.
        ''' </summary>
        Dim PDCType As Long
        Dim ClrVch As Boolean
        Dim ClrDate As Date
        ''' <summary>
        ''' Stored in tran1.V23. CurrencyRate goes to V24 and DrCrReasonType goes to V25.
        ''' </summary>
        Dim CurrencyCode As Long
        Dim CurrencyRate As Double
        Dim DrCrReasonType As Long
        ''Additional Field Defined in Behind 
        ' Purpose Audit 
        Dim UserName As String
        Dim CreationTime As String
        Dim PrintingTime As String
        Dim CreationDate As Date
        Dim PrintingDate As Date
        Dim ModifyDate As Date
        Dim ApprovedBy As String
        Dim AuditBy As String
        Dim ApprovalStatus As Integer
        Dim DocPrinted As Boolean
        Dim PostUnApprovedVch As Boolean
        Dim FromExe As Boolean
        ''' <summary>
        ''' SetReGeneratevchDetails puts the voucher's PartyCode here, and it is stored as tran1.V1.
        ''' </summary>
        Dim V1 As Double
        Dim V2 As Double
        Dim V3 As Double
        Dim V4 As Double
        Dim V5 As Double
        Dim V6 As Double
        Dim V7 As Double
        Dim V8 As Double
        Dim V9 As Double
        Dim V10 As Double
        Dim V11 As Double
        Dim V12 As Double
        Dim V13 As Double
        Dim V14 As Double
        Dim V15 As Double
        Dim V16 As Double
        Dim V17 As Double
        Dim V18 As Double
        Dim V19 As Double
        Dim V20 As Double

        Dim D1 As Double
        Dim D2 As Double


        ''' <summary>
        ''' SetReGeneratevchDetails fills this with the voucher's GstNature.
        ''' </summary>
        Dim T1 As String 'fromaty
        Dim T2 As String 'toaty
        Dim T3 As String 'StockQRY
        Dim T4 As String
        Dim T5 As String
        Dim T6 As String
        Dim T7 As String
        Dim T8 As String
        Dim T9 As String
        Dim T10 As String
        Dim T11 As String
        Dim T12 As String
        Dim T13 As String
        Dim T14 As String
        ''' <summary>
        ''' SetReGeneratevchDetails fills this with the voucher's VchRemark, and it is stored as
        ''' tran1.T15.
        ''' </summary>
        Dim T15 As String
        Dim T16 As String
        Dim T17 As String
        Dim T18 As String
        Dim T19 As String
        Dim T20 As String
        Dim T21 As String
        Dim T22 As String
        Dim T23 As String
        Dim T24 As String
        Dim T25 As String
        Dim ExternalVchId As String
        Dim NepaliDate As String
        Dim NepaliFY As String
        'purpose Grid Prop
        Dim GridTestCertInfo() As Udt_TestCertificate
        Dim GridTestCertInfo2() As Udt_TestCertificate2
        Dim GridInfo() As TranBodyDetails
        Dim OpnInfo() As udtMasterOpn
        Dim udtAccountRefArray(,) As udtMasterOpn
        Dim AdvReceipt() As udtAdvReceipt 'MasterGST
        Dim GstPayment As udtMasterGstPymt 'Payment Details
        Dim udtTransportDetails As udtTransportDetails
        Dim RegB2B() As udttmpB2B

        Dim AccGSTSummary() As udtAccGSTSummary
        Dim AccTDS() As udtAccTDS
        Dim AccTCS() As udtAccTCS
        Dim AccTranCostCenter() As udtAccTranCostCenter
        Dim UdtAddTermsDetails() As UdtAddTerms
    End Structure


    ''' <summary>
    ''' Copies a udtAccountingVch into a fresh TranHeaderDetails, fills blank audit fields, and
    ''' inserts the tran1 row. The tran1 VchType column takes AccVch.VchType. The Vchtype argument
    ''' is passed on as SaveRegenrateTransaction's MasterType.
    ''' </summary>
    Public Function SetReGeneratevchDetails(ByVal AccVch As udtAccountingVch, ByVal Vchtype As Integer, ByVal CurrentUser As String, Optional ByRef BooksFrom_Roman As Date = Nothing, Optional ByRef CurrentFinYear As Date = Nothing) As String
        Dim Tran_HeadDetails As TranHeaderDetails

        ' Tran_HeadDetails starts with every field at its default, so the tran1 columns this copy
        ' leaves unset, such as V2 to V14 and T2 to T5, go in as zero or as QuoteSqlString's
        ' rendering of Nothing.
        Tran_HeadDetails.VchCode = AccVch.Vchcode
        Tran_HeadDetails.SeriesCode = AccVch.SeriesCode
        Tran_HeadDetails.AutoVchNo = AccVch.AutoVchNo
        Tran_HeadDetails.VchType = AccVch.VchType
        Tran_HeadDetails.VchDate = AccVch.VchDate
        Tran_HeadDetails.Vchno = AccVch.VchNo
        Tran_HeadDetails.T1 = AccVch.GstNature
        Tran_HeadDetails.T15 = AccVch.VchRemark
        Tran_HeadDetails.Narr1 = AccVch.Narr1
        Tran_HeadDetails.Narr2 = AccVch.Narr2
        Tran_HeadDetails.Amount = AccVch.VchAmt
        Tran_HeadDetails.PDCDate = AccVch.PDCDate
        Tran_HeadDetails.PDCType = AccVch.PDCType
        Tran_HeadDetails.CurrencyCode = AccVch.CurrencyCode
        Tran_HeadDetails.CurrencyRate = AccVch.CurrencyRate
        Tran_HeadDetails.NepaliDate = AccVch.NepaliDate
        Tran_HeadDetails.NepaliFY = AccVch.NepaliFY
        Tran_HeadDetails.V1 = AccVch.PartyCode
        Tran_HeadDetails.V15 = AccVch.ExternalVchCode
        Tran_HeadDetails.V16 = AccVch.V16
        Tran_HeadDetails.DrCrReasonType = AccVch.DrCrReasonType
        Tran_HeadDetails.ExternalVchId = AccVch.ExternalVchId
        Tran_HeadDetails.CreationTime = AccVch.CreationTime
        Tran_HeadDetails.PrintingTime = AccVch.PrintingTime
        Tran_HeadDetails.CreationDate = AccVch.CreationDate
        Tran_HeadDetails.PrintingDate = AccVch.PrintingDate
        Tran_HeadDetails.UserName = AccVch.UserName
        Tran_HeadDetails.ApprovedBy = AccVch.ApprovedBy
        Tran_HeadDetails.AuditBy = AccVch.AuditBy
        ' A String compared with Nothing is also equal when it is empty, so both blank and Nothing
        ' times take Now, converted to text.
        If AccVch.CreationTime = Nothing Then Tran_HeadDetails.CreationTime = Now
        If AccVch.PrintingTime = Nothing Then Tran_HeadDetails.PrintingTime = Now
        ' A Date equals Nothing only when it holds the type's default value, 01-Jan-0001 00:00.
        ' Any real date is kept.
        If AccVch.CreationDate = Nothing Then Tran_HeadDetails.CreationDate = Now
        If AccVch.PrintingDate = Nothing Then Tran_HeadDetails.PrintingDate = Now
        ' Blank user fields take CurrentUser. For example, a voucher with no ApprovedBy saved by
        ' user "A" is stored as approved by "A".
        If AccVch.UserName = Nothing Then Tran_HeadDetails.UserName = CurrentUser
        If AccVch.ApprovedBy = Nothing Then Tran_HeadDetails.ApprovedBy = CurrentUser
        If AccVch.AuditBy = Nothing Then Tran_HeadDetails.AuditBy = CurrentUser
        ' The header row must be in tran1 before SetAccvchDetails runs its UPDATE of V40 for this
        ' Vchcode.
        SaveRegenrateTransaction(Tran_HeadDetails, Vchtype, CurrentUser, BooksFrom_Roman, CurrentFinYear)

    End Function

    ''' <summary>
    ''' Saves a whole accounting voucher and returns its Vchcode: the header through
    ''' SetReGeneratevchDetails (V40 1, the voucher posted, as the reports read it), each line of UdtTranBodyDetails as a ledger posting in tran2
    ''' (TranType 0, v3 and v8 credit positive, the debit in v1 and v6, the credit in v2 and v7, a cleared line's -1 in ClrVch and
    ''' in v22, where the ledger's Reconcile column reads it), each bill of udtMasterOpnDetails into MasterOpening and each
    ''' row of udtAccTDSDetails into TDS and of udtAccTCSDetails into TCS, as the TDS and TCS reports read them. A Vchcode above zero replaces that voucher, unless MasterService.RistrictRefModify
    ''' refuses it (thrown with its message); zero takes the next free code. A voucher without a
    ''' currency carries the company's (CompanyCurrency).
    ''' An adjusting bill with no RefCode takes the code of the account's new reference of that RefNo.
    ''' The ledger balances follow (RecalculateBalance.UpdateLedgers).
    ''' </summary>
    Public Function SetAccvchDetails(ByVal AccVch As udtAccountingVch, ByVal Vchtype As Integer, ByVal CurrentUser As String, Optional ByRef BooksFrom_Roman As Date = Nothing, Optional ByRef CurrentFinYear As Date = Nothing) As Long
        Dim Amt As Double
        Dim RefCode As Long
        Dim rs As Recordset
        Dim RefusedMsg As String
        ' Shared by the two LedgerMasters calls, so the final ledger update covers the accounts
        ' collected both before and after the rewrite.
        Dim Touched As New Dictionary(Of Long, Date)

        If AccVch.Vchcode > 0 Then
            ' A voucher whose references another voucher has adjusted stays as it is.
            RefusedMsg = AppGlobals.MasterData.RistrictRefModify(AccVch.Vchcode)
            If RefusedMsg <> "" Then Throw New InvalidOperationException(RefusedMsg)
            ' Runs before the DELETE, while the voucher's old rows are still in the tables.
            AppGlobals.BalanceRecalculator.LedgerMasters(AccVch.Vchcode, Touched)
            ' Clears every table this method writes to, using the voucher's existing code. The
            ' replacement rows are then written under that same Vchcode.
            For Each Tbl As String In New String() {"Tran1", "Tran2", "MasterOpening", "TDS", "TCS"}
                RunParamQuery("DELETE FROM " & Tbl & " WHERE VchCode = ?", New Object() {AccVch.Vchcode})
            Next
        Else
            ' The next code after the highest Vchcode in tran1. If the highest is 41, the new
            ' voucher gets 42, and an empty tran1 gives 1.
            AccVch.Vchcode = TranMaxCode()
        End If
        ' Assigned before the header is built, so tran1.V23 holds the company currency rather than
        ' zero.
        If AccVch.CurrencyCode = 0 Then AccVch.CurrencyCode = CompanyCurrency()
        SetReGeneratevchDetails(AccVch, Vchtype, CurrentUser, BooksFrom_Roman, CurrentFinYear)
        ' A separate statement, because V40 is not among the header insert's columns.
        RunParamQuery("UPDATE Tran1 SET V40 = 1 WHERE VchCode = ?", New Object() {AccVch.Vchcode})

        ' Each detail section checks for a Nothing array, so a voucher may leave any of them
        ' unset.
        If Not AccVch.UdtTranBodyDetails Is Nothing Then
            For Each Line As udtPaymentGrid In AccVch.UdtTranBodyDetails
                If Line.Mastercode1 > 0 Then
                    ' Credit is counted as positive. For example, Debit 500 and Credit 0 give Amt
                    ' -500, so V1 and V6 are 500, V2 and V7 are 0, and V3 and V8 are -500. A line
                    ' with both debit and credit is netted before the split.
                    Amt = Line.CreditAmt - Line.DebitAmt
                    ' Text fields are prefixed with "" so that Nothing becomes an empty string and
                    ' binds as text. Dates pass through ParamDate, and the Vchtype argument, not
                    ' the line's own VchType, fills the VchType column.
                    SaveRow("Tran2", New Object() {"SeriesCode", AccVch.SeriesCode, "Dated", ParamDate(AccVch.VchDate), "ClrVch", Line.ClrVch, "ClrDated", ParamDate(Line.ClrDate), "V22", Line.ClrVch, "VchType", Vchtype, "VchCode", AccVch.Vchcode,
                            "TranType", 0, "SrNo", Line.SrNo, "VchNo", "" & AccVch.VchNo, "Mastercode1", Line.Mastercode1, "Mastercode2", Line.Mastercode2, "Narration1", "" & Line.Narration,
                            "V1", Math.Max(-Amt, 0), "V2", Math.Max(Amt, 0), "V6", Math.Max(-Amt, 0), "V7", Math.Max(Amt, 0), "V3", Amt, "V4", Line.InstType, "V8", Amt, "V9", Line.Saleman1, "V10", Line.Saleman2, "V11", Line.Saleman3, "V17", Line.SubAccount,
                            "T1", "" & Line.TransactionType, "T2", "" & Line.InstNo, "NepaliDate", "" & Line.NepaliDate, "NepaliFY", "" & Line.NepaliFY})
                End If
            Next
        End If

        If Not AccVch.udtMasterOpnDetails Is Nothing Then
            For Each Bill As udtMasterOpn In AccVch.udtMasterOpnDetails
                If Bill.MasterCode > 0 Then
                    RefCode = Bill.RefCode
                    ' A new reference earlier in this same voucher is already inserted by the time
                    ' an adjusting bill reaches this lookup. Listing the "New Ref." bill first
                    ' lets a later "Adj. Ref." bill of the same account and RefNo find its code.
                    If RefCode = 0 And Bill.Method = "Adj. Ref." Then
                        rs = RunParamQuery("SELECT RefCode FROM MasterOpening WHERE MasterCode = ? AND Refno = ? AND Method = 'New Ref.'", New Object() {Bill.MasterCode, "" & Bill.RefNo})
                        ' When several "New Ref." rows match, the first row returned supplies the
                        ' code.
                        If Not rs.EOF Then RefCode = rs.Fields("RefCode").Value
                    End If
                    ' GetMax_RefCode reads MasterOpening again on each call, and each bill is
                    ' inserted before the next call. For example, with max 17, two new bills in
                    ' one voucher get 18 and then 19.
                    If RefCode = 0 Then RefCode = GetMax_RefCode()
                    ' MasterType is written as the constant 2, and ItemSrNo takes the bill's
                    ' AccountRow.
                    SaveRow("MasterOpening", New Object() {"MasterCode", Bill.MasterCode, "Method", "" & Bill.Method, "MasterType", 2, "VchCode", AccVch.Vchcode, "RefCode", RefCode, "VchType", Vchtype,
                            "SrNo", Bill.SrNo, "ItemSrNo", Bill.AccountRow, "Refno", "" & Bill.RefNo, "Dated", ParamDate(Bill.Dated), "DebitAmt", Bill.DebitAmt, "CreditAmount", Bill.CreditAmt,
                            "Amount", Bill.Amount, "DC", Bill.DC_Nature, "DueDate", ParamDate(Bill.DueDate), "MultiAmount", Bill.MiltiCurrAmt, "Narration", "" & Bill.Narration, "RefGrp", Bill.RefGrp,
                            "Saleman1", Bill.SaleMan1, "Saleman2", Bill.SaleMan2, "Saleman3", Bill.SaleMan3, "MultiCurSymbol", Bill.MultiCur, "OrginalBillAmt", Bill.OrgnalBillAmt,
                            "EnableSaleman1", Bill.SaleManEnable1, "EnableSaleman2", Bill.SaleManEnable2, "EnableSaleman3", Bill.SaleManEnable3, "DefCurrAmt", Bill.DefCurrencyAmt,
                            "CurrCode", Bill.CurrencyCode, "CurrRate", Bill.CurrencyRate, "NepaliDate", "" & Bill.NepaliDate, "NepaliFY", "" & Bill.NepaliFY})
                End If
            Next
        End If

        If Not AccVch.udtAccTDSDetails Is Nothing Then
            For Each Tds As udtAccTDS In AccVch.udtAccTDSDetails
                If Tds.MasterCode1 > 0 Then
                    ' VchType comes from the Vchtype argument. The row's own VchCode field is
                    ' ignored in favour of the saved voucher's code.
                    SaveRow("TDS", New Object() {"Method", Tds.Method, "RefNo", "" & Tds.RefNo, "RefCode", Tds.RefCode, "SrNo", Tds.SrNo, "VchCode", AccVch.Vchcode, "VchType", Vchtype,
                            "MasterCode1", Tds.MasterCode1, "Mastercode2", Tds.Mastercode2, "EntryDate", ParamDate(Tds.EntryDate), "DateOfCr", ParamDate(Tds.DateOfCr), "VchAmt", Tds.VchAmt,
                            "TDSRate", Tds.TDSRate, "TDSAmt", Tds.TDSAmt, "SurRate", Tds.SurRate, "SurAmt", Tds.SurAmt, "CessRate", Tds.CessRate, "CessAmt", Tds.CessAmt,
                            "SHECessRate", Tds.SHECessRate, "SHECessAmt", Tds.SHECessAmt, "Interest", Tds.Interest, "OtherAmt", Tds.OtherAmt, "LowerRate", Tds.LowerRate, "Reason", "" & Tds.Reason,
                            "CertificateNo", "" & Tds.CertificateNo, "ChalanNo", "" & Tds.ChalanNo, "ChequeNo", "" & Tds.ChequeNo, "ChequeDate", ParamDate(Tds.ChequeDate), "Quater", Tds.Quater,
                            "Rectype", Tds.Rectype, "NepaliDate", "" & Tds.NepaliDate, "NepaliFY", "" & Tds.NepaliFY})
                End If
            Next
        End If

        If Not AccVch.udtAccTCSDetails Is Nothing Then
            For Each Tcs As udtAccTCS In AccVch.udtAccTCSDetails
                If Tcs.MasterCode1 > 0 Then
                    ' Unlike TDS, TCS rows carry no Nepali date columns, and they add the
                    ' category, sub-category and BSR codes.
                    SaveRow("TCS", New Object() {"Method", Tcs.Method, "RefNo", "" & Tcs.RefNo, "RefCode", Tcs.RefCode, "SrNo", Tcs.SrNo, "VchCode", AccVch.Vchcode, "VchType", Vchtype,
                            "MasterCode1", Tcs.MasterCode1, "MasterCode2", Tcs.MasterCode2, "EntryDate", ParamDate(Tcs.EntryDate), "DateOfCredit", ParamDate(Tcs.DateOfCredit), "VchAmt", Tcs.VchAmt,
                            "TCSRate", Tcs.TCSRate, "TCSAmt", Tcs.TCSAmt, "SurchargeRate", Tcs.SurchargeRate, "SurchargeAmt", Tcs.SurchargeAmt, "Interest", Tcs.Interest, "OtherAmt", Tcs.OtherAmt,
                            "LowerRate", Tcs.LowerRate, "Reason", "" & Tcs.Reason, "ChallanNo", "" & Tcs.ChallanNo, "ChequeNo", "" & Tcs.ChequeNo, "ChequeDate", ParamDate(Tcs.ChequeDate), "Quarter", Tcs.Quarter,
                            "RecType", Tcs.RecType, "CategoryCode", "" & Tcs.CategoryCode, "SubCategoryCode", "" & Tcs.SubCategoryCode, "BSRCode", "" & Tcs.BSRCode})
                End If
            Next
        End If
        ' The second LedgerMasters call reads the rows just written into the same Touched
        ' dictionary. Its result is what UpdateLedgers recalculates.
        AppGlobals.BalanceRecalculator.UpdateLedgers(AppGlobals.BalanceRecalculator.LedgerMasters(AccVch.Vchcode, Touched))
        ' Set only after every row and the ledger update have succeeded.
        SaveAfterVchcode = AccVch.Vchcode
        Return AccVch.Vchcode
    End Function


    ''' <summary>
    ''' Purpose Re Genrate Transaction is Save Only 
    ''' </summary>
    Public Function SaveRegenrateTransaction(ByVal Tran_HeadDetails As TranHeaderDetails,
                                         ByVal MasterType As Long, ByVal CurrentUser As String, Optional ByRef BooksFrom_Roman As Date = Nothing, Optional ByRef CurrentFinYear As Date = Nothing) As Long
        ' Reloaded on every header save, so the CompanyInfo field always reflects the most recent
        ' call.
        CompanyInfo = AppGlobals.Company.LoadCompanyInfo("")
        ' Replaces the shared user rights with those of CurrentUser before the insert runs.
        AppGlobals.UserRights = AppGlobals.UserPermissions.loadUserControlSetting(CurrentUser)

        ' Each pair holds a column name and a value already rendered as SQL literal text. The list
        ' order gives both the column order and the value order of the INSERT.
        Dim KeyPropList As New List(Of SqlFormatter.StringPair)
        KeyPropList.Add(New SqlFormatter.StringPair("SeriesCode", AppGlobals.ParseLongSafe(Tran_HeadDetails.SeriesCode)))
        KeyPropList.Add(New SqlFormatter.StringPair("Dated", SqlFormatter.FormatDateLiteral(Tran_HeadDetails.VchDate, 0, False)))
        KeyPropList.Add(New SqlFormatter.StringPair("Dated2", SqlFormatter.FormatDateLiteral(Tran_HeadDetails.PDCDate, 0, False)))
        KeyPropList.Add(New SqlFormatter.StringPair("VchCode", AppGlobals.ParseLongSafe(Tran_HeadDetails.VchCode)))
        KeyPropList.Add(New SqlFormatter.StringPair("AutoVchNo", AppGlobals.ParseLongSafe(Tran_HeadDetails.AutoVchNo)))
        KeyPropList.Add(New SqlFormatter.StringPair("VchType", AppGlobals.ParseLongSafe(Tran_HeadDetails.VchType)))
        KeyPropList.Add(New SqlFormatter.StringPair("VchNo", SqlFormatter.QuoteSqlString(Tran_HeadDetails.Vchno)))
        KeyPropList.Add(New SqlFormatter.StringPair("Narration1", SqlFormatter.QuoteSqlString(Tran_HeadDetails.Narr1)))
        KeyPropList.Add(New SqlFormatter.StringPair("Narration2", SqlFormatter.QuoteSqlString(Tran_HeadDetails.Narr2)))
        KeyPropList.Add(New SqlFormatter.StringPair("Amount", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.Amount, 0)))
        KeyPropList.Add(New SqlFormatter.StringPair("V1", AppGlobals.ParseLongSafe(Tran_HeadDetails.V1))) 'party
        KeyPropList.Add(New SqlFormatter.StringPair("V2", AppGlobals.ParseLongSafe(Tran_HeadDetails.V2)))
        KeyPropList.Add(New SqlFormatter.StringPair("V3", AppGlobals.ParseLongSafe(Tran_HeadDetails.V3)))
        KeyPropList.Add(New SqlFormatter.StringPair("V4", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.V4, 0))) 'dec Paise/roundoff
        KeyPropList.Add(New SqlFormatter.StringPair("V5", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.V5, 0))) 'Tcs Amt
        KeyPropList.Add(New SqlFormatter.StringPair("V6", AppGlobals.ParseLongSafe(Val(Tran_HeadDetails.V6)))) 'gst taxtype
        KeyPropList.Add(New SqlFormatter.StringPair("V7", AppGlobals.ParseLongSafe(Tran_HeadDetails.V7)))
        KeyPropList.Add(New SqlFormatter.StringPair("V8", AppGlobals.ParseLongSafe(Tran_HeadDetails.V8)))
        KeyPropList.Add(New SqlFormatter.StringPair("V9", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.V9, 0)))
        KeyPropList.Add(New SqlFormatter.StringPair("V10", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.V10, 0)))
        KeyPropList.Add(New SqlFormatter.StringPair("V11", AppGlobals.ParseLongSafe(Tran_HeadDetails.V11)))
        KeyPropList.Add(New SqlFormatter.StringPair("V12", AppGlobals.ParseLongSafe(Tran_HeadDetails.V12)))
        KeyPropList.Add(New SqlFormatter.StringPair("V13", AppGlobals.ParseLongSafe(Val(Tran_HeadDetails.V13)))) 'RefType
        KeyPropList.Add(New SqlFormatter.StringPair("V14", AppGlobals.ParseLongSafe(Tran_HeadDetails.V14)))
        KeyPropList.Add(New SqlFormatter.StringPair("V15", AppGlobals.ParseLongSafe(Tran_HeadDetails.V15))) 'Production ID
        KeyPropList.Add(New SqlFormatter.StringPair("V16", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.V16, 0)))
        KeyPropList.Add(New SqlFormatter.StringPair("V17", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.V17, 0)))
        KeyPropList.Add(New SqlFormatter.StringPair("V18", AppGlobals.ParseLongSafe(Val(Tran_HeadDetails.V18))))
        KeyPropList.Add(New SqlFormatter.StringPair("V19", AppGlobals.ParseLongSafe(Tran_HeadDetails.V19))) 'calenter product
        KeyPropList.Add(New SqlFormatter.StringPair("V20", AppGlobals.ParseLongSafe(Tran_HeadDetails.V20)))
        ' PDCType is stored in V21, while V22 goes in as 0 on every header row.
        KeyPropList.Add(New SqlFormatter.StringPair("V21", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.PDCType, 0)))
        KeyPropList.Add(New SqlFormatter.StringPair("V22", AppGlobals.ParseDoubleSafe(0, 0)))
        KeyPropList.Add(New SqlFormatter.StringPair("V23", AppGlobals.ParseLongSafe(Tran_HeadDetails.CurrencyCode)))
        KeyPropList.Add(New SqlFormatter.StringPair("V24", AppGlobals.ParseDoubleSafe(Tran_HeadDetails.CurrencyRate, 0)))
        KeyPropList.Add(New SqlFormatter.StringPair("V25", AppGlobals.ParseLongSafe(Tran_HeadDetails.DrCrReasonType))) 'Dr Cr reason Type
        'V16 V24 utilised for calculation purpose 
        KeyPropList.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(Tran_HeadDetails.T1)))
        KeyPropList.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(Tran_HeadDetails.T2)))
        KeyPropList.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(Tran_HeadDetails.T3)))
        KeyPropList.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(Tran_HeadDetails.T4)))
        KeyPropList.Add(New SqlFormatter.StringPair("T5", SqlFormatter.QuoteSqlString(Tran_HeadDetails.T5)))
        KeyPropList.Add(New SqlFormatter.StringPair("T15", SqlFormatter.QuoteSqlString(Tran_HeadDetails.T15)))
        ' Every header written here gets -1 in VchWiseMC.
        KeyPropList.Add(New SqlFormatter.StringPair("[VchWiseMC]", AppGlobals.ParseLongSafe(-1)))
        ' VchID records the id of the process that wrote the row.
        KeyPropList.Add(New SqlFormatter.StringPair("[VchID]", AppGlobals.ParseLongSafe(Val(Process.GetCurrentProcess.Id))))
        KeyPropList.Add(New SqlFormatter.StringPair("[NepaliDate]", SqlFormatter.QuoteSqlString(Tran_HeadDetails.NepaliDate)))
        KeyPropList.Add(New SqlFormatter.StringPair("NepaliFY", SqlFormatter.QuoteSqlString(Tran_HeadDetails.NepaliFY)))
        KeyPropList.Add(New SqlFormatter.StringPair("[ExternalVchId]", SqlFormatter.QuoteSqlString(Tran_HeadDetails.ExternalVchId)))
        KeyPropList.Add(New SqlFormatter.StringPair("[Creation Time]", SqlFormatter.FormatDateLiteral(Tran_HeadDetails.CreationTime, 0, True)))
        KeyPropList.Add(New SqlFormatter.StringPair("[Printing Time]", SqlFormatter.FormatDateLiteral(Tran_HeadDetails.PrintingTime, 0, False)))
        KeyPropList.Add(New SqlFormatter.StringPair("[Creation Date]", SqlFormatter.FormatDateLiteral(Tran_HeadDetails.CreationDate, 0, False)))
        KeyPropList.Add(New SqlFormatter.StringPair("[Printing Date]", SqlFormatter.FormatDateLiteral(Tran_HeadDetails.PrintingDate, 0, False)))
        KeyPropList.Add(New SqlFormatter.StringPair("UserName", SqlFormatter.QuoteSqlString(Tran_HeadDetails.UserName)))
        KeyPropList.Add(New SqlFormatter.StringPair("[Approved By]", SqlFormatter.QuoteSqlString(Tran_HeadDetails.ApprovedBy)))
        KeyPropList.Add(New SqlFormatter.StringPair("[Audit By]", SqlFormatter.QuoteSqlString(Tran_HeadDetails.AuditBy)))
        'purpose VchWiseMC field add for Multi currency exe
        Dim Sqltext As String = ""


        ' Values are spliced in as text, so each one must already be a complete literal from
        ' SqlFormatter or the Parse helpers. For example, the pairs (SeriesCode, 3) and (VchCode,
        ' 42) give " INSERT INTO tran1 (SeriesCode,VchCode) values ( 3,42 )".
        Sqltext = " INSERT INTO tran1 ("
        For I As Integer = 0 To KeyPropList.Count - 1
            If I > 0 Then Sqltext += ","
            Sqltext += KeyPropList(I).Key
        Next
        Sqltext += ") values ( "
        For I As Integer = 0 To KeyPropList.Count - 1
            If I > 0 Then Sqltext += ","
            Sqltext += KeyPropList(I).Value
        Next
        Sqltext += " )"
        AppGlobals.QueryExecutor.RunSqlQueryExecute(Sqltext, 1, 0, "", False, False)
    End Function

    ''' <summary>
    ''' Inserts one row; NameValues holds column name, value, column name, value... and the values
    ''' go as parameters.
    ''' </summary>
    Friend Shared Sub SaveRow(ByVal TableName As String, ByVal NameValues() As Object)
        ' Builds a bracketed column list, one ? per column, and a parallel list of values.
        Dim Cols As String = "", Marks As String = ""
        Dim Values As New List(Of Object)
        ' NameValues must hold an even number of items, because an odd count makes NameValues(I +
        ' 1) run past the end. For example, {"A", 1, "B", "x"} gives "INSERT INTO T ([A],[B])
        ' VALUES (?,?)" with the values 1 and "x".
        For I As Integer = 0 To NameValues.Length - 1 Step 2
            If I > 0 Then Cols += "," : Marks += ","
            ' The brackets let column names that contain spaces pass as single identifiers.
            Cols += "[" & NameValues(I) & "]"
            Marks += "?"
            Values.Add(NameValues(I + 1))
        Next
        RunParamQuery("INSERT INTO " & TableName & " (" & Cols & ") VALUES (" & Marks & ")", Values.ToArray())
    End Sub

    ''' <summary>
    ''' Runs one statement on the company connection with its ? marks bound to Values in order, and
    ''' returns what it reads. Booleans go as -1 and 0.
    ''' </summary>
    Friend Shared Function RunParamQuery(ByVal SqlText As String, ByVal Values() As Object) As Recordset
        ' Parameters are unnamed and bound by position, so the order of Values must match the
        ' order of the ? marks.
        Dim cmd As New Command
        Dim rs As New Recordset
        ' Every parameterised statement runs on DatabaseHandles.Connection2.
        cmd.ActiveConnection = DatabaseHandles.Connection2
        cmd.CommandText = SqlText
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each Value As Object In Values
            ' Converted before the type checks, so a Boolean then takes the Double branch as -1 or
            ' 0.
            If TypeOf Value Is Boolean Then Value = IIf(Value, -1, 0)
            If TypeOf Value Is String Then
                ' An empty string still gets a parameter size of 1.
                cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(Value), 1), Value))
            ElseIf TypeOf Value Is Date Then
                cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adDate, ParameterDirectionEnum.adParamInput, 0, Value))
            Else
                ' Any other value, including Integer, Long and a Nothing object, is bound as a
                ' Double through CDbl. Nothing becomes 0.
                cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adDouble, ParameterDirectionEnum.adParamInput, 0, CDbl(Value)))
            End If
        Next
        ' A client-side cursor gives callers a usable EOF on the returned recordset.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open(cmd)
        Return rs
    End Function

    ''' <summary>
    ''' The company's currency, which a voucher saved without one carries in tran1.V23, where the
    ''' amount-in-words print fields read its name and fraction: the currency master named by the
    ''' company record's symbol (CompanyInfo.CurrSymbol; the currency list shows a currency's name
    ''' as its symbol). 0 when the company has none.
    ''' </summary>
    Friend Shared Function CompanyCurrency() As Long
        ' Loads the company record on each call and looks up its CurrSymbol as a currency master
        ' name. The lookup's result is returned as it is.
        Return AppGlobals.MasterData.MasterName2Code(AppGlobals.Company.LoadCompanyInfo("").CurrSymbol, MasterConfig.eMasterType.Currency)
    End Function

    ''' <summary>
    ''' An unset date is stored as 01-Apr-1900, as SqlFormatter.FormatDateLiteral does.
    ''' </summary>
    Friend Shared Function ParamDate(ByVal Value As Date) As Date
        ' Comparing a Date with Nothing tests for the default 01-Jan-0001 00:00. Only that value
        ' is replaced, so a real 01-Apr-1900 passes through unchanged.
        If Value = Nothing Then Return CDate("01-Apr-1900")
        Return Value
    End Function


    Public Function TranMaxCode() As Long
        Dim Rst As Recordset
        Dim Cnt As Integer
        ' Remains 0 only when the query returns no rows.
        TranMaxCode = 0
        Rst = New Recordset
        Rst.CursorLocation = CursorLocationEnum.adUseServer
        Rst = AppGlobals.QueryExecutor.RunSqlQueryReturn("Select Max(Vchcode) from Tran1 ", 1)
        If Rst.RecordCount > 0 Then
            Cnt = 0
            ' MAX over an empty tran1 yields NULL, which gives 1.
            If IsDBNull(Rst.Fields(0).Value) Then
                TranMaxCode = 1
            Else
                ' One more than the highest code. For example, a highest Vchcode of 41 returns 42.
                TranMaxCode = Rst.Fields(0).Value + 1
            End If
        End If
        Rst.Close()
    End Function



    ''' <summary>
    ''' One ledger line in a header's GridInfo array, with its numbered V and T slots, salesman
    ''' split and currency. udtAccountRef_New holds the bill references entered against this line.
    ''' </summary>
    Public Structure TranBodyDetails
        Dim SrNo As Integer
        Dim SeriesCode As Long
        Dim TranType As Long
        Dim DC_Nature As Long
        Dim VchType As Long
        Dim VchDate As Date
        Dim VchCode As Long
        Dim Vchno As String
        Dim Mastercode1 As Long
        Dim Mastercode2 As Long
        Dim Narration As String
        Dim DebitAmt As Double
        Dim CreditAmt As Double
        Dim Amount As Double
        Dim ClrVch As Boolean
        Dim ClrDate As Date
        Dim V1 As Double 'Branch
        Dim V2 As Double 'cost Center
        Dim V3 As Double 'Location
        Dim V4 As Double 'Global
        Dim V5 As Double  'Global'Cost
        Dim V6 As Double 'inst Type
        Dim V7 As Double 'TransType
        Dim V8 As Double 'Cheque No
        Dim V9 As Double 'Salesman Type
        Dim V10 As Double 'Salesman Type
        Dim V11 As Double 'Salesman Type
        Dim V12 As Double
        Dim V13 As Double
        Dim V14 As Double 'AutoSubAccountCode
        Dim V15 As Double
        Dim V16 As Double 'purpose V16 utlises for (->Exe) Bank Charge Method discussion

        Dim V17 As Double 'purpose V17 utlises for (->Both) SubAccount
        Dim V18 As Double
        Dim V19 As Double 'caclroundoffAmt cetzero
        Dim V20 As Double
        Dim V21 As Double
        Dim V22 As Double
        Dim V24 As Double
        Dim T1 As String
        Dim T2 As String
        Dim T3 As String
        Dim T4 As String
        Dim T5 As String
        Dim Saleman1 As Long
        Dim Saleman2 As Long
        Dim Saleman3 As Long
        Dim SalemanMode1 As Integer
        Dim SalemanMode2 As Integer
        Dim SalemanMode3 As Integer
        Dim SalemanPer1 As Double
        Dim SalemanPer2 As Double
        Dim SalemanPer3 As Double
        Dim SalemanAmt1 As Double
        Dim SalemanAmt2 As Double
        Dim SalemanAmt3 As Double
        Dim SpcSalemanApplied1 As Boolean
        Dim SpcSalemanApplied2 As Boolean
        Dim SpcSalemanApplied3 As Boolean
        Dim NepaliDate As String
        Dim NepaliFY As String
        Dim CurrencyCode As Long
        Dim CurrencyRate As Double
        Dim udtAccountRef_New() As udtMasterOpn
    End Structure

    ''' <summary>
    ''' "Y", "YES" and "TRUE" match in any letter case, and "-1" matches as written. Everything else
    ''' is False. For example, "yes" gives True, while "1", "No" and "" give False.
    ''' </summary>
    Public Function MasterYesNo2TrueFalse(ByVal YesNoType As String) As Boolean
        If UCase(YesNoType) = "Y" Or UCase(YesNoType) = "YES" Or YesNoType = "-1" Or YesNoType = "y" Or UCase(YesNoType) = "TRUE" Or YesNoType = "True" Then
            MasterYesNo2TrueFalse = True
        Else
            MasterYesNo2TrueFalse = False
        End If
    End Function

    Private Function CDouble_5(ByVal value As String) As Double
        'Purpose      : Blank Values put in 0 so as to avoid conversion error
        If value = "" Then
            CDouble_5 = 0
        Else
            CDouble_5 = CDbl(value)
        End If
    End Function

    ''' <summary>
    ''' Same pattern as TranMaxCode, but over RecType in Tran4. An empty table gives 1, and a
    ''' highest RecType of 5 gives 6.
    ''' </summary>
    Public Function TranMaxCode_CA() As Long

        Dim Rst As Recordset
        Dim Cnt As Integer
        TranMaxCode_CA = 0
        Rst = New Recordset
        Rst.CursorLocation = CursorLocationEnum.adUseServer
        Rst = AppGlobals.QueryExecutor.RunSqlQueryReturn("Select Max(RecType) from Tran4")
        If Rst.RecordCount > 0 Then
            Cnt = 0
            If IsDBNull(Rst.Fields(Cnt).Value) Then
                TranMaxCode_CA = 1
            Else
                TranMaxCode_CA = Rst.Fields(Cnt).Value + 1
            End If
        End If
        Rst.Close()
    End Function


    ''' <summary>
    ''' Starts at 1, so an empty MasterOpening or a NULL maximum yields 1.
    ''' </summary>
    Public Function GetMax_RefCode() As Long
        Dim rs As Recordset
        GetMax_RefCode = 1
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT max(RefCode) as mxRef FROM MasterOpening ", 1)
        Dim cnt As Integer
        cnt = 0
        While Not rs.EOF
            If Not IsDBNull(rs.Fields("mxRef").Value) Then
                ' One more than the highest RefCode. For example, a maximum of 17 returns 18.
                GetMax_RefCode = rs.Fields("mxRef").Value + 1
            End If
            rs.MoveNext()
        End While
        rs.Close()
    End Function

    ''' <summary>
    ''' One GST summary row of a voucher. It holds the item and HSN, party and company states, the
    ''' local or interstate choice, the taxable and tax amounts, the IGST, CGST and SGST split, the
    ''' cess and surcharge, and the original voucher reference.
    ''' </summary>
    Public Structure udtAccGSTSummary
        Dim VchCode As Long
        Dim RecType As Double
        Dim SrNo As Double
        Dim ItemCode As Double
        Dim HSNCode As String
        Dim SENo As String
        Dim TaxCat As Double
        Dim STPTCode As Double
        Dim TaxOnMrp As Double
        Dim ItmMainQty As Double
        Dim ItmAltQty As Double
        Dim ItmSubQty As Double
        Dim PartyCode As Long
        Dim PartyState As Double
        Dim PartyStateCode As Long
        Dim LocalInterstate As Double
        Dim ZeroTaxType As Double
        Dim CompState As Double
        Dim CompStateCode As Double
        Dim GSTRepBasis As Double
        Dim TypeOfDealear As Double
        Dim ActualAmt As Double
        Dim TaxAmt As Double
        Dim TaxRate As Double
        Dim RefNo As String
        Dim IGSTPer As Double
        Dim CGSTPer As Double
        Dim SGSTPer As Double
        Dim IGSTAmt As Double
        Dim CGSTAmt As Double
        Dim SGSTAmt As Double
        Dim Surcharge As Double
        Dim SurchargeAmt As Double
        Dim ACessRate As Double
        Dim ACessAmt As Double
        Dim RCMNature As Double
        Dim ITCIlligibility As Double
        Dim UnitCode As Double
        Dim OrgVchNo As String
        Dim OrgVchDate As Date
    End Structure

    ''' <summary>
    ''' One TCS row. Method, RefCode and the master codes are Doubles and are bound as numbers by
    ''' RunParamQuery.
    ''' </summary>
    Public Structure udtAccTCS
        Dim Method As Double
        Dim RefNo As String
        Dim RefCode As Double
        Dim SrNo As Double
        Dim VchCode As Double
        Dim VchType As Double
        Dim MasterCode1 As Double
        Dim MasterCode2 As Double
        Dim EntryDate As Date
        Dim DateOfCredit As Date
        Dim VchAmt As Double
        Dim TCSRate As Double
        Dim TCSAmt As Double
        Dim SurchargeRate As Double
        Dim SurchargeAmt As Double
        Dim Interest As Double
        Dim OtherAmt As Double
        Dim LowerRate As Boolean
        Dim Reason As String
        Dim ChallanNo As String
        Dim ChequeNo As String
        Dim ChequeDate As Date
        Dim Quarter As Double
        Dim RecType As Double
        Dim CategoryCode As String
        Dim SubCategoryCode As String
        Dim BSRCode As String
    End Structure

    ''' <summary>
    ''' One TDS row. SetAccvchDetails writes these fields, except VchCode, which it replaces with
    ''' the saved voucher's code.
    ''' </summary>
    Public Structure udtAccTDS
        Dim Method As Double
        Dim RefNo As String
        Dim RefCode As Double
        Dim SrNo As Double
        Dim VchCode As Double
        Dim MasterCode1 As Double
        Dim Mastercode2 As Double
        Dim EntryDate As Date
        Dim DateOfCr As Date
        Dim VchAmt As Double
        Dim TDSRate As Double
        Dim TDSAmt As Double
        Dim SurRate As Double
        Dim SurAmt As Double
        Dim CessRate As Double
        Dim CessAmt As Double
        Dim SHECessRate As Double
        Dim SHECessAmt As Double
        Dim Interest As Double
        Dim OtherAmt As Double
        Dim LowerRate As Boolean
        Dim Reason As String
        Dim CertificateNo As String
        Dim ChalanNo As String
        Dim ChequeNo As String
        Dim ChequeDate As Date
        Dim Quater As Double
        Dim Rectype As Double
        Dim NepaliDate As String
        Dim NepaliFY As String
    End Structure

    ''' <summary>
    ''' One cost-centre allocation of an amount (Value1) against a pair of masters on a voucher
    ''' line.
    ''' </summary>
    Public Structure udtAccTranCostCenter
        Dim VchCode As Double
        Dim MasterCode1 As Double
        Dim MasterCode2 As Double
        Dim SrNo As Double
        Dim Dated As Date
        Dim Value1 As Double
        Dim Narration As String
        Dim NepaliDate As String
        Dim NepaliFY As String
        Dim GridSrNo As Double 'purpose  for check is new record
    End Structure

    ''' <summary>
    ''' Transport, e-way bill and e-invoice details of a voucher. It holds the transporter, GR
    ''' number, vehicle, distance, the acknowledgement and IRN values, and the flags that say which
    ''' documents are needed.
    ''' </summary>
    Public Structure udtTransportDetails
        Dim EnableTransport As Boolean
        Dim TransportName As String
        Dim TransportCode As String
        Dim TransportID As String
        Dim GrNo As String
        Dim Dated As Date
        Dim EWayBillDate As Date
        Dim EInvAckDate As Date
        Dim Vechile As String
        Dim Transportstation As String
        Dim PinNo As String
        Dim EwayRequire As Boolean
        Dim EwayInvRequire As Boolean
        Dim GenEWayEInv As Boolean
        Dim DispatchReq As Boolean
        Dim ModeTransport As String
        Dim DisInKM As Double
        Dim EWayBillNo As String
        Dim EInvAckNo As String
        Dim EInvIRN As String
        Dim SubWayType As Integer
        Dim TransactionType As Integer
        Dim T1 As String
        Dim T2 As String
        Dim T3 As String
        Dim T4 As String
        Dim T5 As String
        Dim T6 As String
        Dim T7 As String
        Dim T8 As String
        Dim DispatchState As Long
    End Structure

    ''' <summary>
    ''' The three salesman slots of a bill. Each slot holds an enable flag, a salesman code, what
    ''' the commission applies to, a mode, a rate, an amount and the sale and purchase accounts for
    ''' posting.
    ''' </summary>
    Public Structure udtVchSaleman
        Dim AccountPostDefaultCredit As Long
        Dim SpecifySalesman1 As Boolean
        Dim SalesmanName1 As Long
        Dim SalesManAppliedOn1 As Integer
        Dim Mode1 As Long
        Dim Commission1 As Double
        Dim CommissionAmt1 As Double
        Dim AccountPostSaleAcc1 As Long
        Dim AccountPostPurAcc1 As Long
        Dim SpecifySalesman2 As Boolean
        Dim SalesmanName2 As Long
        Dim SalesManAppliedOn2 As Integer
        Dim Mode2 As Long
        Dim Commission2 As Double
        Dim CommissionAmt2 As Double
        Dim AccountPostSaleAcc2 As Long
        Dim AccountPostPurAcc2 As Long
        Dim SpecifySalesman3 As Boolean
        Dim SalesmanName3 As Long
        Dim SalesManAppliedOn3 As Integer
        Dim Mode3 As Long
        Dim Commission3 As Double
        Dim CommissionAmt3 As Double
        Dim AccountPostSaleAcc3 As Long
        Dim AccountPostPurAcc3 As Long
    End Structure

    ''' <summary>
    ''' One row of a B2B purchase listing. It holds the account and party, the invoice number and
    ''' date as text, the HSN and unit, the taxable amount, and the GST rates and amounts with ITC
    ''' and dealer type.
    ''' </summary>
    Public Structure udttmpB2B
        Dim AccountCode As Long
        Dim PartyCode As Long
        Dim ParyStateCode As Long
        Dim AccountName As String
        Dim PurInvNo As String
        Dim PurInvDate As String
        Dim HSNCode As String
        Dim Unit As String
        Dim Taxableamt As Double
        Dim GstRate As Double
        Dim CGST As Double
        Dim SGST As Double
        Dim IGST As Double
        Dim ITC As String
        Dim Party As String
        Dim TaxCat As Long
        Dim IGStRate As Double
        Dim CGStRate As Double
        Dim SGStRate As Double
        Dim State As String
        Dim StateCode As String
        Dim ActCentral As Boolean
        Dim ActCentralCode As Long
        Dim ItCCode As Long
        Dim UnitCode As Long
        Dim TypeOfDealer As Long
    End Structure

End Class
